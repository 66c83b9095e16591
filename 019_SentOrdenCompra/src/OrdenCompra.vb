''' <summary>
''' Stores purchase orders and their lines in SQL Server and reads them back as DataTables.
''' insertar, Modificar and Eliminar open the shared connection and start one named transaction.
''' They run their statements through the shared command, record an audit movement through that same
''' command, and then commit. On any exception they show a message box, try to roll back by name,
''' and return 0 or False, and Finally closes the connection. The read functions clear a DataTable
''' field, fill it and return it. Every method shares one connection, command, reader, adapter and
''' transaction field, so calls on one instance run one after another.
''' </summary>
Public Class OrdenCompra
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD

    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter


    ''' <summary>
    ''' These tables are created once and reused; each read function clears the rows before filling,
    ''' so a caller that keeps a returned table sees its rows replaced on the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' cmd and sqlc are shared by every method; each method sets cmd.Connection again before
    ''' executing, and the write methods also bind cmd.Transaction to the transaction they just
    ''' began.
    ''' </summary>
    Dim cmd As New SqlClient.SqlCommand
    Dim sqlc As New SqlClient.SqlConnection
    Dim myTrans As SqlClient.SqlTransaction

    ''' <summary>
    ''' Parses with the invariant culture, where "." is the decimal point and no group separator is
    ''' accepted, so "1234.50" gives 1234.5 while "1.234,50" raises FormatException; inside the
    ''' write methods that exception leads to a rollback.
    ''' </summary>
    Private Function NumeroSql(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    End Function

    Function insertar(ByVal codSucursalPertenece As Long, _
                      ByVal codMoneda As Long, _
                      ByVal codUsuario As Long, _
                      ByVal codEmpresa As Long, _
                      ByVal codSucursal As Integer, _
                      ByVal codProveedor As Long, _
                      ByVal estado As Integer, _
                      ByVal codTransporte As Long, _
                      ByVal codComprobante As Integer, _
                      ByVal numOrdenCompra As String, _
                      ByVal fechaOrden As String, _
                      ByVal plazo As String, _
                      ByVal cotizacion1 As String, _
                      ByVal cotizacion2 As String, _
                      ByVal detalles As DataTable, _
                      ByVal ip As String, _
                      ByVal importe As String) As Long

        ' BeginTransaction needs sqlc already open, so ser.Abrir must run first; the name given
        ' here is the one passed to Rollback in the Catch block.
        ser.Abrir(sqlc)
        'Iniciamos el Proceso de Transacciones----BEGIN TRANSACTION ------/
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            Dim codigo_orden As Long
            Dim numero_orden As String
            Dim cantidad As String
            Dim costo As String
            Dim pocentajeIVA As String
            sql = ""
            ' One batch picks both keys under the transaction. @CODIGO is MAX+1, starting at 1 on
            ' an empty table, and UPDLOCK, HOLDLOCK keep the read range locked until commit, so a
            ' concurrent insert doing the same read waits. @NUMORDEN starts at DETPC.ULTIMO+1 for
            ' this company, branch, IP and voucher type, or 1 with no DETPC row. The loop walks
            ' upward past numbers already used for this voucher type. Example: ULTIMO 41, orders
            ' 42 and 43 exist, so 44 is stored and written back to ULTIMO. Without a DETPC row the
            ' UPDATE changes nothing.
            sql = "DECLARE @EXISTE INTEGER, @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, " & _
                  "@CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODORDENCOMPRA), 0) + 1 FROM ORDENCOMPRA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "SET  @CONDICION = 10 " & _
                  "SET @NUMORDEN = ISNULL((SELECT ISNULL(D.ULTIMO+1,1) AS ULTIMO " & _
                  "FROM DETPC D WHERE D.CODEMPRESA = " & codEmpresa & " AND D.CODSUCURSAL = " & codSucursalPertenece & " AND D.IP = @IP AND D.CODCOMPROBANTE = " & codComprobante & "), 1) " & _
                  "WHILE @CONDICION = 10 " & _
                  "	BEGIN " & _
                  "		SELECT @EXISTE=ISNULL(MAX(CODORDENCOMPRA),0) FROM ORDENCOMPRA " & _
                  "       WHERE NUMORDENCOMPRA = @NUMORDEN AND CODCOMPROBANTE = " & codComprobante & _
                  " 		IF @EXISTE = 0 " & _
                  "			BEGIN " & _
                  "				SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                  "				SET @CONDICION=20 " & _
                  "			END " & _
                  "		ELSE " & _
                  "			BEGIN " & _
                  "				SET @NUMORDEN=@NUMORDEN + 1 " & _
                  "			END " & _
                  "		END " & _
                  "INSERT INTO ORDENCOMPRA(CODORDENCOMPRA, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, " & _
                  "CODPROVEEDOR, CODCOMPROBANTE, NUMORDENCOMPRA, " & _
                  "FECHAORDEN, PLAZOENTREGA, CODTRANSPORTE, COTIZACION1, COTIZACION2, ESTADO, " & _
                  "FECGRA) " & _
                  "VALUES(@CODIGO, " & codMoneda & ", " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & _
                  codProveedor & ", " & codComprobante & ", @NUMEROCOMPROBANTE, @FECHAORDEN, @PLAZOENTREGA, " & _
                  codTransporte & ", @COTIZACION1, @COTIZACION2, " & estado & ", getdate()) " & _
                  "UPDATE DETPC " & _
                  "SET ULTIMO =  @NUMEROCOMPROBANTE " & _
                  "WHERE IP = @IP AND CODEMPRESA = " & codEmpresa & _
                  " AND CODSUCURSAL = " & codSucursalPertenece & " AND CODCOMPROBANTE = " & codComprobante & " " & vbCrLf & _
                  "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is swapped for an empty string so every parameter carries a value when the
            ' batch runs.
            cmd.Parameters.AddWithValue("@IP", If(ip, ""))
            cmd.Parameters.AddWithValue("@FECHAORDEN", If(fechaOrden, ""))
            cmd.Parameters.AddWithValue("@PLAZOENTREGA", If(plazo, ""))
            ' The rates go straight to NumeroSql without the comma swap used for the detail rows,
            ' so they must already use "." as the decimal point.
            cmd.Parameters.AddWithValue("@COTIZACION1", NumeroSql(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", NumeroSql(cotizacion2))
            ' The batch ends with a single SELECT, so one row is read for the new internal code
            ' and the visible order number; the reader is closed before cmd is reused for the
            ' detail inserts.
            dr = cmd.ExecuteReader()
            If dr.HasRows Then
                dr.Read()
                codigo_orden = dr("CODIGO")
                numero_orden = dr("NUMERO")
                dr.Close()
            End If

            ' Each detail cell is read as text in the "1.234,56" style. Dots are stripped first
            ' and then the comma becomes the decimal point, so "1.234,56" becomes "1234.56" and
            ' parses to 1234.56. Reversing the two Replace calls would turn every comma into a dot
            ' and then delete it. An empty table inserts no lines but still audits and commits the
            ' header.
            For fila As Integer = 0 To detalles.Rows.Count - 1
                cantidad = detalles.Rows(fila)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = detalles.Rows(fila)("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                pocentajeIVA = detalles.Rows(fila)("Poriva")
                pocentajeIVA = pocentajeIVA.Replace(".", "")
                pocentajeIVA = pocentajeIVA.Replace(",", ".")
                sql = ""
                ' LINEANUMERO is the zero-based row index, which DsRecorrerDetalle sorts on to
                ' return lines in the order they had in the table.
                sql = "INSERT INTO ORDENCOMPRADETALLE(CODPRODUCTO, CODORDENCOMPRA, " & _
                      "CODMONEDAPRODUCTO, " & _
                      "CANTIDAD, COSTO, PORCENTAJEIVA, LINEANUMERO) " & _
                      "VALUES (@CODPRODUCTO, " & codigo_orden & ", " & _
                      "@CODMONEDAPRODUCTO, @CANTIDAD, @COSTO, @PORCENTAJEIVA, " & fila & ")"
                cmd.CommandText = sql
                ' The same command object is reused for every line, so the previous row's
                ' parameters are cleared before this row's are added.
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(fila)("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDAPRODUCTO", detalles.Rows(fila)("Codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", NumeroSql(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", NumeroSql(costo))
                cmd.Parameters.AddWithValue("@PORCENTAJEIVA", NumeroSql(pocentajeIVA))
                cmd.ExecuteNonQuery()

            Next
            cmd.Parameters.Clear()

            ' The audit gets cmd while it is still bound to the open connection and transaction,
            ' so it runs before Commit. The three flags before codUsuario are 1,0,0 here, 0,1,0 in
            ' Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarMovimiento("Orden de Compra", _
                                 funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), _
                                 funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codComprobante, codEmpresa) & "  ", _
                                 numero_orden, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), _
                                  cotizacion1, cotizacion2, fechaOrden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 1, 0, 0, _
                                  codUsuario, codEmpresa, cmd)

            ' A successful insert returns a code of at least 1, since @CODIGO starts at 1, so
            ' callers can treat the 0 returned by the Catch block as failure.
            myTrans.Commit()
            Return codigo_orden

        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' If Rollback itself throws a SqlException while the transaction still has a
                ' connection, the method returns 0 at once. Otherwise execution falls through to
                ' the second message and the same 0.
                myTrans.Rollback("InsertarOrden")
            Catch ex2 As SqlClient.SqlException
                If Not myTrans.Connection Is Nothing Then
                    MsgBox("Error" & vbNewLine & ex2.Message)
                    Return 0
                End If
            End Try
            MsgBox("Error" & vbNewLine & ex.Message)
            Return 0
        Finally
            ' This always runs, on success or failure, so the parameters are cleared and the
            ' connection is closed through ser.Cerrar.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function
    ''' <summary>
    ''' Removes an order and its lines in one transaction and returns True only after commit.
    ''' numero, fechaorden, the rates and importe only feed the audit, and detalles supplies only
    ''' its row count. DETPC is not touched, so later inserts keep counting from its stored ULTIMO.
    ''' </summary>
    Function Eliminar(ByVal cod_orden As Long, _
                        ByVal codempresa As Long, ByVal codusuario As Long, _
                        ByVal codsucursal As Long, _
                        ByVal codmoneda As Long, _
                        ByVal numero As String, _
                        ByVal fechaorden As String, _
                        ByVal codcomprobante As Long, _
                        ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
                        ByVal detalles As DataTable, ByVal importe As String) As Boolean

        ser.Abrir(sqlc)
        'Iniciamos el Proceso de Transacciones----BEGIN TRANSACTION ------/
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Lines are deleted before the header, so no ORDENCOMPRADETALLE row is left referring
            ' to an order that no longer exists; if either statement fails, both are rolled back.
            sql = "DELETE FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM ORDENCOMPRA WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarMovimiento("Orden de Compra", _
                     funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codsucursal, codempresa), _
                     funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codcomprobante, codempresa) & "  ", _
                     numero, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codmoneda, codempresa), _
                      cotizacion1, cotizacion2, fechaorden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 0, 0, 1, _
                      codusuario, codempresa, cmd)

            myTrans.Commit()

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' On a failed rollback the exception text is shown and False is returned; every
                ' path out of this Catch returns False.
                myTrans.Rollback("EliminarOrden")
            Catch ex2 As SqlClient.SqlException
                MsgBox(ex2.ToString)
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
    ''' Updates the header in place and rebuilds all of its lines inside one transaction. It returns
    ''' True after commit and False after any exception.
    ''' </summary>
    Public Function Modificar(ByVal cod_orden As Long, ByVal codigo_moneda As Long, _
                          ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, _
                          ByVal codigo_sucursal As Long, ByVal codigo_proveedor As Long, _
                          ByVal codigo_comprobante As Long, ByVal numero_orden As String, _
                          ByVal fecha_orden As String, ByVal cotizacion1 As String, _
                          ByVal cotizacion2 As String, ByVal codTransporte As Long, _
                          ByVal estado As Integer, ByVal plazo As String, _
                          ByVal detalles As DataTable, ByVal importe As String) As Boolean

        ser.Abrir(sqlc)
        'Iniciamos el Proceso de Transacciones----BEGIN TRANSACTION ------/
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarOrden")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try

            Dim cantidad As String
            Dim costo As String
            Dim porcentajeIVA As String
            sql = ""

            ' Only currency, user, provider, date, rates, state and delivery term are rewritten,
            ' and FECGRA gets the server time; the order number, voucher type and branch keep
            ' their stored values.
            sql = "UPDATE ORDENCOMPRA SET CODMONEDA = " & codigo_moneda & ", CODUSUARIO = " & codigo_usuario & _
                  ", CODPROVEEDOR = " & codigo_proveedor & ", FECHAORDEN = @FECHAORDEN, COTIZACION1 = " & _
                  "@COTIZACION1, COTIZACION2 = @COTIZACION2, ESTADO = " & estado & ", PLAZOENTREGA = " & _
                  "@PLAZOENTREGA, FECGRA = GETDATE() WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAORDEN", If(fecha_orden, ""))
            cmd.Parameters.AddWithValue("@COTIZACION1", NumeroSql(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", NumeroSql(cotizacion2))
            cmd.Parameters.AddWithValue("@PLAZOENTREGA", If(plazo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            sql = ""
            ' Existing lines are deleted and then reinserted from detalles, so the saved lines
            ' always match the table exactly, including removed rows, and LINEANUMERO is
            ' renumbered from 0.
            sql = "DELETE FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = " & cod_orden & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Uses the same "1.234,56" to "1234.56" conversion as insertar before parsing, so both
            ' paths store identical numbers for identical input.
            For fila As Integer = 0 To detalles.Rows.Count - 1
                cantidad = detalles.Rows(fila)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                costo = detalles.Rows(fila)("Costo")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")
                porcentajeIVA = detalles.Rows(fila)("Poriva")
                porcentajeIVA = porcentajeIVA.Replace(".", "")
                porcentajeIVA = porcentajeIVA.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO ORDENCOMPRADETALLE(CODPRODUCTO, CODORDENCOMPRA, " & _
                      "CODMONEDAPRODUCTO, " & _
                      "CANTIDAD, COSTO, PORCENTAJEIVA,LINEANUMERO) " & _
                      "VALUES (@CODPRODUCTO, " & cod_orden & ", " & _
                      "@CODMONEDAPRODUCTO, @CANTIDAD, @COSTO, @PORCENTAJEIVA, " & fila & ")"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalles.Rows(fila)("Codproducto"))
                cmd.Parameters.AddWithValue("@CODMONEDAPRODUCTO", detalles.Rows(fila)("Codmoneda"))
                cmd.Parameters.AddWithValue("@CANTIDAD", NumeroSql(cantidad))
                cmd.Parameters.AddWithValue("@COSTO", NumeroSql(costo))
                cmd.Parameters.AddWithValue("@PORCENTAJEIVA", NumeroSql(porcentajeIVA))
                cmd.ExecuteNonQuery()

            Next
            cmd.Parameters.Clear()

            auditoria.InsertarMovimiento("Orden de Compra", _
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codigo_sucursal, codigo_empresa), _
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", codigo_comprobante, codigo_empresa) & "  ", _
                                         numero_orden, funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codigo_moneda, codigo_empresa), _
                                         cotizacion1, cotizacion2, fecha_orden, Now.ToShortDateString, "", importe, detalles.Rows.Count, 0, 1, 0, _
                                         codigo_usuario, codigo_empresa, cmd)

            ' Commit covers the header update, the line replacement and the audit call together.
            myTrans.Commit()
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarOrden")
            Catch ex2 As SqlClient.SqlException
                MsgBox(ex2.ToString)
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try

    End Function
    ''' <summary>
    ''' Returns the internal codes of every order of one company, in whatever order the server
    ''' returns them; on a query error the message is shown and the cleared, empty table is
    ''' returned.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlClient.SqlDataAdapter
        sql = ""
        sql = "SELECT CODORDENCOMPRA FROM ORDENCOMPRA O WHERE O.CODEMPRESA = " & codigo_empresa & ""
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
    ''' The comma joins act as inner joins, so an order whose provider, currency, transport, branch
    ''' or voucher type has no matching row returns no rows at all. Dates come back as dd/mm/yyyy
    ''' text through CONVERT style 103. The provider name is the trimmed surname and first name
    ''' joined by a space.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT O.CODORDENCOMPRA, O.CODPROVEEDOR, O.CODMONEDA, O.CODCOMPROBANTE, " & _
              "O.CODSUCURSAL, CONVERT(VARCHAR(10), O.FECHAORDEN, 103) AS FECHAORDEN, O.COTIZACION1, O.COTIZACION2, " & _
              "O.NUMORDENCOMPRA, O.CODTRANSPORTE, RTRIM(O.PLAZOENTREGA) AS PLAZO, " & _
              "RTRIM(T.NUMTRANSPORTE) AS NUMTRANSPORTE, RTRIM(T.DESTRANSPORTE) AS DESTRANSPORTE, " & _
              "RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, (RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS " & _
              "DESPROVEEDOR, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              "RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              "RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, RTRIM(TC.DESCOMPROBANTE) AS DESCOMPROBANTE, " & _
              "O.ESTADO, CONVERT(VARCHAR(10), O.FECHAAUTORI, 103) AS FECHAAUTORIZACION FROM ORDENCOMPRA O, " & _
              "PROVEEDOR P, MONEDA M, TIPOTRANSPORTE T, SUCURSAL S, TIPOCOMPROBANTE TC WHERE O.CODPROVEEDOR = P.CODPROVEEDOR AND " & _
              "O.CODMONEDA = M.CODMONEDA AND O.CODTRANSPORTE = T.CODTRANSPORTE AND O.CODSUCURSAL = S.CODSUCURSAL AND " & _
              "O.CODCOMPROBANTE = TC.CODCOMPROBANTE AND O.CODORDENCOMPRA = " & codigo_de_busqueda & ""

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlClient.SqlDataAdapter(cmd)
            ' Errors are shown in a message box, not raised to the caller. The table was cleared
            ' first, so a failed query leaves it empty.
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Returns the saved lines of one order joined to PRODUCTOS, sorted by LINEANUMERO; a line
    ''' whose product has no row in PRODUCTOS is left out, and a missing description becomes an
    ''' empty string.
    ''' </summary>
    Function DsRecorrerDetalle(ByVal codigo_orden As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()

        sql = ""
        sql = "SELECT OD.CODORDENCOMPRA, OD.CODPRODUCTO, OD.CANTIDAD, OD.COSTO, OD.PORCENTAJEIVA, " & _
              "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              "ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, P.CODMONEDA, P.ULTIMOCOSTO " & _
              "FROM ORDENCOMPRADETALLE OD, PRODUCTOS P WHERE OD.CODPRODUCTO = P.CODPRODUCTO " & _
              "AND OD.CODORDENCOMPRA = " & codigo_orden & " ORDER BY LINEANUMERO"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)

        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    ''' <summary>
    ''' Returns the single product row with its VAT percentage taken from IVA through CODIVA. A
    ''' product whose CODIVA has no IVA row returns an empty table, and a null COSTOPP is returned
    ''' as 0.
    ''' </summary>
    Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()

        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, " & _
              "ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA " & _
              "FROM PRODUCTOS P INNER JOIN IVA I ON P.CODIVA = I.CODIVA " & _
              "WHERE CODPRODUCTO = " & codigoProducto & " "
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

End Class
