' Keeps the TIPOFLUJO table and its detail table TIPOFLUJODET up to date. Each public method gets
' a connection from BD.ABD.Abrir, runs its statements inside a named ReadCommitted transaction,
' and hands the connection to Cerrar in a Finally block. The write methods do not rethrow a
' failure: they roll back and return False or 0, and on success they return True or a nonzero
' code. New keys and detail ordering values come from sentFuncion before the transaction starts,
' while GrabarColumnas does its existence checks inside the transaction. The connection,
' transaction, SQL text and reader are instance fields that every method reuses, so calls on one
' instance must not overlap.
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class TipoFlujoCaja
    Dim sql As String
    Dim sentFuncion As New Funcion.Funcion
    Dim cmd As SqlCommand
    Dim ds As DataSet
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' cnn and myTrans are overwritten at the start of every method and read again in its Catch and
    ''' Finally blocks, so each method relies on no other call running on this instance in the
    ''' meantime.
    ''' </summary>
    Dim cnn As SqlConnection
    Dim myTrans As SqlTransaction


    ' <Variables agregadas el 06/09/2009
    Dim strFecha As String
    Dim formato As New System.Globalization.CultureInfo("es-PY", True)
    Dim fecha As Date
    Dim b As Date


    Private TOTALDISPONIBLE1, TOTALSALIDAS1, SALDOMES1 As Decimal

    ''' <summary>
    ''' Adds one TIPOFLUJO row and returns its new CODTIPOFLUJO, or 0 when the insert or the commit
    ''' fails.
    ''' </summary>
    Public Function Insertar(ByVal NumTipoFLUJO As String, ByVal DesTipoFLUJO As String, ByVal TIPOFLUJO As Integer, ByVal ORDEN1 As Integer, ByVal CodUsuario As Long, ByVal CodEmpresa As Long) As Long
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        ' The key is one more than what sentFuncion.Maximo returns, worked out before the
        ' transaction starts. A result of 7 gives key 8, and a result of -1 gives 0, which the
        ' next lines turn into 1.
        Dim vCodigoDeTipoFLUJO As Long = sentFuncion.Maximo("CODTIPOFLUJO", "TIPOFLUJO") + 1
        If vCodigoDeTipoFLUJO = 0 Then
            vCodigoDeTipoFLUJO = 1
        End If
        ' BeginTransaction needs an open connection, so Abrir must return one that is already
        ' open. The name given here is passed again to Rollback below.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJOInsertar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = " INSERT INTO TIPOFLUJO (CODTIPOFLUJO, NUMTIPOFLUJO, DESTIPOFLUJO, TIPOFLUJO, ORDEN1 , CODUSUARIO, CODEMPRESA, FECGRA) " & vbCrLf & _
            " VALUES (" & vCodigoDeTipoFLUJO & ", @NUMTIPOFLUJO, @DESTIPOFLUJO," & TIPOFLUJO & ", " & ORDEN1 & ", " & CodUsuario & "," & CodEmpresa & ", GETDATE())"
            cmd.CommandText = sql
            ' Null strings become empty strings, because ADO.NET treats a parameter whose value is
            ' Nothing as not supplied and the command would fail.
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJO", If(NumTipoFLUJO, ""))
            cmd.Parameters.AddWithValue("@DESTIPOFLUJO", If(DesTipoFLUJO, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Insertar = vCodigoDeTipoFLUJO
        Catch ex As Exception
            ' Only a SqlException from Rollback is caught here, and either branch returns 0 while
            ' the Finally block still runs. Any other exception from Rollback propagates to the
            ' caller.
            Try
                myTrans.Rollback("TipoFLUJOInsertar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Insertar = 0
                    Exit Function
                End If
            End Try
            Insertar = 0
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function

    ''' <summary>
    ''' Deletes the TIPOFLUJO row with the given CODTIPOFLUJO in any company. True means the
    ''' statement ran and committed, even if no row matched, because the affected row count is not
    ''' checked.
    ''' </summary>
    Public Function Eliminar(ByVal valor_de_la_clave_primaria As Long) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJOEliminar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = " DELETE FROM TIPOFLUJO WHERE CODTIPOFLUJO = " & valor_de_la_clave_primaria & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoFLUJOEliminar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function

    ''' <summary>
    ''' Updates the TIPOFLUJO row found by NUMTIPOFLUJO and CODEMPRESA rather than by CODTIPOFLUJO,
    ''' so NumTipoFLUJO acts as the lookup key and cannot itself be changed here. It returns True
    ''' even when no row matched.
    ''' </summary>
    Public Function Modificar(ByVal NumTipoFLUJO As String, ByVal DesTipoFLUJO As String, ByVal TIPOFLUJO As Integer, ByVal ORDEN1 As Integer, ByVal CodUsuario As Long, ByVal CodEmpresa As Long) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        '<agregado el 06/09/2009 para la almacenar la fecha>
        b = Date.Parse(Now, formato)
        strFecha = b
        '/<agregado el 06/09/2009>

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJOModificar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' CODEMPRESA is set to the same value it is matched on in the WHERE clause, so it
            ' stays unchanged.
            sql = "UPDATE TIPOFLUJO SET DESTIPOFLUJO = @DESTIPOFLUJO, CODUSUARIO = " & CodUsuario & ", CODEMPRESA = " & CodEmpresa & _
            ", " & vbCrLf & _
            "TIPOFLUJO = " & TIPOFLUJO & ", ORDEN1 = " & ORDEN1 & ", FECGRA = GETDATE () " & vbCrLf & _
            "WHERE NUMTIPOFLUJO = @NUMTIPOFLUJO AND CODEMPRESA = " & CodEmpresa & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESTIPOFLUJO", If(DesTipoFLUJO, ""))
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJO", If(NumTipoFLUJO, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoFLUJOModificar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            Modificar = False
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function

    ''' <summary>
    ''' Returns a DataSet whose table lists every CODTIPOFLUJO of the company; the table is empty
    ''' rather than missing when the company has none. Fill errors are not caught, but the Finally
    ''' block still closes the connection.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal CodEmpresa As Long) As DataSet
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        da = New SqlDataAdapter
        da = New SqlDataAdapter("SELECT CODTIPOFLUJO FROM TIPOFLUJO WHERE CODEMPRESA = " & CodEmpresa & "", cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            BD.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns the number, description, TIPOFLUJO and ORDEN1 of one CODTIPOFLUJO within a company,
    ''' with RTRIM in the query removing trailing blanks from the two text columns.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal codigo_empresa As Long) As DataSet
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        da = New SqlDataAdapter
        sql = ""
        sql = "SELECT RTRIM(NUMTIPOFLUJO) AS NUMTIPOFLUJO, RTRIM(DESTIPOFLUJO) AS DESTIPOFLUJO, TIPOFLUJO, " & vbCrLf & _
        "ORDEN1 FROM TIPOFLUJO " & vbCrLf & _
        "WHERE CODTIPOFLUJO = " & codigo_de_busqueda & " AND CODEMPRESA = " & codigo_empresa & vbCrLf & _
        "ORDER BY ORDEN1"
        da = New SqlDataAdapter(sql, cnn)
        ds = New DataSet
        Try
            da.Fill(ds)
        Finally
            BD.Cerrar(cnn)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Adds a detail row under CodTipoFLUJO and returns CodTipoFLUJO itself, not the new
    ''' CODTIPOFLUJODET, or 0 on failure.
    ''' </summary>
    Public Function InsertarDet(ByVal CodTipoFLUJO As Long, ByVal NumTipoFLUJODet As String, ByVal DesTipoFLUJODet As String, ByVal CodUsuario As Long, ByVal CodEmpresa As Long, ByVal PROYECTA1 As Integer, ByVal ORDEN2 As String, ByVal TITULO As String) As Long
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        ' Same key rule as in Insertar: the result of Maximo plus one, with 0 turned into 1.
        Dim vCodigoDeTipoFLUJOdet As Long = sentFuncion.Maximo("CODTIPOFLUJODET", "TIPOFLUJODET") + 1
        If vCodigoDeTipoFLUJOdet = 0 Then
            vCodigoDeTipoFLUJOdet = 1
        End If
        Dim RTITULO As String
        ' Looks for an existing detail of this flow type whose report title equals the trimmed
        ' TITULO. TITULO.Trim runs before the Try, so a TITULO of Nothing throws straight to the
        ' caller.
        RTITULO = sentFuncion.Descripcion_Tabla("LTRIM(TITULOINFORME)", "TIPOFLUJODET", "CODTIPOFLUJO = " & CodTipoFLUJO & " AND TITULOINFORME", TITULO.Trim, CodEmpresa)
        Dim ORDEN As Integer
        ' A result of "0" is taken to mean no matching title, so the row starts a new group whose
        ' PROYECTA2 is one above Maximo's result for this flow type; for example, a result of 4
        ' gives 5. Otherwise the row reuses the PROYECTA2 of the row that already carries the
        ' title, so rows that share a title share a value.
        If RTITULO = "0" Then
            ORDEN = sentFuncion.Maximo("PROYECTA2", "TIPOFLUJODET WHERE CODTIPOFLUJO = " & CodTipoFLUJO & " ") + 1
        Else
            ' The string returned by Descripcion_Tabla is converted implicitly to Integer, so a
            ' non-numeric value throws here, outside the Try. This lookup trims both sides of the
            ' stored title.
            ORDEN = sentFuncion.Descripcion_Tabla("PROYECTA2", "TIPOFLUJODET", "CODTIPOFLUJO = " & CodTipoFLUJO & " AND RTRIM(LTRIM(TITULOINFORME))", TITULO.Trim, CodEmpresa)
        End If
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJODetInsertar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, CODTIPOFLUJO, " & _
            " NUMTIPOFLUJODET, DESTIPOFLUJODET, PROYECTA1, PROYECTA2, ORDEN2," & _
            "TITULOINFORME, CODUSUARIO, CODEMPRESA, FECGRA, MARCA) " & vbCrLf & _
            " VALUES (" & vCodigoDeTipoFLUJOdet & ", " & CodTipoFLUJO & ", @NUMTIPOFLUJODET, @DESTIPOFLUJODET,"
            ' PROYECTA2 receives the ORDEN worked out above, not the ORDEN2 argument, and MARCA is
            ' written as 0 for new details.
            sql = sql & PROYECTA1 & "," & ORDEN & ",@ORDEN2, @TITULOINFORME, " & CodUsuario & "," & CodEmpresa & ", GETDATE(), 0)"
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", If(NumTipoFLUJODet, ""))
            cmd.Parameters.AddWithValue("@DESTIPOFLUJODET", If(DesTipoFLUJODet, ""))
            cmd.Parameters.AddWithValue("@ORDEN2", If(ORDEN2, ""))
            cmd.Parameters.AddWithValue("@TITULOINFORME", TITULO)
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            InsertarDet = CodTipoFLUJO
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoFLUJODetInsertar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    InsertarDet = 0
                    Exit Function
                End If
            End Try
            InsertarDet = 0
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function

    ''' <summary>
    ''' Deletes the detail rows that match flow type, detail number and company. True only reports
    ''' that the delete committed without error, not that a row existed.
    ''' </summary>
    Public Function EliminarDet(ByVal Codigo_de_TipoFLUJO As Long, ByVal Num_De_TipoFLUJODet As String, ByVal Codigo_de_Empresa As Long) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJODetEliminar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM TIPOFLUJODET" & _
            " WHERE CODTIPOFLUJO = " & Codigo_de_TipoFLUJO & " AND NUMTIPOFLUJODET = @NUMTIPOFLUJODET" & _
            " AND CODEMPRESA = " & Codigo_de_Empresa & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", If(Num_De_TipoFLUJODet, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            EliminarDet = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoFLUJODetEliminar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    EliminarDet = False
                    Exit Function
                End If
            End Try
            EliminarDet = False
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function


    ''' <summary>
    ''' Saves each row of Detalle, which must have the columns Codigo, Descripcion and ORDEN2, as an
    ''' insert or an update inside one transaction, so one failing row rolls back all of them. An
    ''' empty table commits nothing and returns True.
    ''' </summary>
    Public Function GrabarColumnas(ByVal Codigo_De_TipoFLUJO As Integer, ByVal Codigo_De_Usuario As Long, ByVal Codigo_De_Empresa As Long, ByVal Detalle As DataTable) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim cmd2 As SqlCommand
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarDetColumnas")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            Dim fila As Integer = 0
            Dim i As Integer
            Dim maxi As Long
            For i = fila To Detalle.Rows.Count - 1
                sql = ""
                ' MAX returns one row even when nothing matches, holding NULL in that case. CLng
                ' of that DBNull throws, and the inner Catch turns it into maxi = 0, which picks
                ' the insert branch. This check filters by detail number and company, not by flow
                ' type.
                sql = "SELECT MAX(CODTIPOFLUJODET) AS maximo FROM TIPOFLUJODET WHERE NUMTIPOFLUJODET = @NUMTIPOFLUJODET AND CODEMPRESA = " & Codigo_De_Empresa & " "
                Try
                    cmd2 = New SqlCommand(sql, cnn)
                    ' A command on a connection with a pending local transaction must carry that
                    ' transaction, or ExecuteReader throws.
                    cmd2.Transaction = myTrans
                    cmd2.Parameters.AddWithValue("@NUMTIPOFLUJODET", Detalle.Rows(i).Item("Codigo"))
                    dr = cmd2.ExecuteReader
                    While dr.Read
                        maxi = CLng(dr("maximo"))
                    End While
                Catch ex As Exception
                    maxi = 0
                Finally
                    ' The reader must be closed before cmd executes, because a connection allows
                    ' only one open reader unless multiple active result sets are enabled. The
                    ' nested Try swallows the error when dr is Nothing.
                    Try
                        dr.Close()
                    Catch ex As Exception
                    End Try
                End Try
                ' cmd is reused for every row, so the previous row's parameters are removed before
                ' parameters with the same names are added again.
                cmd.Parameters.Clear()
                If maxi = 0 Then
                    ' The new detail key is Maximo's result plus one. This branch does not write
                    ' PROYECTA1, PROYECTA2 or TITULOINFORME, and it sets COMPLEMENTO to 0.
                    Dim vCodigoDeTipoFLUJO As Long = sentFuncion.Maximo("CODTIPOFLUJODET", "TIPOFLUJODET") + 1
                    sql = ""
                    sql = "INSERT INTO TIPOFLUJODET(CODTIPOFLUJODET, CODTIPOFLUJO, NUMTIPOFLUJODET, DESTIPOFLUJODET, ORDEN2, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO) VALUES " & vbCrLf & _
                    "      (" & vCodigoDeTipoFLUJO & ", " & Codigo_De_TipoFLUJO & ", @NUMTIPOFLUJODET, @DESTIPOFLUJODET, @ORDEN2" & _
                    ", " & Codigo_De_Usuario & ", " & Codigo_De_Empresa & ", GETDATE(), 0)"
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", Detalle.Rows(i).Item("Codigo"))
                    cmd.Parameters.AddWithValue("@DESTIPOFLUJODET", Detalle.Rows(i).Item("Descripcion"))
                    cmd.Parameters.AddWithValue("@ORDEN2", Detalle.Rows(i).Item("ORDEN2"))
                    cmd.ExecuteNonQuery()
                Else
                    sql = ""
                    ' The update matches the detail number within the given flow type, whatever
                    ' the company.
                    sql = "UPDATE TIPOFLUJODET SET DESTIPOFLUJODET = @DESTIPOFLUJODET, ORDEN2 =@ORDEN2" & _
                    ", FECGRA = GETDATE(), CODUSUARIO = " & Codigo_De_Usuario & _
                    " WHERE NUMTIPOFLUJODET = @NUMTIPOFLUJODET AND CODTIPOFLUJO = " & Codigo_De_TipoFLUJO
                    cmd.CommandText = sql
                    cmd.Parameters.AddWithValue("@DESTIPOFLUJODET", Detalle.Rows(i).Item("Descripcion"))
                    cmd.Parameters.AddWithValue("@ORDEN2", Detalle.Rows(i).Item("ORDEN2"))
                    cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", Detalle.Rows(i).Item("Codigo"))
                    cmd.ExecuteNonQuery()
                End If
            Next
            myTrans.Commit()
            GrabarColumnas = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarDetColumnas")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    GrabarColumnas = False
                    Exit Function
                End If
            End Try
            GrabarColumnas = False
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function


    ''' <summary>
    ''' Rewrites a detail row found by detail number, company and flow type, and recomputes
    ''' PROYECTA2 from TITULO the same way InsertarDet does. The row being edited can itself match
    ''' the title lookup and so keep its own value.
    ''' </summary>
    Public Function ModificarDet(ByVal CodTipoFLUJO As Long, ByVal NumTipoFLUJODet As String, ByVal DesTipoFLUJODet As String, ByVal CodUsuario As Long, ByVal CodEmpresa As Long, ByVal ORDEN2 As Long, ByVal PROYECTA1 As String, ByVal TITULO As String) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        ' In VB a Nothing string compares equal to "", so both Nothing and an empty string become
        ' "0" before being bound to @PROYECTA1.
        If PROYECTA1 = "" Then PROYECTA1 = "0"
        Dim RTITULO As String
        RTITULO = sentFuncion.Descripcion_Tabla("LTRIM(TITULOINFORME)", "TIPOFLUJODET", "CODTIPOFLUJO = " & CodTipoFLUJO & " AND TITULOINFORME", TITULO.Trim, CodEmpresa)
        Dim ORDEN As Integer
        If RTITULO = "0" Then
            ORDEN = sentFuncion.Maximo("PROYECTA2", "TIPOFLUJODET WHERE CODTIPOFLUJO = " & CodTipoFLUJO & " ") + 1
        Else
            ORDEN = sentFuncion.Descripcion_Tabla("PROYECTA2", "TIPOFLUJODET", "CODTIPOFLUJO = " & CodTipoFLUJO & " AND RTRIM(LTRIM(TITULOINFORME))", TITULO.Trim, CodEmpresa)
        End If
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "TipoFLUJODetModificar")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE TIPOFLUJODET SET DESTIPOFLUJODET = @DESTIPOFLUJODET, CODUSUARIO = " & CodUsuario & "," & _
            " CODEMPRESA = " & CodEmpresa & ", " & vbCrLf & _
            " FECGRA = GETDATE (), PROYECTA1 = @PROYECTA1, PROYECTA2 = " & ORDEN & ", ORDEN2 = " & ORDEN2 & ", TITULOINFORME = @TITULOINFORME " & vbCrLf & _
            " WHERE NUMTIPOFLUJODET = @NUMTIPOFLUJODET AND CODEMPRESA = " & CodEmpresa & _
            " AND CODTIPOFLUJO = " & CodTipoFLUJO & ""
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@DESTIPOFLUJODET", If(DesTipoFLUJODet, ""))
            cmd.Parameters.AddWithValue("@PROYECTA1", PROYECTA1)
            cmd.Parameters.AddWithValue("@TITULOINFORME", TITULO)
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", If(NumTipoFLUJODet, ""))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            ModificarDet = True
        Catch ex As Exception
            Try
                myTrans.Rollback("TipoFLUJODetModificar")
            Catch Exc As SqlException
                If myTrans.Connection IsNot Nothing Then
                    ModificarDet = False
                    Exit Function
                End If
            End Try
            ModificarDet = False
        Finally
            BD.Cerrar(cnn)  ' Enviamos la conexión "abierta" para su cierre.
        End Try
    End Function
End Class
