Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros

    ''' <summary>
    ''' Turns purchase returns that have no accounting entry yet into entries, using one T-SQL batch
    ''' run inside a single transaction, and returns a short status text. The batch loops over each
    ''' return that passes the filters and stages lines in a table variable: a debit to the
    ''' supplier's account, plus credits to each merchandise account and each VAT rate. It then
    ''' groups the staged lines by date and account. For each date it writes one MOVIFINANCIERO
    ''' header, its MOVIFINANCIERODET lines and MOVIFINANCIEROMOVI links to the returns. Every
    ''' header carries today's rates for the main currency. The count of returns processed decides
    ''' the reply: " -Sin Datos." for none, " -OK." otherwise, or an error text after rollback.
    ''' </summary>
    Public Function DevolucionesDeCompras(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String) As String
        ' Receives CONTADOR from the batch's final SELECT; 0 means no return passed the filters
        ' and nothing was written.
        Dim reg As Long
        Dim msg As String

        dt = New DataTable
        ' Today's quote for the main currency, read from the first row of table "Table". An empty
        ' result makes Rows(0) throw, and because this runs before the Try, that exception goes
        ' straight to the caller without the message box or the error text.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")

        ' The code treats the quote text as using dots to group digits and a comma as the decimal
        ' mark. Stripping dots first and then turning the comma into a dot gives a literal SQL can
        ' parse: "1.234,50" becomes "1234,50", then "1234.50". Swapping the two steps would delete
        ' the decimal point just made.
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second rate gets the same conversion. Both values are pasted into the batch as
        ' @COTIZACION1P and @COTIZACION2P and are what each header stores.
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' Like dt, cnn, cmd, myTrans, dr and ser, sql is a class member rather than a local, so
        ' each call overwrites it. The batch has two phases. A loop over returns stages lines in
        ' @TABLA, with TIPOMOVIMIENTO 1 for debits and 2 for credits. Only if @CONTADOR is above
        ' zero does a second loop turn those lines into entries. If a return's currency has no
        ' MONEDA row, @DECIMALES keeps the previous return's value, or NULL on the first return,
        ' which falls through to candecimalesimporte.
        sql = ""
        ' The outer cursor takes a return only if it belongs to the company, its supplier has
        ' CODPLANCUENTA, none of its products lacks CUENTAMERCADERIA, and no MOVIFINANCIEROMOVI
        ' row already names it. That last test keeps a later run from posting the same return
        ' again. condiciones is pasted right after these tests, so it must be empty or start with
        ' a connector such as AND. Every occurrence of the text FECHA in it is rewritten to
        ' D.FECHADEVOLUCION.
        With Me
            ' Each detail line's COSTOBRUTO * CANTIDADDEVUELTA is rounded before summing: to 0
            ' places when the currency's DECIMALES is 0, otherwise to candecimalesimporte. The
            ' debit is exempt lines (IVA = 0) plus taxed lines whose IVA matches a company rate.
            ' Merchandise credits are exempt plus taxed minus the tax share, gross / COHEFICIENTE
            ' * IVA / 100, and that tax share is credited per rate to CUENTAHABER. Example: gross
            ' 1100 at IVA 10 with COHEFICIENTE 1.1 gives tax 100, merchandise 1000 and debit 1100,
            ' balanced except for per-line rounding.
            .sql = " DECLARE @CODDEVOLUCION NUMERIC(18),@NUMDEVOLUCION VARCHAR(10),@CODMONEDA NUMERIC(18) " & vbCrLf & _
            " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " & vbCrLf & _
            " DECLARE @CODPROVEEDOR NUMERIC(18) " & vbCrLf & _
            " DECLARE @CODCOMPROBANTE NUMERIC(18), @FECHADEVOLUCION DATETIME " & vbCrLf & _
            " DECLARE @IMPORTEEXENTA NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @IMPORTEGRAVADA NUMERIC(18,5),@IMPORTEIVA NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbCrLf & _
            " DECLARE @PORCENTAJEIVA NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @CUENTAIVA NUMERIC(18), @CENTROCOSTO NUMERIC(18) " & vbCrLf & _
            " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " & vbCrLf & _
            " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " & vbCrLf & _
            " DECLARE @TOTALDEVOLUCION NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @CODFINANCIERO NUMERIC(18) " & vbCrLf & _
            " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100) " & vbCrLf & _
            " DECLARE @IMPORTESIVA NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @IMPUESTO NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @CODIVA NUMERIC(18) " & vbCrLf & _
            " DECLARE @CUENTAHABER  NUMERIC(18), @CUENTADEBE NUMERIC(18),  @CUENTADEBEIVA NUMERIC(18) " & vbCrLf & _
            " DECLARE @MONEDAPRINCIPAL NUMERIC(18) " & vbCrLf & _
            " DECLARE @NUMMOVIMIENTO NUMERIC(18) " & vbCrLf & _
            " DECLARE @CODSISTEMAS NUMERIC(18) " & vbCrLf & _
            " DECLARE @CODMODULO NUMERIC(18) " & vbCrLf & _
            " DECLARE @CODDETFINANCIERO NUMERIC(18) " & vbCrLf & _
            " DECLARE @IMPORTEDEBE NUMERIC(18,5), @IMPORTEHABER NUMERIC(18,5), @IMPORTEDESCUENTO NUMERIC(18,5) " & vbCrLf & _
            " DECLARE @CONTADOR NUMERIC(18) " & vbCrLf & _
            " DECLARE @SUCURSAL NUMERIC(9) " & vbCrLf & _
            " DECLARE @TABLA TABLE ( " & vbCrLf & _
            " DEVOLUCION NUMERIC(18), " & vbCrLf & _
            " FECHA DATETIME, " & vbCrLf & _
            " CUENTA NUMERIC(18), " & vbCrLf & _
            " IMPORTE NUMERIC(18,5), " & vbCrLf & _
            " TIPOMOVIMIENTO INT) " & vbCrLf & _
            " SET @CONTADOR = 0 " & vbCrLf & _
            " SET @EMPRESA = " & codEmpresa & " " & vbCrLf & _
            " SET @USUARIO = " & codUsuario & " " & vbCrLf & _
            " SET @CANDECIMALESIMPORTE = " & candecimalesimporte & " " & vbCrLf & _
            " SET @MONEDAPRINCIPAL = " & codMonedaPrincipal & " " & vbCrLf & _
            " SET @COTIZACION1P = " & cotizacion1 & " " & vbCrLf & _
            " SET @COTIZACION2P = " & cotizacion2 & " " & vbCrLf & _
            " /*DEVOLUCIONES*/ " & vbCrLf & _
            " DECLARE CURSORDEVOLUCION CURSOR STATIC FOR " & vbCrLf & _
            " SELECT D.CODDEVOLUCION AS CODDEVOLUCION, " & vbCrLf & _
            " RTRIM(D.NUMDEVOLUCION) AS NUMDEVOLUCION, " & vbCrLf & _
            " D.CODMONEDA AS CODMONEDA, " & vbCrLf & _
            " D.CODSUCURSAL AS CODSUCURSAL, " & vbCrLf & _
            " D.CODUSUARIO AS CODUSUARIO, " & vbCrLf & _
            " D.CODEMPRESA AS CODEMPRESA , " & vbCrLf & _
            " D.CODPROVEEDOR AS CODPROVEEDOR, " & vbCrLf & _
            " D.CODCOMPROBANTE AS CODCOMPROBANTE, " & vbCrLf & _
            " D.FECHADEVOLUCION AS FECHADEVOLUCION, " & vbCrLf & _
            " P.CODPLANCUENTA AS CUENTADEBE, " & vbCrLf & _
            " D.TOTALEXENTA AS IMPORTEEXENTA, " & vbCrLf & _
            " D.TOTALGRAVADA AS IMPORTEGRAVADA, " & vbCrLf & _
            " D.TOTALIVA AS IMPORTEIVA, " & vbCrLf & _
            " D.TOTALDESCUENTO AS IMPORTEDESCUENTO, " & vbCrLf & _
            " D.COTIZACION1 AS COTIZACION1, " & vbCrLf & _
            " D.COTIZACION2 AS COTIZACION2 " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRA D, SUCURSAL S, PROVEEDOR P " & vbCrLf & _
            " WHERE D.CODPROVEEDOR = P.CODPROVEEDOR " & vbCrLf & _
            " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
            " AND D.CODEMPRESA = @EMPRESA " & vbCrLf & _
            " AND P.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
            " AND (SELECT COUNT(PP.CODPRODUCTO) FROM DEVOLUCIONCOMPRADETALLE DD INNER JOIN PRODUCTOS PP ON DD.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf & _
            " WHERE DD.CODDEVOLUCION = D.CODDEVOLUCION AND PP.CUENTAMERCADERIA IS NULL) = 0 " & vbCrLf & _
            " AND (SELECT COUNT(M.CODDEVOLUCIONCOMPRA) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCIONCOMPRA = D.CODDEVOLUCION) = 0 " & vbCrLf & _
            " " & condiciones.Replace("FECHA", "D.FECHADEVOLUCION") & _
            " ORDER BY FECHADEVOLUCION, CODCOMPROBANTE " & vbCrLf & _
            " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
            " OPEN CURSORDEVOLUCION " & vbCrLf & _
            " FETCH NEXT FROM CURSORDEVOLUCION INTO @CODDEVOLUCION,@NUMDEVOLUCION,@CODMONEDA,@CODSUCURSAL, " & vbCrLf & _
            " @CODUSUARIO,@CODEMPRESA,@CODPROVEEDOR,@CODCOMPROBANTE, @FECHADEVOLUCION, @CUENTADEBE, @IMPORTEEXENTA,@IMPORTEGRAVADA,@IMPORTEIVA, @IMPORTEDESCUENTO, @COTIZACION1, @COTIZACION2 " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
            " SELECT @DECIMALES = DECIMALES FROM MONEDA WHERE  CODMONEDA = @CODMONEDA AND CODEMPRESA = @EMPRESA " & vbCrLf & _
            " IF @DECIMALES = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @CANDECIMALES = 0 " & vbCrLf & _
            " END " & vbCrLf & _
            " ELSE " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @CANDECIMALES = @CANDECIMALESIMPORTE " & vbCrLf & _
            " END " & vbCrLf & _
            " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
            " SET @COMENTARIOD = 'Devolución de Compra del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbCrLf & _
            " /* Cursor Detalle DEBE */ " & vbCrLf & _
            " DECLARE CURSORDETALLEDEBE CURSOR STATIC FOR " & vbCrLf & _
            " SELECT  MAX(PR.CODPLANCUENTA) AS  CUENTADEBE, " & vbCrLf & _
            " ISNULL((SELECT SUM(ROUND((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA),@CANDECIMALES)) " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE COD " & vbCrLf & _
            " WHERE COD.CODDEVOLUCION = (DC.CODDEVOLUCION)AND COD.IVA = 0), 0) AS IMPORTEEXENTA, " & vbCrLf & _
            " ISNULL((SELECT SUM(ROUND(((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA)), @CANDECIMALES)) " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE COD, IVA I " & vbCrLf & _
            " WHERE COD.CODDEVOLUCION = (DC.CODDEVOLUCION) " & vbCrLf & _
            " AND COD.IVA <> 0 AND COD.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA =  @EMPRESA), 0) AS IMPORTEGRAVADA " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE DD, DEVOLUCIONCOMPRA DC, PROVEEDOR PR " & vbCrLf & _
            " WHERE DD.CODDEVOLUCION = DC.CODDEVOLUCION " & vbCrLf & _
            " AND DC.CODPROVEEDOR = PR.CODPROVEEDOR " & vbCrLf & _
            " AND DC.CODDEVOLUCION = @CODDEVOLUCION " & vbCrLf & _
            " GROUP BY DC.CODDEVOLUCION " & vbCrLf & _
            " OPEN CURSORDETALLEDEBE " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLEDEBE INTO @CUENTADEBE, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @IMPORTEDEBE = @IMPORTEEXENTA + @IMPORTEGRAVADA " & vbCrLf & _
            " INSERT INTO @TABLA( DEVOLUCION, FECHA, CUENTA, IMPORTE, TIPOMOVIMIENTO) " & vbCrLf & _
            " VALUES(@CODDEVOLUCION, @FECHADEVOLUCION, @CUENTADEBE, @IMPORTEDEBE, 1) " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLEDEBE INTO @CUENTADEBE, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORDETALLEDEBE " & vbCrLf & _
            " DEALLOCATE CURSORDETALLEDEBE " & vbCrLf & _
            " DECLARE @TIPO INT " & vbCrLf & _
            " /* Cursor Detalle HABER */ " & vbCrLf & _
            " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf & _
            " SELECT 1 AS TIPO, MAX(CS.CUENTAMERCADERIA) AS CUENTAMERCADERIA, " & vbCrLf & _
            " ISNULL((SELECT SUM(ROUND((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA),@CANDECIMALES)) " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE COD, PRODUCTOS CU " & vbCrLf & _
            " WHERE COD.CODDEVOLUCION = MAX(CD.CODDEVOLUCION) AND COD.CODPRODUCTO = CU.CODPRODUCTO " & vbCrLf & _
            " AND COD.IVA = 0  AND CU.CUENTAMERCADERIA = MAX(CS.CUENTAMERCADERIA) ), 0) AS IMPORTEEXENTA, " & vbCrLf & _
            " ISNULL((SELECT SUM(ROUND(((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA)), @CANDECIMALES)) " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE COD, PRODUCTOS CU, IVA I " & vbCrLf & _
            " WHERE COD.CODDEVOLUCION = MAX(CD.CODDEVOLUCION) AND COD.CODPRODUCTO = CU.CODPRODUCTO " & vbCrLf & _
            " AND COD.IVA <> 0 AND COD.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA =  @EMPRESA " & vbCrLf & _
            " AND CU.CUENTAMERCADERIA = MAX(CS.CUENTAMERCADERIA) ), 0) - " & vbCrLf & _
            " ISNULL((SELECT SUM(ROUND(((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA) / I.COHEFICIENTE * COD.IVA /100), @CANDECIMALES)) " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE COD, PRODUCTOS CU, IVA I " & vbCrLf & _
            " WHERE COD.CODDEVOLUCION = MAX(CD.CODDEVOLUCION) AND COD.CODPRODUCTO = CU.CODPRODUCTO " & vbCrLf & _
            " AND COD.IVA <> 0 AND COD.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA =  @EMPRESA " & vbCrLf & _
            " AND CU.CUENTAMERCADERIA = MAX(CS.CUENTAMERCADERIA) ), 0) AS IMPORTEGRAVADA " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRADETALLE CD, PRODUCTOS CS " & vbCrLf & _
            " WHERE CD.CODPRODUCTO = CS.CODPRODUCTO " & vbCrLf & _
            " AND CD.CODDEVOLUCION = @CODDEVOLUCION " & vbCrLf & _
            " GROUP BY CS.CUENTAMERCADERIA " & vbCrLf & _
            " UNION ALL " & vbCrLf & _
            " SELECT 2 AS TIPO, " & vbCrLf & _
            " MAX(I.CUENTAHABER)  AS CUENTAMERCADERIA, " & vbCrLf & _
            " 0 AS IMPORTEEXENTA, " & vbCrLf & _
            " SUM(ROUND((((COD.COSTOBRUTO * COD.CANTIDADDEVUELTA) / I.COHEFICIENTE) * COD.IVA / 100),@CANDECIMALES)) AS IMPORTEGRAVADA " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRA C, DEVOLUCIONCOMPRADETALLE COD, PRODUCTOS P, IVA I " & vbCrLf & _
            " WHERE C.CODDEVOLUCION = COD.CODDEVOLUCION  AND COD.CODPRODUCTO = P.CODPRODUCTO  AND COD.IVA <> 0 " & vbCrLf & _
            " AND COD.IVA = I.PORCENTAJEIVA and I.CODEMPRESA =  @EMPRESA " & vbCrLf & _
            " AND C.CODDEVOLUCION = @CODDEVOLUCION " & vbCrLf & _
            " GROUP BY COD.CODDEVOLUCION, COD.IVA " & vbCrLf & _
            " ORDER BY TIPO " & vbCrLf & _
            " OPEN CURSORDETALLE " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @CUENTAHABER, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @IMPORTEHABER = @IMPORTEEXENTA + @IMPORTEGRAVADA " & vbCrLf & _
            " INSERT INTO @TABLA( DEVOLUCION, FECHA, CUENTA, IMPORTE, TIPOMOVIMIENTO) " & vbCrLf & _
            " VALUES(@CODDEVOLUCION, @FECHADEVOLUCION, @CUENTAHABER, @IMPORTEHABER, 2) " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @CUENTAHABER, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORDETALLE " & vbCrLf & _
            " DEALLOCATE CURSORDETALLE " & vbCrLf & _
            " FETCH NEXT FROM CURSORDEVOLUCION INTO @CODDEVOLUCION,@NUMDEVOLUCION,@CODMONEDA,@CODSUCURSAL, " & vbCrLf & _
            " @CODUSUARIO,@CODEMPRESA,@CODPROVEEDOR,@CODCOMPROBANTE, @FECHADEVOLUCION,@CUENTADEBE, " & vbCrLf & _
            " @IMPORTEEXENTA,@IMPORTEGRAVADA,@IMPORTEIVA, @IMPORTEDESCUENTO, @COTIZACION1, @COTIZACION2 " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORDEVOLUCION " & vbCrLf & _
            " DEALLOCATE CURSORDEVOLUCION " & vbCrLf & _
            " IF @CONTADOR > 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " DECLARE @ORDEN INT " & vbCrLf & _
            " DECLARE @FECHA DATETIME " & vbCrLf & _
            " DECLARE @FECHADEV DATETIME " & vbCrLf & _
            " DECLARE @PRIMERO INT " & vbCrLf & _
            " DECLARE @CUENTA NUMERIC(25) " & vbCrLf & _
            " DECLARE @IMPORTE NUMERIC(18,5) " & vbCrLf & _
            " SET @PRIMERO = 0 " & vbCrLf & _
            " /* Cursor por fecha */ " & vbCrLf & _
            " DECLARE CURSORDETALLEFECHA CURSOR STATIC FOR " & vbCrLf & _
            " SELECT 1 AS ORDEN, CUENTA AS CUENTA, SUM(IMPORTE) AS IMPORTE, FECHA " & vbCrLf & _
            " FROM @TABLA " & vbCrLf & _
            " WHERE TIPOMOVIMIENTO = 1 " & vbCrLf & _
            " GROUP BY FECHA, CUENTA " & vbCrLf & _
            " UNION ALL " & vbCrLf & _
            " SELECT 2 AS ORDEN, CUENTA AS CUENTA, SUM(IMPORTE) AS IMPORTE, FECHA " & vbCrLf & _
            " FROM @TABLA " & vbCrLf & _
            " WHERE TIPOMOVIMIENTO = 2 " & vbCrLf & _
            " GROUP BY FECHA, CUENTA " & vbCrLf & _
            " ORDER BY FECHA,ORDEN " & vbCrLf & _
            " OPEN CURSORDETALLEFECHA " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLEFECHA INTO @ORDEN, @CUENTA, @IMPORTE, @FECHA " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " IF @PRIMERO = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " SET @PRIMERO = @PRIMERO + 1 " & vbCrLf & _
            " SET @FECHADEV = @FECHA " & vbCrLf & _
            " SET @COMENTARIOH = 'Devolución de Compra del ' + CONVERT(VARCHAR(10),@FECHADEV,103) " & vbCrLf & _
            " /*MOVIFINANCIERO*/ " & vbCrLf & _
            " INSERT INTO MOVIFINANCIERO(CODFINANCIERO,  CODUSUARIO, CODEMPRESA, " & vbCrLf & _
            " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
            " VALUES(@CODFINANCIERO, @USUARIO,@EMPRESA, " & vbCrLf & _
            " GETDATE(),@MONEDAPRINCIPAL,@FECHADEV,@COTIZACION1P,@COTIZACION2P) " & vbCrLf & _
            " DECLARE @CODIGO NUMERIC(18) " & vbCrLf & _
            " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
            " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " & vbCrLf & _
            " SELECT DISTINCT D.CODDEVOLUCION  AS CODDEVOLUCION " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRA D, SUCURSAL S, PROVEEDOR P " & vbCrLf & _
            " WHERE D.CODPROVEEDOR = P.CODPROVEEDOR " & vbCrLf & _
            " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
            " AND D.CODEMPRESA = @EMPRESA " & vbCrLf & _
            " AND P.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
            " AND (SELECT COUNT(PP.CODPRODUCTO) FROM DEVOLUCIONCOMPRADETALLE DD INNER JOIN PRODUCTOS PP ON DD.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf & _
            " WHERE DD.CODDEVOLUCION = D.CODDEVOLUCION AND PP.CUENTAMERCADERIA IS NULL) = 0 " & vbCrLf & _
            " AND (SELECT COUNT(M.CODDEVOLUCIONCOMPRA) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCIONCOMPRA = D.CODDEVOLUCION) = 0 " & vbCrLf & _
            " AND D.FECHADEVOLUCION = @FECHADEV " & vbCrLf & _
            " ORDER BY CODDEVOLUCION " & vbCrLf & _
            " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODIGO " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
            " INSERT INTO MOVIFINANCIEROMOVI(CODDEVOLUCIONCOMPRA, CODFINANCIERO) " & vbCrLf & _
            " VALUES(@CODIGO, @CODFINANCIERO) " & vbCrLf & _
            " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODIGO " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " END " & vbCrLf & _
            " IF @FECHADEV <> @FECHA " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " /*MOVIFINANCIERO*/ " & vbCrLf & _
            " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
            " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
            " SET @FECHADEV = @FECHA " & vbCrLf & _
            " SET @COMENTARIOH = 'Devolución de Compra del ' + CONVERT(VARCHAR(10),@FECHADEV,103) " & vbCrLf & _
            " INSERT INTO MOVIFINANCIERO(CODFINANCIERO,  CODUSUARIO, CODEMPRESA, " & vbCrLf & _
            "  FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
            " VALUES(@CODFINANCIERO, @USUARIO,@EMPRESA, " & vbCrLf & _
            " GETDATE(),@MONEDAPRINCIPAL,@FECHADEV,@COTIZACION1P,@COTIZACION2P) " & vbCrLf & _
            " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
            " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " & vbCrLf & _
            " SELECT DISTINCT D.CODDEVOLUCION  AS CODDEVOLUCION " & vbCrLf & _
            " FROM DEVOLUCIONCOMPRA D, SUCURSAL S, PROVEEDOR P " & vbCrLf & _
            " WHERE D.CODPROVEEDOR = P.CODPROVEEDOR " & vbCrLf & _
            " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf & _
            " AND D.CODEMPRESA = @EMPRESA " & vbCrLf & _
            " AND P.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
            " AND (SELECT COUNT(PP.CODPRODUCTO) FROM DEVOLUCIONCOMPRADETALLE DD INNER JOIN PRODUCTOS PP ON DD.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf & _
            " WHERE DD.CODDEVOLUCION = D.CODDEVOLUCION AND PP.CUENTAMERCADERIA IS NULL) = 0 " & vbCrLf & _
            " AND (SELECT COUNT(M.CODDEVOLUCIONCOMPRA) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCIONCOMPRA = D.CODDEVOLUCION) = 0 " & vbCrLf & _
            " AND D.FECHADEVOLUCION = @FECHADEV " & vbCrLf & _
            " ORDER BY CODDEVOLUCION " & vbCrLf & _
            " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODIGO " & vbCrLf & _
            " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
            " INSERT INTO MOVIFINANCIEROMOVI(CODDEVOLUCIONCOMPRA, CODFINANCIERO) " & vbCrLf & _
            " VALUES(@CODIGO, @CODFINANCIERO) " & vbCrLf & _
            " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODIGO " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
            " END " & vbCrLf & _
            " IF @ORDEN = 1 " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " /*MOVIFINANCIERODET*/ " & vbCrLf & _
            " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
            " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, " & vbCrLf & _
            " COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
            " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH, @IMPORTE, 0, 2) " & vbCrLf & _
            " END " & vbCrLf & _
            " ELSE " & vbCrLf & _
            " BEGIN " & vbCrLf & _
            " /*MOVIFINANCIERODET*/ " & vbCrLf & _
            " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
            " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, " & vbCrLf & _
            " COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
            " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH, 0, @IMPORTE, 2) " & vbCrLf & _
            " END " & vbCrLf & _
            " FETCH NEXT FROM CURSORDETALLEFECHA INTO  @ORDEN, @CUENTA, @IMPORTE, @FECHA " & vbCrLf & _
            " END " & vbCrLf & _
            " CLOSE CURSORDETALLEFECHA " & vbCrLf & _
            " DEALLOCATE CURSORDETALLEFECHA " & vbCrLf & _
            " END " & vbCrLf & _
            " SELECT @CONTADOR AS CONTADOR "
        End With

        Try
            ' Cleared first so the Catch can tell whether BeginTransaction was reached before it
            ' tries a rollback.
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlConnection
            cnn = ser.Abrir
            cmd = New SqlCommand
            ' Everything the batch writes belongs to this one named transaction and commits or
            ' rolls back as a unit. The batch reads MAX(CODFINANCIERO) + 1 under UPDLOCK,
            ' HOLDLOCK, so that lock stays held until this transaction ends, and another run
            ' reading the same value waits on it.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionDevolCompra")
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' CommandTimeout is in seconds, so 300000 allows about 83 hours before the client
            ' gives up.
            cmd.CommandTimeout = 300000
            ' In phase two, the staged lines are summed per date and account, with debits (ORDEN
            ' 1) before credits (ORDEN 2) within each date. The first row opens a header with the
            ' reserved code. Each later change of date adds 1 to CODFINANCIERO and restarts detail
            ' numbering at 1, so lines on two dates yield headers N and N+1. Each header links the
            ' eligible returns of its date; that link cursor repeats the eligibility tests but not
            ' condiciones. ORDEN 1 rows fill IMPORTEDEBE and the others IMPORTEHABER.
            dr = cmd.ExecuteReader
            msg = ""
            ' The batch's other SELECTs only assign variables or feed cursors, so the first result
            ' set the reader sees is the final SELECT @CONTADOR, with a single row.
            Try

                dr.Read()
                reg = dr.Item("CONTADOR")
            Catch ex As Exception
                ' Rethrowing sends any read failure to the outer Catch, so the transaction is
                ' rolled back there.
                Throw
            Finally
                ' The reader must be closed before Commit, because the connection cannot run
                ' another command while a reader is open. Finally closes it even when Read or Item
                ' throws.
                dr.Close()
            End Try

            ' CONTADOR counts the returns fetched by the outer cursor, not the headers or detail
            ' lines written.
            If reg = 0 Then
                msg = " -Sin Datos."
            Else
                msg = " -OK."
            End If

            ' Runs only after the reader is closed. It makes headers, details and links permanent
            ' together and releases the lock taken on MOVIFINANCIERO.
            myTrans.Commit()

            Return msg

        Catch ex As Exception
            ' The full exception text is shown in a modal box before any rollback happens, so the
            ' rollback waits until the user dismisses it.
            MsgBox(ex.ToString)
            Try
                ' Rolls back by the same name passed to BeginTransaction. myTrans is Nothing when
                ' the failure came earlier, for example from ser.Abrir, and then nothing is rolled
                ' back.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionDevolCompra")
            Catch ex2 As SqlException
                ' SqlTransaction.Connection is Nothing once the transaction has completed, so the
                ' "!" text is returned only when Rollback raised a SqlException while the
                ' transaction was still attached. Only SqlException is caught here; any other
                ' exception from Rollback leaves the method after the outer Finally runs.
                If Not myTrans.Connection Is Nothing Then
                    Return "-Ha ocurrido un error!"
                End If
            Finally
            End Try
            ' Reached after a successful rollback, or when there was no transaction. This text
            ' differs from the one above only by the missing "!".
            Return "-Ha ocurrido un error"
        Finally
            ' Runs on every path, including the Returns inside Try and Catch, so the connection
            ' from ser.Abrir is handed back to ser.Cerrar each time.
            ser.Cerrar(cnn)
        End Try

    End Function
End Class
