Imports BD
Imports System.Data.SqlClient
Partial Public Class GenerarDatosFinancieros


    ''' <summary>
    ''' Builds one T-SQL batch and runs it in a single transaction. For each month, the batch posts
    ''' a journal header in MOVIFINANCIERO with balanced debit and credit lines in
    ''' MOVIFINANCIERODET, built from the qualifying 'DC' purchases, and links those purchases in
    ''' MOVIFINANCIEROMOVI. condiciones is pasted into six WHERE clauses after every occurrence of
    ''' the text FECHA, even inside a longer name, is rewritten to C.FECHACOMPRA, so it must be
    ''' empty or begin with a connector such as AND.
    ''' </summary>
    Public Function DiferenciaCambioMES(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String) As String

        dt = New DataTable
        ' Reads today's quotation for the main currency and uses only the first row. This runs
        ' before the Try, so an empty table makes Rows(0) throw straight to the caller with no
        ' transaction opened.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0).Item("Cotizacion1Compra")
        ' The quotation text uses "." for thousands and "," for decimals, but the SQL literal
        ' needs "." as the decimal point. Dots must be stripped before commas become dots:
        ' "1.234,56" becomes "1234,56" and then "1234.56", whereas the reverse order would give
        ' "1234.56" and then "123456".
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        cotizacion2 = dt.Rows(0).Item("Cotizacion2Compra")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")


        sql = ""

        ' Everything below is one batch sent as a single command text, so its variables, cursors
        ' and running totals live only for that batch and all of it runs under the one transaction
        ' opened further down.
        sql = " DECLARE @CODEMPRESA NUMERIC(9), @CODUSUARIO NUMERIC(9), @CODSUCURSAL NUMERIC(9) " & vbCrLf
        sql = sql & " DECLARE @CODFINANCIERO NUMERIC(25), @CODMODULO NUMERIC(9), @CODSISTEMAS NUMERIC(9) " & vbCrLf
        sql = sql & " DECLARE @CODMONEDAPRINCIPAL NUMERIC(9), @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @FECHAMOVI VARCHAR(10), @CONTADOR NUMERIC(25), @CODCENTROCOSTO NUMERIC(9) " & vbCrLf
        sql = sql & " DECLARE @CANDECIMALESIMPORTE NUMERIC(9), @NUMMOVIMIENTO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @COLUMNA NUMERIC(9), @CODCOMPRA NUMERIC(18), @CODCOM NUMERIC(18), @NUMCOMPROBANTE NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @FECHACOMPRA VARCHAR(10), @CODMONEDA NUMERIC(9), @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @IMPORTE NUMERIC(18,5), @CODPLANCUENTA NUMERIC(25) " & vbCrLf
        sql = sql & " DECLARE @PRIMERO NUMERIC(9), @FECHA VARCHAR(10), @CODDETFINANCIERO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @COMENTARIOD VARCHAR(80), @MES INT ,  @FECHADIF VARCHAR(10), @ORDENMES INT, @ULTIMODIA INT, @DESSUCURSALPERTENECE VARCHAR(80), @SUCURSALPERTENECE NUMERIC(9) " & vbCrLf
        sql = sql & " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT , @PROVEEDOR VARCHAR (1000), @NUMPAGODIF VARCHAR (20), @NUMCOMPRADIF VARCHAR (50) " & vbCrLf
        sql = sql & " SET @CONTADOR = 0 " & vbCrLf
        sql = sql & " SET @CODEMPRESA = " & codEmpresa & " " & vbCrLf
        sql = sql & " SET @CODUSUARIO =  " & codUsuario & " " & vbCrLf

        sql = sql & " SET @CODCENTROCOSTO = (SELECT MAX(CODCENTRO) FROM COMPRAS WHERE ESTADO = 5 AND CODCOMPRADIF IS NOT NULL AND CODPAGODIF IS NOT NULL) " & vbCrLf
        sql = sql & " SET @CANDECIMALESIMPORTE = " & candecimalesimporte & " " & vbCrLf
        sql = sql & " SET @CODMONEDAPRINCIPAL =  " & codMonedaPrincipal & " " & vbCrLf
        ' The quotations are pasted in as numeric literals, which is why the normalization above
        ' is needed. They become the quotation of every header written by this run.
        sql = sql & " SET @COTIZACION1P =  " & cotizacion1 & " " & vbCrLf
        sql = sql & " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf
        sql = sql & " SET @CODSUCURSAL =  (SELECT MAX(CODSUCURSAL) FROM COMPRAS WHERE ESTADO = 5 AND CODCOMPRADIF IS NOT NULL AND CODPAGODIF IS NOT NULL) " & vbCrLf

        ' Each row of this cursor is one side of one account for one month: COLUMNA 1 rows become
        ' debit lines and COLUMNA 2 rows credit lines. DCP groups debit the TIPOGASTODET account
        ' and credit the supplier account, and DCN groups do the reverse. Each side sums
        ' TOTALEXENTA over the same purchases, so for a month the debits equal the credits before
        ' rounding.
        sql = sql & " DECLARE CURSORDIFCAMBIO CURSOR  FOR " & vbCrLf
        sql = sql & " /* CUANDO ES DCP(+) - DEBE: CTA DIF CAMBIO PERDIDA HABER: CTA PROVEEDOR  */ " & vbCrLf
        sql = sql & " /* CUANDO ES DCN(-) - DEBE: CTA PROVEEDOR HABER: CTA DIF CAMBIO HABER  */ " & vbCrLf
        sql = sql & " SELECT 1 AS COLUMNA, MAX(C.CODCOMPRA) AS CODCOMPRA, " & vbCrLf
        sql = sql & " MAX(RTRIM(C.NUMCOMPRA)) AS NUMCOMPROBANTE, MONTH(C.FECHACOMPRA) AS MES, " & vbCrLf
        sql = sql & " MAX(CONVERT( VARCHAR(10),C.FECHACOMPRA,103)) AS FECHACOMPRA,    " & vbCrLf
        sql = sql & " MAX(C.CODMONEDA) AS CODMONEDA, SUM(C.TOTALEXENTA) AS IMPORTE,  " & vbCrLf
        sql = sql & "  TG.CODPLANCUENTA AS CODPLANCUENTA, MAX(RTRIM(PR.APELLIDO)+ ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR    " & vbCrLf
        sql = sql & "  FROM COMPRAS C, SUCURSAL S, PROVEEDOR PR, TIPOGASTODET TG, MONEDA M, TIPOCOMPROBANTE T    " & vbCrLf
        sql = sql & "  WHERE C.CODPROVEEDOR = PR.CODPROVEEDOR    " & vbCrLf
        sql = sql & "  AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODTIPOGASTODET = TG.CODTIPOGASTODET       " & vbCrLf
        sql = sql & "  AND C.CODMONEDA = M.CODMONEDA  AND C.CODCOMPROBANTE = T.CODCOMPROBANTE     " & vbCrLf
        sql = sql & "  AND C.ESTADO = 5       " & vbCrLf
        sql = sql & "  AND C.CODEMPRESA =   @CODEMPRESA       " & vbCrLf
        sql = sql & "  AND TG.CODPLANCUENTA IS NOT NULL  AND PR.CODPLANCUENTA IS NOT NULL      " & vbCrLf
        ' Purchases with any CONCOMPRAS row are left out, along with those lacking either account,
        ' lacking CODCOMPRADIF or CODPAGODIF, or not in state 5.
        sql = sql & "  AND (SELECT COUNT(CC.CODCOMPRA) FROM CONCOMPRAS CC WHERE CC.CODCOMPRA = C.CODCOMPRA) = 0   " & vbCrLf
        sql = sql & "  AND T.NUMTIPOCOMPRO = 'DC'       " & vbCrLf
        sql = sql & "  AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL     " & vbCrLf
        sql = sql & "  AND TG.NUMTIPOGASTODET = 'DCP'   " & condiciones.Replace("FECHA", "C.FECHACOMPRA") _
                  & "  GROUP BY MONTH(C.FECHACOMPRA), TG.CODPLANCUENTA   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf
        sql = sql & " SELECT 2 AS COLUMNA,    " & vbCrLf
        sql = sql & "  MAX(C.CODCOMPRA) AS CODCOMPRA, MAX(RTRIM(C.NUMCOMPRA)) AS NUMCOMPROBANTE,   " & vbCrLf
        sql = sql & "  MONTH(C.FECHACOMPRA) AS MES,   " & vbCrLf
        sql = sql & "  MAX(CONVERT( VARCHAR(10),C.FECHACOMPRA,103)) AS FECHACOMPRA,    " & vbCrLf
        sql = sql & "  MAX(C.CODMONEDA) AS CODMONEDA,  SUM(C.TOTALEXENTA) AS IMPORTE,     " & vbCrLf
        sql = sql & "  (PR.CODPLANCUENTA) AS CODPLANCUENTA, MAX(RTRIM(PR.APELLIDO)+ ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR  " & vbCrLf
        sql = sql & "  FROM COMPRAS C, SUCURSAL S, PROVEEDOR PR, TIPOGASTODET TG, MONEDA M, TIPOCOMPROBANTE T   " & vbCrLf
        sql = sql & "  WHERE C.CODPROVEEDOR = PR.CODPROVEEDOR   " & vbCrLf
        sql = sql & "  AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODTIPOGASTODET = TG.CODTIPOGASTODET   " & vbCrLf
        sql = sql & "  AND C.CODMONEDA = M.CODMONEDA  AND C.CODCOMPROBANTE = T.CODCOMPROBANTE  " & vbCrLf
        sql = sql & "  AND C.ESTADO = 5   " & vbCrLf
        sql = sql & "  AND C.CODEMPRESA =   @CODEMPRESA " & vbCrLf
        sql = sql & "  AND TG.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & "  AND PR.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & "  AND (SELECT COUNT(CC.CODCOMPRA) FROM CONCOMPRAS CC WHERE CC.CODCOMPRA = C.CODCOMPRA) = 0   " & vbCrLf
        sql = sql & "  AND T.NUMTIPOCOMPRO = 'DC'       " & vbCrLf
        sql = sql & "  AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL     " & vbCrLf
        sql = sql & "  AND TG.NUMTIPOGASTODET = 'DCP'  " & condiciones.Replace("FECHA", "C.FECHACOMPRA") _
                  & "  GROUP BY MONTH(C.FECHACOMPRA), PR.CODPLANCUENTA " & vbCrLf
        sql = sql & "UNION ALL    " & vbCrLf
        sql = sql & " SELECT 1 AS COLUMNA,    " & vbCrLf
        sql = sql & " MAX(C.CODCOMPRA) AS CODCOMPRA,   " & vbCrLf
        sql = sql & " MAX(RTRIM(C.NUMCOMPRA)) AS NUMCOMPROBANTE, MONTH(C.FECHACOMPRA) AS MES,   " & vbCrLf
        sql = sql & " MAX(CONVERT( VARCHAR(10),C.FECHACOMPRA,103)) AS FECHACOMPRA,    " & vbCrLf
        sql = sql & " MAX(C.CODMONEDA) AS CODMONEDA, SUM(C.TOTALEXENTA) AS IMPORTE,    " & vbCrLf
        sql = sql & "  PR.CODPLANCUENTA AS CODPLANCUENTA, MAX( RTRIM(PR.APELLIDO)+ ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR    " & vbCrLf
        sql = sql & "  FROM COMPRAS C, SUCURSAL S, PROVEEDOR PR, TIPOGASTODET TG, MONEDA M, TIPOCOMPROBANTE T    " & vbCrLf
        sql = sql & "  WHERE C.CODPROVEEDOR = PR.CODPROVEEDOR    " & vbCrLf
        sql = sql & "  AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODTIPOGASTODET = TG.CODTIPOGASTODET   " & vbCrLf
        sql = sql & "  AND C.CODMONEDA = M.CODMONEDA AND C.CODCOMPROBANTE = T.CODCOMPROBANTE    " & vbCrLf
        sql = sql & "  AND C.ESTADO = 5   " & vbCrLf
        sql = sql & "  AND C.CODEMPRESA = @CODEMPRESA    " & vbCrLf
        sql = sql & "  AND TG.CODPLANCUENTA IS NOT NULL AND PR.CODPLANCUENTA IS NOT NULL    " & vbCrLf
        sql = sql & "  AND (SELECT COUNT(CC.CODCOMPRA) FROM CONCOMPRAS CC WHERE CC.CODCOMPRA = C.CODCOMPRA) = 0    " & vbCrLf
        sql = sql & "  AND T.NUMTIPOCOMPRO = 'DC'    " & vbCrLf
        sql = sql & "  AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL     " & vbCrLf
        sql = sql & "  AND TG.NUMTIPOGASTODET = 'DCN'   " & condiciones.Replace("FECHA", "C.FECHACOMPRA") _
            & "  GROUP BY MONTH(C.FECHACOMPRA), PR.CODPLANCUENTA  " & vbCrLf
        sql = sql & " UNION ALL    " & vbCrLf
        sql = sql & " SELECT 2 AS COLUMNA, MAX(C.CODCOMPRA) AS CODCOMPRA,   " & vbCrLf
        sql = sql & " MAX(RTRIM(C.NUMCOMPRA)) AS NUMCOMPROBANTE,  MONTH(C.FECHACOMPRA) AS MES,   " & vbCrLf
        sql = sql & " MAX(CONVERT( VARCHAR(10),C.FECHACOMPRA,103)) AS FECHACOMPRA,    " & vbCrLf
        sql = sql & " MAX(C.CODMONEDA) AS CODMONEDA, SUM(C.TOTALEXENTA) AS IMPORTE,    " & vbCrLf
        sql = sql & "  (TG.CODPLANCUENTA) AS CODPLANCUENTA, MAX( RTRIM(PR.APELLIDO)+ ' ' + RTRIM(PR.NOMBRE)) AS PROVEEDOR     " & vbCrLf
        sql = sql & "  FROM COMPRAS C, SUCURSAL S, PROVEEDOR PR, TIPOGASTODET TG, MONEDA M, TIPOCOMPROBANTE T       " & vbCrLf
        sql = sql & "  WHERE C.CODPROVEEDOR = PR.CODPROVEEDOR       " & vbCrLf
        sql = sql & "  AND C.CODSUCURSAL = S.CODSUCURSAL AND C.CODTIPOGASTODET = TG.CODTIPOGASTODET      " & vbCrLf
        sql = sql & "  AND C.CODMONEDA = M.CODMONEDA AND C.CODCOMPROBANTE = T.CODCOMPROBANTE   " & vbCrLf
        sql = sql & "  AND C.ESTADO = 5       " & vbCrLf
        sql = sql & "  AND C.CODEMPRESA =   @CODEMPRESA       " & vbCrLf
        sql = sql & "  AND TG.CODPLANCUENTA IS NOT NULL AND PR.CODPLANCUENTA IS NOT NULL     " & vbCrLf
        sql = sql & "  AND (SELECT COUNT(CC.CODCOMPRA) FROM CONCOMPRAS CC WHERE CC.CODCOMPRA = C.CODCOMPRA) = 0  " & vbCrLf
        sql = sql & "  AND T.NUMTIPOCOMPRO = 'DC'  " & vbCrLf
        sql = sql & "  AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL   " & vbCrLf
        sql = sql & "  AND TG.NUMTIPOGASTODET = 'DCN'    " & condiciones.Replace("FECHA", "C.FECHACOMPRA") _
                  & "  GROUP BY MONTH(C.FECHACOMPRA), TG.CODPLANCUENTA " & vbCrLf
        ' The ORDER BY applies to the whole UNION ALL. Sorting by month first is what lets the
        ' loop detect a month change by comparing each row with the previous one; within a month,
        ' debit rows (1) come before credit rows (2).
        sql = sql & "  ORDER BY MES , COLUMNA , CODPLANCUENTA   " & vbCrLf
        ' UPDLOCK with HOLDLOCK keeps the lock on MOVIFINANCIERO until the transaction ends, so
        ' another run cannot read the same maximum before this one commits. Each new header takes
        ' the next number, and on an empty table numbering starts at 1.
        sql = sql & " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf
        sql = sql & " OPEN CURSORDIFCAMBIO " & vbCrLf
        ' The fetch list follows the SELECT column order, so the MES column lands in @ORDENMES.
        ' @FECHACOMPRA holds the latest date of the group, which always falls in the group's
        ' month.
        sql = sql & " FETCH NEXT FROM CURSORDIFCAMBIO INTO @COLUMNA, @CODCOMPRA, @NUMCOMPROBANTE, @ORDENMES, @FECHACOMPRA, @CODMONEDA, @IMPORTE, @CODPLANCUENTA, @PROVEEDOR   " & vbCrLf
        ' @PRIMERO = 0 means the next row must open a new header. If the cursor is empty,
        ' @FECHACOMPRA stays NULL, the loop is skipped and @CONTADOR remains 0.
        sql = sql & " SET @PRIMERO = 0 " & vbCrLf
        sql = sql & " SET @SUMADEBE = 0 " & vbCrLf
        sql = sql & " SET @SUMAHABER = 0 " & vbCrLf
        sql = sql & " SET @DIFERENCIA = 0 " & vbCrLf
        sql = sql & " SET @MES = MONTH(@FECHACOMPRA) " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        ' On a month change the previous header is balanced first, because rounding each group to
        ' whole units can make the totals drift. For example, DCP debits of 10.4 and 20.4 on two
        ' TIPOGASTODET accounts give 10 + 20 = 30, while one supplier credit of 30.8 gives 31. The
        ' difference of 1 is added to the last debit line, making it 21.
        sql = sql & " IF @MES <> MONTH(@FECHACOMPRA)  " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @PRIMERO = 0 " & vbCrLf
        sql = sql & " IF @SUMADEBE > @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf
        ' The WHERE on @CODFINANCIERO limits the adjustment to the header being closed, so a month
        ' that wrote no credit line gets no adjustment.
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " IF @SUMADEBE < @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " SET @SUMADEBE = 0 " & vbCrLf
        sql = sql & " SET @SUMAHABER = 0 " & vbCrLf
        sql = sql & " SET @DIFERENCIA = 0 " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' On the first row of a month, the next CODFINANCIERO is allocated and the header is
        ' inserted. It is dated on the day returned by DBO.FNULTIMODIAMES for that month and year,
        ' in the main currency, with today's quotations rather than the purchases' own.
        sql = sql & " IF @PRIMERO = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf
        sql = sql & " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf
        sql = sql & " SET @ULTIMODIA = DBO.FNULTIMODIAMES(MONTH(@FECHACOMPRA),YEAR(@FECHACOMPRA)) " & vbCrLf
        ' The string is day/month/year, so the CAST below reads it correctly only under a session
        ' date format that puts the day first.
        sql = sql & " SET @FECHAMOVI = CONVERT(VARCHAR, @ULTIMODIA) + '/' + CONVERT(VARCHAR, MONTH(@FECHACOMPRA)) + '/' + CONVERT(VARCHAR, YEAR(@FECHACOMPRA))  " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIERO(CODFINANCIERO,  CODUSUARIO, CODEMPRESA, " & vbCrLf
        sql = sql & " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf
        sql = sql & " VALUES(@CODFINANCIERO,  @CODUSUARIO, @CODEMPRESA, " & vbCrLf
        sql = sql & " GETDATE(), @CODMONEDAPRINCIPAL, CAST(@FECHAMOVI AS DATETIME), @COTIZACION1P, @COTIZACION2P) " & vbCrLf
        sql = sql & " SET @CODDETFINANCIERO = 1 " & vbCrLf
        ' DATENAME returns the month name in the session's language, and the same text goes on
        ' every line of this header.
        sql = sql & " SET @COMENTARIOD = 'Diferencia de Cambio de '  + DATENAME(MONTH, @FECHACOMPRA)    " & vbCrLf
        ' Links each purchase of this month that has no MOVIFINANCIEROMOVI row yet to the new
        ' header. The cursor is declared anew for every header, which works only because it is
        ' closed and deallocated before the loop gets back here; redeclaring a live cursor name
        ' fails.
        sql = sql & " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf
        sql = sql & " SELECT  DISTINCT C.CODCOMPRA AS CODCOMPRA " & vbCrLf
        sql = sql & " FROM COMPRAS C " & vbCrLf
        sql = sql & " INNER JOIN TIPOGASTODET TG ON C.CODTIPOGASTODET = TG.CODTIPOGASTODET   " & vbCrLf
        sql = sql & " INNER JOIN PROVEEDOR PR ON C.CODPROVEEDOR = PR.CODPROVEEDOR " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE T  ON C.CODCOMPROBANTE = T.CODCOMPROBANTE  " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " WHERE C.CODEMPRESA = @CODEMPRESA " & vbCrLf
        sql = sql & " " & condiciones.Replace("FECHA", "C.FECHACOMPRA")
        sql = sql & " AND C.ESTADO = 5 AND PR.CODPLANCUENTA IS NOT NULL  AND TG.CODPLANCUENTA IS NOT NULL  " & vbCrLf
        sql = sql & " AND T.NUMTIPOCOMPRO = 'DC' AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL " & vbCrLf
        sql = sql & " AND MONTH( C.FECHACOMPRA) = MONTH(@FECHACOMPRA)  " & vbCrLf
        sql = sql & " AND ISNULL((SELECT (M.CODCOMPRA) FROM MOVIFINANCIEROMOVI M WHERE M.CODCOMPRA = C.CODCOMPRA),0) = 0 " & vbCrLf
        sql = sql & " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOM " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIEROMOVI(CODCOMPRA, CODFINANCIERO) " & vbCrLf
        sql = sql & " VALUES(@CODCOM, @CODFINANCIERO) " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOM " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf
        ' Records the month now open, so the check at the top of the loop fires on the first row
        ' of the next month.
        sql = sql & "  SET @MES = MONTH(@FECHACOMPRA) " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' Writes a debit line for a COLUMNA 1 row, with the amount rounded to whole units. A group
        ' that rounds to 0 or below, such as 0.4, writes no line but is still counted in
        ' @CONTADOR. @ULTIMALINEADEBE remembers the line that absorbs a later rounding difference.
        sql = sql & " IF @COLUMNA = 1  AND ROUND(@IMPORTE,0) > 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf
        sql = sql & " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CODPLANCUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0 , 13) " & vbCrLf
        sql = sql & " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " & vbCrLf
        sql = sql & " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf
        sql = sql & " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' The credit-side counterpart. @ULTIMALINEAHABER is the line that absorbs the difference
        ' when debits exceed credits.
        sql = sql & " IF @COLUMNA = 2  AND ROUND(@IMPORTE,0) > 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf
        sql = sql & " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CODPLANCUENTA, @COMENTARIOD, 0, ROUND(@IMPORTE,0), 13) " & vbCrLf
        sql = sql & " SET @ULTIMALINEAHABER = @CODDETFINANCIERO " & vbCrLf
        sql = sql & " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf
        sql = sql & " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' @PRIMERO rises above 0 after the first row, so only one header is created per month, and
        ' it is reset to 0 at the month break. @CONTADOR counts every fetched row and becomes the
        ' returned count.
        sql = sql & " SET @PRIMERO = @PRIMERO + 1 " & vbCrLf
        sql = sql & " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORDIFCAMBIO INTO @COLUMNA, @CODCOMPRA, @NUMCOMPROBANTE, @ORDENMES, @FECHACOMPRA, @CODMONEDA, @IMPORTE, @CODPLANCUENTA, @PROVEEDOR   " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " CLOSE CURSORDIFCAMBIO " & vbCrLf
        sql = sql & " DEALLOCATE CURSORDIFCAMBIO " & vbCrLf
        ' The month break only fires when a new month arrives, so the last month is balanced here,
        ' after the loop, with the same rule. Its purchases are linked again using @MES, which
        ' still holds that last month; only purchases without a link are picked up.
        sql = sql & " IF @CONTADOR > 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " IF @SUMADEBE > @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " IF @SUMADEBE < @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " SET @SUMADEBE = 0 " & vbCrLf
        sql = sql & " SET @SUMAHABER = 0 " & vbCrLf
        sql = sql & " SET @DIFERENCIA = 0 " & vbCrLf
        sql = sql & " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf
        sql = sql & " SELECT  DISTINCT C.CODCOMPRA AS CODCOMPRA " & vbCrLf
        sql = sql & " FROM COMPRAS C " & vbCrLf
        sql = sql & " INNER JOIN TIPOGASTODET TG ON C.CODTIPOGASTODET = TG.CODTIPOGASTODET   " & vbCrLf
        sql = sql & " INNER JOIN PROVEEDOR PR ON C.CODPROVEEDOR = PR.CODPROVEEDOR " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE T  ON C.CODCOMPROBANTE = T.CODCOMPROBANTE  " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON C.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " WHERE C.CODEMPRESA = @CODEMPRESA " & vbCrLf
        sql = sql & " " & condiciones.Replace("FECHA", "C.FECHACOMPRA")
        sql = sql & " AND C.ESTADO = 5 AND PR.CODPLANCUENTA IS NOT NULL  AND TG.CODPLANCUENTA IS NOT NULL  " & vbCrLf
        sql = sql & " AND T.NUMTIPOCOMPRO = 'DC' AND C.CODCOMPRADIF IS NOT NULL AND C.CODPAGODIF IS NOT NULL " & vbCrLf
        sql = sql & " AND MONTH(C.FECHACOMPRA) = @MES " & vbCrLf
        sql = sql & " AND ISNULL((SELECT (M.CODCOMPRA) FROM MOVIFINANCIEROMOVI M WHERE M.CODCOMPRA = C.CODCOMPRA),0) = 0 " & vbCrLf
        sql = sql & " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOM " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIEROMOVI(CODCOMPRA, CODFINANCIERO) " & vbCrLf
        sql = sql & " VALUES(@CODCOM, @CODFINANCIERO) " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOM " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' The only result set of the batch; the code below reads CONTADOR from it.
        sql = sql & " SELECT @CONTADOR AS CONTADOR "

        ' Left Nothing so the Catch can tell whether a transaction was begun before the failure.
        myTrans = Nothing
        Try
            ser = New ABD
            cnn = New SqlConnection

            cnn = ser.Abrir
            cmd = New SqlCommand
            ' BeginTransaction needs the connection returned by ser.Abrir to be open. The same
            ' name is passed to Rollback below. The UPDLOCK, HOLDLOCK hint in the batch keeps its
            ' lock until this transaction commits or rolls back.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionDifCambioMes")
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' CommandTimeout is in seconds, so the batch may run for about 83 hours before the
            ' client gives up.
            cmd.CommandTimeout = 300000
            ' ExecuteReader runs the whole batch, so every insert and update is done inside the
            ' transaction before the count row is read; none of it is kept until Commit.
            dr = cmd.ExecuteReader

            Dim res As String = ""
            Dim largo As Long
            Try
                ' The reader must be closed before Commit, because the connection cannot run
                ' another command while a reader is open on it. The Finally closes it even when
                ' reading CONTADOR fails, and the rethrow passes that failure to the outer Catch.
                dr.Read()
                largo = dr.Item("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                dr.Close()
            End Try


            ' A nonzero count yields " -OK." even when every fetched amount rounded to zero and no
            ' line was written.
            If largo = 0 Then
                res = " -Sin Datos."
            Else
                res = " -OK."
            End If

            ' Committed only after the count is read and the reader is closed.
            myTrans.Commit()
            Return res

        Catch ex As Exception
            ' Shows the full exception text in a message box before any rollback is attempted.
            MsgBox(ex.ToString)

            Try
                ' Rolls back the named transaction started above. If Rollback fails with a
                ' SqlException while the transaction still has a connection, "Ha ocurrido un
                ' error!" is returned; every other path reaching the end returns the same text
                ' without the exclamation mark. Exceptions other than SqlException from Rollback
                ' are not caught here and leave the method after the outer Finally.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionDifCambioMes")

            Catch ex2 As SqlException

                If Not myTrans.Connection Is Nothing Then

                    Return "Ha ocurrido un error!"

                End If
            Finally

            End Try

            Return "Ha ocurrido un error"
        Finally
            ' Runs on every exit from the Try, including after a Return or an exception thrown
            ' from the Catch, so the connection goes back to ser.Cerrar.
            ser.Cerrar(cnn)
        End Try

    End Function

End Class
