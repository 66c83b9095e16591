' Keeps the VEHICULOS table and reads vehicle and driver lists for the caller. Insertar, Modificar
' and Eliminar each open the shared connection, start a named transaction, and run their statement
' through the shared command. Each then hands that same command to the audit object before
' committing, or rolls back on error. The read methods fill DataTables or a DataSet through the
' same command and adapter fields and close the connection afterward. Every method reuses the
' class-level fields, so calls on one instance must not overlap.
Imports System.Data
Imports System.Data.SqlClient

Public Class Vehiculos

    Dim funcion As New Funcion.Funcion
    'Creamos instancia de la clase de auditoría
    Dim auditoria As New SentAuditoria.Auditoria
    Dim ser As New BD.ABD
    'Instanciamos los datatables con que trabajaremos
    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtCargarChofer As New DataTable("CHOFER")
    Dim cmd As New SqlCommand
    'Instanciamos al SqlCommand y al SqlConnection

    Dim sqlc As New SqlConnection
    ''' <summary>
    ''' Set again by each write method. The catch blocks read it to roll back the transaction that
    ''' method began.
    ''' </summary>
    Dim myTrans As SqlTransaction 'Creamos una variable de transacción
    Dim sql As String
    Dim dr As SqlDataReader
    'Instanciamos el Sql Data Adapter
    Dim da As SqlDataAdapter

    '=========================================================================
    'Función para insertar datos
    '=========================================================================
    Public Function Insertar(ByVal codigo As String, ByVal descripcion As String, ByVal propietario As String, ByVal codChofer As Long, _
                             ByVal chapa As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        ' BeginTransaction needs an open connection, so Abrir must come first. The name given here
        ' is the one passed to Rollback in the catch.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarVehiculos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""

            'Insertamos los datos en la tabla VEHICULOS
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODVEHICULO), 0) + 1 FROM VEHICULOS WITH (UPDLOCK, HOLDLOCK)) INSERT INTO VEHICULOS(CODVEHICULO, NUMVEHICULO, DESVEHICULO, PROPIEDAD, CODCHOFER, CHAPANRO, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(@CODIGO, @NUMVEHICULO, @DESVEHICULO, @PROPIEDAD, " & codChofer & ", @CHAPANRO,  " & codUsuario & ", " & codEmpresa & ", GETDATE() )"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing argument is sent as an empty string rather than a null parameter value.
            cmd.Parameters.AddWithValue("@NUMVEHICULO", If(codigo, ""))
            cmd.Parameters.AddWithValue("@DESVEHICULO", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PROPIEDAD", If(propietario, ""))
            cmd.Parameters.AddWithValue("@CHAPANRO", If(chapa, ""))
            cmd.ExecuteNonQuery()
            ' The command is shared and goes next to the audit call, so these parameters are
            ' dropped before it is reused.
            cmd.Parameters.Clear()
            ' Receives the command that still holds this connection and transaction. Insertar
            ' passes the flags 1,0,0, Modificar 0,1,0 and Eliminar 0,0,1.
            auditoria.InsertarTabla("Vehiculos", codigo, descripcion & " " & chapa, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Insertar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("InsertarVehiculos")
            Catch excepcion As Exception
                ' Whether the rollback fails or not, the result is False, and Finally still closes
                ' the connection after Exit Function.
                If Not myTrans.Connection Is Nothing Then
                    Insertar = False
                    Exit Function
                End If
            End Try
            Insertar = False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    '=========================================================================
    'Función para modificar datos
    '=========================================================================
    Public Function Modificar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codchofer As Long, _
                              ByVal propiedad As String, ByVal chapa As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarVehiculos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            'Modificamos el registro seleccionado de la tabla VEHICULOS
            sql = "UPDATE VEHICULOS SET DESVEHICULO = @DESVEHICULO, CODCHOFER = " & codchofer & ", PROPIEDAD = @PROPIEDAD, CHAPANRO = @CHAPANRO, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODVEHICULO = " & codigo & ""

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@DESVEHICULO", If(descripcion, ""))
            cmd.Parameters.AddWithValue("@PROPIEDAD", If(propiedad, ""))
            cmd.Parameters.AddWithValue("@CHAPANRO", If(chapa, ""))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            auditoria.InsertarTabla("Vehiculos", numcodigo, descripcion & "  " & chapa, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Modificar = True

        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarVehiculos")
            Catch excepcion As Exception
                If Not myTrans.Connection Is Nothing Then
                    Modificar = False
                    Exit Function
                End If
            End Try
            ' Unlike Insertar and Eliminar, this method shows the full exception text before
            ' returning False.
            MsgBox(ex.ToString)
            Modificar = False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function

    '=========================================================================
    'Función para eliminar datos
    '=========================================================================
    Public Function Eliminar(ByVal codigo As Long, ByVal numcodigo As String, ByVal descripcion As String, ByVal codUsuario As Long, _
                             ByVal codEmpresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarVehiculos")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            'Eliminamos los datos en la tabla VEHICULOS
            sql = "DELETE FROM VEHICULOS WHERE CODVEHICULO = " & codigo & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            auditoria.InsertarTabla("Vehiculos", numcodigo, descripcion, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarVehiculos")
            Catch excepcion As Exception
                If Not myTrans.Connection Is Nothing Then
                    Eliminar = False
                    Exit Function
                End If
            End Try
            Eliminar = False
        Finally
            ser.Cerrar(sqlc)
        End Try

    End Function


    '=========================================================================
    'Función para devolver una tabla con solo los códigos de la tabla VEHICULOS
    '=========================================================================
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        'Antes de llenar la tabla la limpiamos para que no se dupliquen los datos
        'al volver a recorrer la tabla
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The argument is compared with CODEMPRESA, so the table holds every vehicle code of one
        ' company.
        sql = "SELECT CODVEHICULO FROM VEHICULOS WHERE CODEMPRESA = " & codigo & ""
        ' Errors are passed on to the caller.
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            ' Rethrowing with Throw keeps the original stack trace, and Finally still closes the
            ' connection.
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    '=========================================================================
    'Función para devolver la descripción 
    '=========================================================================
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        'Antes de llenar la tabla la limpiamos para que no se dupliquen los datos
        'al volver a recorrer la tabla
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Returns at most the row whose CODVEHICULO matches. The driver code comes back under the
        ' column CHOFER and the plate as CHAPA, with spaces trimmed.
        sql = "SELECT CODCHOFER AS CHOFER, RTRIM(NUMVEHICULO) AS NUMVEHICULO, RTRIM(DESVEHICULO) AS DESVEHICULO, RTRIM(PROPIEDAD) AS PROPIEDAD, RTRIM(LTRIM(CHAPANRO)) AS CHAPA FROM VEHICULOS WHERE CODVEHICULO = " & codigo & ""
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

    '=========================================================================
    'Función para retornar Chofer
    '=========================================================================
    Function CHOFER(ByVal codempresa As Long) As DataSet
        Dim ds As New DataSet
        Dim oSqlCon As New SqlConnection
        ' This replaces the shared field with a new instance, so later calls on this object use it
        ' too. This overload of Abrir returns the connection instead of taking one.
        ser = New BD.ABD
        oSqlCon = ser.Abrir
        da = New SqlDataAdapter
        sql = ""
        ' If NUMCEDULA is NULL, the whole DESCRIPCION is NULL under SQL Server's default null
        ' concatenation. ORDER BY can use the alias, so rows sort by the combined text.
        sql = "SELECT CODCHOFER AS CODIGO, RTRIM(LTRIM(DESCHOFER)) + ' C.I.N. ' + NUMCEDULA AS DESCRIPCION FROM CHOFERES WHERE CODEMPRESA = " & codempresa & " ORDER BY DESCRIPCION"
        Try
            cmd.Connection = oSqlCon
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)
        Catch ex As Exception
            ' Errors are shown to the user and not thrown, so the caller gets an empty or partly
            ' filled DataSet.
            MsgBox(ex.Message)
        Finally
            ser.Cerrar(oSqlCon)
        End Try
        Return ds
    End Function
End Class
