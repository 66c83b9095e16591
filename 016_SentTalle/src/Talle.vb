' Keeps the rows of the TALLE table for one company (CODEMPRESA). It inserts, updates or deletes a
' row by its NUMTALLE code, and it reads back either the code list or one description. Every
' method shares one connection, one command and the sql field, so calls on the same instance must
' not overlap. Each method opens the connection with ser.Abrir and closes it in Finally with
' ser.Cerrar. A write method starts a named transaction, runs its statement, writes an audit entry
' through the same command and commits. It returns True on commit; after any exception inside the
' Try it rolls back and returns False.
Imports System.Data.SqlClient

Public Class Talle

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    ''' <summary>
    ''' These are reused across calls, and every method sets Connection and CommandText again before
    ''' it runs.
    ''' </summary>
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' Both tables are returned by reference and refilled on later calls, so a result a caller
    ''' already holds changes with the next read.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    Public Function Insertar(ByVal codigo As String, _
        ByVal descripcion As String, _
        ByVal producto5 As String, _
        ByVal codUsuario As Long, _
        ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' Opening the connection and beginning the transaction happen before the Try, so a failure
        ' here reaches the caller as an exception instead of False.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarTalle")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "INSERT INTO TALLE(" & _
                  "NUMTALLE, " & _
                  "CODEMPRESA, " & _
                  "DESTALLE, " & _
                  "CODUSUARIO, " & _
                  "FECGRA) " & _
                  "VALUES(" & _
                  "@NUMTALLE, " & _
                  codEmpresa & ", " & _
                  "@DESTALLE, " & _
                  codUsuario & ", " & _
                  "GETDATE())"

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' If(codigo, "") turns Nothing into an empty string, so AddWithValue always gets a
            ' string value.
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESTALLE", If(descripcion, ""))
            cmd.ExecuteNonQuery()
            ' The parameters are cleared because the same cmd, still bound to myTrans, goes to
            ' auditoria.InsertarTabla. The audit statement therefore commits or rolls back
            ' together with the insert.
            cmd.Parameters.Clear()

            ' The three numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' The rollback uses the name given to BeginTransaction. If the rollback itself
                ' throws, the result is still False.
                myTrans.Rollback("InsertarTalle")
            Catch ex1 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codigo As String, _
        ByVal descripcion As String, _
        ByVal producto5 As String, _
        ByVal codUsuario As Long, _
        ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarTalle")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE TALLE " & _
                  "SET " & _
                  "DESTALLE = @DESTALLE, " & _
                  "CODUSUARIO = " & codUsuario & ", " & _
                  "FECGRA = GETDATE() WHERE NUMTALLE = @NUMTALLE AND CODEMPRESA = " & codEmpresa & " "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESTALLE", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, ""))
            ' The affected-row count is not checked, so a code that matches no row still leads to
            ' commit and True.
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarTalle")
            Catch ex1 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            ' Only Modificar shows the exception text in a message box before it returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As String, _
       ByVal descripcion As String, _
       ByVal producto5 As String, _
       ByVal codUsuario As Long, _
       ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarTalle")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The company code is passed here as a parameter. Insertar and Modificar concatenate
            ' it into the SQL text.
            sql = "DELETE FROM TALLE WHERE NUMTALLE = @NUMTALLE AND CODEMPRESA = @CODEMPRESA "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo, ""))
            cmd.Parameters.AddWithValue("@CODEMPRESA", codEmpresa)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("" & producto5 & "", codigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTalle")
            Catch ex1 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo_empresa As Long) As DataTable
        ' Clearing only the rows keeps the existing columns, and Fill then appends the new rows
        ' into them.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' RTRIM drops trailing spaces, so a stored 'S   ' comes back as 'S'.
        sql = "SELECT RTRIM(NUMTALLE) AS NUMTALLE FROM TALLE WHERE CODEMPRESA = " & codigo_empresa & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are passed on to the caller.
            da.Fill(dtCodigo)
        Catch ex As Exception
            ' Throw without an argument rethrows the original exception, and Finally still closes
            ' the connection.
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo_talle As String, ByVal codigo_empresa As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' If the code has no row in that company, the returned table is empty.
        sql = "SELECT RTRIM(DESTALLE) AS DESTALLE FROM TALLE WHERE NUMTALLE = @NUMTALLE AND CODEMPRESA = " & codigo_empresa & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMTALLE", If(codigo_talle, ""))
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
            cmd.Parameters.Clear()
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

End Class
