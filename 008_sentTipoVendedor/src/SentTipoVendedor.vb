' Adds, changes and deletes seller-type rows in TIPOVENDEDOR and reads them back, writing an audit
' entry for each change. Each write method opens the shared connection and starts a named
' transaction. It points the shared command at that transaction, runs its SQL, and then passes the
' same command, still carrying the transaction, to the audit call before committing. Any exception
' triggers a rollback and a False result, and the connection is closed in Finally on every path.
' The two read methods clear and refill tables kept at class level and return them.
Imports System.Data.SqlClient

Public Class SentTipoVendedor

#Region "Variables"

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    '-- Variables para la Sentendia Sql de la conexion --'
    Private sqlc As New System.Data.SqlClient.SqlConnection 'Establece la conexion de la BD 
    ''' <summary>
    ''' One command object serves every method, so each method sets its connection, text and
    ''' parameters again before use.
    ''' </summary>
    Private cmd As New System.Data.SqlClient.SqlCommand 'Establece la comparacion de la conexion 
    Private myTrans As System.Data.SqlClient.SqlTransaction 'Establece la transaccion de la conexion SQl
    Private sql As String 'Variable de Sentendia Sql

    ''' <summary>
    ''' Both tables live as long as the instance, and each read clears and refills the same object,
    ''' so a table returned earlier shows the newest results.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As System.Data.SqlClient.SqlDataReader
    Private da As System.Data.SqlClient.SqlDataAdapter

#End Region

#Region "Insertar Clase"

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codUsuario As Long, _
                          ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "InsertarTipoVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            ' The new internal code is the current MAX plus one, read under UPDLOCK and HOLDLOCK,
            ' which keeps the range locked until commit so two concurrent inserts cannot compute
            ' the same number. On an empty table ISNULL yields 0 and the first code is 1; with a
            ' highest code of 7 the next is 8. The codigo argument is stored as NUMTIPOVENDEDOR,
            ' not as the key.
            sql = "" : sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODTIPOVENDEDOR), 0) + 1 FROM TIPOVENDEDOR WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO TIPOVENDEDOR(CODTIPOVENDEDOR, NUMTIPOVENDEDOR, DESTIPOVENDEDOR, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                  "VALUES(@CODIGO, @NUMTIPOVENDEDOR, @DESTIPOVENDEDOR, " & codUsuario & ", " & codEmpresa & ", GETDATE())"

            cmd.Parameters.Clear()
            ' A Nothing argument would leave the parameter without a value, so it is sent as an
            ' empty string instead.
            cmd.Parameters.AddWithValue("@NUMTIPOVENDEDOR", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESTIPOVENDEDOR", If(descripcion, ""))
            cmd.CommandText = sql : cmd.ExecuteNonQuery()
            ' Parameters are removed again so the audit call receives the command with none left
            ' over from the insert.
            cmd.Parameters.Clear()
            ' The flags 1, 0, 0 mark an insert here; Modificar passes 0, 1, 0 and Eliminar passes
            ' 0, 0, 1.
            auditoria.InsertarTabla("Tipo de Vendedor", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit() : Return True

        Catch ex As Exception
            ' Whether or not the rollback itself throws, the method ends by returning False.
            Try : myTrans.Rollback("InsertarTipoVendedor")
            Catch exp As Exception
                If myTrans.Connection IsNot Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

#Region "Modificar Clase"

    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, _
                           ByVal codUsuario As Long, ByVal codempresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "ModificarTipoVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Only the description, user and timestamp change; numcodigo and codempresa are passed
            ' only to the audit entry.
            sql = "" : sql = "UPDATE TIPOVENDEDOR SET DESTIPOVENDEDOR = @DESTIPOVENDEDOR, " & _
            "CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODTIPOVENDEDOR = " & codigo & ""

            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESTIPOVENDEDOR", If(descripcion, ""))
            cmd.CommandText = sql : cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Tipo de Vendedor", numcodigo, descripcion, 0, 1, 0, codUsuario, codempresa, cmd)

            myTrans.Commit() : Return True

        Catch ex As Exception
            Try : myTrans.Rollback("ModificarTipoVendedor")
            Catch exp As Exception
                If myTrans.Connection IsNot Nothing Then Return False
            End Try
            ' Unlike the other write methods, this one shows the exception text to the user in a
            ' message box before returning False.
            MsgBox(ex.ToString) : Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

#End Region

#Region "Eliminar Clase"

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, _
                          ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(System.Data.IsolationLevel.ReadCommitted, "EliminarTipoVendedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' The row is removed by its internal code, while numcodigo and descripcion serve only
            ' the audit record.
            sql = "" : sql = "DELETE FROM TIPOVENDEDOR WHERE CODTIPOVENDEDOR = " & codigo & " "
            cmd.CommandText = sql : cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Tipo de Vendedor", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit() : Return True

        Catch ex As Exception
            Try : myTrans.Rollback("EliminarTipoVendedor")
            Catch exp As Exception
                If myTrans.Connection IsNot Nothing Then Return False
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function
#End Region

#Region "DataSet Recorrer Clase"

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable

        dtCodigo.Rows.Clear()

        ' Although the parameter is named codigo, it filters by company, so the result holds every
        ' internal code belonging to that company.
        ser.Abrir(sqlc) : sql = "" : sql = "SELECT CODTIPOVENDEDOR FROM TIPOVENDEDOR " & _
                                           "WHERE CODEMPRESA  = " & codigo & ""
        Try
            cmd.Connection = sqlc : cmd.CommandText = sql
            ' Errors are passed on to the caller.
            da = New SqlDataAdapter(cmd) : da.Fill(dtCodigo)

        Catch ex As Exception
            Throw
        Finally : ser.Cerrar(sqlc)
        End Try
        Return dtCodigo

    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable

        ' RTRIM strips trailing blanks from the stored values, so callers get the number and
        ' description without padding.
        dtDescripcion.Rows.Clear() : ser.Abrir(sqlc) : sql = "" : sql = "SELECT RTRIM(NUMTIPOVENDEDOR) AS NUMTIPOVENDEDOR, RTRIM(DESTIPOVENDEDOR) AS DESTIPOVENDEDOR FROM TIPOVENDEDOR " & _
                                           "WHERE CODTIPOVENDEDOR = " & codigo & ""
        Try
            cmd.Connection = sqlc : cmd.CommandText = sql
            da = New SqlDataAdapter(cmd) : da.Fill(dtDescripcion)

        Catch ex As Exception
            Throw
        Finally : ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion

    End Function

#End Region

End Class
