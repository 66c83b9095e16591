Imports System.Data.SqlClient
Partial Public Class GenerarDatosFinancieros

#Region "Devoluciones de Ventas"
    ''' <summary>
    ''' Turns the company's sales returns into journal entries, taking only returns not yet linked
    ''' in MOVIFINANCIEROMOVI whose client, voucher type and products carry the required accounts.
    ''' Each return date gets one sales entry. When some line has a positive COSTOPROMEDIO, the date
    ''' also gets a cost entry that debits CUENTAMERCADERIA and credits CUENTACOSTO per product. The
    ''' main currency's rates are read first and written into the SQL text, and the whole batch then
    ''' runs in one transaction. Returns " -Sin Datos." when no date qualified, " -OK." otherwise,
    ''' or an error text after a rollback attempt.
    ''' </summary>
    Public Function DevolucionesDeVentas(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String) As String
        dt = New DataTable
        ' Reads the main currency's rates for today, passing today's date as a short date string
        ' in the current culture. Every header written below therefore stores today's rates,
        ' whatever the return date. The table named "Table" must hold at least one row: with none,
        ' Rows(0) throws here, outside the Try, and the exception reaches the caller before any
        ' connection is opened.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Date.Now.ToShortDateString).Tables("Table")
        ' The rate is converted to text in the current culture's number format and reshaped into a
        ' literal SQL can parse, because it is concatenated straight into the batch as
        ' @COTIZACION1P.
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' Group separators go first, so "1.234,56" becomes "1234,56". Doing the comma step first
        ' would turn the decimal comma into a point that this step would then delete.
        cotizacion1 = cotizacion1.Replace(".", "")
        ' "1234,56" becomes "1234.56", the form a T-SQL numeric literal needs. The two steps
        ' assume the text uses "," as the decimal mark and "." for grouping.
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second rate is reshaped the same way for @COTIZACION2P. Both rates are only stored
        ' on the MOVIFINANCIERO headers; every amount in the batch uses each return's own
        ' COTIZACION1 instead.
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        ' Same order as for the first rate: drop "." before turning "," into ".".
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")
        ' The batch is built by concatenation: codEmpresa, codUsuario and codMonedaPrincipal go in
        ' as numbers, the rates as the reshaped text, and condiciones verbatim after the outer
        ' cursor's WHERE. condiciones must therefore start with a connector such as AND and name
        ' the date column FECHA. Replace turns every FECHA, even inside a longer word, into
        ' D.FECHADEVOLUCION. It filters only the outer date list; the inner cursors filter by
        ' @FECHADEVOLUCION and so follow whatever dates it lets through.
        sql = ""
        With Me

            ' One T-SQL batch. A STATIC cursor over qualifying returns, grouped by
            ' FECHADEVOLUCION, yields one row per distinct date in date order; as a snapshot, it
            ' is not disturbed when the loop links returns in MOVIFINANCIEROMOVI. Per date it
            ' writes a sales header with detail rows (TIPOMOV 16), then a cost header and rows
            ' when costs exist. Each entry is balanced by adding the gap to the last row of the
            ' lighter side: debits 264 against credits 265 put 1 more on the row numbered
            ' @ULTDEBE, the last IVA row or else the last sales-account row.
            sql = " DECLARE @CODDEVOLUCION NUMERIC(18),@NUMDEVOLUCION VARCHAR(10),@CODMONEDA NUMERIC(18), @CODDEV NUMERIC(18), @CODASI NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " & vbNewLine & _
                         " DECLARE @CODCLIENTE NUMERIC(18), @CODCOMPROBANTE NUMERIC(18),@FECHADEVOLUCION DATETIME " & vbNewLine & _
                         " DECLARE @CUENTADEBEVENTA NUMERIC(18), @CUENTAHABERVENTA NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CUENTAVENTA NUMERIC(18),@IMPORTEEXENTA NUMERIC(18,5) " & vbNewLine & _
                         " DECLARE @IMPORTEGRAVADA NUMERIC(18,5),@IMPORTEIVA NUMERIC(18,5) " & vbNewLine & _
                         " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbNewLine & _
                         " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbNewLine & _
                         " DECLARE @PORCENTAJEIVA NUMERIC(18,5), @CUENTAIVA NUMERIC(18), @CENTROCOSTO NUMERIC(18) " & vbNewLine & _
                         " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " & vbNewLine & _
                         " DECLARE @TOTALDEVOLUCION NUMERIC(18,5), @CODFINANCIERO NUMERIC(18) " & vbNewLine & _
                         " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100),@COMENTARIOD2 VARCHAR(100),@COMENTARIOH2 VARCHAR(100) " & vbNewLine & _
                         " DECLARE @IMPORTESIVA NUMERIC(18,5), @IMPUESTO NUMERIC(18,5), @CODIVA NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CUENTADEVOLUCIONDETALLE NUMERIC(18),@IMPORTEEXENTADETALLE NUMERIC(18), @IMPORTEGRAVADADETALLE NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CUENTAHABER  NUMERIC(18), @CUENTADEBE NUMERIC(18),  @CUENTADEBEIVA NUMERIC(18) " & vbNewLine & _
                         " DECLARE @MONEDAPRINCIPAL NUMERIC(18), @NUMMOVIMIENTO NUMERIC(18), @CODSISTEMAS NUMERIC(18) " & vbNewLine & _
                         " DECLARE @CODMODULO NUMERIC(18), @CODDETFINANCIERO NUMERIC(18) " & vbNewLine & _
                         " DECLARE @IMPORTEDEBE NUMERIC(18,5), @IMPORTEHABER NUMERIC(18,5), @SUMADEBE NUMERIC(18,5), @SUMAHABER NUMERIC(18,5) " & vbNewLine & _
                         " DECLARE @CONTADOR NUMERIC(18), @ULTDEBE INT, @ULTHABER INT, @ULTDEBECOSTO INT, @ULTHABERCOSTO INT " & vbNewLine & _
                         " DECLARE @DIFERENCIA NUMERIC(18,5), @DIFERENCIACOSTO NUMERIC(18,5), @SUMADEBECOSTO NUMERIC(18,5), @SUMAHABERCOSTO NUMERIC(18,5) " & vbNewLine & _
                         " SET @CONTADOR = 0 " & vbNewLine & _
                         " SET @EMPRESA =  " & codEmpresa & " " & vbNewLine & _
                         " SET @USUARIO =   " & codUsuario & " " & vbNewLine & _
                         " SET @MONEDAPRINCIPAL =    " & codMonedaPrincipal & vbNewLine & _
                         " SET @COTIZACION1P =  " & cotizacion1 & " " & vbNewLine & _
                         " SET @COTIZACION2P =  " & cotizacion2 & " " & vbNewLine & _
                         " /*DEVOLUCIONES*/ " & vbNewLine & _
                         " DECLARE CURSORDEVOLUCION CURSOR STATIC FOR " & vbNewLine & _
                         " SELECT MAX(D.CODDEVOLUCION) AS CODDEVOLUCION, " & vbNewLine & _
                         " RTRIM(MAX(D.NUMDEVOLUCION)) AS NUMDEVOLUCION, " & vbNewLine & _
                         " MAX(D.CODSUCURSAL) AS CODSUCURSAL, " & vbNewLine & _
                         " MAX(D.FECHADEVOLUCION) AS FECHADEVOLUCION, " & vbNewLine & _
                         " MAX(CL.CODPLANCUENTA) AS CUENTAHABEREVENTA, " & vbNewLine & _
                         " MAX(T.CODPLANCUENTA) AS CUENTADEBEVENTA, " & vbNewLine & _
                         " MAX(P.CUENTAVENTA) AS CUENTADEBE, " & vbNewLine & _
                         " 0 AS IMPORTEEXENTA, " & vbNewLine & _
                         " 0 AS IMPORTEGRAVADA, " & vbNewLine & _
                         " 0 AS IMPORTEIVA " & vbNewLine & _
                         " FROM DEVOLUCION D, SUCURSAL S, CLIENTES CL, DEVOLUCIONDETALLE DD, PRODUCTOS P, TIPOCOMPROBANTE T " & vbNewLine & _
                         " WHERE D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " " & condiciones.Replace("FECHA", "D.FECHADEVOLUCION") & _
                         " GROUP BY D.FECHADEVOLUCION " & vbNewLine & _
                         " ORDER BY FECHADEVOLUCION, NUMDEVOLUCION " & vbNewLine & _
                         " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbNewLine & _
                         " OPEN CURSORDEVOLUCION " & vbNewLine & _
                         " FETCH NEXT FROM CURSORDEVOLUCION INTO @CODDEVOLUCION,@NUMDEVOLUCION,@CODSUCURSAL, @FECHADEVOLUCION, " & vbNewLine & _
                         " @CUENTAHABERVENTA, @CUENTADEBEVENTA,@CUENTAVENTA,@IMPORTEEXENTA,@IMPORTEGRAVADA,@IMPORTEIVA " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @CONTADOR = @CONTADOR + 1 " & vbNewLine & _
                         " SET @DIFERENCIA = 0 " & vbNewLine & _
                         " SET @DIFERENCIACOSTO = 0 " & vbNewLine & _
                         " SET @SUMADEBE = 0 " & vbNewLine & _
                         " SET @SUMAHABER = 0 " & vbNewLine & _
                         " SET @SUMADEBECOSTO = 0 " & vbNewLine & _
                         " SET @SUMAHABERCOSTO = 0 " & vbNewLine & _
                         " /*MOVIFINANCIERO*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbNewLine & _
                         "  FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbNewLine & _
                         " VALUES(@CODFINANCIERO, @USUARIO, @EMPRESA, " & vbNewLine & _
                         " GETDATE(),@MONEDAPRINCIPAL,@FECHADEVOLUCION,@COTIZACION1P,@COTIZACION2P) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = 0 " & vbNewLine & _
                         " /*DEBE IMPORTE*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIFINANCIERODETDEBE CURSOR  FOR " & vbNewLine & _
                         " SELECT  P.CUENTAVENTA AS CUENTADEBEVENTA, " & vbNewLine & _
                         " ISNULL((SELECT SUM(ROUND(((DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1)-(DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 * DDE.[DESC] / 100)), 0)) " & vbNewLine & _
                         " FROM DEVOLUCION DE, DEVOLUCIONDETALLE DDE, PRODUCTOS PP,  TIPOCOMPROBANTE TT, SUCURSAL SS, CLIENTES CLL " & vbNewLine & _
                         " WHERE DE.CODDEVOLUCION = DDE.CODDEVOLUCION " & vbNewLine & _
                         " AND DE.FECHADEVOLUCION = D.FECHADEVOLUCION " & vbNewLine & _
                         " AND DDE.CODPRODUCTO = PP.CODPRODUCTO " & vbNewLine & _
                         " AND DE.CODCOMPROBANTE = TT.CODCOMPROBANTE " & vbNewLine & _
                         " AND DE.CODCLIENTE = CLL.CODCLIENTE " & vbNewLine & _
                         " AND DE.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                         " AND DE.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CLL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND TT.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAVENTA = P.CUENTAVENTA " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = DE.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND DDE.IVA = 0 ), 0) AS IMPORTEEXENTA, " & vbNewLine & _
                         " ISNULL((SELECT SUM(ROUND((((DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1)-(DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 * DDE.[DESC] / 100))  / I.COHEFICIENTE),0)) " & vbNewLine & _
                         " FROM DEVOLUCION DE, DEVOLUCIONDETALLE DDE, IVA I, PRODUCTOS PP,  TIPOCOMPROBANTE TT, SUCURSAL SS, CLIENTES CLL " & vbNewLine & _
                         " WHERE DE.CODDEVOLUCION = DDE.CODDEVOLUCION " & vbNewLine & _
                         " AND DE.FECHADEVOLUCION = D.FECHADEVOLUCION " & vbNewLine & _
                         " AND DDE.CODPRODUCTO = PP.CODPRODUCTO " & vbNewLine & _
                         " AND DE.CODCOMPROBANTE = TT.CODCOMPROBANTE " & vbNewLine & _
                         " AND DE.CODCLIENTE = CLL.CODCLIENTE " & vbNewLine & _
                         " AND DE.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                         " AND DE.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CLL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND TT.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAVENTA = P.CUENTAVENTA " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = DE.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND DDE.IVA <> 0 AND DDE.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA = @EMPRESA ), 0) AS IMPORTEGRAVADA " & vbNewLine & _
                         " FROM DEVOLUCION D, DEVOLUCIONDETALLE DD, PRODUCTOS P,  TIPOCOMPROBANTE T, SUCURSAL S, CLIENTES CL " & vbNewLine & _
                         " WHERE D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.FECHADEVOLUCION, P.CUENTAVENTA " & vbNewLine & _
                         " OPEN CURSORMOVIFINANCIERODETDEBE " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETDEBE INTO @CUENTADEBEVENTA, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @IMPORTEDEBE = @IMPORTEEXENTA + @IMPORTEGRAVADA " & vbNewLine & _
                         " SET @COMENTARIOD = 'Devoluciones del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbNewLine & _
                         " SET @ULTDEBE = @CODDETFINANCIERO " & vbNewLine & _
                         " SET @SUMADEBE = @SUMADEBE + @IMPORTEDEBE " & vbNewLine & _
                         " /*MOVIFINANCIERODET*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbNewLine & _
                         " VALUES ( @CODDETFINANCIERO, @CODFINANCIERO, @CUENTADEBEVENTA, @COMENTARIOD, @IMPORTEDEBE, 0, 16) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETDEBE INTO @CUENTADEBEVENTA, @IMPORTEEXENTA, @IMPORTEGRAVADA " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIFINANCIERODETDEBE " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIFINANCIERODETDEBE " & vbNewLine & _
                         " /*DEBE IVA*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIFINANCIERODETPORIVA CURSOR FOR " & vbNewLine & _
                         " SELECT I.CUENTADEBE AS CUENTADEBE, " & vbNewLine & _
                         " SUM(ROUND(((((DDI.PRECIOBRUTO * DDI.CANTIDADDEVUELTA * DI.COTIZACION1)-(DDI.PRECIOBRUTO * DDI.CANTIDADDEVUELTA * DI.COTIZACION1 * DDI.[DESC] / 100)) / I.COHEFICIENTE) * DDI.IVA / 100),0)) AS IMPUESTO " & vbNewLine & _
                         " FROM DEVOLUCION DI, DEVOLUCIONDETALLE DDI, PRODUCTOS P, IVA I, TIPOCOMPROBANTE T, SUCURSAL S, CLIENTES CL " & vbNewLine & _
                         " WHERE DI.CODDEVOLUCION = DDI.CODDEVOLUCION " & vbNewLine & _
                         " AND DDI.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND DDI.IVA <> 0 AND DDI.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND DI.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND DI.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND DI.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND DI.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = DI.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND DI.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY DI.FECHADEVOLUCION, I.CUENTADEBE " & vbNewLine & _
                         " OPEN CURSORMOVIFINANCIERODETPORIVA " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETPORIVA INTO @CUENTADEBEIVA, @IMPORTEDEBE " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @COMENTARIOD = 'Devoluciones del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbNewLine & _
                         " SET @SUMADEBE = @SUMADEBE + @IMPORTEDEBE " & vbNewLine & _
                         " SET @ULTDEBE = @CODDETFINANCIERO " & vbNewLine & _
                         " /*MOVIFINANCIERODET*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbNewLine & _
                         " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTADEBEIVA, @COMENTARIOD, @IMPORTEDEBE, 0, 16) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETPORIVA INTO @CUENTADEBEIVA, @IMPORTEDEBE " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIFINANCIERODETPORIVA " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIFINANCIERODETPORIVA " & vbNewLine & _
                         " /*HABER EXENTA + GRAVADA*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIFINANCIERODETHABER CURSOR  FOR " & vbNewLine & _
                         " SELECT  CL.CODPLANCUENTA AS CUENTAHABERVENTA, " & vbNewLine & _
                         " ISNULL((SELECT SUM(((DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 )-(DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 * DDE.[DESC] / 100))) " & vbNewLine & _
                         " FROM DEVOLUCION DE, DEVOLUCIONDETALLE DDE, PRODUCTOS PP, CLIENTES CLL, TIPOCOMPROBANTE TT, SUCURSAL SS " & vbNewLine & _
                         " WHERE DE.CODDEVOLUCION = DDE.CODDEVOLUCION " & vbNewLine & _
                         " AND DE.FECHADEVOLUCION = D.FECHADEVOLUCION " & vbNewLine & _
                         " AND DDE.CODPRODUCTO = PP.CODPRODUCTO " & vbNewLine & _
                         " AND DE.CODCLIENTE = CLL.CODCLIENTE " & vbNewLine & _
                         " AND DE.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                         " AND DE.CODCOMPROBANTE = TT.CODCOMPROBANTE " & vbNewLine & _
                         " AND DE.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CLL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND TT.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = DE.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND DDE.IVA = 0 ), 0) AS IMPORTEEXENTA, " & vbNewLine & _
                         " ISNULL((SELECT SUM(((DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 )-(DDE.PRECIOBRUTO * DDE.CANTIDADDEVUELTA * DE.COTIZACION1 * DDE.[DESC] / 100))) " & vbNewLine & _
                         " FROM DEVOLUCION DE, DEVOLUCIONDETALLE DDE, IVA I, PRODUCTOS PP, CLIENTES CLL, TIPOCOMPROBANTE TT, SUCURSAL SS " & vbNewLine & _
                         " WHERE DE.CODDEVOLUCION = DDE.CODDEVOLUCION " & vbNewLine & _
                         " AND DE.FECHADEVOLUCION = D.FECHADEVOLUCION " & vbNewLine & _
                         " AND DDE.CODPRODUCTO = PP.CODPRODUCTO " & vbNewLine & _
                         " AND DE.CODCLIENTE = CLL.CODCLIENTE " & vbNewLine & _
                         " AND DE.CODSUCURSAL = SS.CODSUCURSAL " & vbNewLine & _
                         " AND DE.CODCOMPROBANTE = TT.CODCOMPROBANTE " & vbNewLine & _
                         " AND DE.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CLL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND TT.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND PP.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = DE.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND DDE.IVA <> 0 AND DDE.IVA = I.PORCENTAJEIVA AND I.CODEMPRESA = @EMPRESA ), 0) AS IMPORTEGRAVADA " & vbNewLine & _
                         " FROM DEVOLUCION D, DEVOLUCIONDETALLE DD, PRODUCTOS P, CLIENTES CL, TIPOCOMPROBANTE T, SUCURSAL S " & vbNewLine & _
                         " WHERE D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.FECHADEVOLUCION, CL.CODPLANCUENTA " & vbNewLine & _
                         " OPEN CURSORMOVIFINANCIERODETHABER " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETHABER INTO @CUENTAHABERVENTA,@IMPORTEEXENTA, @IMPORTEGRAVADA " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @COMENTARIOH = 'Devoluciones del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbNewLine & _
                         " SET @IMPORTEHABER = ROUND(@IMPORTEEXENTA,0) + ROUND(@IMPORTEGRAVADA,0) " & vbNewLine & _
                         " SET @SUMAHABER = @SUMAHABER + @IMPORTEHABER " & vbNewLine & _
                         " SET @ULTHABER = @CODDETFINANCIERO " & vbNewLine & _
                         " /*MOVIFINANCIERODET*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbNewLine & _
                         " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTAHABERVENTA, @COMENTARIOH, 0, @IMPORTEHABER, 16) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETHABER INTO @CUENTAHABERVENTA,@IMPORTEEXENTA, @IMPORTEGRAVADA " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIFINANCIERODETHABER " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIFINANCIERODETHABER " & vbNewLine & _
                         " IF @SUMADEBE > @SUMAHABER " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @DIFERENCIA = @SUMADEBE - @SUMAHABER " & vbNewLine & _
                         " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbNewLine & _
                         " WHERE CODDETFINANCIERO = @ULTHABER AND CODFINANCIERO = @CODFINANCIERO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " IF @SUMAHABER > @SUMADEBE " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @DIFERENCIA = @SUMAHABER - @SUMADEBE " & vbNewLine & _
                         " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbNewLine & _
                         " WHERE CODDETFINANCIERO = @ULTDEBE AND CODFINANCIERO = @CODFINANCIERO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " DECLARE @MOVI TABLE(CODDEVOLUCION NUMERIC(18), CODFINANCIERO NUMERIC(18)) " & vbNewLine & _
                         " DELETE FROM @MOVI " & vbNewLine & _
                         " /* TABLA PARA MOVIFINANCIEROMOVI*/ " & vbNewLine & _
                         " INSERT INTO @MOVI " & vbNewLine & _
                         " SELECT D.CODDEVOLUCION, @CODFINANCIERO " & vbNewLine & _
                         " FROM DEVOLUCION D, SUCURSAL S, CLIENTES CL, DEVOLUCIONDETALLE DD, PRODUCTOS P, TIPOCOMPROBANTE T " & vbNewLine & _
                         " WHERE D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.CODDEVOLUCION, D.NUMDEVOLUCION " & vbNewLine & _
                         " ORDER BY D.CODDEVOLUCION, D.NUMDEVOLUCION " & vbNewLine & _
                         " DECLARE @AUX INT " & vbNewLine & _
                         " SET @AUX = 0 " & vbNewLine & _
                         " /*ASIENTO DE COSTOS*/ " & vbNewLine & _
                         " SET @CODDETFINANCIERO = 0 " & vbNewLine & _
                         " /*DATOS TABLA2*/ " & vbNewLine & _
                         " DECLARE @CUENTACOSTOPROMEDIO NUMERIC(25) " & vbNewLine & _
                         " DECLARE @COSTOPROMEDIO NUMERIC(18,5) " & vbNewLine & _
                         " DECLARE @TABLA2 TABLE( " & vbNewLine & _
                         " CODDEVOLUCION NUMERIC(18), " & vbNewLine & _
                         " FECHADEVOLUCION DATETIME, " & vbNewLine & _
                         " CUENTADEBE NUMERIC(25), " & vbNewLine & _
                         " COSTOPROMEDIO NUMERIC(18,5)) " & vbNewLine & _
                         " /*DEBE COSTO PARTE 1*/ " & vbNewLine & _
                         " DECLARE CURSORCOSTOPROMEDIO CURSOR  FOR " & vbNewLine & _
                         " SELECT MAX(P.CUENTAMERCADERIA) AS CUENTADEBE, " & vbNewLine & _
                         " SUM(DD.COSTOPROMEDIO * DD.CANTIDADDEVUELTA * D.COTIZACION1) AS COSTOPP " & vbNewLine & _
                         " FROM DEVOLUCIONDETALLE DD, DEVOLUCION D, PRODUCTOS P, CLIENTES CL, TIPOCOMPROBANTE T, SUCURSAL S " & vbNewLine & _
                         " WHERE D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND DD.COSTOPROMEDIO > 0 " & vbNewLine & _
                         " AND D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.FECHADEVOLUCION, DD.CODPRODUCTO " & vbNewLine & _
                         " OPEN CURSORCOSTOPROMEDIO " & vbNewLine & _
                         " FETCH NEXT FROM CURSORCOSTOPROMEDIO INTO @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " /*TABLA2*/ " & vbNewLine & _
                         " IF @COSTOPROMEDIO > 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " IF @AUX = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbNewLine & _
                         " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbNewLine & _
                         " /*MOVIFINANCIERO*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbNewLine & _
                         "  FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbNewLine & _
                         " VALUES(@CODFINANCIERO, @USUARIO,@EMPRESA, " & vbNewLine & _
                         " GETDATE(),@MONEDAPRINCIPAL,@FECHADEVOLUCION,@COTIZACION1P,@COTIZACION2P) " & vbNewLine & _
                         " /* TABLA PARA MOVIFINANCIEROMOVI*/ " & vbNewLine & _
                         " INSERT INTO @MOVI SELECT D.CODDEVOLUCION, @CODFINANCIERO " & vbNewLine & _
                         " FROM DEVOLUCION D, SUCURSAL S, CLIENTES CL, DEVOLUCIONDETALLE DD, PRODUCTOS P, TIPOCOMPROBANTE T " & vbNewLine & _
                         " WHERE D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.CODDEVOLUCION, D.NUMDEVOLUCION " & vbNewLine & _
                         " ORDER BY D.NUMDEVOLUCION " & vbNewLine & _
                         " SET @AUX = 1 " & vbNewLine & _
                         " END " & vbNewLine & _
                         " INSERT @TABLA2(CODDEVOLUCION, FECHADEVOLUCION, CUENTADEBE, COSTOPROMEDIO) " & vbNewLine & _
                         " VALUES(@CODDEVOLUCION, @FECHADEVOLUCION, @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO) " & vbNewLine & _
                         " END " & vbNewLine & _
                         " FETCH NEXT FROM CURSORCOSTOPROMEDIO INTO @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORCOSTOPROMEDIO " & vbNewLine & _
                         " DEALLOCATE CURSORCOSTOPROMEDIO " & vbNewLine & _
                         " /*DEBE COSTO PARTE 2*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIFINANCIERODETDEBECOSTO CURSOR  FOR " & vbNewLine & _
                         " SELECT MAX(CUENTADEBE) AS CUENTADEBE, " & vbNewLine & _
                         " SUM(ROUND((COSTOPROMEDIO),0)) AS  IMPORTEDEBE " & vbNewLine & _
                         " FROM @TABLA2 " & vbNewLine & _
                         " WHERE COSTOPROMEDIO > 0 " & vbNewLine & _
                         " AND FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY CUENTADEBE " & vbNewLine & _
                         " OPEN CURSORMOVIFINANCIERODETDEBECOSTO " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETDEBECOSTO INTO @CUENTADEBEVENTA,@IMPORTEDEBE " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @COMENTARIOD = 'Devoluciones del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbNewLine & _
                         " SET @ULTDEBECOSTO = @CODDETFINANCIERO " & vbNewLine & _
                         " SET @SUMADEBECOSTO = @SUMADEBECOSTO + @IMPORTEDEBE " & vbNewLine & _
                         " /*MOVIFINANCIERO*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbNewLine & _
                         " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTADEBEVENTA, @COMENTARIOD, @IMPORTEDEBE, 0, 16) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETDEBECOSTO INTO @CUENTADEBEVENTA,@IMPORTEDEBE " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIFINANCIERODETDEBECOSTO " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIFINANCIERODETDEBECOSTO " & vbNewLine & _
                         " /*DATOS TABLA3*/ " & vbNewLine & _
                         " DECLARE @TABLA3 TABLE( " & vbNewLine & _
                         " CODDEVOLUCION NUMERIC(18), " & vbNewLine & _
                         " FECHADEVOLUCION DATETIME, " & vbNewLine & _
                         " CUENTAHABER NUMERIC(25), " & vbNewLine & _
                         " COSTOPROMEDIO NUMERIC(18,5)) " & vbNewLine & _
                         " /*HABER COSTO PARTE 1*/ " & vbNewLine & _
                         " DECLARE CURSORCOSTOPROMEDIOH CURSOR  FOR " & vbNewLine & _
                         " SELECT MAX(P.CUENTACOSTO) AS CUENTAHABER, " & vbNewLine & _
                         " SUM(DD.COSTOPROMEDIO * DD.CANTIDADDEVUELTA * D.COTIZACION1) AS COSTOPP " & vbNewLine & _
                         " FROM DEVOLUCIONDETALLE DD, DEVOLUCION D, PRODUCTOS P, CLIENTES CL, TIPOCOMPROBANTE T, SUCURSAL S " & vbNewLine & _
                         " WHERE D.CODDEVOLUCION = DD.CODDEVOLUCION " & vbNewLine & _
                         " AND DD.CODPRODUCTO = P.CODPRODUCTO " & vbNewLine & _
                         " AND DD.COSTOPROMEDIO > 0 " & vbNewLine & _
                         " AND D.CODCLIENTE = CL.CODCLIENTE " & vbNewLine & _
                         " AND D.CODSUCURSAL = S.CODSUCURSAL " & vbNewLine & _
                         " AND D.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbNewLine & _
                         " AND D.CODEMPRESA = @EMPRESA " & vbNewLine & _
                         " AND CL.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND T.CODPLANCUENTA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTAMERCADERIA IS NOT NULL " & vbNewLine & _
                         " AND P.CUENTACOSTO IS NOT NULL " & vbNewLine & _
                         " AND (SELECT COUNT(M.CODDEVOLUCION) " & vbNewLine & _
                         " FROM MOVIFINANCIEROMOVI M WHERE M.CODDEVOLUCION = D.CODDEVOLUCION) = 0 " & vbNewLine & _
                         " AND D.FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY D.FECHADEVOLUCION, DD.CODPRODUCTO " & vbNewLine & _
                         " OPEN CURSORCOSTOPROMEDIOH " & vbNewLine & _
                         " FETCH NEXT FROM CURSORCOSTOPROMEDIOH INTO @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " /*TABLA3*/ " & vbNewLine & _
                         " IF @COSTOPROMEDIO > 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " INSERT @TABLA3(CODDEVOLUCION, FECHADEVOLUCION, CUENTAHABER, COSTOPROMEDIO) " & vbNewLine & _
                         " VALUES(@CODDEVOLUCION, @FECHADEVOLUCION, @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO) " & vbNewLine & _
                         " END " & vbNewLine & _
                         " FETCH NEXT FROM CURSORCOSTOPROMEDIOH INTO @CUENTACOSTOPROMEDIO, @COSTOPROMEDIO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORCOSTOPROMEDIOH " & vbNewLine & _
                         " DEALLOCATE CURSORCOSTOPROMEDIOH " & vbNewLine & _
                         " /*HABER COSTO PARTE 2*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIFINANCIERODETHABERCOSTO CURSOR  FOR " & vbNewLine & _
                         " SELECT MAX(CUENTAHABER) AS CUENTAHABER, " & vbNewLine & _
                         " SUM(ROUND((COSTOPROMEDIO),0)) AS  IMPORTEHABER " & vbNewLine & _
                         " FROM @TABLA3 " & vbNewLine & _
                         " WHERE COSTOPROMEDIO > 0 " & vbNewLine & _
                         " AND FECHADEVOLUCION = @FECHADEVOLUCION " & vbNewLine & _
                         " GROUP BY CUENTAHABER " & vbNewLine & _
                         " OPEN CURSORMOVIFINANCIERODETHABERCOSTO " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETHABERCOSTO INTO @CUENTAHABERVENTA, @IMPORTEHABER " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @COMENTARIOH = 'Devoluciones del ' + CONVERT(VARCHAR(10),@FECHADEVOLUCION,103) " & vbNewLine & _
                         " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbNewLine & _
                         " SET @ULTHABERCOSTO = @CODDETFINANCIERO " & vbNewLine & _
                         " SET @SUMAHABERCOSTO = @SUMAHABERCOSTO + @IMPORTEHABER " & vbNewLine & _
                         " /*MOVIFINANCIERO*/ " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbNewLine & _
                         " VALUES (@CODDETFINANCIERO, @CODFINANCIERO, @CUENTAHABERVENTA, @COMENTARIOH, 0, @IMPORTEHABER, 16) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIFINANCIERODETHABERCOSTO INTO @CUENTAHABERVENTA, @IMPORTEHABER " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIFINANCIERODETHABERCOSTO " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIFINANCIERODETHABERCOSTO " & vbNewLine & _
                         " IF @SUMADEBECOSTO > @SUMAHABERCOSTO " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @DIFERENCIACOSTO = @SUMADEBECOSTO - @SUMAHABERCOSTO " & vbNewLine & _
                         " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIACOSTO " & vbNewLine & _
                         " WHERE CODDETFINANCIERO = @ULTHABERCOSTO AND CODFINANCIERO = @CODFINANCIERO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " IF @SUMAHABERCOSTO > @SUMADEBECOSTO " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " SET @DIFERENCIACOSTO = @SUMAHABERCOSTO - @SUMADEBECOSTO " & vbNewLine & _
                         " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIACOSTO " & vbNewLine & _
                         " WHERE CODDETFINANCIERO = @ULTDEBECOSTO AND CODFINANCIERO = @CODFINANCIERO " & vbNewLine & _
                         " END " & vbNewLine & _
                         " /*MOVIFINANCIEROMOVI*/ " & vbNewLine & _
                         " DECLARE CURSORMOVIASIENTOMOVI CURSOR  FOR " & vbNewLine & _
                         " SELECT CODDEVOLUCION, CODFINANCIERO FROM @MOVI " & vbNewLine & _
                         " OPEN CURSORMOVIASIENTOMOVI " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIASIENTOMOVI INTO @CODDEV, @CODASI " & vbNewLine & _
                         " WHILE @@FETCH_STATUS = 0 " & vbNewLine & _
                         " BEGIN " & vbNewLine & _
                         " INSERT INTO MOVIFINANCIEROMOVI(CODDEVOLUCION, CODFINANCIERO) " & vbNewLine & _
                         " VALUES(@CODDEV, @CODASI) " & vbNewLine & _
                         " FETCH NEXT FROM CURSORMOVIASIENTOMOVI INTO @CODDEV, @CODASI " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORMOVIASIENTOMOVI " & vbNewLine & _
                         " DEALLOCATE CURSORMOVIASIENTOMOVI " & vbNewLine & _
                         " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbNewLine & _
                         " FETCH NEXT FROM CURSORDEVOLUCION  INTO @CODDEVOLUCION,@NUMDEVOLUCION,@CODSUCURSAL, @FECHADEVOLUCION, " & vbNewLine & _
                         " @CUENTAHABERVENTA, @CUENTADEBEVENTA,@CUENTAVENTA,@IMPORTEEXENTA,@IMPORTEGRAVADA,@IMPORTEIVA " & vbNewLine & _
                         " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbNewLine & _
                         " END " & vbNewLine & _
                         " CLOSE CURSORDEVOLUCION " & vbNewLine & _
                         " DEALLOCATE CURSORDEVOLUCION " & vbNewLine & _
                         " SELECT @CONTADOR AS CONTADOR "

            Try
                ' Reset so the Catch can tell whether BeginTransaction was reached: if Abrir or
                ' BeginTransaction throws, myTrans stays Nothing and no rollback is tried.
                myTrans = Nothing
                ' ser hands out the connection through Abrir and takes it back through Cerrar in
                ' the outer Finally.
                ser = New BD.ABD
                ' cnn holds an object before Abrir runs, so if Abrir throws, the Finally still
                ' passes Cerrar something other than Nothing.
                cnn = New SqlConnection
                ' The connection must come back open, since BeginTransaction needs an open
                ' connection.
                cnn = ser.Abrir()
                ' Everything the batch writes (headers, detail rows and MOVIFINANCIEROMOVI links)
                ' commits or rolls back as one unit. The UPDLOCK, HOLDLOCK read of
                ' MAX(CODFINANCIERO) keeps its lock until Commit or Rollback, so two runs of this
                ' batch cannot both start from the same next number. Rollback below uses the name
                ' given here.
                myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionDevolucion")
                ' cmd, cnn, dr, myTrans and ser are not declared in this method, so they are
                ' shared with the rest of the class; the command's connection, transaction and
                ' text are set afresh on every call.
                cmd.Connection = cnn
                ' SqlCommand refuses to execute on a connection with a pending local transaction
                ' unless Transaction points to that transaction.
                cmd.Transaction = myTrans
                ' Order inside each date pass matters. Every cursor picks returns with a
                ' COUNT(...) = 0 test on MOVIFINANCIEROMOVI, so links are collected in @MOVI and
                ' inserted only after the cost rows; inserting them earlier would hide the date's
                ' returns from the cost cursors. @MOVI, @TABLA2 and @TABLA3 are declared inside
                ' the loop, but a T-SQL declaration does not reset a table variable on later
                ' passes. @MOVI is therefore emptied with DELETE, and the cost tables are read
                ' back filtered by the current date. With a cost header, each return gets two
                ' links.
                cmd.CommandText = sql
                ' CommandTimeout is in seconds, so 300000 allows about 83 hours (300000 / 3600)
                ' before the client cancels. Running time grows with the number of dates, since
                ' each date opens several nested cursors.
                cmd.CommandTimeout = 300000
                ' ExecuteReader runs the whole batch; the result read below is the final SELECT
                ' @CONTADOR. Example line: PRECIOBRUTO 110, CANTIDADDEVUELTA 2, COTIZACION1 1,
                ' DESC 0, IVA 10, COHEFICIENTE 1.1, giving gross 220. The sales account is debited
                ' ROUND(220 / 1.1, 0) = 200 and IVA.CUENTADEBE ROUND(200 * 10 / 100, 0) = 20. An
                ' IVA 0 line of 50 with DESC 10 debits 45 unchanged. With one client account the
                ' credit is ROUND(220) + ROUND(45) = 265, matching 200 + 45 + 20.
                dr = cmd.ExecuteReader()
                Dim c As String
                c = ""
                Dim Cont As Long
                Try
                    ' Reads the single row of the final SELECT; if none came back, Read returns
                    ' False and the lookup on the next line throws.
                    dr.Read()
                    ' CONTADOR counts outer-loop passes, that is, distinct return dates posted,
                    ' not returns or entries. Header numbers advance per date: the sales header
                    ' takes @CODFINANCIERO, the first product with positive COSTOPROMEDIO opens a
                    ' cost header at +1, and the loop then adds 1. Starting at 101 with two dates
                    ' that both have costs gives 101, 102, 103, 104 and CONTADOR 2; a date without
                    ' costs uses one number.
                    Cont = dr("CONTADOR")
                Catch ex As Exception
                    ' Rethrows the original exception with its stack, so the outer Catch shows it
                    ' and rolls back.
                    Throw
                Finally
                    ' Runs on success and failure alike; the reader has to be closed before Commit
                    ' or Rollback can use the same connection.
                    dr.Close()
                End Try
                ' A count of 0 means the outer cursor found no date, so nothing was written, yet
                ' the empty transaction is still committed below.
                If Cont = 0 Then
                    c = " -Sin Datos."
                Else
                    ' Any nonzero count, even a single date, gives this text.
                    c = " -OK."
                End If
                ' Makes the MOVIFINANCIEROMOVI links permanent and releases the locks. Those links
                ' are what the COUNT(...) = 0 filters test, so returns committed here are skipped
                ' by later runs.
                myTrans.Commit()
                ' Reached only after Commit succeeds; if Commit throws, control moves to the Catch
                ' and an error text is returned instead.
                Return c
            Catch ex As Exception
                ' MsgBox is modal, so the rollback below runs only after the user closes the box;
                ' until then the transaction stays open with its locks, including the one on
                ' MOVIFINANCIERO.
                MsgBox(ex.ToString)
                ' Rollback can fail as well, for example when the server has already ended the
                ' transaction after a severe error. Only SqlException is handled here; other
                ' exception types leave the method once the outer Finally has run.
                Try
                    ' Skipped when the failure came before BeginTransaction. Rolling back by name
                    ' undoes every header, detail row and link the batch wrote, so a later run
                    ' picks the same returns up again.
                    If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionDevolucion")
                Catch ex2 As SqlClient.SqlException
                    ' After a failed rollback, a transaction that still holds its connection
                    ' returns the text ending in "!"; one whose connection is Nothing falls
                    ' through to the text without it.
                    If Not myTrans.Connection Is Nothing Then
                        Return "Ha ocurrido un error!"
                    End If
                Finally

                End Try
                ' Returned after a successful rollback, when no transaction had started, or after
                ' a failed rollback whose transaction lost its connection; the caller gets no
                ' count in any of these cases.
                Return "Ha ocurrido un error"
            Finally
                ' Runs on every path, including the Returns inside Try and Catch, so the
                ' connection reaches Cerrar after Commit or Rollback has finished.
                ser.Cerrar(cnn)
            End Try
        End With
    End Function
#End Region

End Class
