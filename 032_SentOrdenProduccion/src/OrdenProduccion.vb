Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria

''' <summary>
''' Records, deletes and reads production orders, each with a header, product lines and raw-material
''' lines, and adjusts branch stock for raw materials whose ACTUALIZARSTOCK check returns 1.
''' Insertar and Eliminar run every statement on one connection and transaction held in class
''' fields, and the audit call receives the same command, so they commit only after the audit
''' succeeds and roll back on any exception. The read methods fill class-level DataTables and return
''' those same objects, so each call clears the rows a caller got from the previous call.
''' Connection, command, SQL text, number strings and loop counters are shared fields, so calls on
''' one instance must not overlap.
''' </summary>
Public Class OrdenProduccion
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria

    Dim ser As New BD.ABD

    ''' <summary>
    ''' Shared by every method: each public method assigns cmd.Connection itself, and the write
    ''' methods also set cmd.Transaction, before running SQL.
    ''' </summary>
    Dim sqlc As New System.Data.SqlClient.SqlConnection
    Dim cmd As New System.Data.SqlClient.SqlCommand
    Dim myTrans As SqlTransaction

    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Scratch strings rewritten for each row; cantidad and costo hold the dot-decimal text sent as
    ''' parameters.
    ''' </summary>
    Dim cantidad, costopromedio, costo As String

    ''' <summary>
    ''' Each table object lives for the whole instance and is returned by reference, so a later call
    ''' that clears it also empties the table a caller is still holding.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtMateriaPrima As New DataTable("MATERIAPRIMA")
    Dim dtMateriaPrimaSucursal As New DataTable("MATERIAPRIMASUCURSAL")
    ''' <summary>
    ''' Loop counters used only by Insertar; Eliminar declares its own local i.
    ''' </summary>
    Dim i, ii As Integer


    ''' <summary>
    ''' Writes the header, product lines, raw-material lines and stock decrements in one
    ''' transaction, then audits and commits. Returns the new CODORDENPRODUCCION, or 0 after rolling
    ''' back and showing the error.
    ''' </summary>
    Public Function Insertar(ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, _
                             ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, _
                             ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, _
                             ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long

        Dim codigoGenerado As Long
        Dim numeroGenerado As String

        Call ser.Abrir(sqlc)
        ' The transaction is named so that the rollback in the Catch block can refer to it by the
        ' same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf _
                     & "       @CONDICION INTEGER, " & vbCrLf _
                     & "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf _
                     & "       @NUMORDEN INTEGER, " & vbCrLf _
                     & "       @CODIGO AS NUMERIC(18) " & vbCrLf
            ' The new code is the highest existing code plus one, for example 41 gives 42 and an
            ' empty table gives 1; UPDLOCK with HOLDLOCK keeps that range locked until commit, so
            ' two concurrent inserts cannot read the same maximum.
            sql = sql & "       SET @CODIGO = (SELECT ISNULL(MAX(CODORDENPRODUCCION), 0) + 1 FROM ORDENPRODUCCION WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf
            sql = sql & "       SET @CONDICION = 10 " & vbCrLf
            ' The starting number is DETPC.ULTIMO + 1 for this company, owning branch, IP and
            ' voucher type, for example 7 gives 8; if no DETPC row matches, the outer ISNULL
            ' starts at 1.
            sql = sql & "       SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1, 1) AS ULTIMO FROM DETPC D " & vbCrLf _
                    & "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf _
                    & "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf _
                    & "       AND D.IP = @CODIGOIP " & vbCrLf _
                    & "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf

            ' Probes upward until a number has no order for this voucher type. @CONDICION 10 means
            ' still searching and 20 means found; for example, if 8 and 9 are taken, 10 is chosen.
            ' MAX returning 0 means no match, since codes start at 1.
            sql = sql & "       WHILE @CONDICION = 10 " & vbCrLf _
                & vbTab & "    BEGIN " & vbCrLf _
                & vbTab & vbTab & "    SELECT @EXISTE=ISNULL(MAX(CODORDENPRODUCCION),0) FROM ORDENPRODUCCION " & vbCrLf _
                & "           WHERE NUMEROOP = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf _
                & vbTab & vbTab & "    IF @EXISTE = 0 " & vbCrLf _
                & vbTab & vbTab & vbTab & "BEGIN " & vbCrLf _
                & vbTab & vbTab & vbTab & "    SET @NUMEROCOMPROBANTE = @NUMORDEN " & vbCrLf _
                & vbTab & vbTab & vbTab & vbTab & "SET @CONDICION=20 " & vbCrLf _
                & vbTab & vbTab & vbTab & "END " & vbCrLf _
                & vbTab & vbTab & "    ELSE " & vbCrLf _
                & vbTab & vbTab & vbTab & "BEGIN " & vbCrLf _
                & vbTab & vbTab & vbTab & vbTab & "SET @NUMORDEN=@NUMORDEN + 1 " & vbCrLf _
                & vbTab & vbTab & vbTab & "END " & vbCrLf _
                & vbTab & vbTab & "END " & vbCrLf
            ' The header takes the branch passed as codSucursal, while the numbering above is
            ' keyed by codSucursalPertenece; FECGRA comes from the server clock.
            sql = sql & "   INSERT INTO ORDENPRODUCCION(CODORDENPRODUCCION, CODSUCURSAL, CODCOMPROBANTE, " & vbCrLf _
                & "   NUMEROOP, FECHAOP, CODPROVEEDOR, OBSERVACION, CODMONEDA, COTIZACION1, COTIZACION2, " & vbCrLf _
                & "   FECGRA, CODUSUARIO, CODEMPRESA)" & vbCrLf _
                & "   VALUES(@CODIGO, " & codSucursal & ", " & codComprobante & ", " & vbCrLf _
                & "   @NUMEROCOMPROBANTE, @FECHA, " & codProveedor & ", @OBSERVACION, " & codMoneda & ", " & vbCrLf _
                & "   @COTIZACION1, @COTIZACION2, GETDATE(), " & codUsuario & ", " & codEmpresa & ") " & vbCrLf
            ' Stores the chosen number so the next order starts after it; if no DETPC row matches,
            ' nothing is updated, and the next call starts at 1 again and depends on the search
            ' loop.
            sql = sql & "   UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf _
                & "   WHERE IP = @CODIGOIP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf _
                & "   AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante
            ' The batch ends with a SELECT of two variables, so exactly one row comes back with
            ' the generated code and number.
            sql = sql & "    SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Concatenating with an empty string turns a Nothing argument into an empty string
            ' before it is bound.
            cmd.Parameters.Add("@CODIGOIP", SqlDbType.VarChar).Value = codigo_ip & ""
            cmd.Parameters.Add("@FECHA", SqlDbType.VarChar).Value = fecha & ""
            cmd.Parameters.Add("@OBSERVACION", SqlDbType.VarChar).Value = observacion & ""
            cmd.Parameters.Add("@COTIZACION1", SqlDbType.VarChar).Value = cotizacion1 & ""
            cmd.Parameters.Add("@COTIZACION2", SqlDbType.VarChar).Value = cotizacion2 & ""
            dr = cmd.ExecuteReader
            ' The reader must be closed before the same command and connection can run the detail
            ' inserts below.
            If dr.HasRows Then
                dr.Read()

                'Insertamos el Codigo de la Orden Generada
                codigoGenerado = dr.Item("CODIGO")
                numeroGenerado = dr.Item("NUMERO")

                dr.Close()
            End If
            cmd.Parameters.Clear()


            ' One ORDENPRODUCCIONDETALLE row per product row, with CODLINEA taken from the table's
            ' LIN column.
            For i = 0 To dtProductos.Rows.Count - 1

                cantidad = dtProductos.Rows(i).Item("CANTIDAD")
                ' Converts comma-decimal text with dot grouping to dot-decimal: "1.234,50" becomes
                ' "1234,50" and then "1234.50". SQL Server converts that VarChar to the column
                ' type.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtProductos.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENPRODUCCIONDETALLE(CODORDENPRODUCCION, CODPRODUCTO, CODLINEA, " _
                    & "CANTIDAD, COSTO, CODFORMULA) VALUES(" & codigoGenerado & ", " _
                    & dtProductos.Rows(i).Item("CODPRODUCTO") & ", " & dtProductos.Rows(i).Item("LIN") & ", " _
                    & "@CANTIDAD, @COSTO, " & dtProductos.Rows(i).Item("CODFORMULA") & ")"

                'Insertamos los Productos de la Orden
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@CANTIDAD", SqlDbType.VarChar).Value = cantidad
                cmd.Parameters.Add("@COSTO", SqlDbType.VarChar).Value = costo
                cmd.ExecuteNonQuery()

                ' The raw materials belong to the whole order: they are written, with the first
                ' product's code, and taken off stock once.
                For ii = 0 To dtMateriaPrima.Rows.Count - 1
                    ' The guard sits inside the inner loop, so for every product after the first
                    ' it exits at once; if dtProductos is empty, no raw-material rows are written
                    ' and no stock is taken off.
                    If i > 0 Then Exit For

                    cantidad = dtMateriaPrima.Rows(ii).Item("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costo = dtMateriaPrima.Rows(ii).Item("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    sql = ""
                    ' The product code comes from row i, which is always row 0 here; the branch
                    ' and line come from the raw-material row, so stock can be taken from a branch
                    ' other than the order's.
                    sql = "INSERT INTO ORDENPRODUCCIONMATERIAPRIMA(CODORDENPRODUCCION, CODPRODUCTO, CODPRODUCTOMATERIAPRIMA, " _
                        & "CODSUCURSAL, CODLINEA, CANTIDAD, COSTO) VALUES(" & codigoGenerado & ", " _
                        & dtProductos.Rows(i).Item("CODPRODUCTO") & ", " & dtMateriaPrima.Rows(ii).Item("CODPRODUCTO") & ", " _
                        & "" & dtMateriaPrima.Rows(ii).Item("CODSUCURSAL") & ", " & dtMateriaPrima.Rows(ii).Item("LIN") & ", " _
                        & "@CANTIDAD, @COSTO)"

                    ' When the raw material's ACTUALIZARSTOCK check returns 1, the stock decrement
                    ' is appended to the same batch, so the insert and the decrement run in one
                    ' ExecuteNonQuery and share the same @CANTIDAD value.
                    If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"), codEmpresa) = 1 Then

                        'Descontamos a la Sucursal de el producto
                        sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD" _
                        & " WHERE CODPRODUCTO = " & dtMateriaPrima.Rows(ii).Item("CODPRODUCTO") & " AND CODSUCURSAL = " _
                        & dtMateriaPrima.Rows(ii).Item("CODSUCURSAL") & " "

                    End If

                    'Insertamos las materias primas de la Orden
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CANTIDAD", SqlDbType.VarChar).Value = cantidad
                    cmd.Parameters.Add("@COSTO", SqlDbType.VarChar).Value = costo
                    cmd.ExecuteNonQuery()

                Next

            Next
            ' Clears the parameters so they are not carried into the audit call, which receives
            ' this command.
            cmd.Parameters.Clear()

            'Auditoria
            auditoria.InsertarMovimiento("Orden de Producción", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                         numeroGenerado & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, _
                                         cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Insertar = codigoGenerado
        Catch ex As Exception
            Try
                ' If the rollback itself fails while the transaction is still tied to its
                ' connection, both errors are shown and 0 is returned at once; otherwise execution
                ' falls through to show only the original error.
                myTrans.Rollback("InsertarOrden")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    MsgBox(ex.ToString & vbCrLf & ex2.ToString)
                    Insertar = 0
                    Exit Function
                End If
            End Try

            MsgBox(ex.ToString)
            Insertar = 0
        Finally
            ' Runs on success and on failure, so the shared connection is handed back to ser on
            ' every path.
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Puts raw-material stock back, deletes the order's raw-material rows, detail rows and header,
    ''' then audits and commits, all in one transaction. Returns True on success and False after a
    ''' rollback, without showing a message.
    ''' </summary>
    Public Function Eliminar(ByVal codOrden As Long, ByVal numero As String, ByVal codSucursal As Long, _
                             ByVal codComprobante As Long, ByVal codProveedor As Long, ByVal fecha As String, _
                             ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, _
                             ByVal cotizacion2 As String, ByVal dtProductos As DataTable, _
                             ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        Call ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Mirrors the decrement in Insertar, adding each quantity back to the branch named on
            ' its own row. The ACTUALIZARSTOCK check is evaluated now, at deletion, not as it was
            ' when the order was created.
            For i As Integer = 0 To dtMateriaPrima.Rows.Count - 1
                cantidad = dtMateriaPrima.Rows(i).Item("CANTIDAD")
                ' Uses the same comma-to-dot conversion as Insertar, so the rows must hold
                ' comma-decimal text, for example "2,5" is sent as "2.5".
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", _
                                         dtMateriaPrima.Rows(i).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                    'Aumentamos a la Sucursal de el producto
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" _
                        & " WHERE CODSUCURSAL = " & dtMateriaPrima.Rows(i).Item("CODSUCURSAL") & " AND CODPRODUCTO = " _
                        & dtMateriaPrima.Rows(i).Item("CODPRODUCTO") & " "
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@CANTIDAD", SqlDbType.VarChar).Value = cantidad
                    cmd.ExecuteNonQuery()
                End If

            Next
            cmd.Parameters.Clear()

            sql = ""
            ' The raw-material rows and detail rows are removed before the header row they refer
            ' to.
            sql = "DELETE FROM ORDENPRODUCCIONMATERIAPRIMA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDETALLE WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCION WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'Auditoria
            auditoria.InsertarMovimiento("Orden de Producción", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                         numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, _
                                         cotizacion2, fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                ' Only a SqlException raised by the rollback is caught here; in that case the
                ' function still reaches Return False.
                myTrans.Rollback("EliminarOrden")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function


    ''' <summary>
    ''' Returns the codes of all orders for the company, unordered; on error it shows the message
    ''' and returns the cleared table.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        Call ser.Abrir(sqlc)
        ' Clearing rows keeps the columns from earlier fills, so Fill adds the new rows to the
        ' existing schema.
        dtCodigo.Rows.Clear()
        sql = ""
        sql = "SELECT CODORDENPRODUCCION FROM ORDENPRODUCCION WHERE CODEMPRESA = " & codigo_empresa & ""


        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function


    ''' <summary>
    ''' Returns at most one header row with the names of its branch, voucher type, supplier and
    ''' currency. FECHA is formatted dd/mm/yyyy (style 103). Because every join is INNER, an order
    ''' whose related row is missing returns no rows.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codOrden As Long) As DataTable
        Call ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
            & "T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
            & "OP.NUMEROOP AS NUMERO, CONVERT(VARCHAR(10), OP.FECHAOP, 103) AS FECHA, P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " _
            & "RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, RTRIM(OP.OBSERVACION) AS OBSERVACION, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " _
            & "RTRIM(M.DESMONEDA) AS DESMONEDA, OP.COTIZACION1, OP.COTIZACION2 FROM ORDENPRODUCCION OP INNER JOIN SUCURSAL S ON OP.CODSUCURSAL = S.CODSUCURSAL " _
            & "INNER JOIN TIPOCOMPROBANTE T ON OP.CODCOMPROBANTE = T.CODCOMPROBANTE INNER JOIN PROVEEDOR P ON OP.CODPROVEEDOR = P.CODPROVEEDOR " _
            & "INNER JOIN MONEDA M ON OP.CODMONEDA = M.CODMONEDA WHERE OP.CODORDENPRODUCCION = " & codOrden & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion
    End Function


    ''' <summary>
    ''' Product lines of one order in the order of CODLINEA, which Insertar fills from each product
    ''' row's LIN value.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codOrden As Long) As DataTable
        Call ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT OD.CODFORMULA, OD.CODPRODUCTO, OD.CANTIDAD, OD.COSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO " _
            & "FROM ORDENPRODUCCIONDETALLE OD INNER JOIN PRODUCTOS P ON OD.CODPRODUCTO = P.CODPRODUCTO " _
            & "WHERE OD.CODORDENPRODUCCION = " & codOrden & " ORDER BY OD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto
    End Function


    ''' <summary>
    ''' Aliases CODPRODUCTOMATERIAPRIMA as CODPRODUCTO and COSTO as COSTOPROMEDIO so the columns
    ''' share names with DsMateriaPrima's result. Both methods fill the same dtMateriaPrima object;
    ''' Fill adds columns that are missing, so after calling both, the table holds the columns of
    ''' both queries.
    ''' </summary>
    Public Function DsRecorrerMateriaPrima(ByVal codOrden As Long) As DataTable
        Call ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        sql = " SELECT MT.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " _
            & "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
            & " MT.CODPRODUCTOMATERIAPRIMA AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " _
            & " U.CODMEDIDA AS CODMEDIDA, RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA, " _
            & " RTRIM(P.DESPRODUCTO) AS PRODUCTO, MT.CANTIDAD, MT.COSTO AS COSTOPROMEDIO " _
            & " FROM ORDENPRODUCCIONMATERIAPRIMA MT INNER JOIN SUCURSAL S ON S.CODSUCURSAL = MT.CODSUCURSAL " _
            & " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = MT.CODPRODUCTOMATERIAPRIMA " _
            & " INNER JOIN UNIDADMEDIDA U ON U.CODMEDIDA = P.CODMEDIDA " _
            & " WHERE CODORDENPRODUCCION = " & codOrden & " " _
            & " ORDER BY MT.CODLINEA "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtMateriaPrima
    End Function


    ''' <summary>
    ''' Lists the raw materials of every active formula (ESTADO = 1) for the product and company, in
    ''' formula line order, together with a STOCK column.
    ''' </summary>
    Public Function DsMateriaPrima(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, _
                                   ByVal codEmpresa As Long, ByVal cantidad As String) As DataTable

        Call ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, " _
            & "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, P.ULTIMOCOSTO, " _
            & "ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " _
            & "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) " _
            & "WHEN 1 THEN " _
                & "ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & " " _
                & "AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) " _
                & "END) AS STOCK " _
            & "FROM PRODUCCIONFORMULA PF INNER JOIN PRODUCCIONFORMULADETALLE PFD ON PF.CODFORMULA = PFD.CODFORMULA " _
            & "INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " _
            & "INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " _
            & "WHERE PF.ESTADO = 1 " _
            & "AND PF.CODPRODUCTO = " & codigo_producto & " AND PF.CODEMPRESA = " & codEmpresa & " " _
            & "ORDER BY PFD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' cantidad is bound as VarChar and multiplied on the server, so it must already use a
            ' dot as its decimal separator.
            cmd.Parameters.Add("@CANTIDAD", SqlDbType.VarChar).Value = cantidad & ""
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtMateriaPrima
    End Function


    ''' <summary>
    ''' Returns the branches that belong to the given branch through CODSUCURSALPERTENECE and hold a
    ''' positive quantity of the product, smallest stock first. The given branch itself appears only
    ''' if its own CODSUCURSALPERTENECE points to itself.
    ''' </summary>
    Public Function DsMateriaPrimaSucursal(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long) As DataTable

        Call ser.Abrir(sqlc)
        dtMateriaPrimaSucursal.Rows.Clear()
        sql = ""
        sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
            & "PS.CANTIDAD " _
            & "FROM PRODUCTOSUCURSAL PS INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " _
            & "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " AND PS.CODPRODUCTO = " & codigo_producto & " " _
            & "AND PS.CANTIDAD > 0 ORDER BY PS.CANTIDAD ASC"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' On error the message is shown and the table is returned with the rows it had when
            ' Fill stopped, which is none when the query itself fails.
            da.Fill(dtMateriaPrimaSucursal)
        Catch ex As Exception

            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtMateriaPrimaSucursal
    End Function


End Class
