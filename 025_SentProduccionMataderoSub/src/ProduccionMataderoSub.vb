' Stores a production run as a header row, input lines and output lines, and moves branch stock in
' PRODUCTOSUCURSAL to match. Each input line records where its cost came from: a purchase, a
' transfer or an indirect cost. Insertar takes input stock out of the branch it came from, puts
' the outputs into the run's branch and updates product costs. Eliminar reverses both movements
' from the stored lines and deletes the rows, and Modificar is Eliminar followed by a re-insert
' under the same code and number. Every method shares the fields cmd, sqlc, myTrans and the loop
' values, and each reopens and closes sqlc itself; the DsRecorrer methods fill and return table
' fields in the form, with 0 for an absent purchase or transfer code, that the write methods read
' back.
Imports System.Data
Imports System.Data.SqlClient
Imports BD.ABD
Imports SentAuditoria
Imports Funcion.Funcion

Public Class ProduccionMataderoSub

#Region "Definiciones"
    ''' <summary>
    ''' Validar_Tabla is called with a column, a table, a key column, a key value and the company,
    ''' and its Long result is used as the branch whose stock is adjusted.
    ''' </summary>
    Dim funcion As New Funcion.Funcion
    ''' <summary>
    ''' InsertarTabla is called last in every write, before Commit, and is handed cmd while it is
    ''' still bound to myTrans.
    ''' </summary>
    Dim auditoria As New Auditoria
    ''' <summary>
    ''' ser.Abrir and ser.Cerrar open and close sqlc around every method, and Cerrar sits in each
    ''' Finally so the connection is released on failure too.
    ''' </summary>
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Each DsRecorrer method clears and refills one of these objects and returns it, so a table
    ''' returned earlier by this instance changes under whoever still holds it.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtProducto As New DataTable("PRODUCTO")
    ''' <summary>
    ''' Insertar and Modificar receive parameters with these same names, which hide the fields
    ''' inside them; Eliminar reads its output lines into the dtDetalle field.
    ''' </summary>
    Dim dtOrigenCosto As New DataTable("ORIGENCOSTO")
    Dim dtDetalle As New DataTable("DETALLE")
    ''' <summary>
    ''' Every statement reuses this one command, and Parameters is cleared before each one so values
    ''' from the previous statement are not sent again.
    ''' </summary>
    Dim cmd As New SqlClient.SqlCommand
    Dim sqlc As New SqlClient.SqlConnection
    ''' <summary>
    ''' Each write names its transaction, and the catch block passes that same name to Rollback.
    ''' </summary>
    Dim myTrans As SqlClient.SqlTransaction
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim sql As String
    ''' <summary>
    ''' The loop index is shared by every loop, and in Eliminar it also becomes the suffix of the
    ''' parameter names.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Insertar sets the header code from its first batch and then uses it as CODPRODUCCIONSUB in
    ''' every line it inserts.
    ''' </summary>
    Dim codProduccion As Long
    ''' <summary>
    ''' These fields hold the current line's values as text between reading them from the table and
    ''' converting them with Numero, and codCompra and codTransferencia hold the text NULL to mean
    ''' none.
    ''' </summary>
    Dim codCompra, codTransferencia, cantidad, peso, costo, precio, cantidadSucursal As String
#End Region

