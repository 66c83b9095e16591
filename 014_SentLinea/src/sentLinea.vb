' Keeps the LINEA table up to date and reads from it. Insert, update and delete each open the
' shared connection, start a named transaction and run their statement on the shared command. Each
' then passes that command to the audit writer, so the change and its audit row commit or roll
' back together. Two read methods fill reusable DataTables. Every method closes the connection in
' its Finally block.
Imports System.Data
Imports System.Data.SqlClient
Public Class sentLinea

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String

    ''' <summary>
    ''' Each read call clears this table and refills it, then returns the same instance, so a later
    ''' call also changes a table a caller still holds.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")

    Private dr As SqlDataReader
    Private da As SqlDataAdapter


    ''' <summary>
    ''' Returns True only after commit, and False after a rollback on any error. The new CODLINEA is
    ''' MAX+1 in the same batch: an empty table gives ISNULL 0 → 1, and a max of 7 gives 8. UPDLOCK
    ''' and HOLDLOCK keep that range locked until the transaction ends.
    ''' </summary>
    Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal producto2 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarLinea")

        cmd.Connection = sqlc
        ' A command on a connection with an open local transaction must be given that transaction,
        ' or executing it throws.
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODLINEA), 0) + 1 FROM LINEA WITH (UPDLOCK, HOLDLOCK)) " & _
                    "INSERT INTO LINEA(CODLINEA, NUMLINEA, DESLINEA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMLINEA, @DESLINEA, " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing is sent as an empty string, because a parameter whose value is Nothing is
            ' treated as not supplied.
            cmd.Parameters.AddWithValue("@NUMLINEA", If(codigo, String.Empty))
            cmd.Parameters.AddWithValue("@DESLINEA", If(descripcion, String.Empty))
            cmd.ExecuteNonQuery()
            ' Clearing stops the audit statement, which runs on this same command and transaction,
            ' from carrying @NUMLINEA and @DESLINEA.
            cmd.Parameters.Clear()
            ' Flags 1,0,0 mark an insert.
            auditoria.InsertarTabla("" & producto2 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' A failing rollback, such as on a broken connection, is swallowed, and both paths
                ' return False.
                myTrans.Rollback("InsertarLinea")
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

    ''' <summary>
    ''' Only DESLINEA, CODUSUARIO and FECGRA change, matched on the internal CODLINEA. numcodigo is
    ''' used only for the audit row, which gets flags 0,1,0.
    ''' </summary>
    Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto2 As String, ByVal codUsuario As Long, ByVal codempresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE LINEA SET DESLINEA = @DESLINEA, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODLINEA = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESLINEA", If(descripcion, String.Empty))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("" & producto2 & "", numcodigo, descripcion, 0, 1, 0, codUsuario, codempresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarLinea")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Only this method shows the exception text before returning False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' If no row matches, zero rows are deleted without error, so the audit row (flags 0,0,1) is
    ''' still written and True is returned.
    ''' </summary>
    Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto2 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM LINEA WHERE CODLINEA = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("" & producto2 & "", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarLinea")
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

    ''' <summary>
    ''' codigo is the company code here. Lists the CODLINEA of every line of that company, and
    ''' rethrows errors after the connection is closed.
    ''' </summary>
    Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODLINEA FROM LINEA WHERE CODEMPRESA = " & codigo & ""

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

        Return dtCodigo
    End Function

    Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' Only rows are cleared; columns from the first Fill stay and are reused.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM removes trailing spaces. An unknown CODLINEA gives an empty table.
        sql = "SELECT RTRIM(NUMLINEA)AS NUMLINEA, RTRIM(DESLINEA)AS DESLINEA FROM LINEA WHERE CODLINEA = " & codigo & ""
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
