' Maintains rows of the PC table, keyed by IP within a company and branch, and reads them back as
' DataTables. All five public methods share one connection and one command held in fields, open
' the connection through ser.Abrir and close it through ser.Cerrar in a Finally block. Insertar,
' Eliminar and Modificar each run one statement inside a named ReadCommitted transaction. They
' return True after Commit and False after any failure. The two read methods refill class-level
' tables and return those same instances, so a later call replaces what earlier callers received.
Imports Funcion.Funcion
Imports BD.ABD
Imports System.Data.SqlClient
Imports System.Data.SqlClient.SqlDataReader
Imports System.Data.DataRow
Public Class RangoComprobante
    Dim funcion As New Funcion.Funcion
    Dim ser As New BD.ABD
    ''' <summary>
    ''' Shared by every method, so the calls are not reentrant: a second call would re-point cmd
    ''' while the first is still using it.
    ''' </summary>
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    Dim sql As String
    ''' <summary>
    ''' Kept between calls; Rows.Clear empties the rows but keeps the columns created by the first
    ''' Fill, and later fills map onto them.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    Dim ds As DataSet
    Dim dt As New DataTable
    ''' <summary>
    ''' No connection string is set here; ser.Abrir is given sqlc and opens it before any command
    ''' runs.
    ''' </summary>
    Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection

    End Sub


    Public Function Insertar(ByVal Codigo_Ip As String, ByVal Descripcion_Pc As String, ByVal Nombre_Pc As String, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long, ByVal Codigo_Sucursal As Long) As Boolean
        ser.Abrir(sqlc)
        ' Inicio de Transaccion.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPc")
        ' Asignando Objeto Comando a Conexión y Transacción.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Numeric ids are concatenated as text, so a company of 5 gives "VALUES (5, ..."; the
            ' date comes from the server's GETDATE, not the client clock.
            sql = "INSERT INTO PC(CODUSUARIO, CODEMPRESA,CODSUCURSAL, IP, NOMBRE, DESCRIPCION, " & _
            "FECGRA) VALUES (" & Codigo_De_Usuario & ", " & Codigo_De_Empresa & ", " & Codigo_Sucursal & ", @IP, @NOMBRE, @DESCRIPCION, " & _
            "GETDATE())"

            ' Required because cmd is reused: otherwise @IP from an earlier call would stay in the
            ' collection and be added a second time.
            cmd.Parameters.Clear()
            ' Nothing becomes an empty string, so the column gets '' rather than a parameter with
            ' no value.
            cmd.Parameters.AddWithValue("@IP", If(Codigo_Ip, ""))
            cmd.Parameters.AddWithValue("@NOMBRE", If(Nombre_Pc, ""))
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(Descripcion_Pc, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch excep As Exception
            ' Intentamos Retroceder.
            Try
                ' Uses the same name given to BeginTransaction. Whether rollback succeeds or
                ' throws a SqlException, the method ends with False.
                myTrans.Rollback("InsertarPc")
            Catch excepSQL As SqlException
                ' Lo siguiente es por si falla la conexión al servidor o se interrumpe la transaccion. 
                ' Chequeamos si mTransaction es Nothing
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function Eliminar(ByVal Codigo_De_Pc As String, ByVal codSucursal As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' Inicio de Transaccion.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPc")
        'Asignando Objeto Comando a Conexión y Transacción.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Matches on IP, branch and company together; zero matching rows is not an error, so
            ' True is still returned.
            sql = "DELETE FROM PC WHERE IP = @IP AND CODSUCURSAL = " & codSucursal & _
                    " AND CODEMPRESA = " & codEmpresa & " "
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch exep As Exception
            ' Intentamos Retroceder.
            Try
                myTrans.Rollback("EliminarPc")
            Catch excepSQL As SqlException
                '   Chequeamos si mTransaccion es Nothing
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function Modificar(ByVal Codigo_De_Pc As String, ByVal Nombre_De_Pc As String, ByVal Descripcion_De_Pc As String, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long, ByVal Codigo_Sucursal As Long) As Boolean
        ser.Abrir(sqlc)
        '  Inicio de Transaccion.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPc")
        ' Asignando Objeto Comando a Conexión y Transacción.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The row is found by IP and company only, so passing a different Codigo_Sucursal
            ' moves the PC to that branch.
            sql = "UPDATE PC SET DESCRIPCION = @DESCRIPCION, NOMBRE = @NOMBRE," & _
            " CODUSUARIO = " & Codigo_De_Usuario & ", CODSUCURSAL = " & Codigo_Sucursal & ", FECGRA = GETDATE () WHERE IP = @IP and CodEmpresa = " & Codigo_De_Empresa & " "
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESCRIPCION", If(Descripcion_De_Pc, ""))
            cmd.Parameters.AddWithValue("@NOMBRE", If(Nombre_De_Pc, ""))
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, ""))
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch exep As Exception
            ' Intentamos Retroceder.
            Try
                myTrans.Rollback("ModificarPc")
            Catch excepSQL As SqlException
                ' Chequeamos si mTransaccion es Nothing
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function DsRecorrerCodigo(ByVal Codigo_De_Empresa As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Sorted by branch and then IP, so all PCs of one branch are listed together.
        sql = "SELECT RTRIM(IP) AS IP, CODSUCURSAL, CODEMPRESA FROM PC WHERE CODEMPRESA = " & Codigo_De_Empresa & " ORDER BY CODSUCURSAL, IP"
        Try
            cmd.Parameters.Clear()
            cmd.CommandText = sql
            ' Asignando Conexión
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch exep As Exception
            ' On failure the error is shown and the table is still returned, empty or filled only
            ' as far as the fill got.
            MsgBox(exep.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function
    Public Function DsRecorrerDescripcion(ByVal codSucursal As Long, ByVal Codigo_De_Pc As String, ByVal Codigo_De_Empresa As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The inner join leaves out PCs whose CODSUCURSAL has no SUCURSAL row, so the result is
        ' empty for them even when the PC exists.
        sql = "SELECT RTRIM(P.IP) AS IP, RTRIM(P.NOMBRE) AS NOMBRE, RTRIM(P.DESCRIPCION) AS DESCRIPCION, " & _
        "ISNULL(P.CODSUCURSAL,0) AS CODSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL " & _
        "FROM PC P INNER JOIN SUCURSAL S ON P.CODSUCURSAL = S.CODSUCURSAL WHERE P.IP = @IP " & _
        "AND P.CODSUCURSAL = " & codSucursal & " "

        Try
            '  Asignando Conexión
            cmd.Connection = sqlc
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@IP", If(Codigo_De_Pc, ""))
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch exep As Exception
            MsgBox(exep.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        ' The same DataTable instance is returned on every call, so the next call clears what this
        ' caller holds.
        Return dtDescripcion
    End Function
End Class
