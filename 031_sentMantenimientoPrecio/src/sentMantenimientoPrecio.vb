' Stores, changes and deletes rows of the PRECIO table, each keyed by product, branch, client
' type, currency, priority and company, and reads product and price data for a maintenance screen.
' Every method opens the connection through ser.Abrir and closes it through ser.Cerrar in a
' Finally block. The write methods run one statement inside a named ReadCommitted transaction and
' return True after commit or False after rollback. One SqlConnection, SqlCommand, sql string and
' set of DataTables are shared by all calls on an instance, so calls on one instance must not
' overlap. The lookup methods hand back the same table objects, which are cleared and refilled on
' the next call.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class sentMantenimientoPrecio

    Private funcion As New Funcion.Funcion
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    Private cmd As New SqlCommand
    ''' <summary>
    ''' Holds the transaction of the write in progress; each write method replaces it before using
    ''' it.
    ''' </summary>
    Dim myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' These cached tables are returned by reference, so a caller still holding an earlier result
    ''' sees it emptied and refilled by the next call.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    Private ds As DataSet
    Private dt As New DataTable("RESULTADO")

    ''' <summary>
    ''' Adds one price row and returns True once it is committed. A failing statement is rolled back
    ''' and gives False, but an error from ser.Abrir or BeginTransaction happens before the Try and
    ''' reaches the caller instead.
    ''' </summary>
    Public Function Insertar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean

        ' Turns comma-decimal text into dot-decimal: "1.234,50" loses its dots to become
        ' "1234,50", then becomes "1234.50". Swapping the two steps would give "1.234.50" and then
        ' "123450".
        PrecioVenta = PrecioVenta.Replace(".", "")
        PrecioVenta = PrecioVenta.Replace(",", ".")

        ser.Abrir(sqlc)
        ' The transaction is named so that the Catch block can roll it back by the same name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarPrecio")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = "" 'vacia la cadena 
            sql = "INSERT INTO PRECIO(CODPRODUCTO, CODSUCURSAL, CODTIPOCLIENTE, CODMONEDA," & _
                  "CODEMPRESA, PRECIOVENTA,CODPRIORIDAD ,CODUSUARIO, FECGRA) VALUES (" & CodProducto & ", " & Codigo_Sucursal & _
                ", " & CodTipoCliente & ", " & _
                  CodMoneda & ", " & Codigo_Empresa & ", @PrecioVenta, " & CodPrioridad & "," & Codigo_Usuario & ", GETDATE ())"


            cmd.CommandText = sql
            ' The command object is reused, so parameters from an earlier call are cleared before
            ' the price is bound again.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PrecioVenta", PrecioVenta)
            cmd.ExecuteNonQuery()


            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' If the rollback itself raises a SqlException, both branches return False; any other
            ' exception type from Rollback leaves the function, and Finally still closes the
            ' connection.
            Try
                myTrans.Rollback("InsertarPrecio")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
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

    ''' <summary>
    ''' Deletes the price row matching all six key columns. The affected row count is not checked,
    ''' so a key that matches nothing still commits and returns True.
    ''' </summary>
    Public Function Eliminar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = "" 'vacia la cadena 

            sql = "DELETE FROM PRECIO WHERE CODSUCURSAL=" & Codigo_Sucursal & " AND CODPRODUCTO=" & CodProducto & _
            " AND CODTIPOCLIENTE=" & CodTipoCliente & " AND CODPRIORIDAD = " & CodPrioridad & " AND CODMONEDA = " & CodMoneda & _
            " AND CODEMPRESA=" & Codigo_Empresa & ""


            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarPrecios")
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

    ''' <summary>
    ''' Removes every price of one product in one company, across all branches, client types,
    ''' currencies and priorities, in a single transaction.
    ''' </summary>
    Public Function EliminarTodo(ByVal CodProducto As Long, ByVal Codigo_Empresa As Long) As Boolean

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarTodosPrecios")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = "" 'vacia la cadena 

            sql = "DELETE FROM PRECIO WHERE CODPRODUCTO=" & CodProducto & " AND CODEMPRESA=" & Codigo_Empresa & " "


            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarTodosPrecios")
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

    ''' <summary>
    ''' Sets a new price and stamps FECGRA on the row matching the same six-column key that Insertar
    ''' writes. The price text is normalized as in Insertar, and a key with no row updates nothing
    ''' but still returns True.
    ''' </summary>
    Public Function Modificar(ByVal CodProducto As Long, ByVal CodTipoCliente As Long, ByVal CodMoneda As Long, ByVal CodPrioridad As Long, ByVal Codigo_Sucursal As Long, ByVal PrecioVenta As String, ByVal Codigo_Usuario As Long, ByVal Codigo_Empresa As Long) As Boolean

        PrecioVenta = PrecioVenta.Replace(".", "")
        PrecioVenta = PrecioVenta.Replace(",", ".")

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarPrecio")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = "" 'vacia la cadena 
            sql = "UPDATE PRECIO SET PRECIOVENTA = @PrecioVenta , FECGRA = GETDATE() WHERE codempresa = " & Codigo_Empresa & _
                    " and codsucursal = " & Codigo_Sucursal & " and codproducto = " & CodProducto & " and codtipocliente = " & CodTipoCliente & " and codmoneda = " & CodMoneda & _
                    " and codprioridad = " & CodPrioridad & " "

            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@PrecioVenta", PrecioVenta)
            cmd.ExecuteNonQuery()

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ModificarPrecio")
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

    Public Function DsRecorrerCodigo(ByVal Codigo_Empresa As Long) As DataTable

        ' Fill appends to whatever the table already holds, so old rows are removed first to keep
        ' results from piling up across calls.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Only products whose PRODUCTOACTIVO flag equals 1 are listed.
        sql = "SELECT CODPRODUCTO FROM PRODUCTOS WHERE CODEMPRESA = " & Codigo_Empresa & " AND PRODUCTOACTIVO = 1"

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            da = New SqlDataAdapter(cmd)

            ' The caller gets the table as filled, empty when nothing was read. Errors are passed on
            ' to the caller.
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    ''' <summary>
    ''' Returns one product's code, barcode and description with trailing spaces trimmed. The table
    ''' is empty when nothing matches, and errors are rethrown to the caller.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo_de_busqueda As Long, ByVal empcodigo As Long) As DataTable

        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODPRODUCTO, RTRIM(CODIGOBARRA) AS CODIGOBARRA, RTRIM(DESPRODUCTO) AS DESPRODUCTO FROM  PRODUCTOS WHERE CODPRODUCTO = " & codigo_de_busqueda & _
            " AND CODEMPRESA = " & empcodigo & ""

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch e As Exception
            Throw

        Finally
            ser.Cerrar(sqlc)

        End Try
        Return dtDescripcion


    End Function

    ''' <summary>
    ''' Reports whether the company has any price row for the product code. Because COUNT is never
    ''' negative, exactly one CASE branch applies, so Existe is always the text 'True' or 'False'.
    ''' </summary>
    Public Function ExistePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Empresa As Long) As Boolean
        ser.Abrir(sqlc)
        sql = ""

        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & _
               " and codproducto = @CodProducto) <= 0 " & _
           " then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & _
               " and codproducto = @CodProducto" & _
           ") > 0  then 'True' end as Existe "

        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.Parameters.Clear()
            ' A Nothing code is sent as an empty string, so the parameter always carries a value.
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            dr = cmd.ExecuteReader
            ' Errors while reading are swallowed by the bare Catch. The function then ends without
            ' a Return and yields the default False. Errors from ExecuteReader have no Catch and
            ' reach the caller.
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch
            Finally
                ' The reader is closed here, before the outer Finally closes its connection.
                dr.Close()
            End Try

        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same check as ExistePrecio, narrowed to the full key of branch, client type, currency and
    ''' priority used by Insertar, Modificar and Eliminar.
    ''' </summary>
    Public Function ExisteDetallePrecio(ByVal Codigo_Producto As String, ByVal Codigo_Sucursal As Long, ByVal Codigo_Empresa As Long, ByVal Codigo_TipoCliente As Long, ByVal Codigo_Moneda As Long, ByVal Codigo_Prioridad As Long) As Boolean
        ser.Abrir(sqlc)

        sql = ""

        sql = "select case when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & _
               " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & _
               " and codprioridad = " & Codigo_Prioridad & " and codtipocliente = " & Codigo_TipoCliente & " and codmoneda = " & Codigo_Moneda & _
               ") <= 0 " & _
               " then 'False' when (SELECT count(*) as cantidad FROM PRECIO where codempresa = " & Codigo_Empresa & _
               " and CODPRODUCTO = @CodProducto and codsucursal = " & Codigo_Sucursal & _
               " and codtipocliente = " & Codigo_TipoCliente & " and codprioridad = " & Codigo_Prioridad & " and codmoneda = " & Codigo_Moneda & _
           ") > 0  then 'True' end as Existe "


        Try
            cmd.CommandText = sql
            cmd.Connection = sqlc
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@CodProducto", If(Codigo_Producto, ""))
            dr = cmd.ExecuteReader
            Try
                dr.Read()
                If dr.Item("Existe") = "True" Then
                    Return True
                Else
                    Return False
                End If
            Catch
            Finally
                dr.Close()
            End Try

        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function


    ''' <summary>
    ''' Lists every price of a product with the codes and descriptions of its client type, branch,
    ''' currency and priority, plus the product's barcode and description and its IVA COHEFICIENTE.
    ''' All joins are inner joins, so a price whose related row is missing in any joined table is
    ''' left out. PRECIOVENTABRUTO comes back as 0 from the query.
    ''' </summary>
    Public Function CargarPrecio(ByVal codigo_de_busqueda As Long, ByVal canDecimales As Integer, ByVal empcodigo As Long) As DataTable

        dt.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""

        sql = "SELECT PR.CODTIPOCLIENTE, RTRIM(TC.NUMTIPOCLIENTE) AS NUMTIPOCLIENTE, RTRIM(TC.DESTIPOCLIENTE) " & _
           "AS DESTIPOCLIENTE, PR.CODSUCURSAL,RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL,RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, PR.CODMONEDA, " & _
        "RTRIM(M.NUMMONEDA) AS NUMMONEDA,  RTRIM(M.DESMONEDA) AS DESMONEDA, PR.CODPRIORIDAD,RTRIM(PP.NUMPRIORIDAD) AS NUMPRIORIDAD," & _
        "RTRIM(PP.DESPRIORIDAD) AS DESPRIORIDAD, PR.CODPRODUCTO,RTRIM(PO.CODIGOBARRA) AS CODIGOBARRA,RTRIM(PO.DESPRODUCTO) AS DESPRODUCTO, " & _
        "PR.CODUSUARIO, PR.CODEMPRESA, PR.PRECIOVENTA AS PRECIOVENTANETO, 0 AS PRECIOVENTABRUTO, I.COHEFICIENTE AS COHEFICIENTE, PR.FECGRA, " & _
        "M.DECIMALES FROM PRECIO PR INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL INNER JOIN MONEDA M ON PR.CODMONEDA = " & _
                "M.CODMONEDA INNER JOIN TIPOCLIENTE TC ON PR.CODTIPOCLIENTE = TC.CODTIPOCLIENTE INNER JOIN PRECIOPRIORIDAD PP ON PR.CODPRIORIDAD = " & _
                "PP.CODPRIORIDAD INNER JOIN PRODUCTOS PO ON PR.CODPRODUCTO = PO.CODPRODUCTO INNER JOIN IVA I ON PO.CODIVA = I.CODIVA WHERE PR.CODPRODUCTO = " & codigo_de_busqueda & _
                " AND PR.CODEMPRESA = " & empcodigo & ""


        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
        Catch e As Exception
            ' Errors are shown in a message box and not rethrown, so the caller gets the table
            ' with whatever rows were filled, possibly none.
            MsgBox(e.ToString)

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dt

    End Function

End Class
