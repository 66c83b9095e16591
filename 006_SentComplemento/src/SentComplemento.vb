' Keeps the complement rows of FLUJODEDATOS, the rows with COMPLEMENTO = 1, and lets callers
' insert, update, delete and read them. Each write method gets a connection from ser.Abrir and
' starts a named ReadCommitted transaction. It runs its statement on a command bound to that
' transaction and commits. On any exception it rolls back and returns False, and ser.Cerrar always
' closes the connection. Insertar and Eliminar pass the same command to auditoria, so the audit
' row commits or rolls back with the data change. Connection, transaction, adapter, DataSet and
' SQL text are instance fields that every call reassigns.
Imports System.Data
Imports System.Data.SqlClient
Public Class SentComplemento

    Dim ser As New BD.ABD
    Dim sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' InsertarTabla receives the open command, so the audit insert runs on this method's
    ''' connection and transaction.
    ''' </summary>
    Dim auditoria As New SentAuditoria.Auditoria
    Private sql As String
    Private cmd As SqlCommand
    Private ds As DataSet
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private cnn As SqlConnection
    Dim myTrans As SqlTransaction

    Public Function Insertar(ByVal anio As String, ByVal mes As String, ByVal codTipoflujodet As String, _
                                   ByVal totalsaldo As String, ByVal usugra As String, ByVal empcodigo As String) As Boolean
        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cms As SqlCommand = cnn.CreateCommand
        ' BeginTransaction needs the connection that Abrir returned to be open already.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Insertar")
        cms.Connection = cnn
        cms.Transaction = myTrans
        Try
            sql = ""
            Me.sql = "INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO) " & _
            " VALUES (@codTipoflujodet, @anio, @mes, @totalsaldo,   " & _
                 "@usugra , @empcodigo, GETDATE(), 1 )"
            cms.CommandText = sql
            cms.Parameters.AddWithValue("@codTipoflujodet", codTipoflujodet)
            cms.Parameters.AddWithValue("@anio", anio)
            cms.Parameters.AddWithValue("@mes", mes)
            ' Converts a comma-decimal total to dot form, for example "1.234,56" becomes "1234,56"
            ' and then "1234.56". A value already written as "1234.56" would turn into "123456".
            cms.Parameters.AddWithValue("@totalsaldo", totalsaldo.Replace(".", "").Replace(",", "."))
            cms.Parameters.AddWithValue("@usugra", usugra)
            cms.Parameters.AddWithValue("@empcodigo", empcodigo)
            cms.ExecuteNonQuery()
            ' CLng throws if usugra or empcodigo is not numeric. That happens after the insert has
            ' run, so the Catch rolls the insert back.
            auditoria.InsertarTabla("COMPLEMENTO - FLUJO DE CAJA ", codTipoflujodet, "Complemento: " & totalsaldo, 1, 0, 0, CLng(usugra), CLng(empcodigo), cms)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            ' If Rollback throws a SqlException, the method still returns False. Exceptions of
            ' other types from Rollback leave the method, though Finally still closes the
            ' connection.
            Try
                myTrans.Rollback("Insertar")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try

            Return False
        Finally
            ' Runs after the return value is chosen, on success and failure alike.
            ser.Cerrar(cnn)

        End Try
    End Function

    Public Function Eliminar(ByVal codTipoflujodet As Integer, ByVal Anio As Integer, ByVal mes As String, _
        ByVal codusuario As Integer, ByVal empcodigo As Integer) As Boolean
        cnn = New SqlConnection

        ' This local instance hides the field ser, so this connection is opened and closed through
        ' a separate object.
        Dim ser As New BD.ABD
        Dim cms As SqlCommand
        cnn = ser.Abrir
        cms = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "FLUJODEDATOSEliminar")
        cms.Connection = cnn
        cms.Transaction = myTrans
        Try
            sql = ""
            ' CODEMPRESA is in the filter, so this deletes only the complement rows of this company
            ' with this flow line, year and month.
            Me.sql = "DELETE FROM FLUJODEDATOS WHERE codTipoflujodet = " & codTipoflujodet & "  and ANIO = " & Anio & " AND  MES = @mes  AND COMPLEMENTO = 1 AND CODEMPRESA = " & empcodigo
            ' Only the month is a parameter. The integer arguments are joined into the SQL text as
            ' digits.
            cms.CommandText = sql
            cms.Parameters.AddWithValue("@mes", mes)
            ' The affected-row count is ignored. When nothing matches, the audit row is still
            ' written and the method returns True.
            cms.ExecuteNonQuery()
            ' The flag arguments 0, 0, 1 differ from the 1, 0, 0 that Insertar passes for the same
            ' audit table.
            auditoria.InsertarTabla("COMPLEMENTO - FLUJO DE CAJA", CStr(codTipoflujodet), "Eliminacion de Complemento", 0, 0, 1, codusuario, empcodigo, cms)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("FLUJODEDATOSEliminar")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)

        End Try
    End Function

    ''' <summary>
    ''' No audit row is written here. ANIO, MES and CODEMPRESA are set to the values they are matched on, so
    ''' only the total, user and FECGRA change.
    ''' </summary>
    Public Function Modificar(ByVal codTipoflujodet As Integer, ByVal Anio As Integer, ByVal mes As String, _
                                   ByVal totalsaldo As String, ByVal usugra As Integer, ByVal codempresa As Integer) As Boolean

        cnn = New SqlConnection
        cnn = ser.Abrir
        Dim cms As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Modificar")
        cms.Connection = cnn
        cms.Transaction = myTrans

        Try
            sql = ""
            Me.sql = "UPDATE FLUJODEDATOS SET ANIO = " & Anio & ", MES = @mes,  TOTALCALCULADO = @totalsaldo , " & _
                 " CODUSUARIO = " & usugra & " ,  CODEMPRESA = " & codempresa & " , " & _
                 " FECGRA = GETDATE()  WHERE codTipoflujodet = " & codTipoflujodet & "  and ANIO = " & Anio & " AND  MES = @mes AND COMPLEMENTO = 1 AND CODEMPRESA = " & codempresa
            cms.CommandText = sql
            cms.Parameters.AddWithValue("@mes", mes)
            ' Applies the same comma-decimal conversion as Insertar.
            cms.Parameters.AddWithValue("@totalsaldo", totalsaldo.Replace(".", "").Replace(",", "."))
            ' A match on zero rows still commits and returns True. No row is inserted in that
            ' case.
            cms.ExecuteNonQuery()
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("Modificar")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then

                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(cnn)

        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal EMPCODIGO As Integer) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter
        ' The result is the key columns of every complement row for the company, and Fill puts
        ' them in one table of the DataSet.
        da = New SqlDataAdapter("SELECT CODTIPOFLUJODET, ANIO, MES FROM FLUJODEDATOS WHERE CODEMPRESA = " & EMPCODIGO & " AND COMPLEMENTO = 1 ", cnn)

        ds = New DataSet

        Try
            da.Fill(ds)
        Finally
            ' The connection is closed directly, not through ser.Cerrar. The adapter and DataSet
            ' stay in the fields after return.
            cnn.Close()
        End Try
        Return ds
    End Function


    Public Function DsRecorrerDescripcion(ByVal codTipoflujodet As Integer, ByVal Anio As Integer, ByVal mes As String, ByVal codempresa As Long) As DataSet
        cnn = New SqlConnection
        cnn = ser.Abrir()
        da = New SqlDataAdapter

        ' ANIO is selected twice, as f.ANIO and as plain ANIO, so Fill names the second column
        ' ANIO1. A null TOTALCALCULADO comes back as 0. FECGRA becomes text: style 103 gives
        ' dd/mm/yyyy, and style 108 cut to five characters gives hh:mm.
        da = New SqlDataAdapter("SELECT  f.CODTIPOFLUJODET, TF.NUMTIPOFLUJODET, TF.DESTIPOFLUJODET, f.ANIO, " & _
                                        "ISNULL(TOTALCALCULADO , 0) AS TOTALCALCULADO, " & _
                                        "ANIO, MES, CONVERT(VARCHAR(10),f.FECGRA,103) + ' ' + CONVERT(VARCHAR(5), " & _
                                        "f.FECGRA, 108) AS FECGRA  FROM FLUJODEDATOS F INNER JOIN TIPOFLUJODET TF " & _
                                        "ON TF.CODTIPOFLUJODET = F.CODTIPOFLUJODET WHERE F.codTipoflujodet = " & _
                                        codTipoflujodet & "  and ANIO = " & Anio & " AND  MES = @mes" & _
                                        " AND f.CODEMPRESA = " & codempresa & "  AND f.COMPLEMENTO = 1 ", cnn)
        ' The month is the only parameter. The other filters are joined into the SQL text as in
        ' the write methods.
        da.SelectCommand.Parameters.AddWithValue("@mes", mes)
        ds = New DataSet

        Try
            da.Fill(ds)
        Finally
            cnn.Close()
        End Try
        Return ds
    End Function

End Class
