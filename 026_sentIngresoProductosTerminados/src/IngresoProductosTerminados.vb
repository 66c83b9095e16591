' Records finished-product production entries in SQL Server. Insertar writes, in one transaction,
' a header numbered per comprobante type, its detail lines, product cost updates and per-branch
' stock increases; Eliminar takes the stock back and deletes the entry. Read methods fill reusable
' DataTables with entry codes, a described header, and detail lines joined to their production
' orders. VerificaCantidad and DevuelveCantidad compare an order's planned quantity with what
' earlier entries already received. Every method shares the connection, command and reader fields
' and opens and closes the connection itself, so calls on one instance must not overlap.
Imports System.Data
Imports System.Data.SqlClient
Public Class IngresoProductosTerminados

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Working text for one detail row's quantity and cost after conversion to "." decimals. They
    ''' are overwritten on every row.
    ''' </summary>
    Private cantidad, costopromedio, costo As String
    ''' <summary>
    ''' Result tables are kept as fields and their rows are cleared before each fill. Every call
    ''' therefore returns the same instance, and a reference a caller kept earlier shows the new
    ''' rows.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtIngresoProducto As New DataTable("INGRESOPRODUCTO")
    Private i, ii As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the new CODINGRESOPROTER, or 0 on any failure after rollback. dtDetalle needs the
    ''' columns Cantidad, Costo, LIN, CODPRODUCTO and CODORDEN. The header and the stock use
    ''' codSucursal, while codSucursalPertenece and codigo_ip pick the DETPC counter row that drives
    ''' numbering.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Integer, _
                            ByVal codSucursalPertenece As Long, ByVal codProveedor As Long, _
                            ByVal codComprobante As Long, ByVal fecha As String, ByVal codMoneda As Long, _
                            ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal dtDetalle As DataTable, _
                            ByVal codigo_ip As String) As Long

        ser.Abrir(sqlc)
        ' Everything up to Commit runs in this named transaction, so header, details, costs, stock
        ' and audit are kept or undone together.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim numeroComprobante As String

            sql = ""
            ' The key is MAX+1 read under UPDLOCK and HOLDLOCK, which hold the range until the
            ' transaction ends, so a concurrent insert waits rather than reusing the key. The
            ' number starts at the DETPC counter plus one, or 1 without a counter row, and
            ' @CONDICION stays 10 while that number is taken for this comprobante type. For
            ' example, ULTIMO 41 tries 42, and if 42 exists it takes 43. The counter row then gets
            ' the chosen number, and key and number are selected back.
            sql = " DECLARE @EXISTE INTEGER, " & vbCrLf & _
                  "       @CONDICION INTEGER, " & vbCrLf & _
                  "       @NUMEROCOMPROBANTE INTEGER, " & vbCrLf & _
                  "       @NUMERO INTEGER, " & vbCrLf & _
                  "       @CODIGO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1 FROM PRODUCCIONINGRESOPRODUCTO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                  "       SET @CONDICION = 10 " & vbCrLf & _
                  "       SET @NUMERO = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO FROM DETPC D " & vbCrLf & _
                  "       WHERE D.CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "       AND D.CODSUCURSAL = " & codSucursalPertenece & " " & vbCrLf & _
                  "       AND D.IP = @IPEQUIPO " & vbCrLf & _
                  "       AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & vbCrLf & _
                  "       WHILE @CONDICION = 10 " & vbCrLf & _
                  "	    BEGIN " & vbCrLf & _
                  "		    SELECT @EXISTE=ISNULL(MAX(CODINGRESOPROTER),0) " & vbCrLf & _
                  "           FROM PRODUCCIONINGRESOPRODUCTO " & vbCrLf & _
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
                  "       INSERT INTO PRODUCCIONINGRESOPRODUCTO(CODINGRESOPROTER, CODCOMPROBANTE, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & vbCrLf & _
                  "       CODPROVEEDOR, NUMCOMPROBANTE, CODMONEDA, COTIZACION1, COTIZACION2, FECHACOMPROBANTE, FECGRA) " & vbCrLf & _
                  "       VALUES (@CODIGO, " & codComprobante & ", " & codUsuario & ", " & vbCrLf & _
                  "       " & codEmpresa & ", " & codSucursal & ", " & codProveedor & ", " & vbCrLf & _
                  "       @NUMEROCOMPROBANTE, " & codMoneda & ", @COTIZACION1, @COTIZACION2, @FECHA, GETDATE()) " & vbCrLf & _
                  "       UPDATE DETPC SET ULTIMO =  @NUMEROCOMPROBANTE " & vbCrLf & _
                  "       WHERE IP = @IPEQUIPO AND CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
                  "       AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & "" & _
                  "        SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "

            cmd.CommandText = sql
            ' The & "" turns a Nothing argument into an empty string, so each parameter always
            ' carries a value.
            cmd.Parameters.AddWithValue("@IPEQUIPO", codigo_ip & "")
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1 & "")
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2 & "")
            cmd.Parameters.AddWithValue("@FECHA", fecha & "")
            dr = cmd.ExecuteReader
            ' Cleared here because the detail statements below add their own parameters to the
            ' same command.
            cmd.Parameters.Clear()
            ' Insertar is the function's implicit result; if no row comes back it keeps its
            ' default 0.
            If dr.HasRows Then
                dr.Read()
                Insertar = CLng(dr("CODIGO"))
                numeroComprobante = CStr(dr("NUMERO"))
                dr.Close()
            End If

            ' Conversion example: "1.234,50" loses its grouping dot to become "1234,50" and then
            ' becomes "1234.50". The Replace calls must run in this order, because swapping them
            ' would turn the decimal comma into a dot and then strip it.
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = CStr(dtDetalle.Rows(i)("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = CStr(dtDetalle.Rows(i)("Costo"))
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' Each row adds a detail line under the new header and then shifts the product's
                ' costs. COSTOANTERIOR receives the old ULTIMOCOSTO, and ULTIMOCOSTO and COSTOPP
                ' both take this row's cost. When one product appears on several rows, the cost of
                ' the last row is what remains.
                sql = " INSERT INTO PRODUCCIONINGRESOPRODUCTODET(CODLINEA, CODINGRESOPROTER, CODPRODUCTO, " & vbCrLf & _
                      "       CANTIDAD, COSTO, CODORDENPRODUCCION) " & vbCrLf & _
                      "       VALUES(@LINEA, " & _
                      Insertar & ", @PRODUCTO, " & vbCrLf & _
                      "       @CANTIDAD, @COSTO, @ORDEN) " & vbCrLf & _
                      "       " & vbCrLf & _
                      "       UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, " & vbCrLf & _
                      "       ULTIMOCOSTO = @COSTO, " & vbCrLf & _
                      "       COSTOPP = @COSTO " & vbCrLf & _
                      "       WHERE CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@LINEA", dtDetalle.Rows(i)("LIN"))
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@COSTO", costo)
                cmd.Parameters.AddWithValue("@ORDEN", dtDetalle.Rows(i)("CODORDEN"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Day/month/year text for the year before fecha's year: year Y gives 31/12 of Y-1.
            ' CDate reads fecha using the current culture. The text is placed inside the SQL
            ' literal as ULTIMOINVENTARIO for newly created stock rows.
            Dim fechaValida As String = "31/12/" & CStr(CDate(fecha).Year - 1)
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = CStr(dtDetalle.Rows(i)("Cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' Adds the row's quantity to the product's stock at codSucursal. If the branch has
                ' no PRODUCTOSUCURSAL row for the product yet, one is created holding that
                ' quantity with STOCKINICIAL 0.
                sql = " DECLARE @CODPRODUCTO NUMERIC(18) " & vbCrLf & _
                      "       DECLARE @CODSUCURSAL NUMERIC(18) " & vbCrLf & _
                      "       SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                      "       SET @CODSUCURSAL = " & codSucursal & " " & vbCrLf & _
                      "       IF NOT EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL " & vbCrLf & _
                      "       WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL ) " & vbCrLf & _
                      "       BEGIN " & vbCrLf & _
                      "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,STOCKINICIAL, FECGRA, ULTIMOINVENTARIO)" & vbCrLf & _
                      "           VALUES(@CODPRODUCTO, @CODSUCURSAL, @CANTIDAD, 0, GETDATE(), '" & fechaValida & "') " & vbCrLf & _
                      "       END " & vbCrLf & _
                      "       ELSE " & vbCrLf & _
                      "       BEGIN " & vbCrLf & _
                      "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD " & vbCrLf & _
                      "           WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
                      "       END "
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' The audit record gets readable branch, comprobante and currency descriptions, the
            ' document number and the count of detail rows. It also receives cmd while cmd is
            ' still bound to the open transaction.
            auditoria.InsertarMovimiento("Ingreso de Producción de Balanceados", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                         numeroComprobante & " ", _
                                         funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), _
                                         cotizacion1, cotizacion2, fecha, Now.ToShortDateString(), "", _
                                         0, CStr(dtDetalle.Rows.Count), 1, 0, 0, codUsuario, codEmpresa, _
                                         cmd)

            myTrans.Commit()
        Catch ex As Exception
            ' Rolling back by the transaction's name undoes all of it. If the rollback throws
            ' while the transaction still has a connection, the method returns 0 without a
            ' message; otherwise it shows the error and returns 0. Callers therefore read 0 as
            ' failure.
            Try
                myTrans.Rollback("InsertarIngresoProducto")
            Catch
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Return 0
        Finally
            ' Cleared again so parameters left by a failed statement do not carry into the next
            ' call on the shared command.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Takes each detail quantity back out of stock at codSucursal, deletes the detail lines and
    ''' then the header of codIngreso, and writes an audit record, all in one transaction. Returns
    ''' True after commit, or False on failure with no message shown. numero is used only in the
    ''' audit text, and product costs are left as they are.
    ''' </summary>
    Public Function Eliminar(ByVal codIngreso As Long, ByVal numero As String, ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long, ByVal codSucursal As Integer, _
                             ByVal codProveedor As Long, ByVal codComprobante As Long, _
                             ByVal fecha As String, ByVal codMoneda As Long, _
                             ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                             ByVal dtDetalle As DataTable) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarIngresoProducto")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            Dim i As Integer
            ' Quantities are converted the same way as in Insertar. A product with no
            ' PRODUCTOSUCURSAL row for the branch matches no row here, so its stock is not
            ' changed.
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = CStr(dtDetalle.Rows(i)("cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = "" & _
                    "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & _
                    "@CANTIDAD WHERE CODSUCURSAL = " & _
                    codSucursal & " AND CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.Parameters.AddWithValue("@PRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Detail rows are deleted before the header they point to through CODINGRESOPROTER.
            sql = ""
            sql = "DELETE FROM PRODUCCIONINGRESOPRODUCTODET WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONINGRESOPRODUCTO WHERE CODINGRESOPROTER = " & codIngreso & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()


            auditoria.InsertarMovimiento("Ingreso de Producción de Balanceados", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa), _
                                         numero & " ", _
                                         funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), _
                                         cotizacion1, cotizacion2, fecha, Now.ToShortDateString(), "", _
                                         0, CStr(dtDetalle.Rows.Count), 0, 0, 1, codUsuario, codEmpresa, _
                                         cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The rollback follows Insertar's pattern, but only a SqlException thrown by the
            ' rollback is caught here, and every handled failure ends in False.
            Try
                myTrans.Rollback("EliminarIngresoProducto")
            Catch ex1 As SqlException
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
    ''' Fills dtCodigo with every entry key of one company, in whatever order the server returns
    ''' because there is no ORDER BY. On error the message is shown and the table comes back with
    ''' whatever rows it holds.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ser.Abrir(sqlc)
        dtCodigo.Rows.Clear()

        sql = ""
        sql = "SELECT CODINGRESOPROTER " & _
              "FROM PRODUCCIONINGRESOPRODUCTO " & _
              "WHERE CODEMPRESA = " & codEmpresa
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
            Return dtCodigo
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Loads one entry header with the code, number and trimmed description of its comprobante
    ''' type, branch, supplier and currency. The supplier's name is the surname and name joined by a
    ''' space, and CONVERT style 103 returns the date as dd/mm/yyyy text. Because the joins are
    ''' inner, a header with a missing related row returns nothing.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtDescripcion.Rows.Clear()

        sql = ""
        sql = "SELECT T.CODCOMPROBANTE, " & _
              "RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
              "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "S.CODSUCURSAL, " & _
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "P.CODPROVEEDOR, " & _
              "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              "RTRIM(RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE)) AS PROVEEDOR, " & _
              "PT.NUMCOMPROBANTE AS NUMERO, " & _
              "CONVERT(VARCHAR(10), PT.FECHACOMPROBANTE, 103) AS FECHACOMPROBANTE, " & _
              "M.CODMONEDA, " & _
              "RTRIM(M.NUMMONEDA) AS NUMMONEDA, " & _
              "RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              "PT.COTIZACION1, PT.COTIZACION2 " & _
              "FROM PRODUCCIONINGRESOPRODUCTO PT " & _
              "INNER JOIN TIPOCOMPROBANTE T ON PT.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "INNER JOIN SUCURSAL S ON PT.CODSUCURSAL = S.CODSUCURSAL " & _
              "INNER JOIN PROVEEDOR P ON PT.CODPROVEEDOR = P.CODPROVEEDOR " & _
              "INNER JOIN MONEDA M ON PT.CODMONEDA = M.CODMONEDA " & _
              "WHERE PT.CODINGRESOPROTER = " & codIngresoProducto
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
            Return dtDescripcion
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Loads the detail lines of one entry with each product's barcode, description, quantity and
    ''' cost, plus the production order the line came from. NUMERO holds the order's NUMEROOP, and
    ''' the comprobante columns describe the order's type, not the entry's.
    ''' </summary>
    Public Function DrRecorrerDetalle(ByVal codIngresoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtIngresoProducto.Rows.Clear()

        sql = ""
        sql = "SELECT PI.CODINGRESOPROTER, " & _
              "P.CODPRODUCTO, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              "PI.CANTIDAD, " & _
              "PI.COSTO, " & _
              "T.CODCOMPROBANTE AS CODCOMPROBANTE, " & _
              "RTRIM(T.NUMTIPOCOMPRO) AS NUMCOMPROBANTE, " & _
              "RTRIM(T.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "OPC.CODORDENPRODUCCION AS CODORDENPRODUCCION, " & _
              "RTRIM(OPC.NUMEROOP) AS NUMERO " & _
              "FROM PRODUCCIONINGRESOPRODUCTODET PI " & _
              "INNER JOIN PRODUCTOS P ON PI.CODPRODUCTO = P.CODPRODUCTO " & _
              "INNER JOIN ORDENPRODUCCION OPC ON PI.CODORDENPRODUCCION = OPC.CODORDENPRODUCCION " & _
              "INNER JOIN TIPOCOMPROBANTE T ON OPC.CODCOMPROBANTE = T.CODCOMPROBANTE " & _
              "WHERE PI.CODINGRESOPROTER = " & codIngresoProducto & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtIngresoProducto)
            Return dtIngresoProducto
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtIngresoProducto
    End Function

    ''' <summary>
    ''' Checks whether cantidad still fits within a production order's line. It returns "0" with
    ''' estado 0 when it fits, or a message with estado 1 when it does not. With 100 ordered,
    ''' entering 120 when nothing was received fails, and entering 50 after 60 were received fails
    ''' because 110 is over 100. Entering 40 after 60 passes. A product missing from the order
    ''' counts as 0 ordered and always fails.
    ''' </summary>
    Public Function VerificaCantidad(ByVal codOrdenProduccion As Long, _
                                     ByVal codProducto As Long, ByVal cantidad As String, ByRef estado As Integer) As String
        Dim sMensaje As String

        ' After conversion, @CANTIDADTEXTO is "."-decimal text that the batch assigns to a
        ' NUMERIC(18,5) variable.
        cantidad = cantidad.Replace(".", "")
        cantidad = cantidad.Replace(",", ".")
        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
              "	    @CODPRODUCTO AS NUMERIC(18), " & _
              "	    @CANTIDADORDEN AS NUMERIC(18,5), " & _
              "	    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
              "	    @CANTIDADINGRESADA AS NUMERIC(18,5), " & _
              "       @ESTADO AS TINYINT, " & _
              "	    @MENSAJE AS VARCHAR(100) " & _
              "        SET @CODORDENPRODUCCION = " & codOrdenProduccion & _
              "        SET @CODPRODUCTO = " & codProducto & _
              "        SET @CANTIDADINGRESADA = @CANTIDADTEXTO" & _
              "        SET @MENSAJE = '0' " & _
              "       SET @ESTADO = 0  " & _
              "		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDETALLE " & _
              "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
              "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
              "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONINGRESOPRODUCTODET " & _
              "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
              "		AND CODPRODUCTO = @CODPRODUCTO), 0) " & _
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
              "      END " & _
              "       ELSE IF ((@CANTIDADRECIBIDA + @CANTIDADINGRESADA) > @CANTIDADORDEN) " & _
              "       BEGIN " & _
              "           SET @MENSAJE = 'La cantidad ingresada no puede ser mayor a la producida mas la que ya fue recibida...' " & _
              "           SET @ESTADO = 1 " & _
              "       END " & _
              "       SELECT @MENSAJE AS MENSAJE, @ESTADO AS ESTADO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@CANTIDADTEXTO", cantidad)
            dr = cmd.ExecuteReader
            ' The batch returns exactly one row. estado changes only when that row is read, so
            ' after an error the caller's value stays as it was and Nothing is returned.
            While dr.Read
                sMensaje = CStr(dr("MENSAJE"))
                estado = CInt(dr("ESTADO"))
            End While
            Return sMensaje
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            cmd.Parameters.Clear()
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return sMensaje
    End Function

    ''' <summary>
    ''' Returns the quantity still pending on an order line: ordered minus already received. For
    ''' example, 100 ordered and 60 received gives 40, nothing received gives 100, and no order line
    ''' gives 0. Receiving more than ordered gives a negative result, such as -20 for 120 received.
    ''' Errors show a message and return 0.
    ''' </summary>
    Function DevuelveCantidad(ByVal codOrdenProduccion As Long, _
                                    ByVal codProducto As Long) As Decimal
        Dim sCantidad As Decimal

        ser.Abrir(sqlc)
        sql = ""
        sql = " DECLARE @CODORDENPRODUCCION AS NUMERIC(18), " & _
              "	    @CODPRODUCTO AS NUMERIC(18), " & _
              "	    @CANTIDADORDEN AS NUMERIC(18,5), " & _
              "	    @CANTIDADRECIBIDA AS NUMERIC(18,5), " & _
              "	    @CANTIDAD AS NUMERIC(18,5) " & _
              "       SET @CODORDENPRODUCCION = " & codOrdenProduccion & " " & _
              "       SET @CODPRODUCTO = " & codProducto & "  " & _
              "		SET @CANTIDADORDEN = ISNULL((SELECT CANTIDAD FROM ORDENPRODUCCIONDETALLE " & _
              "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
              "		AND CODPRODUCTO = @CODPRODUCTO), 0)  " & _
              "		SET @CANTIDADRECIBIDA = ISNULL((SELECT SUM(CANTIDAD) FROM PRODUCCIONINGRESOPRODUCTODET " & _
              "		WHERE CODORDENPRODUCCION = @CODORDENPRODUCCION " & _
              "		AND CODPRODUCTO = @CODPRODUCTO), 0) " & _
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
              "       SELECT @CANTIDAD AS CANTIDAD "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                While dr.Read
                    sCantidad = CDec(dr("CANTIDAD"))
                End While
            Else
                sCantidad = 0
            End If
            Return sCantidad
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function

End Class
