Imports System.Data.SqlClient
Imports Funcion
Imports BD

Partial Public Class TipoFlujoCaja

    ''' <summary>
    ''' Rebuilds the computed (COMPLEMENTO = 0) cash-flow totals in FLUJODEDATOS for flow type
    ''' CODFLUJO inside one transaction. It deletes the month's rows, then runs five queries over
    ''' debits and cash payments and adds each amount into FLUJODEDATOS by detail code, year and
    ''' month. condiciones is appended raw right after the company filter, so it must be empty or
    ''' start with AND, and every "FECHA" in it is renamed to the date column of each query. Returns
    ''' True after the commit and False after any exception.
    ''' </summary>
    Public Function ActualizarSalidasExepcionales(ByVal condiciones As String, ByVal empCodigo As Long, ByVal usucodigo As Long, _
                                         ByVal CODFLUJO As Long, ByVal mesx As String, ByVal aniox As String) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir()
        Dim cmdTmp As SqlCommand = cnn.CreateCommand
        Dim dt As New DataTable("SALIDAS")
        Dim codigoFlujo As Integer = 0
        Dim monto As Decimal = 0
        Dim ANIO As Integer = 0
        Dim MES As Integer = 0
        ' One transaction covers the delete and every upsert, so a failure part-way also rolls
        ' back the delete and the previous totals survive. The name given here is the one Rollback
        ' passes in the Catch.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "SalidasExepcionales")
        cmdTmp.Connection = cnn
        ' SqlClient rejects a command on a connection with a pending transaction unless the
        ' command carries that transaction. The adapters below reuse cmdTmp, so their SELECTs run
        ' inside it as well.
        cmdTmp.Transaction = myTrans
        Try
            sql = ""
            ' Every later write adds to TOTALCALCULADO instead of overwriting it, so the month's
            ' computed rows for all detail codes of CODFLUJO are removed first. Without this,
            ' running the method twice for the same month would double the totals. Rows with a
            ' COMPLEMENTO other than 0 are kept.
            sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET in ( (SELECT CODTIPOFLUJODET FROM TIPOFLUJODET where codtipoflujo = " & CODFLUJO & ")) AND ANIO = @anio AND MES = @mes  AND COMPLEMENTO = 0 "
            cmdTmp.CommandText = sql
            cmdTmp.Parameters.AddWithValue("@anio", aniox)
            cmdTmp.Parameters.AddWithValue("@mes", mesx)
            cmdTmp.ExecuteNonQuery()
            ' cmdTmp is reused for every later statement, and those embed their values as
            ' literals, so the two parameters are dropped here.
            cmdTmp.Parameters.Clear()

            '29. CUENTAS POR PAGAR (Es el total pagado por concepto de Cuentas por Pagar)
            sql = ""
            ' Selects debits paid through payment orders whose supplier carries a flow detail code
            ' of CODFLUJO. Accounts whose old number starts with 1220 are left to the investment
            ' step. When the left joins find no account, ISNULL turns the text into an empty
            ' string, which passes the NOT LIKE. Grouping by debit with MAX keeps one row per
            ' debit even when it joins several purchase lines: a debit of 100 at rate 7 joined to
            ' three lines yields one TOTALPAGO of 700, not 2100.
            sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
            " MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
            " FROM DEBITOS D  " & vbCrLf & _
            " INNER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
            " INNER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
            " INNER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
            " INNER JOIN TIPOFLUJODET FD ON PRO.CODTIPOFLUJODET = FD.CODTIPOFLUJODET  " & vbCrLf & _
            " LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
            " LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
            " LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
            " WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
            " AND isnull(LTRIM(STR(PL.NUMPLANCUENTAANT)),'') NOT  LIKE '1220%' " & vbCrLf & _
            " AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & _
            " AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
            "  GROUP BY D.CODDEBITO, FD.CODTIPOFLUJODET " & _
            " ORDER BY FD.CODTIPOFLUJODET "
            cmdTmp.Connection = cnn
            cmdTmp.CommandText = sql
            ' Zero removes the command time limit, so a slow query waits instead of failing. The
            ' setting stays in force for the rest of the method.
            cmdTmp.CommandTimeout = 0
            da = New SqlDataAdapter(cmdTmp)
            dt.Clear()
            ' dt keeps its columns across the queries, because Clear only drops rows and Fill adds
            ' any new columns. Each loop reads just the columns its own query returns.
            da.Fill(dt)
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A DBNull in any of these columns makes the conversion throw, which goes to the
                ' Catch and rolls back the whole run.
                codigoFlujo = dt.Rows(i).Item("CODIGOFLUJO")
                monto = dt.Rows(i).Item("TOTALPAGO")
                If codigoFlujo = 12 Then
                    codigoFlujo = 12
                End If
                ANIO = dt.Rows(i).Item("ANIO")
                MES = dt.Rows(i).Item("MES")
                ' The decimal becomes text in the current culture. With a comma decimal separator,
                ' 1234,56 turns into 1234.56, the form T-SQL needs for a numeric literal.
                Dim montoTexto As String = monto
                montoTexto = montoTexto.Replace(".", "")
                montoTexto = montoTexto.Replace(",", ".")

                ' Rows with a zero or negative amount, or without year and month, are skipped, so
                ' no empty row is inserted.
                If ANIO > 0 And MES > 0 And monto > 0 Then
                    sql = ""
                    ' Upserts on detail code, year, month and COMPLEMENTO = 0: the first debit for
                    ' a key inserts the row and later ones add to its TOTALCALCULADO. Two debits
                    ' of 700 and 300 in March for code 5 leave one row holding 1000.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                   " WHERE CODTIPOFLUJODET = " & codigoFlujo & " AND " & vbCrLf & _
                   " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                   "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO =  TOTALCALCULADO + " & montoTexto & ", " & vbCrLf & _
                   "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                   "   WHERE CODTIPOFLUJODET = " & codigoFlujo & " " & vbCrLf & _
                   "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                   " END " & vbCrLf & _
                   " ELSE " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                   "   VALUES(" & codigoFlujo & ", " & ANIO & ", " & vbCrLf & _
                   "   " & MES & ", " & montoTexto & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                   " END "
                    cmdTmp.CommandText = sql
                    cmdTmp.ExecuteNonQuery()
                End If

            Next

            '29. CUENTAS POR PAGAR (Es el total pagado por concepto de Cuentas por Pagar)
            sql = ""
            ' Selects debits whose flow code comes from the debit type instead of a supplier.
            ' PRO.CODTIPOFLUJODET IS NULL keeps out debits whose supplier has a code, since the
            ' first query already counted those. Debits with no payment order pass, because the
            ' left joins leave PRO null. Rows are grouped per D.NUMBOLETA with MAX, giving one
            ' TOTALPAGO per number and code.
            sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
            " MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
            " FROM DEBITOS D  " & vbCrLf & _
            " LEFT OUTER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
            " LEFT OUTER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
            " LEFT OUTER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
            " INNER JOIN TIPODEBITO td ON td.CODTIPODEBITO = d.CODTIPODEBITO  " & vbCrLf & _
            " INNER JOIN TIPOFLUJODET FD ON td.CODTIPOFLUJODET = FD.CODTIPOFLUJODET  " & vbCrLf & _
            " LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
            " LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
            " LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
            " WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
            " /*AND STR(PL.NUMPLANCUENTAANT) NOT  LIKE '1220%' */ " & vbCrLf & _
            " AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & _
            "  AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
              "  AND PRO.CODTIPOFLUJODET IS NULL " & _
            " GROUP BY D.NUMBOLETA, FD.CODTIPOFLUJODET " & _
            " ORDER BY FD.CODTIPOFLUJODET "
            cmdTmp.Connection = cnn
            cmdTmp.CommandText = sql
            cmdTmp.CommandTimeout = 0
            da = New SqlDataAdapter(cmdTmp)
            dt.Clear()
            da.Fill(dt)
            monto = 0

            ' Runs the same upsert loop as the first step, so an amount for a code already written
            ' by the first query is added onto that same row.
            For i As Integer = 0 To dt.Rows.Count - 1
                codigoFlujo = dt.Rows(i).Item("CODIGOFLUJO")
                monto = dt.Rows(i).Item("TOTALPAGO")
                If codigoFlujo = 12 Then
                    codigoFlujo = 12
                End If
                ANIO = dt.Rows(i).Item("ANIO")
                MES = dt.Rows(i).Item("MES")
                Dim montoTexto As String = monto
                montoTexto = montoTexto.Replace(".", "")
                montoTexto = montoTexto.Replace(",", ".")

                If ANIO > 0 And MES > 0 And monto > 0 Then
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                   " WHERE CODTIPOFLUJODET = " & codigoFlujo & " AND " & vbCrLf & _
                   " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                   "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO =  TOTALCALCULADO + " & montoTexto & ", " & vbCrLf & _
                   "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                   "   WHERE CODTIPOFLUJODET = " & codigoFlujo & " " & vbCrLf & _
                   "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0  " & vbCrLf & _
                   " END " & vbCrLf & _
                   " ELSE " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                   "   VALUES(" & codigoFlujo & ", " & ANIO & ", " & vbCrLf & _
                   "   " & MES & ", " & montoTexto & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                   " END "
                    cmdTmp.CommandText = sql
                    cmdTmp.ExecuteNonQuery()
                End If
            Next

            '29. CUENTAS POR PAGAR (Es el total pagado por concepto de Cuentas por Pagar)
            sql = ""
            ' Takes the flow code from the SUBCUENTA of the purchased product's account, only when
            ' the debit type has no flow code of its own (TD.CODTIPOFLUJODET IS NULL). This way
            ' debits counted by the second query are not added again. The inner join on
            ' PL.SUBCUENTA drops debits without a purchase account, and 1220 accounts are left out
            ' as in the first query.
            sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
            " MAX(D.IMPORTE * D.COTIZACION1) AS TOTALPAGO, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
            " FROM DEBITOS D  " & vbCrLf & _
            " LEFT OUTER JOIN TIPODEBITO TD ON TD.CODTIPODEBITO = D.CODTIPODEBITO " & vbCrLf & _
            " LEFT OUTER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
            " LEFT OUTER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
            " LEFT OUTER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
            " LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
            " LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
            " LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
            " INNER JOIN TIPOFLUJODET FD ON FD.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
            " WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
            " AND LTRIM(STR(PL.NUMPLANCUENTAANT)) NOT  LIKE '1220%' " & vbCrLf & _
            " AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & _
            "  AND FD.CODTIPOFLUJO =  " & CODFLUJO & _
            "  /*AND FD.CODTIPOFLUJODET IS NULL */ " & _
            " AND TD.CODTIPOFLUJODET IS NULL  " & _
            " GROUP BY D.NUMBOLETA, FD.CODTIPOFLUJODET " & _
            " ORDER BY FD.CODTIPOFLUJODET "
            cmdTmp.Connection = cnn
            cmdTmp.CommandText = sql
            cmdTmp.CommandTimeout = 0
            da = New SqlDataAdapter(cmdTmp)
            dt.Clear()
            da.Fill(dt)
            monto = 0
            For i As Integer = 0 To dt.Rows.Count - 1
                codigoFlujo = dt.Rows(i).Item("CODIGOFLUJO")
                monto = dt.Rows(i).Item("TOTALPAGO")
                If codigoFlujo = 12 Then
                    codigoFlujo = 12
                End If
                ANIO = dt.Rows(i).Item("ANIO")
                MES = dt.Rows(i).Item("MES")
                Dim montoTexto As String = monto
                montoTexto = montoTexto.Replace(".", "")
                montoTexto = montoTexto.Replace(",", ".")
                If ANIO > 0 And MES > 0 And monto > 0 Then
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                   " WHERE CODTIPOFLUJODET = " & codigoFlujo & " AND " & vbCrLf & _
                   " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                   "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO =  TOTALCALCULADO + " & montoTexto & ", " & vbCrLf & _
                   "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                   "   WHERE CODTIPOFLUJODET = " & codigoFlujo & " " & vbCrLf & _
                   "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                   " END " & vbCrLf & _
                   " ELSE " & vbCrLf & _
                   " BEGIN " & vbCrLf & _
                   "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                   "   VALUES(" & codigoFlujo & ", " & ANIO & ", " & vbCrLf & _
                   "   " & MES & ", " & montoTexto & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                   " END "
                    cmdTmp.CommandText = sql
                    cmdTmp.ExecuteNonQuery()
                End If
            Next

            '30. INVERSION
            sql = ""
            ' Selects investment purchases, meaning only accounts whose old number starts with
            ' 1220, with one row per debit via MAX. Unlike the other steps, all rows are summed
            ' into a single amount written under one detail code.
            sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
            " MAX(D.IMPORTE * D.COTIZACION1) AS IMPORTE    " & vbCrLf & _
            " FROM DEBITOS D  " & vbCrLf & _
            " INNER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO    " & vbCrLf & _
            " INNER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN   AND P.CODEMPRESA = OP.CODEMPRESA   " & vbCrLf & _
            " INNER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA    " & vbCrLf & _
            " INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = CD.CODPRODUCTO " & vbCrLf & _
            " INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = PR.CUENTAMERCADERIA " & vbCrLf & _
            " INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
            " WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
            " /*AND (SELECT COUNT(CODPLANCUENTA) FROM PLANCUENTAS WHERE SUBCUENTA > 0 AND CODPLANCUENTA = PR.CUENTAMERCADERIA) = 0 */" & vbCrLf & _
            " AND D.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & _
            " AND LTRIM(STR(PL.NUMPLANCUENTAANT)) LIKE '1220%'        " & vbCrLf & _
            " AND TFD.CODTIPOFLUJO =  " & CODFLUJO & _
              "  GROUP BY D.CODDEBITO "
            cmdTmp.Connection = cnn
            cmdTmp.CommandText = sql
            cmdTmp.CommandTimeout = 0
            da = New SqlDataAdapter(cmdTmp)
            dt.Clear()
            da.Fill(dt)
            Dim montototaladquisicion As Decimal = 0
            ' ANIO and MES end up as those of the last row read, and the sum is written only for
            ' that month. If no rows come back, the total stays 0 and the guard below writes
            ' nothing, even though ANIO and MES still hold values from earlier loops.
            For i As Integer = 0 To dt.Rows.Count - 1
                montototaladquisicion = montototaladquisicion + dt.Rows(i).Item("IMPORTE")
                ANIO = dt.Rows(i).Item("ANIO")
                MES = dt.Rows(i).Item("MES")
            Next
            Dim adquisicionTexto As String = montototaladquisicion
            adquisicionTexto = adquisicionTexto.Replace(".", "")
            adquisicionTexto = adquisicionTexto.Replace(",", ".")
            codigoFlujo = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET LIKE 'INVERSION EN ACTIVOS FIJOS%' AND 'COMPRA DE ACTIVO FIJO%'", "COMPRA DE ACTIVO FIJO%", empCodigo)
            If ANIO > 0 And MES > 0 And montototaladquisicion > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
               " WHERE CODTIPOFLUJODET = " & codigoFlujo & " AND " & vbCrLf & _
               " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
               " BEGIN " & vbCrLf & _
               "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
               "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO =  TOTALCALCULADO + " & adquisicionTexto & ", " & vbCrLf & _
               "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
               "   WHERE CODTIPOFLUJODET = " & codigoFlujo & " " & vbCrLf & _
               "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0  " & vbCrLf & _
               " END " & vbCrLf & _
               " ELSE " & vbCrLf & _
               " BEGIN " & vbCrLf & _
               "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
               "   VALUES(" & codigoFlujo & ", " & ANIO & ", " & vbCrLf & _
               "   " & MES & ", " & adquisicionTexto & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
               " END "
                cmdTmp.CommandText = sql
                cmdTmp.ExecuteNonQuery()
            End If

            '31. Proveedores (Es el pago de compras masivos que se registran por los anticipos)
            MES = 0
            ANIO = 0
            dt.Rows.Clear()
            sql = ""
            ' Selects cash payments (TIPPAGO = 0) whose comprobante type is marked PAGOS = 1 and
            ' whose cash box type has FLUJOCAJA = 1. It returns one row per payment with its
            ' currency and rate.
            sql = " SELECT MAX(YEAR(P.FECHAPAGO)) AS ANIO, MAX(MONTH(P.FECHAPAGO)) AS MES,  " & vbCrLf & _
            "MAX(P.codmoneda) AS CODMONEDA, MAX(P.COTIZACION1MR) AS COTIZACION, " & vbCrLf & _
            "MAX(P.IMPORTERECIBO) AS IMPORTE  " & vbCrLf & _
            " FROM PAGANZAS P " & vbCrLf & _
            "INNER JOIN MONEDA M ON M.CODMONEDA = P.codmoneda  " & vbCrLf & _
            " INNER JOIN TIPOCOMPROBANTE TC ON p.CODCOMPROBANTE=TC.CODCOMPROBANTE " & vbCrLf & _
            " INNER JOIN CAJAEGRESOS CE ON CE.CODPAGANZAS = P.CODPAGANZAS " & vbCrLf & _
            " INNER JOIN CAJA C ON C.NUMCAJA = CE.NUMCAJA " & vbCrLf & _
            " INNER JOIN TIPOCAJA TCJ ON TCJ.CODTIPOCAJA = C.CODTIPOCAJA " & vbCrLf & _
            "WHERE P.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "P.FECHAPAGO") & _
            " AND P.TIPPAGO = 0  and TC.PAGOS = 1 AND TCJ.FLUJOCAJA = 1 " & vbCrLf & _
            " GROUP BY P.CODPAGANZAS  " & vbCrLf & _
            "ORDER BY ANIO, MES "
            cmdTmp.Connection = cnn
            cmdTmp.CommandText = sql
            cmdTmp.CommandTimeout = 0
            da = New SqlDataAdapter(cmdTmp)
            dt.Clear()
            da.Fill(dt)
            Dim totAnticipoCompras As Decimal = 0
            For fila As Integer = 0 To dt.Rows.Count - 1
                ' Currency code 1 is added as-is. Any other currency is converted with the
                ' payment's rate and rounded to a whole amount by Math.Round, which rounds halves
                ' to even: 150 at 7.25 gives 1087.5, stored as 1088.
                If dt.Rows(fila).Item("CODMONEDA") = 1 Then
                    totAnticipoCompras = totAnticipoCompras + dt.Rows(fila).Item("IMPORTE")
                Else
                    totAnticipoCompras = totAnticipoCompras + Math.Round(dt.Rows(fila).Item("IMPORTE") * dt.Rows(fila).Item("COTIZACION"))
                End If
                ANIO = dt.Rows(fila).Item("ANIO")
                MES = dt.Rows(fila).Item("MES")
            Next
            ' Applies the same text conversion as for the debit amounts; the sum is already in the
            ' currency-1 amounts after the conversion above.
            Dim anticipoTexto As String = totAnticipoCompras
            anticipoTexto = anticipoTexto.Replace(".", "")
            anticipoTexto = anticipoTexto.Replace(",", ".")
            codigoFlujo = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET", "ANTICIPO A PROVEEDORES", empCodigo)
            ' As with the investment total, this is one upsert for the month of the last payment
            ' read.
            If ANIO > 0 And MES > 0 And totAnticipoCompras > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
               " WHERE CODTIPOFLUJODET = " & codigoFlujo & " AND " & vbCrLf & _
               " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
               " BEGIN " & vbCrLf & _
               "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
               "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO =  TOTALCALCULADO +  " & anticipoTexto & ", " & vbCrLf & _
               "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
               "   WHERE CODTIPOFLUJODET = " & codigoFlujo & " " & vbCrLf & _
               "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0 " & vbCrLf & _
               " END " & vbCrLf & _
               " ELSE " & vbCrLf & _
               " BEGIN " & vbCrLf & _
               "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
               "   VALUES(" & codigoFlujo & ", " & ANIO & ", " & vbCrLf & _
               "   " & MES & ", " & anticipoTexto & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
               " END "
                cmdTmp.CommandText = sql
                cmdTmp.ExecuteNonQuery()
            End If
            ' Reached only after every step succeeded, so the delete and all upserts become
            ' visible together.
            myTrans.Commit()
            Return True
        Catch ex As Exception
            ' Shows the error to the user before rolling back; execution waits until the box is
            ' closed.
            MsgBox(ex.Message)
            ' If the rollback itself raises a SqlException, the result is still False, since both
            ' branches below return False.
            Try
                myTrans.Rollback("SalidasExepcionales")
            Catch ex2 As SqlException
                If myTrans.Connection IsNot Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Finally runs after the Return True as well as after a failure, so the connection is
            ' handed to BD.Cerrar on every path.
            BD.Cerrar(cnn)
        End Try
    End Function

End Class
