' Reads and writes contracts in the CONTRATOS table and their installment rows in CONTRATOSDETALLE
' on SQL Server, and records inserts, deletes and edits through the audit object. All methods
' share one connection, one command, one transaction field and the sql string field, so each
' method resets what it uses on the command, and calls must not overlap. Each write method opens
' the connection, starts a named ReadCommitted transaction, runs the header batch and then the
' detail batch, passes the command to the audit call, and commits. Any failure rolls back, shows
' the exception and returns 0 or False. Read methods fill and return class-level DataTables that
' are cleared and reused on every call.
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria.Auditoria

Public Class Contratos

    Private objFuncion As New Funcion.Funcion
    Private objAuditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As New SqlClient.SqlConnection
    ''' <summary>
    ''' Single command reused by every method; Connection, Transaction, CommandText and Parameters
    ''' are reassigned per call, so nothing set here survives from one method to the next unless
    ''' that method leaves it untouched.
    ''' </summary>
    Private cmd As SqlCommand = New SqlCommand
    ''' <summary>
    ''' Holds the transaction of the write method currently running; each write method overwrites
    ''' it, and the rollback handlers read it again.
    ''' </summary>
    Private myTrans As SqlTransaction

    ''' <summary>
    ''' These tables are returned by reference and cleared at the start of the next call that fills
    ''' them, so a caller that kept an earlier result sees it emptied and refilled.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    ''' <summary>
    ''' Filled by both DsRecorrerDetalle and DsConsultarDetalle; Eliminar also reads its current row
    ''' count for the audit entry.
    ''' </summary>
    Dim dtDetalle As New DataTable("DETALLE")
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim sql As String

    ''' <summary>
    ''' Loop counter kept as a field and shared by every method that builds a batch.
    ''' </summary>
    Dim i, ii As Integer
    Dim importe As Decimal

    ''' <summary>
    ''' Replaces Nothing with an empty string before AddWithValue, so a missing value is sent as ''
    ''' and never as a parameter with no value; DBNull is not Nothing and passes through unchanged.
    ''' </summary>
    Private Sub AgregarParametro(ByVal nombre As String, ByVal valor As Object)
        If valor Is Nothing Then valor = ""
        cmd.Parameters.AddWithValue(nombre, valor)
    End Sub

    ''' <summary>
    ''' Returns the CODCONTRATO of every contract whose CODEMPRESA equals the given code, in the
    ''' reused dtCodigo table.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        da = New SqlClient.SqlDataAdapter
        sql = ""

        sql = "SELECT CODCONTRATO FROM CONTRATOS WHERE CODEMPRESA = " & codigo & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            ' Rethrows to the caller with the original stack; the Finally block still closes the
            ' connection first.
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Creates a contract header plus one CONTRATOSDETALLE row per row of Detalle in one
    ''' transaction and returns the new CODCONTRATO, or 0 on failure. Since new codes start at MAX+1
    ''' over an empty table, 1, a real contract never gets 0.
    ''' </summary>
    Function Insertar(ByVal fechaprestamo As String, ByVal codempleado As Long, ByVal codprestamo As Long, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal nrocuotas As String, ByVal MONTO As String, ByVal porinteres As Decimal, ByVal totalInteres As Decimal, ByVal totalprestamo As String, ByVal primerVencimiento As String, ByVal CodSucursal As Long, ByVal CODTIPOFLUJODET As Long, ByVal Detalle As DataTable, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long
        Dim codigo As Long
        Dim numero As String
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarContrato")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()
        ' Turns a comma-decimal string into dot-decimal form: "1.234,56" loses the thousands dots
        ' to become "1234,56", then the comma becomes a dot, giving "1234.56". The same conversion
        ' is applied to MONTO, totalprestamo and each CUOTA.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")

        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        Try
            sql = ""
            ' @CODIGO is MAX(CODCONTRATO)+1 read WITH (UPDLOCK, HOLDLOCK), so the lock lasts until
            ' commit and two concurrent inserts cannot take the same code. @NUMORDEN starts at
            ' MAX(NUMCONTRATO)+1 over all companies and is raised until no contract of codEmpresa
            ' uses it. Example: max 41 tries 42; if this company already has 42, it moves to 43.
            ' The batch ends with a SELECT of both values.
            sql = " DECLARE @CODIGO AS NUMERIC(25), @CONDICION INTEGER, @NUMEROCOMPROBANTE INTEGER, @NUMORDEN INTEGER, @EXISTE NUMERIC(18) " & _
                  " SET @CODIGO = (SELECT ISNULL(MAX(CODCONTRATO), 0) + 1 FROM CONTRATOS WITH (UPDLOCK, HOLDLOCK))" & _
                  " SET @CONDICION = 10 " & _
                  " SET @NUMORDEN = (SELECT ISNULL(MAX(NUMCONTRATO) + 1,1) AS ULTIMO FROM CONTRATOS) " & _
                  " WHILE @CONDICION = 10 " & _
                  "     BEGIN " & _
                  "     	SELECT @EXISTE=ISNULL(MAX(CODCONTRATO),0) FROM CONTRATOS " & _
                  "       WHERE NUMCONTRATO = @NUMORDEN AND CODEMPRESA = " & codEmpresa & " " & _
                  "     	IF @EXISTE = 0 " & _
                  "     		BEGIN " & _
                  "     			SET @NUMEROCOMPROBANTE = @NUMORDEN " & _
                  "     			SET @CONDICION=20 " & _
                  "     		END " & _
                  "     	ELSE " & _
                  "     		BEGIN " & _
                  "     			SET @NUMORDEN=@NUMORDEN + 1 " & _
                  "     		END " & _
                  "     END" & _
                  " INSERT INTO CONTRATOS(CODCONTRATO, NUMCONTRATO, FECHACONTRATO, CODPROVEEDOR, CODMONEDA, COTIZACION1, COTIZACION2, " & _
                  " MONTO, PORINTERES, INTERES, TOTALCONTRATO, CANTIDADCUOTAS, PRIMERVENCIMIENTO, " & _
                  " CODSUCURSAL, CODTIPOFLUJODET, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  " VALUES(@CODIGO, @NUMEROCOMPROBANTE, @FECHAPRESTAMO, " & codempleado & ", " & codMoneda & ", @COTIZACION1, @COTIZACION2, @MONTO, @PORINTERES,  " & _
                         "@TOTALINTERES, @TOTALPRESTAMO , @NROCUOTAS, @PRIMERVENCIMIENTO," & CodSucursal & ", " & CODTIPOFLUJODET & ", " & codUsuario & ", " & codEmpresa & ",  GETDATE()) " & vbCrLf & _
                  "SELECT @CODIGO AS CODIGO, @NUMEROCOMPROBANTE AS NUMERO"
            ' Dates and amounts go as string parameters, the amounts already in dot-decimal form,
            ' so conversion to the column types happens in SQL Server.
            cmd.CommandText = sql
            AgregarParametro("@FECHAPRESTAMO", fechaprestamo)
            AgregarParametro("@COTIZACION1", cotizacion1)
            AgregarParametro("@COTIZACION2", cotizacion2)
            AgregarParametro("@MONTO", MONTO.Replace(".", "").Replace(",", "."))
            AgregarParametro("@PORINTERES", porinteres)
            AgregarParametro("@TOTALINTERES", totalInteres)
            AgregarParametro("@TOTALPRESTAMO", totalprestamo.Replace(".", "").Replace(",", "."))
            AgregarParametro("@NROCUOTAS", nrocuotas)
            AgregarParametro("@PRIMERVENCIMIENTO", primerVencimiento)
            ' The reader must be closed before the detail batch runs on the same connection; the
            ' batch always ends with a one-row SELECT, so HasRows is expected to hold.
            dr = cmd.ExecuteReader
            If dr.HasRows Then
                dr.Read()
                codigo = dr.Item("CODIGO")
                numero = dr.Item("NUMERO")
                dr.Close()
            End If
            '---------------------------GRABAR DETALLE--------------------------------------
            sql = ""
            Dim importeAmortizacion As String
            ' Each row gets numbered parameters, so row 0 uses @VENCIMIENTO0 and @IMPORTECUOTA0
            ' and becomes NUMEROCUOTA 1. This lets all installments run as one batch in the same
            ' transaction.
            For i = 0 To Detalle.Rows.Count - 1
                importeAmortizacion = Detalle.Rows.Item(i).Item("CUOTA")
                importeAmortizacion = importeAmortizacion.Replace(".", "")
                importeAmortizacion = importeAmortizacion.Replace(",", ".")

                ' The same @IMPORTECUOTA parameter fills both IMPORTECUOTA and SALDOCUOTA, so
                ' every new installment starts with its balance equal to its full amount.
                sql = sql & "INSERT INTO CONTRATOSDETALLE(CODCONTRATO, NUMEROCUOTA, FECHAVCTO, " & _
                            " IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                            " VALUES(" & codigo & ", " & i + 1 & ", @VENCIMIENTO" & i & ", @IMPORTECUOTA" & i & ", @IMPORTECUOTA" & i & ", GETDATE())" & vbCrLf
                AgregarParametro("@VENCIMIENTO" & i, Detalle.Rows.Item(i).Item("VENCIMIENTO"))
                AgregarParametro("@IMPORTECUOTA" & i, importeAmortizacion)
            Next

            ' The header parameters are still in the collection here; the detail batch references
            ' only its own numbered names.
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Clears the parameter collection before the command is passed to the audit call, so
            ' the audit starts from an empty collection.
            cmd.Parameters.Clear()
            '--------------Auditoria-----------------------
            importe = 0

            ' Passes cmd, which still carries the open transaction. The branch, employee and
            ' currency texts come from Descripcion_Tabla lookups by code within codEmpresa.
            objAuditoria.InsertarMovimiento("Contratos", objFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", CodSucursal, codEmpresa), "", _
                                         numero & " Empleado = " & objFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", codempleado, codEmpresa), objFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fechaprestamo, _
                                         "Primer Vencimiento = " & primerVencimiento, "", "Monto = " & MONTO & " Interes = " & totalInteres & "% Interés = " & porinteres, Detalle.Rows.Count, 1, 0, 0, codUsuario, codEmpresa, cmd)

            ' Commit comes after the audit call, so an exception there rolls back the contract and
            ' its installments too.
            myTrans.Commit()
            Insertar = codigo

        Catch ex As Exception
            ' If the rollback itself throws while the transaction still has a connection, the
            ' method returns 0 at once without showing the message. Otherwise it falls through to
            ' show the original exception.
            Try
                myTrans.Rollback("InsertarContrato")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Insertar = 0
        Finally
            ' Runs on every path, including the early Return inside the rollback handler, so the
            ' connection is always handed back to ser.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes one contract with its installments in a transaction and writes an audit entry built
    ''' from the values the caller passes in. Returns True on commit and False on any failure.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numContrato As String, ByVal fechaprestamo As String, ByVal codempleado As Long, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal nrocuotas As String, ByVal MONTO As String, ByVal saldoCapital As String, ByVal porinteres As String, ByVal totalInteres As String, ByVal totalprestmoa As String, ByVal primerVencimiento As String, ByVal codSucursal As Long, ByVal codUsuario As Long, codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarContrato")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Installment rows are deleted in the same batch before the header, so no
            ' CONTRATOSDETALLE row is left with a CODCONTRATO that no longer exists.
            sql = sql & " DELETE CONTRATOSDETALLE WHERE CODCONTRATO = " & codigo & " " & vbCrLf & _
                         "DELETE CONTRATOS WHERE CODCONTRATO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '--------Auditoria -------------------------------------------------
            objAuditoria.InsertarMovimiento("Contratos", objFuncion.Descripcion_Tabla("DESSUCURSAL", "SUCURSAL", "CODSUCURSAL", codSucursal, codEmpresa), "", _
                                        numContrato & " Empleado = " & objFuncion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", codempleado, codEmpresa), _
                                        objFuncion.Descripcion_Tabla("DESMONEDA", "MONEDA", "CODMONEDA", codMoneda, codEmpresa), cotizacion1, cotizacion2, fechaprestamo, _
                                        "Primer Vencimiento = " & primerVencimiento, "", "Monto = " & MONTO & " Interes = " & totalInteres & _
                                        "% Interés = " & porinteres, dtDetalle.Rows.Count, 0, 0, 1, codUsuario, codEmpresa, cmd)
            ' As in Insertar, the commit follows the audit call, so an audit failure undoes both
            ' deletes.
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarContrato")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False

        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Returns the header of one contract with branch, supplier and currency texts. Because all
    ''' three joins are inner joins, a contract whose branch, supplier or currency row is missing
    ''' yields an empty table. Style 103 formats the dates as dd/mm/yyyy text.
    ''' </summary>
    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = " SELECT S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
              " P.CODCONTRATO AS CODCONTRATO, P.NUMCONTRATO AS NUMCONTRATO, " & _
              " CONVERT(VARCHAR(10), P.FECHACONTRATO, 103) AS FECHACONTRATO, " & _
              " E.CODPROVEEDOR AS CODPROVEEDOR, RTRIM(E.NUMPROVEEDOR) AS NUMPROVEEDOR, " & _
              " RTRIM(E.APELLIDO) + ' ' + RTRIM(E.NOMBRE) AS PROVEEDOR, " & _
              " P.CODMONEDA AS CODMONEDA, RTRIM(M.NUMMONEDA) AS NUMMONEDA,RTRIM(M.DESMONEDA) AS DESMONEDA, " & _
              " P.COTIZACION1 AS COTIZACION1, P.COTIZACION2 AS COTIZACION2, " & _
              " P.CANTIDADCUOTAS AS CANTIDADCUOTAS, P.CODTIPOFLUJODET, " & _
              " P.MONTO AS MONTO, P.PORINTERES AS PORINTERES, P.INTERES AS INTERES, (P.TOTALCONTRATO) AS TOTAL, " & _
              " CONVERT(VARCHAR(10),P.PRIMERVENCIMIENTO,103) AS PRIMERVENCIMIENTO" & _
              " FROM CONTRATOS P INNER JOIN PROVEEDOR E ON P.CODPROVEEDOR = E.CODPROVEEDOR " & _
              " INNER JOIN MONEDA M ON P.CODMONEDA = M.CODMONEDA " & _
              " INNER JOIN SUCURSAL S ON P.CODSUCURSAL = S.CODSUCURSAL " & _
              " WHERE P.CODCONTRATO = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            ' Unlike the other readers, errors are shown here and not rethrown, so the caller
            ' receives the table, which may be empty or partly filled.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion
    End Function


    ''' <summary>
    ''' Returns every installment of a contract ordered by installment number, with LIN,
    ''' VENCIMIENTO, CUOTA and SALDO columns. ActualizarVencimiento and its sibling expect the LIN
    ''' and VENCIMIENTO columns of this shape.
    ''' </summary>
    Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' ISNULL turns missing amounts or balances into 0, so the CUOTA and SALDO cells are never
        ' DBNull.
        sql = " SELECT PD.NUMEROCUOTA AS LIN, " & _
              " CONVERT(VARCHAR(10), PD.FECHAVCTO,103) AS VENCIMIENTO, " & _
              " ISNULL(PD.IMPORTECUOTA,0) AS CUOTA, ISNULL(PD.SALDOCUOTA,0) AS SALDO " & _
              " FROM CONTRATOSDETALLE PD " & _
              " WHERE PD.CODCONTRATO = " & codigo & " " & _
              " ORDER BY LIN"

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

        Return dtDetalle
    End Function

    ''' <summary>
    ''' Sets the same due date, fechanueva, on every installment listed in dtDetalle, matched by its
    ''' LIN value, in one transaction. Returns True on commit.
    ''' </summary>
    Public Function ActualizarVencimiento(ByVal codigo As Long, ByVal dtDetalle As DataTable, ByVal fechanueva As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarVencimiento")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()

        Try
            sql = ""
            ' One UPDATE per row, all sharing @FECHANUEVA; rows with LIN 2 and 3 produce two
            ' statements, each for NUMEROCUOTA 2 and 3 of the same contract.
            For i = 0 To dtDetalle.Rows.Count - 1
                sql = sql & "UPDATE CONTRATOSDETALLE SET FECHAVCTO = @FECHANUEVA " & _
                            " WHERE CODCONTRATO = " & codigo & " " & _
                            " AND NUMEROCUOTA = " & dtDetalle.Rows.Item(i).Item("LIN") & ""
            Next

            cmd.CommandText = sql
            AgregarParametro("@FECHANUEVA", fechanueva)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("ActualizarVencimiento")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same transaction pattern as ActualizarVencimiento, but each installment receives the date in
    ''' its own VENCIMIENTO cell, not one shared date.
    ''' </summary>
    Public Function COPIAActualizarVencimiento(ByVal codigo As Long, ByVal dtDetalle As DataTable, ByVal fechanueva As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActualizarVencimiento")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()

        Try
            sql = ""
            For i = 0 To dtDetalle.Rows.Count - 1
                sql = sql & "UPDATE CONTRATOSDETALLE SET FECHAVCTO = @VENCIMIENTO" & i & " " & _
                            " WHERE CODCONTRATO = " & codigo & " " & _
                            " AND NUMEROCUOTA = " & dtDetalle.Rows.Item(i).Item("LIN") & ""
                ' Numbered names such as @VENCIMIENTO0 and @VENCIMIENTO1 keep each row's date
                ' separate within the single batch.
                AgregarParametro("@VENCIMIENTO" & i, dtDetalle.Rows.Item(i).Item("VENCIMIENTO"))
            Next

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True

        Catch ex As Exception
            Try
                myTrans.Rollback("ActualizarVencimiento")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Like DsRecorrerDetalle, but returns only installments with a balance above zero. The balance
    ''' column keeps its name SALDOCUOTA, and CUOTA has no ISNULL, so it can be DBNull.
    ''' </summary>
    Function DsConsultarDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = " SELECT PD.NUMEROCUOTA AS LIN, " & _
              " CONVERT(VARCHAR(10), PD.FECHAVCTO,103) AS VENCIMIENTO, " & _
              " PD.IMPORTECUOTA AS CUOTA, " & _
              " PD.SALDOCUOTA " & _
              " FROM CONTRATOSDETALLE PD " & _
              " WHERE PD.CODCONTRATO = " & codigo & " " & _
              " AND PD.SALDOCUOTA > 0 " & _
              " ORDER BY LIN"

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

        Return dtDetalle
    End Function

    ''' <summary>
    ''' Rewrites a contract header and replaces all of its installments in one transaction. Returns
    ''' cod on success and 0 on failure.
    ''' </summary>
    Public Function Modificar(ByVal cod As Long, ByVal NUM As String, ByVal fechaprestamo As String, ByVal codempleado As Long, ByVal codprestamo As Long, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String, ByVal nrocuotas As String, ByVal MONTO As String, ByVal porinteres As Decimal, ByVal totalInteres As Decimal, ByVal totalprestamo As String, ByVal primerVencimiento As String, ByVal CodSucursal As Long, ByVal CODTIPOFLUJODET As Long, ByVal Detalle As DataTable, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Long
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarContrato")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        cmd.Parameters.Clear()

        Try
            sql = ""
            ' Only the row of this contract within codEmpresa is updated.
            sql = "UPDATE CONTRATOS SET NUMCONTRATO = @NUM , FECHACONTRATO= @FECHAPRESTAMO, CODPROVEEDOR = " & codempleado & " , CODMONEDA = " & codMoneda & ", cotizacion1 = @COTIZACION1  , cotizacion2 = @COTIZACION2 , MONTO = @MONTO, PORINTERES = @PORINTERES , INTERES = @TOTALINTERES , TOTALCONTRATO = @TOTALPRESTAMO , CANTIDADCUOTAS = @NROCUOTAS , PRIMERVENCIMIENTO= @PRIMERVENCIMIENTO  , CODSUCURSAL = " & CodSucursal & " , CODTIPOFLUJODET= " & CODTIPOFLUJODET & ", CODUSUARIO = " & codUsuario & "   WHERE CODCONTRATO = " & cod & " AND CODEMPRESA =" & codEmpresa
            cmd.CommandText = sql
            AgregarParametro("@NUM", NUM)
            AgregarParametro("@FECHAPRESTAMO", fechaprestamo)
            AgregarParametro("@COTIZACION1", cotizacion1.Replace(".", "").Replace(",", "."))
            AgregarParametro("@COTIZACION2", cotizacion2.Replace(".", "").Replace(",", "."))
            AgregarParametro("@MONTO", MONTO.Replace(".", "").Replace(",", "."))
            AgregarParametro("@PORINTERES", porinteres)
            AgregarParametro("@TOTALINTERES", totalInteres)
            AgregarParametro("@TOTALPRESTAMO", totalprestamo.Replace(".", "").Replace(",", "."))
            AgregarParametro("@NROCUOTAS", nrocuotas)
            AgregarParametro("@PRIMERVENCIMIENTO", primerVencimiento)
            cmd.ExecuteNonQuery()

            '----------------------ACTUALIZAR DETALLE--------------------------------------'
            sql = ""
            ' Installments are removed and reinserted, not updated, so every SALDOCUOTA is reset
            ' to its full IMPORTECUOTA. Any balance already reduced is lost, and the rows are
            ' renumbered 1..n from Detalle.
            sql = "DELETE FROM CONTRATOSDETALLE WHERE CODCONTRATO = " & cod

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            Dim importeAmortizacion As String

            For i = 0 To Detalle.Rows.Count - 1
                importeAmortizacion = Detalle.Rows.Item(i).Item("CUOTA")
                importeAmortizacion = importeAmortizacion.Replace(".", "")
                importeAmortizacion = importeAmortizacion.Replace(",", ".")
                ' Uses the same numbered-parameter batch as Insertar, keyed to the existing cod.
                ' The header parameters added earlier remain in the collection but are not
                ' referenced.
                sql = sql & "INSERT INTO CONTRATOSDETALLE(CODCONTRATO, NUMEROCUOTA, FECHAVCTO, " & _
                              " IMPORTECUOTA, SALDOCUOTA, FECGRA) " & _
                              " VALUES(" & cod & ", " & i + 1 & ", @VENCIMIENTO" & i & ", @IMPORTECUOTA" & i & ", @IMPORTECUOTA" & i & ", GETDATE())" & vbCrLf
                AgregarParametro("@VENCIMIENTO" & i, Detalle.Rows.Item(i).Item("VENCIMIENTO"))
                AgregarParametro("@IMPORTECUOTA" & i, importeAmortizacion)
            Next

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            importe = 0

            '--------------Auditoria-------------------------------------
            objAuditoria.InsertarTabla("Contratos-Cuotas", cod, "Modificacion de cuotas", 0, 1, 0, codUsuario, codEmpresa, cmd)
            ' The audit entry only records the code and a fixed text for the installment change,
            ' not the edited values. It runs on cmd before the commit, so it is undone if anything
            ' later fails.
            myTrans.Commit()
            Return cod

        Catch ex As Exception
            ' Same rollback handling as Insertar: a failed rollback with a live connection returns
            ' 0 silently, and otherwise the exception is shown before returning 0.
            Try
                myTrans.Rollback("ModificarContrato")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return 0
                End If
            End Try
            MsgBox(ex.ToString)
            Return 0
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
