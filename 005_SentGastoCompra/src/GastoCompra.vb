' Creates, updates, deletes and reads rows of the GASTOCOMPRA table, and records an audit entry
' for each change inside the same transaction. Every method uses the same connection, command and
' DataTable fields, so one instance should not run two calls at once. Each write method calls
' ser.Abrir, begins a named transaction, runs its statement and then calls auditoria.InsertarTabla
' with the same command. It then commits, or rolls back and returns False on any exception, and
' ser.Cerrar runs in every case. The read methods fill and return the class's own tables.
Imports System.Data.SqlClient

Public Class GastoCompra

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' Both tables live as long as the instance, and each read clears and refills its table, so a
    ''' table returned by an earlier call changes on the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarGastoCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new key is the current maximum plus one. An empty table gives ISNULL(NULL, 0) +
            ' 1 = 1, and a maximum of 7 gives 8. UPDLOCK with HOLDLOCK holds the lock until the
            ' transaction ends, so two concurrent inserts cannot compute the same key.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                  "SET @CODIGO = (SELECT ISNULL(MAX(CODGASTO), 0) + 1 FROM GASTOCOMPRA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO GASTOCOMPRA(" & _
                                                    "CODGASTO, " & _
                                                    "NUMGASTO, " & _
                                                    "DESGASTO, " & _
                                                    "CODUSUARIO, " & _
                                                    "CODEMPRESA" & _
                                                    ") " & _
                  "VALUES(" & _
                            "@CODIGO, " & _
                            "@NUMGASTO, " & _
                            "@DESGASTO, " & _
                            "" & codUsuario & ", " & _
                            "" & codEmpresa & _
                            ")"

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If turns a Nothing argument into an empty string before it is passed to
            ' AddWithValue.
            cmd.Parameters.AddWithValue("@NUMGASTO", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESGASTO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            ' Clearing here means the audit call receives the shared command without the insert's
            ' parameters.
            cmd.Parameters.Clear()
            ' The three numeric flags mark the operation: 1,0,0 here, 0,1,0 in Modificar and 0,0,1
            ' in Eliminar. The command still carries the transaction, and Commit is reached only
            ' if this call returns without throwing.
            auditoria.InsertarTabla("Gasto de Compra", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' The method returns False whether or not the rollback succeeds, so the inner
                ' check does not change the result.
                myTrans.Rollback("InsertarGastoCompra")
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

    Public Function Modificar(ByVal codigo As Long, ByVal numCodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarGastoCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only the description and the user change. NUMGASTO and CODEMPRESA keep their stored
            ' values, and numCodigo is used only for the audit entry.
            sql = "UPDATE GASTOCOMPRA " & _
                  "SET DESGASTO = @DESGASTO, " & _
                    "CODUSUARIO = " & codUsuario & _
                  " WHERE CODGASTO = " & codigo & ""

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESGASTO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Gasto de Compra", numCodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarGastoCompra")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' The message appears after a successful rollback, or when the rollback failed and the
            ' transaction has no connection. Otherwise the inner Return skips it.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numCodigo As String, ByVal descripcion As String, ByVal CodUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarGastoCompra")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM GASTOCOMPRA " & _
                  "WHERE CODGASTO = " & codigo & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Gasto de Compra", numCodigo, descripcion, 0, 0, 1, CodUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarGastoCompra")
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

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Although named codigo, the argument is compared with CODEMPRESA, so the result holds
        ' every key of that company.
        sql = "SELECT CODGASTO FROM GASTOCOMPRA WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are passed on to the caller.
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' When no rows match, the returned table simply has no rows.
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM removes trailing spaces from the stored values before they reach the caller.
        sql = "SELECT RTRIM(NUMGASTO) AS NUMGASTO, RTRIM(DESGASTO) AS DESGASTO " & _
              "FROM GASTOCOMPRA " & _
              "WHERE CODGASTO = " & codigo & ""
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
        Return dtDescripcion
    End Function

End Class
