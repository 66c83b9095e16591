Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The class keeps one connection, command, transaction and adapter as fields and reuses them in
''' every method, so calls on one instance must not overlap. The four read methods open the
''' connection, fill a DataTable and close it. Each write method opens it, starts a named
''' ReadUncommitted transaction, binds the shared command to it, runs its statements and writes an
''' audit row through that command before committing; on error it shows the exception, rolls back
''' and returns False. The helpers EliminarAjustes, EliminarDevoluciones, EliminarTransferencias and
''' ActualizarTransferencias open nothing and run on whatever connection and transaction cmd already
''' holds.
''' </summary>
Public Class ProduccionPollo
    'Inicialización de Objetos
    Private funcion As New Funcion.Funcion
    ''' <summary>
    ''' Every write method calls InsertarTabla with the shared cmd just before Commit, so the audit
    ''' call receives the command while it still carries the open transaction.
    ''' </summary>
    Private auditoria As New SentAuditoria.Auditoria

    ''' <summary>
    ''' Abrir is called on it with sqlc at the start of every public method, and Cerrar in each
    ''' Finally; the helper methods call neither.
    ''' </summary>
    Private ser As New BD.ABD
    Private sqlc As SqlConnection
    Private cmd As SqlCommand
    ''' <summary>
    ''' Shared state: each write method reassigns myTrans and rebinds cmd.Connection and
    ''' cmd.Transaction, and the helper methods depend on those bindings being in place when they
    ''' are called.
    ''' </summary>
    Private myTrans As SqlTransaction
    ''' <summary>
    ''' Holds the text of the statement being built; every method overwrites it before use, so its
    ''' value between calls carries nothing.
    ''' </summary>
    Private sql As String
    Private dr As SqlDataReader
    ''' <summary>
    ''' A new adapter is created around the shared cmd for each query, so Fill runs with whatever
    ''' Connection and Transaction cmd has at that moment.
    ''' </summary>
    Private da As SqlDataAdapter

    Dim dtCodigo As New DataTable("CODIGO")
    Dim dtDescripcion As New DataTable("DESCRIPCION")
    Dim dtDetalle As New DataTable("DETALLE")

    ''' <summary>
    ''' Field table reused by both batch-list methods: each call clears its rows and refills it, so
    ''' a table a caller got earlier is emptied by the next call to either method. Rows.Clear keeps
    ''' the columns, so after both methods have run the table carries the columns of both queries,
    ''' with values only in those the last query returned.
    ''' </summary>
    Dim dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")

    ''' <summary>
    ''' Only creates the command and connection objects; no connection string or transaction is set
    ''' here, and the connection is handed to ser.Abrir at the start of each public method.
    ''' </summary>
    Public Sub New()
        cmd = New SqlCommand
        sqlc = New SqlConnection
    End Sub

    ''' <summary>
    ''' Lists the company's open batches, those with no FECHAFIN, one row per batch with branch,
    ''' start date, product, currency, current quantity and current unit cost. COSTOTOTAL is their
    ''' product: CANTIDADACTUAL 1000 and COSTOACTUAL 2.5 give 2500. The object returned is the
    ''' shared field table, not a new one.
    ''' </summary>
    Public Function DsRecorrerProduccionActual(ByVal codEmpresa As Long, ByVal condiciones As String) As DataTable
        ser.Abrir(sqlc)
        dtProduccionActual.Rows.Clear()

        ' condiciones is raw SQL appended after the company filter and before ORDER BY, so it must
        ' be empty or start with AND, as in " AND S.CODSUCURSAL = 3"; it can use the aliases P, S,
        ' SP, PR and M. FECHA is the start date as dd/mm/yyyy text from style 103, while
        ' FECHAORDEN keeps the raw date for sorting.
        sql = ""
        sql = " /*LOTES VIGENTES CON STOCK DE POLLITOS*/ " & _
                " SELECT P.CODPRODUCCION, P.NUMPRODUCCION, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " CONVERT(VARCHAR(10), P.FECHAINICIO, 103) AS FECHA, " & _
                " P.FECHAINICIO AS FECHAORDEN, " & _
                " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS PRODUCTO, " & _
                " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CANTIDADACTUAL AS CANTIDAD, " & _
                " P.COSTOACTUAL AS COSTO, (P.CANTIDADACTUAL * P.COSTOACTUAL) AS COSTOTOTAL " & _
                " FROM PRODUCCIONPOLLO P INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
                " INNER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE " & _
                " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
                " WHERE P.FECHAFIN IS NULL " & _
                " AND P.CODEMPRESA = " & codEmpresa & _
                condiciones & _
                " ORDER BY NUMPRODUCCION "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            ' The exception is only displayed; the method still returns the table, which is empty
            ' because its rows were cleared above, so to the caller a failed query looks the same
            ' as an empty list.
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProduccionActual
    End Function

    ''' <summary>
    ''' Lists the company's closed batches, those with FECHAFIN set; condiciones follows the same
    ''' rule as in DsRecorrerProduccionActual. CANTIDAD here is CANTIDADTRANSFERIDA, and COSTOTOTAL
    ''' is not quantity times cost but a total rebuilt from the batch's detail lines in the batch
    ''' currency. It fills the same field table as the open list, with FECHAINICIO and FECHAFIN
    ''' where that list has FECHA.
    ''' </summary>
    Public Function DsRecorrerProduccionFinalizada(ByVal codEmpresa As Long, ByVal CODPOLLO As Long, ByVal condiciones As String) As DataTable
        ser.Abrir(sqlc)
        dtProduccionActual.Rows.Clear()

        sql = ""
        ' Each of the four subqueries sums CANTIDAD * COSTO * COTIZACION1 over one kind of detail
        ' line and divides by the batch's COTIZACION1; ISNULL turns a kind with no lines into 0.
        ' The result is purchases, minus purchase returns, plus transfers of products other than
        ' CODPOLLO, minus adjustments. With all rates at 1: purchase 1000 x 2 = 2000, return 50 x
        ' 2 = 100, feed transfer 10 x 30 = 300, adjustment 20 x 2 = 40 give 2160. A batch
        ' COTIZACION1 of 0 with lines of some kind makes the division raise and the query fail.
        sql = " /*LOTES FINALES CON STOCK DE POLLITOS*/ " & _
                " SELECT P.CODPRODUCCION, P.NUMPRODUCCION, S.CODSUCURSAL, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS SUCURSAL, " & _
                " CONVERT(VARCHAR(10), P.FECHAINICIO, 103) AS FECHAINICIO, " & _
                " CONVERT(VARCHAR(10), P.FECHAFIN, 103) AS FECHAFIN, " & _
                " P.FECHAINICIO AS FECHAORDEN, " & _
                " PR.CODPRODUCTO, RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS PRODUCTO, " & _
                " RTRIM(M.NUMMONEDA) AS NUMMONEDA, RTRIM(M.DESMONEDA) AS MONEDA, P.CANTIDADTRANSFERIDA AS CANTIDAD, " & _
                " P.COSTOACTUAL AS COSTO, ( " & _
                " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
                " FROM PRODUCCIONPOLLODETALLE PD " & _
                " WHERE PD.CODCOMPRA IS NOT NULL " & _
                " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
                " - " & _
                " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
                " FROM PRODUCCIONPOLLODETALLE PD " & _
                " WHERE PD.CODDEVOLUCIONCOMPRA IS NOT NULL " & _
                " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
                " + " & _
                " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
                " FROM PRODUCCIONPOLLODETALLE PD " & _
                " WHERE PD.CODTRANSFERENCIA IS NOT NULL " & _
                " AND PD.CODPRODUCTO <> " & CODPOLLO & _
                " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
                " - " & _
                " ISNULL((SELECT SUM(PD.CANTIDAD * PD.COSTO * PD.COTIZACION1) / P.COTIZACION1 " & _
                " FROM PRODUCCIONPOLLODETALLE PD " & _
                " WHERE PD.CODAJUSTE IS NOT NULL " & _
                " AND PD.CODPRODUCCION = P.CODPRODUCCION), 0) " & _
                " ) AS COSTOTOTAL  " & _
                " FROM PRODUCCIONPOLLO P INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = P.CODPRODUCTO " & _
                " INNER JOIN MONEDA M ON M.CODMONEDA = P.CODMONEDA " & _
                " INNER JOIN SUCURSAL S ON S.CODSUCURSAL = P.CODSUCURSAL " & _
                " INNER JOIN SUCURSAL SP ON SP.CODSUCURSAL = S.CODSUCURSALPERTENECE " & _
                " WHERE P.FECHAFIN IS NOT NULL " & _
                " AND P.CODEMPRESA = " & codEmpresa & _
                 condiciones & _
                " ORDER BY NUMPRODUCCION "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProduccionActual
    End Function

    ''' <summary>
    ''' Returns the stored totals of one batch: bought, returned, transferred and dead quantities,
    ''' plus the initial cost. The local table shadows the field of the same name, so each call
    ''' returns a new table and leaves the list results held by callers untouched. An unknown code
    ''' gives a table with the columns and no rows.
    ''' </summary>
    Public Function DsProduccionActual(ByVal codProduccion As Long) As DataTable
        ser.Abrir(sqlc)
        Dim dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")

        sql = ""
        sql = " SELECT P.CANTIDADCOMPRADA, P.CANTIDADDEVUELTA, P.CANTIDADTRANSFERIDA, " & _
                " P.CANTIDADMUERTA, P.COSTOINICIAL " & _
                " FROM PRODUCCIONPOLLO P " & _
                " WHERE P.CODPRODUCCION = " & codProduccion
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProduccionActual
    End Function

    ''' <summary>
    ''' Builds the movement history of one batch from eight SELECTs joined with UNION ALL. All eight
    ''' have the same column list so the union lines up, and the result is sorted as a whole by
    ''' FECHAORDEN, then LINEANUMERO. Each branch sets a fixed TIPO text and takes NUMERO from the
    ''' document it joins, so a detail line appears in a branch only if that branch's INNER JOIN
    ''' finds its document. CODPOLLITO and CODPOLLO split the lines by product.
    ''' </summary>
    Public Function DsProduccionActualDetalle(ByVal codProduccion As Long, ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As DataTable
        ser.Abrir(sqlc)
        ' A fresh local table per call, as in DsProduccionActual, so this history never shares
        ' rows or columns with the field table.
        Dim dtProduccionActual As New DataTable("PRODUCCCIONACTUAL")

        ' The four document keys come back through ISNULL(..., 0), so a missing key reads as 0
        ' rather than DBNull and can be tested numerically. The two GASTOS VARIOS branches are
        ' told apart by which of CODCOMPRA and CODTRANSFERENCIA is non-zero, the keys that
        ' EliminarGasto and EliminarGastoTransferido take. COSTOTOTAL is CANTIDAD * COSTO in the
        ' line's own currency, with no conversion.
        sql = ""
        ' CODPOLLITO lines tied to a purchase, a transfer or a purchase return become COMPRA DE
        ' POLLITOS, TRANSFERENCIA INICIAL and DEVOLUCION DE POLLITOS; purchases of any other
        ' product become GASTOS VARIOS. Adjustment lines of every product are AJUSTE POR
        ' MORTANDAD. Transfers of other products split on their account's TIPOCUENTA: 1 gives
        ' ENVIO DE BALANCEADOS and 0 gives GASTOS VARIOS; any other value, or no account row,
        ' leaves the line out. CODPOLLO transfers are ENVIO AL MATADERO.
        sql = "/*COMPRA DE POLLITOS*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'COMPRA DE POLLITOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN COMPRAS C ON PD.CODCOMPRA = C.CODCOMPRA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCCION = " & codProduccion & _
               " AND PD.CODPRODUCTO = " & CODPOLLITO & _
               " UNION ALL " & _
               "/*TRANSFERENCIA INICIAL Agregado el 04/01/11 */" & _
               " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'TRANSFERENCIA INICIAL' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCTO = " & CODPOLLITO & _
               " AND PD.CODPRODUCCION = " & codProduccion & _
               " UNION ALL " & _
               "/*DEVOLUCION DE POLLITOS*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'DEVOLUCION DE POLLITOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(DC.NUMDEVOLUCION) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN DEVOLUCIONCOMPRA DC ON PD.CODDEVOLUCIONCOMPRA = DC.CODDEVOLUCION " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = DC.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCCION = " & codProduccion & _
               " AND PD.CODPRODUCTO = " & CODPOLLITO & _
               " UNION ALL " & _
               "/*GASTOS VARIOS*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'GASTOS VARIOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(C.NUMCOMPRA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN COMPRAS C ON PD.CODCOMPRA = C.CODCOMPRA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = C.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCCION = " & codProduccion & _
               " AND PD.CODPRODUCTO <> " & CODPOLLITO & _
               " UNION ALL " & _
               "/*AJUSTE POR MORTANDAD*/ " & _
               " SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'AJUSTE POR MORTANDAD' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(A.NUMAJUSTE) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN AJUSTE A ON PD.CODAJUSTE = A.CODAJUSTE " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = A.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCCION = " & codProduccion & _
               " UNION ALL " & _
               "/*ENVIO DE BALANCEADOS*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'ENVIO DE BALANCEADOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
               " INNER JOIN PLANCUENTAS PL ON P.CUENTAMERCADERIA = PL.CODPLANCUENTA " & _
               " WHERE PD.CODPRODUCTO <> " & CODPOLLO & _
               " AND PD.CODPRODUCTO <> " & CODPOLLITO & _
               " AND PL.TIPOCUENTA = 1 " & _
               " AND PD.CODPRODUCCION = " & codProduccion & _
               " UNION ALL " & _
               "/*ENVIO DE OTROS GASTOS*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'GASTOS VARIOS' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
               " INNER JOIN PLANCUENTAS PL ON P.CUENTAMERCADERIA = PL.CODPLANCUENTA " & _
               " WHERE PD.CODPRODUCTO <> " & CODPOLLO & _
               " AND PD.CODPRODUCTO <> " & CODPOLLITO & _
               " AND PL.TIPOCUENTA = 0  " & _
               " AND PD.CODPRODUCCION = " & codProduccion & _
               " UNION ALL " & _
               "/*ENVIO AL MATADERO*/ SELECT ISNULL(PD.CODCOMPRA, 0) AS CODCOMPRA, " & _
               " ISNULL(PD.CODDEVOLUCIONCOMPRA, 0) AS CODDEVOLUCIONCOMPRA, " & _
               " ISNULL(PD.CODTRANSFERENCIA, 0) AS CODTRANSFERENCIA, " & _
               " ISNULL(PD.CODAJUSTE, 0) AS CODAJUSTE, " & _
               " CONVERT(VARCHAR(10), PD.FECHA, 103) AS FECHA, PD.FECHA AS FECHAORDEN, " & _
               " 'ENVIO AL MATADERO' AS TIPO, RTRIM(TC.NUMTIPOCOMPRO) AS COMPROBANTE, RTRIM(TR.NUMTRANSFERENCIA) AS NUMERO, " & _
               " RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS PRODUCTO, " & _
               " PD.CANTIDAD AS CANTIDAD, PD.COSTO AS COSTO, " & _
               " (PD.CANTIDAD * PD.COSTO) AS COSTOTOTAL, " & _
               " PD.CODMONEDA, RTRIM(M.NUMMONEDA) AS MONEDA, PD.COTIZACION1, LINEANUMERO " & _
               " FROM PRODUCCIONPOLLODETALLE PD INNER JOIN MONEDA M ON M.CODMONEDA = PD.CODMONEDA " & _
               " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PD.CODPRODUCTO " & _
               " INNER JOIN TRANFERENCIA TR ON PD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & _
               " INNER JOIN TIPOCOMPROBANTE TC ON TC.CODCOMPROBANTE = TR.CODCOMPROBANTE " & _
               " WHERE PD.CODPRODUCTO = " & CODPOLLO & _
               " AND PD.CODPRODUCCION = " & codProduccion & _
               " ORDER BY FECHAORDEN, LINEANUMERO "
        Try
            cmd.Connection = sqlc
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtProduccionActual)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            ser.Cerrar(sqlc)
        End Try
        Return dtProduccionActual
    End Function

    ''' <summary>
    ''' Deletes a whole batch inside one transaction. It first undoes the stock effects of the
    ''' batch's documents in a fixed order: adjustments, purchase returns, CODPOLLO transfers, then
    ''' other transfers. Each group is read from PRODUCCIONPOLLODETALLE and handed to a helper
    ''' running on the same cmd and transaction. Only then are the detail lines and the batch row
    ''' deleted. Lines tied to purchases change no stock here and leave only with the detail delete.
    ''' </summary>
    Public Function Eliminar(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal codSucursal As Long, _
               ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, _
                ByVal CODPOLLO As Long) As Boolean
        Dim i As Integer
        ser.Abrir(sqlc)
        ' ReadUncommitted is the isolation level of every transaction in this class; the name
        ' given here is the one the Rollback calls below pass back.
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarProduccion")
        ' cmd must be bound to this transaction before any statement runs, because SqlClient
        ' refuses to execute a command without its Transaction set while the connection has a
        ' pending local transaction.
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' One table serves all four reads: Clear empties its rows but keeps the columns, so
            ' later fills add their new columns beside the old ones, and each helper reads only
            ' the columns it needs, by name.
            Dim dtLineas As New DataTable
            sql = ""
            sql = "SELECT CODAJUSTE, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE " & _
                    "WHERE CODAJUSTE IS NOT NULL AND CODPRODUCCION = " & codProduccion
            dtLineas.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLineas)

            If dtLineas.Rows.Count > 0 Then
                If Not EliminarAjustes(codProduccion, codSucursal, dtLineas) Then
                    ' A helper reports failure only through False, so this rollback is what undoes
                    ' the statements the helper already ran before failing, together with
                    ' everything earlier in this call.
                    myTrans.Rollback("EliminarProduccion")
                    ser.Cerrar(sqlc)
                    Return False
                End If
            End If

            sql = ""
            ' The alias CODDEVOLUCION is needed because EliminarDevoluciones reads the key from a
            ' column of that name.
            sql = "SELECT CODDEVOLUCIONCOMPRA AS CODDEVOLUCION, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE " & _
                  "WHERE CODDEVOLUCIONCOMPRA IS NOT NULL AND CODPRODUCCION = " & codProduccion
            dtLineas.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLineas)

            If dtLineas.Rows.Count > 0 Then
                If Not EliminarDevoluciones(codProduccion, codSucursal, dtLineas) Then
                    myTrans.Rollback("EliminarProduccion")
                    ser.Cerrar(sqlc)

                    Return False
                End If
            End If

            sql = ""
            ' All destination branches of the CODPOLLO transfers are looked up first, before any
            ' TRANFERENCIA row is deleted by the helper. Each line then goes to
            ' EliminarTransferencias as a one-row table built by Clone and ImportRow, so the
            ' helper's loop runs once with the matching destination. With two lines going to
            ' branches 4 and 7, destinos becomes {4, 7} and the helper is called twice.
            sql = "SELECT CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE " & _
                  "WHERE CODTRANSFERENCIA IS NOT NULL AND CODPRODUCTO = " & CODPOLLO & _
                  " AND CODPRODUCCION = " & codProduccion
            dtLineas.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLineas)

            If dtLineas.Rows.Count > 0 Then
                ' Sized from the row count, so destinos(i) lines up with row i of dtLineas in the
                ' second loop.
                Dim destinos(dtLineas.Rows.Count - 1) As Long
                For i = 0 To dtLineas.Rows.Count - 1
                    destinos(i) = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", _
                                                                     dtLineas.Rows.Item(i).Item("CODTRANSFERENCIA"), codEmpresa)
                Next
                For i = 0 To dtLineas.Rows.Count - 1
                    Dim dtFila As DataTable = dtLineas.Clone()
                    dtFila.ImportRow(dtLineas.Rows.Item(i))
                    If Not EliminarTransferencias(codProduccion, codSucursal, destinos(i), dtFila, CODPOLLITO) Then
                        myTrans.Rollback("EliminarProduccion")
                        ser.Cerrar(sqlc)
                        Return False
                    End If
                Next
            End If

            sql = ""
            ' Every other transfer line, including chick transfers and feed shipments, goes to
            ' ActualizarTransferencias, which only adds the quantity to the destination branch
            ' stock; these transfer documents are not deleted here.
            sql = "SELECT CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD FROM PRODUCCIONPOLLODETALLE " & _
                  "WHERE CODTRANSFERENCIA IS NOT NULL AND CODPRODUCTO <> " & CODPOLLO & _
                  " AND CODPRODUCCION = " & codProduccion
            dtLineas.Clear()
            cmd.CommandText = sql
            da = New SqlDataAdapter(cmd)
            da.Fill(dtLineas)

            If dtLineas.Rows.Count > 0 Then
                For i = 0 To dtLineas.Rows.Count - 1
                    Dim sucursalDestino As Long = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", _
                                                                        dtLineas.Rows.Item(i).Item("CODTRANSFERENCIA"), codEmpresa)
                    Dim dtFila As DataTable = dtLineas.Clone()
                    dtFila.ImportRow(dtLineas.Rows.Item(i))

                    If Not ActualizarTransferencias(sucursalDestino, dtFila) Then
                        myTrans.Rollback("EliminarProduccion")
                        ser.Cerrar(sqlc)

                        Return False
                    End If
                Next
            End If

            ' Detail lines are deleted only after every helper has read what it needed from them,
            ' and before the batch row they point to.
            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLO WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' Clamps every negative stock at the batch branch to 0, for all products there and not
            ' only those this batch touched; subtractions above, such as those of
            ' EliminarDevoluciones, can leave negative values.
            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = 0 WHERE CANTIDAD < 0 AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Helpers swallow their own exceptions, so this Catch sees errors from the statements
            ' run directly in this method. The message is shown, the transaction is rolled back
            ' and False is returned.
            MsgBox(ex.ToString)
            ' If Rollback itself throws, both paths of the inner check return False, so the
            ' outcome is the same either way; Finally still calls ser.Cerrar.
            Try
                myTrans.Rollback("EliminarProduccion")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes one purchase return from a batch. The returned quantity goes back into CODPOLLITO
    ''' stock at the branch and into the batch's CANTIDADACTUAL, and CANTIDADDEVUELTA drops by the
    ''' same amount. Then the return document and its batch line are deleted. cantidad arrives as
    ''' display text.
    ''' </summary>
    Public Function EliminarDevolucionCompra(ByVal codProduccion As Long, ByVal codDevolucionCompra As Long, _
                                    ByVal cantidad As String, ByVal numProduccion As String, ByVal codSucursal As Long, _
                             ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, ByVal CODPOLLITO As Long, _
                             ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Turns display text with dot grouping and a comma decimal into an invariant literal:
            ' 1.234,5 becomes 1234,5, then 1234.5, and the Parse and ToString round trip gives
            ' 1234.5 again. Only a formatted number is concatenated into the SQL. Empty or
            ' non-numeric text makes Decimal.Parse throw, which the Catch turns into a rollback
            ' and False.
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                  " WHERE CODSUCURSAL = " & codSucursal & _
                  " AND CODPRODUCTO = " & CODPOLLITO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' Both counters move by the same amount, so their sum stays as it was:
            ' CANTIDADDEVUELTA 50, CANTIDADACTUAL 900 and cantidad 50 become 0 and 950.
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADDEVUELTA = CANTIDADDEVUELTA - " & cantidad & _
                   ", CANTIDADACTUAL = CANTIDADACTUAL + " & cantidad & _
                   "  WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The return's detail rows are deleted before its header, and the batch line that
            ' referenced the return goes last.
            sql = "DELETE FROM DEVOLUCIONCOMPRADETALLE WHERE CODDEVOLUCION = " & codDevolucionCompra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM DEVOLUCIONCOMPRA WHERE CODDEVOLUCION = " & codDevolucionCompra & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODDEVOLUCIONCOMPRA = " & codDevolucionCompra
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes one purchase-expense line from a batch. Before the delete, it lowers the batch's
    ''' COSTOACTUAL and the branch's CODPOLLITO COSTOPPALCIERRE by the line's per-bird share. That
    ''' share is SUM(CANTIDAD * COSTO / CANTIDADFECHA) over the lines of that purchase: 10 units at
    ''' 50 over a CANTIDADFECHA of 1000 take 0.5 off the unit cost.
    ''' </summary>
    Public Function EliminarGasto(ByVal codProduccion As Long, ByVal codCompra As Long, ByVal numProduccion As String, ByVal codSucursal As Long, _
               ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
               ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' The two cost updates sit in their own Try. If either raises, for instance by
            ' dividing by a CANTIDADFECHA of 0, an information message is shown and the method
            ' still deletes the line and commits, so the line is removed without its cost being
            ' taken back. An update that ran before the failing one keeps its effect.
            Try

                sql = ""
                sql = "UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL - " & _
                      "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                      "WHERE CODPRODUCCION = " & codProduccion & " AND CODCOMPRA = " & codCompra & _
                      ")" & "WHERE CODPRODUCCION = " & codProduccion
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE - " & _
                      "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                      "WHERE CODPRODUCCION = " & codProduccion & " AND CODCOMPRA = " & codCompra & _
                      ")" & "WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codSucursal
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox("Este gasto no será tenido en cuenta para reponer el costo debido a que no hay pollitos en producción", _
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Elimar línea")
            End Try

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODCOMPRA = " & codCompra
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as EliminarGasto, keyed by the transfer code instead of the purchase code, for
    ''' expense lines that came from a transfer. The transfer document and branch stock quantities
    ''' are left unchanged.
    ''' </summary>
    Public Function EliminarGastoTransferido(ByVal codProduccion As Long, ByVal codTransferencia As Long, ByVal numProduccion As String, ByVal codSucursal As Long, _
              ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
              ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' As in EliminarGasto, a failure in either cost update is reported and passed over
            ' rather than rolled back, and the line is still deleted.
            Try

                sql = ""
                sql = "UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL - " & _
                      "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                      "WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & _
                      ")" & "WHERE CODPRODUCCION = " & codProduccion
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE - " & _
                      "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                      "WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & _
                      ")" & "WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codSucursal
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox("Este gasto no será tenido en cuenta para reponer el costo debido a que no hay pollitos en producción", _
                       MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Elimar línea")
            End Try

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODTRANSFERENCIA = " & codTransferencia
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Reverses one mortality adjustment. The dead quantity goes back into CODPOLLITO stock at the
    ''' branch and into CANTIDADACTUAL, and CANTIDADMUERTA drops by it. The adjustment's detail, its
    ''' header and then the batch line are deleted. Quantity conversion and error handling match
    ''' EliminarDevolucionCompra.
    ''' </summary>
    Public Function EliminarMortandad(ByVal codProduccion As Long, ByVal codAjuste As Long, _
                                      ByVal cantidad As String, ByVal numProduccion As String, ByVal codSucursal As Long, _
                             ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                             ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                  " WHERE CODSUCURSAL = " & codSucursal & _
                  " AND CODPRODUCTO = " & CODPOLLITO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' CANTIDADMUERTA 30, CANTIDADACTUAL 970 and cantidad 30 become 0 and 1000; the sum of
            ' the two counters is unchanged.
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADMUERTA = CANTIDADMUERTA - " & cantidad & _
                   ", CANTIDADACTUAL = CANTIDADACTUAL + " & cantidad & _
                   "  WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & codAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM AJUSTE WHERE CODAJUSTE = " & codAjuste & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODAJUSTE = " & codAjuste
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Removes one feed-shipment line. It lowers COSTOACTUAL and the CODPOLLITO COSTOPPALCIERRE by
    ''' the line's per-bird cost, using the same formula as EliminarGasto, then deletes the batch
    ''' line. Unlike EliminarGastoTransferido, the cost updates have no inner Try, so a failure
    ''' there rolls back the whole removal. The TRANFERENCIA document and stock quantities are not
    ''' changed.
    ''' </summary>
    Public Function EliminarEnvioBalanceado(ByVal codProduccion As Long, ByVal codTransferencia As Long, ByVal numProduccion As String, ByVal codSucursal As Long, _
               ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
               ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try

            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET COSTOACTUAL = COSTOACTUAL - " & _
                   "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                   "WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & _
                   ")" & "WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = COSTOPPALCIERRE - " & _
                  "(SELECT SUM((CANTIDAD * COSTO / CANTIDADFECHA)) FROM PRODUCCIONPOLLODETALLE " & _
                  "WHERE CODPRODUCCION = " & codProduccion & " AND CODTRANSFERENCIA = " & codTransferencia & _
                  ")" & "WHERE CODPRODUCTO = " & CODPOLLITO & " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODTRANSFERENCIA = " & codTransferencia
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Undoes one ENVIO AL MATADERO transfer. CODPOLLO stock is added back at the batch branch and
    ''' taken off at the destination, and CANTIDADTRANSFERIDA drops by the amount. The transfer
    ''' document and its batch line are deleted. cantidad goes through the same comma-decimal
    ''' conversion as the other methods.
    ''' </summary>
    Public Function EliminarEnvioMatadero(ByVal codProduccion As Long, ByVal codTransferencia As Long, _
                                     ByVal cantidad As String, ByVal numProduccion As String, ByVal codSucursal As Long, _
                             ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                             ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "EliminarLinea")
        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                  " WHERE CODSUCURSAL = " & codSucursal & _
                  " AND CODPRODUCTO = " & CODPOLLO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' The lookup is made from the transfer code before the TRANFERENCIA row is deleted
            ' below, and the value it returns is used as the destination branch code.
            Dim sucursalDestino As Long = funcion.Validar_Tabla("SUCURSALDESTINO", "TRANFERENCIA", "CODTRANSFERENCIA", codTransferencia, codEmpresa)

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                  " WHERE CODSUCURSAL = " & sucursalDestino & _
                  " AND CODPRODUCTO = " & CODPOLLO & ""
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' When the destination's CODPOLLO stock is exactly 0 after the subtraction, its
            ' COSTOPPALCIERRE is reset to 0 as well; any other quantity keeps its cost. With 100
            ' at the destination and cantidad 100, both become 0; with 150, the stock is 50 and
            ' the cost stays.
            sql = "UPDATE PRODUCTOSUCURSAL SET COSTOPPALCIERRE = 0 WHERE CODSUCURSAL = " & sucursalDestino & _
                " AND CODPRODUCTO = " & CODPOLLO & " AND CANTIDAD = 0 "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' Only CANTIDADTRANSFERIDA changes on the batch; CANTIDADACTUAL is not touched.
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADTRANSFERIDA = CANTIDADTRANSFERIDA - " & cantidad & _
                  " WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' The transfer's detail rows are deleted before its header, and the batch line goes
            ' last.
            sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codTransferencia & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codTransferencia & " "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "DELETE FROM PRODUCCIONPOLLODETALLE WHERE CODPRODUCCION = " & codProduccion & _
                   " AND CODTRANSFERENCIA = " & codTransferencia
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("EliminarLinea")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Moves cantidad out of a batch into CODPOLLO stock. The batch's CANTIDADACTUAL and the
    ''' branch's CODPOLLITO stock drop by it, CODPOLLO stock at the same branch rises by it, and
    ''' that row's COSTOPPALCIERRE is set to costoActual. A non-empty fecha also sets FECHAFIN,
    ''' which moves the batch from the open list to the closed list.
    ''' </summary>
    Public Function Procesar(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal CODPOLLO As Long, _
                             ByVal CODPOLLITO As Long, ByVal cantidad As String, ByVal costoActual As String, _
                             ByVal fecha As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                             ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ProcesarProduccion")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Both texts go through the comma-decimal conversion, so 1.000 becomes 1000 and 2,75
            ' becomes 2.75, ready to be concatenated as numeric literals.
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            costoActual = costoActual.Replace(".", "")
            costoActual = costoActual.Replace(",", ".")
            costoActual = Decimal.Parse(costoActual, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = " UPDATE PRODUCCIONPOLLO SET CANTIDADACTUAL = CANTIDADACTUAL - " & cantidad & _
                        "       WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            ' fecha is sent as a parameter rather than concatenated, and the server converts the
            ' string to the FECHAFIN type, so its format has to be one the server accepts. The
            ' parameters are cleared before and after because cmd is shared and the statements
            ' that follow have no @fecha.
            If Not fecha.Equals("") Then
                sql = ""
                sql = " UPDATE PRODUCCIONPOLLO SET FECHAFIN = @fecha" & _
                            "       WHERE CODPRODUCCION = " & codProduccion
                cmd.CommandText = sql
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@fecha", fecha)
                cmd.ExecuteNonQuery()
                cmd.Parameters.Clear()
            End If

            sql = ""
            sql = " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                    "       WHERE CODPRODUCTO = " & CODPOLLITO & _
                    "       AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            ' An upsert in one batch. If the branch already has a CODPOLLO row, the quantity is
            ' added and COSTOPPALCIERRE is overwritten with costoActual, not averaged with the old
            ' cost. Otherwise a row is inserted with STOCKINICIAL 0 and FECGRA from GETDATE.
            ' Example: 200 in stock at 3.00, cantidad 1000 and cost 2.75 leave 1200 at 2.75.
            sql = " IF EXISTS(SELECT CANTIDAD " & _
                  "       FROM PRODUCTOSUCURSAL " & _
                  "       WHERE CODPRODUCTO = " & CODPOLLO & _
                  "       AND CODSUCURSAL = " & codSucursal & ")" & _
                  "       BEGIN " & _
                  "           UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                  ",            COSTOPPALCIERRE = " & costoActual & "           WHERE CODPRODUCTO = " & CODPOLLO & _
                  "           AND CODSUCURSAL = " & codSucursal & "       END " & _
                  "       ELSE " & _
                  "       BEGIN " & _
                  "           INSERT INTO PRODUCTOSUCURSAL(CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL, COSTOPPALCIERRE, FECGRA ) " & _
                  "          VALUES(" & CODPOLLO & ", " & codSucursal & ", " & cantidad & ", 0, " & costoActual & ", GETDATE()" & ")" & _
                  "        END "
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 1, 0, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ProcesarProduccion")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Helper for Eliminar. For each adjustment line it adds CANTIDAD back to that line's product
    ''' stock at the given branch, then deletes the adjustment's AJUSTEDETALLE and AJUSTE rows. It
    ''' uses cmd as the caller left it, so cmd must already be bound to the open transaction. Any
    ''' exception ends the loop and returns False with no message, leaving the rollback to the
    ''' caller.
    ''' </summary>
    Public Function EliminarAjustes(ByVal codigoProduccion As Long, ByVal codigoSucursal As Long, _
                                  ByVal detalles As DataTable) As Boolean
        Dim cantidad As String
        Dim i As Long
        Dim codigoAjuste As Long

        Try
            For i = 0 To detalles.Rows.Count - 1
                ' CStr formats the stored number with the current culture, and the dot and comma
                ' swap then makes a SQL literal; this holds when that culture writes decimals with
                ' a comma, as 12,5 becoming 12.5. Unlike the public methods, there is no
                ' Decimal.Parse here.
                cantidad = CStr(detalles.Rows.Item(CInt(i)).Item("CANTIDAD"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                      " WHERE CODSUCURSAL = " & codigoSucursal & _
                      " AND CODPRODUCTO = " & detalles.Rows.Item(CInt(i)).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                codigoAjuste = CLng(detalles.Rows.Item(CInt(i)).Item("CODAJUSTE"))
                sql = ""
                sql = "DELETE FROM AJUSTEDETALLE WHERE CODAJUSTE = " & codigoAjuste & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "DELETE FROM AJUSTE WHERE CODAJUSTE = " & codigoAjuste & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Helper for Eliminar, shaped like EliminarAjustes but for returns. Each line's quantity is
    ''' subtracted from the product's stock at the branch, and the DEVOLUCIONCOMPRADETALLE and
    ''' DEVOLUCIONCOMPRA rows are deleted. It expects the key in a column named CODDEVOLUCION and
    ''' relies on cmd being bound to the caller's transaction.
    ''' </summary>
    Public Function EliminarDevoluciones(ByVal codigoProduccion As Long, ByVal codigoSucursal As Long, _
                                  ByVal detalles As DataTable) As Boolean
        Dim cantidad As String
        Dim i As Long
        Dim codigoDevolucion As Long

        Try
            For i = 0 To detalles.Rows.Count - 1
                cantidad = CStr(detalles.Rows.Item(CInt(i)).Item("CANTIDAD"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                      " WHERE CODSUCURSAL = " & codigoSucursal & _
                      " AND CODPRODUCTO = " & detalles.Rows.Item(CInt(i)).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                codigoDevolucion = CLng(detalles.Rows.Item(CInt(i)).Item("CODDEVOLUCION"))
                sql = ""
                sql = "DELETE FROM DEVOLUCIONCOMPRADETALLE WHERE CODDEVOLUCION = " & codigoDevolucion & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "DELETE FROM DEVOLUCIONCOMPRA WHERE CODDEVOLUCION = " & codigoDevolucion & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Helper for Eliminar over CODPOLLO transfer lines. The quantity goes back to the origin
    ''' branch as CODPOLLITO stock, the line's product is taken off the destination branch, and the
    ''' TRANSFERENCIASDETALLE and TRANFERENCIA rows are deleted. All rows in detalles share the one
    ''' destination passed in, which is why Eliminar sends one row per call.
    ''' </summary>
    Public Function EliminarTransferencias(ByVal codigoProduccion As Long, ByVal sucursalOrigen As Long, ByVal sucursalDestino As Long, _
                          ByVal detalles As DataTable, ByVal CODPOLLITO As Long) As Boolean
        Dim cantidad As String
        Dim i As Integer
        Dim codigoTransferencia As Long

        Try
            For i = 0 To detalles.Rows.Count - 1
                ' DataTable resolves column names without regard to case when no two columns
                ' differ only by case, so "cantidad" finds the CANTIDAD column that Eliminar
                ' filled.
                cantidad = CStr(detalles.Rows.Item(i).Item("cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                      " WHERE CODSUCURSAL = " & sucursalOrigen & _
                      " AND CODPRODUCTO = " & CODPOLLITO & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                      " WHERE CODSUCURSAL = " & sucursalDestino & _
                      " AND CODPRODUCTO = " & detalles.Rows.Item(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                codigoTransferencia = CLng(detalles.Rows.Item(i).Item("CODTRANSFERENCIA"))
                sql = ""
                sql = "DELETE FROM TRANSFERENCIASDETALLE WHERE CODTRANSFERENCIA = " & codigoTransferencia & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = "DELETE FROM TRANFERENCIA WHERE CODTRANSFERENCIA = " & codigoTransferencia & " "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Helper for Eliminar: adds each line's quantity to that product's stock at the destination
    ''' branch, with no change at the origin and no document deleted. Like the other helpers, it
    ''' runs on cmd as the caller bound it and reports failure only by returning False.
    ''' </summary>
    Public Function ActualizarTransferencias(ByVal sucursalDestino As Long, _
                                    ByVal detalles As DataTable) As Boolean
        Dim cantidad As String
        Dim i As Integer

        Try
            For i = 0 To detalles.Rows.Count - 1
                cantidad = CStr(detalles.Rows.Item(i).Item("cantidad"))
                cantidad = cantidad.Replace(".", "")
                cantidad = cantidad.Replace(",", ".")

                sql = ""
                sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                      " WHERE CODSUCURSAL = " & sucursalDestino & _
                      " AND CODPRODUCTO = " & detalles.Rows.Item(i).Item("CODPRODUCTO") & ""
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reopens a closed batch. FECHAFIN is cleared so the batch shows in the open list again, and
    ''' CANTIDADACTUAL is set to cantidad rather than increased by it. The same amount moves at the
    ''' branch from CODPOLLO stock back to CODPOLLITO stock. COSTOPPALCIERRE is left as Procesar set
    ''' it.
    ''' </summary>
    Public Function ReestablecerProduccion(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal codSucursal As Long, _
                                           ByVal sucursal As String, ByVal codUsuario As Long, ByVal codEmpresa As Long, _
                                           ByVal CODPOLLITO As Long, ByVal CODPOLLO As Long, ByVal cantidad As String) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ReestablecerProduccion")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            ' Unlike the other methods, there is no dot and comma swap: the text is parsed as
            ' invariant with thousands separators rejected. So 1500.5 and 1500 pass, while 1.500,5
            ' throws and the Catch rolls back.
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET FECHAFIN = NULL WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET CANTIDADACTUAL = " & cantidad & " WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & " WHERE CODPRODUCTO = " & CODPOLLO & _
                  " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = "UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & " WHERE CODPRODUCTO = " & CODPOLLITO & _
                  " AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 0, 1, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ReestablecerProduccion")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Reopens a batch by clearing FECHAFIN only; quantities and stock are untouched. The audit row
    ''' gets an empty branch name, since none is passed in.
    ''' </summary>
    Public Function ReestablecerProduccionSinTransferencia(ByVal codProduccion As Long, ByVal numProduccion As String, _
                                                           ByVal codUsuario As Long, ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "ReestablecerProduccion")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = "UPDATE PRODUCCIONPOLLO SET FECHAFIN = NULL WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, "", 0, 0, 1, codUsuario, codEmpresa, cmd)

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("ReestablecerProduccion")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

    ''' <summary>
    ''' Puts cantidad back into a batch: CANTIDADACTUAL and the branch's CODPOLLITO stock rise by
    ''' it, and CODPOLLO stock drops by it. This is the quantity half of Procesar run backwards.
    ''' FECHAFIN and COSTOPPALCIERRE are not changed, and the audit call passes the same flags as
    ''' Procesar, 0, 1, 0, where the delete and restore methods pass 0, 0, 1.
    ''' </summary>
    Public Function DevolverProduccion(ByVal codProduccion As Long, ByVal numProduccion As String, ByVal CODPOLLO As Long, _
                                       ByVal CODPOLLITO As Long, ByVal cantidad As String, _
                                       ByVal codSucursal As Long, ByVal sucursal As String, ByVal codUsuario As Long, _
                                       ByVal codEmpresa As Long) As Boolean
        ser.Abrir(sqlc)
        myTrans = sqlc.BeginTransaction(IsolationLevel.ReadUncommitted, "DevolverProduccion")

        cmd.Connection = sqlc
        cmd.Transaction = myTrans

        Try
            cantidad = cantidad.Replace(".", "")
            cantidad = cantidad.Replace(",", ".")
            cantidad = Decimal.Parse(cantidad, NumberStyles.Number And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)

            sql = ""
            sql = " UPDATE PRODUCCIONPOLLO SET CANTIDADACTUAL = CANTIDADACTUAL + " & cantidad & _
                        "       WHERE CODPRODUCCION = " & codProduccion
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD + " & cantidad & _
                   "       WHERE CODPRODUCTO = " & CODPOLLITO & _
                   "       AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            sql = ""
            sql = " UPDATE PRODUCTOSUCURSAL SET CANTIDAD = CANTIDAD - " & cantidad & _
                   "       WHERE CODPRODUCTO = " & CODPOLLO & _
                   "       AND CODSUCURSAL = " & codSucursal
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()

            '********************Registro de Auditoria****************************
            auditoria.InsertarTabla("Producción actual de Pollos", "Producción Nº " & numProduccion, sucursal, 0, 1, 0, codUsuario, codEmpresa, cmd)
            '******************************************************************

            myTrans.Commit()
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                myTrans.Rollback("DevolverProduccion")
            Catch ex2 As Exception
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ser.Cerrar(sqlc)
        End Try
    End Function

End Class
