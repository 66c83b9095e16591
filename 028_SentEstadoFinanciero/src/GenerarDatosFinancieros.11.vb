Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros

#Region "Produccion Graseria"
    ''' <summary>
    ''' Posts Graseria production as accounting entries. It reads today's sale rates for the main
    ''' currency, builds one T-SQL batch, and runs it inside a single transaction on the connection
    ''' returned by ser.Abrir. The batch groups unposted production sub-records by branch and month.
    ''' For each group it writes one MOVIFINANCIERO header with balanced MOVIFINANCIERODET debit and
    ''' credit lines, then links each posted record in MOVIFINANCIEROMOVI so later runs skip it. The
    ''' batch returns how many headers it wrote, which becomes " -OK" or " -Sin Datos."; on any
    ''' failure the transaction is rolled back and an error text is returned.
    ''' </summary>
    Public Function ProduccionGraseria(ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String, ByVal FechaHasta As String) As String
        Dim resultado As String = ""
        Dim contador As Long

        dt = New DataTable
        ' The rates are taken for the current date, not for FechaHasta, and they go into every
        ' header the batch creates. Only the first row is read, so an empty result throws here,
        ' before the Try below, and the exception reaches the caller.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' The rate arrives with dots as thousands separators and a comma as the decimal mark, and
        ' it is concatenated straight into the SQL. For example, "1.234,56" becomes "1234,56"
        ' after this line and "1234.56" after the next, which T-SQL reads as a numeric literal.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' In the batch below, a production sub-record is eligible only if it has no
        ' MOVIFINANCIEROMOVI link yet and none of its ingredient products lacks a
        ' CUENTAMERCADERIA. Every "FECHA" in condiciones is rewritten to M.FECHAPRODSUB before
        ' being appended to the WHERE clauses. @ANO is the year of @FECHAHASTA, and all month
        ' matching is done within that year.
        sql = ""
        ' The first CODFINANCIERO is MAX+1, read under UPDLOCK and HOLDLOCK so the range stays
        ' reserved until commit; it is then incremented once per branch-month group. The debit
        ' account is the highest CUENTAMERCADERIA among products whose family number is '9'. Each
        ' group gets one debit line for the whole month's CANTIDAD*COSTO*COTIZACION1 and one
        ' credit line per merchandise account. Amounts are rounded to whole units, and any
        ' rounding gap goes onto the last line of the smaller side: debit 1000 against credits 998
        ' adds 2 to the last credit line.
        sql = " DECLARE @CODPRODUCCION NUMERIC(18),@NUMPRODUCCION VARCHAR(10),@CODMONEDA NUMERIC(18)" &
              " DECLARE @CODSUCURSAL NUMERIC(9), @CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5)" &
              " DECLARE @FECHAPRODUCCION DATETIME, @NUMSUCURSAL VARCHAR(10)" &
              " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5)" &
              " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18)" &
              " DECLARE @CENTROCOSTO NUMERIC(18)" &
              " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18)" &
              " DECLARE @CODFINANCIERO NUMERIC(18)" &
              " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100)" &
              " DECLARE @MONEDAPRINCIPAL NUMERIC(18)" &
              " DECLARE @NUMMOVIMIENTO NUMERIC(18)" &
              " DECLARE @CODSISTEMAS NUMERIC(18)" &
              " DECLARE @CODMODULO NUMERIC(18)" &
              " DECLARE @CODDETFINANCIERO NUMERIC(18)" &
              " DECLARE @CUENTA NUMERIC(18)" &
              " DECLARE @IMPORTE NUMERIC(18,5)" &
              " DECLARE @CONTADOR NUMERIC(18)" &
              " DECLARE @ORDEN INT, @MES INT" &
              " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5)" &
              " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT" &
              " DECLARE @CUENTAGRASERIA NUMERIC(25), @CUENTAVENTAGRASERIA NUMERIC(25), @ANO AS INT" &
              " SET @CONTADOR = 0" &
              " SET @EMPRESA = " & codEmpresa & " " &
              " SET @USUARIO = " & codUsuario & " " &
              " SET @MONEDAPRINCIPAL = " & codMonedaPrincipal & " " &
              " SET @COTIZACION1P = " & cotizacion1 & " " &
              " SET @COTIZACION2P = " & cotizacion2 & " " &
              " SET @ANO = YEAR(CAST(@FECHAHASTA AS DATETIME))" &
              " /*PRODUCCION GRASERIA*/" &
              " DECLARE CURSORPRODUCCION CURSOR STATIC FOR" &
              " SELECT M.CODSUCURSAL AS CODSUCURSAL," &
              " MAX(S.NUMSUCURSAL) AS NUMSUCURSAL," &
              " CAST(MAX(M.FECHAPRODSUB) AS DATETIME) AS FECHAPRODUCCION," &
              " MONTH(M.FECHAPRODSUB) AS MES" &
              " FROM PRODUCCIONMATADEROSUB M" &
              " INNER JOIN SUCURSAL S ON M.CODSUCURSAL = S.CODSUCURSAL" &
              " WHERE M.CODEMPRESA = @EMPRESA " & condiciones.Replace("FECHA", "M.FECHAPRODSUB") &
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADEROSUB)" &
              " FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADEROSUB = M.CODPRODUCCIONSUB) = 0" &
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROSUBINGRESO MI INNER JOIN PRODUCTOS P" &
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCIONSUB = M.CODPRODUCCIONSUB) = 0" &
              " GROUP BY MONTH(M.FECHAPRODSUB), M.CODSUCURSAL" &
              " ORDER BY FECHAPRODUCCION, NUMSUCURSAL" &
              " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK))" &
              " SET @CUENTAGRASERIA = (SELECT MAX(CUENTAMERCADERIA) FROM PRODUCTOS PRO WHERE (SELECT NUMFAMILIA FROM FAMILIA WHERE CODFAMILIA = PRO.CODFAMILIA )= '9' AND  CODEMPRESA = @EMPRESA)" &
              " SET @CUENTAVENTAGRASERIA = (SELECT MAX(CUENTAVENTA) FROM PRODUCTOS PRO WHERE (SELECT NUMFAMILIA FROM FAMILIA WHERE CODFAMILIA = PRO.CODFAMILIA )= '9' AND  CODEMPRESA = @EMPRESA)" &
              " OPEN CURSORPRODUCCION" &
              " FETCH NEXT FROM CURSORPRODUCCION INTO @CODSUCURSAL, @NUMSUCURSAL, @FECHAPRODUCCION, @MES" &
              " WHILE @@FETCH_STATUS = 0" &
              " BEGIN" &
              " /*MOVIFINANCIERO*/" &
              " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA," &
              " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2)" &
              " VALUES(@CODFINANCIERO, @USUARIO, @EMPRESA," &
              " GETDATE(), @MONEDAPRINCIPAL, @FECHAPRODUCCION, @COTIZACION1P, @COTIZACION2P)" &
              " SET @CONTADOR = @CONTADOR + 1" &
              " SET @SUMADEBE = 0" &
              " SET @SUMAHABER = 0" &
              " SET @DIFERENCIA = 0" &
              " SET @CODDETFINANCIERO = 0" &
              " SET @COMENTARIOD = 'Producción Grasería de ' + DATENAME(MONTH, @FECHAPRODUCCION)" &
              " SET @COMENTARIOH = 'Producción Grasería de ' + DATENAME(MONTH, @FECHAPRODUCCION)" &
              " /*Debe*/" &
              " DECLARE CURSORDETALLE CURSOR STATIC FOR" &
              " SELECT 1 AS ORDEN, @CUENTAGRASERIA AS CUENTA," &
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1)" &
              " FROM PRODUCCIONMATADEROSUBINGRESO MII" &
              " INNER JOIN PRODUCCIONMATADEROSUB MM ON MII.CODPRODUCCIONSUB = MM.CODPRODUCCIONSUB" &
              " WHERE MONTH(MM.FECHAPRODSUB) = @MES AND YEAR(MM.FECHAPRODSUB) = @ANO" &
              " AND MM.CODSUCURSAL = M.CODSUCURSAL" &
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADEROSUB) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADEROSUB = MM.CODPRODUCCIONSUB) = 0" &
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROSUBINGRESO MI INNER JOIN PRODUCTOS P" &
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCIONSUB = MM.CODPRODUCCIONSUB) = 0 ),0) AS IMPORTE" &
              " FROM PRODUCCIONMATADEROSUBINGRESO MI" &
              " INNER JOIN PRODUCCIONMATADEROSUB M ON MI.CODPRODUCCIONSUB = M.CODPRODUCCIONSUB" &
              " WHERE MONTH(M.FECHAPRODSUB) = @MES AND YEAR(M.FECHAPRODSUB) = @ANO" &
              " AND M.CODSUCURSAL = @CODSUCURSAL" &
              " GROUP BY MONTH(M.FECHAPRODSUB), M.CODSUCURSAL" &
              " UNION ALL" &
              " /*Haber*/" &
              " SELECT 2 AS ORDEN, P.CUENTAMERCADERIA AS CUENTA," &
              " ISNULL((SELECT SUM(MII.CANTIDAD * MII.COSTO * MM.COTIZACION1)" &
              " FROM PRODUCCIONMATADEROSUBINGRESO MII" &
              " INNER JOIN PRODUCCIONMATADEROSUB MM ON MII.CODPRODUCCIONSUB = MM.CODPRODUCCIONSUB" &
              " INNER JOIN PRODUCTOS PP ON MII.CODPRODUCTO = PP.CODPRODUCTO" &
              " WHERE MONTH(MM.FECHAPRODSUB) = @MES AND YEAR(MM.FECHAPRODSUB) = @ANO" &
              " AND MM.CODSUCURSAL = M.CODSUCURSAL" &
              " AND PP.CUENTAMERCADERIA = P.CUENTAMERCADERIA" &
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADEROSUB) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADEROSUB = MM.CODPRODUCCIONSUB) = 0" &
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROSUBINGRESO MI INNER JOIN PRODUCTOS P" &
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCIONSUB = MM.CODPRODUCCIONSUB) = 0 ),0)  AS IMPORTE" &
              " FROM PRODUCCIONMATADEROSUBINGRESO MI" &
              " INNER JOIN PRODUCCIONMATADEROSUB M ON MI.CODPRODUCCIONSUB = M.CODPRODUCCIONSUB" &
              " INNER JOIN PRODUCTOS P ON MI.CODPRODUCTO = P.CODPRODUCTO" &
              " WHERE MONTH(M.FECHAPRODSUB) = @MES AND YEAR(M.FECHAPRODSUB) = @ANO" &
              " AND M.CODSUCURSAL = @CODSUCURSAL" &
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADEROSUB) FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADEROSUB = M.CODPRODUCCIONSUB) = 0" &
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROSUBINGRESO MI INNER JOIN PRODUCTOS P" &
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCIONSUB = M.CODPRODUCCIONSUB) = 0" &
              " GROUP BY MONTH(M.FECHAPRODSUB), M.CODSUCURSAL, P.CUENTAMERCADERIA" &
              " ORDER BY ORDEN, CUENTA" &
              " OPEN CURSORDETALLE" &
              " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE" &
              " WHILE @@FETCH_STATUS = 0" &
              " BEGIN" &
              " IF @ORDEN = 1" &
              " BEGIN" &
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1" &
              " /*MoviAsientoDet Debe */" &
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV)" &
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0 , 7)" &
              " SET @ULTIMALINEADEBE = @CODDETFINANCIERO" &
              " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0)" &
              " END" &
              " ELSE" &
              " BEGIN" &
              " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1" &
              " /*MoviAsientoDet Haber */" &
              " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER , TIPOMOV)" &
              " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH,0, ROUND(@IMPORTE,0), 7)" &
              " SET @ULTIMALINEAHABER = @CODDETFINANCIERO" &
              " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0)" &
              " END" &
              " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE" &
              " END" &
              " CLOSE CURSORDETALLE" &
              " DEALLOCATE CURSORDETALLE" &
              " IF @SUMADEBE > @SUMAHABER" &
              " BEGIN" &
              " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER" &
              " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA" &
              " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER" &
              " END" &
              " IF @SUMADEBE < @SUMAHABER" &
              " BEGIN" &
              " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE" &
              " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA" &
              " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE" &
              " END" &
              " SET @SUMADEBE = 0" &
              " SET @SUMAHABER = 0" &
              " SET @DIFERENCIA = 0" &
              " /*MOVIFINANCIEROMOVI*/" &
              " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR" &
              " SELECT M.CODPRODUCCIONSUB AS CODPRODUCCION" &
              " FROM PRODUCCIONMATADEROSUB M" &
              " INNER JOIN SUCURSAL S ON M.CODSUCURSAL = S.CODSUCURSAL" &
              " WHERE M.CODEMPRESA = @EMPRESA" &
              " AND MONTH(M.FECHAPRODSUB) = @MES AND YEAR(M.FECHAPRODSUB) = @ANO" &
              " AND M.CODSUCURSAL = @CODSUCURSAL " & condiciones.Replace("FECHA", "M.FECHAPRODSUB") &
              " AND (SELECT COUNT(MO.CODPRODUCCIONMATADEROSUB)" &
              " FROM MOVIFINANCIEROMOVI MO WHERE MO.CODPRODUCCIONMATADEROSUB = M.CODPRODUCCIONSUB) = 0" &
              " AND (SELECT COUNT(MI.CODPRODUCTO) FROM PRODUCCIONMATADEROSUBINGRESO MI INNER JOIN PRODUCTOS P" &
              " ON MI.CODPRODUCTO = P.CODPRODUCTO WHERE P.CUENTAMERCADERIA IS NULL AND MI.CODPRODUCCIONSUB = M.CODPRODUCCIONSUB) = 0" &
              " ORDER BY FECHAPRODSUB, NUMSUCURSAL" &
              " OPEN CURSORMOVIFINANCIEROMOVI" &
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODPRODUCCION" &
              " WHILE @@FETCH_STATUS = 0" &
              " BEGIN" &
              " INSERT INTO MOVIFINANCIEROMOVI(CODPRODUCCIONMATADEROSUB, CODFINANCIERO)" &
              " VALUES(@CODPRODUCCION, @CODFINANCIERO)" &
              " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODPRODUCCION" &
              " END" &
              " CLOSE CURSORMOVIFINANCIEROMOVI" &
              " DEALLOCATE CURSORMOVIFINANCIEROMOVI" &
              " SET @CODFINANCIERO = @CODFINANCIERO + 1" &
              " FETCH NEXT FROM CURSORPRODUCCION INTO @CODSUCURSAL, @NUMSUCURSAL, @FECHAPRODUCCION, @MES" &
              " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1" &
              " END" &
              " CLOSE CURSORPRODUCCION" &
              " DEALLOCATE CURSORPRODUCCION" &
              " SELECT @CONTADOR AS CONTADOR "

        Try
            myTrans = Nothing
            ' ser and cnn are class-level fields; ser must stay assigned because the Finally block
            ' closes cnn through it.
            ser = New BD.ABD
            cnn = New SqlConnection
            cnn = ser.Abrir
            'comienzo la transaccion
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionProduccionGraseria")
            ' SqlClient refuses to run a command on a connection with a pending local transaction
            ' unless the command's Transaction is that transaction, so both are set before
            ' execution.
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            cmd.CommandText = sql
            ' cmd is a shared field, so parameters left by an earlier call are cleared before
            ' @FECHAHASTA is added.
            cmd.Parameters.Clear()
            ' A Nothing date is replaced by an empty string so that the parameter always carries a
            ' value.
            cmd.Parameters.AddWithValue("@FECHAHASTA", If(FechaHasta, ""))
            ' CommandTimeout is in seconds; the batch runs nested cursors per branch-month group
            ' and can be slow.
            cmd.CommandTimeout = 300000
            ' The DECLARE, SET, FETCH and INSERT statements return no result sets, so the first
            ' result set the reader sees is the final SELECT @CONTADOR.
            dr = cmd.ExecuteReader()

            resultado = ""
            Try
                dr.Read()
                ' CONTADOR counts the MOVIFINANCIERO headers inserted, one per branch-month group
                ' fetched from the outer cursor.
                contador = dr("CONTADOR")

            Catch ex As Exception
                ' The rethrow sends the error to the outer Catch, which rolls back; the Finally
                ' still closes the reader first.
                Throw
            Finally
                ' The reader must be closed before Commit, because the connection cannot run
                ' another command while a reader is open on it.
                dr.Close()
            End Try

            ' Zero means no eligible production was found, so nothing was inserted, although the
            ' empty transaction is still committed.
            If contador = 0 Then
                resultado &= " -Sin Datos."
            Else
                resultado &= " -OK"

            End If
            ' Committing makes the headers, detail lines and MOVIFINANCIEROMOVI links permanent
            ' together, and releases the locks taken while reading MAX(CODFINANCIERO).
            myTrans.Commit()
            Return resultado
        Catch ex As Exception
            ' The full exception text is shown to the user before rollback, so this method is
            ' meant to run where a message box can be displayed.
            MsgBox(ex.ToString)
            Try
                ' The rollback uses the same name given in BeginTransaction, which undoes every
                ' insert and update made by the batch.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionProduccionGraseria")
            Catch ex2 As SqlException
                ' If the rollback itself fails while the transaction still has a connection, a
                ' distinct message ending in "!" is returned; otherwise execution falls through to
                ' the generic message.
                If myTrans.Connection IsNot Nothing Then
                    Return "Ha ocurrido un error!"
                End If
            Finally

            End Try
            Return "Ha ocurrido un error"
        Finally
            ' Clearing here leaves the shared cmd without stale parameters on every exit path,
            ' including the returns inside Try and Catch.
            If cmd IsNot Nothing Then cmd.Parameters.Clear()
            ' The connection is closed through ser on every path, after Commit or Rollback have
            ' already run.
            ser.Cerrar(cnn)

        End Try

    End Function
#End Region

End Class
