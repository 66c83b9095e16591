' Stores, changes and deletes a per-branch maximum quantity for a product in SUCURSALLIMITEPROD,
' and reads those limits back. Each write method follows the same order: open the connection,
' start a named ReadCommitted transaction, run the statement, write an audit entry through the
' same command, then commit. If any step fails, the transaction is rolled back and the method
' returns False. Every method reuses the one connection, command, adapter and SQL string held in
' fields, so calls on one instance must not overlap.
Imports System.Data.SqlClient
Public Class sentSucursalLimiteProd
    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' Each read method clears and refills one of these tables and returns that same object rather
    ''' than a new one.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    
	Public Sub New()
		' The command and connection are created once and reused by every method; ser.Abrir must
		' leave sqlc open, because BeginTransaction runs right after it.
		cmd= new SqlCommand()
		sqlc= new SqlConnection()
	End Sub
    Public Function Insertar(ByVal sucursal As Long, ByVal producto As Long, ByVal cantidadmaxima As String, ByVal dessucursal As String, ByVal desproducto As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        ' The transaction name is the savepoint name passed to Rollback below, so the two strings
        ' must stay identical.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = " INSERT INTO SUCURSALLIMITEPROD(CODSUCURSAL, CODPRODUCTO, CANTIDADMAXIMA, CODUSUARIO, CODEMPRESA, FECGRA) VALUES(" & sucursal & ", " & producto & ", @CANTIDADMAXIMA, " & codUsuario & ", " & codEmpresa & ", GETDATE() )"

            cmd.CommandText = sql
            ' Parameters are cleared before adding because the shared command may still hold
            ' parameters from an earlier call; the Clear after executing leaves it empty for the
            ' audit call.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDADMAXIMA", cantidadmaxima)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' The audit call receives the command that carries the open transaction, so whatever
            ' it runs through it commits or rolls back with the insert. The flags are 1,0,0 here,
            ' 0,1,0 in Modificar and 0,0,1 in Eliminar.
            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()

            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' If the rollback itself throws, the method still ends with False, either through
                ' the inner Return or the one after the block.
                myTrans.Rollback("InsertarSucursalLimiteProd")
            Catch ex1 As Exception
                MsgBox(ex1.ToString)
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs after every Return, so the connection is handed to ser.Cerrar on success and on
            ' failure alike.
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function Modificar(ByVal sucursal As Long, ByVal dessucursal As String, ByVal producto As Long, ByVal desproducto As String, ByVal cantidadmaxima As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificaSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The key columns are set to the same values the WHERE clause matches, so only the
            ' quantity, user and timestamp really change. For example, sucursal 3 and producto 10
            ' updates only row (3, 10). CODEMPRESA is not touched.
            sql = "UPDATE SUCURSALLIMITEPROD SET CODSUCURSAL = " & sucursal & ", CODPRODUCTO = " & producto & ", CANTIDADMAXIMA = @CANTIDADMAXIMA, CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE() WHERE CODSUCURSAL = " & sucursal & " and CODPRODUCTO = " & producto & " "
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CANTIDADMAXIMA", cantidadmaxima)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificaSucursalLimiteProd")
            Catch ex1 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            MsgBox(ex.ToString)
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal sucursal As Long, ByVal dessucursal As String, ByVal producto As Long, ByVal desproducto As String, ByVal cantidadmaxima As String, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarSucursalLimiteProd")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Unlike Insertar and Modificar, no message box is shown on failure; the caller only
            ' sees False.
            sql = "DELETE FROM SUCURSALLIMITEPROD WHERE CODSUCURSAL = " & sucursal & " and CODPRODUCTO = " & producto & " "

            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Limite de Producto por Sucursal", "Sucursal =  " & dessucursal & " Producto = " & desproducto & " ", "Cantidad Maxima = " & cantidadmaxima & " ", 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarSucursalLimiteProd")
            Catch ex1 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try

            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Because the same table is returned each time, calling with company 5 and then 7 also
        ' changes the table the first call returned, which now holds company 7's rows.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODSUCURSAL, CODPRODUCTO FROM SUCURSALLIMITEPROD WHERE CODEMPRESA = " & codigo & ""
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            ' A failed query is shown in a message box. The caller gets whatever rows were filled,
            ' usually none.
            da.Fill(dtCodigo)
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function
    Public Function DsRecorrerDescripcion(ByVal sucursal As Long, ByVal producto As Long) As DataTable
        ' A failed query shows a message box and returns the cleared table, so the caller gets no
        ' rows.
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The inner joins drop a limit whose branch or product row is missing, so such a pair
        ' returns no rows. P.CODPRODUCTO equals SL.CODPRODUCTO through the join, so both filters
        ' pick one branch and product pair.
        sql = " SELECT RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, " & _
              "RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
               " RTRIM(P.CODIGOBARRA) AS NUMPRODUCTO, " & _
              "RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              "SL.CANTIDADMAXIMA AS CANTIDADMAXIMA " & _
              " FROM SUCURSALLIMITEPROD SL " & _
              " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = SL.CODSUCURSAL " & _
              " INNER JOIN PRODUCTOS  P ON P.CODPRODUCTO = SL.CODPRODUCTO " & _
              " WHERE SL.CODSUCURSAL = " & sucursal & " AND P.CODPRODUCTO = " & producto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            MsgBox(ex.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function
End Class
