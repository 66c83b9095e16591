Imports System.Data.SqlClient
Imports BD
Imports System.Net.Mail
Partial Public Class GenerarDatosFinancieros


    '-------------DEPÓSITOS---------------------------------------------------------------------------------
    Function Depositos(ByVal codEmpresa As Long, ByVal codUsuario As Long, _
                      ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, _
                       ByVal condiciones As String) As String
        ' Posts, in one transaction, a summary journal entry per credit date for credits not yet
        ' linked in MOVIFINANCIEROMOVI. It returns " -Depósitos OK." when at least one entry was
        ' written, " -Sin Datos." when none, or an error text after rolling back. The main
        ' currency's rates for today are embedded into a single T-SQL batch that does all the work
        ' on the server; this method only builds the batch, runs it, reads back the count and
        ' commits.
        dt = New DataTable
        ' Takes the main currency's rates for the current date. The returned table must have a
        ' first row, since an empty table makes Rows(0) throw before any connection is opened.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        ' The rate text is rewritten as a numeric literal that can be pasted into the SQL.
        ' Thousands dots are dropped first and the decimal comma then becomes a dot, so "1.234,50"
        ' becomes "1234,50" and then "1234.50". Doing the two replacements in the other order
        ' would give "1.234.50" and then "123450", deleting the decimal point too.
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        ' The second sale rate goes through the same two replacements. Both values are stored in
        ' COTIZACION1 and COTIZACION2 of every header row the batch inserts.
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")

        ' The caller's filter in condiciones is spliced into four WHERE clauses, after a predicate
        ' and before GROUP BY or OPEN, so it must be empty or begin with a connector such as AND.
        ' Every occurrence of FECHA in it becomes C.FECHA. Each query keeps only credits whose
        ' bank account and credit type both have a plan account and that have no row in
        ' MOVIFINANCIEROMOVI, so a credit already posted is never picked up again. A second run
        ' with no new credits yields a count of zero.
        sql = ""
        ' The batch walks a static cursor with one row per distinct credit FECHA, oldest first.
        ' Header numbers start from MAX(CODFINANCIERO), read with UPDLOCK and HOLDLOCK, and grow
        ' by one per date. That lock is kept until the transaction ends, so another run reading
        ' the same way waits instead of reusing the numbers. For each date the batch inserts the
        ' MOVIFINANCIERO header, writes detail lines numbered from 1, balances them, and then
        ' links every credit of that date to the header. @CONTADOR counts the headers and is the
        ' batch's only result set.
        sql = " DECLARE @CODCREDITO NUMERIC(18), @CUENTA NUMERIC(25), @FECHA DATETIME, " & vbCrLf & _
        " @IMPORTE NUMERIC(18,5), @NUMDEPOSITO NUMERIC(18), @TIPO NUMERIC " & vbCrLf & _
        " DECLARE @CODEMPRESA NUMERIC(9), @COLUMNA INT, @CODANTERIOR NUMERIC(18), @CODSUCURSAL NUMERIC(9), " & vbCrLf & _
        " @CODMONEDAP NUMERIC(9), @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5), " & vbCrLf & _
        " @CENTROCOSTO NUMERIC(9), @CODFINANCIERO NUMERIC(18), @NUMMOVIMIENTO NUMERIC(18), @CONTADOR NUMERIC(18), " & vbCrLf & _
        " @CODSISTEMAS NUMERIC(9), @CODMODULO NUMERIC(9), @CODUSUARIO NUMERIC(9), @CODDETFINANCIERO INT, @COMENTARIO VARCHAR(80) " & vbCrLf & _
        " DECLARE @SUMADEBE NUMERIC(18,5), @SUMAHABER NUMERIC(18,5), @DIFERENCIA NUMERIC(18,5), @FECHADEPOSITO DATETIME " & vbCrLf & _
        " SET @CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
        " SET @CODUSUARIO =  " & codUsuario & " " & vbCrLf & _
        " SET @CODMONEDAP =  " & codMonedaPrincipal & " " & vbCrLf & _
        " SET @COTIZACION1P =  " & cotizacion1 & " " & vbCrLf & _
        " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf & _
        " SET @CONTADOR = 0 " & vbCrLf & _
        " SET @CODANTERIOR = 0 " & vbCrLf & _
        " DECLARE CURSORMOVIFINANCIERO CURSOR STATIC FOR " & vbCrLf & _
        " SELECT CAST(C.FECHA AS DATETIME) AS ORDENFECHA, " & vbCrLf & _
        " CAST(CONVERT(VARCHAR(10),MAX(C.FECHA), 103) AS DATETIME) AS FECHA " & vbCrLf & _
        " FROM CREDITOS C " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON C.CODBANCO = CB.CODBANCO AND C.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPOCREDITO TC ON C.CODTIPOCREDITO = TC.CODTIPOCREDITO " & vbCrLf & _
        " WHERE CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND C.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
        " AND (SELECT COUNT(M.CODCREDITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODCREDITO = C.CODCREDITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "C.FECHA") & " GROUP BY C.FECHA " & vbCrLf & _
        " ORDER BY ORDENFECHA " & vbCrLf & _
        " OPEN CURSORMOVIFINANCIERO " & vbCrLf & _
        " /*MOVIFINANCIERO*/ " & vbCrLf & _
        " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @FECHADEPOSITO, @FECHA " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
        " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf & _
        " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
        " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
        " SET @COMENTARIO = 'Depósitos del ' + CONVERT(VARCHAR(10),@FECHADEPOSITO,103) " & vbCrLf & _
        " SET @SUMADEBE = 0 " & vbCrLf & _
        " SET @SUMAHABER = 0 " & vbCrLf & _
        " SET @DIFERENCIA = 0 " & vbCrLf & _
        " /*MOVIFINANCIERO*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERO(CODFINANCIERO, CODUSUARIO, CODEMPRESA, " & vbCrLf & _
        "  FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
        " VALUES(@CODFINANCIERO,  @CODUSUARIO, @CODEMPRESA, " & vbCrLf & _
        " GETDATE(), @CODMONEDAP, @FECHADEPOSITO, @COTIZACION1P, @COTIZACION2P) " & vbCrLf & _
        " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf & _
        " /*DEBE*/ " & vbCrLf & _
        " SELECT 0 AS TIPO, SUM((C.IMPORTE * C.COTIZACION1) + (C.EFECTIVO * C.COTIZACION1)) AS IMPORTE, " & vbCrLf & _
        " CB.CODPLANCUENTA AS CUENTADEBE " & vbCrLf & _
        " FROM CREDITOS C " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON C.CODBANCO = CB.CODBANCO AND C.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPOCREDITO TC ON C.CODTIPOCREDITO = TC.CODTIPOCREDITO " & vbCrLf & _
        " WHERE CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND C.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
        " AND CAST(C.FECHA AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODCREDITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODCREDITO = C.CODCREDITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "C.FECHA") & " GROUP BY CB.CODPLANCUENTA " & vbCrLf & _
        " UNION ALL /*Haber*/ " & vbCrLf & _
        " SELECT 1 AS TIPO, SUM((C.IMPORTE * C.COTIZACION1) + (C.EFECTIVO * C.COTIZACION1)) AS IMPORTE, " & vbCrLf & _
        " TC.CODPLANCUENTA AS CUENTAHABER " & vbCrLf & _
        " FROM CREDITOS C " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON C.CODBANCO = CB.CODBANCO AND C.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPOCREDITO TC ON C.CODTIPOCREDITO = TC.CODTIPOCREDITO " & vbCrLf & _
        " WHERE CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND C.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
        " AND CAST(C.FECHA AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODCREDITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODCREDITO = C.CODCREDITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "C.FECHA") & " GROUP BY TC.CODPLANCUENTA " & vbCrLf & _
        " ORDER BY TIPO " & vbCrLf & _
        " OPEN CURSORDETALLE " & vbCrLf & _
        " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @IMPORTE, @CUENTA " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " IF @TIPO = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
        " /*MOVIFINANCIERODET - Debe*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
        " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIO, ROUND(@IMPORTE,0), 0, 9) " & vbCrLf & _
        " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf & _
        " END " & vbCrLf & _
        " ELSE " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
        " /*MOVIFINANCIERODET - Haber*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
        " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIO, 0,  ROUND(@IMPORTE,0), 9) " & vbCrLf & _
        " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf & _
        " END " & vbCrLf & _
        " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @IMPORTE, @CUENTA " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORDETALLE " & vbCrLf & _
        " DEALLOCATE CURSORDETALLE " & vbCrLf & _
        " SET @DIFERENCIA = ABS(@SUMADEBE - @SUMAHABER) " & vbCrLf & _
        " IF @SUMADEBE > @SUMAHABER " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf & _
        " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @CODDETFINANCIERO " & vbCrLf & _
        " END " & vbCrLf & _
        " IF @SUMAHABER > @SUMADEBE " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf & _
        " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @CODDETFINANCIERO " & vbCrLf & _
        " END " & vbCrLf & _
        " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf & _
        " SELECT DISTINCT C.CODCREDITO AS CODCREDITO " & vbCrLf & _
        " FROM CREDITOS C " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON C.CODBANCO = CB.CODBANCO AND C.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPOCREDITO TC ON C.CODTIPOCREDITO = TC.CODTIPOCREDITO " & vbCrLf & _
        " WHERE CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TC.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND C.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
        " AND CAST(C.FECHA AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODCREDITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODCREDITO = C.CODCREDITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "C.FECHA") & " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCREDITO " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " INSERT INTO MOVIFINANCIEROMOVI(CODCREDITO, CODFINANCIERO) " & vbCrLf & _
        " VALUES(@CODCREDITO, @CODFINANCIERO) " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODCREDITO " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @FECHADEPOSITO, @FECHA " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORMOVIFINANCIERO " & vbCrLf & _
        " DEALLOCATE CURSORMOVIFINANCIERO " & vbCrLf & _
        " SELECT @CONTADOR AS CONTADOR "


        Try
            ' Cleared first so the Catch can tell whether a transaction was started before the
            ' failure; ser, cnn, cmd, dr and myTrans are class fields, not locals.
            myTrans = Nothing
            ' Abrir supplies the connection used for the whole run, replacing the SqlConnection
            ' created just before it.
            ser = New BD.ABD
            cnn = New SqlConnection
            cnn = ser.Abrir
            ' Everything the batch writes belongs to this transaction, so the headers, lines and
            ' links for all dates are committed or rolled back together. The name Depositos is the
            ' one passed to Rollback below.
            myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Depositos")
            cmd.Connection = cnn
            cmd.Transaction = myTrans

            ' For each date the detail cursor yields debit lines (TIPO 0), one per bank account
            ' plan account, then credit lines (TIPO 1), one per credit type plan account. Each
            ' line sums IMPORTE plus EFECTIVO times the credit's own COTIZACION1. Both sides sum
            ' the same credits, so only rounding to whole units can leave them unequal, and the
            ' gap is added to the last line written. Example: debit lines of 100.4 and 100.4 round
            ' to 200, and one credit line of 200.8 rounds to 201, so 1 is added to that last
            ' line's IMPORTEDEBE.
            cmd.CommandText = sql

            ' CommandTimeout is in seconds, so 1000 * 300 gives the batch 300000 seconds before
            ' the client gives up.
            cmd.CommandTimeout = 1000 * 300

            ' Runs the whole batch; the reader's only result is the single row holding CONTADOR.
            dr = cmd.ExecuteReader

            Dim contador As String
            Dim cont As Long
            contador = ""
            Try
                dr.Read()
                ' cont is the number of headers written, one per processed date. A failure here is
                ' rethrown to the outer Catch, which rolls the transaction back.
                cont = dr.Item("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                ' The reader must be closed before Commit, because the connection stays busy while
                ' a data reader is open on it.
                dr.Close()
            End Try
            ' Zero headers means no unposted credit matched; this still counts as success and is
            ' committed.
            If cont = 0 Then
                contador = " -Sin Datos."
            Else
                contador = " -Depósitos OK."
            End If

            ' Commits only after the count was read, so an error raised while reading it is never
            ' committed.
            myTrans.Commit()
            Return contador

        Catch ex As Exception
            ' On any failure the exception text is shown in a message box, and the named
            ' transaction is rolled back if one was started.
            MsgBox(ex.ToString)
            Try
                If Not myTrans Is Nothing Then myTrans.Rollback("Depositos")
            Catch ex2 As SqlException
                ' If Rollback itself throws a SqlException while the transaction still has a
                ' connection, the text ends with "!". Otherwise, once the rollback attempt ends,
                ' the text below is returned.
                If Not myTrans.Connection Is Nothing Then
                    Return "Ha ocurrido un error!"
                End If
            Finally

            End Try

            Return "Ha ocurrido un error "

        Finally
            ' Hands the connection back to ABD for closing on every exit, after either Commit or
            ' Rollback.
            ser.Cerrar(cnn)
        End Try

    End Function
    '-------------FIN DEPÓSITOS-----------------------------------------------------------------------------

    '-------------CHEQUES---------------------------------------------------------------------------------
    Function Cheques(ByVal codEmpresa As Long, ByVal codUsuario As Long, _
                      ByVal candecimalesimporte As Integer, ByVal codMonedaPrincipal As Long, _
                       ByVal condiciones As String) As String


        ' Does for DEBITOS rows with ANULADO = 0 what Depositos does for credits: it writes one
        ' balanced journal entry per FECHAVENCIMIENTO for rows not yet linked, with the same kinds
        ' of status text. Unlike Depositos, it uses a local SqlCommand and opens the connection
        ' and transaction before the Try and before reading the rates.
        Dim cmd As New SqlCommand
        ser = New BD.ABD
        cnn = New SqlConnection
        cnn = ser.Abrir
        ' Named Cheques; the Catch rolls back by this same name.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "Cheques")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        dt = New DataTable
        ' Same rate lookup and dot/comma rewriting as Depositos, so "1.234,50" ends up as 1234.50
        ' in @COTIZACION1P, and the same applies to @COTIZACION2P.
        dt = sentFuncion.Moneda_Cotizacion(codEmpresa, codMonedaPrincipal, Now.ToShortDateString).Tables("Table")
        cotizacion1 = dt.Rows(0).Item("Cotizacion1venta")
        cotizacion1 = cotizacion1.Replace(".", "")
        cotizacion1 = cotizacion1.Replace(",", ".")
        cotizacion2 = dt.Rows(0).Item("Cotizacion2venta")
        cotizacion2 = cotizacion2.Replace(".", "")
        cotizacion2 = cotizacion2.Replace(",", ".")
        sql = ""

        ' Same batch shape as Depositos, except that every FECHA in condiciones becomes
        ' D.FECHAVENCIMIENTO, there is one header per distinct due date, and every query filters
        ' on D.ANULADO = 0. The sides are swapped: debit lines go to the TIPODEBITO plan account
        ' and credit lines to the bank account's plan account. Each line sums IMPORTE times the
        ' row's COTIZACION1, with no cash part. Lines carry TIPOMOV 10 instead of 9, and each
        ' posted row is linked through CODDEBITO so later runs skip it.
        sql = " DECLARE @CODDEBITO NUMERIC(18), @CUENTA NUMERIC(25), @FECHA DATETIME, " & vbCrLf & _
        " @IMPORTE NUMERIC(18,5), @NUMBOLETA NUMERIC(18), @TIPO NUMERIC " & vbCrLf & _
        " DECLARE @CODEMPRESA NUMERIC(9), @COLUMNA INT, @CODANTERIOR NUMERIC(18), @CODSUCURSAL NUMERIC(9), " & vbCrLf & _
        " @CODMONEDAP NUMERIC(9), @COTIZACION1P NUMERIC(18,5), @COTIZACION2P NUMERIC(18,5), " & vbCrLf & _
        " @CENTROCOSTO NUMERIC(9), @CODFINANCIERO NUMERIC(18), @NUMMOVIMIENTO NUMERIC(18), @CONTADOR NUMERIC(18), " & vbCrLf & _
        " @CODSISTEMAS NUMERIC(9), @CODMODULO NUMERIC(9), @CODUSUARIO NUMERIC(9), @CODDETFINANCIERO INT, @COMENTARIO VARCHAR(80) " & vbCrLf & _
        " DECLARE @SUMADEBE NUMERIC(18,5), @SUMAHABER NUMERIC(18,5), @DIFERENCIA NUMERIC(18,5), @FECHACHEQUE DATETIME " & vbCrLf & _
        " SET @CODEMPRESA = " & codEmpresa & " " & vbCrLf & _
        " SET @CODUSUARIO = " & codUsuario & " " & vbCrLf & _
        " SET @CODMONEDAP =  " & codMonedaPrincipal & " " & vbCrLf & _
        " SET @COTIZACION1P =  " & cotizacion1 & " " & vbCrLf & _
        " SET @COTIZACION2P =  " & cotizacion2 & " " & vbCrLf & _
        " SET @CONTADOR = 0 " & vbCrLf & _
        " SET @CODANTERIOR = 0 " & vbCrLf & _
        " DECLARE CURSORMOVIFINANCIERO CURSOR STATIC FOR " & vbCrLf & _
        " SELECT  CAST(D.FECHAVENCIMIENTO AS DATETIME) AS ORDENFECHA, " & vbCrLf & _
        " CAST(CONVERT(VARCHAR(10),MAX(D.FECHAVENCIMIENTO), 103) AS DATETIME) AS FECHA " & vbCrLf & _
        " FROM DEBITOS D " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON D.CODBANCO = CB.CODBANCO AND D.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPODEBITO TD ON D.CODTIPODEBITO = TD.CODTIPODEBITO " & vbCrLf & _
        " WHERE D.ANULADO = 0 AND CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TD.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND D.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
        " AND (SELECT COUNT(M.CODDEBITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEBITO = D.CODDEBITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "D.FECHAVENCIMIENTO") & " GROUP BY D.FECHAVENCIMIENTO " & vbCrLf & _
        " ORDER BY ORDENFECHA " & vbCrLf & _
        " OPEN CURSORMOVIFINANCIERO " & vbCrLf & _
        " /*MOVIFINANCIERO*/ " & vbCrLf & _
        " SET @CODFINANCIERO = (SELECT ISNULL(MAX(CODFINANCIERO),0) FROM MOVIFINANCIERO WITH (UPDLOCK, HOLDLOCK)) " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @FECHACHEQUE, @FECHA " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODFINANCIERO = @CODFINANCIERO + 1 " & vbCrLf & _
        " SET @NUMMOVIMIENTO = @NUMMOVIMIENTO + 1 " & vbCrLf & _
        " SET @CODDETFINANCIERO = 0 " & vbCrLf & _
        " SET @CONTADOR = @CONTADOR + 1 " & vbCrLf & _
        " SET @COMENTARIO = 'Cheques del ' + CONVERT(VARCHAR(10),@FECHACHEQUE,103) " & vbCrLf & _
        " SET @SUMADEBE = 0 " & vbCrLf & _
        " SET @SUMAHABER = 0 " & vbCrLf & _
        " SET @DIFERENCIA = 0 " & vbCrLf & _
        " /*MOVIFINANCIERO*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERO(CODFINANCIERO,  CODUSUARIO, CODEMPRESA, " & vbCrLf & _
        " FECGRA, CODMONEDA, FECHAMOVI, COTIZACION1, COTIZACION2) " & vbCrLf & _
        " VALUES(@CODFINANCIERO,  @CODUSUARIO, @CODEMPRESA, " & vbCrLf & _
        " GETDATE(), @CODMONEDAP, @FECHACHEQUE, @COTIZACION1P, @COTIZACION2P) " & vbCrLf & _
        " DECLARE CURSORDETALLE CURSOR STATIC FOR " & vbCrLf & _
        " /*DEBE*/ " & vbCrLf & _
        " SELECT 0 AS TIPO, SUM(D.IMPORTE * D.COTIZACION1) AS IMPORTE, " & vbCrLf & _
        " TD.CODPLANCUENTA AS CUENTADEBE " & vbCrLf & _
        " FROM DEBITOS D " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON D.CODBANCO = CB.CODBANCO AND D.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPODEBITO TD ON D.CODTIPODEBITO = TD.CODTIPODEBITO " & vbCrLf & _
        " WHERE D.ANULADO = 0 AND CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TD.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND D.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
        " AND CAST(D.FECHAVENCIMIENTO AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODDEBITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEBITO = D.CODDEBITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "D.FECHAVENCIMIENTO") & " GROUP BY TD.CODPLANCUENTA " & vbCrLf & _
        " UNION ALL /*Haber*/ " & vbCrLf & _
        " SELECT 1 AS TIPO, SUM(D.IMPORTE * D.COTIZACION1) AS IMPORTE, " & vbCrLf & _
        " CB.CODPLANCUENTA AS CUENTAHABER " & vbCrLf & _
        " FROM DEBITOS D " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON D.CODBANCO = CB.CODBANCO AND D.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPODEBITO TD ON D.CODTIPODEBITO = TD.CODTIPODEBITO " & vbCrLf & _
        " WHERE D.ANULADO = 0 AND CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TD.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND D.CODEMPRESA =  @CODEMPRESA " & vbCrLf & _
        " AND CAST(D.FECHAVENCIMIENTO AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODDEBITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEBITO = D.CODDEBITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "D.FECHAVENCIMIENTO") & " GROUP BY CB.CODPLANCUENTA " & vbCrLf & _
        " ORDER BY TIPO " & vbCrLf & _
        " OPEN CURSORDETALLE " & vbCrLf & _
        " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @IMPORTE, @CUENTA " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " IF @TIPO = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
        " /*MOVIFINANCIERODET - Debe*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
        " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIO, ROUND(@IMPORTE,0), 0, 10) " & vbCrLf & _
        " SET @SUMADEBE = @SUMADEBE + ROUND(@IMPORTE,0) " & vbCrLf & _
        " END " & vbCrLf & _
        " ELSE " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " SET @CODDETFINANCIERO = @CODDETFINANCIERO + 1 " & vbCrLf & _
        " /*MOVIFINANCIERODET - Haber*/ " & vbCrLf & _
        " INSERT INTO MOVIFINANCIERODET(CODDETFINANCIERO, CODFINANCIERO, CODPLANCUENTA, COMENTARIO, IMPORTEDEBE, IMPORTEHABER, TIPOMOV) " & vbCrLf & _
        " VALUES(@CODDETFINANCIERO, @CODFINANCIERO, @CUENTA, @COMENTARIO, 0,  ROUND(@IMPORTE,0), 10) " & vbCrLf & _
        " SET @SUMAHABER = @SUMAHABER + ROUND(@IMPORTE,0) " & vbCrLf & _
        " END " & vbCrLf & _
        " FETCH NEXT FROM CURSORDETALLE INTO @TIPO, @IMPORTE, @CUENTA " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORDETALLE " & vbCrLf & _
        " DEALLOCATE CURSORDETALLE " & vbCrLf & _
        " SET @DIFERENCIA = ABS(@SUMADEBE - @SUMAHABER) " & vbCrLf & _
        " IF @SUMADEBE > @SUMAHABER " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " UPDATE MOVIFINANCIERODET SET IMPORTEHABER = IMPORTEHABER + @DIFERENCIA " & vbCrLf & _
        " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @CODDETFINANCIERO " & vbCrLf & _
        " END " & vbCrLf & _
        " IF @SUMAHABER > @SUMADEBE " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " UPDATE MOVIFINANCIERODET SET IMPORTEDEBE = IMPORTEDEBE + @DIFERENCIA " & vbCrLf & _
        " WHERE CODFINANCIERO = @CODFINANCIERO AND CODDETFINANCIERO = @CODDETFINANCIERO " & vbCrLf & _
        " END " & vbCrLf & _
        " DECLARE CURSORMOVIFINANCIEROMOVI CURSOR  FOR " & vbCrLf & _
        " SELECT DISTINCT D.CODDEBITO AS CODDEBITO " & vbCrLf & _
        " FROM DEBITOS D " & vbCrLf & _
        " INNER JOIN CUENTABANCARIA CB ON D.CODBANCO = CB.CODBANCO AND D.NUMCUENTA = CB.NUMCUENTA " & vbCrLf & _
        " INNER JOIN TIPODEBITO TD ON D.CODTIPODEBITO = TD.CODTIPODEBITO " & vbCrLf & _
        " WHERE D.ANULADO = 0 AND CB.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND TD.CODPLANCUENTA IS NOT NULL " & vbCrLf & _
        " AND D.CODEMPRESA = @CODEMPRESA " & vbCrLf & _
        " AND CAST(D.FECHAVENCIMIENTO AS DATETIME) = CAST(@FECHA AS DATETIME) " & vbCrLf & _
        " AND (SELECT COUNT(M.CODDEBITO) FROM MOVIFINANCIEROMOVI M WHERE M.CODDEBITO = D.CODDEBITO) = 0 " & vbCrLf & _
        " " & condiciones.Replace("FECHA", "D.FECHAVENCIMIENTO") & " OPEN CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODDEBITO " & vbCrLf & _
        " WHILE @@FETCH_STATUS = 0 " & vbCrLf & _
        " BEGIN " & vbCrLf & _
        " INSERT INTO MOVIFINANCIEROMOVI(CODDEBITO, CODFINANCIERO) " & vbCrLf & _
        " VALUES(@CODDEBITO, @CODFINANCIERO) " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIEROMOVI INTO @CODDEBITO " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " DEALLOCATE CURSORMOVIFINANCIEROMOVI " & vbCrLf & _
        " FETCH NEXT FROM CURSORMOVIFINANCIERO INTO @FECHACHEQUE, @FECHA " & vbCrLf & _
        " END " & vbCrLf & _
        " CLOSE CURSORMOVIFINANCIERO " & vbCrLf & _
        " DEALLOCATE CURSORMOVIFINANCIERO " & vbCrLf & _
        " SELECT @CONTADOR AS CONTADOR "

        Try
            ' The batch balances each date's rounded lines exactly as in Depositos, adding any gap
            ' to the last line written.
            cmd.CommandText = sql

            ' Allows 300000 seconds, the same as Depositos.
            cmd.CommandTimeout = 1000 * 300

            dr = cmd.ExecuteReader

            Dim contador As String
            Dim cont As Long
            contador = ""
            Try
                dr.Read()
                ' cont is the header count from the batch's final SELECT; any error here is
                ' rethrown to the outer Catch for rollback.
                cont = dr.Item("CONTADOR")
            Catch ex As Exception
                Throw
            Finally
                ' Closed before Commit, because the connection cannot commit while the reader is
                ' open.
                dr.Close()
            End Try
            ' Zero headers means no matching unlinked debits; this still counts as success and is
            ' committed.
            If cont = 0 Then
                contador = " -Sin Datos."
            Else
                contador = " -Cheques OK."
            End If
            ' All dates processed by the batch are committed together.
            myTrans.Commit()
            Return contador
        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' Rolls back by the name Cheques given to BeginTransaction, if a transaction
                ' exists.
                If Not myTrans Is Nothing Then myTrans.Rollback("Cheques")
            Catch ex2 As SqlException
                ' A SqlException from Rollback while the connection is still attached gives the
                ' text with "!". Otherwise the text below is returned.
                If Not myTrans.Connection Is Nothing Then
                    Return "Ha ocurrido un error!"
                End If
            Finally

            End Try

            Return "Ha ocurrido un error"

        Finally
            ' Closes the connection on every exit from the Try, whether the run committed or
            ' failed.
            ser.Cerrar(cnn)
        End Try

    End Function
    '-------------FIN CHEQUES-----------------------------------------------------------------------------

End Class
