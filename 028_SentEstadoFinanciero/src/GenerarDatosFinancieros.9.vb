Imports System.Data.SqlClient

Partial Public Class GenerarDatosFinancieros

 
    ''' <summary>
    ''' Posts retention payment rows (PAGORETENCION) that are not yet linked into the financial
    ''' ledger, as one balanced movement per branch and month, and returns a status string. It first
    ''' reads today's sale exchange rates for the main currency and rewrites them as SQL numeric
    ''' literals. It then builds a single T-SQL batch that inserts MOVIFINANCIERO headers, links
    ''' each retention in MOVIFINANCIEROMOVI and writes rounded debit and credit lines into
    ''' MOVIFINANCIERODET. The batch runs in one named transaction on a connection from BD.ABD,
    ''' using the class fields cmd, dr, dt, sql, cnn, ser and myTrans, and only the count it selects
    ''' is read back. On failure it shows a message box, rolls back and returns an error text
    ''' instead of throwing.
    ''' </summary>
    Public Function Retenciones(ByVal codEmpresa As Long, ByVal codUsuario As Long, candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, ByVal condiciones As String, _
                           ByVal fechaHasta As String) As String
        ' Receives the CONTADOR value selected at the end of the batch, i.e. how many movements
        ' were created, not a ledger code.
        Dim codFinanciero As Long

        dt = New DataTable()
        ' Rates are read for today's date, not fechaHasta, and only row 0 of the "Table" result is
        ' used; these lines run before the Try, so a missing rate row raises an exception to the
        ' caller.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        ' The rate arrives as text with '.' grouping and ',' decimals; dropping the dots and
        ' turning the comma into a dot gives a literal SQL accepts for SET @COTIZACION1P, e.g.
        ' "1.234,56" becomes "1234.56".
        cotizacion1 = dt.Rows(0)("Cotizacion1venta")
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")

        ' Same conversion for the second sale rate, stored in every header as COTIZACION2.
        cotizacion2 = dt.Rows(0)("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' The batch's outer static cursor yields one row per branch and month of PAGORETENCION
        ' rows that match condiciones (FECHA rewritten to PR.FECHAEMISION) and have no
        ' MOVIFINANCIEROMOVI link yet, with FECHARETEN as the latest emission date in the group.
        ' @CODFINANCIERO starts at MAX+1 read under UPDLOCK, HOLDLOCK, which keeps that range
        ' locked until commit so a concurrent run cannot take the same numbers. It then grows by
        ' one per branch-month, and @CONTADOR counts the same rows.
        sql = ""
        ' For each branch-month the batch inserts a header dated on the month's last day as a
        ' d/m/yyyy string. It records the distinct retention codes of that month, year and branch
        ' in @TABLA and in MOVIFINANCIEROMOVI, which keeps them out of later runs. It then writes
        ' debit lines per voucher-type account and a credit line on the TIPORETENCION priority-1
        ' account, each summing IMPORTE * COTIZACION1 over ESTADO = 0 rows, rounded to whole units
        ' and skipped unless positive. A T-SQL DECLARE is scoped to the batch, so DELETE FROM
        ' @TABLA clears the previous iteration's codes.
        sql = " DECLARE @CODRETENCION NUMERIC(18),@NUMRETENCION VARCHAR(10),@CODMONEDA NUMERIC(18) " + vbCrLf _
            + " DECLARE @CODSUCURSAL NUMERIC(5),@CODUSUARIO NUMERIC(5),@CODEMPRESA NUMERIC(5) " + vbCrLf _
            + " DECLARE @CODCOMPROBANTE NUMERIC(18), @FECHARETEN DATETIME " + vbCrLf _
            + " DECLARE @COTIZACION1 NUMERIC(18,5), @COTIZACION2 NUMERIC(18,5) " + vbCrLf _
            + " DECLARE @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5),@CODMONEDAP NUMERIC(18) " + vbCrLf _
            + " DECLARE @CENTROCOSTO NUMERIC(18) " + vbCrLf _
            + " DECLARE @EMPRESA NUMERIC(18),@USUARIO NUMERIC(18) " + vbCrLf _
            + " DECLARE @CANDECIMALES INTEGER, @CANDECIMALESIMPORTE INTEGER, @DECIMALES INTEGER " + vbCrLf _
            + " DECLARE @CODFINANCIERO NUMERIC(18) " + vbCrLf _
            + " DECLARE @COMENTARIOD VARCHAR(100),@COMENTARIOH VARCHAR(100) " + vbCrLf _
            + " DECLARE @MONEDAPRINCIPAL NUMERIC(18) " + vbCrLf _
            + " DECLARE @NUMMOVIMIENTO NUMERIC(18) " + vbCrLf _
            + " DECLARE @CODSISTEMAS NUMERIC(18) " + vbCrLf _
            + " DECLARE @CODMODULO NUMERIC(18) " + vbCrLf _
            + " DECLARE @CODDETFINANCIERO NUMERIC(18) " + vbCrLf _
            + " DECLARE @CUENTA NUMERIC(18) " + vbCrLf _
            + " DECLARE @IMPORTE NUMERIC(18,5) " + vbCrLf _
            + " DECLARE @CONTADOR NUMERIC(18) " + vbCrLf _
            + " DECLARE @ORDEN INT, @MES INT, @ULTIMODIA INT, @FECHAMOVI VARCHAR(10), @NUMSUCURSAL VARCHAR(80), @DESSUCURSAL VARCHAR(80) " + vbCrLf _
            + " DECLARE @SUMADEBE AS NUMERIC(18,5), @SUMAHABER AS NUMERIC(18,5), @DIFERENCIA AS NUMERIC(18,5) " + vbCrLf _
            + " DECLARE @ULTIMALINEADEBE INT, @ULTIMALINEAHABER INT, @ANO INT " + vbCrLf _
            + " SET @CONTADOR = 0 " + vbCrLf _
            + " SET @EMPRESA =   " & codEmpresa & "  " + vbCrLf _
            + " SET @USUARIO =   " & codUsuario & "  " + vbCrLf _
            + " SET @CENTROCOSTO = (SELECT CODCENTRO FROM CENTROCOSTO WHERE PRIORIDAD = 1)     " + vbCrLf _
            + " SET @MONEDAPRINCIPAL =  " & codMonedaPrincipal & "  " + vbCrLf _
            + " SET @COTIZACION1P =  " & cotizacion1 & "  " + vbCrLf _
            + " SET @COTIZACION2P =  " & cotizacion2 & " " + vbCrLf _
            + " SET @ANO = YEAR(CAST(@FECHAHASTA AS DATETIME)) " + vbCrLf _
            + " DECLARE CURSORRETENCION CURSOR STATIC FOR " + vbCrLf _
            + " SELECT S.CODSUCURSAL AS CODSUCURSAL, " + vbCrLf _
            + " CAST(MAX(PR.FECHAEMISION) AS DATETIME) AS FECHARETEN, " + vbCrLf _
            + " MONTH(PR.FECHAEMISION) AS MES, " + vbCrLf _
            + " RTRIM(MAX(S.NUMSUCURSAL)) AS NUMSUCURSAL, RTRIM(MAX(S.DESSUCURSAL)) AS DESSUCURSAL " + vbCrLf _
            + " FROM PAGORETENCION PR   " + vbCrLf _
            + " INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " + vbCrLf _
            + " INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE " + vbCrLf _
            + " WHERE  PR.CODEMPRESA = @EMPRESA " + vbCrLf _
            + " " & condiciones.Replace("FECHA", "PR.FECHAEMISION") _
            & " AND ISNULL((SELECT (M.CODRETENCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODRETENCION = (PR.CODRETEN)),0) = 0 " + vbCrLf _
            + " GROUP BY MONTH(PR.FECHAEMISION), S.CODSUCURSAL " + vbCrLf _
            + " ORDER BY FECHARETEN, NUMSUCURSAL " + vbCrLf _
            + "  " + vbCrLf _
            + " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) + 1 FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " + vbCrLf _
            + " OPEN CURSORRETENCION " + vbCrLf _
            + " FETCH NEXT FROM CURSORRETENCION INTO @CODSUCURSAL, @FECHARETEN, @MES, @NUMSUCURSAL, @DESSUCURSAL " + vbCrLf _
            + " WHILE @@FETCH_STATUS = 0 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " SET @CONTADOR = @CONTADOR + 1 " + vbCrLf _
            + " SET @ULTIMODIA = DBO.FNULTIMODIAMES(MONTH(@FECHARETEN),YEAR(@FECHARETEN)) " + vbCrLf _
            + " SET @FECHAMOVI = CONVERT(VARCHAR, @ULTIMODIA) + '/' + CONVERT(VARCHAR, MONTH(@FECHARETEN)) + '/' + CONVERT(VARCHAR, YEAR(@FECHARETEN)) " + vbCrLf _
            + "  " + vbCrLf _
            + " /*MOVIFINANCIERO*/ " + vbCrLf _
            + " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " + vbCrLf _
            + " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " + vbCrLf _
            + " VALUES(@CODFINANCIERO,@USUARIO,@EMPRESA, " + vbCrLf _
            + " GETDATE(),@MONEDAPRINCIPAL,@FECHAMOVI,@COTIZACION1P,@COTIZACION2P) " + vbCrLf _
            + " SET @SUMADEBE = 0 " + vbCrLf _
            + " SET @SUMAHABER = 0 " + vbCrLf _
            + " SET @DIFERENCIA = 0 " + vbCrLf _
            + " SET @CODDETFINANCIERO = 0 " + vbCrLf _
            + " SET @COMENTARIOD = 'Retenciones de ' + DATENAME(MONTH, @FECHARETEN) + ' - ' + @DESSUCURSAL " + vbCrLf _
            + " SET @COMENTARIOH = 'Retenciones de ' + DATENAME(MONTH, @FECHARETEN) + ' - ' + @DESSUCURSAL  " + vbCrLf _
            + " DECLARE @TABLA TABLE (CODRETENCION NUMERIC(18)) " + vbCrLf _
            + " DELETE FROM @TABLA " + vbCrLf _
            + " /*MOVIFINANCIEROMOVI*/ " + vbCrLf _
            + "  " + vbCrLf _
            + " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR STATIC FOR " + vbCrLf _
            + " SELECT DISTINCT PR.CODRETEN AS CODRETENCION " + vbCrLf _
            + " FROM PAGORETENCION PR   " + vbCrLf _
            + " INNER JOIN SUCURSAL S ON PR.CODSUCURSAL = S.CODSUCURSAL " + vbCrLf _
            + " INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE " + vbCrLf _
            + " WHERE  PR.CODEMPRESA = @EMPRESA " + vbCrLf _
            + " " & condiciones.Replace("FECHA", "PR.FECHAEMISION") _
            & " AND ISNULL((SELECT (M.CODRETENCION) FROM MOVIFINANCIEROMOVI M WHERE M.CODRETENCION = (PR.CODRETEN)),0) = 0 " + vbCrLf _
            + " AND MONTH(PR.FECHAEMISION) = @MES " _
            + " AND YEAR(PR.FECHAEMISION) = YEAR(@FECHARETEN) AND S.CODSUCURSAL = @CODSUCURSAL " + vbCrLf _
            + "  " + vbCrLf _
            + " OPEN CURSORMOVIFINANCIEROMOVI " + vbCrLf _
            + " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODRETENCION " + vbCrLf _
            + " WHILE @@FETCH_STATUS = 0 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " /*TABLA*/ " + vbCrLf _
            + " INSERT INTO @TABLA(CODRETENCION) " + vbCrLf _
            + " VALUES(@CODRETENCION) " + vbCrLf _
            + " /*MOVIFINANCIEROMOVI*/ " + vbCrLf _
            + " INSERT INTO MOVIFINANCIEROMOVI(CODRETENCION, CODFINANCIERO) " + vbCrLf _
            + " VALUES(@CODRETENCION, @CODFINANCIERO) " + vbCrLf _
            + " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODRETENCION " + vbCrLf _
            + " END " + vbCrLf _
            + " CLOSE CURSORMOVIFINANCIEROMOVI " + vbCrLf _
            + " DEALLOCATE CURSORMOVIFINANCIEROMOVI " + vbCrLf _
            + " /*Debe*/ " + vbCrLf _
            + " DECLARE CURSORDETALLE CURSOR STATIC FOR " + vbCrLf _
            + " /* DEBE...  */ " + vbCrLf _
            + " SELECT 1 AS ORDEN, TC.CODPLANCUENTA AS CUENTA, " + vbCrLf _
            + " SUM(PR.IMPORTE * PR.COTIZACION1) AS IMPORTE, " + vbCrLf _
            + " RTRIM(MAX(S.NUMSUCURSAL)) AS NUMSUCURSAL " + vbCrLf _
            + " FROM PAGORETENCION PR  " + vbCrLf _
            + " INNER JOIN SUCURSAL S ON  PR.CODSUCURSAL = S.CODSUCURSAL " + vbCrLf _
            + " INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE " + vbCrLf _
            + " WHERE PR.CODEMPRESA = @EMPRESA " + vbCrLf _
            + " " & condiciones.Replace("FECHA", "PR.FECHAEMISION") _
            & " AND TC.CODPLANCUENTA IS NOT NULL " + vbCrLf _
            + " AND PR.CODRETEN IN(SELECT CODRETENCION FROM @TABLA) " + vbCrLf _
            + " AND PR.ESTADO = 0 " + vbCrLf _
            + " GROUP BY S.CODSUCURSAL, TC.CODPLANCUENTA " + vbCrLf _
            + " UNION ALL " + vbCrLf _
            + " /*HABER ...*/ " + vbCrLf _
            + " SELECT 2 AS ORDEN, (SELECT CODPLANCUENTA FROM TIPORETENCION WHERE PRIORIDAD = 1) AS CUENTA, " + vbCrLf _
            + " SUM(PR.IMPORTE * PR.COTIZACION1) AS IMPORTE, " + vbCrLf _
            + " RTRIM(MAX(S.NUMSUCURSAL)) AS NUMSUCURSAL " + vbCrLf _
            + " FROM PAGORETENCION PR  " + vbCrLf _
            + " INNER JOIN SUCURSAL S ON  PR.CODSUCURSAL = S.CODSUCURSAL " + vbCrLf _
            + " INNER JOIN TIPOCOMPROBANTE TC ON PR.CODCOMPROBANTE = TC.CODCOMPROBANTE " + vbCrLf _
            + " WHERE PR.CODEMPRESA = @EMPRESA " + vbCrLf _
            + " " & condiciones.Replace("FECHA", "PR.FECHAEMISION") _
            & " AND TC.CODPLANCUENTA IS NOT NULL " + vbCrLf _
            + " AND PR.CODRETEN IN(SELECT CODRETENCION FROM @TABLA) " + vbCrLf _
            + " AND PR.ESTADO = 0 " + vbCrLf _
            + " GROUP BY S.CODSUCURSAL, CODPLANCUENTA " + vbCrLf _
            + " ORDER BY ORDEN " + vbCrLf _
            + " OPEN CURSORDETALLE " + vbCrLf _
            + " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSAL " + vbCrLf _
            + " WHILE @@FETCH_STATUS = 0 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " IF @ORDEN = 1 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " IF @IMPORTE > 0 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " + vbCrLf _
            + " /*MoviAsientoDet Debe */ " + vbCrLf _
            + " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " + vbCrLf _
            + " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOD, ROUND(@IMPORTE,0), 0, 14) " + vbCrLf _
            + " SET @ULTIMALINEADEBE = @CODDETFINANCIERO " + vbCrLf _
            + " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " + vbCrLf _
            + " END " + vbCrLf _
            + " END " + vbCrLf _
            + " ELSE " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " IF @IMPORTE > 0 " + vbCrLf _
            + " BEGIN " + vbCrLf _
            + " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " + vbCrLf _
            + " /*MoviAsientoDet Haber */ " + vbCrLf _
            + " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " + vbCrLf _
            + " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIOH + @NUMSUCURSAL,0, ROUND(@IMPORTE,0), 14) " + vbCrLf _
            + " SET @ULTIMALINEAHABER = @CODDETFINANCIERO " + vbCrLf _
            + " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " + vbCrLf _
            + " END " + vbCrLf _
            + " END " + vbCrLf _
            + " FETCH NEXT FROM CURSORDETALLE INTO @ORDEN, @CUENTA, @IMPORTE, @NUMSUCURSAL " + vbCrLf _
            + " END " + vbCrLf _
            + " CLOSE CURSORDETALLE " + vbCrLf _
            + " DEALLOCATE CURSORDETALLE " + vbCrLf _
            + " IF @SUMADEBE > @SUMAHABER " & vbCrLf _
            + " BEGIN " & vbCrLf _
            + " SET @DIFERENCIA = @SUMADEBE  - @SUMAHABER " & vbCrLf _
            + " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf _
            + " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEAHABER " & vbCrLf _
            + " END " & vbCrLf _
            + " IF @SUMADEBE < @SUMAHABER " & vbCrLf _
            + " BEGIN " & vbCrLf _
            + " SET @DIFERENCIA = @SUMAHABER  - @SUMADEBE " & vbCrLf _
            + " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf _
            + " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @ULTIMALINEADEBE " & vbCrLf _
            + " END " & vbCrLf _
            + " SET @SUMADEBE = 0 " + vbCrLf _
            + " SET @SUMAHABER = 0 " + vbCrLf _
            + " SET @DIFERENCIA = 0 " + vbCrLf _
            + " SET @CODFINANCIERO = @CODFINANCIERO + 1 " + vbCrLf _
            + " FETCH NEXT FROM CURSORRETENCION INTO @CODSUCURSAL, @FECHARETEN, @MES, @NUMSUCURSAL, @DESSUCURSAL " + vbCrLf _
            + " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " + vbCrLf _
            + " END " + vbCrLf _
            + " CLOSE CURSORRETENCION " + vbCrLf _
            + " DEALLOCATE CURSORRETENCION " + vbCrLf _
            + " SELECT @CONTADOR AS CONTADOR "

        Try
            ' myTrans is a shared field; clearing it keeps the Catch from rolling back a
            ' transaction left by an earlier call when the failure happens before
            ' BeginTransaction.
            myTrans = Nothing
            ser = New BD.ABD
            cnn = New SqlConnection
            ' The SqlConnection just created is replaced by the one ser.Abrir returns, which the
            ' Finally hands to ser.Cerrar.
            cnn = ser.Abrir
            ' The same name is passed to Rollback below; all inserts and the locked numbering
            ' commit or roll back together.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "IntegracionRetencion")
            cmd.Connection = cnn
            cmd.Transaction = myTrans
            ' Rounding can leave the totals unequal, so the batch adds the gap to the last line of
            ' the smaller side, e.g. debits 100.4 and 200.4 post as 100 and 200 (300) while a
            ' credit of 300.8 posts as 301, so the last debit line becomes 201.
            cmd.CommandText = sql
            cmd.CommandTimeout = 300000
            ' cmd is shared across calls, so clearing removes parameters left by earlier commands
            ' before @FECHAHASTA is added again.
            cmd.Parameters.Clear()
            ' The batch uses it only in SET @ANO = YEAR(CAST(@FECHAHASTA AS DATETIME)), so it must
            ' be text SQL Server can cast to a date.
            cmd.Parameters.AddWithValue("@FECHAHASTA", fechaHasta)
            ' The INSERTs and UPDATEs return no result sets, so the first result read is the final
            ' SELECT @CONTADOR row.
            dr = cmd.ExecuteReader
            Dim regCargados As String = ""
            Try
                ' Read moves to that single row; the inner Finally closes the reader even on
                ' failure, since SqlClient will not commit or roll back on a connection with an
                ' open reader.
                dr.Read()
                codFinanciero = dr("CONTADOR")
            Catch s As Exception
                Throw
            Finally
                dr.Close()
            End Try

            ' Zero means the outer cursor found no branch-month to post, so no rows were inserted;
            ' the transaction is still committed.
            If codFinanciero = 0 Then
                regCargados = " -Sin Datos."
            Else
                regCargados = " -OK "
            End If

            myTrans.Commit()
            Return (regCargados)

        Catch t As Exception
            MsgBox(t.ToString)
            Try
                ' Skipped when the failure came before BeginTransaction.
                If Not myTrans Is Nothing Then myTrans.Rollback("IntegracionRetencion")
            Catch ex As SqlException
                ' If the rollback itself fails while the transaction is still bound to a
                ' connection, the message with '!' is returned; otherwise execution falls through
                ' to the plain message.
                If Not myTrans.Connection Is Nothing Then
                    Return ("Ha ocurrido un error!")
                End If
            End Try
            Return ("Ha ocurrido un error")

        Finally
            ' Runs after the Return statements above as well, handing the connection back to
            ' ser.Cerrar.
            ser.Cerrar(cnn)

        End Try
    End Function

End Class
