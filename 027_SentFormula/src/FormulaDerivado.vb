' Writes and reads formulas, each stored as one header row in PRODUCCIONDERIVADOFORMULA and
' numbered lines in PRODUCCIONDERIVADOFORMULADETALLE. Each write method opens the shared
' connection through ser and starts a named ReadCommitted transaction. It runs every statement on
' the one shared SqlCommand, writes an audit record through that same command, then commits. Any
' exception rolls back and yields False, and Finally closes the connection. Read methods clear a
' class-level DataTable, refill it and return that same object, so a later call on the instance
' overwrites a table the caller still holds. Connection, command, transaction and loop index are
' fields, so one instance must not serve two calls at once.
Imports System.Data
Imports System.Data.SqlClient
Imports BD
Imports Funcion
Imports SentAuditoria

Public Class FormulaDerivado
    Private objFuncion As New Funcion.Funcion
    Private objAuditoria As New SentAuditoria.Auditoria
    ''' <summary>
    ''' Opens sqlc at the start of every method and closes it in each Finally block.
    ''' </summary>
    Private ser As New ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Replaced by each write method; it is also handed to the audit call through cmd.Transaction.
    ''' </summary>
    Private myTrans As SqlTransaction
    Private sql As String
    ''' <summary>
    ''' These four tables are reused across calls and emptied at the start of the method that fills
    ''' them.
    ''' </summary>
    Private dtCodigo As New DataTable("CODIGO")
    Private dtDescripcion As New DataTable("DESCRIPCION")
    Private dtDetalle As New DataTable("DETALLE")
    Private dtProducto As New DataTable("PRODUCTO")
    Private dr As SqlDataReader
    Private da As SqlDataAdapter
    ''' <summary>
    ''' Loop index kept as a field, shared by Insertar and Modificar.
    ''' </summary>
    Private i As Integer
    ''' <summary>
    ''' Holds one detail quantity after conversion to dot-decimal text.
    ''' </summary>
    Private cantidad As String

    ''' <summary>
    ''' One command and one connection object are reused for every call; ser.Abrir opens the
    ''' connection inside each method.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlClient.SqlConnection
    End Sub

    ''' <summary>
    ''' Returns True only after the header, all lines and the audit record are committed together;
    ''' any failure leaves nothing written and returns False.
    ''' </summary>
    Public Function Insertar(ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        Dim codigo As Long

        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "InsertarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' The new key is the highest CODFORMULA plus 1, or 1 on an empty table. UPDLOCK with
            ' HOLDLOCK keeps the range locked until commit, so two concurrent inserts cannot
            ' compute the same code. The batch ends by selecting the code it used.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONDERIVADOFORMULA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO PRODUCCIONDERIVADOFORMULA(CODFORMULA, CODUSUARIO, CODEMPRESA, CODPRODUCTO, FECHAFORMULA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                  "VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", " & codProducto & ", @FECHAFORMULA, @RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)" & _
                  "SELECT @CODIGO AS CODFORMULA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            ' A parameter whose value is Nothing counts as not supplied and fails the command, so
            ' a null date is sent as an empty string.
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            ' If the batch returns no row, codigo stays 0. The reader must be closed before the
            ' same connection can run the detail inserts.
            dr = cmd.ExecuteReader
            While dr.Read
                codigo = dr.Item("CODFORMULA")
            End While
            dr.Close()

            For i = 0 To detalle.Rows.Count - 1
                ' Quantities are read with a dot as thousands separator and a comma as decimal
                ' separator: "1.234,5" becomes "1234,5" and then "1234.5". A text such as "2.5"
                ' would become "25", so callers must send that format.
                cantidad = CType(detalle.Rows(i)("Cantidad"), String)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                ' CODLINEA is the 1-based row position, so line numbers follow the row order of
                ' detalle.
                sql = "INSERT INTO PRODUCCIONDERIVADOFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                      "VALUES (" & codigo & ", " & (i + 1) & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                ' detalle must contain columns named CodProducto and Cantidad.
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i)("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next
            ' Leaves the command without parameters before it is passed to the audit call.
            cmd.Parameters.Clear()

            ' The three numeric flags are 1,0,0 here, 0,1,0 in Modificar and 0,0,1 in Eliminar.
            ' Passing cmd gives the audit call the open transaction.
            objAuditoria.InsertarTabla("Fórmula de Balanceados", codigo, codProducto, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                ' Both the rollback path and a failed rollback end in False.
                myTrans.Rollback("InsertarFormula")
            Catch ex1 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every exit, including after the Return statements above.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the header and then replaces every detail line. CODEMPRESA is not part of the
    ''' update, so it keeps the value set when the formula was inserted.
    ''' </summary>
    Public Function Modificar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET CODPRODUCTO = " & codProducto & ", FECHAFORMULA = @FECHAFORMULA, RENDIMIENTO = @RENDIMIENTO, ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & ", FECGRA = GETDATE(), CODMONEDA = " & codMoneda & ", COTIZACION1 = @COTIZACION1, COTIZACION2 = @COTIZACION2 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAFORMULA", If(fechaFormula, ""))
            cmd.Parameters.AddWithValue("@RENDIMIENTO", rendimiento)
            cmd.Parameters.AddWithValue("@COTIZACION1", cotizacion1)
            cmd.Parameters.AddWithValue("@COTIZACION2", cotizacion2)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            sql = ""
            ' Removing all old lines first lets the new ones be numbered again from 1 without
            ' clashing with existing rows.
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULADETALLE WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detalle.Rows.Count - 1
                cantidad = CType(detalle.Rows(i)("Cantidad"), String)
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "INSERT INTO PRODUCCIONDERIVADOFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) " & _
                      "VALUES (" & codFormula & ", " & (i + 1) & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@CODPRODUCTO", detalle.Rows(i)("CodProducto"))
                cmd.Parameters.AddWithValue("@CANTIDAD", cantidad)
                cmd.ExecuteNonQuery()
            Next
            cmd.Parameters.Clear()

            objAuditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The message box blocks until it is dismissed, and the rollback waits for that.
            MsgBox(ex.ToString())
            Try
                myTrans.Rollback("ModificarFormula")
            Catch ex2 As Exception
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
    ''' Removes the lines first and then the header, so no lines are left pointing at a deleted
    ''' header.
    ''' </summary>
    Public Function Eliminar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULADETALLE WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONDERIVADOFORMULA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            objAuditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch ex2 As Exception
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
    ''' codigo is matched against CODEMPRESA here and not against a formula key. Errors are
    ''' passed on to the caller.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT CODFORMULA FROM PRODUCCIONDERIVADOFORMULA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtCodigo)
        Catch ex As Exception
            Throw
        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtCodigo
    End Function

    ''' <summary>
    ''' Inner joins mean a formula whose product or currency row is missing comes back as an empty
    ''' table. FECHA is formatted with style 103, dd/mm/yyyy.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = " SELECT PF.CODFORMULA, " & _
              " PF.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, " & _
              " RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
              " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
              " FROM PRODUCCIONDERIVADOFORMULA PF INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PF.CODPRODUCTO " & _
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
            ser.Cerrar(sqlc)
        End Try

        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Rows come back in CODLINEA order, which is the order Insertar and Modificar wrote them. A
    ''' null COSTOPP is returned as 0, while ULTIMOCOSTO is passed through unchanged.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()

        ser.Abrir(sqlc)

        sql = ""
        sql = "SELECT PFD.CODLINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
              " FROM PRODUCCIONDERIVADOFORMULADETALLE PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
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
            ser.Cerrar(sqlc)
        End Try

        Return dtDetalle
    End Function

    ''' <summary>
    ''' Returns at most one row, or none for an unknown product. A null COSTOPP is returned as 0.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ' The connection is opened before the Try block, so a failure to open is thrown without
        ' reaching Cerrar.
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP " & _
              "FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProducto)
        Catch ex As Exception
            Throw

        Finally
            ser.Cerrar(sqlc)
        End Try

        Return dtProducto
    End Function

    ''' <summary>
    ''' Makes the given formula the only active one for its product. It first sets ESTADO to 0 on
    ''' every formula of that product, then sets 1 on this one. In the reverse order the first
    ''' update would also clear the chosen formula.
    ''' </summary>
    Public Function Activar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            ' If codFormula does not exist, the subquery yields NULL and no row matches. The
            ' second update then changes nothing, yet the method still audits, commits and returns
            ' True.
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = " & _
                  "(SELECT CODPRODUCTO FROM PRODUCCIONDERIVADOFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' A text label takes the place of the product code that the other methods pass here.
            objAuditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch ex2 As Exception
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
    ''' Clears only this formula, so its product can end up with no active formula at all.
    ''' </summary>
    Public Function Desactivar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadCommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans
        Try
            sql = ""
            sql = "UPDATE PRODUCCIONDERIVADOFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Uses the same flags as Activar and tells the two actions apart only by the label
            ' text.
            objAuditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function
End Class
