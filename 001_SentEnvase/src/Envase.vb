' Keeps the ENVASE table in step with an audit trail: Insertar, Modificar and Eliminar each run
' one statement and an audit record inside a single transaction, so both are kept or both are
' undone. The two read methods fill reused DataTables with one company's keys or one package's
' fields. All methods share one connection, one command, one transaction and one sql field held on
' the instance, so calls on the same instance must not overlap. Each method calls ser.Abrir first
' and ser.Cerrar in its Finally block.
Imports System.Data.SqlClient
Imports SentAuditoria.Auditoria

Public Class Envase
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' The connection, command and transaction below are reused by every method rather than created
    ''' per call.
    ''' </summary>
    Dim sqlc As SqlConnection

    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' Each named table is cleared and refilled by its read method rather than replaced.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")

    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal peso As String, ByVal controlarPeso As Integer, ByVal controlarStock As Integer, _
                             ByVal codUsuario As Int64, ByVal codEmpresa As Int64) As Boolean
        ser.Abrir(sqlc)

        ' BeginTransaction needs an open connection, so ser.Abrir must come first. The transaction
        ' is named so the Rollback call below can refer to it by that name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarEnvase")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new key is the current maximum plus one, read under UPDLOCK and HOLDLOCK so
            ' another inserting transaction waits on that read. For example, a highest CODENVASE
            ' of 41 gives 42, and an empty table gives ISNULL(NULL, 0) + 1 = 1. The codigo
            ' argument is stored in NUMENVASE, not used as the key.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODENVASE), 0) + 1 FROM ENVASE WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO ENVASE(CODENVASE, NUMENVASE, DESENVASE, CODUSUARIO, CODEMPRESA, FECGRA, PESO, CONTROLARPESO, CONTROLARSTOCK) VALUES(@CODIGO, @NUMENVASE, " & _
                  "@DESENVASE, " & codUsuario & ", " & codEmpresa & ", GETDATE(), @PESO, " & controlarPeso & ", " & controlarStock & ")"

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is replaced by an empty string so each parameter carries a value.
            cmd.Parameters.AddWithValue("@NUMENVASE", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESENVASE", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PESO", If(peso, ""))
            cmd.ExecuteNonQuery()
            ' Clearing here hands the audit call a command with no leftover parameters but still
            ' bound to the open transaction.
            cmd.Parameters.Clear()


            ' Passing cmd puts the audit row in the same transaction, so a failed audit insert
            ' rolls back the new package too.
            auditoria.InsertarTabla("Envase", codigo, descripcion, modInsertar, modNoModificar, modNoEliminar, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' A failed rollback is swallowed, and both branches below return False, so callers see
            ' only the Boolean result.
            Try
                myTrans.Rollback("InsertarEnvase")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' The codigo argument selects the row by CODENVASE. The numCodigo argument only feeds the
    ''' audit record, and CODEMPRESA is left unchanged.
    ''' </summary>
    Public Function Modificar(ByVal codigo As String, ByVal numCodigo As String, ByVal descripcion As String, ByVal peso As String, ByVal controlarPeso As Integer, ByVal controlarstock As Integer, _
                              ByVal codUsuario As Int64, ByVal codEmpresa As Int64) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarEnvase")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE ENVASE SET DESENVASE = @DESENVASE, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), PESO = @PESO, CONTROLARPESO = " & controlarPeso & ", " & _
                  "CONTROLARSTOCK = " & controlarstock & " WHERE CODENVASE = @CODENVASE"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESENVASE", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PESO", If(peso, ""))
            cmd.Parameters.AddWithValue("@CODENVASE", If(codigo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Envase", numCodigo, descripcion, modNoInsertar, modModificar, modNoEliminar, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarEnvase")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            ' Unlike Insertar and Eliminar, this method shows the full exception text before
            ' returning False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Here the key is numeric and written straight into the statement text, so no parameters are
    ''' added.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Int64, ByVal numCodigo As String, ByVal descripcion As String, ByVal CodUsuario As Int64, ByVal codEmpresa As Int64) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarEnvase")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM ENVASE WHERE CODENVASE = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Envase", numCodigo, descripcion, modNoInsertar, modNoModificar, modEliminar, CodUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarEnvase")
            Catch
                If Not myTrans.Connection Is Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' The argument is matched against CODEMPRESA, so the result lists every package key for that
    ''' company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Int64) As DataTable
        ' The same DataTable instance is cleared and returned on every call, so earlier references
        ' see the new rows. Errors are passed on to the caller.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT CODENVASE FROM ENVASE WHERE CODEMPRESA = " & codigo & ""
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
        Return dtCodigo
    End Function
    Public Function DsRecorrerDescripcion(ByVal codigo As Int64) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' RTRIM drops trailing spaces from the code and description. The result holds at most the
        ' rows matching one CODENVASE.
        sql = "SELECT RTRIM(NUMENVASE) AS NUMENVASE, RTRIM(DESENVASE) AS DESENVASE, PESO, CONTROLARPESO, CONTROLARSTOCK " & _
              "FROM ENVASE WHERE CODENVASE = " & codigo & ""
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
        ' Like dtCodigo, this same instance is cleared on each call, and any error reaches the
        ' caller.
        Return dtDescripcion
    End Function

End Class
