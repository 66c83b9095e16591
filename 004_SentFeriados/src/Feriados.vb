' Keeps the FERIADOSCUENTACORRIENTE table of holiday dates and reasons and reads it back. Each
' write method opens the connection through ser and starts a named transaction. It runs one
' statement, then hands the same command to auditoria.InsertarTabla, so the audit row commits or
' rolls back with the change. The connection is closed in Finally. The connection, command,
' transaction, SQL text and result tables are fields shared by every method, so overlapping calls
' on one instance would share them.
Imports Funcion
Imports System.Data.SqlClient
Public Class Feriados
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria

    Dim ser As New BD.ABD

    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' The read methods refill and return these tables instead of making new ones.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtHijo As New DataTable("HIJO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    Public Function Insertar(ByVal Fecha As String, ByVal motivo As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim terminado As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarFeriados")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new code is MAX+1, read under UPDLOCK and HOLDLOCK inside the transaction, so a
            ' concurrent insert waits until commit. For example, a current max of 41 gives 42, and
            ' an empty table gives ISNULL 0 + 1 = 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFERIADO), 0) + 1 FROM FERIADOSCUENTACORRIENTE WITH (UPDLOCK, HOLDLOCK)) INSERT INTO FERIADOSCUENTACORRIENTE(CODFERIADO, FECHA, FECGRA,CODUSUARIO,CODEMPRESA,DESFERIADO) VALUES(@CODIGO, @FECHA, GETDATE(), " & CStr(codUsuario) & ", " & CStr(codEmpresa) & ", @MOTIVO)"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing date or reason is sent as an empty string, and SQL Server does the
            ' conversion of the date text.
            cmd.Parameters.AddWithValue("@FECHA", If(Fecha, ""))
            cmd.Parameters.AddWithValue("@MOTIVO", If(motivo, ""))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared so the audit call receives the command, still bound to this
            ' transaction, with no parameters left over.
            cmd.Parameters.Clear()
            ' The numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar, which
            ' tells the audit the kind of change.
            auditoria.InsertarTabla("Feriados", CStr(Fecha), CStr(motivo), 1, 0, 0, CLng(codUsuario), CLng(codEmpresa), cmd)
            myTrans.Commit()
            terminado = True

        Catch ex As Exception
            Try
                ' The rollback targets the name given to BeginTransaction. If the rollback itself
                ' throws, the method still returns False.
                myTrans.Rollback("InsertarFeriados")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    terminado = False
                End If
            End Try
            terminado = False
        Finally
            ' Runs on success and failure alike, so the connection opened at the top is always
            ' handed back to ser.
            ser.Cerrar(sqlc)
        End Try
        Return terminado
    End Function

    Public Function Modificar(ByVal Fecha As String, ByVal Motivo As String, ByVal Codigo As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim terminado As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarFeriados")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only date, user, reason and timestamp change, and codEmpresa only reaches the audit.
            ' If no row has this code, zero rows change and the method still returns True.
            sql = "UPDATE FERIADOSCUENTACORRIENTE SET FECHA = @FECHA, CODUSUARIO = " & CStr(codUsuario) & ", DESFERIADO = @MOTIVO, FECGRA = GETDATE() " & _
                  "WHERE CODFERIADO = " & Codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHA", If(Fecha, ""))
            cmd.Parameters.AddWithValue("@MOTIVO", If(Motivo, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Feriados", CStr(Fecha), CStr(Motivo), 0, 1, 0, CLng(codUsuario), CLng(codEmpresa), cmd)
            myTrans.Commit()
            terminado = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarFeriados")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    terminado = False
                End If
            End Try
            ' Only Modificar shows the exception text in a message box before returning False.
            MsgBox(ex.ToString)
            terminado = False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return terminado
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal fecha As String, ByVal motivo As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Dim terminado As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarFeriados")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The audit records the date and reason passed by the caller, not the values read from
            ' the deleted row.
            sql = "DELETE FROM FERIADOSCUENTACORRIENTE WHERE CODFERIADO = " & CStr(codigo) & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Feriados", CStr(fecha), CStr(motivo), 0, 0, 1, CLng(codUsuario), CLng(codEmpresa), cmd)
            myTrans.Commit()
            terminado = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFeriados")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    terminado = False
                End If
            End Try
            terminado = False
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return terminado
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' The same table instance comes back on every call, so earlier results are overwritten.
        ' Errors are passed on to the caller.
        dtCodigo.Rows.Clear()

        ser.Abrir(sqlc)
        sql = ""
        ' The argument is matched against CODEMPRESA, so the result holds every holiday code of
        ' that company.
        sql = "SELECT CODFERIADO AS CODIGO FROM FERIADOSCUENTACORRIENTE WHERE CODEMPRESA = " & CStr(codigo) & " "

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' The connection is already open, so Fill leaves it open and the Finally block closes
            ' it.
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        ' Same reuse as dtCodigo: the returned table is overwritten by the next call.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' CONVERT style 103 returns the date as ten characters of day/month/year text, not as a
        ' date value.
        sql = "SELECT CONVERT(VARCHAR(10),FECHA,103) AS FECHA,DESFERIADO AS MOTIVO FROM FERIADOSCUENTACORRIENTE WHERE CODFERIADO = " & CStr(codigo) & " "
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
