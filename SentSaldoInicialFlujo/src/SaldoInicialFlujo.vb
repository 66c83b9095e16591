Imports System.Data.SqlClient
Imports SentAuditoria.Auditoria

' The yearly opening balance of the cash flow (FLUJOCAJAINICIAL), one row per company and year:
' SALDOINICIAL is the opening amount and PROYECTA the projection percentage ("Proyecta %").
' TipoFlujoCaja.ProcesarSaldos (029) later fills MES2 to MES12 of the same row.
Public Class SaldoInicialFlujo
    ''' <summary>
    ''' Each write method passes cmd to this object, so its audit row is written inside the same
    ''' transaction as the data change.
    ''' </summary>
    Dim auditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Every public method opens sqlc through ser at its start and closes it through ser in its
    ''' Finally block, so the connection stays open only for the length of one call.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection

    ''' <summary>
    ''' cmd, myTrans, sql and da are shared by all the methods, so each method sets Connection,
    ''' Transaction and Parameters again before it runs its statement.
    ''' </summary>
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ' The amounts come as the screen's text ("1500,75" in the program's culture) and are stored
    ' as numbers; text that is not a number fails the insert, which then returns False.
    Public Function Insertar(ByVal anio As String, ByVal saldoInicial As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal proyecta As String) As Boolean
        ser.Abrir(sqlc)

        ' The transaction is given a name so that the Rollback in the Catch block can refer to it
        ' by that same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSaldoInicialFlujo")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' The new code is the table's highest CODFLUJOINICIAL plus one, or 1 when the table is
            ' empty (a max of 7 gives 8). UPDLOCK and HOLDLOCK keep the range locked until commit,
            ' so two inserts running at once cannot read the same max.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFLUJOINICIAL), 0) + 1 FROM FLUJOCAJAINICIAL WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO FLUJOCAJAINICIAL(CODFLUJOINICIAL, ANIO, SALDOINICIAL, PROYECTA, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  "VALUES(@CODIGO, @ANIO, @SALDOINICIAL, @PROYECTA, @CODUSUARIO, @CODEMPRESA, GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' These conversions run inside the Try block and use the current culture, so text that
            ' is not a number is caught below and the transaction is rolled back.
            cmd.Parameters.AddWithValue("@ANIO", CInt(anio))
            cmd.Parameters.AddWithValue("@SALDOINICIAL", CDec(saldoInicial))
            cmd.Parameters.AddWithValue("@PROYECTA", CDec(proyecta))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            ' The parameters are cleared before the audit call because the audit reuses this same
            ' command.
            cmd.Parameters.Clear()

            ' If the audit insert fails, the Catch block also rolls back the FLUJOCAJAINICIAL row,
            ' so a row is never kept without its audit entry.
            auditoria.InsertarTabla("Saldo Inicial Flujo de Caja", anio, "Saldo: " & saldoInicial, modInsertar, modNoModificar, modNoEliminar, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' If Rollback itself throws, for example because the transaction has already ended,
            ' that error is swallowed and the method still returns False.
            Try
                myTrans.Rollback("InsertarSaldoInicialFlujo")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            Return False
        Finally
            ' Runs after either Commit or Rollback, so the connection is released on success and
            ' on failure.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ' codigo is CODFLUJOINICIAL; the row must belong to the company.
    Public Function Modificar(ByVal codigo As Long, ByVal anio As String, ByVal saldoInicial As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal proyecta As String) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarSaldoInicialFlujo")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' CODEMPRESA is only part of the WHERE clause and is never updated. A code that
            ' belongs to another company updates zero rows, but the result of ExecuteNonQuery is
            ' not checked, so the call is still audited and returns True.
            sql = "UPDATE FLUJOCAJAINICIAL SET ANIO = @ANIO, SALDOINICIAL = @SALDOINICIAL, PROYECTA = @PROYECTA, " & _
                  "CODUSUARIO = @CODUSUARIO, FECGRA = GETDATE() WHERE CODFLUJOINICIAL = @CODFLUJOINICIAL AND CODEMPRESA = @CODEMPRESA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@ANIO", CInt(anio))
            cmd.Parameters.AddWithValue("@SALDOINICIAL", CDec(saldoInicial))
            cmd.Parameters.AddWithValue("@PROYECTA", CDec(proyecta))
            cmd.Parameters.AddWithValue("@CODUSUARIO", codUsuario)
            cmd.Parameters.AddWithValue("@CODFLUJOINICIAL", codigo)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The audit text holds the new amount as it was typed, not the converted value.
            auditoria.InsertarTabla("Saldo Inicial Flujo de Caja", anio, "Saldo: " & saldoInicial, modNoInsertar, modModificar, modNoEliminar, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarSaldoInicialFlujo")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by code within the company. As in Modificar, a code that matches no row still
    ''' commits, is audited and returns True.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSaldoInicialFlujo")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = "DELETE FROM FLUJOCAJAINICIAL WHERE CODFLUJOINICIAL = @CODFLUJOINICIAL AND CODEMPRESA = @CODEMPRESA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODFLUJOINICIAL", codigo)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The deleted row's year is not loaded, so the code itself serves as the audit key.
            auditoria.InsertarTabla("Saldo Inicial Flujo de Caja", CStr(codigo), "Eliminacion de Saldo Inicial", modNoInsertar, modNoModificar, modEliminar, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarSaldoInicialFlujo")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ' The company's rows, by year, in table "Table" (CODFLUJOINICIAL).
    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataSet
        Dim ds As New DataSet
        ser.Abrir(sqlc)
        Try
            cmd.Connection = sqlc
            ' The transaction is cleared because cmd may still refer to a transaction from an
            ' earlier write that has already been committed or rolled back.
            cmd.Transaction = Nothing
            cmd.CommandText = "SELECT CODFLUJOINICIAL FROM FLUJOCAJAINICIAL WHERE CODEMPRESA = @CODEMPRESA ORDER BY ANIO"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
        Finally
            ' The parameters are cleared in Finally, so a failed Fill leaves no parameters behind
            ' for the next method that uses cmd.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function

    ' One row in table "Table": ANIO, SALDOINICIAL, PROYECTA (0 when empty) and FECGRA as
    ' "dd/mm/yyyy hh:mi".
    Public Function DsRecorrerDescripcion(ByVal codigo As Long, ByVal codEmpresa As Long) As DataSet
        Dim ds As New DataSet
        ser.Abrir(sqlc)
        Try
            cmd.Connection = sqlc
            cmd.Transaction = Nothing
            ' Style 103 gives the date part, and style 108 gives hh:mi:ss, which the VARCHAR(5)
            ' cuts down to hh:mi.
            cmd.CommandText = "SELECT ANIO, ISNULL(SALDOINICIAL, 0) AS SALDOINICIAL, ISNULL(PROYECTA, 0) AS PROYECTA, " & _
                              "CONVERT(VARCHAR(10), FECGRA, 103) + ' ' + CONVERT(VARCHAR(5), FECGRA, 108) AS FECGRA " & _
                              "FROM FLUJOCAJAINICIAL WHERE CODFLUJOINICIAL = @CODFLUJOINICIAL AND CODEMPRESA = @CODEMPRESA"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODFLUJOINICIAL", codigo)
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc)
        End Try
        Return ds
    End Function
End Class
