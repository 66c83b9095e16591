' Stores and reads factory production orders in SQL Server. Insertar writes one order header, its
' produced-product lines and its raw-material lines in a single transaction, and can lower branch
' stock for each ingredient; Eliminar puts that stock back and then deletes the lines and the
' header. The DsRecorrer functions reload a saved order for display, and DsMateriaPrima,
' DsMateriaPrimaFormula and DsMateriaPrimaSucursal look up formula ingredients and branch stock
' before an order is built. Every method shares one connection, command, transaction and set of
' working strings and tables, so calls must run one at a time; each passes sqlc to ser.Abrir first
' and to ser.Cerrar in its Finally block.
Imports System.Data.SqlClient
Imports System.Globalization

Public Class OrdenProduccionFabrica

    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD

    ''' <summary>
    ''' One connection and one command serve every method; each method sets cmd.Connection again
    ''' before it runs SQL.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Set only by Insertar and Eliminar, which roll back by the names given to BeginTransaction.
    ''' </summary>
    Private myTrans As SqlTransaction
    Dim sql As String
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Working strings for quantity and cost while their separators are rewritten before parsing.
    ''' </summary>
    Dim cantidad As String, costopromedio As String, costo As String

    ''' <summary>
    ''' These tables are reused: each Ds method clears the rows and refills the same instance, so a
    ''' reference returned earlier shows the newer result after the next call. Rows.Clear keeps the
    ''' columns, so dtMateriaPrima can end up holding the columns of every query that has filled it.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtMateriaPrima As New DataTable("MATERIAPRIMA")
    Dim dtMateriaPrimaSucursal As New DataTable("MATERIAPRIMASUCURSAL")

    ''' <summary>
    ''' Creates the command and connection objects that all methods reuse; the connection is handed
    ''' to ser.Abrir before each use.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Float allows a sign, a decimal point and an exponent but no thousands separator, and the
    ''' invariant culture needs "." as the decimal mark, so "1234.56" parses and "1.234,56" throws.
    ''' The callers therefore rewrite comma-decimal strings first. Nothing or an empty string raises
    ''' an exception.
    ''' </summary>
    Private Function ConvertirDecimal(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the new CODORDENPRODUCCION. codSucursal goes on the header, and codSucursalPertenece
    ''' together with the IP selects the DETPC numbering row. cotizacion1 and cotizacion2 reach
    ''' ConvertirDecimal without the separator rewrite, so they must already be in invariant form
    ''' such as "1250.5". On error the Catch returns False, which becomes 0 for this Long result.
    ''' </summary>
    Function Insertar(ByVal codSucursal As Long, ByVal codSucursalPertenece As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, _
  ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
  ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long

        Dim codigo As Long, numero As String
        ser.Abrir(sqlc)

        ' The transaction is named, so the Catch block can roll it back by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            ' One batch assigns the internal code and the visible number. @CODIGO is MAX+1 read
            ' with UPDLOCK and HOLDLOCK, which keeps the range locked until the transaction ends,
            ' so two inserts cannot take the same code. @NUMORDEN starts at DETPC.ULTIMO+1, or at
            ' 1 when no DETPC row matches. The loop then moves past numbers already used for this
            ' CODCOMPROBANTE: with ULTIMO 41 and orders 42 and 43 present, 44 is used. After that
            ' the header is inserted, ULTIMO is set to 44, and the code and number are returned.
            sql = " DECLARE @EXISTE INTEGER, " & ControlChars.NewLine & _
                  "       @CONDICION INTEGER, " & ControlChars.NewLine & _
                  "       @NUMEROCOMPROBANTE INTEGER, " & ControlChars.NewLine & _
                  "       @NUMORDEN INTEGER, " & ControlChars.NewLine & _
                  "       @CODIGO AS NUMERIC(18) " & ControlChars.NewLine & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODORDENPRODUCCION), 0) + 1 FROM ORDENPRODUCCIONFABRICA WITH (UPDLOCK, HOLDLOCK)) " & ControlChars.NewLine & _
                  "       SET @CONDICION = 10 " & ControlChars.NewLine & _
                  "       SET @NUMORDEN = ISNULL((SELECT D.ULTIMO+1 AS ULTIMO FROM DETPC D " & ControlChars.NewLine & _
                  "       WHERE D.CODEMPRESA = " & codEmpresa & " " & ControlChars.NewLine & _
                  "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & ControlChars.NewLine & _
                  "       AND D.IP = @IP " & ControlChars.NewLine & _
                  "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & ControlChars.NewLine & _
                  "       WHILE @CONDICION = 10 " & ControlChars.NewLine & _
                  "	    BEGIN " & ControlChars.NewLine & _
                  "		    SELECT @EXISTE=ISNULL(MAX(CODORDENPRODUCCION),0) FROM ORDENPRODUCCIONFABRICA " & ControlChars.NewLine & _
                  "           WHERE NUMEROOP = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & " " & ControlChars.NewLine & _
                  "		    IF @EXISTE = 0 " & ControlChars.NewLine & _
                  "			BEGIN " & ControlChars.NewLine & _
                  "			    SET @NUMEROCOMPROBANTE = @NUMORDEN " & ControlChars.NewLine & _
                  "				SET @CONDICION=20 " & ControlChars.NewLine & _
                  "			END " & ControlChars.NewLine & _
                  "		    ELSE " & ControlChars.NewLine & _
                  "			BEGIN " & ControlChars.NewLine & _
                  "				SET @NUMORDEN=@NUMORDEN + 1 " & ControlChars.NewLine & _
                  "			END " & ControlChars.NewLine & _
                  "		END " & ControlChars.NewLine & _
                  "   INSERT INTO ORDENPRODUCCIONFABRICA(CODORDENPRODUCCION, CODSUCURSAL, CODCOMPROBANTE, " & ControlChars.NewLine & _
                  "   NUMEROOP, FECHAOP, CODPROVEEDOR, OBSERVACION, CODMONEDA, COTIZACION1, COTIZACION2, " & ControlChars.NewLine & _
                  "   FECGRA, CODUSUARIO, CODEMPRESA)" & ControlChars.NewLine & _
                  "   VALUES(@CODIGO, " & codSucursal & ", " & codComprobante & ", " & ControlChars.NewLine & _
                  "   @NUMEROCOMPROBANTE, @FECHA, " & codProveedor & ", @OBSERVACION, " & codMoneda & ", " & ControlChars.NewLine & _
                  "   @COTIZACION1, @COTIZACION2, GETDATE(), " & codUsuario & ", " & codEmpresa & ") " & ControlChars.NewLine & _
                  "   UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & ControlChars.NewLine & _
                  "   WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & ControlChars.NewLine & _
                  "   AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
                  "    SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing IP, date or note is sent as an empty string. @FECHA stays text, so SQL
            ' Server converts it when it stores the value.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@OBSERVACION", If(observacion, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", ConvertirDecimal(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", ConvertirDecimal(cotizacion2))

            ' Reads the single row from the batch's final SELECT. When there is no row, codigo
            ' keeps 0 and numero stays Nothing. The reader has to be closed before cmd runs again
            ' on this connection.
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                numero = dr.Item("NUMERO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            ' Each product row needs the columns CODPRODUCTO, LIN, CANTIDAD, COSTO and CODFORMULA.
            ' LIN is stored as CODLINEA, which DsRecorrerProductos later sorts by.
            For i = 0 To dtProductos.Rows.Count - 1

                ' The cell becomes a string and is rewritten from comma-decimal form: "1.250,75"
                ' loses its dots to give "1250,75", and the comma becomes a point to give
                ' "1250.75", which ConvertirDecimal reads as 1250.75. A DBNull cell fails here.
                cantidad = dtProductos.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtProductos.Rows(i).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENPRODUCCIONDETALLEFABRICA(CODORDENPRODUCCION, CODPRODUCTO, CODLINEA, CANTIDAD, COSTO, CODFORMULA) " & _
                "VALUES(" & codigo & ", @CODPRODUCTO, @LIN, " & _
                "@CANTIDAD, @COSTO, @CODFORMULA)"

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtProductos.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@LIN", dtProductos.Rows(i).Item("LIN"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ConvertirDecimal(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", ConvertirDecimal(costo))
                cmd.Parameters.AddWithValue("@CODFORMULA", dtProductos.Rows(i).Item("CODFORMULA"))
                cmd.ExecuteNonQuery()

            Next

            ' Raw-material rows also need CODSUCURSAL, which is stored per line, so an ingredient
            ' can come from a branch other than the header's.
            For ii = 0 To dtMateriaPrima.Rows.Count - 1

                cantidad = dtMateriaPrima.Rows(ii).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costo = dtMateriaPrima.Rows(ii).Item("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO ORDENPRODUCCIONMATERIAPRIMAFABRICA(CODORDENPRODUCCION, " & _
                " CODPRODUCTOMATERIAPRIMA, CODSUCURSAL, CODLINEA, CANTIDAD, COSTO) " & _
                "VALUES(" & codigo & ", " & " @CODPRODUCTO, @CODSUCURSAL, @LIN, " & _
                "@CANTIDAD, @COSTO)"

                ' When funcion.Validar_Tabla returns 1 for the product's ACTUALIZARSTOCK value, a
                ' stock decrement for that row's branch is appended to the same batch. It reuses
                ' @CANTIDAD, @CODPRODUCTO and @CODSUCURSAL, so the line insert and the stock
                ' change run together. Eliminar adds the same quantity back under the same test.
                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"), codEmpresa) = 1 Then
                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL "
                End If

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtMateriaPrima.Rows(ii).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(ii).Item("CODSUCURSAL"))
                cmd.Parameters.AddWithValue("@LIN", dtMateriaPrima.Rows(ii).Item("LIN"))
                cmd.Parameters.AddWithValue("@CANTIDAD", ConvertirDecimal(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", ConvertirDecimal(costo))
                cmd.ExecuteNonQuery()

            Next
            cmd.Parameters.Clear()
            ' The audit entry gets cmd, which still carries the open transaction. It records the
            ' order number, the branch, comprobante and currency descriptions, both rates and the
            ' raw-material row count. The byte flags are 1,0,0 here and 0,0,1 in Eliminar.
            auditoria.InsertarMovimiento("Orden de Producción", _
            funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
            funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", _
            funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, _
            fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, CByte(1), CByte(0), CByte(0), codUsuario, codEmpresa, cmd)

            ' Commit happens only after the header, every line and the audit entry have succeeded;
            ' any exception before this point goes to the rollback.
            myTrans.Commit()
            Return codigo
        Catch ex As Exception
            Try
                ' If the rollback itself fails, the method returns at once while the transaction
                ' still has a connection; otherwise it shows the original error and returns.
                Me.myTrans.Rollback("InsertarOrden")
            Catch
                If Me.myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on every path, including the Returns inside Try and Catch, so the shared
            ' connection is always passed to ser.Cerrar.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Stock is restored from the dtMateriaPrima the caller passes in, not from rows read here.
    ''' That table needs CODPRODUCTO, CODSUCURSAL and CANTIDAD, which DsRecorrerMateriaPrima
    ''' provides. Returns True after commit and False after any error, with no message shown.
    ''' </summary>
    Function Eliminar(ByVal codOrden As Long, ByVal numero As String, ByVal codSucursal As Long, ByVal codComprobante As Long, ByVal codProveedor As Long, _
  ByVal fecha As String, ByVal observacion As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
  ByVal dtProductos As DataTable, ByVal dtMateriaPrima As DataTable, ByVal codigo_ip As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            Dim i As Integer

            ' Stock is added back before any rows are deleted. The quantity string gets the same
            ' comma-decimal rewrite as in Insertar, so "12,5" becomes 12.5.
            For i = 0 To dtMateriaPrima.Rows.Count - 1
                cantidad = dtMateriaPrima.Rows(i).Item("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                If funcion.Validar_Tabla("ACTUALIZARSTOCK", "PRODUCTOS", "CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"), codEmpresa) = 1 Then

                    sql = ""
                    sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD WHERE CODSUCURSAL = @CODSUCURSAL AND CODPRODUCTO = @CODPRODUCTO "
                    cmd.CommandText = sql
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@CANTIDAD", ConvertirDecimal(cantidad))
                    cmd.Parameters.AddWithValue("@CODSUCURSAL", dtMateriaPrima.Rows(i).Item("CODSUCURSAL"))
                    cmd.Parameters.AddWithValue("@CODPRODUCTO", dtMateriaPrima.Rows(i).Item("CODPRODUCTO"))
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()

                End If

            Next

            ' Raw-material lines and product lines are deleted before the header.
            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONDETALLEFABRICA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENPRODUCCIONFABRICA WHERE CODORDENPRODUCCION = " & codOrden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Same audit call as Insertar, written inside this transaction with the deletion flag
            ' set.
            auditoria.InsertarMovimiento("Orden de Producción", _
            funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
            funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", _
            funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, _
            fecha, Now.ToShortDateString, "", 0, dtMateriaPrima.Rows.Count, CByte(0), CByte(0), CByte(1), codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                Me.myTrans.Rollback("EliminarOrden")
            Catch ex2 As Exception
                If Me.myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the code of every order for the company. There is no ORDER BY, so the server decides
    ''' the row order. On error the message is shown and the cleared, possibly empty, table is
    ''' returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""
        sql = "SELECT CODORDENPRODUCCION FROM ORDENPRODUCCIONFABRICA WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Loads one order's header joined to its branch, comprobante type, provider and currency.
    ''' Because the joins are INNER, a missing row in any of those tables gives an empty result.
    ''' FECHA is formatted with style 103 as dd/mm/yyyy text, and PROVEEDOR is the surname, a space
    ''' and the first name.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        "T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
        "OP.NUMEROOP AS NUMERO, CONVERT(VARCHAR(10), OP.FECHAOP, 103) AS FECHA, P.CODPROVEEDOR, " & _
        "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.APELLIDO)+' '+RTRIM(P.NOMBRE) AS PROVEEDOR, " & _
        "RTRIM(OP.OBSERVACION) AS OBSERVACION, M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
        "RTRIM(M.DESMONEDA) AS DESMONEDA, OP.COTIZACION1, OP.COTIZACION2 " & _
        "FROM ORDENPRODUCCIONFABRICA OP INNER JOIN SUCURSAL S ON OP.CODSUCURSAL = S.CODSUCURSAL " & _
        "INNER JOIN TIPOCOMPROBANTE T ON OP.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
        "INNER JOIN PROVEEDOR P ON OP.CODPROVEEDOR = P.CODPROVEEDOR " & _
        "INNER JOIN MONEDA M ON OP.CODMONEDA = M.CODMONEDA " & _
        "WHERE OP.CODORDENPRODUCCION = " & codOrden & ""
        Try

            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Product lines of one order, sorted by the CODLINEA saved from each row's LIN in Insertar.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT OD.CODFORMULA, OD.CODPRODUCTO, OD.CANTIDAD, OD.COSTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
        "RTRIM(P.DESPRODUCTO) AS PRODUCTO " & _
        "FROM ORDENPRODUCCIONDETALLEFABRICA OD INNER JOIN PRODUCTOS P ON OD.CODPRODUCTO = P.CODPRODUCTO " & _
        "WHERE OD.CODORDENPRODUCCION = " & codOrden & " ORDER BY OD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProducto
    End Function

    ''' <summary>
    ''' Raw-material lines with branch and unit of measure. CODPRODUCTOMATERIAPRIMA is aliased to
    ''' CODPRODUCTO, the name Eliminar reads, and the stored COSTO comes back as COSTOPROMEDIO.
    ''' </summary>
    Public Function DsRecorrerMateriaPrima(ByVal codOrden As Long) As DataTable
        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        sql = " SELECT MT.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
        " MT.CODPRODUCTOMATERIAPRIMA AS CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
        " U.CODMEDIDA AS CODMEDIDA, RTRIM(U.NUMMEDIDA) AS NUMMEDIDA, RTRIM(U.DESMEDIDA) AS DESMEDIDA, " & _
        " RTRIM(P.DESPRODUCTO) AS PRODUCTOMP, MT.CANTIDAD, MT.COSTO AS COSTOPROMEDIO " & _
        " FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA MT INNER JOIN SUCURSAL S ON S.CODSUCURSAL = MT.CODSUCURSAL " & _
        " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = MT.CODPRODUCTOMATERIAPRIMA " & _
        " INNER JOIN UNIDADMEDIDA U ON U.CODMEDIDA = P.CODMEDIDA " & _
        " WHERE CODORDENPRODUCCION = " & codOrden & " " & _
        " ORDER BY MT.CODLINEA "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima
    End Function

    Public Function DsMateriaPrima(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal codEmpresa As Long, cantidad As String) As DataTable
        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        sql = "SELECT PFD.CODPRODUCTO AS CODPRODUCTO , PFD.CANTIDAD, P.CODMEDIDA," & _
              "PF.CODPRODUCTO AS PRODUCTO ,PF.RENDIMIENTO AS RENDIMIENTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "RTRIM(P.DESPRODUCTO) AS PRODUCTOMP, P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " & _
              "P.CODMONEDA, M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
              "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) " & _
              "WHEN 1 THEN ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & _
              " AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) END) AS STOCK " & _
              "FROM PRODUCCIONFORMULAFABRICA PFF " & _
              " INNER JOIN PRODUCCIONFORMULAPRODUCTOFABRICA PF ON PF.CODFORMULA = PFF.CODFORMULA " & _
              " INNER JOIN PRODUCCIONFORMULADETALLEFABRICA PFD ON PF.CODFORMULA = PFD.CODFORMULA" & _
              " INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
              "WHERE PFF.ESTADO = 1 AND PF.CODPRODUCTO = " & codigo_producto & " AND PFF.CODEMPRESA = " & codEmpresa & " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' The parameters are cleared first so that none left by an earlier method stays on the
            ' shared command.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDAD", ConvertirDecimal(cantidad))
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima

    End Function

    'Carga las materias primas de acuerdom al codigo de la formula
    Public Function DsMateriaPrimaFormula(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long, ByVal codEmpresa As Long, ByVal cantidad As String) As DataTable
        ser.Abrir(sqlc)
        dtMateriaPrima.Rows.Clear()
        sql = ""
        sql = "SELECT PFD.CODPRODUCTO AS CODPRODUCTO , PFD.CANTIDAD, P.CODMEDIDA," & _
              "PF.CODPRODUCTO AS PRODUCTO ,PF.RENDIMIENTO AS RENDIMIENTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "RTRIM(P.DESPRODUCTO) AS PRODUCTO, P.ULTIMOCOSTO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO, " & _
              "P.CODMONEDA, M.CODMEDIDA, RTRIM(M.NUMMEDIDA) AS NUMMEDIDA, RTRIM(M.DESMEDIDA) AS DESMEDIDA, " & _
              "(CASE P.ACTUALIZARSTOCK WHEN 0 THEN (PFD.CANTIDAD * @CANTIDAD) " & _
              "WHEN 1 THEN ISNULL((SELECT PS.CANTIDAD FROM PRODUCTOSUCURSAL PS WHERE PS.CODSUCURSAL = " & codigo_Sucursal & _
              " AND PS.CODPRODUCTO = PFD.CODPRODUCTO), 0) END) AS STOCK " & _
              "FROM PRODUCCIONFORMULAFABRICA PFF " & _
              " INNER JOIN PRODUCCIONFORMULAPRODUCTOFABRICA PF ON PF.CODFORMULA = PFF.CODFORMULA " & _
              " INNER JOIN PRODUCCIONFORMULADETALLEFABRICA PFD ON PF.CODFORMULA = PFD.CODFORMULA" & _
              " INNER JOIN PRODUCTOS P ON PFD.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN UNIDADMEDIDA M ON P.CODMEDIDA = M.CODMEDIDA " & _
              "WHERE PFF.ESTADO = 1 AND PFF.CODFORMULA = " & codigo_producto & " AND PFF.CODEMPRESA = " & codEmpresa & " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDAD", ConvertirDecimal(cantidad))
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrima)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrima

    End Function

    ''' <summary>
    ''' Because these fields are in scope, the For loops in Insertar reuse them as counters;
    ''' Eliminar declares its own local i instead.
    ''' </summary>
    Dim i As Integer
    Dim ii As Integer

    ''' <summary>
    ''' Lists the branches whose CODSUCURSALPERTENECE is codigo_Sucursal and that hold a positive
    ''' quantity of the product. They are sorted from smallest to largest quantity.
    ''' </summary>
    Public Function DsMateriaPrimaSucursal(ByVal codigo_producto As Long, ByVal codigo_Sucursal As Long) As DataTable
        ser.Abrir(sqlc)
        dtMateriaPrimaSucursal.Rows.Clear()
        sql = ""
        sql = "SELECT PS.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "PS.CANTIDAD FROM PRODUCTOSUCURSAL PS " & _
              "INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PS.CODSUCURSAL " & _
              "WHERE S.CODSUCURSALPERTENECE = " & codigo_Sucursal & " AND PS.CODPRODUCTO = " & codigo_producto & " AND PS.CANTIDAD > 0 " & _
              "ORDER BY PS.CANTIDAD ASC"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtMateriaPrimaSucursal)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtMateriaPrimaSucursal
    End Function

End Class
