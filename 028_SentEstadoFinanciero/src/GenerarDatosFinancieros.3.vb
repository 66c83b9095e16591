Imports System.Data.SqlClient
Imports BD.ABD
Imports SentAuditoria.Auditoria

Partial Public Class GenerarDatosFinancieros

#Region "Integracion Movimiento Costos"

#Region "Cobros a clientes"

    ''' <summary>
    ''' Posts customer collections that are not yet in the financial ledger as journal entries, all
    ''' inside one SQL Server transaction, and reports whether any entry was created. The VB code
    ''' reads today's rates for the principal currency and builds a single T-SQL batch with those
    ''' values and the caller's date filter written into it. It then runs the batch and reads back
    ''' how many entries were written. The batch stages debit rows per cash account and credit rows
    ''' per customer account in table variables. For each collection date it writes one
    ''' MOVIFINANCIERO header with its MOVIFINANCIERODET lines and MOVIFINANCIEROMOVI links.
    ''' Failures during the database work return an error string instead of throwing.
    ''' </summary>
    Public Function CobrosAClientes(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String) As String

        ' Status text returned: " -OK." when at least one header was written, " -Sin Datos." when
        ' none was, or one of the two error messages from the Catch.
        Dim respuesta As String
        ' Number of ledger headers the batch created, read from its final CONTADOR column; zero
        ' means no collection matched.
        Dim nRegistros As Long

        dt = New DataTable
        ' Rates for the principal currency as of today; they are stamped on every header the batch
        ' inserts, whatever the collection date. Only the first row of the returned "Table" is
        ' read. With no rows, the index below throws, and because this runs before the Try, the
        ' exception reaches the caller.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables.Item("Table")
        cotizacion1 = CStr(dt.Rows(0)("Cotizacion1venta"))
        ' The rate arrives as text. Dropping '.' and then turning ',' into '.' makes a SQL numeric
        ' literal from a value formatted with '.' for thousands and ',' for decimals: "1.234,56"
        ' becomes "1234,56" and then "1234.56". The result is pasted into the batch as SET
        ' @COTIZACION1P.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' Same conversion for the second sale rate, which the batch stores as @COTIZACION2P.
        cotizacion2 = CStr(dt.Rows(0)("Cotizacion2venta"))
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' The batch only takes collections whose client and payment form both have a ledger
        ' account, whose voucher type has COBROS = 1, which belong to @CODEMPRESA and which have
        ' no MOVIFINANCIEROMOVI row yet. The batch writes that row for each collection it posts,
        ' which keeps a posted collection out of later runs. The debit query also requires every
        ' payment form recorded in CAJAFACTURASCREDITO for the collection to have a CUENTACAJA
        ' account. The caller's condiciones is appended as SQL with each FECHA replaced by
        ' CO.FECHACOBRO, so it must be empty or begin with a connective such as AND.
        sql = ""

        ' Debit stage: CURSORDEBE groups the selected rows per collection and payment form. It
        ' values forms with COTIZACION1 and the receipt with COTIZACION1MR, and caps each debit so
        ' the forms add up to the receipt. Example: receipt 1000 paid with cash 300 and cheque
        ' 1200; the cheque group (1200 ≥ 1000, form CHE, not the whole collection) gets 1000 − 300
        ' = 700, and cash keeps 300. A single form of 1100 is the whole collection and is capped
        ' at 1000. The debit account comes from CUENTACAJA for the cash register that took that
        ' form in.
        sql = " DECLARE @TABLA TABLE(ORDEN INT, IMPORTECOBRO NUMERIC(18,5), IMPORTERECIBO NUMERIC(18,5), " & _
              " COBROMENOSRECIBO NUMERIC(18,5), " & vbCrLf & _
              " RECIBOMENOSCOBRO NUMERIC(18,5), " & _
              " SUMATODO NUMERIC(18,5), " & _
              " SUMATODOSINCHEQUE NUMERIC(18,5), " & vbCrLf & _
              " SUMACHEQUE NUMERIC(18,5), " & _
              " CUENTAFORMA NUMERIC(25), " & _
              " CODCOBRANZA NUMERIC(18), " & _
              " NUMCOMPROBANTE CHAR(20), " & vbCrLf & _
              " FECHACOBRO DATETIME, " & _
              " CODSUCURSAL NUMERIC(9), " & _
              " NUMSUCURSAL CHAR(5), " & _
              " CUENTACONTABLE NUMERIC(25), CLIENTE VARCHAR(80)) " & vbCrLf & _
              " DECLARE @IMPORTECOBRO NUMERIC(18,5), @IMPORTERECIBO NUMERIC(18,5) , @COBROMENOSRECIBO NUMERIC(18,5), " & vbCrLf & _
              " @RECIBOMENOSCOBRO NUMERIC(18,5), @SUMATODO NUMERIC(18,5), @SUMATODOSINCHEQUE NUMERIC(18,5), " & vbCrLf & _
              " @SUMACHEQUE NUMERIC(18,5), @CUENTAFORMA NUMERIC(25), @CODCOBRANZA NUMERIC(18), @NUMCOMPROBANTE CHAR(20), " & vbCrLf & _
              " @FECHACOBRO DATETIME, @CODSUCURSAL NUMERIC(9), @NUMSUCURSAL CHAR(5), @CUENTACONTABLE NUMERIC(25), @NUMFORCOBRO CHAR(5) " & vbCrLf & _
              " DECLARE @TABLAPORFORMA TABLE(ORDEN INT, IMPORTECOBRO NUMERIC(18,5), IMPORTERECIBO NUMERIC(18,5), COBROMENOSRECIBO NUMERIC(18,5), " & vbCrLf & _
              " RECIBOMENOSCOBRO NUMERIC(18,5), SUMATODO NUMERIC(18,5), SUMATODOSINCHEQUE NUMERIC(18,5), " & vbCrLf & _
              " SUMACHEQUE NUMERIC(18,5), CUENTAFORMA NUMERIC(25), CODCOBRANZA NUMERIC(18), NUMCOMPROBANTE CHAR(20), " & vbCrLf & _
              " FECHACOBRO DATETIME, CODSUCURSAL NUMERIC(9), NUMSUCURSAL CHAR(5), CUENTACONTABLE NUMERIC(25), NUMFORCOBRO CHAR(5),CLIENTE VARCHAR(80)) " & vbCrLf & _
              " DECLARE @CODFINANCIERO NUMERIC(18), @NUMMOVIMIENTO NUMERIC(18), @CODSISTEMAS NUMERIC(9), @CODMODULO NUMERIC(9) " & vbCrLf & _
              " DECLARE @COMENTARIO VARCHAR(80), @CONTADOR NUMERIC(18), @CODDETFINANCIERO NUMERIC(9), @CODANTERIOR NUMERIC(18) " & vbCrLf & _
              " DECLARE @CODMONEDAP NUMERIC(9), @COTIZACION1P  NUMERIC(18,5), @COTIZACION2P  NUMERIC(18,5) " & vbCrLf & _
              " DEClARE @CODEMPRESA NUMERIC(9), @CODUSUARIO NUMERIC(9), @IMPORTE NUMERIC(18,5), @ORDEN INT, @CENTROCOSTO NUMERIC(9) " & vbCrLf & _
              " DECLARE @CLIENTE VARCHAR(80), @FECHAANTERIOR AS DATETIME, @SUCURSAL NUMERIC(9) " & vbCrLf & _
              " SET @CODEMPRESA =  " & codEmpresa & " " & vbCrLf & _
              " SET @CODUSUARIO =  " & codUsuario & " " & vbCrLf & _
              " SET @CODMONEDAP =  " & codMonedaPrincipal & " " & vbCrLf & _
              " SET @COTIZACION1P =  " & cotizacion1 & " " & vbCrLf & _
              " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf & _
              " SET @CONTADOR = 0 " & vbCrLf & _
              " SET @CODANTERIOR = 0 " & vbCrLf & _
              " DECLARE CURSORDEBE CURSOR STATIC FOR " & vbCrLf & _
              " SELECT  CASE WHEN SUM(CO.IMPORTECOBRO * CO.COTIZACION1) > MAX(CO.IMPORTERECIBO *  CO.COTIZACION1MR) " & vbCrLf & _
              " AND (SELECT SUM(IMPORTECOBRO * COTIZACION1) FROM COBRANZAS WHERE CODCOBRANZA = CO.CODCOBRANZA) =  SUM(CO.IMPORTECOBRO * CO.COTIZACION1) " & vbCrLf & _
              " THEN MAX(CO.IMPORTERECIBO * COTIZACION1MR) " & vbCrLf & _
              " WHEN SUM(CO.IMPORTECOBRO * CO.COTIZACION1) >= MAX(CO.IMPORTERECIBO  *  CO.COTIZACION1MR) " & vbCrLf & _
              " AND MAX(TC.NUMFORCOBRO) = 'CHE' " & vbCrLf & _
              " THEN  MAX(CO.IMPORTERECIBO  *  CO.COTIZACION1MR) - " & vbCrLf & _
              " ISNULL((SELECT SUM((B.IMPORTECOBRO  * B.COTIZACION1)) FROM COBRANZAS B " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TF ON B.CODFORCOBRO = TF.CODFORCOBRO " & vbCrLf & _
              " WHERE TF.NUMFORCOBRO <> 'CHE' AND B.CODCOBRANZA = CO.CODCOBRANZA ),0) " & vbCrLf & _
              " ELSE  SUM(CO.IMPORTECOBRO * CO.COTIZACION1) END AS IMPORTECOBRO, " & vbCrLf & _
              " MAX(CO.IMPORTERECIBO *  CO.COTIZACION1MR) AS IMPORTERECIBO, " & vbCrLf & _
              " SUM(CO.IMPORTECOBRO * CO.COTIZACION1) - MAX(CO.IMPORTERECIBO * CO.COTIZACION1MR) AS COBROMENOSRECIBO, " & vbCrLf & _
              " MAX(CO.IMPORTERECIBO * CO.COTIZACION1MR ) - SUM(CO.IMPORTECOBRO * CO.COTIZACION1) AS RECIBOMENOSCOBRO, " & vbCrLf & _
              " (SELECT SUM((B.IMPORTECOBRO * B.COTIZACION1)) FROM COBRANZAS B WHERE B.CODCOBRANZA = CO.CODCOBRANZA) AS SUMATODO, " & vbCrLf & _
              " ISNULL((SELECT SUM((B.IMPORTECOBRO  * B.COTIZACION1)) FROM COBRANZAS B " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TF ON B.CODFORCOBRO = TF.CODFORCOBRO " & vbCrLf & _
              " WHERE NUMFORCOBRO <> 'CHE' AND B.CODCOBRANZA = CO.CODCOBRANZA ),0) AS SUMATODOSINCHEQUE, " & vbCrLf & _
              " ISNULL((SELECT SUM((B.IMPORTECOBRO  * B.COTIZACION1)) FROM COBRANZAS B " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TF ON B.CODFORCOBRO = TF.CODFORCOBRO " & vbCrLf & _
              " WHERE NUMFORCOBRO = 'CHE' AND B.CODCOBRANZA = CO.CODCOBRANZA ),0) AS SUMACHEQUE, " & vbCrLf & _
              " MAX(C.CODPLANCUENTA) AS CUENTAFORMA, MAX(CO.CODCOBRANZA) AS CODCOBRANZA, " & vbCrLf & _
              " MAX(CO.NUMCOMPROBANTE) AS NUMCOMPROBANTE, CAST(MAX(CO.FECHACOBRO) AS DATETIME)  AS FECHACOBRO, " & vbCrLf & _
              " MAX(CO.CODSUCURSAL) AS CODSUCURSAL, MAX(RTRIM(SU.NUMSUCURSAL)) AS NUMSUCURSAL, " & vbCrLf & _
              " " & vbCrLf & _
              " (SELECT MAX(CC.CODPLANCUENTA) from CAJAFACTURASCREDITO FCC " & vbCrLf & _
              " INNER JOIN CAJAINGRESOS CI ON FCC.CODINGRESO = CI.CODINGRESO " & vbCrLf & _
              " INNER JOIN CAJA C ON C.NUMCAJA = CI.NUMCAJA " & vbCrLf & _
              " LEFT OUTER JOIN CUENTACAJA CC ON CC.NUMCAJA = CI.NUMCAJA AND CC.CODFORCOBRO = CO.CODFORCOBRO " & vbCrLf & _
              " where FCC.CODCOBRANZA = CO.CODCOBRANZA AND FCC.CODFORCOBRO=CO.CODFORCOBRO) AS CUENTACONTABLE, " & vbCrLf & _
              " " & vbCrLf & _
              " MAX(TC.NUMFORCOBRO) AS  NUNFORCOBRO, " & vbCrLf & _
              " RTRIM(MAX(C.APELLIDO)) + ' ' + RTRIM(MAX(C.NOMBRE)) AS CLIENTE " & vbCrLf & _
              " FROM COBRANZAS CO " & vbCrLf & _
              " INNER JOIN CLIENTES C ON CO.CODCLIENTE = C.CODCLIENTE " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TC ON CO.CODFORCOBRO = TC.CODFORCOBRO " & vbCrLf & _
              " INNER JOIN SUCURSAL SU ON CO.CODSUCURSAL =  SU.CODSUCURSAL " & vbCrLf & _
              " INNER JOIN TIPOCOMPROBANTE T ON CO.CODCOMPROBANTE =  T.CODCOMPROBANTE " & vbCrLf & _
              " WHERE C.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
              " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
              " AND CO.CODCOMPROBANTE IS NOT NULL " & vbCrLf & _
              " AND CO.NUMCOMPROBANTE IS NOT NULL " & vbCrLf & _
              " AND T.COBROS = 1 " & vbCrLf & _
              " AND CO.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
              " AND (SELECT COUNT(M.CODCOBRANZA) FROM MOVIFINANCIEROMOVI M WHERE M.CODCOBRANZA = CO.CODCOBRANZA) = 0 " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "CO.FECHACOBRO") & vbCrLf & _
              " and " & vbCrLf & _
              "(SELECT count(distinct fcc.codforcobro) from CAJAFACTURASCREDITO FCC  " & vbCrLf & _
              "INNER JOIN CAJAINGRESOS CI ON FCC.CODINGRESO = CI.CODINGRESO  " & vbCrLf & _
              "INNER JOIN CAJA C ON C.NUMCAJA = CI.NUMCAJA  " & vbCrLf & _
              "LEFT OUTER JOIN CUENTACAJA CC ON CC.NUMCAJA = CI.NUMCAJA AND CC.CODFORCOBRO = fcc.CODFORCOBRO  " & vbCrLf & _
              "where FCC.CODCOBRANZA = CO.CODCOBRANZA   " & vbCrLf & _
              "and cc.codplancuenta is not null)  " & vbCrLf & _
              "= " & vbCrLf & _
              "(SELECT count(distinct fcc.codforcobro) from CAJAFACTURASCREDITO FCC  " & vbCrLf & _
              "INNER JOIN CAJAINGRESOS CI ON FCC.CODINGRESO = CI.CODINGRESO  " & vbCrLf & _
              "INNER JOIN CAJA C ON C.NUMCAJA = CI.NUMCAJA  " & vbCrLf & _
              "LEFT OUTER JOIN CUENTACAJA CC ON CC.NUMCAJA = CI.NUMCAJA AND CC.CODFORCOBRO = fcc.CODFORCOBRO  " & vbCrLf & _
              "where FCC.CODCOBRANZA = CO.CODCOBRANZA ) " & vbCrLf & vbCrLf & _
              " GROUP BY CO.CODCOBRANZA, CO.CODFORCOBRO " & vbCrLf & _
              " ORDER BY CO.CODCOBRANZA, CO.CODFORCOBRO " & vbCrLf & _
              " OPEN CURSORDEBE " & vbCrLf & _
              " FETCH NEXT FROM CURSORDEBE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA, @NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @NUMFORCOBRO, @CLIENTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT @TABLAPORFORMA (ORDEN, IMPORTECOBRO, IMPORTERECIBO, COBROMENOSRECIBO, " & vbCrLf & _
              " RECIBOMENOSCOBRO, SUMATODO, SUMATODOSINCHEQUE, SUMACHEQUE, CUENTAFORMA, " & vbCrLf & _
              " CODCOBRANZA, NUMCOMPROBANTE, FECHACOBRO, CODSUCURSAL, NUMSUCURSAL, CUENTACONTABLE, NUMFORCOBRO, CLIENTE ) " & vbCrLf & _
              " VALUES(1, @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @NUMFORCOBRO, @CLIENTE) " & vbCrLf & _
              " FETCH NEXT FROM CURSORDEBE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @NUMFORCOBRO,@CLIENTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORDEBE " & vbCrLf & _
              " DEALLOCATE CURSORDEBE " & vbCrLf & _
              " /*Debe Detalle*/ " & vbCrLf & _
              " DECLARE DEBEDETALLE CURSOR STATIC FOR " & vbCrLf & _
              " SELECT SUM(IMPORTECOBRO), MAX(IMPORTERECIBO), MAX(COBROMENOSRECIBO), " & vbCrLf & _
              " MAX(RECIBOMENOSCOBRO), MAX(SUMATODO), MAX(SUMATODOSINCHEQUE), MAX(SUMACHEQUE), MAX(CUENTAFORMA), " & vbCrLf & _
              " MAX(CODCOBRANZA), MAX(NUMCOMPROBANTE), MAX(FECHACOBRO), MAX(CODSUCURSAL), MAX(NUMSUCURSAL), CUENTACONTABLE, " & vbCrLf & _
              " MAX(CLIENTE) " & vbCrLf & _
              " FROM @TABLAPORFORMA  WHERE ORDEN = 1 " & vbCrLf & _
              " GROUP BY CODCOBRANZA, CUENTACONTABLE " & vbCrLf & _
              " ORDER BY CODCOBRANZA, CUENTACONTABLE " & vbCrLf & _
              " OPEN DEBEDETALLE " & vbCrLf & _
              " FETCH NEXT FROM DEBEDETALLE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO,@SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT @TABLA (ORDEN, IMPORTECOBRO, IMPORTERECIBO, COBROMENOSRECIBO, " & vbCrLf & _
              " RECIBOMENOSCOBRO, SUMATODO, SUMATODOSINCHEQUE, SUMACHEQUE, CUENTAFORMA, " & vbCrLf & _
              " CODCOBRANZA, NUMCOMPROBANTE, FECHACOBRO, CODSUCURSAL, NUMSUCURSAL, CUENTACONTABLE, CLIENTE) " & vbCrLf & _
              " VALUES(1, @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE) " & vbCrLf & _
              " FETCH NEXT FROM DEBEDETALLE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE DEBEDETALLE " & vbCrLf & _
              " DEALLOCATE DEBEDETALLE " & vbCrLf & _
              " /*Haber*/ " & vbCrLf & _
              " DECLARE CURSORHABER CURSOR STATIC FOR " & vbCrLf & _
              " SELECT SUM(CO.IMPORTECOBRO * CO.COTIZACION1) AS IMPORTECOBRO, " & vbCrLf & _
              " MAX(CO.IMPORTERECIBO *  CO.COTIZACION1MR) AS IMPORTERECIBO, " & vbCrLf & _
              " SUM(CO.IMPORTECOBRO * CO.COTIZACION1) - MAX(CO.IMPORTERECIBO * CO.COTIZACION1MR) AS COBROMENOSRECIBO, " & vbCrLf & _
              " MAX(CO.IMPORTERECIBO * CO.COTIZACION1MR ) - SUM(CO.IMPORTECOBRO * CO.COTIZACION1) AS RECIBOMENOSCOBRO, " & vbCrLf & _
              " (SELECT SUM((B.IMPORTECOBRO * B.COTIZACION1)) FROM COBRANZAS B WHERE B.CODCOBRANZA = CO.CODCOBRANZA) AS SUMATODO, " & vbCrLf & _
              " ISNULL((SELECT SUM((B.IMPORTECOBRO  * B.COTIZACION1)) FROM COBRANZAS B " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TF ON B.CODFORCOBRO = TF.CODFORCOBRO " & vbCrLf & _
              " WHERE NUMFORCOBRO <> 'CHE' AND B.CODCOBRANZA = CO.CODCOBRANZA ),0) AS SUMATODOSINCHEQUE, " & vbCrLf & _
              " ISNULL((SELECT SUM((B.IMPORTECOBRO  * B.COTIZACION1)) FROM COBRANZAS B " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TF ON B.CODFORCOBRO = TF.CODFORCOBRO " & vbCrLf & _
              " WHERE NUMFORCOBRO = 'CHE' AND B.CODCOBRANZA = CO.CODCOBRANZA ),0) AS SUMACHEQUE, " & vbCrLf & _
              " MAX(C.CODPLANCUENTA) AS CUENTAFORMA, MAX(CO.CODCOBRANZA) AS CODCOBRANZA, " & vbCrLf & _
              " MAX(CO.NUMCOMPROBANTE) AS NUMCOMPROBANTE, CAST(MAX(CO.FECHACOBRO)  AS DATETIME) AS FECHACOBRO, " & vbCrLf & _
              " MAX(CO.CODSUCURSAL) AS CODSUCURSAL, MAX(RTRIM(SU.NUMSUCURSAL)) AS NUMSUCURSAL, " & vbCrLf & _
              " MAX(C.CODPLANCUENTA) AS CUENTACONTABLE, " & vbCrLf & _
              " RTRIM(MAX(C.APELLIDO)) + ' ' + RTRIM(MAX(C.NOMBRE)) AS CLIENTE " & vbCrLf & _
              " FROM COBRANZAS CO " & vbCrLf & _
              " INNER JOIN CLIENTES C ON CO.CODCLIENTE = C.CODCLIENTE " & vbCrLf & _
              " INNER JOIN TIPOFORMACOBRO TC ON CO.CODFORCOBRO = TC.CODFORCOBRO " & vbCrLf & _
              " INNER JOIN SUCURSAL SU ON CO.CODSUCURSAL =  SU.CODSUCURSAL " & vbCrLf & _
              " INNER JOIN TIPOCOMPROBANTE T ON CO.CODCOMPROBANTE = T.CODCOMPROBANTE " & vbCrLf & _
              " WHERE C.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
              " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
              " AND CO.CODCOMPROBANTE IS NOT NULL " & vbCrLf & _
              " AND CO.NUMCOMPROBANTE IS NOT NULL " & vbCrLf & _
              " AND T.COBROS = 1 " & vbCrLf & _
              " AND CO.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
              " AND (SELECT COUNT(M.CODCOBRANZA) FROM MOVIFINANCIEROMOVI M WHERE M.CODCOBRANZA = CO.CODCOBRANZA) = 0 " & vbCrLf & _
              " " & condiciones.Replace("FECHA", "CO.FECHACOBRO") & _
              " GROUP BY CO.CODCOBRANZA, CO.CODFORCOBRO " & vbCrLf & _
              " ORDER BY CODCOBRANZA, CO.CODFORCOBRO " & vbCrLf & _
              " OPEN CURSORHABER " & vbCrLf & _
              " FETCH NEXT FROM CURSORHABER INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO,@SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT @TABLAPORFORMA (ORDEN, IMPORTECOBRO, IMPORTERECIBO, COBROMENOSRECIBO, " & vbCrLf & _
              " RECIBOMENOSCOBRO, SUMATODO, SUMATODOSINCHEQUE, SUMACHEQUE, CUENTAFORMA, " & vbCrLf & _
              " CODCOBRANZA, NUMCOMPROBANTE, FECHACOBRO, CODSUCURSAL, NUMSUCURSAL, CUENTACONTABLE, CLIENTE) " & vbCrLf & _
              " VALUES(2, @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE) " & vbCrLf & _
              " FETCH NEXT FROM CURSORHABER INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORHABER " & vbCrLf & _
              " DEALLOCATE CURSORHABER " & vbCrLf & _
              " /* Haber Detalle */ " & vbCrLf & _
              " DECLARE HABERDETALLE CURSOR STATIC FOR " & vbCrLf & _
              " SELECT  CASE WHEN SUM(IMPORTECOBRO) > MAX(IMPORTERECIBO) " & vbCrLf & _
              " THEN MAX(IMPORTERECIBO) " & vbCrLf & _
              " WHEN SUM(IMPORTERECIBO) > MAX(IMPORTECOBRO) " & vbCrLf & _
              " THEN MAX(IMPORTERECIBO) -  (MAX(IMPORTERECIBO) - SUM(IMPORTECOBRO)) " & vbCrLf & _
              " ELSE MAX(IMPORTERECIBO) END AS IMPORTECOBRO, MAX(IMPORTERECIBO), MAX(COBROMENOSRECIBO), " & vbCrLf & _
              " MAX(RECIBOMENOSCOBRO), MAX(SUMATODO), MAX(SUMATODOSINCHEQUE), MAX(SUMACHEQUE), MAX(CUENTAFORMA), " & vbCrLf & _
              " MAX(CODCOBRANZA), MAX(NUMCOMPROBANTE), MAX(FECHACOBRO), MAX(CODSUCURSAL), MAX(NUMSUCURSAL), MAX(CUENTACONTABLE), MAX(CLIENTE) " & vbCrLf & _
              " FROM @TABLAPORFORMA  WHERE ORDEN = 2 GROUP BY CODCOBRANZA " & vbCrLf & _
              " OPEN HABERDETALLE " & vbCrLf & _
              " FETCH NEXT FROM HABERDETALLE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO,@SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE,@CLIENTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " INSERT @TABLA (ORDEN, IMPORTECOBRO, IMPORTERECIBO, COBROMENOSRECIBO, " & vbCrLf & _
              " RECIBOMENOSCOBRO, SUMATODO, SUMATODOSINCHEQUE, SUMACHEQUE, CUENTAFORMA, " & vbCrLf & _
              " CODCOBRANZA, NUMCOMPROBANTE, FECHACOBRO, CODSUCURSAL, NUMSUCURSAL, CUENTACONTABLE,CLIENTE  ) " & vbCrLf & _
              " VALUES(2,@IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE, @CLIENTE ) " & vbCrLf & _
              " FETCH NEXT FROM HABERDETALLE INTO @IMPORTECOBRO, @IMPORTERECIBO, @COBROMENOSRECIBO, " & vbCrLf & _
              " @RECIBOMENOSCOBRO, @SUMATODO, @SUMATODOSINCHEQUE, @SUMACHEQUE, @CUENTAFORMA, " & vbCrLf & _
              " @CODCOBRANZA,@NUMCOMPROBANTE, @FECHACOBRO, @CODSUCURSAL, @NUMSUCURSAL, @CUENTACONTABLE , @CLIENTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE HABERDETALLE " & vbCrLf & _
              " DEALLOCATE HABERDETALLE " & vbCrLf & _
              " /*MOVIFINANCIERO*/ " & vbCrLf & _
              " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
              " DECLARE CURSORMOVIFINANCIERO CURSOR STATIC FOR " & vbCrLf & _
              " SELECT MAX(ORDEN) AS ORDEN, SUM(ROUND(IMPORTECOBRO,0)) AS IMPORTEREAL, " & vbCrLf & _
              " MAX(CODCOBRANZA) AS CODCOBRANZA, MAX(NUMCOMPROBANTE) AS NUMCOMPROBANTE, " & vbCrLf & _
              " MAX(FECHACOBRO) AS FECHACOBRO, MAX(CODSUCURSAL) AS CODSUCURSAL, CUENTACONTABLE  AS CUENTACONTABLE, " & vbCrLf & _
              " MAX(CLIENTE) AS CLIENTE " & vbCrLf & _
              " FROM @TABLA WHERE ORDEN = 1 " & vbCrLf & _
              " GROUP BY FECHACOBRO, CUENTACONTABLE " & vbCrLf & _
              " UNION ALL " & vbCrLf & _
              " SELECT MAX(ORDEN) AS ORDEN, SUM(ROUND(IMPORTECOBRO,0)) AS IMPORTEREAL, " & vbCrLf & _
              " MAX(CODCOBRANZA) AS CODCOBRANZA, MAX(NUMCOMPROBANTE) AS MAXCOMPROBANTE, " & vbCrLf & _
              " MAX(FECHACOBRO) AS FECHACOBRO, MAX(CODSUCURSAL) AS CODSUCURSAL, CUENTACONTABLE AS CUENTACONTABLE, " & vbCrLf & _
              " MAX(CLIENTE) AS CLIENTE " & vbCrLf & _
              " FROM @TABLA WHERE ORDEN = 2 " & vbCrLf & _
              " GROUP BY FECHACOBRO, CUENTACONTABLE " & vbCrLf & _
              " ORDER BY FECHACOBRO, ORDEN, CUENTACONTABLE " & vbCrLf & _
              " OPEN CURSORMOVIFINANCIERO " & vbCrLf & _
              " SET @FECHAANTERIOR = '01/01/1900' " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @ORDEN, @IMPORTE, @CODCOBRANZA, @NUMCOMPROBANTE, " & vbCrLf & _
              " @FECHACOBRO, @CODSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " IF  @FECHAANTERIOR <> @FECHACOBRO " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
              " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
              " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
              " SET @COMENTARIO = SUBSTRING('Cobros del ' + CONVERT(VARCHAR(10), @FECHACOBRO,103),1,80) " & vbCrLf & _
              " SET @FECHAANTERIOR = @FECHACOBRO " & vbCrLf & _
              " /*MOVIFINANCIERO*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
              " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
              " VALUES(@CODFINANCIERO, @CODUSUARIO, @CODEMPRESA, " & vbCrLf & _
              " GETDATE(), @CODMONEDAP, @FECHACOBRO, @COTIZACION1P, @COTIZACION2P) " & vbCrLf & _
              " /*Movi Asiento Movi*/ " & vbCrLf & _
              " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " & vbCrLf & _
              " SELECT DISTINCT CODCOBRANZA AS CODCOBRANZA " & vbCrLf & _
              " FROM @TABLA " & vbCrLf & _
              " WHERE FECHACOBRO = @FECHACOBRO " & vbCrLf & _
              " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOBRANZA " & vbCrLf & _
              " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " /*MOVIFINANCIEROMOVI*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIEROMOVI(CODCOBRANZA, CODFINANCIERO) " & vbCrLf & _
              " VALUES (@CODCOBRANZA, @CODFINANCIERO) " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCOBRANZA " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
              " END " & vbCrLf & _
              " IF  @ORDEN = 1 " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MOVIFINANCIERODET*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTACONTABLE, @COMENTARIO, @IMPORTE, 0, 11) " & vbCrLf & _
              " END " & vbCrLf & _
              " ELSE " & vbCrLf & _
              " BEGIN " & vbCrLf & _
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
              " /*MOVIFINANCIERODET*/ " & vbCrLf & _
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTACONTABLE, @COMENTARIO, 0, @IMPORTE , 11) " & vbCrLf & _
              " END " & vbCrLf & _
              " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @ORDEN, @IMPORTE, @CODCOBRANZA, @NUMCOMPROBANTE, " & vbCrLf & _
              " @FECHACOBRO, @CODSUCURSAL, @CUENTACONTABLE, @CLIENTE " & vbCrLf & _
              " END " & vbCrLf & _
              " CLOSE CURSORMOVIFINANCIERO " & vbCrLf & _
              " DEALLOCATE CURSORMOVIFINANCIERO " & vbCrLf & _
              " SELECT @CONTADOR AS CONTADOR "

        Try
            ' Cleared first so the Catch can tell whether a transaction was begun before the
            ' failure.
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlClient.SqlConnection
            ' Abrir must hand back an open connection, since BeginTransaction is called on it
            ' next; Cerrar in the Finally closes it on every path.
            cnn = ser.Abrir
            ' Every insert in the batch runs under this named transaction. The batch reads the
            ' next CODFINANCIERO as MAX + 1 under UPDLOCK, HOLDLOCK, and those locks are held
            ' until the commit or rollback below. The same name is passed to Rollback.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionCobros")
            ' Both the connection and the transaction must be set, because SqlCommand refuses to
            ' run on a connection with a pending transaction unless the command is enlisted in it.
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            ' After the debit stage, DEBEDETALLE merges the debit rows of one collection that
            ' share a cash account. The credit stage takes the same collections per payment form
            ' at full converted value against the client's own account. HABERDETALLE then folds
            ' these into one credit per collection. When the forms exceed the receipt it credits
            ' the receipt (300 + 1200 against 1000 gives 1000). Otherwise it credits the forms'
            ' total (300 + 500 against 1000 has two rows, so summed receipts of 2000 exceed the
            ' largest form, giving 1000 − (1000 − 800) = 800).
            cmd.CommandText = sql
            ' The timeout is in seconds, so 300000 lets the batch run for more than three days.
            cmd.CommandTimeout = 300000

            ' Posting stage: debit and credit rows are regrouped per FECHACOBRO value and account,
            ' each row rounded to whole units before summing (700.4 and 300.6 give 700 + 301).
            ' They are ordered so each date's debits come before its credits. @FECHAANTERIOR
            ' starts at a sentinel, so the first row opens a header. Each new FECHACOBRO adds one
            ' to @CODFINANCIERO and @CONTADOR, restarts the line number, builds 'Cobros del ' plus
            ' the date as dd/mm/yyyy, inserts the header and links every collection of that date.
            ' Each row then becomes a debit line (ORDEN 1) or a credit line, with TIPOMOV 11.
            dr = cmd.ExecuteReader
            respuesta = ""
            Try
                ' The batch ends with SELECT @CONTADOR, the only result set it produces, so
                ' exactly one row is expected here.
                dr.Read()
                ' CONTADOR rises once per header created, that is, once per distinct collection
                ' date posted.
                nRegistros = CLng(dr("CONTADOR"))
            Catch ex As Exception
                ' Rethrown to the outer Catch, which rolls back; the Finally below still closes
                ' the reader first.
                Throw
            Finally
                ' The reader has to be closed before Commit, which runs on the same connection.
                dr.Close()
            End Try

            ' Zero means no collection passed the filters; nothing was inserted, but the empty
            ' transaction is still committed below.
            If nRegistros = 0 Then
                respuesta = " -Sin Datos."
            Else
                respuesta = " -OK."
            End If
            ' Commit makes the headers, lines and MOVIFINANCIEROMOVI links permanent together, and
            ' those links exclude these collections from the next run.
            myTrans.Commit()
            Return respuesta

        Catch ex As Exception

            ' Shows the full exception text, then tries to undo the batch's work.
            MsgBox(ex.ToString)
            Try
                ' Rolls back by the name given to BeginTransaction, discarding any headers, lines
                ' and links the batch had written.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionCobros")
            Catch ex2 As SqlException
                ' A SqlException from Rollback while the transaction still has a connection
                ' returns the message ending in '!'. Rollback exceptions of other types are not
                ' caught here and leave the method after the Finally runs.
                If Not myTrans.Connection Is Nothing Then
                    Return "Ha ocurrido un error!"
                End If
            End Try
            ' Reached when the rollback succeeded, when no transaction had been begun, or when a
            ' failed rollback left the transaction without a connection.
            Return "Ha ocurrido un error"

        Finally
            ' Runs on every path, including each Return above, so the connection opened by Abrir
            ' is always handed back to Cerrar.
            ser.Cerrar(cnn)
        End Try

    End Function
#End Region
#End Region

End Class
