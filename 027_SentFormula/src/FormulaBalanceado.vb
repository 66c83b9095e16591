' Maintains production formulas in SQL Server: a header row in PRODUCCIONFORMULA and numbered
' ingredient lines in PRODUCCIONFORMULADETALLE, plus read queries that return them with product
' and currency data. Every method shares one class-level connection, command, reader and adapter,
' opening the connection through ser and closing it in Finally. Each write method runs its
' statements and an audit entry inside one transaction. It commits only after the last step, rolls
' back on any exception and reports the outcome as a Boolean instead of throwing. The read methods
' fill class-level DataTables and rethrow any error.
Imports System.Data.SqlClient

Public Class FormulaBalanceado

    Private funcion As New Funcion.Funcion()
    Private auditoria As New SentAuditoria.Auditoria()
    Private ser As New BD.ABD
    Private sqlc As New SqlConnection
    ''' <summary>
    ''' One command object serves every method, so each method reassigns its Connection (and
    ''' Transaction for writes) and each statement clears the parameters left by the previous one.
    ''' </summary>
    Private cmd As New SqlCommand
    ''' <summary>
    ''' Holds the transaction of the write in progress and is replaced at the start of each write
    ''' method.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String
    'DataTables
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dtDetalle As New DataTable("DETALLE")
    'Datareaders
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Loop counter and quantity text used by the detail loops of Insertar and Modificar.
    ''' </summary>
    Dim i As Integer
    Dim cantidad As String


    '----------------------MANTENIMIENTO----------------------

    Public Function Insertar(ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        Dim CodFormula As Long
        Call ser.Abrir(sqlc)
        ' The transaction is opened before Try, so a failure here reaches the caller as an
        ' exception instead of a False result.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            'Inserta la formula 
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONFORMULA WITH (UPDLOCK, HOLDLOCK))" & _
                  " INSERT INTO PRODUCCIONFORMULA(CODFORMULA, CODUSUARIO, CODEMPRESA, CODPRODUCTO, FECHAFORMULA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) VALUES(@CODIGO, " & _
                  codUsuario & ", " & codEmpresa & ", " & codProducto & ", @FECHAFORMULA, @RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)" & _
                  "SELECT @CODIGO AS CODFORMULA"
            ' The batch computes the next code as MAX+1, so 7 becomes 8 and an empty table gives
            ' 1. UPDLOCK with HOLDLOCK keeps that range locked until the transaction ends, so a
            ' concurrent insert waits instead of taking the same code. The batch then returns the
            ' code as a one-row result.
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A Nothing date is sent as an empty string rather than as a missing parameter value.
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            ' The reader is closed before the detail inserts, because by default a SqlConnection
            ' rejects new commands while a reader is open on it.
            dr = cmd.ExecuteReader
            While dr.Read
                CodFormula = dr("CODFORMULA")                                                                    ' Recupera el ultimo codigo insertado
            End While
            dr.Close()
            ' Inserta detalle de la formula
            For i = 0 To detalle.Rows.Count - 1
                ' Quantities come with dot thousands separators and a comma decimal. Dropping the
                ' dots and then turning the comma into a dot gives a dot-decimal string, so
                ' "1.234,5" becomes "1234,5" and then "1234.5".
                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & CodFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next i
            ' Cleared so the audit call gets the shared command without the last line's
            ' parameters.
            cmd.Parameters.Clear()

            ' Runs before Commit and receives cmd while it still carries myTrans. The flags 1, 0,
            ' 0 here become 0, 1, 0 in Modificar and 0, 0, 1 in Eliminar.
            Call auditoria.InsertarTabla("Fórmula de Balanceados", CodFormula, codProducto, 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Insertar = True
        Catch ex As Exception
            Try
                ' Rolling back by the name given to BeginTransaction undoes the whole transaction.
                ' A failing rollback is swallowed, and the result is still False.
                myTrans.Rollback("InsertarFormula")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Insertar = False
                End If
            End Try
            Insertar = False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Modificar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        Call ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Numeric values are concatenated into the statement while text values go as
            ' parameters. CODEMPRESA is not touched, so it keeps the value set on insert.
            sql = "UPDATE PRODUCCIONFORMULA SET CODPRODUCTO = " & codProducto & ", FECHAFORMULA = @FECHAFORMULA, " & _
                   "RENDIMIENTO = @RENDIMIENTO, ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE()," & _
                   " CODMONEDA = " & codMoneda & ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            ' Elimina los registros del detalle para volvelos a crear
            sql = ""
            ' The detail is replaced as a whole, so lines are renumbered from 1 in the new table's
            ' order, and any line missing from the table is gone once this commits.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Inserta detalle el detalle actualizado
            For i = 0 To detalle.Rows.Count - 1
                cantidad = detalle.Rows(i).Item("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i).Item("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next i
            cmd.Parameters.Clear()

            Call auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Modificar = True
        Catch ex As Exception
            ' Unlike the other write methods, this one shows the error to the user before the
            ' rollback.
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Modificar = False
                End If
            End Try
            Modificar = False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function Eliminar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            ' Detail lines are deleted before the header, and both deletes plus the audit entry
            ' commit together, so neither part is left on its own when a later step fails. A code
            ' with no rows deletes nothing and still commits.
            sql = ""
            'Elimina el detalle
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Elimina la cabecera
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Call auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Eliminar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Eliminar = False
                End If
            End Try
            Eliminar = False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        'consulta de dataset para Recorrer
        dtCodigo.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""
        ' Although the parameter is named codigo, it filters by company, returning that company's
        ' formula codes in ascending order.
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw

        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtCodigo
    End Function

    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        'consulta de dataset para Recorrer
        dtDescripcion.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""
        ' Because of the inner joins, a formula whose product or currency row is missing returns
        ' no row. Style 103 formats the date as dd/mm/yyyy.
        sql = " SELECT PF.CODFORMULA, " & _
              " PF.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
              " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
              " FROM PRODUCCIONFORMULA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " & _
              " INNER JOIN MONEDA M ON M.CODMONEDA = PF.CODMONEDA " & _
              " WHERE PF.CODFORMULA = " & codigo

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDescripcion)
        Catch ex As Exception
            Throw

        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        'consulta de dataset para Recorrer
        dtDetalle.Rows.Clear()
        Call ser.Abrir(sqlc)
        sql = ""
        ' Rows come back in CODLINEA order, matching the 1-based numbering used when lines are
        ' written. A null average cost is read as 0.
        sql = "SELECT PFD.CODLINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
              " FROM PRODUCCIONFORMULADETALLE PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & " " & _
              " ORDER BY PFD.CODLINEA"

        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtDetalle)
        Catch ex As Exception
            Throw

        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtDetalle
    End Function

    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        Call ser.Abrir(sqlc)
        ' The product table is cleared before filling, so an unknown code returns an empty table.
        ' Errors are passed on to the caller.
        dtProducto.Rows.Clear()
        sql = ""
        ' Returns both the previous and the last cost, with a null average cost read as 0.
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP " & _
              "FROM PRODUCTOS " & _
              "WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            Throw

        Finally
            Call ser.Cerrar(sqlc)
        End Try
        Return dtProducto
    End Function

    Public Function Activar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Sets every formula of the same product to inactive, then reactivates only this one,
            ' leaving it the single active formula for that product. Swapping the two updates
            ' would leave none active. An unknown code makes the subquery null, so neither update
            ' matches a row.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = (SELECT CODPRODUCTO FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' A descriptive text goes where the other methods pass the product code, with the same
            ' 1, 0, 0 flags as an insert.
            Call auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Activar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Activar = False
                End If
            End Try
            Activar = False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function


    Public Function Desactivar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        Call ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' Only this formula changes and others for the same product keep their state, so the
            ' product can end up with no active formula.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            Call auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Desactivar = True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Desactivar = False
                End If
            End Try
            Desactivar = False
        Finally
            Call ser.Cerrar(sqlc)
        End Try
    End Function

End Class
