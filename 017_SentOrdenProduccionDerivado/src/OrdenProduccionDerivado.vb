' Records, lists and deletes derived production orders in SQL Server and keeps the branch stock of
' their raw materials in step. Insertar writes a header row, one detail row per product and the
' order's raw-material rows in one transaction, and takes stock off where the product tracks it.
' Eliminar puts that stock back and removes the same rows in the reverse order. The DsRecorrer
' functions reload a saved order's header, products and raw materials. DsMateriaPrima and
' DsMateriaPrimaSucursal read a formula's ingredients and per-branch stock while an order is being
' prepared. All methods share one connection, one command and the field DataTables, so calls on
' one instance must run one at a time.
Imports System.Data.SqlClient
Imports System.Globalization

Public Class OrdenProduccionDerivado

#Region "Campos"
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' One connection and one command serve every method. Each method opens the connection through
    ''' ser.Abrir and closes it through ser.Cerrar in its Finally block.
    ''' </summary>
    Private sqlc As New SqlClient.SqlConnection
    Private cmd As New SqlCommand
    ''' <summary>
    ''' Set afresh by Insertar and Eliminar and attached to cmd, so the reader, the stock updates
    ''' and the audit call in those methods all run inside it.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Scratch text for a row's quantity and cost while their separators are rewritten for ANumero,
    ''' reused across rows and methods.
    ''' </summary>
    Private cantidad As String
    Private costopromedio As String
    Private costo As String
    ''' <summary>
    ''' Each listing method clears the rows of its table and refills it, so a table returned earlier
    ''' changes under its caller on the next call. Rows.Clear keeps the columns, and dtMateriaPrima
    ''' is filled by both DsRecorrerMateriaPrima and DsMateriaPrima. After both have run, it carries
    ''' the columns of both queries, with DBNull in the ones the latest query did not return.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtMateriaPrima As New DataTable("MATERIAPRIMA")
    Private dtMateriaPrimaSucursal As New DataTable("MATERIAPRIMASUCURSAL")
    ''' <summary>
    ''' Loop counters used by Insertar; Eliminar declares its own local counter.
    ''' </summary>
    Dim i, ii As Integer
#End Region

#Region "Métodos"

    ''' <summary>
    ''' Returns the new order's CODORDENPRODUCCION, or 0 on failure. Codes start at MAX + 1 over an
    ''' empty table, so a real code is at least 1 and 0 cannot be mistaken for one. The header batch
    ''' must run first, because every detail and raw-material row needs the code it returns.
    ''' </summary>
    Public Function Insertar(ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, ByVal codComprobante As Long, _
                             ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, _
                             ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                             ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, _
                             ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long

        ser.Abrir(sqlc)
        ' The transaction is named so the Catch can roll it back by the same name. It covers the
        ' header batch, every detail row, the stock updates and the audit call that receives cmd.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' UPDLOCK, HOLDLOCK on the MAX read hold their locks until commit, so a second insert
            ' waits instead of reading the same MAX. The visible number starts at DETPC.ULTIMO + 1
            ' for this company, owning branch, IP and voucher type, or at 1 when there is no DETPC
            ' row. The WHILE then steps past numbers already used for that voucher type. For
            ' example, with ULTIMO 41 and number 42 taken, 43 is stored and written back to
            ' ULTIMO.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
                  "       @CONDICION INTEGER, " & vbCrLf & _
                  "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
                  "       @NUMORDEN INTEGER, " & vbCrLf & _
                  "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODORDENPRODUCCION), 0) + 1 FROM ORDENPRODUCCIONDERIVADO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                  "       SET @CONDICION = 10 " & vbCrLf & _
                  "       SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1, 1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                  "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
                  "       AND D.IP = @IP " & vbCrLf & _
                  "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
                  "       WHILE @CONDICION = 10 " & vbCrLf & _
                  "	    BEGIN " & vbCrLf & _
                  "		    SELECT @EXISTE=ISNULL(MAX(CODORDENPRODUCCION),0) FROM ORDENPRODUCCIONDERIVADO " & vbCrLf & _
                  "           WHERE NUMEROOP = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                  "		    IF @EXISTE = 0 " & vbCrLf & _
                  "			BEGIN " & vbCrLf & _
                  "			    SET @NUMEROCOMPROBANTE = @NUMORDEN " & vbCrLf & _
                  "				SET @CONDICION=20 " & vbCrLf & _
                  "			END " & vbCrLf & _
                  "		    ELSE " & vbCrLf & _
                  "			BEGIN " & vbCrLf & _
                  "				SET @NUMORDEN=@NUMORDEN + 1 " & vbCrLf & _
                  "			END " & vbCrLf & _
                  "		END " & vbCrLf & _
                  "   INSERT INTO ORDENPRODUCCIONDERIVADO(CODORDENPRODUCCION, CODSUCURSAL, CODCOMPROBANTE, " & vbCrLf & _
                  "   NUMEROOP, FECHAOP, CODPROVEEDOR, OBSERVACION, CODMONEDA, COTIZACION1, COTIZACION2, " & vbCrLf & _
                  "   FECGRA, CODUSUARIO, CODEMPRESA)" & vbCrLf & _
                  "   VALUES(@CODIGO, " & codSucursal & ", " & codComprobante & ", " & vbCrLf & _
                  "   @NUMEROCOMPROBANTE, @FECHA, " & codProveedor & ", @OBSERVACION, " & codMoneda & ", " & vbCrLf & _
                  "   @COTIZACION1, @COTIZACION2, GETDATE(), " & codUsuario & ", " & codEmpresa & ") " & vbCrLf & _
                  "   UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                  "   WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "   AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
                  "    SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            ' Only text values go in as parameters; the numeric codes are joined into the text.
            ' When no DETPC row matches, the final UPDATE changes nothing, so the next order again
            ' starts its search at 1 and the loop walks past every number already taken.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", If(cotizacion1, ""))
            cmd.Parameters.AddWithValue("@COTIZACION2", If(cotizacion2, ""))
            ' The batch's only result set comes from its last SELECT, with the new code and the
            ' visible number. Numero is used only for the audit entry.
            dr = cmd.ExecuteReader
            Dim codOrden As Long
            Dim Numero As String
            If dr.HasRows Then
                dr.Read()
                codOrden = dr("CODIGO")
                Numero = dr("NUMERO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            ' Quantities and costs arrive as text with a dot for thousands and a comma for
            ' decimals. Stripping the dots and then turning the comma into a dot gives invariant
            ' text: "1.234,56" becomes "1234,56", then "1234.56", which ANumero parses as 1234.56.
            ' For this reason the input must not use a dot as its decimal point.
            For i = 0 To dtProductos.Rows.Count - 1
                cantidad = dtProductos.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = dtProductos.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENPRODUCCIONDERIVADODETALLE(CODORDENPRODUCCION, CODPRODUCTO, CODLINEA, CANTIDAD, COSTO, CODFORMULA) VALUES(@CODORDEN, @CODPRODUCTO" _
                      & ", @CODLINEA" _
                      & ", @CANTIDAD, @COSTO, @CODFORMULA)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODORDEN", codOrden)
                ' Each product row needs CODPRODUCTO, LIN, CODFORMULA, CANTIDAD and COSTO columns.
                ' LIN is stored as CODLINEA, the column DsRecorrerProductos sorts on.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CODLINEA", dtProductos.Rows(i).Item("LIN"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", ANumero(costo))
                cmd.Parameters.AddWithValue("@CODFORMULA", dtProductos.Rows(i).Item("CODFORMULA"))
                cmd.ExecuteNonQuery()

                ' The raw materials belong to the whole order: they are written, with the first
                ' product's code, and taken off stock once.
                For ii = 0 To dtMateriaPrima.Rows.Count - 1
                    ' When dtProductos has no rows, the outer loop never runs, so no raw material
                    ' is written or deducted even if dtMateriaPrima has rows.
                    If i > 0 Then Exit For

                    cantidad = dtMateriaPrima.Rows(ii).Item("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")
                    costo = dtMateriaPrima.Rows(ii).Item("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    sql = ""
                    sql = "INSERT INTO ORDENPRODUCCIONDERIVADOMATERIAPRIMA(CODORDENPRODUCCION, CODPRODUCTO, CODPRODUCTOMATERIAPRIMA, CODSUCURSAL, CODLINEA, CANTIDAD, COSTO) VALUES(@CODORDEN, @CODPRODUCTO" _
                        & ", @CODPRODUCTOMP, @CODSUCURSALMP, @CODLINEAMP" _
                        & ", @CANTIDADMP, @COSTOMP)"
                    ' The stock UPDATE is appended to the INSERT in the same command, so both
                    ' share its parameters, and only when funcion.Validar_Tabla returns 1 for the
                    ' material's ACTUALIZARSTOCK. It lowers the branch row named by the material's
                    ' own CODSUCURSAL, which can differ from the order's branch. With no matching
                    ' PRODUCTOSUCURSAL row, nothing is deducted.
                    If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                        sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADMP WHERE CODPRODUCTO = @CODPRODUCTOMP AND CODSUCURSAL = @CODSUCURSALMP "
                    End If
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CODORDEN", codOrden)
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTOMP", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"))
                    cmd.Parameters.AddWithValue("@CODSUCURSALMP", dtMateriaPrima.Rows(ii).Item("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODLINEAMP", dtMateriaPrima.Rows(ii).Item("LIN"))
                    cmd.Parameters.AddWithValue("@CANTIDADMP", ANumero(cantidad))
                    cmd.Parameters.AddWithValue("@COSTOMP", ANumero(costo))
                    cmd.ExecuteNonQuery()
                Next
            Next
            cmd.Parameters.Clear()

            ' The audit call is given cmd, which carries the open transaction, and runs before
            ' Commit. It passes 1, 0, 0 after the material count, in the places where Eliminar
            ' passes 0, 0, 1.
            auditoria.InsertarMovimiento("Orden de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), Numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString(), "", 0, dtMateriaPrima.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return codOrden
        Catch ex As Exception
            Try
                ' A rollback undoes the header, the details and the stock changes together. If the
                ' rollback itself fails while the transaction still has a connection, 0 is
                ' returned without a message. Otherwise the error is shown and 0 is returned.
                myTrans.Rollback("InsertarOrden")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Return 0
        Finally
            ' Runs after every Return above, so the connection is closed on both success and
            ' failure.
            ser.Cerrar(sqlc)
        End Try

    End Function

    ''' <summary>
    ''' Undoes an order: returns True after commit and False on failure. The caller supplies the
    ''' order's raw materials, such as the rows from DsRecorrerMateriaPrima with CANTIDAD,
    ''' CODSUCURSAL and CODPRODUCTO. The header values are used only for the audit entry.
    ''' </summary>
    Public Function Eliminar(ByVal codOrden As Long, ByVal numero As String, ByVal codSucursal As Long, ByVal codComprobante As Long, _
                             ByVal codProveedor As Long, ByVal fecha As String, ByVal observacion As String, _
                             ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                             ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, _
                             ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            For i As Integer = 0 To dtMateriaPrima.Rows.Count - 1
                ' CANTIDAD from a loaded row is a number turned into text in the current culture.
                ' The dot and comma rewrite therefore gives the right value only when that culture
                ' writes a comma decimal, e.g. 12.5 shown as "12,5" becomes "12.5".
                cantidad = dtMateriaPrima.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Stock goes back only where the ACTUALIZARSTOCK check returns 1, mirroring
                ' Insertar's deduction, and to the branch stored on each material row.
                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD WHERE CODSUCURSAL = @CODSUCURSAL AND CODPRODUCTO = @CODPRODUCTO "
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(i).Item("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"))
                    cmd.ExecuteNonQuery()

                End If

            Next
            cmd.Parameters.Clear()

            ' Child tables are deleted first and the header last, the reverse of Insertar's
            ' writes, so no detail or raw-material row outlives its header.
            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDERIVADOMATERIAPRIMA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDERIVADODETALLE WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDERIVADO WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarMovimiento("Orden de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString(), "", 0, dtMateriaPrima.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarOrden")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Lists every order code of one company in no fixed order, since the query has no ORDER BY. On
    ''' a query error the message is shown and the table is returned with whatever rows were loaded.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ser.Abrir(sqlc)

        dtCodigo.Rows.Clear()

        sql = ""
        sql = "SELECT CODORDENPRODUCCION FROM ORDENPRODUCCIONDERIVADO WHERE CODEMPRESA = " & codigo_empresa & ""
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
    ''' Loads one order's header with readable names. The inner joins drop the row if its branch,
    ''' voucher type, supplier or currency row is missing, so an empty table can mean either case.
    ''' FECHA is text in style 103, dd/mm/yyyy.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)

        dtDescripcion.Rows.Clear()

        sql = ""
        sql = "SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " _
              & "T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " _
              & "OP.NUMEROOP AS NUMERO, CONVERT(VARCHAR(10), OP.FECHAOP, 103) AS FECHA, P.CODPROVEEDOR, " _
              & "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, " _
              & "RTRIM(OP.OBSERVACION) AS OBSERVACION, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " _
              & "RTRIM(M.DESMONEDA) AS DESMONEDA, OP.COTIZACION1, OP.COTIZACION2 " _
              & "FROM ORDENPRODUCCIONDERIVADO OP INNER JOIN SUCURSAL S " _
              & "ON OP.CODSUCURSAL = S.CODSUCURSAL INNER JOIN TIPOCOMPROBANTE T " _
              & "ON OP.CODCOMPROBANTE = T.CODCOMPROBANTE INNER JOIN PROVEEDOR P " _
              & "ON OP.CODPROVEEDOR = P.CODPROVEEDOR INNER JOIN MONEDA M ON OP.CODMONEDA = M.CODMONEDA " _
              & "WHERE OP.CODORDENPRODUCCION = " & codOrden & ""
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
    ''' Loads an order's products in stored line order, with a NULL cost returned as 0. A product
    ''' missing from PRODUCTOS drops out through the inner join.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)

        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT OD.CODFORMULA, OD.CODPRODUCTO, OD.CANTIDAD, ISNULL(OD.COSTO, 0) AS COSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO FROM ORDENPRODUCCIONDERIVADODETALLE OD INNER JOIN PRODUCTOS P ON OD.CODPRODUCTO = P.CODPRODUCTO WHERE OD.CODORDENPRODUCCION = " & codOrden & " ORDER BY OD.CODLINEA"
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
    ''' Loads the order's raw materials with branch, unit and description. COSTO is returned as
    ''' COSTOPROMEDIO, 0 when NULL, under the name the caller's grid reads.
    ''' </summary>
    Public Function DsRecorrerMateriaPrima(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)

        dtMateriaPrima.Rows.Clear()

        sql = ""
        sql = " SELECT MT.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " MT.CODPRODUCTOMATERIAPRIMA AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              " U.CODMEDIDA AS CODMEDIDA, RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA, " & _
              " RTRIM(P.DESPRODUCTO) AS PRODUCTO, MT.CANTIDAD, ISNULL(MT.COSTO, 0) AS COSTOPROMEDIO " & _
              " FROM ORDENPRODUCCIONDERIVADOMATERIAPRIMA MT INNER JOIN SUCURSAL S ON S.CODSUCURSAL = MT.CODSUCURSAL " & _
              " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = MT.CODPRODUCTOMATERIAPRIMA " & _
              " INNER JOIN UNIDADMEDIDA U ON U.CODMEDIDA = P.CODMEDIDA " & _
              " WHERE CODORDENPRODUCCION = " & codOrden & " " & _
              " ORDER BY MT.CODLINEA "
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
    ''' Returns the ingredients of the active formula (ESTADO = 1) for one product and company, with
    ''' the stock of each. cantidad is the amount to produce, as invariant text like "10" or "2.5".
    ''' </summary>
    Public Function DsMateriaPrima(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal codEmpresa As Long, ByVal cantidad As String, ByVal fecha As String, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As DataTable
        ser.Abrir(sqlc)

        dtMateriaPrima.Rows.Clear()

        sql = ""
        cmd.Parameters.Clear()

        ' The date is compared as text with today's short date in the current culture. For any
        ' other date, stock comes from FN_STOCK_SUCURSAL at that date with the two extra codes.
        ' For today, it is the branch's current PRODUCTOSUCURSAL quantity, or 0 without a row.
        If Not fecha = Now.ToShortDateString Then
            ' A product with ACTUALIZARSTOCK 0 reports as its stock exactly what the order needs:
            ' a formula quantity of 0.5 and cantidad 10 give 5. A flag other than 0 or 1 leaves
            ' STOCK NULL.
            sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
                  "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) WHEN 1 THEN " & _
                  "ISNULL(DBO.FN_STOCK_SUCURSAL(" & codigo_Sucursal & ", PFD.CODPRODUCTO, CAST(@FECHA AS DATETIME), " & CODPOLLITO & ", " & CODPOLLO & "), 0) END) AS STOCK FROM PRODUCCIONDERIVADOFORMULA PF " & _
                  "INNER JOIN PRODUCCIONDERIVADOFORMULADETALLE PFD " & _
                  "ON PF.CODFORMULA = PFD.CODFORMULA " & _
                  "INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " & _
                  "INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
                  "WHERE PF.ESTADO = 1 AND PF.CODPRODUCTO = " & codigo_producto & " " & _
                  "AND PF.CODEMPRESA = " & codEmpresa & " " & _
                  "ORDER BY PFD.CODLINEA"
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
        Else
            sql = "SELECT PFD.CODPRODUCTO, PFD.CANTIDAD, P.CODMEDIDA, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, P.CODMONEDA, M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
                  "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) WHEN 1 THEN " & _
                  "ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & " AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) END) AS STOCK FROM PRODUCCIONDERIVADOFORMULA PF " & _
                  "INNER JOIN PRODUCCIONDERIVADOFORMULADETALLE PFD " & _
                  "ON PF.CODFORMULA = PFD.CODFORMULA " & _
                  "INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " & _
                  "INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
                  "WHERE PF.ESTADO = 1 AND PF.CODPRODUCTO = " & codigo_producto & " " & _
                  "AND PF.CODEMPRESA = " & codEmpresa & " " & _
                  "ORDER BY PFD.CODLINEA"
        End If

        Try
            ' Parsed inside Try, so a cantidad that ANumero can't read shows the error and returns
            ' an empty table instead of throwing. Finally clears the parameters so the next use of
            ' cmd starts clean.
            cmd.Parameters.AddWithValue("@CANTIDAD", ANumero(cantidad))
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima
    End Function

    ''' <summary>
    ''' Lists the branches that belong to codigo_Sucursal and hold the product, lowest quantity
    ''' first. For a date other than today, the amount comes from FN_STOCK_SUCURSAL, but sorting
    ''' still uses the current quantity and branches with none are kept. For today, only branches
    ''' with a current quantity above 0 are returned.
    ''' </summary>
    Public Function DsMateriaPrimaSucursal(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal fecha As String, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As DataTable
        ser.Abrir(sqlc)

        dtMateriaPrimaSucursal.Rows.Clear()

        sql = ""
        cmd.Parameters.Clear()
        If Not fecha = Now.ToShortDateString Then
            sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, ISNULL(DBO.FN_STOCK_SUCURSAL(PS.CODSUCURSAL, PS.CODPRODUCTO, CAST(@FECHA AS DATETIME), " & CODPOLLITO & ", " & CODPOLLO & "), 0) AS CANTIDAD " & _
                  "FROM PRODUCTOSUCURSAL PS INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
                  "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " AND PS.CODPRODUCTO = " & codigo_producto & " " & _
                  "ORDER BY PS.CANTIDAD ASC"
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
        Else
            sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PS.CANTIDAD " & _
                  "FROM PRODUCTOSUCURSAL PS INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
                  "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " AND PS.CODPRODUCTO = " & codigo_producto & " AND PS.CANTIDAD > 0 " & _
                  "ORDER BY PS.CANTIDAD ASC"
        End If

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrimaSucursal)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrimaSucursal
    End Function

    ''' <summary>
    ''' Parses invariant text with NumberStyles.Float, which allows a sign, surrounding spaces, a
    ''' '.' decimal point and an exponent but no grouping marks. That is why callers strip the dots
    ''' first. Empty or badly formed text throws a FormatException.
    ''' </summary>
    Private Function ANumero(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

#End Region

End Class
