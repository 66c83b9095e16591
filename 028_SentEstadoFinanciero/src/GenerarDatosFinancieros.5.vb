Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros
    ''' <summary>
    ''' Builds one T-SQL batch as text and runs it inside a single transaction. The batch groups
    ''' pending stock adjustments of the company by year, month and owning branch. For each group it
    ''' writes one MOVIFINANCIERO header, links the group's adjustments in MOVIFINANCIEROMOVI,
    ''' writes rounded debit and credit lines in MOVIFINANCIERODET, and moves any rounding
    ''' difference onto one line of the lighter side. It returns " -OK." when at least one group was
    ''' processed, " -Sin Datos." when none was, and an error text when the batch fails and is
    ''' rolled back.
    ''' </summary>
    Function Ajustes(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String, ByVal fechaHasta As String) As String
        Dim t As String
        dt = New DataTable
        ' The rates are looked up for the current date (Now), not for fechaHasta, and they fill
        ' COTIZACION1 and COTIZACION2 of every header this run writes. The line amounts do not use
        ' them, because each detail row multiplies by the rate stored on its own adjustment. An
        ' empty result makes Rows(0) throw here, before the Try below, so the caller receives the
        ' exception instead of an error string.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0)("Cotizacion1venta")
        ' The rate text is concatenated straight into the script, so it must become a SQL numeric
        ' literal. Dots are removed first and the comma then becomes the decimal point, so
        ' "1.234,56" turns into "1234,56" and then "1234.56". Swapping the two Replace calls would
        ' delete the new decimal point as well.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second rate goes through the same two-step conversion. A comma left in either text
        ' would turn the SET statements below into a syntax error and fail the whole batch.
        cotizacion2 = dt.Rows(0)("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        sql = ""

        ' Every variable used anywhere in the batch is declared up front. A T-SQL variable
        ' declaration is scoped to the whole batch, not to the loop it sits in, and this matters
        ' for the table variable declared inside the loop further down.
        sql = " DECLARE @CODAJUSTE NUMERIC(18),@NUMAJUSTE VARCHAR(10),@CODMONEDA NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " & vbCrLf
        sql = sql & " DECLARE @CODCOMPROBANTE NUMERIC(18), @FECHAAJUSTE DATETIME " & vbCrLf
        sql = sql & " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CENTROCOSTO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " & vbCrLf
        sql = sql & " DECLARE @CODFINANCIERO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100) " & vbCrLf
        sql = sql & " DECLARE @MONEDAPRINCIPAL NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @NUMMOVIMIENTO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CODSISTEMAS NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CODMODULO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CODDETFINANCIERO NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @CUENTA NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @IMPORTE NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @CONTADOR NUMERIC(18) " & vbCrLf
        sql = sql & " DECLARE @ORDEN INT, @MES INT, @ULTIMODIA INT, @FECHAMOVI VARCHAR(10), @NUMSUCURSAL VARCHAR(80), @DESSUCURSALPERTENECE VARCHAR(80) " & vbCrLf
        sql = sql & " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " & vbCrLf
        sql = sql & " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT " & vbCrLf
        sql = sql & " DECLARE @CUENTAPOLLOFAENADO NUMERIC(25), @CUENTAVENTAPOLLOFAENADO NUMERIC(25), @ANO INT " & vbCrLf
        ' @CONTADOR counts processed groups and is the only value the batch hands back, through
        ' the final SELECT.
        sql = sql & " SET @CONTADOR = 0 " & vbCrLf
        ' Company, user and main currency are written into the script as numeric literals. The
        ' cut-off date instead arrives as the @FECHAHASTA command parameter, which is added just
        ' before execution.
        sql = sql & " SET @EMPRESA =   " & codEmpresa & "  " & vbCrLf
        sql = sql & " SET @USUARIO =   " & codUsuario & "  " & vbCrLf
        sql = sql & " SET @MONEDAPRINCIPAL =  " & codMonedaPrincipal & "  " & vbCrLf
        ' These header rates rely on the point-decimal text prepared above. They are copied
        ' unchanged into every MOVIFINANCIERO row created in this run.
        sql = sql & " SET @COTIZACION1P =  " & cotizacion1 & "  " & vbCrLf
        sql = sql & " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf
        ' @FECHAHASTA is not declared in the script; it is the parameter the command supplies. If
        ' SQL Server cannot cast the fechaHasta text to DATETIME under the session's date
        ' settings, the batch fails here and execution goes to the rollback path.
        sql = sql & " SET @ANO = YEAR(CAST(@FECHAHASTA AS DATETIME)) " & vbCrLf

        '/*AJUSTE*/
        sql = sql & " /*AJUSTE*/ " & vbCrLf
        ' The outer cursor yields one row per year, month and owning branch that has at least one
        ' pending adjustment. STATIC makes SQL Server snapshot the result when the cursor opens,
        ' so the MOVIFINANCIEROMOVI rows inserted during the loop do not change the set of groups
        ' being walked.
        sql = sql & " DECLARE CURSORAJUSTES CURSOR STATIC FOR " & vbCrLf
        sql = sql & " SELECT S.CODSUCURSALPERTENECE AS CODSUCURSAL, " & vbCrLf
        ' MAX of the adjustment date gives a representative date inside the group's month. Later
        ' steps use only its month and year: for the entry date, the inner filter and the
        ' description text.
        sql = sql & " CAST(MAX(AJ.FECHAAJUSTE) AS DATETIME) AS FECHAAJUSTE, " & vbCrLf
        sql = sql & " MONTH(AJ.FECHAAJUSTE) AS MES, " & vbCrLf
        ' The branch number and description come from the owning branch (PE), not from the branch
        ' where the adjustment was recorded. Adjustments from several branches that share an owner
        ' therefore land in one entry.
        sql = sql & " RTRIM(MAX(PE.NUMSUCURSAL)) AS NUMSUCURSAL, RTRIM(MAX(PE.DESSUCURSAL)) AS DESSUCURSALPERTENECE " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        ' S is the branch where the adjustment was recorded; the next join reaches its owning
        ' branch through CODSUCURSALPERTENECE.
        sql = sql & " INNER JOIN SUCURSAL S ON AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        '/*traigo la sucursal de pertenencia*/
        sql = sql & " INNER JOIN SUCURSAL PE ON S.CODSUCURSALPERTENECE = PE.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        ' Because these are inner joins, an adjustment with no matching voucher type or concept
        ' row is excluded. This applies even to kinds that never use the concept's account.
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf

        sql = sql & " WHERE  AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        ' condiciones is caller-supplied SQL text, appended after the company filter with a
        ' leading space, so it must be empty or start with AND. Every occurrence of FECHA is
        ' rewritten to AJ.FECHAAJUSTE, including occurrences inside longer words, so the text
        ' should name the date only as FECHA. The same rewritten text is repeated in every query
        ' below, which keeps the outer groups, the inner cursor and each detail branch on the same
        ' date range.
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        ' The OR list accepts eight kinds of adjustment. Each kind is defined by TIPOAJUSTE (1 or
        ' 0), ESTADO (NULL or 1) and the voucher type code, plus the account that kind needs. The
        ' same list is repeated in the inner cursor and mirrored by the detail branches. Changing
        ' one copy alone makes groups and their lines stop matching, for example a header written
        ' with no detail lines.
        sql = sql & " AND ( " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos x mortandad*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AJ-' AND TC.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos AP+ x pollitos*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AP+' AND TC.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos utilizacion materiales 906 */ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' AND CA.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos utilizacion materiales 906 */ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' AND CA.CODPLANCUENTA IS NOT NULL) " & vbCrLf

        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos x inventario*/ " & vbCrLf
        ' Inventory adjustments are recognised by ESTADO = 1. Unlike the other kinds, they ignore
        ' the voucher type code and its account and need only the product's cost account.
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO = 1 AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos x inventario*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO = 1 AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf

        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes Otros Positivos*/ " & vbCrLf
        ' The 'other' kinds cover every adjustment with ESTADO NULL whose voucher type is none of
        ' 'AJ-', 'AP+' or '906'. They need both the voucher type account and the product cost
        ' account.
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+' AND TC.NUMTIPOCOMPRO <> '906' AND TC.CODPLANCUENTA IS NOT NULL AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes Otros Negativos*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+' AND TC.NUMTIPOCOMPRO <> '906' AND TC.CODPLANCUENTA IS NOT NULL AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf

        sql = sql & " ) " & vbCrLf
        ' Adjustments already linked in MOVIFINANCIEROMOVI are skipped, so running the integration
        ' again does not post the same adjustment twice. The subquery is used as a single value:
        ' if an adjustment is linked more than once, SQL Server raises an error because a subquery
        ' returned more than one value.
        sql = sql & " AND ISNULL((SELECT (M.CODAJUSTE) FROM MOVIFINANCIEROMOVI M WHERE M.CODAJUSTE = (AJ.CODAJUSTE)),0) = 0 " & vbCrLf
        '/*No se toman en cuenta los registros con productos sin cuenta*/
        sql = sql & " AND (SELECT COUNT(D.CODPRODUCTO) FROM AJUSTEDETALLE D INNER JOIN PRODUCTOS PP ON D.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf
        sql = sql & " WHERE (PP.CUENTAMERCADERIA IS NULL OR PP.CUENTACOSTO IS NULL) AND D.CODAJUSTE = AJ.CODAJUSTE) = 0 " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY YEAR(AJ.FECHAAJUSTE), MONTH(AJ.FECHAAJUSTE), S.CODSUCURSALPERTENECE " & vbCrLf
        ' Groups are walked by date and then by branch number, so the header numbers assigned in
        ' the loop rise in that order.
        sql = sql & " ORDER BY FECHAAJUSTE, NUMSUCURSAL " & vbCrLf
        sql = sql & "  " & vbCrLf

        ' The first header number is MAX + 1 over MOVIFINANCIERO, read once before the loop.
        ' UPDLOCK with HOLDLOCK keeps the lock until the transaction ends, so another session
        ' running the same statement waits instead of reading the same maximum. Later groups take
        ' consecutive numbers: with a current maximum of 41, the groups get 42, 43 and so on.
        sql = sql & " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf
        sql = sql & "  " & vbCrLf
        sql = sql & " OPEN CURSORAJUSTES " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORAJUSTES INTO @CODSUCURSAL, @FECHAAJUSTE, @MES, @NUMSUCURSAL, @DESSUCURSALPERTENECE " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        ' The counter is increased before any insert, so every fetched group adds one, even when
        ' its detail query yields no positive amounts.
        sql = sql & " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf
        ' @ULTIMODIA comes from DBO.FNULTIMODIAMES for the group's month and year. The movement
        ' date is then built as day/month/year text without zero padding, kept in the VARCHAR(10)
        ' @FECHAMOVI, and inserted as the header's FECHAMOVI.
        sql = sql & " SET @ULTIMODIA = DBO.FNULTIMODIAMES(MONTH(@FECHAAJUSTE),YEAR(@FECHAAJUSTE)) " & vbCrLf
        sql = sql & " SET @FECHAMOVI = CONVERT(VARCHAR, @ULTIMODIA) + '/' + CONVERT(VARCHAR, MONTH(@FECHAAJUSTE)) + '/' + CONVERT(VARCHAR, YEAR(@FECHAAJUSTE)) " & vbCrLf
        sql = sql & "  " & vbCrLf
        '/*MOVIFINANCIERO*/
        sql = sql & " /*MOVIFINANCIERO*/ " & vbCrLf
        ' Each group gets one header, written before its lines so the detail rows below can
        ' reference @CODFINANCIERO. User, company and currency come from the values set at the
        ' top, and FECGRA takes the server time.
        sql = sql & " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf
        sql = sql & " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf
        sql = sql & " VALUES(@CODFINANCIERO, @USUARIO,@EMPRESA, " & vbCrLf
        sql = sql & " GETDATE(),@MONEDAPRINCIPAL,@FECHAMOVI,@COTIZACION1P,@COTIZACION2P) " & vbCrLf

        ' The running totals and the line counter restart for each group. Detail line numbers
        ' therefore start at 1 under every header, and the rounding check compares only this
        ' entry's two sides.
        sql = sql & " SET @SUMADEBE = 0 " & vbCrLf
        sql = sql & " SET @SUMAHABER = 0 " & vbCrLf
        sql = sql & " SET @DIFERENCIA = 0 " & vbCrLf
        sql = sql & " SET @CODDETFINANCIERO = 0 " & vbCrLf
        ' Both descriptions name the month, in the session language via DATENAME, and the owning
        ' branch. The VARCHAR(100) variables silently cut off any text beyond 100 characters.
        ' Credit lines later append the branch number, while debit lines use this text as it is.
        sql = sql & " SET @COMENTARIOD = 'Ajustes de ' + DATENAME(MONTH, @FECHAAJUSTE) + ' - ' + @DESSUCURSALPERTENECE " & vbCrLf
        sql = sql & " SET @COMENTARIOH = 'Ajustes de ' + DATENAME(MONTH, @FECHAAJUSTE) + ' - ' + @DESSUCURSALPERTENECE  " & vbCrLf

        '/*Creo la tabla*/
        sql = sql & " DECLARE @TABLA TABLE (CODAJUSTE NUMERIC(18)) " & vbCrLf
        ' The table variable is declared inside the loop, but its declaration is batch-scoped, so
        ' it is created once and keeps its rows across iterations. This DELETE empties it so the
        ' detail query sees only the current group's adjustments. Without it, adjustments from
        ' earlier groups would be summed again under later headers.
        sql = sql & " DELETE FROM @TABLA " & vbCrLf
        '/*MOVIFINANCIEROMOVI*/
        sql = sql & " /*MOVIFINANCIEROMOVI*/ " & vbCrLf
        sql = sql & "  " & vbCrLf
        ' The inner cursor repeats the outer filter and, through the condition at its end, narrows
        ' it to the current group's month, year and owning branch. DISTINCT is needed because the
        ' joins yield one row per detail line, and each adjustment must be linked only once.
        sql = sql & " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " & vbCrLf
        sql = sql & " SELECT DISTINCT AJ.CODAJUSTE AS CODAJUSTE " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL PE ON S.CODSUCURSALPERTENECE = PE.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf

        sql = sql & " WHERE  AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND ( " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos x mortandad*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AJ-' AND TC.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos AP+ x pollitos*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AP+' AND TC.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos utilizacion materiales 906 */ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' AND CA.CODPLANCUENTA IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos utilizacion materiales 906 */ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' AND CA.CODPLANCUENTA IS NOT NULL) " & vbCrLf

        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes positivos x inventario*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO = 1 AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes negativos x inventario*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO = 1 AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf

        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes Otros Positivos*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=1 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+'  AND TC.NUMTIPOCOMPRO <> '906' AND TC.CODPLANCUENTA IS NOT NULL AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf
        sql = sql & " OR  " & vbCrLf
        sql = sql & " /* Condicion ajustes Otros Negativos*/ " & vbCrLf
        sql = sql & " (AJ.TIPOAJUSTE=0 and AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+'  AND TC.NUMTIPOCOMPRO <> '906' AND TC.CODPLANCUENTA IS NOT NULL AND P.CUENTACOSTO IS NOT NULL) " & vbCrLf

        sql = sql & " ) " & vbCrLf
        sql = sql & " AND ISNULL((SELECT (M.CODAJUSTE) FROM MOVIFINANCIEROMOVI M WHERE M.CODAJUSTE = (AJ.CODAJUSTE)),0) = 0 " & vbCrLf
        '/*No se toman en cuenta los registros con productos sin cuenta*/
        sql = sql & " AND (SELECT COUNT(D.CODPRODUCTO) FROM AJUSTEDETALLE D INNER JOIN PRODUCTOS PP ON D.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf
        sql = sql & " WHERE (PP.CUENTAMERCADERIA IS NULL OR PP.CUENTACOSTO IS NULL) AND D.CODAJUSTE = AJ.CODAJUSTE) = 0 " & vbCrLf
        ' Month and year are compared separately because the outer cursor grouped by both. @MES
        ' comes from the outer row, and the year comes from that row's representative date.
        sql = sql & " AND MONTH(AJ.FECHAAJUSTE) = @MES " & " AND YEAR(AJ.FECHAAJUSTE) = YEAR(@FECHAAJUSTE) AND S.CODSUCURSALPERTENECE = @CODSUCURSAL " & vbCrLf
        sql = sql & "  " & vbCrLf
        sql = sql & " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODAJUSTE " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        '/*TABLA*/
        sql = sql & " /*TABLA*/ " & vbCrLf
        ' Each adjustment id goes into two places. @TABLA drives the detail query, and
        ' MOVIFINANCIEROMOVI links the id to the current header and excludes it from later runs
        ' through the filter above.
        sql = sql & " INSERT INTO @TABLA(CODAJUSTE) " & vbCrLf
        sql = sql & " VALUES(@CODAJUSTE) " & vbCrLf
        '/*MOVIFINANCIEROMOVI*/
        sql = sql & " /*MOVIFINANCIEROMOVI*/ " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIEROMOVI(CODAJUSTE, CODFINANCIERO) " & vbCrLf
        sql = sql & " VALUES(@CODAJUSTE, @CODFINANCIERO) " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODAJUSTE " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf
        ' Deallocating at the end of each iteration is required. The DECLARE for this cursor runs
        ' again for the next group, and declaring a cursor name that still exists raises an error.
        sql = sql & " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf

        '/*Debe*/
        sql = sql & " /*Debe*/ " & vbCrLf
        ' The detail cursor is one UNION ALL of sixteen grouped queries over the adjustments in
        ' @TABLA. Eight have ORDEN 1 and give debit lines; eight have ORDEN 2 and give credit
        ' lines, one of each per kind of adjustment. Each debit branch has a credit twin with the
        ' same filter and amount expression but the accounts swapped, so before rounding both
        ' sides of an entry add up to the same total.
        sql = sql & " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf

        '/* DEBE... AJUSTE POR MORTANDAD - NEGATIVO*/
        sql = sql & " /* DEBE... AJUSTE POR MORTANDAD - NEGATIVO*/ " & vbCrLf

        ' Mortality ('AJ-') adjustments debit the voucher type's account, and their ORDEN 2 twin
        ' credits the product's merchandise account.
        sql = sql & " SELECT 1 AS ORDEN, TC.CODPLANCUENTA AS CUENTA, " & vbCrLf
        ' The amount multiplies quantity, average cost and the rate stored on the adjustment,
        ' summed per owning branch and account. For example, 10 units at 2.5 with a rate of 4
        ' contribute 100. A NULL in any factor makes that line's product NULL, and SUM ignores it.
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        ' Restricting to @TABLA ties the lines to the adjustments just linked to this header, so
        ' the amounts posted match the links written above.
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuaenta ajustes por mortandad*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0  AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AJ-'" & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, TC.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        ' UNION ALL keeps every row. A plain UNION would merge two branches that happen to produce
        ' the same order, account, amount and branch number, and the entry would lose one of its
        ' lines.
        sql = sql & " UNION ALL " & vbCrLf

        '/* AJUSTE POR POLLITO AP+ - POSITIVO*/
        sql = sql & " /* AJUSTE POR POLLITO AP+ - POSITIVO*/ " & vbCrLf
        ' 'AP+' adjustments go the opposite way from mortality: merchandise is debited here, and
        ' the voucher type's account is credited in the ORDEN 2 twin.
        sql = sql & " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON  S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los pollitos*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AP+' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf

        '/* DEBE... AJUSTE POR USO DE MATERIALES 906 - NEGATIVO*/
        sql = sql & " /* DEBE... AJUSTE POR USO DE MATERIALES 906 - NEGATIVO*/ " & vbCrLf
        ' For the '906' kind, the counterpart account comes from the adjustment's concept (CA)
        ' rather than from the voucher type. Negative ones debit that account and credit
        ' merchandise.
        sql = sql & " SELECT 1 AS ORDEN, CA.CODPLANCUENTA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND CA.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes por utilizacion de materiales 906*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0  AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, CA.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf

        '/* AJUSTE POR USO DE MERCADERIA 906 - POSITIVO*/
        sql = sql & " /* AJUSTE POR USO DE MERCADERIA 906 - POSITIVO*/ " & vbCrLf
        ' Positive '906' adjustments debit merchandise, and their twin credits the concept's
        ' account.
        sql = sql & " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON  S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND CA.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes por utilizacion de materiales 906*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf

        '/*AJUSTE POR INVENTARIO - POSITIVO*/
        sql = sql & " UNION ALL  /*AJUSTE POR INVENTARIO - POSITIVO*/ " & vbCrLf
        ' Positive inventory adjustments debit merchandise and credit the product's cost account;
        ' the negative branch below swaps the two.
        sql = sql & " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND P.CUENTACOSTO IS NOT NULL " & vbCrLf
        '/*Se toman en cuenta los ajustes de inventario POSITIVOS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO = 1 " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL /*AJUSTE POR INVENTARIO - NEGATIVO*/ " & vbCrLf

        ' Negative inventory adjustments debit the cost account, and their ORDEN 2 twin credits
        ' merchandise.
        sql = sql & " SELECT 1 AS ORDEN, P.CUENTACOSTO AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND P.CUENTACOSTO IS NOT NULL " & vbCrLf
        '/*Se toman en cuenta los ajustes de inventario NEGATIVOS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO = 1 " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTACOSTO " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL  /*OTROS - POSITIVO*/ " & vbCrLf

        'UNION ALL AJUSTES OTRO TIPO POSITIVOS
        sql = sql & " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        ' Positive 'other' adjustments debit merchandise, and their twin credits the voucher
        ' type's account.
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes POSITIVOS OTROS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-'  AND TC.NUMTIPOCOMPRO <> 'AP+' AND TC.NUMTIPOCOMPRO <> '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf

        sql = sql & " UNION ALL /*AJUSTE OTROS - NEGATIVO*/ " & vbCrLf
        'UNION ALL AJUSTES OTRO TIPO NEGATIVOS
        sql = sql & " SELECT 1 AS ORDEN, TC.CODPLANCUENTA AS CUENTA, " & vbCrLf
        ' Negative 'other' adjustments debit the voucher type's account, and their twin credits
        ' merchandise.
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes NEGATIVOS OTROS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-'  AND TC.NUMTIPOCOMPRO <> 'AP+'  AND TC.NUMTIPOCOMPRO <> '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, TC.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf

        '/*Haber*/
        sql = sql & " UNION ALL /*HABER ...AJUSTE POR MORTADAD - NEGATIVO*/ " & vbCrLf
        ' The credit side starts here. Each ORDEN 2 branch repeats the filter of its debit twin
        ' with the accounts swapped; this one credits merchandise for mortality adjustments.
        sql = sql & " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON  S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta ajustes por mortandad*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AJ-' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf

        '/* AJUSTE POR POLLITOS AP+ - POSITIVO */
        sql = sql & " /* AJUSTE POR POLLITOS AP+ - POSITIVO */ " & vbCrLf
        ' This credits the voucher type's account for 'AP+' adjustments, balancing the merchandise
        ' debit above.
        sql = sql & " SELECT 2 AS ORDEN, TC.CODPLANCUENTA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los pollitos*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1  AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = 'AP+' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, TC.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf

        '/*HABER - AJUSTE POR USO DE MATERIALES 906 - NEGATIVO*/
        sql = sql & "/*HABER - AJUSTE POR USO DE MATERIALES 906 - NEGATIVO*/ " & vbCrLf
        ' This credits merchandise for negative '906' adjustments, balancing the concept account
        ' debit.
        sql = sql & " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON  S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND CA.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes por utilizacion de materiales 906*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL " & vbCrLf

        '/* AJUSTE POR USO DE MATERIALES 906 - POSITIVO */
        sql = sql & " /* AJUSTE POR USO DE MATERIALES 906 - POSITIVO */ " & vbCrLf
        ' This credits the concept's account for positive '906' adjustments.
        sql = sql & " SELECT 2 AS ORDEN, CA.CODPLANCUENTA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " INNER JOIN CONCEPTO CA ON CA.CODCONCEPTO = AJ.CODCONCEPTO " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND CA.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes por utilizacion de materiales 906*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1  AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO = '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, CA.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL /*AJUSTE POR INVENTARIO - POSITIVO*/ " & vbCrLf

        ' This credits the cost account for positive inventory adjustments.
        sql = sql & " SELECT 2 AS ORDEN, P.CUENTACOSTO AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND P.CUENTACOSTO IS NOT NULL " & vbCrLf
        '/*Se toman en cuenta los ajustes de inventario POSITIVOS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO = 1 " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTACOSTO " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL  /*AJUSTE POR INVENTARIO - NEGATIVO*/ " & vbCrLf

        ' This credits merchandise for negative inventory adjustments.
        sql = sql & " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND P.CUENTACOSTO IS NOT NULL " & vbCrLf
        '/*Se toman en cuenta los ajustes de inventario NEGATIVOS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO = 1 " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL /*OTROS - POSITIVO*/ " & vbCrLf

        'UNION ALL AJUSTES OTRO TIPO POSITIVOS
        sql = sql & " SELECT 2 AS ORDEN, TC.CODPLANCUENTA AS CUENTA, " & vbCrLf
        ' This credits the voucher type's account for positive 'other' adjustments.
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes POSITIVOS OTROS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 1 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+' AND TC.NUMTIPOCOMPRO <> '906'  " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, TC.CODPLANCUENTA " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & "   " & vbCrLf
        sql = sql & " UNION ALL  /*OTROS - NEGATIVO*/ " & vbCrLf

        'UNION ALL AJUSTES OTRO TIPO NEGATIVOS
        sql = sql & " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf
        ' This credits merchandise for negative 'other' adjustments; it is the last branch of the
        ' union.
        sql = sql & " SUM(AJD.CANTIDADAJUSTE * AJD.COSTOPROMEDIO * AJ.COTIZACION1) AS IMPORTE, " & vbCrLf
        sql = sql & " RTRIM(MAX(SS.NUMSUCURSAL)) AS NUMSUCURSAL " & vbCrLf

        '/*de acá para abajo los joins*/
        sql = sql & " FROM AJUSTE AJ " & vbCrLf
        sql = sql & " INNER JOIN AJUSTEDETALLE AJD ON AJ.CODAJUSTE = AJD.CODAJUSTE " & vbCrLf
        sql = sql & " INNER JOIN PRODUCTOS P ON AJD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL S ON  AJ.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN SUCURSAL SS ON S.CODSUCURSALPERTENECE = SS.CODSUCURSAL " & vbCrLf
        sql = sql & " INNER JOIN TIPOCOMPROBANTE TC ON AJ.CODCOMPROBANTE = TC.CODCOMPROBANTE " & vbCrLf
        sql = sql & " WHERE AJ.CODEMPRESA = @EMPRESA " & vbCrLf
        sql = sql & " " + condiciones.Replace("FECHA", "AJ.FECHAAJUSTE")
        sql = sql & " AND P.CUENTAMERCADERIA IS NOT NULL " & vbCrLf
        sql = sql & " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf
        sql = sql & " AND AJD.CODAJUSTE IN(SELECT CODAJUSTE FROM @TABLA) " & vbCrLf
        '/*Se toman en cuenta los ajustes NEGATIVOS OTROS*/
        sql = sql & " AND AJ.TIPOAJUSTE = 0 AND AJ.ESTADO IS NULL AND TC.NUMTIPOCOMPRO <> 'AJ-' AND TC.NUMTIPOCOMPRO <> 'AP+' AND TC.NUMTIPOCOMPRO <> '906' " & vbCrLf
        '/*group by para que traiga agrupado*/
        sql = sql & " GROUP BY S.CODSUCURSALPERTENECE, P.CUENTAMERCADERIA " & vbCrLf
        sql = sql & "  " & vbCrLf

        ' ORDER BY applies to the whole union and only sorts debits before credits. Rows with the
        ' same ORDEN come in no fixed order, and that order decides which line counts as the last
        ' one for the rounding step.
        sql = sql & " ORDER BY ORDEN " & vbCrLf
        sql = sql & " OPEN CURSORDETALLE " & vbCrLf
        ' The fetch writes the detail row's branch number into @NUMSUCURSAL, replacing the value
        ' from the outer cursor. The outer value is not read again before the next outer fetch
        ' refreshes it.
        sql = sql & " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSAL " & vbCrLf
        sql = sql & " WHILE @@FETCH_STATUS = 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        ' @ORDEN picks the side: 1 writes a debit line, and any other value writes a credit line.
        sql = sql & " IF @ORDEN = 1 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        ' Only positive totals become lines. A zero, negative or NULL amount is skipped and leaves
        ' the counter and the sums untouched.
        sql = sql & " IF @IMPORTE > 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        '/*se incrementa el coddetfinanciero*/
        sql = sql & " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf
        '/*MoviAsientoDet Debe */
        sql = sql & " /*MoviAsientoDet Debe */ " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf
        ' Amounts are rounded to whole units with ROUND(@IMPORTE, 0), so 150.4 is posted as 150
        ' and 150.5 as 151. The same rounded value is added to @SUMADEBE, so the totals match what
        ' was written. TIPOMOV is 17 on every line this method writes.
        sql = sql & " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0, 17) " & vbCrLf
        '/* Guarda los ultimos codigos de las lineas con imputaciones*/
        '/* Cuando uso ultima linea en el debe, por si hay que ajustar algun centavo, haciendo +- en el importedebe*/
        sql = sql & " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " & vbCrLf
        sql = sql & " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " ELSE " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " IF @IMPORTE > 0 " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        ' Debit and credit lines share one counter, so line numbers are unique within the header
        ' whatever the side.
        sql = sql & " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf
        '/*MoviAsientoDet Haber */
        sql = sql & " /*MoviAsientoDet Haber */ " & vbCrLf
        sql = sql & " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf
        ' Credit lines carry the description plus the branch number of the detail row, and add
        ' their rounded amount to @SUMAHABER.
        sql = sql & " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH + @NUMSUCURSAL,0, ROUND(@IMPORTE,0) , 17) " & vbCrLf
        '/* Cuando uso ultima linea en el haber, por si hay que ajustar algun centavo, haciendo +- en el importehaber*/
        sql = sql & " SET @ULTIMALINEAHABER = @CODDETFINANCIERO " & vbCrLf
        sql = sql & " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSAL " & vbCrLf
        sql = sql & " END " & vbCrLf
        sql = sql & " CLOSE CURSORDETALLE " & vbCrLf
        sql = sql & " DEALLOCATE CURSORDETALLE " & vbCrLf

        'AJUSTES DE CENTAVO
        sql = sql & " IF @SUMADEBE > @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' Example: debits of 100.4 and 50.4 are posted as 100 and 50 (sum 150), against one credit
        ' of 150.8 posted as 151. The sums differ by 1, so the last debit line becomes 51.
        sql = sql & " IF @SUMADEBE < @SUMAHABER " & vbCrLf
        sql = sql & " BEGIN " & vbCrLf
        sql = sql & " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf
        sql = sql & " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf
        sql = sql & " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' The sums are cleared here as well as at the start of each group.
        sql = sql & " SET @SUMADEBE = 0 " & vbCrLf
        sql = sql & " SET @SUMAHABER = 0 " & vbCrLf
        sql = sql & " SET @DIFERENCIA = 0 " & vbCrLf
        'FIN AJUSTES DE CENTAVO

        sql = sql & " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf
        sql = sql & " FETCH NEXT FROM CURSORAJUSTES INTO @CODSUCURSAL, @FECHAAJUSTE, @MES, @NUMSUCURSAL, @DESSUCURSALPERTENECE " & vbCrLf
        sql = sql & " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf
        sql = sql & " END " & vbCrLf
        ' After the last group the outer cursor is closed and its name released, so the cursor
        ' does not outlive the batch.
        sql = sql & " CLOSE CURSORAJUSTES " & vbCrLf
        sql = sql & " DEALLOCATE CURSORAJUSTES " & vbCrLf
        ' This is the batch's only row-returning statement. INSERT, SET and FETCH ... INTO produce
        ' no result sets, so this count is the first result the reader receives.
        sql = sql & " SELECT @CONTADOR AS CONTADOR "


        Try
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlConnection
            cnn = ser.Abrir
            ' One transaction wraps the whole batch, so a failure anywhere rolls back headers,
            ' links and lines together. Its name is passed again to Rollback below.
            ' BeginTransaction needs an open connection, so the one returned by ser.Abrir must
            ' already be open.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionAjustes")
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' CommandTimeout is counted in seconds, so 300000 allows the batch about 83 hours
            ' before the client gives up.
            cmd.CommandTimeout = 300000
            ' cmd is not created in this method and may still carry parameters from an earlier
            ' use, so they are cleared first. @FECHAHASTA is the only parameter the script
            ' expects.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@FECHAHASTA", fechaHasta)
            ' ExecuteReader runs the entire script. By the time the first row can be read, the
            ' loops have finished.
            dr = cmd.ExecuteReader()
            Dim contador As Long
            t = ""
            Try
                ' If the reader has no row, Read returns False and reading CONTADOR throws. The
                ' exception is rethrown after Finally closes the reader, which sends control to
                ' the outer handler and the rollback.
                dr.Read()
                contador = dr("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                ' Closing the reader in Finally frees the connection. The transaction cannot be
                ' committed or rolled back while a reader is still open on it.
                dr.Close()
            End Try
            cmd.Parameters.Clear()

            ' A count of zero means no pending adjustment matched. It is reported as " -Sin
            ' Datos." but still committed; any other count reports " -OK.".
            If contador = 0 Then
                t = " -Sin Datos."
            Else
                t = " -OK."
            End If

            ' Commit happens only after the count was read, so a batch that fails partway through
            ' is never committed.
            myTrans.Commit()
            Ajustes = t
        Catch ex As Exception 'Para la transaccion, si hubo problemas 
            ' The full exception text is shown in a message box before the rollback. The method
            ' then returns a message instead of rethrowing.
            MsgBox(ex.ToString)
            Try
                ' Rollback uses the same transaction name as BeginTransaction. myTrans is still
                ' Nothing when the failure happened before the transaction began, and in that case
                ' nothing is rolled back.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionAjustes")
                Ajustes = "Ha ocurrido un error"
                Exit Function
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Ajustes = "Ha ocurrido un error!"
                    Exit Function
                End If
            End Try
            Ajustes = "Ha ocurrido un error"
            Exit Function
        Finally
            ' Finally runs on every path, including the Exit Function returns above, so the
            ' connection is handed to ser.Cerrar whether the batch committed or rolled back.
            ser.Cerrar(cnn)
        End Try

    End Function

End Class
