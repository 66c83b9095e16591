' Saves, rewrites and deletes production runs in SQL Server. Each run has a header row, input
' lines taken from purchases, transfers or indirect costs, and output lines, and saving a run also
' updates branch stock and product costs. Insertar, Eliminar and Modificar each open the shared
' connection through ser and run every statement on the one shared command inside a named
' ReadCommitted transaction. They log to auditoria on that same command, then commit, or roll back
' and return False. Modificar is an Eliminar followed by a re-insert under the same code and
' number. The DsRecorrer readers refill and return per-instance tables, and ImportarPesajes turns
' a fixed-width text file into a table.
Imports System.Data.SqlClient
Imports System.IO
Public Class ProduccionMatadero
    ''' <summary>
    ''' Used only through Validar_Tabla, which takes a column, table, key column, key value and
    ''' company; its result is used as the branch whose stock an input line moves.
    ''' </summary>
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' ser opens and closes sqlc at the start and end of every method, so no connection stays open
    ''' between calls on this instance.
    ''' </summary>
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    ''' <summary>
    ''' One command object serves every statement. Its parameters are cleared before each new set,
    ''' so stale parameters from a previous row or method never carry over.
    ''' </summary>
    Private cmd As New SqlCommand
    ''' <summary>
    ''' Replaced on every write call; only the transaction from the current call is meaningful.
    ''' </summary>
    Private myTrans As SqlTransaction

    Private sql As String

    ''' <summary>
    ''' Each reader clears and refills its own table and returns that same instance, so a caller
    ''' holding an earlier result sees it change on the next read of the same kind.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    ''' <summary>
    ''' In Insertar and Modificar this field is shadowed by the parameter of the same name, so only
    ''' Eliminar and DsRecorrerDetalle touch it.
    ''' </summary>
    Private dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' Shadowed by the parameter of the same name in Insertar, Modificar and Eliminar; only
    ''' DsRecorrerOrigenCosto fills it.
    ''' </summary>
    Private dtOrigenCosto As New DataTable("ORIGENCOSTO")

    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Shared loop counter; in the input loops, i + 1 also becomes the stored line number.
    ''' </summary>
    Dim i As Integer

    ''' <summary>
    ''' Set from the header insert and then concatenated into every input and output row of the same
    ''' run.
    ''' </summary>
    Dim codProduccion As Long
    Dim codCompra As String
    Dim codTransferencia As String
    ''' <summary>
    ''' These scratch strings hold grid text after it has been rewritten into invariant decimal form
    ''' for Numero.
    ''' </summary>
    Dim cantidad As String
    Dim peso As String
    Dim costo As String
    Dim precio As String
    Dim cantidadSucursal As String

    ''' <summary>
    ''' Adds a new run in one transaction: header first, then each input line with any stock
    ''' deduction at its source branch, then each output line with stock added at codSucursal and
    ''' product costs updated. Returns True only after commit.
    ''' </summary>
    Public Function Insertar(ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, _
    ByVal numProduccion As Long, ByVal fechaProduccion As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
    ByVal dtOrigenCosto As DataTable, ByVal dtDetalle As DataTable) As Boolean
        Dim ultimoDia As String
        Dim codSucursalCompra As Long

        ser.Abrir(sqlc)
        ' The same name is passed to Rollback in the Catch block, which rolls back this whole
        ' transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProduccionMatadero")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            '//////////////////////////////////////////////////////// GUARDAR PRODUCCION //////////////////////////////////////////////////////////////////////////////////////////////
            sql = ""
            ' UPDLOCK with HOLDLOCK keeps the range locked until commit, so concurrent inserts
            ' wait rather than read the same MAX. The stored number therefore comes from MAX + 1,
            ' not from numProduccion, which is used only for the audit entry.
            sql = " DECLARE @CODIGO AS NUMERIC(18), " & vbCrLf & _
            "               @NUMERO AS NUMERIC(18) " & vbCrLf & _
            "       SET @CODIGO = (SELECT ISNULL(MAX(CODPRODUCCION), 0) + 1 FROM PRODUCCIONMATADERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
            "       SET @NUMERO = (SELECT ISNULL(MAX(NUMPRODUCCION), 0) + 1 FROM PRODUCCIONMATADERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
            " INSERT INTO PRODUCCIONMATADERO(CODPRODUCCION, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
            " CODSUCURSAL, CODMONEDA, NUMPRODUCCION, FECHAPRODUCCION, COTIZACION1, COTIZACION2, FECGRA) " & vbCrLf & _
            " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & vbCrLf & _
            codMoneda & ", @NUMERO, @FECHAPRODUCCION, @COTIZACION1, @COTIZACION2, " & vbCrLf & _
            " GETDATE()) " & vbCrLf & _
            " SELECT @CODIGO AS CODIGO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlParameter("@FECHAPRODUCCION", fechaProduccion))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION1", cotizacion1))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION2", cotizacion2))
            ' The reader must be closed before the next command runs on this connection, because a
            ' connection accepts only one open reader unless multiple active result sets are
            ' enabled.
            dr = cmd.ExecuteReader()
            If dr.HasRows = True Then
                dr.Read()
                codProduccion = dr.Item("CODIGO")
                dr.Close()
            End If
            cmd.Parameters.Clear()

            '///////////////////////////////////////////////////////// GUARDAR INGRESO //////////////////////////////////////////////////////////////////////////////////////////////////////////////
            For i = 0 To dtOrigenCosto.Rows.Count - 1
                ' "0" in the grid means no purchase or transfer. It is turned into the "NULL"
                ' marker, which ValorCodigo later maps to DBNull and which the stock step below
                ' tests.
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
                ' The grid uses "." for thousands and "," for decimals: "1.234,5" loses the dot to
                ' become "1234,5", then "1234.5", which Numero parses as 1234.5.
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                peso = dtOrigenCosto.Rows(i)("PESO")
                peso = peso.Replace(".", "")
                peso = peso.Replace(",", ".")

                costo = dtOrigenCosto.Rows(i)("COSTO")
                costo = costo.Replace(".", "")
                costo = costo.Replace(",", ".")

                sql = ""
                ' Line numbers follow row order in the grid, starting at 1; DsRecorrerOrigenCosto
                ' sorts by this column.
                sql = " INSERT INTO PRODUCCIONMATADEROINGRESO(CODPRODUCCION, LINEANUMERO, " & vbCrLf & _
                " CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO, FECGRA) " & vbCrLf & _
                " VALUES(" & codProduccion & ", " & i + 1 & ", @CODCOMPRA, @CODTRANSFERENCIA, " & vbCrLf & _
                " @CODPRODUCTO, @CANTIDAD, @PESO, @COSTO, GETDATE()) " & vbCrLf

                cmd.Parameters.Clear()
                cmd.Parameters.Add(New SqlParameter("@CODCOMPRA", ValorCodigo(codCompra)))
                cmd.Parameters.Add(New SqlParameter("@CODTRANSFERENCIA", ValorCodigo(codTransferencia)))
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", dtOrigenCosto.Rows(i)("CODPRODUCTO")))
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlParameter("@PESO", Numero(peso)))
                cmd.Parameters.Add(New SqlParameter("@COSTO", Numero(costo)))

                ' Indirect-cost rows, with neither code, move no stock. The others take stock out
                ' of the branch the goods came from.
                If codCompra <> "NULL" Or codTransferencia <> "NULL" Then
                    cantidadSucursal = "0"

                    If codCompra <> "NULL" Then
                        ' A purchase line deducts its PESO from the branch recorded on that
                        ' purchase.
                        codSucursalCompra = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "NULL" Then
                        ' A transfer line deducts its CANTIDAD from the transfer's destination
                        ' branch. If a row carries both codes, this branch and quantity overwrite
                        ' the purchase ones.
                        codSucursalCompra = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    ' The update is appended to the row's insert so that both run as one batch;
                    ' @CANTIDADSUCURSAL is added after the row's other parameters and is cleared
                    ' with them on the next row.
                    sql &= "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSUCURSAL WHERE CODSUCURSAL = " & codSucursalCompra & _
                    " AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf
                    cmd.Parameters.Add(New SqlParameter("@CANTIDADSUCURSAL", Numero(cantidadSucursal)))
                End If


                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            ' Built in day/month/year text from the production year minus one: a run dated in year
            ' Y gives 31/12 of Y-1. It is used as ULTIMOINVENTARIO for branch stock rows that this
            ' run creates.
            ultimoDia = "31/12/" & (CDate(fechaProduccion).Year - 1)

            '/////////////////////////////////////////////////////// GUARDAR SALIDA //////////////////////////////////////////////////////////////////////////////////////////////////////////
            For i = 0 To dtDetalle.Rows.Count - 1
                ' Output rows with zero or negative quantity are skipped entirely: nothing is
                ' stored and no stock or cost changes for them.
                If (CDec(dtDetalle.Rows(i)("CANTIDAD")) > 0) Then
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
                    ' One batch per output row: store the line, add its quantity to codSucursal
                    ' stock (updating the branch row if it exists, otherwise creating it with zero
                    ' initial stock), then move ULTIMOCOSTO into COSTOANTERIOR and set both
                    ' ULTIMOCOSTO and COSTOPP to this row's cost.
                    sql = " INSERT INTO PRODUCCIONMATADEROSALIDA(CODPRODUCCION, CODPRODUCTO, CANTIDAD, COSTO, PRECIO) " & vbCrLf & _
                " VALUES(" & codProduccion & ", @CODPRODUCTO, @CANTIDAD, " & vbCrLf & _
                "@COSTO, @PRECIO) IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @CODPRODUCTO" & _
                " AND CODSUCURSAL = " & codSucursal & ") " & vbCrLf & _
                "BEGIN" & _
                "    UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" & _
                "    WHERE CODPRODUCTO = @CODPRODUCTO" & _
                "    AND CODSUCURSAL = " & codSucursal & " " & _
                "END " & vbCrLf & _
                "ELSE BEGIN" & _
                "    INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                "   STOCKINICIAL, ULTIMOINVENTARIO,FECGRA) " & _
                "   VALUES( @CODPRODUCTO" & _
                ", " & codSucursal & ", @CANTIDAD, 0, '" & ultimoDia & "', GETDATE()) " & _
                "END " & vbCrLf & _
                "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @COSTO, COSTOPP = @COSTO" & _
                " WHERE CODPRODUCTO = @CODPRODUCTO" & vbCrLf

                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))
                    cmd.Parameters.Add(New SqlParameter("@CANTIDAD", Numero(cantidad)))
                    cmd.Parameters.Add(New SqlParameter("@COSTO", Numero(costo)))
                    cmd.Parameters.Add(New SqlParameter("@PRECIO", Numero(precio)))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            cmd.Parameters.Clear()

            ' The audit gets cmd, which still carries myTrans, so the log entry commits or rolls
            ' back with the run.
            auditoria.InsertarTabla("Producción de Mataderos", numProduccion, fechaProduccion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Insertar = True
        Catch ex As Exception
            ' Errors are shown to the user, not rethrown; callers learn of failure only from the
            ' False result.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("InsertarProduccionMatadero")
            Catch ex2 As Exception
                ' Exit Function here still runs the Finally block, so the connection is closed on
                ' this path as well.
                If Not myTrans.Connection Is Nothing Then
                    Insertar = False
                    Exit Function
                End If
            End Try
            Insertar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites a run by deleting it through Eliminar, which reverses its stock, and then inserting
    ''' the new content under the same CODPRODUCCION and NUMPRODUCCION. The delete and the re-insert
    ''' are two separate transactions.
    ''' </summary>
    Public Function Modificar(ByVal codProduccion As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal codMoneda As Long, _
    ByVal numProduccion As Long, ByVal fechaProduccion As String, ByVal cotizacion1 As String, ByVal cotizacion2 As String, _
    ByVal dtOrigenCosto As DataTable, ByVal dtDetalle As DataTable) As Boolean
        Dim codSucursalCompra, codSucursalAnterior As Long
        ' Read before Eliminar removes the header row, because afterwards there is nothing to look
        ' it up from.
        codSucursalAnterior = funcion.Validar_Tabla("CODSUCURSAL", "PRODUCCIONMATADERO", "CODPRODUCCION", codProduccion, codEmpresa)
        ' Eliminar opens, commits and closes its own transaction before the one below starts, so
        ' the old rows and the stock reversal are already committed when the re-insert begins. It
        ' is given the branch stored on the run, so stock is reversed where it was booked, not at
        ' the branch passed in, and the run's stored sources, so that their stock is what goes
        ' back (read by another instance, so that a table the caller got from this one is kept).
        Eliminar(codProduccion, numProduccion, "", codUsuario, codEmpresa, codSucursalAnterior, New ProduccionMatadero().DsRecorrerOrigenCosto(codProduccion))

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProduccionMatadero")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            '//////////////////////////////////////////////////////// GUARDAR PRODUCCION //////////////////////////////////////////////////////////////////////////////////////////////
            sql = ""
            ' Unlike Insertar, the code and number are fixed to the ones passed in rather than
            ' taken from MAX + 1, so the run keeps its identity.
            sql = " DECLARE @CODIGO AS NUMERIC(18), " & vbCrLf & _
            "               @NUMERO AS NUMERIC(18) " & vbCrLf & _
            "       SET @CODIGO = " & codProduccion & vbCrLf & _
            "       SET @NUMERO = " & numProduccion & vbCrLf & _
            " INSERT INTO PRODUCCIONMATADERO(CODPRODUCCION, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
            " CODSUCURSAL, CODMONEDA, NUMPRODUCCION, FECHAPRODUCCION, COTIZACION1, COTIZACION2, FECGRA) " & vbCrLf & _
            " VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codSucursal & ", " & vbCrLf & _
            codMoneda & ", @NUMERO, @FECHAPRODUCCION, @COTIZACION1, @COTIZACION2, " & vbCrLf & _
            " GETDATE()) " & vbCrLf & _
            " SELECT @CODIGO AS CODIGO "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlParameter("@FECHAPRODUCCION", fechaProduccion))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION1", cotizacion1))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION2", cotizacion2))
            dr = cmd.ExecuteReader()
            If dr.HasRows = True Then
                dr.Read()
                ' The SELECT returns the code that was passed in, so this leaves codProduccion
                ' unchanged.
                codProduccion = dr.Item("CODIGO")
                dr.Close()
            End If
            cmd.Parameters.Clear()


            '///////////////////////////////////////////////////////// GUARDAR INGRESO //////////////////////////////////////////////////////////////////////////////////////////////////////////////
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
                sql = " INSERT INTO PRODUCCIONMATADEROINGRESO(CODPRODUCCION, LINEANUMERO, " & vbCrLf & _
                " CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO, FECGRA) " & vbCrLf & _
                " VALUES(" & codProduccion & ", " & i + 1 & ", @CODCOMPRA, @CODTRANSFERENCIA, " & vbCrLf & _
                " @CODPRODUCTO, @CANTIDAD, @PESO, @COSTO, GETDATE()) " & vbCrLf

                cmd.Parameters.Clear()
                cmd.Parameters.Add(New SqlParameter("@CODCOMPRA", ValorCodigo(codCompra)))
                cmd.Parameters.Add(New SqlParameter("@CODTRANSFERENCIA", ValorCodigo(codTransferencia)))
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", dtOrigenCosto.Rows(i)("CODPRODUCTO")))
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlParameter("@PESO", Numero(peso)))
                cmd.Parameters.Add(New SqlParameter("@COSTO", Numero(costo)))

                If codCompra <> "NULL" Or codTransferencia <> "NULL" Then
                    cantidadSucursal = "0"

                    If codCompra <> "NULL" Then
                        codSucursalCompra = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "NULL" Then
                        codSucursalCompra = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    sql &= "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDADSUCURSAL WHERE CODSUCURSAL = " & codSucursalCompra & _
                    " AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf
                    cmd.Parameters.Add(New SqlParameter("@CANTIDADSUCURSAL", Numero(cantidadSucursal)))
                End If
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()


            '/////////////////////////////////////////////////////// GUARDAR SALIDA //////////////////////////////////////////////////////////////////////////////////////////////////////////
            For i = 0 To dtDetalle.Rows.Count - 1
                If (CDec(dtDetalle.Rows(i)("CANTIDAD")) > 0) Then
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
                    ' Same batch as in Insertar, except that a newly created branch stock row gets
                    ' a fixed literal ULTIMOINVENTARIO date instead of one derived from the
                    ' production date.
                    sql = " INSERT INTO PRODUCCIONMATADEROSALIDA(CODPRODUCCION, CODPRODUCTO, CANTIDAD, COSTO, PRECIO) " & vbCrLf & _
                " VALUES(" & codProduccion & ", @CODPRODUCTO, @CANTIDAD, " & vbCrLf & _
                "@COSTO, @PRECIO) IF EXISTS(SELECT CODPRODUCTO FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @CODPRODUCTO" & _
                " AND CODSUCURSAL = " & codSucursal & ") " & vbCrLf & _
                "BEGIN" & _
                "    UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" & _
                "    WHERE CODPRODUCTO = @CODPRODUCTO" & _
                "    AND CODSUCURSAL = " & codSucursal & " " & _
                "END " & vbCrLf & _
                "ELSE BEGIN" & _
                "    INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, " & _
                "   STOCKINICIAL, ULTIMOINVENTARIO,FECGRA) " & _
                "   VALUES( @CODPRODUCTO" & _
                ", " & codSucursal & ", @CANTIDAD, 0, '01/01/1900', GETDATE()) " & _
                "END " & vbCrLf & _
                "UPDATE PRODUCTOS SET COSTOANTERIOR = ULTIMOCOSTO, ULTIMOCOSTO = @COSTO, COSTOPP = @COSTO" & _
                " WHERE CODPRODUCTO = @CODPRODUCTO" & vbCrLf

                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))
                    cmd.Parameters.Add(New SqlParameter("@CANTIDAD", Numero(cantidad)))
                    cmd.Parameters.Add(New SqlParameter("@COSTO", Numero(costo)))
                    cmd.Parameters.Add(New SqlParameter("@PRECIO", Numero(precio)))
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            cmd.Parameters.Clear()

            ' Logged with the same flag pattern as Insertar (1, 0, 0), while Eliminar uses (0, 0,
            ' 1).
            auditoria.InsertarTabla("Producción de Mataderos", numProduccion, fechaProduccion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarProduccionMatadero")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            Modificar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes a run and undoes its stock effects: output quantities come off codSucursal, input
    ''' quantities go back to their source branches, then all three tables are cleared for the code.
    ''' The caller supplies the input rows, and both the branch and those rows must describe the
    ''' stored run for stock to balance.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numCodigo As String, ByVal descripcion As String, _
    ByVal CodUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursal As Long, ByVal dtOrigenCosto As DataTable) As Boolean
        Dim codSucursalCompra As Long

        ' The output lines are read before ser.Abrir, because DsRecorrerDetalle opens and closes
        ' sqlc itself and would otherwise close the connection under this transaction.
        dtDetalle.Rows.Clear()
        dtDetalle = DsRecorrerDetalle(codigo)

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccionMatadero")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            For i = 0 To dtDetalle.Rows.Count - 1
                cantidad = dtDetalle.Rows(i)("CANTIDAD")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                ' Reverses what the save added: each stored output quantity is subtracted from the
                ' run's branch, one statement per row.
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - @CANTIDAD WHERE CODSUCURSAL = " & codSucursal & _
                " AND CODPRODUCTO = @CODPRODUCTO " & vbCrLf

                cmd.Parameters.Clear()
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", Numero(cantidad)))
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", dtDetalle.Rows(i)("CODPRODUCTO")))

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next

            sql = ""
            cmd.Parameters.Clear()
            ' Uses the same "0" convention that DsRecorrerOrigenCosto produces: purchase lines
            ' return PESO to the purchase's branch, transfer lines return CANTIDAD to the
            ' destination branch, and rows with both codes "0" are skipped.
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

                    If codCompra <> "0" Then
                        codSucursalCompra = funcion.Validar_Tabla("CODSUCURSAL", "COMPRAS", "CODCOMPRA", codCompra, codEmpresa)
                        cantidadSucursal = peso
                    End If

                    If codTransferencia <> "0" Then
                        codSucursalCompra = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)
                        cantidadSucursal = cantidad
                    End If

                    ' All returns go into one batch, so each row's parameters carry the suffix i
                    ' to stay distinct: row 2 uses @CANTIDAD2 and @CODPRODUCTO2.
                    sql &= "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + @CANTIDAD" & i & " WHERE CODSUCURSAL = " & codSucursalCompra & _
                    " AND CODPRODUCTO = @CODPRODUCTO" & i & " " & vbCrLf
                    cmd.Parameters.Add(New SqlParameter("@CANTIDAD" & i, Numero(cantidadSucursal)))
                    cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO" & i, dtOrigenCosto.Rows(i)("CODPRODUCTO")))
                End If
            Next

            ' Skipped when every input row was an indirect cost, which leaves the batch text
            ' empty.
            If sql <> "" Then
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()

            sql = ""
            ' Output and input lines are deleted before the header, all inside the same
            ' transaction, so either the whole run goes or nothing does.
            sql = "DELETE FROM PRODUCCIONMATADEROSALIDA WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADEROINGRESO WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM PRODUCCIONMATADERO WHERE CODPRODUCCION = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción de Mataderos", numCodigo, descripcion, 0, 0, 1, CodUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarProduccionMatadero")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Returns the production codes of one company; codigo is matched against CODEMPRESA, not
    ''' CODPRODUCCION.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same DataTable instance is cleared and refilled on each call, so a table returned
        ' earlier is emptied too. Errors are passed on to the caller.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODPRODUCCION FROM PRODUCCIONMATADERO WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerCodigo = dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Inner joins mean a run whose branch or currency row is missing returns no row. Style 103
        ' formats the date as dd/mm/yyyy text.
        sql = " SELECT S.CODSUCURSAL AS CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
            " M.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
            " P.NUMPRODUCCION, CONVERT(VARCHAR(10), P.FECHAPRODUCCION, 103) AS FECHA, P.COTIZACION1, P.COTIZACION2 " & _
            " FROM PRODUCCIONMATADERO P INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
            " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
            " WHERE CODPRODUCCION = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerDescripcion = dtDescripcion
    End Function

    ''' <summary>
    ''' Lists the company's products in one family that have a priority-1 price above zero for the
    ''' given client type and currency, ordered by barcode.
    ''' </summary>
    Public Function DsRecorrerProductos(ByVal codFamilia As Long, ByVal codEmpresa As Long, ByVal codTipoCliente As Long, ByVal codMoneda As Long) As DataTable
        dtProducto.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT P.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PR.PRECIOVENTA AS PRECIO " & _
              "FROM PRODUCTOS P INNER JOIN PRECIO PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
              "WHERE P.CODEMPRESA = " & codEmpresa & " AND P.CODFAMILIA = " & codFamilia & _
              " AND PR.CODTIPOCLIENTE = " & codTipoCliente & " AND PR.CODPRIORIDAD = 1" & _
              " AND PR.CODMONEDA = " & codMoneda & " AND PR.PRECIOVENTA > 0 ORDER BY CODIGOBARRA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            ' Unlike the other readers, errors here are shown rather than rethrown, so the caller
            ' still receives the table, possibly empty.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerProductos = dtProducto
    End Function

    Public Function DsRecorrerOrigenCosto(ByVal codigo As Long) As DataTable
        dtOrigenCosto.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Three parts joined by UNION ALL: purchase lines (transfer forced to 0), transfer lines
        ' (purchase forced to 0), and indirect-cost lines with neither code (both 0). The ORDER BY
        ' sorts the combined result by line number. A line whose purchase, transfer or voucher
        ' type no longer exists is dropped by the inner joins.
        sql = " SELECT P.LINEANUMERO AS LINEANUMERO, P.CODCOMPRA AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
         " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
         " 'Compra' AS TIPO, " & _
         " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
         " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
         " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN COMPRAS C ON C.CODCOMPRA = P.CODCOMPRA " & _
         " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
         " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
         " WHERE P.CODPRODUCCION = " & codigo & " UNION ALL " & _
         " SELECT P.LINEANUMERO AS LINEANUMERO, 0 AS CODCOMPRA, P.CODTRANSFERENCIA AS CODTRANSFERENCIA, " & _
         " RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
         " 'Transferencia' AS TIPO, " & _
         " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
         " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
         " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN TRANFERENCIA TR ON TR.CODTRANSFERENCIA = P.CODTRANSFERENCIA " & _
         " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
         " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
         " WHERE P.CODPRODUCCION = " & codigo & " UNION ALL " & _
         " SELECT P.LINEANUMERO AS LINEANUMERO, 0 AS CODCOMPRA, 0 AS CODTRANSFERENCIA, " & _
         " '' AS COMPROBANTE, '' AS NUMERO, " & _
         " 'Costo indirecto' AS TIPO, " & _
         " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
         " P.CANTIDAD AS CANTIDAD, P.PESO AS PESO, P.COSTO AS COSTO " & _
         " FROM PRODUCCIONMATADEROINGRESO P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
         " WHERE CODCOMPRA IS NULL " & _
         " AND CODTRANSFERENCIA IS NULL " & _
         " AND P.CODPRODUCCION = " & codigo & " ORDER BY LINEANUMERO "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtOrigenCosto)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerOrigenCosto = dtOrigenCosto
    End Function

    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' TOTAL is computed per row from the stored values: 10 units at cost 2.5 give 25.
        sql = " SELECT P.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESCRIPCION, " & _
            " P.CANTIDAD, P.COSTO, P.PRECIO, (P.CANTIDAD * P.COSTO) AS TOTAL " & _
            " FROM PRODUCCIONMATADEROSALIDA P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
            " WHERE P.CODPRODUCCION = " & codigo & "  ORDER BY CODIGOBARRA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        DsRecorrerDetalle = dtDetalle
    End Function

    ''' <summary>
    ''' Reads a text file into a table, keeping each line up to its first comma and slicing that
    ''' text by fixed positions. A read error is shown and whatever rows were loaded are kept; any
    ''' later error is shown and the function returns Nothing.
    ''' </summary>
    Public Function ImportarPesajes(ByVal direccion As String) As DataTable
        Try
            Dim dtTXT As New DataTable("dtTXT")
            Dim columnaDatos As New DataColumn("datos", GetType(System.String))
            Dim colNumProducto As New DataColumn("NUMPRODUCTO", GetType(System.String))
            Dim colDesProducto As New DataColumn("DESPRODUCTO", GetType(System.String))
            Dim colKilosNeto As New DataColumn("KILOSNETO", GetType(System.Int64))
            Dim colDecimalNeto As New DataColumn("DECIMALNETO", GetType(System.Int64))
            Dim colPiezas As New DataColumn("PIEZAS", GetType(System.Int64))
            Dim filaTXT As DataRow
            Dim splitTXT As String
            Dim fields() As String
            Dim archivoTXT As StreamReader
            Dim line As String
            Dim arreglo As ArrayList
            Dim i, j As Integer

            dtTXT.Columns.Add(columnaDatos)
            dtTXT.Columns.Add(colNumProducto)
            dtTXT.Columns.Add(colDesProducto)
            dtTXT.Columns.Add(colKilosNeto)
            dtTXT.Columns.Add(colDecimalNeto)
            dtTXT.Columns.Add(colPiezas)

            Try
                ' Every line is read into memory first, and the reader is closed before any row is
                ' built.
                archivoTXT = New StreamReader("" & direccion & "")
                line = ""
                arreglo = New ArrayList
                Do
                    line = archivoTXT.ReadLine()
                    If Not line Is Nothing Then
                        arreglo.Add(line)
                    End If
                Loop Until line Is Nothing
                archivoTXT.Close()
                For i = 0 To arreglo.Count - 1
                    splitTXT = arreglo(i)
                    ' Only the text before the first comma is kept; a line with no comma is kept
                    ' whole.
                    fields = splitTXT.Split(CChar(","))
                    ' j - 1 is the index of the row just added, because Count was taken before the
                    ' Add.
                    j = dtTXT.Rows.Count + 1
                    filaTXT = dtTXT.NewRow()
                    dtTXT.Rows.Add(filaTXT)
                    dtTXT.Rows(j - 1)("datos") = fields(0)
                Next
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

            For i = 0 To dtTXT.Rows.Count - 1
                ' Mid is 1-based: positions 1–10 hold the product number, 11–50 the description,
                ' 51–58 whole kilos, 59–60 the decimal part and 61–65 pieces. The kilo fields stay
                ' two separate integers, so "00000012" and "50" become 12 and 50.
                dtTXT.Rows(i)("NUMPRODUCTO") = Mid(dtTXT.Rows(i)("datos"), 1, 10)
                dtTXT.Rows(i)("DESPRODUCTO") = Mid(dtTXT.Rows(i)("datos"), 11, 40)
                dtTXT.Rows(i)("KILOSNETO") = Mid(dtTXT.Rows(i)("datos"), 51, 8)
                dtTXT.Rows(i)("DECIMALNETO") = Mid(dtTXT.Rows(i)("datos"), 59, 2)
                dtTXT.Rows(i)("PIEZAS") = Mid(dtTXT.Rows(i)("datos"), 61, 5)
            Next

            Return dtTXT
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parses with the invariant culture, so "." is the only decimal separator; text not yet
    ''' normalised, or empty, throws here and fails the enclosing transaction.
    ''' </summary>
    Private Function Numero(ByVal valor As String) As Decimal
        Return Decimal.Parse(valor, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Turns the "NULL" marker into DBNull so the column is stored as SQL NULL; any other code
    ''' passes through as its string.
    ''' </summary>
    Private Function ValorCodigo(ByVal codigo As String) As Object
        If codigo = "NULL" Then
            Return DBNull.Value
        End If
        Return codigo
    End Function

End Class
