' Records, deletes and reads purchase returns to suppliers in a SQL Server database, keeping
' per-branch stock in step. insertar writes everything inside one transaction on the shared
' connection: the header with a new code, each detail line with its stock decrease, optional
' production entries for one product, and an audit movement. It commits all of it or rolls all of
' it back. eliminar adds the returned stock back, deletes the detail and then the header, and
' audits, all in its own transaction. The read methods fill class-level DataTables or read a
' single value. Every method reuses the same connection, command, reader and adapter fields, so
' one instance must not run two calls at once.
Imports BD.ABD
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports Funcion.Funcion

Public Class DevolucionCompra
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD()
    ''' <summary>
    ''' Shared by every method; each call opens it through ser.Abrir and closes it in Finally, so no
    ''' connection outlives a call.
    ''' </summary>
    Dim sqlc As New SqlClient.SqlConnection
    Dim cmd As New SqlClient.SqlCommand
    ''' <summary>
    ''' Used by insertar; eliminar declares its own local transaction instead.
    ''' </summary>
    Dim myTrans As SqlClient.SqlTransaction
    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Each query method clears these result tables before refilling them and returns the same
    ''' instance, so a table a caller got earlier is emptied and refilled by the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dtPrioridad As New DataTable("PRIORIDAD")
    Dim dt As New DataTable

    ''' <summary>
    ''' Returns the new CODDEVOLUCION, or 0 after rolling back; codes start at 1, so 0 always means
    ''' failure. Header amounts go straight to Numero and must already use '.' as the decimal mark.
    ''' Detail amounts must be in comma-decimal text. Only lines whose product equals CODPOLLITO
    ''' feed production, and only when actualizarProduccion is True.
    ''' </summary>
    Public Function insertar(ByVal codigo_moneda As Long, ByVal codigo_usuario As Long,
                             ByVal codigo_empresa As Long, ByVal codigo_sucursal As Integer, ByVal codigo_proveedor As Long,
                             ByVal codigo_comprobante As Integer, ByVal numero_Devolucion As String,
                             ByVal fecha_Devolucion As Date, ByVal cotizacion1 As String, ByVal cotizacion2 As String,
                             ByVal total_exenta As String, ByVal total_gravada As String, ByVal total_iva As String,
                             ByVal total_Devolucion As String, ByVal total_descuento As String, ByVal codcompra As String,
                             ByVal porcendescuento As String, ByVal detalles As DataTable, ByVal codigo_ip As String, ByVal actualizarProduccion As Boolean,
                             ByVal CODPOLLITO As Long) As Long

        ser.Abrir(sqlc)
        ' Binding cmd to the transaction makes every later statement part of it, including the
        ' audit insert, which receives cmd.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarDevoluciones")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Dim codigo As Long
        Dim i As Integer
        Dim cantidad As String
        Dim costobruto As String
        Dim costoneto As String
        Dim costopromedio As String
        Dim ultimocosto As String
        Dim iva As String
        Dim desc As String
        Dim comision As String
        Dim fecha_minima As String
        Dim total As Decimal
        Dim cantidadactual As Decimal
        Dim costoponderado As Decimal
        Dim linea As Integer
        Dim codproduccion As Long

        Dim costAux As Decimal
        ' A purchase code of zero means the return is not tied to a purchase; the "Null" marker is
        ' turned into DBNull when @CODCOMPRA is bound.
        If CDbl(codcompra) = 0 Then
            codcompra = "Null"
        End If

        Try
            sql = ""
            sql = "DECLARE @CODIGO AS NUMERIC(18) " &
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODDEVOLUCION), 0) + 1 FROM DEVOLUCIONCOMPRA WITH (UPDLOCK, HOLDLOCK)) " &
                  "INSERT INTO DEVOLUCIONCOMPRA(" &
                  "CODDEVOLUCION, CODMONEDA, CODUSUARIO, CODEMPRESA, CODSUCURSAL, CODPROVEEDOR, " &
                  "CODCOMPROBANTE, NUMDEVOLUCION, FECHADEVOLUCION, CODCOMPRA, COTIZACION1, COTIZACION2, " &
                  "TOTALEXENTA, TOTALGRAVADA, TOTALIVA, TOTALDEVOLUCION, TOTALDESCUENTO, PORCENTAJEDESCUENTO, FECGRA) " &
                  " VALUES " &
                  "(@CODIGO, " & codigo_moneda & ", " & codigo_usuario & ", " & codigo_empresa & ", " & codigo_sucursal & ", " & codigo_proveedor & ", " &
                   codigo_comprobante & ", @NUMDEVOLUCION,'" & fecha_Devolucion & "', @CODCOMPRA, @COTIZACION1, @COTIZACION2, " &
                  "@TOTALEXENTA, @TOTALGRAVADA, @TOTALIVA, @TOTALDEVOLUCION, @TOTALDESCUENTO, @PORCENDESCUENTO,GETDATE())" &
                  "UPDATE DETPC SET ULTIMO =  @NUMDEVOLUCION WHERE IP = @IP AND " &
                  "CODEMPRESA = " & codigo_empresa & " AND CODSUCURSAL = " &
                   codigo_sucursal & " AND CODCOMPROBANTE = " & codigo_comprobante &
                  " SELECT @CODIGO AS CODIGO "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMDEVOLUCION", If(numero_Devolucion, ""))
            cmd.Parameters.AddWithValue("@IP", If(codigo_ip, ""))
            cmd.Parameters.AddWithValue("@CODCOMPRA", If(codcompra = "Null", CObj(DBNull.Value), CObj(Numero(codcompra))))
            cmd.Parameters.AddWithValue("@COTIZACION1", Numero(cotizacion1))
            cmd.Parameters.AddWithValue("@COTIZACION2", Numero(cotizacion2))
            cmd.Parameters.AddWithValue("@TOTALEXENTA", Numero(total_exenta))
            cmd.Parameters.AddWithValue("@TOTALGRAVADA", Numero(total_gravada))
            cmd.Parameters.AddWithValue("@TOTALIVA", Numero(total_iva))
            cmd.Parameters.AddWithValue("@TOTALDEVOLUCION", Numero(total_Devolucion))
            cmd.Parameters.AddWithValue("@TOTALDESCUENTO", Numero(total_descuento))
            cmd.Parameters.AddWithValue("@PORCENDESCUENTO", Numero(porcendescuento))
            ' The reader must be closed before cmd runs again on this connection; codigo stays 0
            ' if the batch returns no row.
            dr = cmd.ExecuteReader
            cmd.Parameters.Clear()
            If dr.HasRows = True Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                dr.Close()
            End If
            ' In year Y this gives "31/12/(Y-1)", the last day of the previous year. It becomes
            ' ULTIMOINVENTARIO only for stock rows created by this return.
            fecha_minima = "31/12/" & (fecha_Devolucion.Year - 1)
            sql = ""
            For i = 0 To detalles.Rows.Count - 1
                'LIMPIANDO COMAS Y PUNTOS DE MILES
                cantidad = CStr(detalles.Rows(i)("CANTIDAD"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                costobruto = CStr(detalles.Rows(i)("COSTOBRUTO"))
                costobruto = costobruto.Replace(".", "")
                costobruto = costobruto.Replace(",", ".")

                costoneto = CStr(detalles.Rows(i)("COSTONETO"))
                costoneto = costoneto.Replace(".", "")
                costoneto = costoneto.Replace(",", ".")

                costopromedio = CStr(detalles.Rows(i)("COSTOPROMEDIO"))
                costopromedio = costopromedio.Replace(".", "")
                costopromedio = costopromedio.Replace(",", ".")

                ultimocosto = CStr(detalles.Rows(i)("ULTIMOCOSTO"))
                ultimocosto = ultimocosto.Replace(".", "")
                ultimocosto = ultimocosto.Replace(",", ".")

                iva = CStr(detalles.Rows(i)("PORIVA"))
                iva = iva.Replace(".", "")
                iva = iva.Replace(",", ".")

                desc = CStr(detalles.Rows(i)("PORDESC"))
                desc = desc.Replace(".", "")
                desc = desc.Replace(",", ".")

                comision = CStr(detalles.Rows(i)("PORCENCOMI"))
                comision = comision.Replace(".", "")
                comision = comision.Replace(",", ".")
                'LIMPIANDO COMAS Y PUNTOS DE MILES
                sql = ""
                ' LINEANUMERO is the zero-based row index, which DsRecorrerDetalle later orders
                ' by. If the product already has a stock row for the branch, the quantity is
                ' subtracted from it. Otherwise a row is created with the negated quantity:
                ' returning 3 units then gives CANTIDAD -3 and STOCKINICIAL 0.
                sql = "DECLARE @CODPRODUCTO NUMERIC(18), @CODSUCURSAL NUMERIC(18) " & vbCrLf
                sql &= "INSERT INTO DEVOLUCIONCOMPRADETALLE(CODPRODUCTO, CODDEVOLUCION, " &
                      "CANTIDADDEVUELTA, COSTOBRUTO, COSTONETO, COSTOPROMEDIO, COSTOULTIMO, " &
                      "IVA, [DESC], LINEANUMERO) " &
                      "VALUES (@PRODUCTO, " &
                                               codigo & ", " &
                                               "@CANTIDAD, " &
                                               "@COSTOBRUTO, " &
                                               "@COSTONETO, " &
                                               "@COSTOPROMEDIO, " &
                                               "@ULTIMOCOSTO, " &
                                               "@IVA, " &
                                               "@DESC, " &
                                               i & ") SET @CODPRODUCTO = @PRODUCTO " & vbCrLf & _
                      "SET @CODSUCURSAL = " & codigo_sucursal & " " & vbCrLf & _
                      "IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE " & _
                      "CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL) " & vbCrLf & _
                      "BEGIN    " & _
                      "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD    " & _
                      "WHERE CODPRODUCTO = @CODPRODUCTO AND CODSUCURSAL = @CODSUCURSAL " & _
                      "END " & vbCrLf & _
                      "ELSE " & _
                      "BEGIN    " & _
                      "INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO,CODSUCURSAL,CANTIDAD,    STOCKINICIAL,ULTIMOINVENTARIO,FECGRA)    " & _
                      "VALUES(@CODPRODUCTO,@CODSUCURSAL,-1 * @CANTIDAD, 0, '" & fecha_minima & "', GETDATE()) " & _
                      "END " & vbCrLf

                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' The product value is bound as the raw cell object. DataRow name lookup falls
                ' back to a case-insensitive match, which is why "Codproducto" and "CodProducto"
                ' both work.
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i)("Codproducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", Numero(cantidad))
                cmd.Parameters.AddWithValue("@COSTOBRUTO", Numero(costobruto))
                cmd.Parameters.AddWithValue("@COSTONETO", Numero(costoneto))
                cmd.Parameters.AddWithValue("@COSTOPROMEDIO", Numero(costopromedio))
                cmd.Parameters.AddWithValue("@ULTIMOCOSTO", Numero(ultimocosto))
                cmd.Parameters.AddWithValue("@IVA", Numero(iva))
                cmd.Parameters.AddWithValue("@DESC", Numero(desc))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            'AGRGAR NOTA DE CREDITO (TABLAS PRODUCCIONPOLLO Y PRODUCCIONPOLLODETAJALLE)
            If (actualizarProduccion = True) Then
                ' These lookups go through funcion without cmd or myTrans, so they do not share
                ' this transaction's command.
                codproduccion = funcion.Validar_Tabla("CODPRODUCCION", "PRODUCCIONPOLLO", "FECHAFIN IS NULL AND CODSUCURSAL", CStr(codigo_sucursal), CStr(codigo_empresa))
                linea = CInt(funcion.Validar_Tabla("LINEANUMERO + 1", "PRODUCCIONPOLLODETALLE", "CODPRODUCCION = " & codproduccion & " ---", CStr(codproduccion), CStr(codigo_empresa)))
                costoponderado = CDec(funcion.Descripcion_Tabla("''), (CANTIDADACTUAL", "PRODUCCIONPOLLO", "CODPRODUCCION", CStr(codproduccion), codigo_empresa))
                For i = 0 To detalles.Rows.Count - 1
                    ' Only lines of the CODPOLLITO product create production entries; all other
                    ' lines have already been fully handled in the first loop.
                    If detalles.Rows(i)("CodProducto") = CODPOLLITO Then
                        ' The cell is converted with CDec, rounded to 5 decimals and written back
                        ' with ToString, then normalised like the detail text. This assumes
                        ' ToString writes ',' as the decimal mark: 12.345678 becomes "12,34568"
                        ' and then "12.34568".
                        total = CDec(detalles.Rows(i)("CANTIDAD"))
                        costAux = Math.Round(total, 5)
                        cantidad = costAux.ToString
                        cantidad = cantidad.Replace(".", "")
                        cantidad = cantidad.Replace(",", ".")

                        cantidadactual = CDec(detalles.Rows(i)("COSTONETO"))
                        costAux = Math.Round(cantidadactual, 5)
                        costoneto = costAux.ToString
                        costoneto = costoneto.Replace(".", "")
                        costoneto = costoneto.Replace(",", ".")

                        ' The value from the production lookup is rounded the same way and stored
                        ' as CANTIDADFECHA through @COSTOD.
                        costAux = Math.Round(costoponderado, 5)
                        Dim costod As String = costAux.ToString
                        costod = costod.Replace(".", "")
                        costod = costod.Replace(",", ".")

                        'CARGAR PRODUCCION EN DETALLE
                        sql = ""
                        ' Links the production line back to this return through
                        ' CODDEVOLUCIONCOMPRA = codigo; the purchase, transfer and adjustment
                        ' columns are left NULL.
                        sql = " INSERT INTO PRODUCCIONPOLLODETALLE(CODPRODUCCION, LINEANUMERO, CODCOMPRA, " & _
                              "       CODTRANSFERENCIA, CODAJUSTE, " & vbCrLf & _
                              "       FECHA, CANTIDAD, COSTO, CODMONEDA, COTIZACION1, COTIZACION2, " & _
                              "       CODPRODUCTO, CANTIDADFECHA, CODDEVOLUCIONCOMPRA) " & vbCrLf & _
                              "       VALUES(" & codproduccion & ", " & linea & ", NULL, NULL, NULL, " & vbCrLf & _
                              "       '" & fecha_Devolucion & "', @CANTIDAD, @COSTONETO, " & vbCrLf & _
                              "       " & codigo_moneda & ", @COTIZACION1, @COTIZACION2,        " & _
                              CODPOLLITO & ", @COSTOD, " & codigo & ") "
                        cmd.CommandText = sql
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CANTIDAD", Numero(cantidad))
                        cmd.Parameters.AddWithValue("@COSTONETO", Numero(costoneto))
                        cmd.Parameters.AddWithValue("@COTIZACION1", Numero(cotizacion1))
                        cmd.Parameters.AddWithValue("@COTIZACION2", Numero(cotizacion2))
                        cmd.Parameters.AddWithValue("@COSTOD", Numero(costod))
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()

                        'ACTUALIZAR PRODUCCION
                        sql = " UPDATE PRODUCCIONPOLLO SET CANTIDADDEVUELTA = CANTIDADDEVUELTA + @CANTIDAD,  CANTIDADACTUAL = CANTIDADACTUAL - @CANTIDAD WHERE CODPRODUCCION = " & codproduccion & vbCrLf
                        cmd.CommandText = sql
                        cmd.Parameters.AddWithValue("@CANTIDAD", Numero(cantidad))
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.Clear()
                    End If
                Next
            End If

            ' Passing cmd writes the movement inside the open transaction, so a failure here also
            ' rolls back the return. The three numeric flags are 1,0,0 here and 0,0,1 in eliminar.
            auditoria.InsertarMovimiento("Devolución",
                                         funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codigo_sucursal), codigo_empresa),
                                         funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codigo_comprobante), codigo_empresa) & " ",
                                         numero_Devolucion & " ",
                                         funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codigo_moneda), codigo_empresa),
                                         cotizacion1, cotizacion2,
                                         CStr(fecha_Devolucion), Now.ToShortDateString(), "", total_Devolucion, CStr(detalles.Rows.Count), 1, 0, 0, codigo_usuario, codigo_empresa, cmd)
            ' Commit happens only after every line, production entry and audit row has succeeded.
            myTrans.Commit()
            Return (codigo)
        Catch ex As Exception
            ' Any exception, including a FormatException from Numero, is shown in a message box
            ' and undoes the whole return.
            MsgBox(ex.ToString)
            myTrans.Rollback("InsertarDevoluciones")
            Return (0)
        Finally
            ' The connection is closed both directly and through ser.Cerrar, whether the call
            ' committed or rolled back.
            sqlc.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Float, which accepts a sign, a '.'
    ''' decimal point, an exponent and surrounding spaces but no group separators. For example,
    ''' "1,5" throws a FormatException, and null throws as well.
    ''' </summary>
    Private Shared Function Numero(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Returns True after commit and False after rollback, without showing the error. The detalles
    ''' table needs "cantidad" in comma-decimal text and "Codproducto" for each line.
    ''' </summary>
    Public Function eliminar(ByVal cod_Devolucion As Long, ByVal codigo_sucursal As Long, ByVal detalles As DataTable, ByVal codigo_usuario As Long, ByVal codigo_empresa As Long, ByVal codigo_moneda As Long, ByVal codigo_comprobante As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal fecha_devolucion As String, ByVal total_devolucion As String, ByVal numdevolucion As String) As Boolean
        Dim cantidad As String
        Dim i As Integer
        ser.Abrir(sqlc)
        ' This local shadows the field, so only this method's transaction is committed or rolled
        ' back here.
        Dim myTrans As SqlClient.SqlTransaction
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarDevolucion")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            For i = 0 To detalles.Rows.Count - 1
                cantidad = CStr(detalles.Rows(i)("cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                ' This only updates existing stock rows: a product with no PRODUCTOSUCURSAL row
                ' for the branch matches zero rows and gets nothing back.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" &
                       " WHERE CODSUCURSAL = " & CStr(codigo_sucursal) & " AND CODPRODUCTO = @PRODUCTO"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CANTIDAD", Numero(cantidad))
                cmd.Parameters.AddWithValue("@PRODUCTO", detalles.Rows(i)("Codproducto"))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next
            sql = ""
            ' Detail rows are removed first and the header second, both selected by the return
            ' code.
            sql = "DELETE FROM DEVOLUCIONCOMPRADETALLE " &
                  "WHERE CODDEVOLUCION = " & CStr(cod_Devolucion) & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM DEVOLUCIONCOMPRA " &
                  "WHERE CODDEVOLUCION = " & CStr(cod_Devolucion) & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarMovimiento("Devolución",
                                          funcion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CStr(codigo_sucursal), codigo_empresa),
                                          funcion.Descripcion_Tabla("DESCOMPROBANTE", "TIPOCOMPROBANTE", "CODCOMPROBANTE", CStr(codigo_comprobante), codigo_empresa) & " ",
                                          numdevolucion,
                                          funcion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", CStr(codigo_moneda), codigo_empresa),
                                          cotizacion1, cotizacion2,
                                          fecha_devolucion, Now.ToShortDateString(), "", total_devolucion, CStr(detalles.Rows.Count), 0, 0, 1, codigo_usuario, codigo_empresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Everything done so far, including stock restored in the loop, is undone.
            myTrans.Rollback("EliminarDevolucion")
            Return (False)
        Finally
            sqlc.Close()
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Lists every return code of the company in no set order; errors are rethrown after the
    ''' connection is closed.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable

        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            sql = "SELECT CODDEVOLUCION AS CODDEVOLUCION " &
                  "FROM DEVOLUCIONCOMPRA " &
                  "WHERE CODEMPRESA = " & codigo_empresa & ""
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtCodigo)
    End Function
    ''' <summary>
    ''' Loads one return's header with descriptions joined in, and dates formatted with style 103 as
    ''' dd/mm/yyyy. A return without a purchase gets CODCOMPRA 0 and empty purchase fields through
    ''' the outer joins. A missing branch, document type, supplier or currency row yields an empty
    ''' table. Errors are shown and the table is still returned.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        Try
            sql = ""
            sql = " SELECT D.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " &
                  " RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " &
                  " D.CODCOMPROBANTE, RTRIM(TC.NUMTIPOCOMPRO) AS NUMTIPOCOMPRO, " &
                  "RTRIM(TC.DESCOMPROBANTE)AS DESCOMPROBANTE, " &
                  " D.NUMDEVOLUCION, CONVERT(VARCHAR(10), D.FECGRA, 103) AS FECGRA, " &
                  " CONVERT(VARCHAR(10), D.FECHADEVOLUCION, 103) AS FECHADEVOLUCION, " &
                  " D.CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, " &
                  "(RTRIM(P.APELLIDO)+' ' + RTRIM(P.NOMBRE)) AS NOMBREPROVEEDOR, " &
                  " D.CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " &
                  " D.TOTALEXENTA, D.TOTALGRAVADA, D.TOTALIVA, D.TOTALDESCUENTO, D.TOTALDEVOLUCION, " &
                  " D.COTIZACION1, D.COTIZACION2, " &
                  " ISNULL(D.CODCOMPRA, 0) AS CODCOMPRA, " &
                  " ISNULL(T.CODCOMPROBANTE, 0) AS CODCOMPROBANTECOMPRA, " &
                  " ISNULL(RTRIM(T.NUMTIPOCOMPRO), '') AS NUMCOMPROBANTECOMPRA, " &
                  " ISNULL(RTRIM(T.DESCOMPROBANTE), '') AS DESCOMPROBANTECOMPRA, " &
                  " ISNULL(RTRIM(C.NUMCOMPRA), '') AS NUMCOMPRA " &
                  " FROM DEVOLUCIONCOMPRA D INNER JOIN SUCURSAL S ON D.CODSUCURSAL = S.CODSUCURSAL " &
                  " INNER JOIN TIPOCOMPROBANTE TC ON D.CODCOMPROBANTE = TC.CODCOMPROBANTE " &
                  " INNER JOIN PROVEEDOR P ON D.CODPROVEEDOR = P.CODPROVEEDOR " &
                  " INNER JOIN MONEDA M ON D.CODMONEDA = M.CODMONEDA " &
                  " LEFT OUTER JOIN COMPRAS C ON D.CODCOMPRA = C.CODCOMPRA " &
                  " LEFT OUTER JOIN TIPOCOMPROBANTE T ON C.CODCOMPROBANTE = T.CODCOMPROBANTE " &
                  " WHERE D.CODDEVOLUCION = " & codigo_de_busqueda


            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtDescripcion)
    End Function

    ''' <summary>
    ''' Lines come back in LINEANUMERO order, which is the row order insertar received them in.
    ''' Products without a matching PRODUCTOS or IVA row are left out.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo_Devolucion As Long) As DataTable
        ser.Abrir(sqlc)
        dtDetalle.Rows.Clear()
        sql = ""
        sql = "SELECT D.CODDEVOLUCION, D.CODPRODUCTO, " &
               "D.CANTIDADDEVUELTA, ISNULL(D.COSTOPROMEDIO,0) AS COSTOPROMEDIO, D.COSTOBRUTO, D.COSTONETO, D.IVA, D.[DESC], D.COSTOULTIMO, " &
               "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, ISNULL(RTRIM(P.DESPRODUCTO),'') AS DESPRODUCTO, " &
               "P.CODMONEDA, P.CODIVA, P.CODLINEA AS CODLINEA, I.COHEFICIENTE AS COHEFICIENTE " &
               "FROM DEVOLUCIONCOMPRADETALLE D " &
               "INNER JOIN PRODUCTOS P ON D.CODPRODUCTO = P.CODPRODUCTO " &
               "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " &
               "WHERE D.CODDEVOLUCION = " & codigo_Devolucion & " ORDER BY D.LINEANUMERO "
        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtDetalle)
    End Function
    ''' <summary>
    ''' The inner joins drop a product whose IVA or discount code has no matching row, giving an
    ''' empty table.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, " &
              "PORCENTAJEDESCUENTO, COSTOANTERIOR, ULTIMOCOSTO, " &
              "ISNULL(COSTOPP, 0) AS COSTOPP, I.PORCENTAJEIVA, I.COHEFICIENTE " &
              "FROM PRODUCTOS P " &
              "INNER JOIN IVA I ON P.CODIVA = I.CODIVA " &
              "INNER JOIN DESCUENTOPRODUCTO D ON P.CODDESCUENTO = D.CODDESCUENTO " &
              "WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return (dtProducto)
    End Function
    ''' <summary>
    ''' Sums the quantity of one product returned against one purchase across all its returns. With
    ''' no matches, SUM yields one NULL row. Converting that row to Decimal throws inside Try, the
    ''' empty Catch swallows the error, and the method returns 0. Any other error also ends in 0.
    ''' </summary>
    Public Function cantidad_devuelta(ByVal codCompra As Long, ByVal codproducto As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT SUM(DD.CANTIDADDEVUELTA) AS CANTIDADDEVUELTA FROM DEVOLUCIONCOMPRA D " &
              "INNER JOIN DEVOLUCIONCOMPRADETALLE DD ON D.CODDEVOLUCION = DD.CODDEVOLUCION " &
              "WHERE D.CODCOMPRA = " & codCompra & " AND DD.CODPRODUCTO = " & codproducto & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            If dr.HasRows Then
                While dr.Read
                    Return dr.Item("CANTIDADDEVUELTA")
                End While
            End If

        Catch
        Finally
            ' Finally runs after the Return value has been read, so the reader and connection are
            ' closed on every path.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Adds the purchase's outstanding instalment balances, each multiplied by the purchase's
    ''' COTIZACION1: balances 100 and 50 at 7 give 1050. Zero balances are skipped. With no match,
    ''' the NULL sum fails conversion and the Catch returns 0.
    ''' </summary>
    Public Function SaldoFactura(ByVal codigo As Long) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT SUM(FP.SALDOCUOTA * C.COTIZACION1) AS SALDOFACTURA " &
              " FROM FACTURAPAGAR FP INNER JOIN COMPRAS C ON FP.CODCOMPRA = C.CODCOMPRA " &
              " WHERE FP.SALDOCUOTA <> 0 " &
              " AND FP.CODCOMPRA = " & codigo
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read()
                Return dr.Item("SALDOFACTURA")
            End While
        Catch ex As Exception
            Return (0)
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Adds a supplier's positive instalment balances due on or before hastaFecha, each multiplied
    ''' by its purchase's COTIZACION1. ISNULL makes the query always return one numeric row, 0 when
    ''' nothing matches. The date is sent as a string parameter, so the server must be able to read
    ''' its format.
    ''' </summary>
    Public Function SaldoProveedor(ByVal codProveedor As Long, ByVal hastaFecha As String) As Decimal
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT ISNULL((SELECT SUM(FP.SALDOCUOTA * C.COTIZACION1) AS SALDOFACTURA " & _
              " FROM FACTURAPAGAR FP INNER JOIN COMPRAS C ON FP.CODCOMPRA = C.CODCOMPRA " & _
              " WHERE SALDOCUOTA > 0 " & _
              " AND C.CODPROVEEDOR = " & codProveedor & " AND FP.FECHAVCTO <= @HASTAFECHA), 0) " & _
              " AS SALDOPROVEEDOR "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@HASTAFECHA", If(hastaFecha, ""))
            dr = cmd.ExecuteReader()
            cmd.Parameters.Clear()
            While dr.Read()
                Return dr.Item("SALDOPROVEEDOR")
            End While
            Return 0
        Catch ex As Exception
            ' Errors are shown in a message box and the method falls through to return 0.
            MsgBox(ex.ToString)
        Finally
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try
        Return 0
    End Function
End Class
