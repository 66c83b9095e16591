Imports System.Data.SqlClient
Imports BD.ABD
Imports Funcion
Partial Public Class GenerarDatosFinancieros

#Region "INTEGRACION ORDEN DE PRODUCCION DE FABRICA A FINANCIERO"
    Public Function OrdenProduccionFabrica(ByVal codEmpresa As Int64, _
                                    ByVal codUsuario As Int64, _
                                   ByVal candecimalesimporte As Int32, _
                                    ByVal codMonedaPrincipal As Int64, _
                                    ByVal condiciones As String, _
                                    ByVal FechaHasta As String) As String

        ' The exchange rates are for today's date, not for FechaHasta or the order dates. Only the
        ' first row of "Table" is read, so an empty result makes Rows(0) throw here. That happens
        ' before the Try, so the error reaches the caller before any connection is opened.
        dt = New DataTable
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' The rates arrive as text with "." as the thousands separator and "," as the decimal
        ' mark. Removing the dots and then swapping the comma turns, for example, "1.234,50" into
        ' "1234.50", which the batch can use directly as a numeric literal for @COTIZACION1P and
        ' @COTIZACION2P.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")


        ' Holds the number of journal headers the batch created, read from its final SELECT; zero
        ' means no branch-month group qualified.
        Dim contador As Int64
        ' The outer cursor groups qualifying orders by year, month and branch, ordered by date and
        ' then branch number. An order qualifies only if it has no MOVIFINANCIEROMOVI link yet and
        ' none of its raw materials lacks CUENTAMERCADERIA, so a second run skips orders already
        ' posted. @CODFINANCIERO is read once as MAX+1 under UPDLOCK, HOLDLOCK, which holds the
        ' lock until the transaction ends so a concurrent run cannot take the same number. It is
        ' then increased by one for each group.
        sql = ""
        ' For each group a MOVIFINANCIERO header is dated d/m/yyyy, taking the day from
        ' FNULTIMODIAMES and the month and year from the group, and carries today's rates.
        ' CURSORDETALLE sums quantity × cost × the order's COTIZACION1 per merchandise account.
        ' ORDEN 1 rows (finished products) become debit lines and ORDEN 2 rows (raw materials)
        ' become credit lines, each rounded to zero decimals and numbered from 1. Rounding can
        ' leave the entry unbalanced, so the gap is added to the last line of the smaller side:
        ' debits 1000 against credits 998 add 2 to the last credit line. Every order in the group
        ' is then linked to the header in MOVIFINANCIEROMOVI.
        sql = " DECLARE @CODORDENPRODUCCION NUMERIC(18),@NUMEROOP VARCHAR(10),@CODMONEDA NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(9),@CODEMPRESA NUMERIC(9) " & vbCrLf & _
              " DECLARE @CODSUCURSALOP NUMERIC(9) " & vbCrLf & _
              " DECLARE @CODCOMPROBANTE NUMERIC(18), @FECHAOP DATETIME " & vbCrLf & _
              " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf & _
              " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbCrLf & _
              " DECLARE @CENTROCOSTO NUMERIC(18) " & vbCrLf & _
              " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " & vbCrLf & _
              " DECLARE @CODFINANCIERO NUMERIC(18) " & vbCrLf & _
              " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100) " & vbCrLf & _
              " DECLARE @MONEDAPRINCIPAL NUMERIC(18) " & vbCrLf & _
              " DECLARE @NUMMOVIMIENTO NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODSISTEMAS NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODMODULO NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODDETFINANCIERO NUMERIC(18) " & vbCrLf & _
              " DECLARE @CUENTA NUMERIC(18) " & vbCrLf & _
              " DECLARE @IMPORTE NUMERIC(18,5) " & vbCrLf & _
              " DECLARE @CONTADOR NUMERIC(18) " & vbCrLf & _
              " DECLARE @ORDEN INT, @FECHAMOVI VARCHAR(10), @ULTIMODIA INT " & vbCrLf & _
              " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " & vbCrLf & _
              " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT " & vbCrLf & _
              " DECLARE @MES INT, @ORDENFECHA AS DATETIME, @NUMSUCURSALOP VARCHAR(10), @ANO AS INT " & vbCrLf & _
              " SET @CONTADOR = 0 " & vbCrLf & _
              " SET @CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
              " SET @CODUSUARIO =  " & codUsuario & " " & vbCrLf & _
              " SET @CANDECIMALESIMPORTE =  " & candecimalesimporte & " " & vbCrLf & _
              " SET @MONEDAPRINCIPAL =  " & codMonedaPrincipal & " " & vbCrLf & _
              " SET @COTIZACION1P = " & cotizacion1 & " " & vbCrLf & _
              " SET @COTIZACION2P = " & cotizacion2 & " " & vbCrLf & _
              " SET @ANO = YEAR(CAST('" & Replace(FechaHasta, "'", "''") & "' AS DATETIME)) " & vbCrLf & _
              " /*ORDEN DE PRODUCCION*/ " & vbCrLf & _
              " DECLARE CURSORORDENPRODUCCION CURSOR STATIC FOR " & vbCrLf & _
              " SELECT OP.CODSUCURSAL AS CODSUCURSALOP, " & vbCrLf & _
              " MAX(MONTH(OP.FECHAOP)) AS MES, " & vbCrLf & _
              " CAST(MAX(OP.FECHAOP) AS DATETIME) AS ORDENFECHA, " & vbCrLf & _
              " RTRIM(MAX(S.NUMSUCURSAL)) AS NUMSUCURSALOP " & vbCrLf & _
              " FROM ORDENPRODUCCIONFABRICA OP " & vbCrLf & _
              " INNER JOIN ORDENPRODUCCIONMATERIAPRIMAFABRICA OPM ON OP.CODORDENPRODUCCION = OPM.CODORDENPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON OPM.CODPRODUCTOMATERIAPRIMA = P.CODPRODUCTO " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON  OP.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE OP.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "OP.FECHAOP") & _
              " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf & _
              " AND ISNULL((SELECT (M.CODORDENPRODUCCIONFABRICA) FROM MOVIFINANCIEROMOVI M WHERE M.CODORDENPRODUCCIONFABRICA = (OP.CODORDENPRODUCCION)),0) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MP.CODPRODUCTOMATERIAPRIMA) FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA MP INNER JOIN PRODUCTOS PP ON MP.CODPRODUCTOMATERIAPRIMA = PP.CODPRODUCTO " & vbCrLf & _
              " WHERE PP.CUENTAMERCADERIA IS NULL AND MP.CODORDENPRODUCCION = OP.CODORDENPRODUCCION) = 0 " & vbCrLf & _
              " GROUP BY YEAR(OP.FECHAOP), MONTH(OP.FECHAOP), OP.CODSUCURSAL " & vbCrLf & _
              " ORDER BY ORDENFECHA, NUMSUCURSALOP " & vbCrLf & _
              " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
              " OPEN CURSORORDENPRODUCCION " & vbCrLf & _
              " FETCH NEXT FROM CURSORORDENPRODUCCION INTO @CODSUCURSALOP, @MES, @FECHAOP, @NUMSUCURSALOP " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
              " SET @ULTIMODIA = DBO.FNULTIMODIAMES(MONTH(@FECHAOP),YEAR(@FECHAOP)) " & vbCrLf & _
              " SET @FECHAMOVI = CONVERT(VARCHAR, @ULTIMODIA) + '/' + CONVERT(VARCHAR, MONTH(@FECHAOP)) + '/' + CONVERT(VARCHAR, YEAR(@FECHAOP)) " & vbCrLf & _
              " /*MOVIFINANCIERO*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
              "  FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
              " VALUES(@CODFINANCIERO, @CODUSUARIO,@CODEMPRESA, " & vbCrLf & _
              " GETDATE(), @MONEDAPRINCIPAL, @FECHAMOVI, @COTIZACION1P,@COTIZACION2P) " & vbCrLf & _
              " SET @SUMADEBE = 0 " & vbCrLf & _
              " SET @SUMAHABER = 0 " & vbCrLf & _
              " SET @DIFERENCIA = 0 " & vbCrLf & _
              " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
              " SET @COMENTARIOD = 'Orden de Produccion de Fabrica de ' + DATENAME(MONTH, @FECHAOP) " & vbCrLf & _
              " SET @COMENTARIOH = 'Orden de Produccion de Fabrica de ' + DATENAME(MONTH, @FECHAOP) " & vbCrLf & _
              " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf & _
              " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CODPLANCUENTA, " & vbCrLf & _
              " SUM(OPM.CANTIDAD * OPM.COSTO * OP.COTIZACION1) AS IMPORTE " & vbCrLf & _
              " FROM ORDENPRODUCCIONFABRICA OP " & vbCrLf & _
              " INNER JOIN ORDENPRODUCCIONDETALLEFABRICA OPM ON OP.CODORDENPRODUCCION = OPM.CODORDENPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON OPM.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON  OP.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE OP.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
              " AND MONTH(OP.FECHAOP) = MONTH(@FECHAOP) " & vbCrLf & _
              " AND YEAR(OP.FECHAOP) = YEAR(@FECHAOP) " & vbCrLf & _
              " AND OP.CODSUCURSAL = @CODSUCURSALOP " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "OP.FECHAOP") & _
              " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf & _
              " AND ISNULL((SELECT (M.CODORDENPRODUCCIONFABRICA) FROM MOVIFINANCIEROMOVI M WHERE M.CODORDENPRODUCCIONFABRICA = (OP.CODORDENPRODUCCION)),0) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MP.CODPRODUCTOMATERIAPRIMA) FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA MP INNER JOIN PRODUCTOS PP ON MP.CODPRODUCTOMATERIAPRIMA = PP.CODPRODUCTO " & vbCrLf & _
              " WHERE PP.CUENTAMERCADERIA IS NULL AND MP.CODORDENPRODUCCION = OP.CODORDENPRODUCCION) = 0 " & vbCrLf & _
              " GROUP BY P.CUENTAMERCADERIA " & vbCrLf & _
              " UNION ALL " & vbCrLf & _
              " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CODPLANCUENTA, " & vbCrLf & _
              " SUM(OPM.CANTIDAD * OPM.COSTO * OP.COTIZACION1) AS IMPORTE " & vbCrLf & _
              " FROM ORDENPRODUCCIONFABRICA OP " & vbCrLf & _
              " INNER JOIN ORDENPRODUCCIONMATERIAPRIMAFABRICA OPM ON OP.CODORDENPRODUCCION = OPM.CODORDENPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON OPM.CODPRODUCTOMATERIAPRIMA = P.CODPRODUCTO " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON  OP.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE OP.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
              " AND MONTH(OP.FECHAOP) = MONTH(@FECHAOP) " & vbCrLf & _
              " AND YEAR(OP.FECHAOP) = YEAR(@FECHAOP) " & vbCrLf & _
              " AND OP.CODSUCURSAL = @CODSUCURSALOP " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "OP.FECHAOP") & _
              " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf & _
              " AND ISNULL((SELECT (M.CODORDENPRODUCCIONFABRICA) FROM MOVIFINANCIEROMOVI M WHERE M.CODORDENPRODUCCIONFABRICA = (OP.CODORDENPRODUCCION)),0) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MP.CODPRODUCTOMATERIAPRIMA) FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA MP INNER JOIN PRODUCTOS PP ON MP.CODPRODUCTOMATERIAPRIMA = PP.CODPRODUCTO " & vbCrLf & _
              " WHERE PP.CUENTAMERCADERIA IS NULL AND MP.CODORDENPRODUCCION = OP.CODORDENPRODUCCION) = 0 " & vbCrLf & _
              " GROUP BY P.CUENTAMERCADERIA " & vbCrLf & _
              " ORDER BY ORDEN, CODPLANCUENTA " & vbCrLf & _
              " OPEN CURSORDETALLE " & vbCrLf & _
              " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " IF @ORDEN = 1 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MoviAsientoDet Debe */ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0,5) " & vbCrLf & _
              " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " & vbCrLf & _
              " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf & _
              " END " & vbCrLf & _
              " ELSE " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MoviAsientoDet Haber */ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH,0, ROUND(@IMPORTE,0) , 5) " & vbCrLf & _
              " SET @ULTIMALINEAHABER = @CODDETFINANCIERO " & vbCrLf & _
              " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf & _
              " END " & vbCrLf & _
              " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORDETALLE " & vbCrLf & _
              " DEALLOCATE CURSORDETALLE " & vbCrLf & _
              " IF @SUMADEBE > @SUMAHABER " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf & _
              " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf & _
              " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf & _
              " END " & vbCrLf & _
              " IF @SUMADEBE < @SUMAHABER " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf & _
              " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf & _
              " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf & _
              " END " & vbCrLf & _
              " SET @SUMADEBE = 0 " & vbCrLf & _
              " SET @SUMAHABER = 0 " & vbCrLf & _
              " SET @DIFERENCIA = 0 " & vbCrLf & _
              " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf & _
              " SELECT DISTINCT (OP.CODORDENPRODUCCION) AS CODOP " & vbCrLf & _
              " FROM ORDENPRODUCCIONMATERIAPRIMAFABRICA OPD " & vbCrLf & _
              " INNER JOIN ORDENPRODUCCIONFABRICA OP ON OPD.CODORDENPRODUCCION = OP.CODORDENPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON OPD.CODPRODUCTOMATERIAPRIMA = P.CODPRODUCTO " & vbCrLf & _
              " INNER JOIN PRODUCTOS PP ON OPD.CODPRODUCTOMATERIAPRIMA = PP.CODPRODUCTO " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON OP.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE OP.CODEMPRESA =   @CODEMPRESA " & vbCrLf & _
              " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf & _
              " AND PP.CUENTAMERCADERIA IS NOT NULL " & vbCrLf & _
              " AND MONTH(OP.FECHAOP) = MONTH(@FECHAOP) " & vbCrLf & _
              " AND YEAR(OP.FECHAOP) = YEAR(@FECHAOP) " & vbCrLf & _
              " AND OP.CODSUCURSAL = @CODSUCURSALOP " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "OP.FECHAOP") & _
              " AND (SELECT COUNT(CODORDENPRODUCCIONFABRICA) FROM MOVIFINANCIEROMOVI M WHERE M.CODORDENPRODUCCIONFABRICA = OP.CODORDENPRODUCCION) = 0 " & vbCrLf & _
              " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODORDENPRODUCCION " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT INTO MOVIFINANCIEROMOVI(CODORDENPRODUCCIONFABRICA, CODFINANCIERO) " & vbCrLf & _
              " VALUES(@CODORDENPRODUCCION, @CODFINANCIERO) " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODORDENPRODUCCION " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
              " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf & _
              " FETCH NEXT FROM CURSORORDENPRODUCCION INTO @CODSUCURSALOP, @MES, @FECHAOP, @NUMSUCURSALOP " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORORDENPRODUCCION " & vbCrLf & _
              " DEALLOCATE CURSORORDENPRODUCCION " & vbCrLf & _
              " SELECT @CONTADOR AS CONTADOR "

        ' Everything from opening the connection to Commit runs inside this block, so a failure
        ' anywhere in the batch undoes every header, line and link it wrote.
        Try


            ' Resetting myTrans first lets the Catch tell whether this call actually started a
            ' transaction before trying to roll it back.
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlConnection
            cnn = ser.Abrir()
            ' The whole batch runs in one named ReadCommitted transaction, so other ReadCommitted
            ' sessions see none of the new entries until Commit.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionOrdenProd.")
            ' The shared command is given this call's connection and transaction. SqlClient
            ' requires a command on a connection with a pending transaction to carry that
            ' transaction.
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' CommandTimeout is measured in seconds, so 5 * 60000 allows 300000 seconds for the
            ' whole batch.
            cmd.CommandTimeout = 5 * 60000
            ' Only the final SELECT @CONTADOR returns a result set. Cursor declarations, FETCH
            ' INTO and inserts do not, so the first row read is the counter.
            dr = cmd.ExecuteReader
            Dim Mensaje As String = ""
            Try
                ' The single Read is enough because the batch ends with exactly one SELECT that
                ' returns one row. A failure during Read is rethrown unchanged to the outer Catch,
                ' which rolls back.
                dr.Read()
                contador = dr("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                ' The reader is closed on every path so the connection is free for Commit or
                ' Rollback; a transaction cannot complete while a reader is still open on its
                ' connection.
                dr.Close()
            End Try
            ' A zero count gives " -Sin Datos." and any other count gives " -Fábrica OK.". The
            ' text becomes the return value only after Commit succeeds.
            If contador = 0 Then
                Mensaje = " -Sin Datos."
            Else
                Mensaje = " -Fábrica OK."
            End If
            ' Commit makes the headers, the balanced lines and the order links permanent together;
            ' it must come after the reader is closed.
            myTrans.Commit()
            OrdenProduccionFabrica = Mensaje

        Catch ex As Exception
            ' A failure is shown to the user in a message box before the rollback. The function
            ' then returns a fixed error text instead of throwing.
            MsgBox(ex.ToString)
            Try
                ' Rolling back with the name given in BeginTransaction undoes the whole
                ' transaction. myTrans is still Nothing if the failure happened before
                ' BeginTransaction, in which case nothing is rolled back.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionOrdenProd.")
            Catch ex2 As SqlException
                ' If the rollback itself raises a SqlException while the transaction still reports
                ' a connection, the error text is returned at once. The outer Finally still runs
                ' and closes the connection.
                If Not myTrans.Connection Is Nothing Then
                    OrdenProduccionFabrica = "Ha ocurrido un error al iniciar la integración. Verifique los parametros!"
                    Exit Function
                End If
            Finally
            End Try
            ' Reached after a successful rollback, when no transaction was started, or when a
            ' failed rollback left no connection; the caller gets the same text in each case.
            OrdenProduccionFabrica = "Ha ocurrido un error al iniciar la integración. Verifique los parametros!"

        Finally
            ' Runs on every path, including the early Exit Function, so the connection opened by
            ' ser.Abrir is always passed back to Cerrar.
            ser.Cerrar(cnn)
        End Try
    End Function
#End Region

End Class
