' Adds, changes and deletes RUBRO rows and reads them back. Each write calls ser.Abrir, begins a
' named ReadCommitted transaction and runs its SQL. It then hands the same command to
' auditoria.InsertarTabla and commits, so the audit call runs while that transaction is still
' open. Any exception rolls back and returns False. Connection, command and transaction are
' instance fields and every method ends with ser.Cerrar, so calls on one instance must not
' overlap.
Imports Funcion.Funcion

Public Class Rubro
    Dim objFuncion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Both tables live as long as the instance and are cleared and refilled on each lookup, so a
    ''' table returned earlier changes when that lookup runs again.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim cmd As New SqlClient.SqlCommand
    Dim sqlc As New SqlClient.SqlConnection
    Dim sql As String
    Dim dr As SqlClient.SqlDataReader
    Dim da As SqlClient.SqlDataAdapter
    Dim myTrans As SqlClient.SqlTransaction

#Region "INSERTAR"
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal producto3 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarRubro")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new code is the current maximum plus one, read under UPDLOCK and HOLDLOCK so the
            ' lock lasts until commit and concurrent inserts cannot take the same value; with a
            ' maximum of 7 the row gets 8, and an empty table gives 0 + 1 = 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODRUBRO), 0) + 1 FROM RUBRO WITH (UPDLOCK, HOLDLOCK)) INSERT INTO RUBRO(CODRUBRO, NUMRUBRO, DESRUBRO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMRUBRO, @DESRUBRO, " & codUsuario & ", " & codEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing code or description is stored as an empty string.
            cmd.Parameters.AddWithValue("@NUMRUBRO", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESRUBRO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            ' Parameters are dropped before the command is passed on for the audit record.
            cmd.Parameters.Clear()
            ' The flags 1, 0, 0 mark an insert; Modificar passes 0, 1, 0 and Eliminar 0, 0, 1.
            auditoria.InsertarTabla("" & producto3 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' If the rollback itself fails, both paths below still return False.
                myTrans.Rollback("InsertarRubro")
            Catch ex1 As Exception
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

#Region "MODIFICAR"
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto3 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarRubro")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only description, user and timestamp change; a code matching no row updates nothing
            ' yet still commits and returns True.
            sql = "UPDATE RUBRO SET DESRUBRO = @DESRUBRO, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODRUBRO = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESRUBRO", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("" & producto3 & "", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarRubro")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike insert and delete, this path shows the full exception text in a message box
            ' before returning False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
#End Region

#Region "ELIMINAR"
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal producto3 As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarRubro")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The delete matches on the numeric CODRUBRO, while the audit call gets the caller's
            ' numcodigo and description.
            sql = "DELETE FROM RUBRO WHERE CODRUBRO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("" & producto3 & " ", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarRubro")
            Catch ex1 As Exception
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

#Region "RECORRER CODIGO"
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The parameter is compared with CODEMPRESA, so this returns every rubro code of that
        ' company.
        sql = "SELECT CODRUBRO FROM RUBRO WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            ' If the query fails, the error is passed on to the caller.
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function
#End Region

#Region "RECORRER DESCRIPCION"
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM strips trailing padding from the stored values; a code with no row returns an
        ' empty table.
        sql = "SELECT RTRIM(NUMRUBRO) AS NUMRUBRO, RTRIM(DESRUBRO) AS DESRUBRO FROM RUBRO WHERE CODRUBRO = " & codigo & ""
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

End Class
