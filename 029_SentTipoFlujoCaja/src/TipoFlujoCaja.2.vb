' Reads detail rows of cash-flow types and deletes monthly flow data, all in one partial class.
' Each method opens its own connection through BD.ABD and reuses the class-level fields cnn, da,
' ds, sql, cmd, dr and myTrans, so each call overwrites the previous call's values in them. The
' two DataSet methods close their connection before returning. DescripcionDet leaves its
' connection open for the returned reader. EliminarDatos wraps its delete in a transaction and
' reports the outcome as True or False.
Imports System.Data.SqlClient


Partial Public Class TipoFlujoCaja

    Function DsRecorrerCodigoDet(ByVal CodEmpresa As Long, ByVal CodTipoFLUJO As Long) As DataSet
        cnn = New SqlConnection()
        Dim conexion As New BD.ABD
        cnn = conexion.Abrir()
        da = New SqlDataAdapter
        ' Returns one row per detail code that matches both the company and the flow type; when
        ' nothing matches, the filled table is empty.
        da = New SqlDataAdapter("SELECT CODTIPOFLUJODET FROM TIPOFLUJODET WHERE CODEMPRESA = " & CodEmpresa & " AND CODTIPOFLUJO = " & CodTipoFLUJO & " ", cnn)
        ds = New DataSet
        da.Fill(ds)
        conexion.Cerrar(cnn)
        Return ds

    End Function

    Function DsRecorrerDescripcionDet(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection()
        Dim conexion As New BD.ABD
        cnn = conexion.Abrir()
        da = New SqlDataAdapter
        sql = ""
        ' ISNULL turns a null PROYECTA1 into 0 and a null TITULOINFORME into an empty string, so
        ' readers of the DataSet need no null checks.
        sql = "SELECT RTRIM(NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, " & vbCrLf & _
        "RTRIM(DESTIPOFLUJODET) AS DESTIPOFLUJODET, ISNULL(PROYECTA1, 0) AS PROYECTA, " & vbCrLf & _
        "ORDEN2, ISNULL(TITULOINFORME,'') AS TITULO FROM TIPOFLUJODET " & vbCrLf & _
        "WHERE CODTIPOFLUJODET = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & vbCrLf & _
        " ORDER BY ORDEN2 "
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        da.Fill(ds)
        conexion.Cerrar(cnn)
        Return ds
    End Function


    Public Function DescripcionDet(ByVal Codigo_De_TipoFLUJO As Integer) As SqlDataReader

        cnn = New SqlConnection()
        Dim conexion As New BD.ABD
        cnn = conexion.Abrir()
        sql = ""
        ' Filters on the flow type only, not on company; a null ORDEN2 comes back as 0.
        sql = " SELECT T.CODTIPOFLUJODET, RTRIM(T.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(LTRIM(T.DESTIPOFLUJODET)) AS DESTIPOFLUJODET, " & vbCrLf & _
         " T.CODUSUARIO, T.CODEMPRESA, T.FECGRA, ISNULL(T.PROYECTA1, 0) AS PROYECTA, " & vbCrLf & _
         " ISNULL(ORDEN2,0) AS ORDEN2, ISNULL(T.TITULOINFORME,'') AS TITULO , ISNULL(MARCA,0) AS MARCA " & vbCrLf & _
         " FROM TIPOFLUJODET T WHERE T.CODTIPOFLUJO = " & Codigo_De_TipoFLUJO & " ORDER BY ORDEN2"
        Try

            cmd = New SqlCommand(sql, cnn)
            ' The connection stays open for the reader, so the caller must close the reader, which
            ' also closes its connection.
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Return dr
        Catch
            ' If the command fails, no reader reaches the caller, so the connection is closed here
            ' before the exception is rethrown.
            conexion.Cerrar(cnn)
            Throw
        Finally
        End Try

    End Function

    'proceso de transaccion para eliminacion de datos
    Public Function EliminarDatos(ByVal mes As String, ByVal anio As String) As Boolean
        cnn = New SqlConnection()
        Dim conexion As New BD.ABD
        cnn = conexion.Abrir()
        Dim command As SqlCommand
        command = cnn.CreateCommand()
        ' The savepoint name given here is the same one passed to Rollback below.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntradasNormales")
        command.Connection = cnn
        command.Transaction = myTrans

        Try
            ' Only rows with COMPLEMENTO = 0 are removed. A Nothing month or year becomes DBNull,
            ' and "= NULL" matches no row, so the delete runs, affects nothing and still commits
            ' and returns True.
            sql = "DELETE FROM FLUJODEDATOS WHERE ANIO = @anio AND MES = @mes  AND COMPLEMENTO = 0 "
            command.CommandText = sql
            command.Parameters.AddWithValue("@anio", If(anio, CObj(DBNull.Value)))
            command.Parameters.AddWithValue("@mes", If(mes, CObj(DBNull.Value)))
            command.ExecuteNonQuery()

            ' Commit the transaction. 
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                ' A failed rollback is swallowed, and both of its branches still end in False.
                myTrans.Rollback("EntradasNormales")
            Catch exc2 As SqlException
                ' This catch block will handle any errors that may have occurred 
                ' on the server that would cause the rollback to fail, such as 
                ' a closed connection.
                If (myTrans.Connection IsNot Nothing) Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every path, including after Return True, so the connection is always
            ' released.
            conexion.Cerrar(cnn)
        End Try
    End Function

End Class
