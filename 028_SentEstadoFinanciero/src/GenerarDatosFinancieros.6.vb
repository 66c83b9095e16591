Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros

    ''' <summary>
    ''' Posts stock transfers between branches as accounting entries. Each group is one month and
    ''' one parent branch of the destination. For each group it writes one header in MOVIFINANCIERO,
    ''' one link row per included transfer in MOVIFINANCIEROMOVI, and balanced debit and credit
    ''' lines in MOVIFINANCIERODET. The principal currency's selling quotes are read first and
    ''' pasted as literals into a single T-SQL batch. That batch runs inside one named transaction
    ''' over the class's shared connection, command and reader fields. A transfer that already has a
    ''' MOVIFINANCIEROMOVI row is skipped, so a rerun does not post it twice. The returned string
    ''' reports data, no data or an error.
    ''' </summary>
    Public Function Transferencias(ByVal codEmpresa As Int64, ByVal codUsuario As Int64, _
                                   ByVal candecimalesimporte As Int32, ByVal codMonedaPrincipal As Int64, _
                                   ByVal condiciones As String, ByVal FechaHasta As String) As String
        dt = New DataTable
        ' Quotes are fetched for today's date in the current culture's short format, not for
        ' FechaHasta, so every header this run writes carries today's rates. This call and the
        ' reads below sit outside the Try. An exception here, including an empty table when
        ' Rows(0) is read, reaches the caller without the message box or the error string.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString()).Tables("Table")
        ' Item returns an Object that is converted implicitly to the field's string; a DBNull in
        ' this column would make that conversion fail.
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' The quote arrives with '.' as thousands separator and ',' as decimal mark. SQL needs a
        ' '.' decimal point because the value is concatenated into the batch as a numeric literal.
        ' Order matters: '1.234,56' becomes '1234,56' and then '1234.56'; swapping the two Replace
        ' calls would yield '123456'.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second selling quote gets the same conversion and ends up in COTIZACION2 of each
        ' header, just as @COTIZACION1P ends up in COTIZACION1.
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' The batch's outer static cursor yields one row per month number and destination parent
        ' branch (CODSUCURSALPERTENECE), with the latest transfer date and that parent's branch
        ' number. A transfer qualifies when it belongs to @EMPRESA, every detail product has a
        ' CUENTAMERCADERIA, no MOVIFINANCIEROMOVI row points to it yet, and its origin branch
        ' description contains none of the excluded words. condiciones is pasted verbatim after an
        ' AND clause, so it must be empty or start with AND. Every 'FECHA' in it is rewritten to
        ' TR.FECHATRANSFERENCIA, including occurrences inside longer names.
        sql = ""
        ' Per outer row the batch writes a header dated from DBO.FNULTIMODIAMES as day/month/year
        ' text; a result of 30 for month 4 gives '30/4/' plus the year. The inner cursor then
        ' repeats the outer filters, restricted to that month, that parent branch and the year of
        ' @FECHAHASTA, and each hit goes into @TABLA and MOVIFINANCIEROMOVI. A table variable is
        ' scoped to the whole batch, not the loop, so the DELETE is what empties @TABLA between
        ' groups. The first header number is MAX+1 read under UPDLOCK, HOLDLOCK, which blocks
        ' concurrent runs until this transaction ends.
        sql = " DECLARE @CODTRANSFERENCIA NUMERIC(18),@NUMTRANSFERENCIA VARCHAR(10),@CODMONEDA NUMERIC(18) " & vbCrLf &
                    " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " & vbCrLf &
                    " DECLARE @CODSUCURSALORIGEN NUMERIC(5), @CODSUCURSALDESTINO NUMERIC(5) " & vbCrLf &
                    " DECLARE @CODCOMPROBANTE NUMERIC(18), @FECHATRANSFERENCIA DATETIME " & vbCrLf &
                    " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " & vbCrLf &
                    " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " & vbCrLf &
                    " DECLARE @CENTROCOSTO NUMERIC(18) " & vbCrLf &
                    " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " & vbCrLf &
                    " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " & vbCrLf &
                    " DECLARE @CODFINANCIERO NUMERIC(18) " & vbCrLf &
                    " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100) " & vbCrLf &
                    " DECLARE @MONEDAPRINCIPAL NUMERIC(18) " & vbCrLf &
                    " DECLARE @NUMMOVIMIENTO NUMERIC(18) " & vbCrLf &
                    " DECLARE @CODSISTEMAS NUMERIC(18) " & vbCrLf &
                    " DECLARE @CODMODULO NUMERIC(18) " & vbCrLf &
                    " DECLARE @CODDETFINANCIERO NUMERIC(18) " & vbCrLf &
                    " DECLARE @CUENTA NUMERIC(18) " & vbCrLf &
                    " DECLARE @IMPORTE NUMERIC(18,5) " & vbCrLf &
                    " DECLARE @CONTADOR NUMERIC(18) " & vbCrLf &
                    " DECLARE @ORDEN INT, @MES INT, @ULTIMODIA INT, @FECHAMOVI VARCHAR(10), @NUMSUCURSALDESTINO VARCHAR(80) " & vbCrLf &
                    " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " & vbCrLf &
                    " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT " & vbCrLf &
                    " DECLARE @CUENTAPOLLOFAENADO NUMERIC(25), @CUENTAVENTAPOLLOFAENADO NUMERIC(25), @ANO INT " & vbCrLf &
                    " DECLARE @NUMSUCURSALORIGEN VARCHAR(20) " & vbCrLf &
                    " SET @CONTADOR = 0 " & vbCrLf &
                    " SET @EMPRESA =   " & codEmpresa & "  " & vbCrLf &
                    " SET @USUARIO =   " & codUsuario & "  " & vbCrLf &
                    " SET @MONEDAPRINCIPAL =  " & codMonedaPrincipal & "  " & vbCrLf &
                    " SET @COTIZACION1P =  " & cotizacion1 & "  " & vbCrLf &
                    " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf &
                    " SET @ANO = YEAR(CAST(@FECHAHASTA AS DATETIME)) " & vbCrLf &
                    " /*TRANSFERENCIA*/ " & vbCrLf &
                    " DECLARE CURSORTRANFERENCIA CURSOR STATIC FOR " & vbCrLf &
                    " SELECT SD.CODSUCURSALPERTENECE AS CODSUCURSALDESTINO, " & vbCrLf &
                    " CAST(MAX(TR.FECHATRANSFERENCIA) AS DATETIME) AS FECHATRANSFERENCIA, " & vbCrLf &
                    " MONTH(TR.FECHATRANSFERENCIA) AS MES, " & vbCrLf &
                    " RTRIM(MAX(PE.NUMSUCURSAL)) AS NUMSUCURSALDESTINO " & vbCrLf &
                    " FROM TRANFERENCIA TR " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN SUCURSAL SD ON TR.SUCURSALDESTINO = SD.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN SUCURSAL PE ON SD.CODSUCURSALPERTENECE = PE.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON PC.CODPOLLITO = PP.CODPRODUCTO " & vbCrLf &
                    " WHERE  TR.CODEMPRESA = @EMPRESA " & vbCrLf &
                    " AND (SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & vbCrLf &
                    " AND P.CUENTAMERCADERIA IS NULL) = 0 " & vbCrLf &
                    " AND (SELECT COUNT(M.CODTRANSFERENCIA) " & vbCrLf &
                    " FROM MOVIFINANCIEROMOVI M WHERE M.CODTRANSFERENCIA = TR.CODTRANSFERENCIA) = 0 " & vbCrLf &
                    " " & condiciones.Replace("FECHA", "TR.FECHATRANSFERENCIA") & " /*AND S.NUMSUCURSAL NOT LIKE '06%'*/ " & vbCrLf &
                    " " & vbCrLf &
                    " AND (S.DESSUCURSAL NOT like '%VARIAS%' and S.DESSUCURSAL NOT like '%FRIGORIFICO%' and S.DESSUCURSAL NOT like '%granja%' AND S.DESSUCURSAL NOT LIKE '%GRJA%') " & vbCrLf &
                    " " & vbCrLf &
                    " AND ((SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA  AND  P.CUENTAMERCADERIA = PP.CUENTAMERCADERIA ) = 0 " & vbCrLf &
                    " OR ( (SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA  AND  P.CUENTAMERCADERIA = PP.CUENTAMERCADERIA ) > 0 )) " & vbCrLf &
                    " GROUP BY MONTH(TR.FECHATRANSFERENCIA), SD.CODSUCURSALPERTENECE" & vbCrLf &
                    " ORDER BY FECHATRANSFERENCIA, NUMSUCURSALDESTINO " & vbCrLf &
                    " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf &
                    " SET @CUENTAPOLLOFAENADO = (SELECT MAX(CUENTAPOLLOFAENADO) FROM CONFIGURACION WHERE CODEMPRESA = @EMPRESA) " & vbCrLf &
                    " SET @CUENTAVENTAPOLLOFAENADO = (SELECT MAX(CUENTAVENTAPOLLOFAENADO) FROM CONFIGURACION WHERE CODEMPRESA = @EMPRESA) " & vbCrLf &
                    " OPEN CURSORTRANFERENCIA " & vbCrLf &
                    " FETCH NEXT FROM CURSORTRANFERENCIA INTO @CODSUCURSALDESTINO, @FECHATRANSFERENCIA, @MES, @NUMSUCURSALDESTINO " & vbCrLf &
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf &
                    " SET @ULTIMODIA = DBO.FNULTIMODIAMES(MONTH(@FECHATRANSFERENCIA),YEAR(@FECHATRANSFERENCIA)) " & vbCrLf &
                    " SET @FECHAMOVI = CONVERT(VARCHAR, @ULTIMODIA) + '/' + CONVERT(VARCHAR, MONTH(@FECHATRANSFERENCIA)) + '/' + CONVERT(VARCHAR, YEAR(@FECHATRANSFERENCIA)) " & vbCrLf &
                    " /*MOVIFINANCIERO*/ " & vbCrLf &
                    " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf &
                    " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf &
                    " VALUES(@CODFINANCIERO, @USUARIO,@EMPRESA, " & vbCrLf &
                    " GETDATE(),@MONEDAPRINCIPAL,@FECHAMOVI,@COTIZACION1P,@COTIZACION2P) " & vbCrLf &
                    " SET @SUMADEBE = 0 " & vbCrLf &
                    " SET @SUMAHABER = 0 " & vbCrLf &
                    " SET @DIFERENCIA = 0 " & vbCrLf &
                    " SET @CODDETFINANCIERO = 0 " & vbCrLf &
                    " SET @COMENTARIOD = 'Transferencias de ' + DATENAME(MONTH, @FECHATRANSFERENCIA) + ' al ' + @NUMSUCURSALDESTINO " & vbCrLf &
                    " SET @COMENTARIOH = 'Transferencias de ' + DATENAME(MONTH, @FECHATRANSFERENCIA) + ' al ' + @NUMSUCURSALDESTINO " & vbCrLf &
                    " DECLARE @TABLA TABLE (CODTRANSFERENCIA NUMERIC(18)) " & vbCrLf &
                    " DELETE FROM @TABLA " & vbCrLf &
                    " /*MOVIFINANCIEROMOVI*/ " & vbCrLf &
                    " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " & vbCrLf &
                    " SELECT DISTINCT TR.CODTRANSFERENCIA AS CODTRANSFERENCIA " & vbCrLf &
                    " FROM TRANFERENCIA TR " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN SUCURSAL SD ON TR.SUCURSALDESTINO = SD.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON PC.CODPOLLITO = PP.CODPRODUCTO " & vbCrLf &
                    " WHERE  TR.CODEMPRESA = @EMPRESA " & vbCrLf &
                    " AND (SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA " & vbCrLf &
                    " AND P.CUENTAMERCADERIA IS NULL) = 0 " & vbCrLf &
                    " AND (SELECT COUNT(M.CODTRANSFERENCIA) " & vbCrLf &
                    " FROM MOVIFINANCIEROMOVI M WHERE M.CODTRANSFERENCIA = TR.CODTRANSFERENCIA) = 0 " & vbCrLf &
                    " AND MONTH(TR.FECHATRANSFERENCIA) = @MES " & _
                    " AND YEAR(TR.FECHATRANSFERENCIA) = @ANO AND SD.CODSUCURSALPERTENECE = @CODSUCURSALDESTINO " & vbCrLf &
                    " " & condiciones.Replace("FECHA", "TR.FECHATRANSFERENCIA") & " /*AND S.NUMSUCURSAL NOT LIKE '06%'*/ " & vbCrLf &
                    " AND (S.DESSUCURSAL NOT like '%VARIAS%' and S.DESSUCURSAL NOT like '%FRIGORIFICO%' and S.DESSUCURSAL NOT like '%granja%' AND S.DESSUCURSAL NOT LIKE '%GRJA%') " & vbCrLf &
                    " AND ((SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA  AND  P.CUENTAMERCADERIA = PP.CUENTAMERCADERIA ) = 0 " & vbCrLf &
                    " OR ( (SELECT COUNT(TRD.CODPRODUCTO) FROM TRANSFERENCIASDETALLE TRD INNER JOIN PRODUCTOS P ON TRD.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " WHERE TRD.CODTRANSFERENCIA = TR.CODTRANSFERENCIA  AND  P.CUENTAMERCADERIA = PP.CUENTAMERCADERIA ) > 0 )) " & vbCrLf &
                    " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf &
                    " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODTRANSFERENCIA " & vbCrLf &
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " /*TABLA*/ " & vbCrLf &
                    " INSERT INTO @TABLA(CODTRANSFERENCIA) " & vbCrLf &
                    " VALUES(@CODTRANSFERENCIA) " & vbCrLf &
                    " /*MOVIFINANCIEROMOVI*/ " & vbCrLf &
                    " INSERT INTO MOVIFINANCIEROMOVI(CODTRANSFERENCIA, CODFINANCIERO) " & vbCrLf &
                    " VALUES(@CODTRANSFERENCIA, @CODFINANCIERO) " & vbCrLf &
                    " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODTRANSFERENCIA " & vbCrLf &
                    " END " & vbCrLf &
                    " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf &
                    " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf &
                    " /*Debe*/ " & vbCrLf &
                    " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf &
                    " /*Transferencias de Insumos y otros gastos*/ " & vbCrLf &
                    " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON PC.CODPOLLITO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON DTR.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND DTR.CODPRODUCTO <> PC.CODPOLLO " & vbCrLf &
                    " AND DTR.CODPRODUCTO <> PC.CODPOLLITO " & vbCrLf &
                    " AND PP.CUENTAMERCADERIA <> @CUENTAPOLLOFAENADO " & vbCrLf &
                    " GROUP BY P.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollos Faenados -  Sucursal <> '0301'*/ " & vbCrLf &
                    " SELECT 1 AS ORDEN, PP.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON DTR.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND PP.CUENTAMERCADERIA = @CUENTAPOLLOFAENADO " & vbCrLf &
                    " AND S.NUMSUCURSAL <> '0301' " & vbCrLf &
                    " GROUP BY PP.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollos Faenados a Suc de Venta*/ " & vbCrLf &
                    " SELECT 1 AS ORDEN, @CUENTAVENTAPOLLOFAENADO AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON DTR.CODPRODUCTO = PP.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND PP.CUENTAMERCADERIA = @CUENTAPOLLOFAENADO " & vbCrLf &
                    " AND S.NUMSUCURSAL = '0301' " & vbCrLf &
                    " GROUP BY MONTH(TR.FECHATRANSFERENCIA) " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollos vivos(Produccion Propia)*/ " & vbCrLf &
                    " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON DTR.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA AND DTR.CODPRODUCTO = PC.CODPOLLO " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " GROUP BY P.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollitos BB*/ " & vbCrLf &
                    " SELECT 1 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON DTR.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA AND DTR.CODPRODUCTO = PC.CODPOLLITO " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " GROUP BY P.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Haber*/ " & vbCrLf &
                    " /*Transferencias de Insumos y otros gastos*/ " & vbCrLf &
                    " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON DTR.CODPRODUCTO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS PP ON PC.CODPOLLITO = PP.CODPRODUCTO " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND DTR.CODPRODUCTO <> PC.CODPOLLO " & vbCrLf &
                    " AND DTR.CODPRODUCTO <> PC.CODPOLLITO " & vbCrLf &
                    " GROUP BY P.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollos vivos(Produccion Propia)*/ " & vbCrLf &
                    " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " ' del ' + RTRIM(SP.NUMSUCURSAL) AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON PC.CODPOLLITO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " INNER JOIN SUCURSAL SP ON S.CODSUCURSALPERTENECE = SP.CODSUCURSAL " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND DTR.CODPRODUCTO = PC.CODPOLLO " & vbCrLf &
                    " GROUP BY SP.NUMSUCURSAL, P.CUENTAMERCADERIA " & vbCrLf &
                    " UNION ALL " & vbCrLf &
                    " /*Pollitos BB*/ " & vbCrLf &
                    " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA, " & vbCrLf &
                    " SUM(DTR.COSTOPROMEDIO * DTR.CANTIDADTRANFERENCIA * TR.COTIZACION1) AS IMPORTE, " & vbCrLf &
                    " '' AS ORIGEN " & vbCrLf &
                    " FROM TRANSFERENCIASDETALLE DTR " & vbCrLf &
                    " INNER JOIN TRANFERENCIA TR ON  TR.CODTRANSFERENCIA = DTR.CODTRANSFERENCIA " & vbCrLf &
                    " INNER JOIN PRODUCCIONCONFIG PC ON TR.CODEMPRESA = PC.CODEMPRESA " & vbCrLf &
                    " INNER JOIN PRODUCTOS P ON PC.CODPOLLITO = P.CODPRODUCTO " & vbCrLf &
                    " INNER JOIN SUCURSAL S ON TR.CODSUCURSAL = S.CODSUCURSAL " & vbCrLf &
                    " WHERE DTR.CODTRANSFERENCIA IN(SELECT CODTRANSFERENCIA FROM @TABLA) " & vbCrLf &
                    " AND DTR.CODPRODUCTO = PC.CODPOLLITO " & vbCrLf &
                    " GROUP BY S.NUMSUCURSAL, P.CUENTAMERCADERIA " & vbCrLf &
                    vbCrLf &
                    " ORDER BY ORDEN " & vbCrLf &
                    " OPEN CURSORDETALLE " & vbCrLf &
                    " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSALORIGEN " & vbCrLf &
                    " WHILE @@FETCH_STATUS = 0 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " IF @ORDEN = 1 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " IF @IMPORTE > 0 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf &
                    " /*MoviAsientoDet Debe */ " & vbCrLf &
                    " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf &
                    " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0, 8) " & vbCrLf &
                    " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " & vbCrLf &
                    " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf &
                    " END " & vbCrLf &
                    " END " & vbCrLf &
                    " ELSE " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " IF @IMPORTE > 0 " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf &
                    " /*MoviAsientoDet Haber */ " & vbCrLf &
                    " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf &
                    " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH + @NUMSUCURSALORIGEN,0, ROUND(@IMPORTE,0), 8) " & vbCrLf &
                    " SET @ULTIMALINEAHABER = @CODDETFINANCIERO " & vbCrLf &
                    " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf &
                    " END " & vbCrLf &
                    " END " & vbCrLf &
                    " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSALORIGEN " & vbCrLf &
                    " END " & vbCrLf &
                    " CLOSE CURSORDETALLE " & vbCrLf &
                    " DEALLOCATE CURSORDETALLE " & vbCrLf &
                    " IF @SUMADEBE > @SUMAHABER " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf &
                    " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf &
                    " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf &
                    " END " & vbCrLf &
                    " IF @SUMADEBE < @SUMAHABER " & vbCrLf &
                    " BEGIN " & vbCrLf &
                    " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf &
                    " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf &
                    " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf &
                    " END " & vbCrLf &
                    " SET @SUMADEBE = 0 " & vbCrLf &
                    " SET @SUMAHABER = 0 " & vbCrLf &
                    " SET @DIFERENCIA = 0 " & vbCrLf &
                    " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf &
                    " FETCH NEXT FROM CURSORTRANFERENCIA INTO @CODSUCURSALDESTINO, @FECHATRANSFERENCIA, @MES, @NUMSUCURSALDESTINO " & vbCrLf &
                    " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf &
                    " END " & vbCrLf &
                    " CLOSE CURSORTRANFERENCIA " & vbCrLf &
                    " DEALLOCATE CURSORTRANFERENCIA " & vbCrLf &
                    " SELECT @CONTADOR AS CONTADOR "

        ' Everything from here to the commit shares one transaction, so an exception below leads
        ' to a rollback of every header, detail line and link row the batch wrote.
        Try
            ' Reset first so the Catch can tell whether a transaction was begun in this call;
            ' otherwise a transaction object left in this field by an earlier call could be rolled
            ' back.
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlConnection
            ' Abrir supplies the connection actually used, and BeginTransaction requires it to be
            ' open already; the same object is handed to Cerrar in the Finally.
            cnn = ser.Abrir
            ' Read-committed isolation with a named transaction; the same name is passed to
            ' Rollback below, so both strings must stay identical.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionTransferencias")
            cmd.Connection = cnn
            ' SqlClient refuses to execute a command on a connection with a pending local
            ' transaction unless the command's Transaction is set to it, so both assignments are
            ' needed.
            cmd.Transaction = myTrans
            ' The detail cursor values each line as COSTOPROMEDIO times CANTIDADTRANFERENCIA times
            ' the transfer's COTIZACION1, summed per account. Debits (ORDEN 1): items other than
            ' CODPOLLO, CODPOLLITO and @CUENTAPOLLOFAENADO go to the CODPOLLITO product's account.
            ' @CUENTAPOLLOFAENADO items go to their own account, or to @CUENTAVENTAPOLLOFAENADO
            ' when the origin branch number is '0301'. CODPOLLO and CODPOLLITO items go to their
            ' own accounts. Credits (ORDEN 2): every item other than CODPOLLO and CODPOLLITO goes
            ' to its own account; those two go to the CODPOLLITO product's account, and CODPOLLO
            ' rows add ' del ' plus the origin's parent branch number to the comment.
            cmd.CommandText = sql
            ' cmd is a field reused across calls; clearing prevents a leftover or duplicate
            ' @FECHAHASTA parameter from an earlier execution.
            cmd.Parameters.Clear()
            ' The only real parameter: the batch casts it to DATETIME to derive @ANO, so it must
            ' be a date string the server can parse under its date settings. Nothing becomes an
            ' empty string; every other value, quotes and codes included, is concatenated into the
            ' text instead.
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(FechaHasta, ""))
            ' CommandTimeout is measured in seconds, so this lets the batch run about 83 hours
            ' before the client gives up.
            cmd.CommandTimeout = 300000
            ' The detail cursor is ordered by ORDEN, so debit lines are written before credit
            ' lines. A line is written only for a positive amount, rounded to whole units, and
            ' line numbers restart at 1 for each header. The rounding gap is then added to the
            ' last line on the smaller side: debits of 100 and 201 against one credit of 300 leave
            ' a gap of 1, so that credit becomes 301. Each group then advances @CODFINANCIERO by
            ' one. The batch's only result set is the final SELECT of @CONTADOR.
            dr = cmd.ExecuteReader
            Dim retorno As String = ""
            Dim contador As Int64
            ' This inner Try only guarantees the reader is closed before the outer block commits
            ' or rolls back; errors pass through unchanged.
            Try
                dr.Read()
                ' @CONTADOR counts outer cursor rows, that is, headers written, not transfers or
                ' lines. The result of Read is not checked, so a missing row makes Item throw and
                ' sends control to the outer Catch.
                contador = dr.Item("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                ' The reader must be closed before the connection can run anything else, here the
                ' Commit or the Rollback.
                dr.Close()
            End Try
            ' Zero means no month and branch group qualified, so nothing was inserted; the empty
            ' transaction is still committed.
            If contador = 0 Then
                retorno = " -Sin Datos."
            Else
                retorno = " -OK."
            End If
            ' Commit makes headers, lines and link rows permanent together and releases the locks
            ' taken on MOVIFINANCIERO.
            myTrans.Commit()
            Return retorno
        Catch ex As Exception
            ' The full exception text, stack trace included, is shown in a modal box before the
            ' rollback, so the call blocks until the user dismisses it.
            MsgBox(ex.ToString)
            Try
                ' Rollback is attempted only when BeginTransaction succeeded; if opening the
                ' connection failed, myTrans is still Nothing.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionTransferencias")
            Catch ex1 As SqlException
                ' A SqlException from Rollback is swallowed, and the caller receives the same
                ' error text whether or not Connection is still set. Exception types other than
                ' SqlException raised by Rollback leave the method.
                If myTrans.Connection IsNot Nothing Then
                    Return "Ha ocurrido un error al iniciar la integración. Verifique los parametros!"
                End If
            Finally

            End Try
            ' Returned after a completed rollback or a swallowed SqlException; no exception is
            ' rethrown, so callers can tell failure only from the wording of the string.
            Return "Ha ocurrido un error al iniciar la integración. Verifique los parametros!"
        Finally
            ' Runs on every path, including after the Return statements above, so Cerrar receives
            ' cnn whether the batch committed, rolled back or threw.
            ser.Cerrar(cnn)
        End Try
    End Function
End Class
