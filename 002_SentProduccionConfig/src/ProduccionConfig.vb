' Production configurations are kept in one table, each row linking three product codes (pollito,
' pollo and subproducto) to a user and a company. Insertar, Modificar and Eliminar each open the
' connection through ser, run one statement and then the audit write inside one named transaction,
' commit, and close the connection in Finally. The two read functions refill DataTables held by
' the instance, so every call hands back the same table object with new rows. The command,
' connection and transaction are fields shared by all methods, so one call must end before the
' next begins.
Imports BD.ABD
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports System.Data.SqlClient
Imports System.Data
Public Class ProduccionConfig

    Dim ser As New BD.ABD

    Dim sentAuditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' Each method sets cmd.Connection and cmd.Transaction again before use, because these objects
    ''' carry over from the previous call.
    ''' </summary>
    Dim cmd As New SqlCommand
    Dim sqlc As New SqlConnection
    Dim myTrans As SqlTransaction
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter

    Dim sql As String

    ''' <summary>
    ''' Both tables live as long as the instance; the read methods clear and refill them, so a table
    ''' the caller already holds is emptied by the next call.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtCargarCiudad As DataTable
    Dim CodVentasConfig As String

    Public Function Insertar(ByVal codPollito As Long, ByVal codPollo As Long, ByVal codSubProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The audit call later receives cmd with its Connection and Transaction already set to
        ' this transaction.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            ' The new key is one more than the highest, read with an update lock: 41 gives 42.
            cmd.CommandText = "SELECT ISNULL(MAX(CODCONFIGURACION),0) FROM PRODUCCIONCONFIG WITH (UPDLOCK, HOLDLOCK)"
            ' ISNULL turns the MAX of an empty table into 0, so the first configuration gets key
            ' 1.
            Dim codConfig As Long = CLng(cmd.ExecuteScalar()) + 1
            sql = ""
            sql = "INSERT INTO PRODUCCIONCONFIG(CODCONFIGURACION, CODUSUARIO, CODEMPRESA, CODPOLLITO, CODPOLLO, CODSUBPRODUCTO, FECGRA) " & _
                   "VALUES (" & codConfig & ", " & codUsuario & ", " & codEmpresa & ", " & codPollito & ", " & codPollo & ",  " & codSubProducto & ",  GETDATE())"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' The three flags 1,0,0 mark an insert; Modificar passes 0,1,0 and Eliminar 0,0,1.
            sentAuditoria.InsertarTabla("PRODUCCIONCONFIG", codConfig, "codpollito: " & codPollito & " cod polllo: " & codPollo & " cod sub producto: " & codSubProducto, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As System.Exception
            Try
                ' Rollback targets the transaction by the name given to BeginTransaction.
                myTrans.Rollback("InsertarProduccionConfig")
            Catch ex2 As SqlException
                ' If the rollback fails while the transaction still has a connection, False is
                ' returned without the message box; otherwise control falls through to show it.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on every path, including after a successful commit.
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codConfig As Long, ByVal codPollito As Long, ByVal codPollo As Long, ByVal codSubProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE PRODUCCIONCONFIG SET CODPOLLITO = " & codPollito & ", CODPOLLO = " & codPollo & ", CODSUBPRODUCTO = " & codSubProducto & _
                  ",  CODUSUARIO = " & codUsuario & ", CODEMPRESA = " & codEmpresa & ", FECGRA = GETDATE() WHERE CODCONFIGURACION = " & codConfig
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sentAuditoria.InsertarTabla("PRODUCCIONCONFIG", codConfig, "codpollito: " & codPollito & " cod polllo: " & codPollo & " cod sub producto: " & codSubProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As System.Exception
            ' Unlike Insertar, the message is shown before the rollback is attempted.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarProduccionConfig")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codConfig As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProduccionConfig")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRODUCCIONCONFIG WHERE CODCONFIGURACION = @CODCONFIGURACION "
            cmd.CommandText = sql
            ' Clearing before and after keeps this parameter off later commands that reuse cmd,
            ' such as the audit call and the read methods.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CODCONFIGURACION", codConfig)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            sentAuditoria.InsertarTabla("PRODUCCIONCONFIG", codConfig, "EliminarProduccionConfig", 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As System.Exception
            ' Failures here return False with no message box.
            Try
                myTrans.Rollback("EliminarProduccionConfig")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codEmpresa As Long) As DataTable
        ' Clearing first stops rows from an earlier company from staying in the table.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODCONFIGURACION FROM PRODUCCIONCONFIG WHERE CODEMPRESA = " & codEmpresa & " ORDER BY CODCONFIGURACION"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are shown in a message box, and the caller gets whatever rows were loaded,
            ' possibly none.
            da.Fill(dtCodigo)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codConfig As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' PRODUCTOS is joined three times, once for each role; because the joins are inner, a
        ' configuration whose product code has no matching PRODUCTOS row returns no row at all.
        sql = "SELECT PB.CODPRODUCTO AS CODPOLLITO, RTRIM(PB.CODIGOBARRA) AS NUMPOLLITO, RTRIM(PB.DESPRODUCTO) AS DESPOLLITO, PP.CODPRODUCTO AS CODPOLLO, RTRIM(PP.CODIGOBARRA) AS NUMPOLLO, RTRIM(PP.DESPRODUCTO) AS DESPOLLO, PSP.CODPRODUCTO AS CODSUBPRODUCTO, " & _
                "RTRIM(PSP.CODIGOBARRA) AS NUMCODSUBPRODUCTO,  RTRIM(PSP.DESPRODUCTO) AS DESCODSUBPRODUCTO FROM PRODUCCIONCONFIG PC INNER JOIN PRODUCTOS PB ON PB.CODPRODUCTO = PC.CODPOLLITO INNER JOIN PRODUCTOS PP ON PP.CODPRODUCTO = PC.CODPOLLO INNER JOIN PRODUCTOS PSP ON " & _
                "PSP.CODPRODUCTO = PC.CODSUBPRODUCTO  WHERE PC.CODCONFIGURACION = " & codConfig

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

End Class
