' Reads and writes branch rows in the SUCURSAL table and exports them to a fixed-width text file.
' Every database method opens the shared connection through ser.Abrir and closes it through
' ser.Cerrar in its Finally block, reusing one SqlCommand, SQL string and adapter held as fields.
' Insertar, Modificar and Eliminar each run their statements and an audit record on the same
' command inside one transaction, committing only after the audit call returns. The query methods
' clear and refill a DataTable field, so every call returns the same instance and overwrites
' earlier results. Exportartxt formats rows with recorte and recorte2.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Funcion.Cadenas

Public Class Sucursal
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private CADENAS As New Funcion.Cadenas

    ''' <summary>
    ''' Connection, command, transaction and SQL text are instance fields, so two calls on one
    ''' instance must not overlap.
    ''' </summary>
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtZona As New DataTable("ZONA")
    Private dt As New DataTable("DATOS")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter

    ''' <summary>
    ''' Turns the sentinel "NULL" (or Nothing) into DBNull so the column is stored as SQL NULL;
    ''' callers first map their own sentinel values to "NULL", e.g. codSucursalPertenece "0" becomes
    ''' "NULL" and then DBNull.
    ''' </summary>
    Private Function ValorNulo(ByVal valor As String) As Object
        If valor Is Nothing OrElse valor = "NULL" Then
            Return DBNull.Value
        End If
        Return valor
    End Function

    ''' <summary>
    ''' Returns True only when the row and its audit entry are both committed; any failure rolls
    ''' both back and returns False.
    ''' </summary>
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal codzona As String, ByVal direccion As String, ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursalPertenece As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarSucursal")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        ' Only Nothing is treated as no zone here, while Modificar also maps "0" to NULL.
        If codzona Is Nothing Then codzona = "NULL"
        If codSucursalPertenece = "0" Then codSucursalPertenece = "NULL"

        Try
            sql = ""
            ' The new key is MAX(CODSUCURSAL)+1, read with UPDLOCK and HOLDLOCK inside the
            ' transaction so two inserts cannot take the same number; an empty table gives 1, a
            ' maximum of 7 gives 8. New rows start with ESTADO 0.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODSUCURSAL), 0) + 1 FROM SUCURSAL WITH (UPDLOCK, HOLDLOCK)) " & _
                    "INSERT INTO SUCURSAL(CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODZONA, DIRECCION, TELEFONO, CODUSUARIO, CODEMPRESA, FECGRA, CODSUCURSALPERTENECE, ESTADO) " & _
                    "VALUES(@CODIGO, @NUMSUCURSAL, @DESSUCURSAL, @CODZONA, @DIRECCION, @TELEFONO, " & codUsuario & ", " & codEmpresa & ", GETDATE(), @CODSUCURSALPERTENECE, 0 )"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@NUMSUCURSAL", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESSUCURSAL", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODZONA", ValorNulo(codzona))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", ValorNulo(codSucursalPertenece))
            cmd.ExecuteNonQuery()
            ' Parameters are cleared before the command is handed to the audit call, so it does
            ' not inherit this statement's parameters while still running inside the same
            ' transaction.
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Sucursal", codigo, descripcion, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' If the rollback itself throws, both paths still return False.
            Try
                myTrans.Rollback("InsertarSucursal")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function



    ''' <summary>
    ''' Rewrites the editable columns, stamps user and date and resets ESTADO to 0; NUMSUCURSAL is
    ''' not changed and is only passed to the audit as numcodigo.
    ''' </summary>
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codzona As String, ByVal direccion As String, ByVal telefono As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal codSucursalPertenece As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarSucursal")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        If codzona Is Nothing OrElse codzona = "0" Then codzona = "NULL"
        If codSucursalPertenece = "0" Then codSucursalPertenece = "NULL"

        Try
            sql = ""
            sql = "UPDATE SUCURSAL SET DESSUCURSAL = @DESSUCURSAL, CODZONA = @CODZONA, DIRECCION = @DIRECCION" & _
                    ", TELEFONO = @TELEFONO, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), CODSUCURSALPERTENECE = @CODSUCURSALPERTENECE" & _
                    ", ESTADO = 0" & _
                    "WHERE CODSUCURSAL = " & codigo & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESSUCURSAL", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@CODZONA", ValorNulo(codzona))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CODSUCURSALPERTENECE", ValorNulo(codSucursalPertenece))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            ' Audit flags 0,1,0 mark a modification, against 1,0,0 for Insertar and 0,0,1 for
            ' Eliminar.
            auditoria.InsertarTabla("Sucursal", numcodigo, descripcion, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarSucursal")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            ' Unlike Insertar and Eliminar, a failure here is also shown to the user.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Deletes the branch and its zero-quantity product rows in one transaction.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarSucursal")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Product rows with a non-zero CANTIDAD are left in place; if the branch delete below
            ' then throws, the rollback also restores the zero-quantity rows removed here.
            sql = "DELETE FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = " & codigo & " AND CANTIDAD = 0"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM SUCURSAL WHERE CODSUCURSAL = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Sucursal", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarSucursal")
            Catch
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Returns the codes of all branches of the given company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODSUCURSAL FROM SUCURSAL WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' On error the exception is passed on to the caller.
            da.Fill(dtCodigo)
            Return dtCodigo
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns the detail row for one branch. LEFT JOINs keep the row when it has no zone or no
    ''' parent branch; ISNULL then gives 0 for the codes, a single space for the zone name and empty
    ''' strings for the parent's number and name.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' SP is a second copy of SUCURSAL joined on CODSUCURSALPERTENECE, so the parent branch's
        ' number and name come back beside the child's.
        sql = "SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, ISNULL(S.CODZONA,0) AS CODZONA, ISNULL(RTRIM(Z.DESZONA),' ') AS DESZONA, RTRIM(S.DIRECCION) AS DIRECCION, RTRIM(S.TELEFONO) AS TELEFONO, ISNULL(SP.CODSUCURSAL, 0) AS CODSUCURSALPERTENECE, ISNULL(RTRIM(SP.NUMSUCURSAL), '') AS NUMSUCURSALPERTENECE, ISNULL(RTRIM(SP.DESSUCURSAL), '') AS DESSUCURSALPERTENECE FROM SUCURSAL S LEFT OUTER JOIN ZONA Z ON S.CODZONA = Z.CODZONA LEFT OUTER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE WHERE S.CODSUCURSAL = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
            Return dtDescripcion
        Catch ex As Exception
            ' On error the message is shown and the cleared (or partly filled) table is returned
            ' instead of an exception.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Builds the zone list for the company, ordered by zone name.
    ''' </summary>
    Public Function Zona(ByVal codEmpresa As Long) As DataTable
        dtZona.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' INNER JOINs drop any zone whose city, department or country row is missing; DESCRIPCION
        ' reads zone / country / department / city.
        sql = "SELECT (RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)) AS DESCRIPCION, Z.CODZONA AS CODIGO FROM ZONA Z INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD" & _
                            " INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO " & _
                            " INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS" & _
                            " WHERE Z.CODEMPRESA = " & codEmpresa & " ORDER BY Z.DESZONA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtZona)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtZona
    End Function

    ''' <summary>
    ''' Supplies the rows written by Exportartxt: number, name and ESTADO for the company's
    ''' branches.
    ''' </summary>
    Public Function DsRecorrerDatos(ByVal codigo_empresa As Long) As DataTable
        dt.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        ' Rows whose CODSUCURSALPERTENECE is 1 or 6 are excluded, and so are rows where it is
        ' NULL, because a comparison with NULL is never true.
        sql = " SELECT ISNULL(NUMSUCURSAL,'') AS NUMSUCURSAL, ISNULL(DESSUCURSAL, '') AS DESSUCURSAL, ESTADO  FROM SUCURSAL " & _
        "WHERE CODSUCURSALPERTENECE <> 1 AND CODSUCURSALPERTENECE <> 6 AND CODEMPRESA = " & codigo_empresa & "  "


        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' The dt parameter hides the field of the same name. Each line is the 10-character code block
    ''' from recorte, the 50-character name block from recorte2 and ESTADO as text.
    ''' </summary>
    Public Function Exportartxt(ByVal direccion As String, ByVal codEmpresa As Long, ByVal dt As DataTable) As Boolean
        Try
            Dim Direccio As String
            Dim Archivo As String
            ' The RichTextBox serves only as a text buffer; each line ends with CR LF.
            Dim rch As New RichTextBox
            rch.Text = ""

            Dim i As Integer
            For i = 0 To dt.Rows.Count - 1
                With dt
                    Dim codigo As String = ""
                    Dim descripcion As String = ""
                    Dim estado As String = ""
                    Dim cadena As String = ""
                    codigo = .Rows(i)("NUMSUCURSAL")
                    descripcion = .Rows(i)("DESSUCURSAL")
                    ' A DBNull in ESTADO cannot be converted to String, so the exception is caught
                    ' below and the method returns False.
                    estado = .Rows(i)("ESTADO")

                    cadena = recorte(codigo.Trim) & recorte2(descripcion) & estado
                    rch.AppendText(cadena & vbCrLf)
                End With
            Next
            ' A trailing backslash is added so that "C:\out" and "C:\out\" both give
            ' C:\out\sucursales.txt; an existing file is overwritten.
            If direccion.EndsWith("\") = False Then
                direccion = direccion & "\"
            End If
            Archivo = "sucursales"
            Direccio = direccion & Archivo & ".txt"
            ' Written in Windows code page 1252, not UTF-8.
            IO.File.WriteAllText(Direccio, rch.Text, System.Text.Encoding.GetEncoding(1252))
            Return True
        Catch ex As Exception
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    ''' <summary>
    ''' Removes apostrophes and periods, then hands text longer than 10 characters after trimming to
    ''' CADENAS.Truncar with 10; shorter text is trimmed and padded with spaces. For "AB." the text
    ''' becomes "AB", length 2, so Truncar is asked for 8 of the ten spaces.
    ''' </summary>
    Private Function recorte(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        Dim descr As String
        descripcion = descripcion.Replace("'", "")
        descripcion = descripcion.Replace(".", "")
        descr = descripcion
        ' The length test uses the trimmed text, but the truncation branch passes descr untrimmed,
        ' so leading spaces count toward the 10.
        If descripcion.Trim.Length > 10 Then
            descripcion = CADENAS.Truncar(descr, 10)
        Else
            Dim len As Integer = descripcion.Trim.Length
            Dim Longitud As Integer = 10 - len
            Dim nombreZeros, nombreRecortado As String
            Dim lenz As Integer
            nombreZeros = "          "
            nombreRecortado = CADENAS.Truncar(nombreZeros, Longitud)
            descripcion = descripcion.Trim + nombreRecortado
            lenz = descripcion.Length
        End If
        Return descripcion
    End Function
    ''' <summary>
    ''' Same steps as recorte with a width of 50: apostrophes and periods removed, longer names
    ''' passed to Truncar with 50, shorter ones trimmed and padded from a fifty-space string by 50
    ''' minus the trimmed length.
    ''' </summary>
    Private Function recorte2(ByVal descripcion As String) As String
        descripcion = descripcion.ToString
        Dim descr As String
        descripcion = descripcion.Replace("'", "")
        descripcion = descripcion.Replace(".", "")
        descr = descripcion
        If descripcion.Trim.Length > 50 Then
            descripcion = CADENAS.Truncar(descr, 50)
        Else
            Dim len As Integer = descripcion.Trim.Length
            Dim Longitud As Integer = 50 - len
            Dim nombreZeros, nombreRecortado As String
            Dim lenz As Integer

            nombreZeros = "                                                  "
            nombreRecortado = CADENAS.Truncar(nombreZeros, Longitud)
            descripcion = descripcion.Trim + nombreRecortado

            lenz = descripcion.Length
        End If
        Return descripcion
    End Function

    ''' <summary>
    ''' Sets ESTADO for one branch, matched on both code and company, so a code belonging to another
    ''' company updates no row. Unlike the other writers, it begins no transaction of its own and
    ''' writes no audit record.
    ''' </summary>
    Public Function ActualizarEstado(ByVal codigo As Long, ByVal codEmpresa As Long, ByVal estado As String) As Boolean
        ser.Abrir(sqlc)
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE SUCURSAL SET ESTADO = @ESTADO WHERE CODSUCURSAL = " & codigo & " AND CODEMPRESA = " & codEmpresa & ""
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing estado is stored as an empty string rather than NULL.
            cmd.Parameters.AddWithValue("@ESTADO", If(estado, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            Return True
        Catch ex As Exception
            ' On error the message is shown and False is returned; the Finally block still closes
            ' the connection.
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
