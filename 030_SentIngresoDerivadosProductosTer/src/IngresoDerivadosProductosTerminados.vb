' Records stock entries of finished derivative products against production orders in SQL Server,
' reverses them, and reads them back. Insertar and Eliminar each run their steps in one
' transaction on the shared connection and write an audit movement before committing. The read
' methods fill class-level DataTables and return them. VerificaCantidad and DevuelveCantidad
' compare an order line's quantity with what has already been received for it. Every public method
' opens sqlc through ser.Abrir and closes it in Finally, and all of them reuse the same command,
' reader and fields. One instance therefore cannot serve overlapping calls.
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports BD

Public Class IngresoDerivadosProductosTerminados
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' sqlc and cmd are shared by every method; each method sets cmd.Connection again before using
    ''' it.
    ''' </summary>
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Holds quantities and costs as text after they are converted from comma-decimal input to the
    ''' dot-decimal form the SQL parameters receive.
    ''' </summary>
    Private cantidad As String
    Private costopromedio As String
    Private costo As String
    ''' <summary>
    ''' These tables are cleared and refilled on each read call, so every call returns the same
    ''' instance; a table a caller kept from an earlier call changes under it.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtIngresoProducto As New DataTable("INGRESOPRODUCTO")
    ''' <summary>
    ''' Class-level loop counter used by Insertar; Eliminar declares its own local i.
    ''' </summary>
    Private i, ii As Integer

    ''' <summary>
    ''' Returns the new header code, or 0 on failure. dtDetalle needs the columns Cantidad, Costo,
    ''' LIN, CODPRODUCTO and CODORDEN. fecha must convert to Date under the current culture, or the
    ''' conversion near the end throws and everything rolls back.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codSucursalPertenece As Long, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable, ByVal codigo_ip As String) As Long
        ser.Abrir(sqlc)
        ' The transaction is named so the Rollback in Catch can refer to it by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim NumComprobante, anio As String
            Dim codingreso As Long
            sql = ""
            ' Takes the next header code as MAX+1 under UPDLOCK/HOLDLOCK, so concurrent inserts
            ' wait on each other. The voucher number starts at DETPC.ULTIMO+1 for this company,
            ' owning branch, IP and voucher type, or at 1 if there is no counter row. The loop
            ' then steps past numbers already used by a header. Example: ULTIMO is 41 and headers
            ' 42 and 43 exist, so the number is 44 and ULTIMO becomes 44. The header stores
            ' codSucursal, while the counter is keyed by codSucursalPertenece.
            sql = " DECLARE @EXISTE INTEGER, " & _
                  "       @CONDICION INTEGER, " & _
                  "       @NUMEROCOMPROBANTE INTEGER, " & _
                  "       @NUMERO INTEGER, " & _
                  "       @CODIGO AS NUMERIC(18) " & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1 FROM PRODUCCIONDERIVADOINGRESOPRODUCTO WITH (UPDLOCK, HOLDLOCK)) " & _
                  "       SET @CONDICION = 10 " & _
                  "       SET @NUMERO = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & _
                  "       WHERE D.CODEMPRESA = " & codEmpresa & " " & _
                  "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & _
                  "       AND D.IP = @IP " & _
                  "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & _
                  "       WHILE @CONDICION = 10 " & _
                  "	    BEGIN " & _
                  "		    SELECT @EXISTE=ISNULL(MAX(CODINGRESOPROTER),0) " & _
                  "           FROM PRODUCCIONDERIVADOINGRESOPRODUCTO " & _
                  "           WHERE NUMCOMPROBANTE =@NUMERO AND CODCOMPROBANTE = " & codComprobante & " " & _
                  "		    IF @EXISTE = 0 " & _
                  "			BEGIN " & _
                  "				SET @NUMEROCOMPROBANTE = @NUMERO " & _
                  "				SET @CONDICION=20 " & _
                  "			END " & _
                  "		ELSE " & _
                  "			BEGIN " & _
                  "				SET @NUMERO=@NUMERO + 1 " & _
                  "			END " & _
                  "		END " & _
                  "       INSERT INTO PRODUCCIONDERIVADOINGRESOPRODUCTO(CODINGRESOPROTER, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & _
                  "       CODPROVEEDOR, NUMCOMPROBANTE, CODMONEDA, COTIZACION1, COTIZACION2, FECHACOMPROBANTE, FECGRA) " & _
                  "       VALUES (@CODIGO, " & codComprobante & ", " & codUsuario & ", " & _
                  "       " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & _
                  "       @NUMEROCOMPROBANTE, " & codMoneda & ", @COTIZACION1, @COTIZACION2, @FECHA, GETDATE()) " & _
                  "       UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & _
                  "       WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & " " & _
                  "       AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & _
                  "        SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is replaced with an empty string, so the parameter always carries a value.
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@FECHA", If(fecha, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            dr = cmd.ExecuteReader
            ' If the batch returns no row, codingreso stays 0 and NumComprobante stays Nothing,
            ' and the detail inserts still run with header code 0.
            If dr.HasRows = True Then
                dr.Read()
                codingreso = CLng(dr.Item("CODIGO"))
                NumComprobante = CStr(dr.Item("NUMERO"))
                dr.Close()
            End If
            cmd.Parameters.Clear()
            i = 0
            ' For each detail row, this inserts a line and rewrites the product's costs.
            ' COSTOANTERIOR takes the old ULTIMOCOSTO, and both ULTIMOCOSTO and COSTOPP take this
            ' row's cost. With two rows for the same product, the later row's cost is the one that
            ' remains.
            While i <= dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("Cantidad")
                ' Dots must be removed before commas become dots. "1.234,50" becomes "1234,50" and
                ' then "1234.50". In the opposite order the decimal comma would turn into a dot
                ' and be stripped, giving "123450".
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = dtDetalle.Rows(i)("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                sql = ""
                sql = " INSERT INTO PRODUCCIONDERIVADOINGRESOPRODUCTODET(CODLINEA, CODINGRESOPROTER, CODPRODUCTO, " & _
                      "       CANTIDAD, COSTO, CODORDENPRODUCCION) " & _
                      "       VALUES(@LIN, " & codingreso & ", " & _
                      "       @CODPRODUCTO, " & _
                      "       @CANTIDAD, @COSTO, @CODORDEN) " & _
                      "       " & _
                      "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & _
                      "       ULTIMOCOSTO = @COSTO, " & _
                      "       COSTOPP = @COSTO " & _
                      "       WHERE CODPRODUCTO = @CODPRODUCTO "
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@LIN", dtDetalle.Rows(i)("LIN"))
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@CODORDEN", dtDetalle.Rows(i)("CODORDEN"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                i += 1
            End While
            ' Builds "31/12/" followed by the year before fecha's year, as text. It is only used
            ' as ULTIMOINVENTARIO for branch stock rows created below.
            anio = "31/12/" & CType(CType(fecha, Date).Year - 1, Integer)
            i = 0
            ' Second pass over the same rows, adding stock at codSucursal. A missing
            ' PRODUCTOSUCURSAL row is created with the quantity as CANTIDAD and STOCKINICIAL 0; an
            ' existing row gets the quantity added.
            While i <= dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & _
                                        "       DECLARE @CODSUCURSAL NUMERIC(18) " & _
                                        "       SET @CODPRODUCTO = @PRODUCTO " & _
                                        "       SET @CODSUCURSAL = " & codSucursal & " " & _
                                        "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & _
                                        "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & _
                                        "       BEGIN " & _
                                        "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, ULTIMOINVENTARIO,  FECGRA )" & _
                                        "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANTIDADTEXTO, 0, '" & anio & "' , GETDATE()) " & _
                                        "       END " & _
                                        "       ELSE " & _
                                        "       BEGIN " & _
                                        "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDADTEXTO " & _
                                        "           WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                                        "       END "
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDADTEXTO", cantidad)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                i += 1
            End While
            ' The audit call receives cmd, which is still bound to myTrans, and runs before
            ' Commit. An exception from it goes to Catch and rolls back the whole entry.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codSucursal), codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codComprobante), codEmpresa), NumComprobante & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codMoneda), codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", "0", CStr(dtDetalle.Rows.Count), 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return codingreso
        Catch ex As Exception
            ' If the rollback itself throws a SqlException while the transaction still has a
            ' connection, this returns 0 without a message. Otherwise the original error is shown
            ' and 0 is returned.
            Try
                myTrans.Rollback("InsertarIngresoProducto")
            Catch t As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Return 0

        Finally
            ' Runs on every path, including the Return statements inside Try, so the connection is
            ' closed even after a commit.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Undoes an entry. It subtracts each row's quantity from branch stock, then deletes the detail
    ''' lines and the header, and writes an audit movement. Product costs changed by Insertar are
    ''' not restored. Any failure rolls back and returns False, with no message shown.
    ''' </summary>
    Public Function Eliminar(ByVal codIngreso As Long, ByVal numero As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, ByVal codProveedor As Long, ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim i As Integer
            i = 0
            While i <= dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                ' If the product has no PRODUCTOSUCURSAL row for this branch, the UPDATE affects
                ' nothing and raises no error.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD WHERE CODSUCURSAL = " & codSucursal & " AND CODPRODUCTO = @CODPRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
                i += 1
            End While
            sql = ""
            ' Detail rows are deleted before their header, so no line is left pointing at a header
            ' that has already been removed.
            sql = "DELETE FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONDERIVADOINGRESOPRODUCTO WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Same audit call as in Insertar, using the number the caller passes. The last three
            ' numeric flags are 0, 0, 1 here instead of 1, 0, 0.
            auditoria.InsertarMovimiento("Ingreso de Producción de Derivados", funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codSucursal), codEmpresa), funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codComprobante), codEmpresa), numero & " ", funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codMoneda), codEmpresa), cotizacion1, cotizacion2, fecha, Now.ToShortDateString, "", "0", CStr(dtDetalle.Rows.Count), 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarIngresoProducto")
            Catch t As SqlException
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
    ''' Returns every header code for the company. On error the message is shown and the cleared,
    ''' possibly empty, table is returned.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()
        sql = ""
        sql = "SELECT CODINGRESOPROTER FROM PRODUCCIONDERIVADOINGRESOPRODUCTO WHERE CODEMPRESA = " & codEmpresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            ' Fill runs on the connection that is already open, so it leaves that connection open,
            ' and ser.Cerrar closes it in Finally.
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
    ''' Returns the header with descriptions for voucher type, branch, supplier and currency.
    ''' Because all joins are inner joins, a header missing any related row comes back as no rows.
    ''' The date is formatted dd/mm/yyyy with style 103.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()
        sql = ""
        sql = "SELECT T.CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "P.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              "RTRIM(RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, " & _
              "PT.NUMCOMPROBANTE AS NUMERO, CONVERT(VARCHAR(10), PT.FECHACOMPROBANTE, 103) AS FECHACOMPROBANTE, " & _
              "M.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, PT.COTIZACION1, PT.COTIZACION2 " & _
              "FROM PRODUCCIONDERIVADOINGRESOPRODUCTO PT INNER JOIN TIPOCOMPROBANTE T ON PT.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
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
    ''' Returns the detail lines joined to product, production order and the order's voucher type.
    ''' NUMERO here is the production order's number, not the entry's number.
    ''' </summary>
    Public Function DrRecorrerDetalle(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtIngresoProducto.Rows.Clear()
        sql = ""
        sql = "SELECT PI.CODINGRESOPROTER, P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PI.CANTIDAD, PI.COSTO, " & _
              "T.CODCOMPROBANTE AS CODCOMPROBANTE, RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
              "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, OPC.CODORDENPRODUCCION AS CODORDENPRODUCCION, " & _
              "RTRIM(OPC.NUMEROOP) AS NUMERO " & _
              "FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET PI INNER JOIN PRODUCTOS P ON PI.CODPRODUCTO = P.CODPRODUCTO " & _
              "INNER JOIN ORDENPRODUCCIONDERIVADO OPC ON PI.CODORDENPRODUCCION = OPC.CODORDENPRODUCCION " & _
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
    ''' Checks an entered quantity against the order line minus everything already received for that
    ''' order and product, across all entries. It returns '0' with estado 0 when the quantity fits,
    ''' or a message with estado 1. Example: ordered 100, received 60, entered 50 gives 110, which
    ''' is more than 100, so estado is 1.
    ''' </summary>
    Public Function VerificaCantidad(ByVal codOrdenProduccion As Long, _
                                    ByVal codProducto As Long, _
                                    ByVal cantidad As String, _
                                    ByRef estado As Integer) As String
        Dim mensaje As String
        ' cantidad is passed ByVal, so this conversion does not change the caller's string.
        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")
        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
                " 	    @CODPRODUCTO AS NUMERIC(18), " & _
                " 	    @CANTIDADORDEN AS NUMERIC(18,5), " & _
                " 	    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
                " 	    @CANTIDADINGRESADA AS NUMERIC(18,5)," & _
                "       @ESTADO AS TINYINT, " & _
                " 	    @MENSAJE AS VARCHAR(100) " & _
                "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & " " & _
                "        SET @CODPRODUCTO = " & codProducto & " " & _
                "        SET @CANTIDADINGRESADA = @CANTIDADTEXTO " & _
                "        SET @MENSAJE = '0' " & _
                "       SET @ESTADO = 0  " & _
                "		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDERIVADODETALLE " & _
                "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
                "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET " & _
                "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
                "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                "        IF @CANTIDADORDEN = 0 " & _
                "       BEGIN " & _
                "           SET @MENSAJE = 'No existen Ordenes de Producción para el código ingresado...' " & _
                "           SET @ESTADO = 1 " & _
                "       END " & _
                "       ELSE IF @CANTIDADRECIBIDA = 0 " & _
                "       BEGIN " & _
                "           IF (@CANTIDADINGRESADA > @CANTIDADORDEN) " & _
                "           BEGIN " & _
                "               SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la cantidad producida...' " & _
                "               SET @ESTADO = 1 " & _
                "           END " & _
                "       END " & _
                "        ELSE IF ((@CANTIDADRECIBIDA + @CANTIDADINGRESADA) > @CANTIDADORDEN) " & _
                "       BEGIN " & _
                "           SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la producida mas la que ya fue recibida...' " & _
                "           SET @ESTADO = 1 " & _
                "       END " & _
                "        SELECT @MENSAJE AS MENSAJE, @ESTADO AS ESTADO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDADTEXTO", cantidad)
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()
            ' The batch returns a single row. On an exception, mensaje stays Nothing and the
            ' caller's estado is left unchanged.
            While dr.Read
                mensaje = dr.Item("MENSAJE")
                estado = dr.Item("ESTADO")
            End While
            Return mensaje
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ' dr is a field, so this closes whichever reader it currently holds.
            If Not dr Is Nothing Then
                dr.Close()
            End If
            ser.Cerrar(sqlc)
        End Try
        Return mensaje
    End Function

    ''' <summary>
    ''' Returns the quantity still pending on an order line: ordered minus received, or 0 when the
    ''' order line does not exist. Example: ordered 100, received 60 gives 40. If more has been
    ''' received than ordered, the result is negative. On error it returns 0.
    ''' </summary>
    Public Function DevuelveCantidad(ByVal codOrdenProduccion As Long, _
                                    ByVal codProducto As Long) As Decimal
        ser.Abrir(sqlc)
        Dim cantidad As Decimal
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
                " 	    @CODPRODUCTO AS NUMERIC(18), " & _
                " 	    @CANTIDADORDEN AS NUMERIC(18,5), " & _
                " 	    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
                " 	    @CANTIDAD AS NUMERIC(18,5)" & _
                "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & " " & _
                "        SET @CODPRODUCTO = " & codProducto & " " & _
                "  		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDERIVADODETALLE " & _
                "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
                "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONDERIVADOINGRESOPRODUCTODET " & _
                "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
                "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
                "        IF @CANTIDADORDEN = 0 " & _
                "       BEGIN " & _
                "           SET @CANTIDAD = 0 " & _
                "       END " & _
                "       ELSE IF @CANTIDADRECIBIDA = 0 " & _
                "       BEGIN " & _
                "           SET @CANTIDAD = @CANTIDADORDEN " & _
                "       END " & _
                "       ELSE " & _
                "       BEGIN " & _
                "           SET @CANTIDAD = (@CANTIDADORDEN - @CANTIDADRECIBIDA) " & _
                "       END " & _
                "        SELECT @CANTIDAD AS CANTIDAD "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            ' The final SELECT of variables always yields one row, so the Else branch only matters
            ' if the reader comes back empty.
            If dr.HasRows Then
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
End Class
