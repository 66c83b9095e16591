' Maintains rows of the PAIS table and their audit trail. Insertar, Modificar and Eliminar each
' open the shared connection, start a named transaction, run one statement and an audit call
' through the same command, then commit, returning False on any failure. The two lookup methods
' fill reusable DataTables. One connection, command, transaction and adapter are kept as fields
' and reused by every method, so calls on one instance must not overlap.
Imports System
Imports Funcion
Imports SentAuditoria
Imports System.Data.SqlClient

Public Class Pais

#Region "Variables"
    Dim funcion As New Funcion.Funcion
    Dim auditoria As New SentAuditoria.Auditoria

    Dim ser As New BD.ABD()
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String

    ''' <summary>
    ''' These tables are cleared and refilled on each lookup, and the same instance is returned. A
    ''' table a caller got earlier changes on the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")

    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
#End Region


    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection

    End Sub

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        ' BeginTransaction needs an open connection, so ser.Abrir must leave sqlc open. The name
        ' given here is the one passed to Rollback below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarPais")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new key is the current maximum plus one: an empty table gives 1, and a maximum
            ' of 7 gives 8. UPDLOCK and HOLDLOCK keep the read lock until the transaction ends.
            sql = "DECLARE @CODIGO AS NUMERIC(18) " & _
                "SET @CODIGO = (SELECT ISNULL(MAX(CODPAIS), 0) + 1 FROM PAIS WITH (UPDLOCK, HOLDLOCK)) " & _
                "INSERT INTO PAIS(CODPAIS, NUMPAIS, DESPAIS, CODUSUARIO, CODEMPRESA, FECGRA) " & _
                "VALUES(@CODIGO, @NUMPAIS, @DESPAIS, " & codUsuario & ", " & codEmpresa & ", GETDATE() )"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' Nothing becomes an empty string, so each parameter always carries a value.
            cmd.Parameters.AddWithValue("@NUMPAIS", If(codigo, String.Empty))
            cmd.Parameters.AddWithValue("@DESPAIS", If(descripcion, String.Empty))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before cmd, still bound to myTrans, goes to the audit call.
            ' Any audit write made through it belongs to this transaction.
            cmd.Parameters.Clear()

            ' The 1 in the first of the three optional flag positions marks an insert. Modificar
            ' uses the second position and Eliminar the third.
            auditoria.InsertarTabla("Pais", codigo, descripcion, 1, , , codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Whether or not the rollback itself throws, the method returns False and the
            ' exception is not passed on.
            Try
                myTrans.Rollback("InsertarPais")
            Catch exc As Exception

                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarPais")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only DESPAIS, CODUSUARIO and FECGRA change. numcodigo and codEmpresa are used only
            ' for the audit entry.
            sql = "UPDATE PAIS SET DESPAIS = @DESPAIS, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() " & _
                  "WHERE CODPAIS = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESPAIS", If(descripcion, String.Empty))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Pais", numcodigo, descripcion, , 1, , codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPais")
            Catch exc As Exception

                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try

            ' Of the three write methods, only this one shows the exception text to the user
            ' before returning False.
            MsgBox(ex.ToString)

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarPais")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' If no row has this CODPAIS, zero rows are affected, yet the audit entry is still
            ' written and True is returned.
            sql = "DELETE FROM PAIS WHERE CODPAIS = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Pais", numcodigo, descripcion, , , 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPais")
            Catch exc As Exception

                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' The argument is matched against CODEMPRESA, so this returns every CODPAIS belonging to one
    ''' company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODPAIS FROM PAIS WHERE CODEMPRESA = " & codigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' A failure is passed on to the caller.
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Here the argument is matched against CODPAIS. RTRIM strips trailing spaces from the returned
    ''' code and description.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT RTRIM(NUMPAIS) AS NUMPAIS, RTRIM(DESPAIS) AS DESPAIS FROM PAIS WHERE CODPAIS = " & codigo & ""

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
