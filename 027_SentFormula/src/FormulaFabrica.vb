' Stores and edits production formulas in SQL Server in two families of tables: plain formulas
' with one product and ingredient lines, and "fabrica" formulas with a description, several
' yielded products and ingredient lines. Each write method opens the shared connection, starts a
' named transaction, runs its statements and an audit row through the same command, then commits.
' On failure it rolls back and returns False. The read methods fill class-level DataTables and
' return those same instances, so every call refills what an earlier call returned. All methods
' share one connection, command, transaction and SQL string, so one instance must run only one
' call at a time.
Imports BD.ABD
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data

Public Class FormulaFabrica

    Private funcion As New Funcion.Funcion
    Private auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' ser opens and closes sqlc around every method, cmd is re-pointed at sqlc and the current
    ''' transaction each time, and myTrans is replaced by each write method, so these fields hold
    ''' the state of the call in progress only.
    ''' </summary>
    Dim ser As New BD.ABD
    Dim sqlc As SqlConnection
    Dim cmd As SqlCommand
    Dim myTrans As SqlTransaction
    ''' <summary>
    ''' Holds the statement being built; every step overwrites it before assigning it to
    ''' cmd.CommandText.
    ''' </summary>
    Dim sql As String

    ''' <summary>
    ''' Both code-list methods fill this one table, so the table returned by one is cleared and
    ''' refilled by the next call to either of them.
    ''' </summary>
    Dim dtCodigo As New DataTable("CODIGO")
    ''' <summary>
    ''' dtDescripcion is filled by the header queries and dtIngredientes by the ingredient queries,
    ''' so loading a formula's lines keeps the header read before.
    ''' </summary>
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtIngredientes As New DataTable("INGREDIENTES")
    ''' <summary>
    ''' Filled only by ProductoDatos; a caller holding the returned table sees it change on the next
    ''' ProductoDatos call.
    ''' </summary>
    Dim dtProducto As New DataTable("PRODUCTO")
    Dim dr As SqlDataReader
    Dim da As SqlDataAdapter
    ''' <summary>
    ''' Shared by both product-yield readers, which clear and refill it on each call.
    ''' </summary>
    Dim dtDetalle As New DataTable("DETALLE")
    ''' <summary>
    ''' Class-level loop counter, reused by every detail loop in the write methods.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Receives each ingredient quantity as text so the separators can be rewritten before it goes
    ''' into a parameter.
    ''' </summary>
    Dim cantidad As String

    ''' <summary>
    ''' The connection object is created without settings here and handed to ser.Abrir at the start
    ''' of every method before any command runs on it.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Creates a fabrica formula in one transaction: the header with a newly computed code, then
    ''' one row per yielded product, then one row per ingredient, then the audit entry. It returns
    ''' True only after the commit and False on any failure, with nothing kept.
    ''' </summary>
    Public Function Insertar(ByVal desformula As String, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal detalleProducto As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        Dim codFormula As Long
        ser.Abrir(sqlc)
        ' BeginTransaction needs the connection that Abrir just opened, and the name given here is
        ' the one passed to Rollback below.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "InsertarFormulaFabrica")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The next code is MAX(CODFORMULA)+1, for example 41 becomes 42, and an empty table
            ' gives ISNULL(NULL,0)+1 = 1. UPDLOCK and HOLDLOCK keep the range locked until commit,
            ' so two concurrent inserts cannot compute the same code. The closing SELECT hands the
            ' code back to the client.
            sql = "DECLARE @CODIGO AS NUMERIC(18) SET @CODIGO = (SELECT ISNULL(MAX(CODFORMULA), 0) + 1 FROM PRODUCCIONFORMULAFABRICA WITH (UPDLOCK, HOLDLOCK)) " & _
                  "INSERT INTO PRODUCCIONFORMULAFABRICA(CODFORMULA, CODUSUARIO, CODEMPRESA, DESFORMULA, FECHAFORMULA, RENDIMIENTO, ESTADO, FECGRA, CODMONEDA, COTIZACION1, COTIZACION2) " & _
                  "VALUES(@CODIGO, " & codUsuario & ", " & codEmpresa & ", @DESFORMULA, @FECHAFORMULA, @RENDIMIENTO, " & estado & ", GETDATE(), " & codMoneda & ", @COTIZACION1, @COTIZACION2)" & _
                  "SELECT @CODIGO AS CODFORMULA"
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlParameter("@DESFORMULA", desformula & ""))
            cmd.Parameters.Add(New SqlParameter("@FECHAFORMULA", fechaFormula & ""))
            cmd.Parameters.Add(New SqlParameter("@RENDIMIENTO", rendimiento))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION1", cotizacion1))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION2", cotizacion2))
            ' The batch's only result set is the single-row SELECT, so the loop leaves the new
            ' code in codFormula. The reader must be closed before the next ExecuteNonQuery,
            ' because the connection allows one open reader at a time.
            dr = cmd.ExecuteReader
            While dr.Read
                codFormula = dr("CODFORMULA")
            End While
            dr.Close()
            cmd.Parameters.Clear()

            ' The rendimiento parameter has already been sent with the header, so it is reused
            ' here to hold each product row's yield.
            For i = 0 To detalleProducto.Rows.Count - 1
                rendimiento = detalleProducto.Rows(i)("Rendimiento")
                ' Turns a number typed with dots for thousands and a comma for decimals into
                ' invariant form, for example "1.234,5" → "1234,5" → "1234.5", sent as text for
                ' SQL Server to convert.
                rendimiento = rendimiento.Replace(".", "")
                rendimiento = rendimiento.Replace(",", ".")
                sql = ""
                ' Product lines are numbered from 1 in the order of the incoming table's rows (row
                ' 0 becomes LINEA 1).
                sql = "INSERT INTO PRODUCCIONFORMULAPRODUCTOFABRICA(CODFORMULA, LINEA, CODPRODUCTO, RENDIMIENTO) VALUES (" & _
                    codFormula & ", " & i + 1 & ", @CODPRODUCTO, @RENDIMIENTO)"
                cmd.CommandText = sql
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", detalleProducto.Rows(i)("CodProducto")))
                cmd.Parameters.Add(New SqlParameter("@RENDIMIENTO", rendimiento))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Ingredient rows follow the same separator rewrite and 1-based numbering, stored in
            ' CODLINEA.
            For i = 0 To detalle.Rows.Count - 1
                cantidad = detalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLEFABRICA(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & _
                    codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", detalle.Rows(i)("CodProducto")))
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", cantidad))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' The audit call receives cmd, which still carries myTrans, so its write commits or
            ' rolls back with the formula rows. The numeric flags are 1,0,0 here, 0,1,0 in the
            ' modify methods and 0,0,1 in the delete methods.
            auditoria.InsertarTabla("Fórmula de Balanceados Fabrica", codFormula, desformula, 1, 0, 0, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' The full exception text is shown to the user before the rollback is attempted.
            MsgBox(ex.ToString)
            ' Whether the rollback succeeds or throws, the method ends by returning False.
            Try
                myTrans.Rollback("InsertarFormulaFabrica")
            Catch excep As Exception
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False

        Finally
            ' Runs on success and on every failure path, after the Return value has been set.
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Updates a plain formula header and replaces its ingredient lines, all in one transaction.
    ''' Nothing is kept unless every statement and the audit succeed.
    ''' </summary>
    Public Function Modificar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Only the header matching codFormula is changed, and FECGRA is reset to the server
            ' time on every update.
            sql = "UPDATE PRODUCCIONFORMULA SET CODPRODUCTO = " & codProducto & _
                  ", FECHAFORMULA = @FECHAFORMULA, RENDIMIENTO = @RENDIMIENTO" & _
                  ", ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & _
                  ", FECGRA = GETDATE(), CODMONEDA = " & codMoneda & _
                  ", COTIZACION1 = @COTIZACION1" & _
                  ", COTIZACION2 = @COTIZACION2" & _
                  " WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlParameter("@FECHAFORMULA", fechaFormula & ""))
            cmd.Parameters.Add(New SqlParameter("@RENDIMIENTO", rendimiento))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION1", cotizacion1))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION2", cotizacion2))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            sql = ""
            ' All existing ingredient lines are deleted before the new ones are inserted. The
            ' incoming table therefore defines the complete list and numbering, and an empty table
            ' leaves the formula with no lines.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detalle.Rows.Count - 1
                cantidad = detalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                ' Lines are renumbered from 1 on every save, so a line's CODLINEA can change when
                ' rows above it are removed.
                sql = "INSERT INTO PRODUCCIONFORMULADETALLE(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & _
                    codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", detalle.Rows(i)("CodProducto")))
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", cantidad))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Audits with the product code in the same argument position where the fabrica methods
            ' pass the description.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch excep As Exception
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
    ''' Updates a fabrica formula header, then replaces both its yielded-product rows and its
    ''' ingredient rows. Each child set is deleted and reinserted from the incoming tables inside
    ''' the same transaction.
    ''' </summary>
    Public Function ModificarFabrica(ByVal codFormula As Long, ByVal desformula As String, ByVal fechaFormula As String, ByVal rendimiento As String, ByVal estado As Byte, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal detalle As DataTable, ByVal detalleProducto As DataTable, ByVal codMoneda As Long, ByVal cotizacion1 As String, ByVal cotizacion2 As String) As Boolean

        ser.Abrir(sqlc)
        ' Uses the same transaction name as Modificar, and the Rollback below passes that same
        ' name.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ModificarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET DESFORMULA = @DESFORMULA" & _
                  ", FECHAFORMULA = @FECHAFORMULA, RENDIMIENTO = @RENDIMIENTO" & _
                  ", ESTADO = " & estado & ", CODUSUARIO = " & codUsuario & _
                  ", FECGRA = GETDATE(), CODMONEDA = " & codMoneda & _
                  ", COTIZACION1 = @COTIZACION1" & _
                  ", COTIZACION2 = @COTIZACION2" & _
                  " WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SqlParameter("@DESFORMULA", desformula & ""))
            cmd.Parameters.Add(New SqlParameter("@FECHAFORMULA", fechaFormula & ""))
            cmd.Parameters.Add(New SqlParameter("@RENDIMIENTO", rendimiento))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION1", cotizacion1))
            cmd.Parameters.Add(New SqlParameter("@COTIZACION2", cotizacion2))
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()

            sql = ""
            ' The delete must come before the inserts; otherwise the old rows would remain next to
            ' the new ones for the same formula.
            sql = "DELETE FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detalleProducto.Rows.Count - 1
                ' The header update has already used rendimiento, so overwriting it with each
                ' product's yield here does not affect the header.
                rendimiento = detalleProducto.Rows(i)("Rendimiento")
                rendimiento = rendimiento.Replace(".", "")
                rendimiento = rendimiento.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULAPRODUCTOFABRICA(CODFORMULA, LINEA, CODPRODUCTO, RENDIMIENTO) VALUES (" & _
                    codFormula & ", " & i + 1 & ", @CODPRODUCTO, @RENDIMIENTO)"
                cmd.CommandText = sql
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", detalleProducto.Rows(i)("CodProducto")))
                cmd.Parameters.Add(New SqlParameter("@RENDIMIENTO", rendimiento))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            sql = ""
            ' The ingredient rows are replaced the same way as the product rows: the delete runs
            ' first, then the lines are renumbered from 1.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLEFABRICA WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            For i = 0 To detalle.Rows.Count - 1
                cantidad = detalle.Rows(i)("Cantidad")
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")
                sql = ""
                sql = "INSERT INTO PRODUCCIONFORMULADETALLEFABRICA(CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (" & _
                    codFormula & ", " & i + 1 & ", @CODPRODUCTO, @CANTIDAD)"
                cmd.CommandText = sql
                cmd.Parameters.Add(New SqlParameter("@CODPRODUCTO", detalle.Rows(i)("CodProducto")))
                cmd.Parameters.Add(New SqlParameter("@CANTIDAD", cantidad))
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            Next

            ' Audited with modify flags and the formula description.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, desformula, 0, 1, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ModificarFormula")
            Catch excep As Exception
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
    ''' Deletes a plain formula's lines and then its header in one transaction. It returns False
    ''' without showing any message if a step fails.
    ''' </summary>
    Public Function Eliminar(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The lines are removed before the header so no detail row is left referring to a
            ' removed formula.
            sql = "DELETE FROM PRODUCCIONFORMULADETALLE WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' codProducto is used only as text for the audit entry.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Unlike the insert and modify methods, the error is not shown here; the caller only
            ' sees False.
            Try
                myTrans.Rollback("EliminarFormula")
            Catch excep As Exception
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
    ''' Deletes a fabrica formula's ingredient rows, product rows and header, in that order, inside
    ''' one transaction.
    ''' </summary>
    Public Function EliminarFabrica(ByVal codFormula As Long, ByVal codProducto As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULADETALLEFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONFORMULAFABRICA WHERE CODFORMULA = " & codFormula & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Uses the same audit label as the plain formulas, with the delete flags.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, codProducto, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("EliminarFormula")
            Catch excep As Exception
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
    ''' Lists the formula codes of one company in ascending order. Errors are passed on to
    ''' the caller.
    ''' </summary>
    Public Function DsRecorrerCodigo(ByVal codigo As Long) As DataTable
        ' Clearing the rows while keeping the columns lets Fill reuse the schema from the first
        ' call.
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' codigo is a company code here, not a formula code, so the result lists every plain
        ' formula of that company.
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"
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
    ''' Same as DsRecorrerCodigo, but for fabrica formulas, and it refills the same shared table.
    ''' </summary>
    Public Function DsRecorrerCodigofabrica(ByVal codigo As Long) As DataTable
        dtCodigo.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT CODFORMULA FROM PRODUCCIONFORMULAFABRICA WHERE CODEMPRESA = " & codigo & " ORDER BY CODFORMULA"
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
    ''' Reads one plain formula's header joined to its product and currency. The inner joins mean a
    ''' formula whose product or currency row is missing returns no row.
    ''' </summary>
    Public Function DsRecorrerDescripcion(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' Style 103 formats the date as dd/mm/yyyy text, so callers get FECHA as a string, not a
        ' date.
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
            ser.Cerrar(sqlc)
        End Try
        Return dtDescripcion
    End Function

    ''' <summary>
    ''' Reads one fabrica formula's header with its currency into the same shared table the plain
    ''' header query uses.
    ''' </summary>
    Public Function DsRecorrerDescripcionFabrica(ByVal codigo As Long) As DataTable
        dtDescripcion.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        ' The description is returned under the column name CODIGOBARRA, which is also a column of
        ' the plain header query.
        sql = " SELECT PF.CODFORMULA, " & _
              " RTRIM(PF.DESFORMULA) AS CODIGOBARRA, " & _
              " CONVERT(VARCHAR(10), PF.FECHAFORMULA, 103) AS FECHA, " & _
              " PF.ESTADO, M.CODMONEDA, M.NUMMONEDA, M.DESMONEDA, PF.COTIZACION1, PF.COTIZACION2 " & _
              " FROM PRODUCCIONFORMULAFABRICA PF  " & _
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
    ''' Returns a plain formula's ingredient lines in line order, with each product's currency and
    ''' costs. A NULL average cost comes back as 0, while ULTIMOCOSTO is passed through as stored.
    ''' </summary>
    Public Function DsRecorrerDetalle(ByVal codigo As Long) As DataTable
        dtIngredientes.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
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
            da.Fill(dtIngredientes)
        Catch ex As Exception
            Throw

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtIngredientes
    End Function
    ''' <summary>
    ''' Same columns and ordering as DsRecorrerDetalle, read from the fabrica ingredient table into
    ''' the same shared table.
    ''' </summary>
    Public Function DsRecorrerDetalleFabrica(ByVal codigo As Long) As DataTable
        dtIngredientes.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.CODLINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.CANTIDAD, P.CODMONEDA, P.ULTIMOCOSTO AS COSTOULTIMO, ISNULL(P.COSTOPP, 0) AS COSTOPROMEDIO " & _
              " FROM PRODUCCIONFORMULADETALLEFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & " " & _
              " ORDER BY PFD.CODLINEA"
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtIngredientes)
        Catch ex As Exception
            Throw

        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtIngredientes
    End Function

    ''' <summary>
    ''' Returns the yielded-product rows of a formula from the fabrica product table, ordered by
    ''' LINEA. The inner join drops rows whose product no longer exists.
    ''' </summary>
    Public Function DsRecorrerDetalleProductos(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.LINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.RENDIMIENTO " & _
              " FROM PRODUCCIONFORMULAPRODUCTOFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & " " & _
              " ORDER BY PFD.LINEA"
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
    ''' Runs the same query as DsRecorrerDetalleProductos and refills the same shared table.
    ''' </summary>
    Public Function DsRecorrerDetalleProductosFabrica(ByVal codigo As Long) As DataTable
        dtDetalle.Rows.Clear()
        ser.Abrir(sqlc)
        sql = ""
        sql = "SELECT PFD.LINEA, " & _
              " PFD.CODPRODUCTO, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
              " PFD.RENDIMIENTO " & _
              " FROM PRODUCCIONFORMULAPRODUCTOFABRICA PFD INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PFD.CODPRODUCTO " & _
              " WHERE PFD.CODFORMULA = " & codigo & " " & _
              " ORDER BY PFD.LINEA"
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
    ''' Reads the name, currency and the three cost figures of one product. The table is empty if
    ''' the product is not found; query errors are passed on to the caller.
    ''' </summary>
    Public Function ProductoDatos(ByVal codigoProducto As Long) As DataTable
        ' The connection is opened before the rows are cleared; the Finally block below closes it
        ' whether Fill succeeds or throws.
        ser.Abrir(sqlc)
        dtProducto.Rows.Clear()
        sql = ""
        ' COSTOANTERIOR and ULTIMOCOSTO are returned as stored, while a NULL COSTOPP becomes 0.
        sql = "SELECT RTRIM(DESPRODUCTO) AS DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO, ISNULL(COSTOPP, 0) AS COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = " & codigoProducto & " "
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
    ''' Marks one plain formula as active and every other formula for the same product as inactive,
    ''' in one transaction, then audits the change.
    ''' </summary>
    Public Function Activar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        'Por cada producto solo hay una formula que puede estar activa.
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' The subquery finds the product from the formula itself, so callers only pass the
            ' formula code. If the code does not exist, both updates match no rows and the method
            ' still commits and returns True.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODPRODUCTO = (SELECT CODPRODUCTO FROM PRODUCCIONFORMULA WHERE CODFORMULA = " & codFormula & ")"
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' This must run after the mass reset; in the other order, the reset would clear the
            ' flag just set.
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Activation is audited with the 1,0,0 flags and a fixed label instead of a
            ' description.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch excep As Exception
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
    ''' Sets only this fabrica formula to active; other fabrica formulas keep their state.
    ''' </summary>
    Public Function ActivarFabrica(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ActivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET ESTADO = 1 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Activar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("ActivarFormula")
            Catch excep As Exception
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
    ''' Sets one fabrica formula's ESTADO to 0 and audits it, committing both together.
    ''' </summary>
    Public Function DesactivarFabrica(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULAFABRICA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Deactivation is audited with the same 1,0,0 flags as activation and is told apart
            ' only by the label text.
            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch excep As Exception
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
    ''' Sets one plain formula's ESTADO to 0 without activating any other formula for the product,
    ''' so the product can be left with no active formula.
    ''' </summary>
    Public Function Desactivar(ByVal codFormula As Long, ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "DesactivarFormula")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONFORMULA SET ESTADO = 0 WHERE CODFORMULA = " & codFormula
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Fórmula de Balanceados", codFormula, "Desactivar Fórmula", 1, 0, 0, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                myTrans.Rollback("DesactivarFormula")
            Catch excep As Exception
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
