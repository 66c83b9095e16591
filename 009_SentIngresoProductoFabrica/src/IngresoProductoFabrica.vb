' Records factory production receipts in SQL Server and reads them back. Insertar writes a header
' with the next free voucher number, then its detail lines, product costs, branch stock and an
' audit entry, all inside one serializable transaction. Eliminar subtracts the stock again and
' deletes the detail rows and then the header in the same way. The read methods refill DataTables
' held in fields, and VerificaCantidad and DevuelveCantidad compare a quantity against a
' production order line and what has already been received. Every method shares one connection,
' one command and the `sql` and `dr` fields, so calls on one instance must not overlap.
Imports System.Data.SqlClient
Public Class IngresoProductoFabrica

    ''' <summary>
    ''' Both objects serve only the audit call at the end of Insertar and Eliminar: `funcion` turns
    ''' branch, voucher-type and currency codes into descriptions, and `auditoria` writes the entry
    ''' using the shared command.
    ''' </summary>
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' Each public method opens `sqlc` through `ser` before any SQL and closes it in its Finally
    ''' block. BeginTransaction needs an open connection, so Abrir must run first.
    ''' </summary>
    Private ser As New BD.ABD
    ''' <summary>
    ''' These are created once in the constructor and reused by every method. The parameter
    ''' collection of `cmd` outlives each call, which is why it is cleared before parameters are
    ''' added.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand

    ''' <summary>
    ''' The transaction exists only from BeginTransaction to Commit or Rollback inside Insertar or
    ''' Eliminar. Every command run in between must carry it.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String

    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    ''' <summary>
    ''' These hold quantity and cost text changed from comma-decimal form to point-decimal form
    ''' before it is sent as a parameter, for example "1.250,75" becomes "1250.75".
    ''' </summary>
    Private cantidad As String
    Private costopromedio As String
    Private costo As String
    ''' <summary>
    ''' These tables are cleared and refilled on each read, and the same instance is returned each
    ''' time. A caller still holding an earlier result will see it replaced by the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtIngresoProducto As New DataTable("INGRESOPRODUCTO")

    ''' <summary>
    ''' `i` is the loop counter in both loops of Insertar, used through `For Me.i`.
    ''' </summary>
    Private i, ii As Integer

    ''' <summary>
    ''' Only creates the objects and does not open anything. The connection is opened later, per
    ''' call, through `ser`.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Returns the new CODINGRESOPROTER, or 0 on any failure. Each row of dtDetalle needs the
    ''' columns Cantidad, Costo, LIN, CODPRODUCTO and CODORDEN, and `fecha` must be readable by
    ''' CDate. codSucursalPertenece picks the voucher counter in DETPC, while codSucursal is stored
    ''' on the header and receives the stock.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codSucursalPertenece As Long, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable, ByVal codigo_ip As String) As Long
        ser.Abrir(sqlc)
        ' Serializable isolation holds the range read by MAX and the counter lookup until commit.
        ' The transaction name is reused by the Rollback call below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.Serializable, "InsertarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim codIngreso As Long
            Dim numero As String
            Dim dia As String
            sql = ""
            ' One batch does all of this. The new code is MAX(CODINGRESOPROTER)+1 read under
            ' UPDLOCK, HOLDLOCK, so a concurrent insert waits. The number starts at
            ' DETPC.ULTIMO+1, or at 1 when no counter row matches company, branch, IP and voucher
            ' type. It then rises until no header of that voucher type uses it: with ULTIMO 41 and
            ' numbers 42 and 43 taken, 44 is chosen. The header is inserted, ULTIMO is set to 44,
            ' and code and number come back as one row.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
                "       @CONDICION INTEGER, " & vbCrLf & _
                "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
                "       @NUMERO INTEGER, " & vbCrLf & _
                "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
                "       SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1 FROM PRODUCCIONINGRESOPRODUCTOFABRICA WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                "       SET @CONDICION = 10 " & vbCrLf & _
                "       SET @NUMERO = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
                "       AND D.IP = @IP " & vbCrLf & _
                "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
                "       WHILE @CONDICION = 10 " & vbCrLf & _
                "	    BEGIN " & vbCrLf & _
                "		    SELECT @EXISTE=ISNULL(MAX(CODINGRESOPROTER),0) " & vbCrLf & _
                "           FROM PRODUCCIONINGRESOPRODUCTOFABRICA " & vbCrLf & _
                "           WHERE NUMCOMPROBANTE =@NUMERO AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                "		    IF @EXISTE = 0 " & vbCrLf & _
                "			BEGIN " & vbCrLf & _
                "				SET @NUMEROCOMPROBANTE = @NUMERO " & vbCrLf & _
                "				SET @CONDICION=20 " & vbCrLf & _
                "			END " & vbCrLf & _
                "		ELSE " & vbCrLf & _
                "			BEGIN " & vbCrLf & _
                "				SET @NUMERO=@NUMERO + 1 " & vbCrLf & _
                "			END " & vbCrLf & _
                "		END " & vbCrLf & _
                "       INSERT INTO PRODUCCIONINGRESOPRODUCTOFABRICA(CODINGRESOPROTER, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf & _
                "       CODPROVEEDOR, NUMCOMPROBANTE, CODMONEDA, COTIZACION1, COTIZACION2, FECHACOMPROBANTE, FECGRA) " & vbCrLf & _
                "       VALUES (@CODIGO, " & codComprobante & ", " & codUsuario & ", " & vbCrLf & _
                "       " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & vbCrLf & _
                "       @NUMEROCOMPROBANTE, " & codMoneda & ", @COTIZACION1, @COTIZACION2, @FECHA, GETDATE()) " & vbCrLf & _
                "       UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                "       WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                "       AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & "" & _
                "        SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", codigo_ip)
            cmd.Parameters.AddWithValue("@FECHA", fecha)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            ' If no row comes back, codIngreso stays 0 and `numero` stays Nothing, and the detail
            ' inserts below still run with header code 0.
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                dr.Read()
                codIngreso = dr.Item("CODIGO")
                numero = dr.Item("NUMERO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            ' The first pass inserts one detail row per line and moves its cost onto the product.
            ' In a SQL Server UPDATE, right-hand sides see the row before the change, so
            ' COSTOANTERIOR receives the old ULTIMOCOSTO while ULTIMOCOSTO and COSTOPP both take
            ' the new cost. When a product repeats, the last line's cost is kept.
            For Me.i = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i).Item("Cantidad")
                ' The periods are removed before commas become periods. The other order would also
                ' erase the decimal point.
                cantidad = cantidad.Replace(".", "") ' remove all periods
                cantidad = cantidad.Replace(",", ".") ' all commas to periods

                costo = dtDetalle.Rows(i).Item("Costo")
                costo = costo.Replace(".", "") ' remove all periods
                costo = costo.Replace(",", ".") ' all commas to periods

                sql = ""
                sql = " INSERT INTO PRODUCCIONINGRESOPRODUCTODETFABRICA(CODLINEA, CODINGRESOPROTER, CODPRODUCTO, " & vbCrLf & _
                    "       CANTIDAD, COSTO, CODORDENPRODUCCION) " & vbCrLf & _
                    "       VALUES(@LINEA, " & codIngreso & ", @PRODUCTO, " & vbCrLf & _
                    "       @CANT, @COSTO, @ORDEN) " & vbCrLf & _
                    "       " & vbCrLf & _
                    "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                    "       ULTIMOCOSTO = @COSTO, " & vbCrLf & _
                    "       COSTOPP = @COSTO " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The LIN and CODORDEN values are passed as they are in the row. Only quantity and
                ' cost are reformatted.
                cmd.Parameters.AddWithValue("@LINEA", dtDetalle.Rows(i).Item("LIN"))
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANT", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@ORDEN", dtDetalle.Rows(i).Item("CODORDEN"))
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' This is the last day of the year before the receipt, in day/month/year form: a
            ' `fecha` in year N gives "31/12/N-1". It is pasted into the SQL text as the
            ' ULTIMOINVENTARIO of stock rows created below.
            dia = "31/12/" & CDate(fecha).Year - 1

            ' The second pass adds each line's quantity to the stock of codSucursal. When the
            ' product has no row for that branch, a row is created with the quantity as CANTIDAD
            ' and STOCKINICIAL 0. A product that repeats in dtDetalle creates the row once and is
            ' then added to.
            For Me.i = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "") ' remove all periods
                cantidad = cantidad.Replace(",", ".") ' all commas to periods

                sql = ""
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & vbCrLf & _
                    "       DECLARE @CODSUCURSAL NUMERIC(18) " & vbCrLf & _
                    "       SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                    "       SET @CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                    "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                    "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,  FECGRA )" & vbCrLf & _
                    "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANT, 0, '" & dia & "' , GETDATE()) " & vbCrLf & _
                    "       END " & vbCrLf & _
                    "       ELSE " & vbCrLf & _
                    "       BEGIN " & vbCrLf & _
                    "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANT " & vbCrLf & _
                    "           WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                    "       END "

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i).Item("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANT", cantidad)
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' The audit entry uses the number the batch returned and the count of detail lines.
            ' Insertar passes 1, 0, 0 in the three flag positions where Eliminar passes 0, 0, 1.
            ' It runs on the shared command before Commit.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtDetalle.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' Commit is the last step, so an exception at any earlier point reaches the Catch
            ' while the header, details, costs, stock and counter are still uncommitted.
            myTrans.Commit()
            Return codIngreso
        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarIngresoProducto")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Return 0
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Reverses a receipt created by Insertar. dtDetalle must hold the lines to undo, with the
    ''' columns cantidad and CODPRODUCTO; DataRow column lookup ignores case. Only stock, detail and
    ''' header rows are touched. Product costs and the DETPC counter keep their values. Returns True
    ''' after commit and False on any failure.
    ''' </summary>
    Public Function Eliminar(ByVal codIngreso As Long, ByVal numero As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.Serializable, "EliminarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim indice As Integer
            ' Stock is reduced only where a row for the branch and product exists. A missing row
            ' makes the UPDATE affect nothing and raises no error. A result below zero is not
            ' checked.
            For indice = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(indice).Item("cantidad")
                cantidad = cantidad.Replace(".", "") ' remove all periods
                cantidad = cantidad.Replace(",", ".") ' all commas to periods

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANT WHERE CODSUCURSAL = " & codSucursal & " AND CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANT", cantidad)
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(indice).Item("CODPRODUCTO"))
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' Detail rows go before the header, so no detail row is left with a CODINGRESOPROTER
            ' whose header is gone.
            sql = ""
            sql = "DELETE FROM PRODUCCIONINGRESOPRODUCTODETFABRICA WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONINGRESOPRODUCTOFABRICA WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The same audit call as in Insertar, with the flags set for a deletion and `numero`
            ' taken from the caller rather than from the database.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", 0, dtDetalle.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarIngresoProducto")
            Catch ex1 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Fills dtCodigo with every receipt code of one company, in the order the server returns them.
    ''' On error a message is shown and the table comes back empty, because it was cleared first.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""
        sql = "SELECT CODINGRESOPROTER FROM PRODUCCIONINGRESOPRODUCTOFABRICA WHERE CODEMPRESA = " & codEmpresa & ""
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
    ''' Returns the header of one receipt with voucher type, branch, supplier, currency and
    ''' quotations. Because all joins are INNER, a header with a missing branch, supplier, currency
    ''' or voucher type gives no row. Style 103 formats the date as dd/mm/yyyy. The supplier is
    ''' surname and first name joined by a space.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
              "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              "RTRIM(RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, PT.NUMCOMPROBANTE AS NUMERO, " & _
              "CONVERT(VARCHAR(10), PT.FECHACOMPROBANTE, 103) AS FECHACOMPROBANTE, M.CODMONEDA, " & _
              "RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              "PT.COTIZACION1, PT.COTIZACION2 " & _
              "FROM PRODUCCIONINGRESOPRODUCTOFABRICA PT " & _
              "INNER JOIN TIPOCOMPROBANTE T ON PT.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "INNER JOIN SUCURSAL S ON PT.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN PROVEEDOR P ON PT.CODPROVEEDOR = P.CODPROVEEDOR " & _
              "INNER JOIN MONEDA M ON PT.CODMONEDA = M.CODMONEDA " & _
              "WHERE PT.CODINGRESOPROTER = " & codIngresoProducto & ""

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
    ''' Returns one row per detail line with product data and the production order it came from.
    ''' NUMERO here is the order's NUMEROOP, and the voucher columns belong to the order, not to the
    ''' receipt. Lines whose product or order is missing are dropped by the INNER joins.
    ''' </summary>
    Public Function DrRecorrerDetalle(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtIngresoProducto.Rows.Clear()
        sql = ""
        sql = "SELECT PI.CODINGRESOPROTER, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PI.CANTIDAD, PI.COSTO, " & _
              "T.CODCOMPROBANTE AS CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
              "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "OPC.CODORDENPRODUCCION AS CODORDENPRODUCCION, RTRIM(OPC.NUMEROOP) AS NUMERO " & _
              "FROM PRODUCCIONINGRESOPRODUCTODETFABRICA PI " & _
              "INNER JOIN PRODUCTOS P ON PI.CODPRODUCTO = P.CODPRODUCTO " & _
              "INNER JOIN ORDENPRODUCCIONFABRICA OPC ON PI.CODORDENPRODUCCION = OPC.CODORDENPRODUCCION " & _
              "INNER JOIN TIPOCOMPROBANTE T ON OPC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "WHERE PI.CODINGRESOPROTER = " & codIngresoProducto & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtIngresoProducto)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtIngresoProducto
    End Function

    ''' <summary>
    ''' Checks a quantity about to be received for one order line. It returns "0" with `estado` 0
    ''' when the quantity is accepted, or an error text with `estado` 1. The order quantity comes
    ''' from ORDENPRODUCCIONDETALLEFABRICA, and the amount already received is the sum over all
    ''' stored receipt details for that order and product.
    ''' </summary>
    Public Function VerificaCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long, ByVal cantidad As String, ByRef estado As Integer) As String
        ' Same comma-decimal conversion as in Insertar, so "12,5" is sent as "12.5".
        cantidad = cantidad.Replace(".", "") ' remove all periods
        cantidad = cantidad.Replace(",", ".") ' all commas to periods
        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), "
        sql = sql & "	    @CODPRODUCTO AS NUMERIC(18), "
        sql = sql & "	    @CANTIDADORDEN AS NUMERIC(18,5), "
        sql = sql & "	    @CANTIDADRECIBIDA AS NUMERIC(18,5), "
        sql = sql & "	    @CANTIDADINGRESADA AS NUMERIC(18,5),"
        sql = sql & "        @ESTADO AS TINYINT, "
        sql = sql & "	    @MENSAJE AS VARCHAR(100) "
        sql = sql & "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & ""
        sql = sql & "        SET @CODPRODUCTO = " & codProducto & ""
        sql = sql & "        SET @CANTIDADINGRESADA = @CANT"
        sql = sql & "        SET @MENSAJE = '0'"
        sql = sql & "        SET @ESTADO = 0  "
        sql = sql & "		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDETALLEFABRICA "
        sql = sql & "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION "
        sql = sql & "		AND CODPRODUCTO = @CODPRODUCTO), 0)  "
        sql = sql & "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONINGRESOPRODUCTODETFABRICA "
        sql = sql & "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION "
        sql = sql & "		AND CODPRODUCTO = @CODPRODUCTO), 0) "
        ' The cases are checked in order. No order line, or an order quantity of 0, rejects every
        ' entry. With nothing received yet, only an entry above the order quantity fails.
        ' Otherwise received plus entered must not pass the order quantity: with 100 ordered and
        ' 60 received, 40 is accepted and 50 is rejected. An entry that reaches the order quantity
        ' exactly is accepted.
        sql = sql & "        IF @CANTIDADORDEN = 0"
        sql = sql & "        BEGIN"
        sql = sql & "            SET @MENSAJE = 'No existen Ordenes de Producción para el código ingresado...'"
        sql = sql & "            SET @ESTADO = 1"
        sql = sql & "        END"
        sql = sql & "        ELSE IF @CANTIDADRECIBIDA = 0"
        sql = sql & "        BEGIN"
        sql = sql & "            IF (@CANTIDADINGRESADA > @CANTIDADORDEN)"
        sql = sql & "            BEGIN"
        sql = sql & "                SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la cantidad producida...'"
        sql = sql & "                SET @ESTADO = 1"
        sql = sql & "            END"
        sql = sql & "       END"
        sql = sql & "        ELSE IF ((@CANTIDADRECIBIDA + @CANTIDADINGRESADA) > @CANTIDADORDEN)"
        sql = sql & "        BEGIN"
        sql = sql & "            SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la producida mas la que ya fue recibida...'"
        sql = sql & "            SET @ESTADO = 1"
        sql = sql & "        END"
        sql = sql & "        SELECT @MENSAJE AS MENSAJE, @ESTADO AS ESTADO "
        Dim mensaje As String

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANT", cantidad)
            dr = cmd.ExecuteReader
            ' The batch always ends with a single SELECT, so the loop reads one row. On an
            ' exception the message box is shown, `mensaje` is returned as Nothing and `estado`
            ' keeps the caller's value.
            While dr.Read
                mensaje = dr.Item("MENSAJE")
                estado = dr.Item("ESTADO")
            End While
            Return mensaje
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cmd.Parameters.Clear()
            If Not dr Is Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return mensaje
    End Function
    ''' <summary>
    ''' Returns how much of an order line can still be received: the order quantity minus the sum
    ''' already received. With 100 ordered and 60 received it returns 40. With no order line it
    ''' returns 0. When receipts exceed the order, the result is negative. On an exception the
    ''' message is shown and 0 is returned.
    ''' </summary>
    Public Function DevuelveCantidad(ByVal codOrdenProduccion As Long, ByVal codProducto As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), "
        sql = sql & "	    @CODPRODUCTO AS NUMERIC(18), "
        sql = sql & "	    @CANTIDADORDEN AS NUMERIC(18,5), "
        sql = sql & "	    @CANTIDADRECIBIDA AS NUMERIC(18,5), "
        sql = sql & "	    @CANTIDAD AS NUMERIC(18,5)"
        sql = sql & "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & ""
        sql = sql & "        SET @CODPRODUCTO = " & codProducto & ""
        sql = sql & "  		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDETALLEFABRICA "
        sql = sql & "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION "
        sql = sql & "		AND CODPRODUCTO = @CODPRODUCTO), 0)  "
        sql = sql & "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONINGRESOPRODUCTODETFABRICA "
        sql = sql & "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION "
        sql = sql & "		AND CODPRODUCTO = @CODPRODUCTO), 0) "
        sql = sql & "        IF @CANTIDADORDEN = 0"
        sql = sql & "        BEGIN"
        sql = sql & "            SET @CANTIDAD = 0"
        sql = sql & "        END"
        sql = sql & "        ELSE IF @CANTIDADRECIBIDA = 0"
        sql = sql & "        BEGIN"
        sql = sql & "            SET @CANTIDAD = @CANTIDADORDEN"
        sql = sql & "        END"
        sql = sql & "        ELSE"
        sql = sql & "        BEGIN"
        sql = sql & "            SET @CANTIDAD = (@CANTIDADORDEN - @CANTIDADRECIBIDA)"
        sql = sql & "        END"
        sql = sql & "        SELECT @CANTIDAD AS CANTIDAD "
        Dim cantidad As Decimal

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            If dr.HasRows = True Then
                While dr.Read
                    cantidad = dr.Item("CANTIDAD")
                End While
            Else
                cantidad = 0
            End If
            Return cantidad
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If Not dr Is Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Lists the products of one production order, one row per order detail line, each with the
    ''' order's voucher type and number. An order with no detail lines gives an empty table.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigo As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = " SELECT OPFD.CODPRODUCTO AS CODPRODUCTO ,"
        sql = sql & " OPF.CODCOMPROBANTE AS CODCOMPROBANTE ,"
        sql = sql & " OPF.NUMEROOP AS NROORDEN "
        sql = sql & " FROM ORDENPRODUCCIONDETALLEFABRICA OPFD "
        sql = sql & " INNER JOIN ORDENPRODUCCIONFABRICA OPF "
        sql = sql & " ON OPF.CODORDENPRODUCCION = OPFD.CODORDENPRODUCCION "
        sql = sql & " where OPFD.CODORDENPRODUCCION = " & codigo & " "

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


End Class
