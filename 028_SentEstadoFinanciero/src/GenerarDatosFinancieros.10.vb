Imports System.Data
Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros

    ''' <summary>
    ''' Posts unposted slaughterhouse production to accounting as one entry per branch and month,
    ''' all inside a single transaction. It returns "Sin Datos." when no entry was created, " -OK"
    ''' when at least one was, and one of two error strings when the batch fails.
    ''' </summary>
    Function ProduccionMatadero(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String, FechaHasta As String) As String
        ' Receives the CONTADOR value that the SQL batch selects at the end, which is the number
        ' of MOVIFINANCIERO headers it inserted. It decides which status string is returned.
        Dim cantidad As Long = 0
        ' dt is a class-level field shared with the other parts of this class, so this call
        ' replaces whatever table it held before.
        dt = New DataTable
        ' The exchange rates are looked up for today's date, not for FechaHasta, and these same
        ' two rates are written on every header this run creates.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        ' Rows(0) assumes the rate query returned at least one row. If it returned none, the
        ' exception is raised before the Try block below, so it reaches the caller without the
        ' message box or the rollback.
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' Turns the rate's text into a T-SQL numeric literal by dropping the thousands dots and
        ' then making the decimal comma a dot. For example, "1.234,56" becomes "1234,56" and then
        ' "1234.56". The order matters: swapping the two Replace calls would remove the decimal
        ' point as well.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second rate gets the same two-step conversion, so it too is pasted into the batch as
        ' a plain number.
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")
        ' sql is a shared field, rebuilt from scratch here. The batch below picks every
        ' month-and-branch group of production that is not yet linked in MOVIFINANCIEROMOVI and
        ' has no input product without CUENTAMERCADERIA. It then creates one header per group,
        ' with consecutive CODFINANCIERO values starting at MAX+1. UPDLOCK and HOLDLOCK keep the
        ' range they read locked until the transaction ends, so a concurrent run waits instead of
        ' taking the same numbers. Because condiciones is spliced directly after the WHERE clause,
        ' it must start with AND. Each FECHA inside it, even one that is part of a longer word,
        ' becomes M.FECHAPRODUCCION.
        sql = ""
        ' Per header, the detail cursor creates the ORDEN 1 debit lines and the ORDEN 2 credit
        ' lines. The main debit goes to the poultry account: input rows without a purchase count
        ' CANTIDAD, those with one count PESO, each times cost and rate, less the configured
        ' subproduct's output. The subproduct residue goes to its own account. Credits are grouped
        ' per merchandise account. Amounts are rounded to 0 decimals, and any gap goes to the last
        ' line of the smaller side: debits 1250 against credits 1249 adds 1 to the last credit
        ' line. Each production is then linked to the header, so later runs skip it. FechaHasta
        ' has its quotes doubled and supplies the year.
        sql = " DECLARE @CODPRODUCCION NUMERIC(18),@NUMPRODUCCION VARCHAR(10),@CODMONEDA NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODSUCURSAL NUMERIC(9), @CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " & vbCrLf & _
              " DECLARE @FECHAPRODUCCION DATETIME, @NUMSUCURSAL VARCHAR(10) " & vbCrLf & _
              " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf & _
              " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbCrLf & _
              " DECLARE @CENTROCOSTO NUMERIC(18) " & vbCrLf & _
              " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " & vbCrLf & _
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
              " DECLARE @ORDEN INT, @MES INT " & vbCrLf & _
              " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " & vbCrLf & _
              " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT " & vbCrLf & _
              " DECLARE @CUENTAPOLLOFAENADO NUMERIC(25), @CUENTAVENTAPOLLOFAENADO NUMERIC(25), @ANO AS INT " & vbCrLf & _
              " SET @CONTADOR = 0 " & vbCrLf & _
              " SET @EMPRESA =   " & codEmpresa & "  " & vbCrLf & _
              " SET @USUARIO =   " & codUsuario & "  " & vbCrLf & _
              " SET @MONEDAPRINCIPAL =  " & codMonedaPrincipal & "  " & vbCrLf & _
              " SET @COTIZACION1P =  " & cotizacion1 & "  " & vbCrLf & _
              " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf & _
              " SET @ANO = YEAR(CAST('" & Replace(FechaHasta, "'", "''") & "' AS DATETIME)) " & vbCrLf & _
              " /*PRODUCCION MATADERO*/ " & vbCrLf & _
              " DECLARE CURSORPRODUCCION CURSOR STATIC FOR " & vbCrLf & _
              " SELECT M.CODSUCURSAL AS CODSUCURSAL, " & vbCrLf & _
              " MAX(S.NUMSUCURSAL) AS NUMSUCURSAL, " & vbCrLf & _
              " CAST(MAX(M.FECHAPRODUCCION) AS DATETIME) AS FECHAPRODUCCION, " & vbCrLf & _
              " MONTH(M.FECHAPRODUCCION) AS MES " & vbCrLf & _
              " FROM PRODUCCIONMATADERO M " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON M.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE M.CODEMPRESA = @EMPRESA " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "M.FECHAPRODUCCION") & " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) " & vbCrLf & _
              " FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " GROUP BY MONTH(M.FECHAPRODUCCION), M.CODSUCURSAL " & vbCrLf & _
              " ORDER BY FECHAPRODUCCION, NUMSUCURSAL " & vbCrLf & _
              " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
              " SET @CUENTAPOLLOFAENADO = (SELECT MAX(CUENTAPOLLOFAENADO) FROM CONFIGURACION WHERE CODEMPRESA = @EMPRESA) " & vbCrLf & _
              " SET @CUENTAVENTAPOLLOFAENADO = (SELECT MAX(CUENTAVENTAPOLLOFAENADO) FROM CONFIGURACION WHERE CODEMPRESA = @EMPRESA) " & vbCrLf & _
              " OPEN CURSORPRODUCCION " & vbCrLf & _
              " FETCH NEXT FROM CURSORPRODUCCION INTO @CODSUCURSAL, @NUMSUCURSAL, @FECHAPRODUCCION, @MES " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " /*MOVIFINANCIERO*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
              " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
              " VALUES(@CODFINANCIERO, @USUARIO, @EMPRESA, " & vbCrLf & _
              " GETDATE(), @MONEDAPRINCIPAL, @FECHAPRODUCCION, @COTIZACION1P, @COTIZACION2P) " & vbCrLf & _
              " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
              " SET @SUMADEBE = 0 " & vbCrLf & _
              " SET @SUMAHABER = 0 " & vbCrLf & _
              " SET @DIFERENCIA = 0 " & vbCrLf & _
              " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
              " SET @COMENTARIOD = 'Producción de Matadero de ' + DATENAME(MONTH, @FECHAPRODUCCION) " & vbCrLf & _
              " SET @COMENTARIOH = 'Producción de Matadero de ' + DATENAME(MONTH, @FECHAPRODUCCION) " & vbCrLf & _
              " /*Debe SIN RESIDUO 05/12/2011*/ " & vbCrLf & _
              " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf & _
              " SELECT 1 AS ORDEN, @CUENTAPOLLOFAENADO AS CUENTA, " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1) " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MII " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION " & vbCrLf & _
              " WHERE MONTH(MM.FECHAPRODUCCION) = @MES AND YEAR(MM.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL AND MII.CODCOMPRA IS NULL " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = MM.CODPRODUCCION) = 0 ),0) " & vbCrLf & _
              " + " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.PESO * MII.COSTO * MM.COTIZACION1) " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MII " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION " & vbCrLf & _
              " WHERE MONTH(MM.FECHAPRODUCCION) = @MES AND YEAR(MM.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL AND MII.CODCOMPRA IS NOT NULL " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = MM.CODPRODUCCION) = 0 ),0) " & vbCrLf & _
              " - " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1)   " & vbCrLf & _
              " FROM PRODUCCIONMATADEROSALIDA MII   " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION  " & vbCrLf & _
              " WHERE(Month(MM.FECHAPRODUCCION) = @MES And Year(MM.FECHAPRODUCCION) =  @ANO) " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL    " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0   " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO)FROM PRODUCCIONMATADEROSALIDA MI " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON MI.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
              " WHERE(P.CUENTAMERCADERIA Is NULL And MI.CODPRODUCCION = MM.CODPRODUCCION)) = 0 " & vbCrLf & _
              " AND MII.CODPRODUCTO = (SELECT ISNULL(CODSUBPRODUCTO,0) FROM PRODUCCIONCONFIG) ),0) " & vbCrLf & _
              " AS IMPORTE " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MI " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO M ON MI.CODPRODUCCION = M.CODPRODUCCION " & vbCrLf & _
              " WHERE MONTH(M.FECHAPRODUCCION) = @MES AND YEAR(M.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND M.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
              " GROUP BY MONTH(M.FECHAPRODUCCION), M.CODSUCURSAL " & vbCrLf & _
              " UNION ALL " & vbCrLf & _
              " /*Debe RESIDUO 05/12/2011*/ " & vbCrLf & _
              " SELECT 1 AS ORDEN, PR.CUENTAMERCADERIA AS CUENTA,   " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1) " & vbCrLf & _
              " FROM PRODUCCIONMATADEROSALIDA MII " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION    " & vbCrLf & _
              " WHERE(Month(MM.FECHAPRODUCCION) = @MES And Year(MM.FECHAPRODUCCION) = @ANO) " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL    " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0  " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO)FROM PRODUCCIONMATADEROSALIDA MI " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON MI.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
              " WHERE(P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = MM.CODPRODUCCION)) = 0 " & vbCrLf & _
              " AND MII.CODPRODUCTO = (SELECT ISNULL(CODSUBPRODUCTO,0) FROM PRODUCCIONCONFIG) ),0) AS IMPORTE    " & vbCrLf & _
              " FROM PRODUCCIONMATADEROSALIDA MI    " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO M ON MI.CODPRODUCCION = M.CODPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS PR ON MI.CODPRODUCTO = PR.CODPRODUCTO   " & vbCrLf & _
              " WHERE(Month(M.FECHAPRODUCCION) = @MES And Year(M.FECHAPRODUCCION) = @ANO) " & vbCrLf & _
              " AND M.CODSUCURSAL = @CODSUCURSAL   " & vbCrLf & _
              " AND MI.CODPRODUCTO = (SELECT ISNULL(CODSUBPRODUCTO,0) FROM PRODUCCIONCONFIG) " & vbCrLf & _
              " GROUP BY MONTH(M.FECHAPRODUCCION), M.CODSUCURSAL, PR.CUENTAMERCADERIA " & vbCrLf & _
              " UNION ALL " & vbCrLf & _
              " /*Haber*/ " & vbCrLf & _
              " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1) " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MII " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS PP ON MII.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf & _
              " WHERE MONTH(MM.FECHAPRODUCCION) = @MES AND YEAR(MM.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL AND MII.CODCOMPRA IS NULL " & vbCrLf & _
              " AND PP.CUENTAMERCADERIA = P.CUENTAMERCADERIA " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = MM.CODPRODUCCION) = 0 ),0) " & vbCrLf & _
              " + " & vbCrLf & _
              " ISNULL((SELECT SUM(MII.PESO * MII.COSTO * MM.COTIZACION1) " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MII " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO MM ON MII.CODPRODUCCION = MM.CODPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS PP ON MII.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf & _
              " WHERE MONTH(MM.FECHAPRODUCCION) = @MES AND YEAR(MM.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND MM.CODSUCURSAL = M.CODSUCURSAL " & vbCrLf & _
              " AND MII.CODCOMPRA IS NOT NULL " & vbCrLf & _
              " AND PP.CUENTAMERCADERIA = P.CUENTAMERCADERIA " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = MM.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = MM.CODPRODUCCION) = 0 ),0) AS IMPORTE " & vbCrLf & _
              " FROM PRODUCCIONMATADEROINGRESO MI " & vbCrLf & _
              " INNER JOIN PRODUCCIONMATADERO M ON MI.CODPRODUCCION = M.CODPRODUCCION " & vbCrLf & _
              " INNER JOIN PRODUCTOS P ON MI.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf & _
              " WHERE MONTH(M.FECHAPRODUCCION) = @MES AND YEAR(M.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND M.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " GROUP BY MONTH(M.FECHAPRODUCCION), M.CODSUCURSAL, P.CUENTAMERCADERIA " & vbCrLf & _
              " ORDER BY ORDEN, CUENTA " & vbCrLf & _
              " OPEN CURSORDETALLE " & vbCrLf & _
              " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " IF @ORDEN = 1 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MoviAsientoDet Debe */ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0, 6) " & vbCrLf & _
              " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " & vbCrLf & _
              " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf & _
              " END " & vbCrLf & _
              " ELSE " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MoviAsientoDet Haber */ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH,0, ROUND(@IMPORTE,0), 6) " & vbCrLf & _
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
              " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
              " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf & _
              " SELECT M.CODPRODUCCION AS CODPRODUCCION " & vbCrLf & _
              " FROM PRODUCCIONMATADERO M " & vbCrLf & _
              " INNER JOIN SUCURSAL S ON M.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
              " WHERE M.CODEMPRESA = @EMPRESA " & vbCrLf & _
              " AND MONTH(M.FECHAPRODUCCION) = @MES AND YEAR(M.FECHAPRODUCCION) = @ANO " & vbCrLf & _
              " AND M.CODSUCURSAL = @CODSUCURSAL " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "M.FECHAPRODUCCION") & " AND (SELECT COUNT(MO.CODPRODUCCIONMATADERO) " & vbCrLf & _
              " FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADERO = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROINGRESO MI INNER JOIN PRODUCTOS P " & vbCrLf & _
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCION = M.CODPRODUCCION) = 0 " & vbCrLf & _
              " ORDER BY FECHAPRODUCCION, NUMSUCURSAL " & vbCrLf & _
              " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODPRODUCCION " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT INTO MOVIFINANCIEROMOVI(CODPRODUCCIONMATADERO, CODFINANCIERO) " & vbCrLf & _
              " VALUES(@CODPRODUCCION, @CODFINANCIERO) " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODPRODUCCION " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
              " FETCH NEXT FROM CURSORPRODUCCION INTO @CODSUCURSAL, @NUMSUCURSAL, @FECHAPRODUCCION, @MES " & vbCrLf & _
              " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORPRODUCCION " & vbCrLf & _
              " DEALLOCATE CURSORPRODUCCION " & vbCrLf & _
              " SELECT @CONTADOR AS CONTADOR "

        ' Everything after connecting runs in one transaction, so headers, detail lines and links
        ' are committed or rolled back together.
        Try
            ' Starting from Nothing lets the Catch below tell whether a transaction was ever begun
            ' before the failure.
            myTrans = Nothing
            ' ser is a field, and the Finally block closes the connection through it, so it must
            ' be set before anything that can fail.
            ser = New BD.ABD
            ' The new SqlConnection is replaced at once by the open connection that Abrir returns.
            cnn = New SqlConnection
            cnn = ser.Abrir
            ' The transaction is named so that the Rollback below can refer to it. Under
            ' ReadCommitted, the HOLDLOCK hint in the batch is what keeps the key range locked.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionProduccionMatadero")
            ' cmd is a shared field. Its Transaction has to be the pending transaction on the same
            ' connection, because SqlClient refuses to run a command on such a connection
            ' otherwise.
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            ' The whole multi-statement batch, with its cursors, inserts and updates, is sent as
            ' one command text.
            cmd.CommandText = sql
            ' CommandTimeout is in seconds, so this allows about 83 hours before the client gives
            ' up on the batch.
            cmd.CommandTimeout = 300000
            ' The cursor fetches into variables and the inserts return no result sets, so the
            ' first result set the reader sees is the final SELECT @CONTADOR.
            dr = cmd.ExecuteReader()
            Dim ocurrieronerrores As String = ""
            Try
                ' The batch always ends by selecting exactly one row, so a single Read reaches the
                ' counter.
                dr.Read()
                ' This is 0 when the outer cursor found no qualifying group, or when every group
                ' was already linked.
                cantidad = dr("CONTADOR")
            Catch ex As Exception
                ' Rethrowing sends any read failure to the outer Catch, which rolls the
                ' transaction back.
                Throw
            Finally
                ' The reader must be closed before the transaction on this connection can be
                ' committed, so closing it here also covers the success path.
                dr.Close()
            End Try
            ' A zero count means no header was inserted, yet the transaction is still committed,
            ' which is harmless because nothing was written.
            If cantidad = 0 Then
                ocurrieronerrores = "Sin Datos."
            Else
                ' The success text keeps its leading space and dash exactly as written.
                ocurrieronerrores = " -OK"
            End If
            ' Nothing is committed until this point. An error anywhere earlier leaves all inserts
            ' pending, ready for the rollback below.
            myTrans.Commit()
            Return ocurrieronerrores
        Catch ex As Exception
            ' The full exception text, including the stack trace, is shown to the user before the
            ' transaction is rolled back.
            MsgBox(ex.ToString)
            Try
                ' myTrans is Nothing when the failure came from Abrir or from BeginTransaction,
                ' and in that case there is nothing to roll back. The name must match the one
                ' given to BeginTransaction.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionProduccionMatadero")
            Catch ex2 As SqlException
                ' Only a SqlException from Rollback is handled here. If the transaction still
                ' holds its connection, the variant with an exclamation mark is returned.
                ' Otherwise control falls through to the plain error text.
                If Not myTrans.Connection Is Nothing Then
                    Return "Ha ocurrido un error!"
                End If
            Finally
            End Try
            ' This error text has no exclamation mark, which tells it apart from the string
            ' returned when the rollback itself failed.
            Return "Ha ocurrido un error"
        Finally
            ' Runs on every path, including the Return statements above, so the connection from
            ' Abrir is handed back to Cerrar whether the batch was committed, rolled back or
            ' failed.
            ser.Cerrar(cnn)
        End Try
    End Function
End Class
