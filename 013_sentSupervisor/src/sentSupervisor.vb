' Keeps the sales supervisor table, which has a generated numeric key, and fills lookup tables for
' screens. Each method opens the shared connection through ser before it uses it and closes it in
' Finally. Insertar, Modificar and Eliminar run their statement and the auditoria.InsertarTabla
' call in one transaction, so the change and its audit row are committed together or rolled back
' together. The read methods refill DataTable fields that are kept on the instance and return
' those same objects each time.
Imports System.Data.SqlClient
Imports Funcion.Funcion
Imports SentAuditoria.Auditoria
Imports BD.ABD
Public Class sentSupervisor

#Region "OBJETOS PRIVADOS"

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    ''' <summary>
    ''' One connection and one command are created in the constructor and reused by every method, so
    ''' calls on one instance must not overlap.
    ''' </summary>
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Overwritten by each write method, and points only at the transaction of the latest call.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' These tables live as long as the instance; each read call clears their rows and refills
    ''' them, so a reference from an earlier call sees the new rows.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtZona As New DataTable("ZONA")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

#End Region

#Region "CONSTRUCTOR"

    Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub
#End Region

#Region "FUNCION AGREGAR"

    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal CodZona As Long, ByVal telefono As String, ByVal celular As String, ByVal CodSucursal As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal maximo As String, ByVal minimo As String) As Boolean
        ser.Abrir(sqlc)
        ' The name given here is the one passed to Rollback in the Catch block.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSupervisor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new key is MAX(CODSUPERVISOR)+1 read under UPDLOCK and HOLDLOCK, so a concurrent
            ' insert waits until this transaction ends and cannot take the same number. If the
            ' maximum is 7 the new row gets 8, and an empty table gives ISNULL(NULL,0)+1 = 1.
            sql = "DECLARE @CODIGO AS NUMERIC(18)" & _
                " SET @CODIGO = (SELECT ISNULL(MAX(CODSUPERVISOR), 0) + 1 FROM SUPERVISORVENTA WITH (UPDLOCK, HOLDLOCK))" & _
          " INSERT INTO SUPERVISORVENTA(CODSUPERVISOR, NUMSUPERVISOR, DESCRIPCION, " & _
          " TELEFONO, CELULAR, CODSUCURSAL, CODZONA, CODUSUARIO, CODEMPRESA,MAXIMO,MINIMO, FECGRA)" & _
          " VALUES(@CODIGO, @NUMSUPERVISOR, @DESCRIPCION, @TELEFONO,  @CELULAR, " & _
          "" & CodSucursal & ", " & CodZona & ", " & codUsuario & ", " & codEmpresa & ",@MAXIMO,@MINIMO, GETDATE())"
            cmd.Parameters.Clear()
            ' If(x, "") turns Nothing into an empty string, so a null argument is stored as '' and
            ' is not passed to SQL Server as a null value.
            cmd.Parameters.AddWithValue("@NUMSUPERVISOR", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@MAXIMO", If(maximo, ""))
            cmd.Parameters.AddWithValue("@MINIMO", If(minimo, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' The parameters are cleared before the same command, still bound to the transaction,
            ' goes to the audit call, so the audit starts without the @-parameters added above.
            cmd.Parameters.Clear()
            ' The three flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar. The audit
            ' row uses the caller's codigo string, not the generated key.
            auditoria.InsertarTabla("Supervisor", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            ' The commit comes only after the audit call, so if the audit fails the inserted row
            ' is rolled back too.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Whether Rollback works or throws, the method returns False. The nested handler only
            ' stops a rollback error from reaching the caller.
            Try
                myTrans.Rollback("InsertarSupervisor")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after every Return above, so the connection is closed on success and on
            ' failure.
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "FUNCION MODIFICAR"

    ''' <summary>
    ''' codigo is the numeric key matched by WHERE, and numcodigo is the visible number written only
    ''' to the audit row.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal CodZona As Long, ByVal telefono As String, ByVal celular As String, ByVal CodSucursal As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal maximo As String, ByVal minimo As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarSupervisor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE SUPERVISORVENTA SET DESCRIPCION = @DESCRIPCION, CODUSUARIO = " & codUsuario & "" & _
                  ", CODZONA = " & CodZona & ", TELEFONO = @TELEFONO, CELULAR = @CELULAR" & _
                  ", CODSUCURSAL = " & CodSucursal & "" & _
                  ", MAXIMO = @MAXIMO" & _
                  ",MINIMO = @MINIMO" & _
                  ",FECGRA = GETDATE()" & _
                  " WHERE CODSUPERVISOR = " & codigo & ""
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@MAXIMO", If(maximo, ""))
            cmd.Parameters.AddWithValue("@MINIMO", If(minimo, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' The audit call runs even when WHERE matched no row, so an update of a missing key
            ' still commits and returns True.
            auditoria.InsertarTabla("Supervisor", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarSupervisor")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            ' Unlike Insertar and Eliminar, this method shows the full exception to the user
            ' before it returns False.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "FUNCION ELIMINAR"

    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSupervisor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Deletes by the numeric key. numcodigo and descripcion are used only for the audit
            ' row.
            sql = "DELETE FROM SUPERVISORVENTA WHERE CODSUPERVISOR = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Supervisor", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarSupervisor")
            Catch ex2 As Exception
                If Not (myTrans.Connection Is Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

#End Region

#Region "LLENAR COMBO DE ZONA"

    Public Function Zona(ByVal codEmpresa As Long) As DataTable
        dtZona.Rows.Clear()
        ser.Abrir(sqlc)
            sql = ""
            ' Each zone label is built as zone / country / department / city. The inner joins
            ' leave out any zone that has no matching city, department or country.
            sql = "SELECT (RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)) AS DESCRIPCION," & _
                  " Z.CODZONA AS CODIGO" & _
                  " FROM ZONA Z" & _
                  " INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD" & _
                  " INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO " & _
                  " INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS" & _
                  " WHERE Z.CODEMPRESA = " & codEmpresa & "" & _
                  " ORDER BY Z.DESZONA"
        ' If the query fails, the error is passed on to the caller.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtZona)

        Catch e As Exception
            ' Throw with no argument passes the original exception and stack trace up after
            ' Finally closes the connection.
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtZona
    End Function

#End Region

#Region "RECORRER EL DATAGRID FILTRADOR POR CODIGO"

    ''' <summary>
    ''' Despite its name, codigo is a company code, and the result is every supervisor key of that
    ''' company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODSUPERVISOR" & _
              " FROM SUPERVISORVENTA" & _
              " WHERE CODEMPRESA = " & codigo & ""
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

#End Region

#Region "FUNCION DATASET LLENAR CAMPOS DE TEXTBOX"

    ''' <summary>
    ''' The left joins keep a supervisor that has no branch or zone. For such a row the ISNULL
    ''' defaults give 0 for the codes and '' for the text columns.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = " SELECT RTRIM(S.NUMSUPERVISOR)AS NUMSUPERVISOR, RTRIM(S.DESCRIPCION)AS DESSUPERVISOR, " & _
              " RTRIM(S.TELEFONO)AS TELEFONO, RTRIM(S.CELULAR)AS CELULAR, " & _
              " ISNULL(S.CODZONA,0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA),'') AS NUMZONA, " & _
              " ISNULL(RTRIM(Z.DESZONA),'') AS DESZONA, " & _
              " ISNULL(SU.CODSUCURSAL,0) AS CODSUCURSAL, " & _
              " ISNULL(RTRIM(SU.NUMSUCURSAL),'')  AS NUMSUCURSAL, " & _
              " ISNULL(RTRIM(SU.DESSUCURSAL),'') AS DESSUCURSAL, " & _
              " ISNULL(MAXIMO,0) AS MAXIMO, " & _
              " ISNULL(MINIMO,0) AS MINIMO " & _
              " FROM SUPERVISORVENTA S " & _
              " LEFT OUTER JOIN SUCURSAL SU ON S.CODSUCURSAL = SU.CODSUCURSAL " & _
              " LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA " & _
              " WHERE CODSUPERVISOR =    " & codigo & "  "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            ' The error is shown and then swallowed, so on failure the caller gets an empty table,
            ' not an exception.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
#End Region


End Class