#Region "Insertar"
    ''' <summary>
    ''' Writes a new run in one transaction and returns True on commit; on any error it shows the
    ''' exception, rolls back and returns False. dtOrigenCosto needs CODCOMPRA, CODTRANSFERENCIA,
    ''' CODPRODUCTO, CANTIDAD, PESO and COSTO, and dtDetalle needs CODPRODUCTO, CANTIDAD, COSTO and
    ''' PRECIO, with numbers as text using a comma decimal and period thousands.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, _
                ByVal codEmpresa As Long, _
                ByVal codSucursal As Long, _
                ByVal codMoneda As Long, _
                ByVal numProduccion As Long, _
                ByVal fechaProduccion As String, _
                ByVal cotizacion1 As String, _
                ByVal cotizacion2 As String, _
                ByVal dtOrigenCosto As DataTable, _
                ByVal dtDetalle As DataTable) As Boolean
        ' The connection is opened and the transaction begun before Try, so an exception there
        ' reaches the caller instead of producing False.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProduccionMataderoSub")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            Dim fechaAnterior As String
            sql = ""
            ' Both keys are MAX+1 over the whole table, read under UPDLOCK and HOLDLOCK so the
            ' range lock lasts until commit and a second insert reading the same MAX waits. An
            ' empty table yields 1 for each, and a current maximum of 41 yields 42. The number is
            ' counted across all companies, since there is no WHERE.
            sql = " DECLARE @CODIGO AS NUMERIC(18), " & vbCrLf & _
                  "               @NUMERO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCCIONSUB), 0) + 1 FROM PRODUCCIONMATADEROSUB WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                  "       SET @NUMERO = (SELECT ISNULL(MAX(NUMPRODUCCIONSUB), 0) + 1 FROM PRODUCCIONMATADEROSUB WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
                  " INSERT INTO PRODUCCIONMATADEROSUB(CODPRODUCCIONSUB, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
                  " CODSUCURSAL, CODMONEDA, NUMPRODUCCIONSUB, FECHAPRODSUB, COTIZACION1, COTIZACION2, FECGRA) " & vbCrLf & _
                  " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & vbCrLf & _
                  codMoneda & ", @NUMERO, @FECHAPRODUCCION, @COTIZACION1, @COTIZACION2, " & vbCrLf & _
                  " GETDATE()) " & vbCrLf & _
                  " SELECT @CODIGO AS CODIGO "
            cmd.Parameters.Clear()
            ' Date and quotes go in as string parameters, and SQL Server converts them to the
            ' column types.
            cmd.Parameters.Add(New SqlClient.SqlParameter("@FECHAPRODUCCION", fechaProduccion & ""))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@COTIZACION1", cotizacion1 & ""))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@COTIZACION2", cotizacion2 & ""))
            cmd.CommandText = sql
            ' SELECT @CODIGO is the batch's only result set and supplies the code for the line
            ' inserts. The reader is closed before cmd runs another statement on the same
            ' connection.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codProduccion = dr("CODIGO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            'Insertar Orígen del Costo
            For i = 0 To dtOrigenCosto.Rows.Count - 1
                ' A code of "0" means the line has no purchase, and the same rule applies to the
                ' transfer below. That value is the one DsRecorrerOrigenCosto reports for an
                ' absent code, and it is turned into the NULL marker.
                If dtOrigenCosto.Rows(i)("CODCOMPRA") = "0" Then
                    codCompra = "NULL"
                Else
                    codCompra = dtOrigenCosto.Rows(i)("CODCOMPRA")
                End If

                If dtOrigenCosto.Rows(i)("CODTRANSFERENCIA") = "0" Then
                    codTransferencia = "NULL"
                Else
                    codTransferencia = dtOrigenCosto.Rows(i)("CODTRANSFERENCIA")
                End If

                ' The text is normalized for Numero by dropping periods as thousands separators
                ' and turning the comma into the decimal point, so "1.250,75" becomes "1250.75"
                ' and parses to 1250.75. A period is never read as a decimal point, so "2.5" would
                ' become 25.
                cantidad = dtOrigenCosto.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                peso = dtOrigenCosto.Rows(i)("PESO")
                peso = peso.Replace(".", "")
                peso = peso.Replace(",", ".")

                costo = dtOrigenCosto.Rows(i)("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' LINEANUMEROSUB is the row's position plus one, so the lines are numbered 1 to n
                ' in the table's order.
                sql = " INSERT INTO PRODUCCIONMATADEROSUBINGRESO(CODPRODUCCIONSUB, LINEANUMEROSUB, " & vbCrLf & _
                      " CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO, FECGRA) " & vbCrLf & _
                      " VALUES(" & codProduccion & ", " & i + 1 & ", @CODCOMPRA, @CODTRANSFERENCIA, " & vbCrLf & _
                      " @CODPRODUCTO, @CANTIDAD, @PESO, @COSTO, GETDATE()) " & vbCrLf
                cmd.Parameters.Clear()
                ' The NULL markers become DBNull, so the columns are stored as SQL NULL. A line
                ' with both codes NULL is what the third branch of DsRecorrerOrigenCosto lists as
                ' Costo indirecto.
                If codCompra = "NULL" Then
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODCOMPRA", DBNull.Value))
                Else
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODCOMPRA", codCompra))
                End If
                If codTransferencia = "NULL" Then
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODTRANSFERENCIA", DBNull.Value))
                Else
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODTRANSFERENCIA", codTransferencia))
                End If
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO", dtOrigenCosto.Rows(i)("CODPRODUCTO")))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@PESO", Numero(peso)))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@COSTO", Numero(costo)))

                'Descontar el stock de la sucursal origen
                If codCompra <> "NULL" Or codTransferencia <> "NULL" Then
                    Dim codSucursalOrigen As Long
                    cantidadSucursal = "0"

                    ' A purchase line takes PESO from the purchase's CODSUCURSAL, and a transfer
                    ' line takes CANTIDAD from the transfer's SUCURSALDESTINO. When both codes are
                    ' set, the transfer is checked last and its branch and amount win. For
                    ' example, a purchase line with PESO "300,5" and CANTIDAD "2" subtracts 300.5.
                    If codCompra <> "NULL" Then
                        codSucursalOrigen = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", _
                        "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "NULL" Then
                        codSucursalOrigen = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", _
                        "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    ' If that branch has no PRODUCTOSUCURSAL row for the product, the UPDATE
                    ' matches nothing and no stock is taken.
                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSUCURSAL" & _
                    " WHERE CODSUCURSAL = " & codSucursalOrigen & " AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDADSUCURSAL", Numero(cantidadSucursal)))
                End If

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' A stock row created below gets as ULTIMOINVENTARIO the last day of the year before
            ' the run, so a run in year Y gives "31/12/" followed by Y-1. CDate reads
            ' fechaProduccion with the current culture.
            Dim dia As String = "31/12/"
            fechaAnterior = dia & CDate(fechaProduccion).Year - 1

            'Insertar Producción Salida
            For i = 0 To dtDetalle.Rows.Count - 1
                ' Output lines with a quantity of zero or less are skipped and leave no row and no
                ' stock change. CDec reads the raw text with the current culture, unlike the
                ' normalized value sent below.
                If CDec(dtDetalle.Rows(i)("CANTIDAD")) > 0 Then
                    cantidad = dtDetalle.Rows(i)("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costo = dtDetalle.Rows(i)("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    precio = dtDetalle.Rows(i)("PRECIO")
                    precio = precio.Replace(".", "")
                    precio = precio.Replace(",", ".")

                    sql = ""
                    ' Each output line gets one batch that inserts the line, then adds CANTIDAD to
                    ' the run's branch or creates that stock row with STOCKINICIAL 0, then shifts
                    ' the product's costs. The assignments in one UPDATE read the old row, so
                    ' COSTOANTERIOR receives the prior ULTIMOCOSTO, while ULTIMOCOSTO and COSTOPP
                    ' both become this line's cost.
                    sql = sql & " INSERT INTO PRODUCCIONMATADEROSUBSALIDA(CODPRODUCCIONSUB, CODPRODUCTO, CANTIDAD, COSTO, PRECIO) " & vbCrLf & _
                    " VALUES(" & codProduccion & ", @CODPRODUCTO, " & _
                    "@CANTIDAD, " & vbCrLf & "@COSTO, @PRECIO)" & _
                    " IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @CODPRODUCTO" & _
                    " AND CODSUCURSAL = " & codSucursal & ") " & vbCrLf & _
                    "BEGIN    UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD    WHERE CODPRODUCTO = " & _
                    "@CODPRODUCTO    AND CODSUCURSAL = " & codSucursal & " END " & vbCrLf & _
                    "ELSE BEGIN    INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                    "   STOCKINICIAL, ULTIMOINVENTARIO,FECGRA)    VALUES( @CODPRODUCTO" & _
                    ", " & codSucursal & ", @CANTIDAD, 0, '" & fechaAnterior & "', GETDATE()) END " & vbCrLf & _
                    "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @COSTO" & _
                    ", COSTOPP = @COSTO WHERE CODPRODUCTO = @CODPRODUCTO" & vbCrLf
                    ' A product that appears twice runs the batch twice, so its stock adds up.
                    ' With costs 10 and then 12, ULTIMOCOSTO ends at 12 and COSTOANTERIOR at 10.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDAD", Numero(cantidad)))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@COSTO", Numero(costo)))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@PRECIO", Numero(precio)))

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            cmd.Parameters.Clear()

            'Insersion en la Tabla Auditoria 1
            auditoria.InsertarTabla("Producción de Mataderos", numProduccion, fechaProduccion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' Nothing is committed until the audit call returns, and an exception there rolls back
            ' the whole run.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Failures are shown to the user here and reported to the caller only as False.
            MsgBox(ex.ToString)
            Try
                ' If the rollback itself throws, the error is swallowed, and both branches of the
                ' inner check return False.
                myTrans.Rollback("InsertarProduccionMataderoSub")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' This runs after every Return and closes sqlc whether or not the commit succeeded.
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region

#Region "Modificar"
    ''' <summary>
    ''' Replaces a stored run by undoing and deleting the old one through Eliminar, then writing the
    ''' new data under the same codProduccion and numProduccion. The new data goes in through a
    ''' second transaction, and the method returns True when that transaction commits. The new lines
    ''' follow the same rules as in Insertar.
    ''' </summary>
    Public Function Modificar(ByVal codProduccion As Long, _
                ByVal codUsuario As Long, _
                ByVal codEmpresa As Long, _
                ByVal codSucursal As Long, _
                ByVal codMoneda As Long, _
                ByVal numProduccion As Long, _
                ByVal fechaProduccion As String, _
                ByVal cotizacion1 As String, _
                ByVal cotizacion2 As String, _
                ByVal dtOrigenCosto As DataTable, _
                ByVal dtDetalle As DataTable) As Boolean
        Dim codSucursalOrigen As Long

        ' Eliminar takes the old outputs back out of the branch stored with the old run, not the
        ' new codSucursal.
        codSucursalOrigen = funcion.Validar_Tabla("CODSUCURSAL", "PRODUCCIONMATADEROSUB", _
        "CODPRODUCCIONSUB", codProduccion, codEmpresa)

        ' Eliminar opens, commits and closes its own transaction before the one below starts. It
        ' is given the run's stored sources, so that their stock is what goes back (read by
        ' another instance, so that a table the caller got from this one is kept).
        Eliminar(codProduccion, numProduccion, "", codUsuario, codEmpresa, codSucursalOrigen, New ProduccionMataderoSub().DsRecorrerOrigenCosto(codProduccion))

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProduccionMataderoSub")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Unlike Insertar, the code and number come from the arguments rather than MAX+1, so
            ' the run keeps its identity after Eliminar has deleted the old header.
            sql = " DECLARE @CODIGO AS NUMERIC(18), " & vbCrLf & _
                  "               @NUMERO AS NUMERIC(18) " & vbCrLf & _
                  "       SET @CODIGO = " & codProduccion & vbCrLf & _
                  "       SET @NUMERO = " & numProduccion & vbCrLf & _
                  " INSERT INTO PRODUCCIONMATADEROSUB(CODPRODUCCIONSUB, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
                  " CODSUCURSAL, CODMONEDA, NUMPRODUCCIONSUB, FECHAPRODSUB, COTIZACION1, COTIZACION2, FECGRA) " & vbCrLf & _
                  " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & vbCrLf & _
                  codMoneda & ", @NUMERO, @FECHAPRODUCCION, @COTIZACION1, @COTIZACION2, " & vbCrLf & _
                  " GETDATE()) " & vbCrLf & _
                  " SELECT @CODIGO AS CODIGO "
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlClient.SqlParameter("@FECHAPRODUCCION", fechaProduccion & ""))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@COTIZACION1", cotizacion1 & ""))
            cmd.Parameters.Add(New SqlClient.SqlParameter("@COTIZACION2", cotizacion2 & ""))
            cmd.CommandText = sql
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                ' This reassigns the parameter codProduccion from the code the batch echoes back,
                ' which equals the value passed in.
                codProduccion = dr("CODIGO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            'Insertar Orígen del Costo
            For i = 0 To dtOrigenCosto.Rows.Count - 1
                If dtOrigenCosto.Rows(i)("CODCOMPRA") = "0" Then
                    codCompra = "NULL"
                Else
                    codCompra = dtOrigenCosto.Rows(i)("CODCOMPRA")
                End If

                If dtOrigenCosto.Rows(i)("CODTRANSFERENCIA") = "0" Then
                    codTransferencia = "NULL"
                Else
                    codTransferencia = dtOrigenCosto.Rows(i)("CODTRANSFERENCIA")
                End If

                cantidad = dtOrigenCosto.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                peso = dtOrigenCosto.Rows(i)("PESO")
                peso = peso.Replace(".", "")
                peso = peso.Replace(",", ".")

                costo = dtOrigenCosto.Rows(i)("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                sql = " INSERT INTO PRODUCCIONMATADEROSUBINGRESO(CODPRODUCCIONSUB, LINEANUMEROSUB, " & vbCrLf & _
                      " CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO, FECGRA) " & vbCrLf & _
                      " VALUES(" & codProduccion & ", " & i + 1 & ", @CODCOMPRA, @CODTRANSFERENCIA, " & vbCrLf & _
                      " @CODPRODUCTO, @CANTIDAD, @PESO, @COSTO, GETDATE()) " & vbCrLf
                cmd.Parameters.Clear()
                If codCompra = "NULL" Then
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODCOMPRA", DBNull.Value))
                Else
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODCOMPRA", codCompra))
                End If
                If codTransferencia = "NULL" Then
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODTRANSFERENCIA", DBNull.Value))
                Else
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODTRANSFERENCIA", codTransferencia))
                End If
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO", dtOrigenCosto.Rows(i)("CODPRODUCTO")))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@PESO", Numero(peso)))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@COSTO", Numero(costo)))

                'Descontar el stock de la sucursal origen
                If codCompra <> "NULL" Or codTransferencia <> "NULL" Then
                    ' This is kept separate from codSucursalOrigen, which still holds the old
                    ' run's branch read at the top.
                    Dim codSucursalOrigen2 As Long
                    cantidadSucursal = "0"

                    If codCompra <> "NULL" Then
                        codSucursalOrigen2 = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", _
                        "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "NULL" Then
                        codSucursalOrigen2 = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", _
                        "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSUCURSAL" & _
                    " WHERE CODSUCURSAL = " & codSucursalOrigen2 & " AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDADSUCURSAL", Numero(cantidadSucursal)))
                End If

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            'Actualizar Producción Salida
            For i = 0 To dtDetalle.Rows.Count - 1
                If CDec(dtDetalle.Rows(i)("CANTIDAD")) > 0 Then
                    cantidad = dtDetalle.Rows(i)("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    costo = dtDetalle.Rows(i)("COSTO")
                    costo = costo.Replace(".", "")
                    costo = costo.Replace(",", ".")

                    precio = dtDetalle.Rows(i)("PRECIO")
                    precio = precio.Replace(".", "")
                    precio = precio.Replace(",", ".")

                    sql = ""
                    ' The batch matches the one in Insertar, except that a newly created stock row
                    ' gets a fixed ULTIMOINVENTARIO literal instead of the end of the year before
                    ' the run.
                    sql = sql & " INSERT INTO PRODUCCIONMATADEROSUBSALIDA(CODPRODUCCIONSUB, CODPRODUCTO, CANTIDAD, COSTO, PRECIO) " & vbCrLf & _
                    " VALUES(" & codProduccion & ", @CODPRODUCTO, " & _
                    "@CANTIDAD, " & vbCrLf & "@COSTO, @PRECIO)" & _
                    " IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @CODPRODUCTO" & _
                    " AND CODSUCURSAL = " & codSucursal & ") " & vbCrLf & _
                    "BEGIN    UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD    WHERE CODPRODUCTO = " & _
                    "@CODPRODUCTO    AND CODSUCURSAL = " & codSucursal & " END " & vbCrLf & _
                    "ELSE BEGIN    INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                    "   STOCKINICIAL, ULTIMOINVENTARIO,FECGRA)    VALUES( @CODPRODUCTO" & _
                    ", " & codSucursal & ", @CANTIDAD, 0, '01/01/1900', GETDATE()) END " & vbCrLf & _
                    "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @COSTO" & _
                    ", COSTOPP = @COSTO WHERE CODPRODUCTO = @CODPRODUCTO" & vbCrLf
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDAD", Numero(cantidad)))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@COSTO", Numero(costo)))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@PRECIO", Numero(precio)))

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            cmd.Parameters.Clear()

            'Insersion en la Tabla Auditoria 1
            auditoria.InsertarTabla("Producción de Mataderos", numProduccion, fechaProduccion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' Eliminar writes its own audit entry, so a change that succeeds leaves one entry from
            ' each call.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarProduccionMataderoSub")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region

#Region "Eliminar"
    ''' <summary>
    ''' Deletes a run and reverses its stock movements in one transaction: outputs are subtracted
    ''' from codSucursal, input stock goes back to its source branches, then the lines and the
    ''' header are deleted. dtOrigenCosto must be in the form DsRecorrerOrigenCosto returns, and
    ''' numCodigo and descripcion only go to the audit entry.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, _
                ByVal numCodigo As String, _
                ByVal descripcion As String, _
                ByVal CodUsuario As Long, _
                ByVal codEmpresa As Long, _
                ByVal codSucursal As Long, _
                ByVal dtOrigenCosto As DataTable) As Boolean
        ' This holds the source branch of the current input line and is reassigned for each
        ' purchase or transfer line.
        Dim codSucursalOrigen As Long

        ' The output lines are read before the transaction opens, because DsRecorrerDetalle opens
        ' and closes sqlc itself. It refills and returns this same field.
        dtDetalle.Rows.Clear()
        dtDetalle = DsRecorrerDetalle(codigo)

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccionMataderoSub")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            'Actualizar la tabla de PRODUCTOSUCURSAL según lo borrado o actualizado
            For i = 0 To dtDetalle.Rows.Count - 1
                ' The stored quantity becomes text through the String assignment, using the
                ' current culture, and is then normalized like typed input, which expects a comma
                ' as the decimal separator.
                cantidad = dtDetalle.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Each output quantity is taken back out of codSucursal, one statement per line. A
                ' product with no stock row there is left unchanged.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD" & _
                " WHERE CODSUCURSAL = " & codSucursal & " AND CODPRODUCTO = @CODPRODUCTO "
                cmd.Parameters.Clear()
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            sql = ""
            ' All returns to source branches go into one batch. The parameter names carry the row
            ' index, as in @CANTIDADSUCURSAL0 and @CODPRODUCTO0 for the first row, because the
            ' parameters pile up on cmd until the batch runs. Indirect-cost rows add nothing, so
            ' their index is skipped.
            For i = 0 To dtOrigenCosto.Rows.Count - 1
                codCompra = dtOrigenCosto.Rows(i)("CODCOMPRA")
                codTransferencia = dtOrigenCosto.Rows(i)("CODTRANSFERENCIA")

                If codCompra <> "0" Or codTransferencia <> "0" Then

                    cantidad = dtOrigenCosto.Rows(i)("CANTIDAD")
                    cantidad = cantidad.Replace(".", "")
                    cantidad = cantidad.Replace(",", ".")

                    peso = dtOrigenCosto.Rows(i)("PESO")
                    peso = peso.Replace(".", "")
                    peso = peso.Replace(",", ".")

                    cantidadSucursal = "0"

                    ' The amounts mirror Insertar with the sign reversed: a purchase line returns
                    ' PESO, a transfer line returns CANTIDAD, and the transfer wins when both
                    ' codes are set.
                    If codCompra <> "0" Then
                        codSucursalOrigen = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", _
                        "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "0" Then
                        codSucursalOrigen = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", _
                        "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    sql = sql & "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDADSUCURSAL" & i & _
                    " WHERE CODSUCURSAL = " & codSucursalOrigen & " AND CODPRODUCTO = @CODPRODUCTO" & i & _
                    " " & vbCrLf
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CANTIDADSUCURSAL" & i, Numero(cantidadSucursal)))
                    cmd.Parameters.Add(New SqlClient.SqlParameter("@CODPRODUCTO" & i, dtOrigenCosto.Rows(i)("CODPRODUCTO")))

                End If

            Next

            ' When no line came from a purchase or a transfer, the batch is empty and nothing
            ' runs.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()

            sql = ""
            ' The output and input lines are deleted before the header they belong to, all keyed
            ' by codigo.
            sql = "DELETE FROM PRODUCCIONMATADEROSUBSALIDA " & _
            "WHERE CODPRODUCCIONSUB = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADEROSUBINGRESO " & _
            "WHERE CODPRODUCCIONSUB = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADEROSUB " & _
            "WHERE CODPRODUCCIONSUB = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'Insersion en la Tabla Auditoria 1
            auditoria.InsertarTabla("Producción de Mataderos SubProductos", numCodigo, descripcion, 0, 0, 1, CodUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarProduccionMataderoSub")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region

#Region "Recorrer Codigo"
    ''' <summary>
    ''' Returns the codes of every run of the company passed as codigo. Query errors are passed on
    ''' to the caller.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT CODPRODUCCIONSUB " & _
            "FROM PRODUCCIONMATADEROSUB " & _
            "WHERE CODEMPRESA = " & codigo & ""

        ' Only the Fill is inside Try; Throw passes the exception on unchanged, and Finally still
        ' closes the connection.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function
#End Region

#Region "Recorrer Descripcion"
    ''' <summary>
    ''' Header of one run with its branch and currency. Style 103 formats the date as dd/mm/yyyy.
    ''' Query errors are passed on to the caller.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' The joins are inner, so a run whose branch or currency row is missing returns an empty
        ' table.
        sql = " SELECT S.CODSUCURSAL AS CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " M.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              " P.NUMPRODUCCIONSUB, CONVERT(VARCHAR(10), P.FECHAPRODSUB, 103) AS FECHA, P.COTIZACION1, P.COTIZACION2 " & _
              " FROM PRODUCCIONMATADEROSUB P INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
              " WHERE CODPRODUCCIONSUB = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
#End Region

#Region "Recorrer Productos"
    ''' <summary>
    ''' Returns the products of one family and company that have a price for the customer type and
    ''' currency at priority 1 with a positive sale price, one row for each matching PRECIO row,
    ''' ordered by bar code. Unlike the other readers, it shows errors in a message box and returns
    ''' whatever the table holds.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codFamilia As Long, ByVal codEmpresa As Long, _
                                        ByVal codTipoCliente As Long, ByVal codMoneda As Long) As DataTable
        dtProducto.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              "PR.PRECIOVENTA AS PRECIO " & _
              "FROM PRODUCTOS P INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODFAMILIA = " & codFamilia & "" & _
              " AND PR.CODTIPOCLIENTE = " & codTipoCliente & " AND PR.CODPRIORIDAD = 1 AND PR.CODMONEDA = " & codMoneda & "" & _
              " AND PR.PRECIOVENTA > 0 ORDER BY CODIGOBARRA"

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
#End Region

#Region "Recorrer Origen Costo"
    ''' <summary>
    ''' Lists a run's input lines in line order, with TIPO set by which branch of the UNION ALL
    ''' matched. Absent codes come back as 0, the value Insertar and Eliminar test for, and query
    ''' errors reach the caller.
    ''' </summary>
    Public Function DsRecorrerOrigenCosto(ByVal codigo As Long) As DataTable
        dtOrigenCosto.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' A purchase or transfer line appears only if its COMPRAS or TRANFERENCIA row and its
        ' TIPOCOMPROBANTE row exist. Indirect-cost lines need both codes to be NULL.
        sql = " SELECT P.LINEANUMEROSUB AS LINEANUMERO, P.CODCOMPRA AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
              " 'Compra' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROSUBINGRESO P INNER JOIN COMPRAS C ON C.CODCOMPRA = P.CODCOMPRA " & _
              " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
              " WHERE P.CODPRODUCCIONSUB = " & codigo & _
              " UNION ALL " & _
              " SELECT P.LINEANUMEROSUB AS LINEANUMERO, 0 AS CODCOMPRA, P.CODTRANSFERENCIA AS CODTRANSFERENCIA, " & _
              " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
              " 'Transferencia' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROSUBINGRESO P INNER JOIN TRANFERENCIA TR ON TR.CODTRANSFERENCIA = P.CODTRANSFERENCIA " & _
              " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
              " WHERE P.CODPRODUCCIONSUB = " & codigo & _
              " UNION ALL " & _
              " SELECT P.LINEANUMEROSUB AS LINEANUMERO, 0 AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
              " '' AS COMPROBANTE, '' AS NUMERO, " & _
              " 'Costo indirecto' AS TIPO, " & _
              " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
              " FROM PRODUCCIONMATADEROSUBINGRESO P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE CODCOMPRA IS NULL " & _
              " AND CODTRANSFERENCIA IS NULL " & _
              " AND P.CODPRODUCCIONSUB = " & codigo & _
              " ORDER BY LINEANUMERO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtOrigenCosto)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtOrigenCosto
    End Function
#End Region

#Region "Recorrer Detalle"
    ''' <summary>
    ''' Output lines of a run, sorted by bar code. Query errors are passed on to the caller.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' TOTAL is computed per row, so CANTIDAD 12.5 with COSTO 3 gives 37.5.
        sql = " SELECT P.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
              " P.CANTIDAD, P.COSTO, P.PRECIO, (P.CANTIDAD * P.COSTO) AS TOTAL " & _
              " FROM PRODUCCIONMATADEROSUBSALIDA P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              " WHERE P.CODPRODUCCIONSUB = " & codigo & "  ORDER BY CODIGOBARRA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function
#End Region

    ''' <summary>
    ''' Parses text already normalized to a period decimal point, whatever the machine's culture.
    ''' NumberStyles.Number allows surrounding spaces, a leading or trailing sign, a decimal point
    ''' and commas as group separators. Anything else throws FormatException, which in the write
    ''' methods reaches their Catch and rolls the transaction back.
    ''' </summary>
    Private Function Numero(ByVal texto As String) As Decimal
        Return Decimal.Parse(texto, System.Globalization.NumberStyles.Number, _
            System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
