' Keeps supplier rows in the PROVEEDOR table. Insert, update and delete each run in their own
' named transaction and write an audit entry through the same command before committing, then
' report success as a Boolean. The read methods clear and refill class-level DataTables, so a
' table returned earlier changes on the next call. Every method opens sqlc through ser at the
' start and closes it in Finally. Because cmd, sql, da, dr and myTrans are shared fields, calls on
' one instance must not overlap.
Imports System.Data.SqlClient

Public Class Proveedor

#Region "Variables"

    '--OBJETOS PERSONALIZADOS
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD

    'INTERFAZ CON SQL
    Private sqlc As New SqlClient.SqlConnection
    ''' <summary>
    ''' Reused by every method. The write methods clear its parameters after executing and again in
    ''' Finally, so names left by a failed call cannot clash with the next call's AddWithValue.
    ''' </summary>
    Private cmd As New SqlClient.SqlCommand
    ''' <summary>
    ''' Replaced on each write call. Its Catch block reads it to roll back.
    ''' </summary>
    Private myTrans As SqlClient.SqlTransaction

    'VARIABLES GENERALES
    Private sql As String

    'VARIABLES DE TABLAS
    Private dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' Each reading method clears the rows of its own table and fills the same instance again, so
    ''' callers share one reference per table.
    ''' </summary>
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtZona As New DataTable("ZONA")

    Private dr As SqlDataReader
    Private da As SqlDataAdapter

#End Region

#Region "INSERT"

    Public Function Insertar(ByVal numproveedor As String, ByVal apellido As String, ByVal nombre As String, ByVal dni As String, ByVal ruc As String, ByVal direccion As String, ByVal codzona As Long, ByVal telefono As String, ByVal celular As String, ByVal fax As String, ByVal mail As String, ByVal web As String, ByVal codcuenta As String, ByVal obs As String, ByVal timbrado As String, ByVal validez As String, ByVal exento As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ' Val reads only leading digits, so empty, "0" or non-numeric text gives 0. The value is
        ' then turned into the NULL marker, which the parameter step stores as DBNull.Value
        ' instead of an account code.
        If Val(codcuenta) = 0 Then codcuenta = "NULL"


        ser.Abrir(sqlc) ' ABRIR CONEXION

        ' The name given here must match the one passed to Rollback in the Catch.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The new code is MAX+1, read under UPDLOCK, HOLDLOCK so concurrent inserts cannot
            ' take the same maximum. With codes 1 to 7 the row gets 8, and an empty table gives 1.
            ' VALIDEZ starts as NULL so the optional statement appended below can set it in the
            ' same batch, where @CODIGO is still in scope.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODPROVEEDOR), 0) + 1 FROM PROVEEDOR WITH (UPDLOCK, HOLDLOCK)) INSERT INTO PROVEEDOR(CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, NUMCEDULA, RUC, DIRECCION, CODZONA, TELEFONO, CELULAR, FAX, EMAIL, WEB, CODPLANCUENTA, OBSERVACION, CODUSUARIO, CODEMPRESA, FECGRA, NROTIMBRADO, VALIDEZ, EXENTO) VALUES(@CODIGO, @NUMPROVEEDOR, @NOMBRE, @APELLIDO, @NUMCEDULA, @RUC, @DIRECCION, " & codzona & ", @TELEFONO, @CELULAR, @FAX, @EMAIL, @WEB, @CODPLANCUENTA, @OBSERVACION, " & codUsuario & ", " & codEmpresa & ", GETDATE(), @NROTIMBRADO, NULL, " & exento & " )"

            ' If(x, "") turns Nothing into an empty string, so the column gets '' rather than
            ' NULL. A Nothing value would leave the parameter unsupplied at execution.
            cmd.Parameters.AddWithValue("@NUMPROVEEDOR", If(numproveedor, ""))
            cmd.Parameters.AddWithValue("@NOMBRE", If(nombre, ""))
            cmd.Parameters.AddWithValue("@APELLIDO", If(apellido, ""))
            cmd.Parameters.AddWithValue("@NUMCEDULA", If(dni, ""))
            cmd.Parameters.AddWithValue("@RUC", If(ruc, ""))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@FAX", If(fax, ""))
            cmd.Parameters.AddWithValue("@EMAIL", If(mail, ""))
            cmd.Parameters.AddWithValue("@WEB", If(web, ""))
            If codcuenta = "NULL" Then
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", codcuenta)
            End If
            cmd.Parameters.AddWithValue("@OBSERVACION", If(obs, ""))
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(timbrado, ""))

            ' In VB, Nothing = "" is True, so both empty and Nothing skip the VALIDEZ update. The
            ' string is converted to the column type by the server.
            If validez <> "" Then
                sql = sql & "UPDATE PROVEEDOR SET VALIDEZ = @VALIDEZ WHERE CODPROVEEDOR = @CODIGO "
                cmd.Parameters.AddWithValue("@VALIDEZ", validez)
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Cleared before the audit call, so auditoria receives cmd still bound to the
            ' transaction but without the supplier parameters.
            cmd.Parameters.Clear()

            'INSERCION EN TABLA AUDITORIA
            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 1, 0, 0, codUsuario, codEmpresa, cmd)


            ' Commits only after both the supplier statement and the audit call succeed. A failure
            ' in either one rolls back both.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' If Rollback throws while myTrans still has a connection, the method returns
                ' False without a message. If the connection is gone, it falls through to show the
                ' original error.
                myTrans.Rollback("InsertarProveedor")
            Catch exRoll As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ' Runs on success and failure alike, so no parameter stays on the shared cmd.
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc) 'CERRAR CONEXION
        End Try

    End Function

#End Region

#Region "UPDATE"

    Public Function Modificar(ByVal codigo As Long, ByVal numproveedor As String, ByVal apellido As String, ByVal nombre As String, ByVal dni As String, ByVal ruc As String, ByVal direccion As String, ByVal codzona As Long, ByVal telefono As String, ByVal celular As String, ByVal fax As String, ByVal mail As String, ByVal web As String, ByVal codcuenta As String, ByVal obs As String, ByVal timbrado As String, ByVal validez As String, ByVal exento As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ' Same zero-to-NULL rule for the account as in Insertar.
        If Val(codcuenta) = 0 Then codcuenta = "NULL"

        ser.Abrir(sqlc) ' ABRIR CONEXION

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' NUMPROVEEDOR is not updated, and numproveedor only feeds the audit text. VALIDEZ is
            ' reset to NULL each time and set again only when a value is given. codzona,
            ' codUsuario, codEmpresa, exento and codigo are numeric and joined into the text
            ' directly.
            sql = "UPDATE PROVEEDOR SET NOMBRE = @NOMBRE, APELLIDO = @APELLIDO, NUMCEDULA = @NUMCEDULA , RUC = @RUC, DIRECCION = @DIRECCION, CODZONA = " & codzona & " , TELEFONO = @TELEFONO, CELULAR = @CELULAR, FAX = @FAX, EMAIL = @EMAIL, WEB = @WEB, CODPLANCUENTA = @CODPLANCUENTA, OBSERVACION = @OBSERVACION, CODUSUARIO = " & codUsuario & ", CODEMPRESA = " & codEmpresa & ", FECGRA = GETDATE(), NROTIMBRADO = @NROTIMBRADO, VALIDEZ = NULL, EXENTO = " & exento & " " _
                    & " WHERE CODPROVEEDOR = " & codigo & ""

            cmd.Parameters.AddWithValue("@NOMBRE", If(nombre, ""))
            cmd.Parameters.AddWithValue("@APELLIDO", If(apellido, ""))
            cmd.Parameters.AddWithValue("@NUMCEDULA", If(dni, ""))
            cmd.Parameters.AddWithValue("@RUC", If(ruc, ""))
            cmd.Parameters.AddWithValue("@DIRECCION", If(direccion, ""))
            cmd.Parameters.AddWithValue("@TELEFONO", If(telefono, ""))
            cmd.Parameters.AddWithValue("@CELULAR", If(celular, ""))
            cmd.Parameters.AddWithValue("@FAX", If(fax, ""))
            cmd.Parameters.AddWithValue("@EMAIL", If(mail, ""))
            cmd.Parameters.AddWithValue("@WEB", If(web, ""))
            If codcuenta = "NULL" Then
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", DBNull.Value)
            Else
                cmd.Parameters.AddWithValue("@CODPLANCUENTA", codcuenta)
            End If
            cmd.Parameters.AddWithValue("@OBSERVACION", If(obs, ""))
            cmd.Parameters.AddWithValue("@NROTIMBRADO", If(timbrado, ""))

            If validez <> "" Then
                ' Appended to the same batch, so the reset and the new value are applied in one
                ' execution.
                sql = sql & "UPDATE PROVEEDOR SET VALIDEZ = @VALIDEZ WHERE CODPROVEEDOR = " & codigo & " "
                cmd.Parameters.AddWithValue("@VALIDEZ", validez)
            End If

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            'INSERCION EN TABLA AUDITORIA
            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 0, 1, 0, codUsuario, codEmpresa, cmd)

            ' The audit call differs from Insertar's only in the flag triple: 0, 1, 0 here against
            ' 1, 0, 0.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarProveedor")
            Catch exRoll As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            cmd.Parameters.Clear()
            ser.Cerrar(sqlc) 'CERRAR CONEXION
        End Try

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Adds no parameters, so there is nothing to clear. Unlike the other write methods it shows no
    ''' message on failure and only returns False.
    ''' </summary>
    Public Function Eliminar(ByVal codigo As Long, ByVal numproveedor As String, ByVal dni As String, ByVal ruc As String, ByVal apellido As String, ByVal nombre As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc) ' ABRIR CONEXION

        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarProveedor")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM PROVEEDOR WHERE CODPROVEEDOR = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            'INSERCION EN TABLA AUDITORIA
            auditoria.InsertarTabla("Proveedor", "Codigo = " & numproveedor & " DNI = " & dni & " RUC = " & ruc, apellido & " " & nombre, 0, 0, 1, codUsuario, codEmpresa, cmd)

            ' Reached only after the DELETE and the audit call with flags 0, 0, 1 succeed.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarProveedor")
            Catch exRoll As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc) 'CERRAR CONEXION
        End Try

    End Function

#End Region

#Region "VISUALIZACION DE DATA"

    ''' <summary>
    ''' Filters on CODEMPRESA, so codigo is a company code and the result lists the supplier codes
    ''' of that company.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable

        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        da = New SqlDataAdapter

        sql = ""
        sql = "SELECT CODPROVEEDOR FROM PROVEEDOR WHERE CODEMPRESA = " & codigo & ""

        Try
            'Paso la Consulta al Comando
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)

        Catch ex As Exception
            ' Rethrows to the caller after the rows were already cleared, so dtCodigo stays empty.
            ' Finally still closes the connection.
            Throw

        Finally
            ser.Cerrar(sqlc)
        End Try


        Return dtCodigo

    End Function

    ''' <summary>
    ''' Returns at most one row for the supplier code given.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable

        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' The left joins keep a supplier with no zone or account. Such a row gets CODZONA 0 and
        ' CUENTAPROVEEDOR 0, matching the 0-to-NULL rule used when saving. VALIDEZ uses style 103
        ' (dd/mm/yyyy) and becomes '' when NULL.
        sql = "SELECT P.CODPROVEEDOR AS CODPROVEEDOR, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.NOMBRE) AS NOMBRE, RTRIM(P.APELLIDO) AS APELLIDO, RTRIM(P.NUMCEDULA) AS NUMCEDULA, RTRIM(P.RUC) AS RUC, ISNULL(RTRIM(P.DIRECCION), ' ') AS DIRECCION, RTRIM(P.TELEFONO) AS TELEFONO, RTRIM(P.CELULAR) AS CELULAR, RTRIM(P.FAX) AS FAX, ISNULL(RTRIM(P.EMAIL), ' ') AS EMAIL, ISNULL(RTRIM(P.WEB), ' ') AS WEB, ISNULL(Z.CODZONA, 0) AS CODZONA, ISNULL(RTRIM(Z.NUMZONA), '') AS NUMZONA, ISNULL(RTRIM(Z.DESZONA), '') AS DESZONA, ISNULL(PC.CODPLANCUENTA, 0) AS CUENTAPROVEEDOR, ISNULL(RTRIM(PC.NUMPLANCUENTA), ' ') AS NUMCUENTAPROVEEDOR, ISNULL(RTRIM(PC.DESPLANCUENTA), ' ') AS DESCUENTAPROVEEDOR, RTRIM(P.OBSERVACION) AS OBSERVACION, RTRIM(P.NROTIMBRADO) AS TIMBRADO, ISNULL(CONVERT(VARCHAR(10),P.VALIDEZ,103),'') AS VALIDEZ,  ISNULL(P.EXENTO,0) AS EXENTO FROM PROVEEDOR P LEFT OUTER JOIN ZONA Z ON P.CODZONA = Z.CODZONA LEFT OUTER JOIN PLANCUENTAS PC ON P.CODPLANCUENTA = PC.CODPLANCUENTA WHERE P.CODPROVEEDOR = " & codigo & " "

        Try
            'Paso la Consulta al Comando
            cmd.Connection = sqlc
            cmd.CommandText = sql

            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)

        Catch ex As Exception
            ' The error is shown and the method still returns dtDescripcion, possibly empty.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try


        Return dtDescripcion

    End Function

    ''' <summary>
    ''' Lists the zones of one company for selection, with CODIGO as the value to pass back as
    ''' codzona.
    ''' </summary>
    Public Function Zona(ByVal codEmpresa As Long) As DataTable

        dtZona.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        ' DESCRIPCION reads zone / country / department / city. The inner joins drop zones lacking
        ' a city, department or country.
        sql = "SELECT (RTRIM(Z.DESZONA)+' / '+RTRIM(P.DESPAIS)+' / '+RTRIM(D.DESDEPARTAMENTO)+' / '+RTRIM(C.DESCIUDAD)) AS DESCRIPCION, Z.CODZONA AS CODIGO FROM ZONA Z INNER JOIN CIUDAD C ON Z.CODCIUDAD = C.CODCIUDAD INNER JOIN DEPARTAMENTO D ON C.CODDEPARTAMENTO = D.CODDEPARTAMENTO  INNER JOIN PAIS P ON D.CODPAIS = P.CODPAIS WHERE Z.CODEMPRESA = " & codEmpresa & " ORDER BY Z.DESZONA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            ' Errors are passed on to the caller.
            da.Fill(dtZona)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtZona

    End Function

    ''' <summary>
    ''' Gives the highest numeric NUMPROVEEDOR of the company. Long is converted to String on
    ''' return, so values "5", "12" and "A3" yield "12", and no numeric rows yield "0".
    ''' </summary>
    Public Function UltimoNumero(ByVal codEmpresa As Long) As String

        Dim numero As Long

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT ISNULL(MAX(CAST(NUMPROVEEDOR AS NUMERIC(10))), 0) AS ULTIMO FROM PROVEEDOR WHERE ISNUMERIC(NUMPROVEEDOR) = 1 AND CODEMPRESA = " & codEmpresa & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            dr = cmd.ExecuteReader()
            While dr.Read
                ' The aggregate always returns one row, so the loop reads it once.
                numero = dr("ULTIMO")
            End While
        Catch ex As Exception
            ' After an error numero stays 0, so the method returns "0".
            MsgBox(ex.ToString)
        Finally
            ' Closes the reader before the connection.
            If dr IsNot Nothing Then dr.Close()
            ser.Cerrar(sqlc)
        End Try

        Return numero

    End Function

#End Region

End Class
