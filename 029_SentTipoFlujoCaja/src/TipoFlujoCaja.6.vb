Option Strict Off
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class TipoFlujoCaja

    ''' <summary>
    ''' Rebuilds the stored monthly outflow totals (FLUJODEDATOS rows with COMPLEMENTO = 0) for
    ''' every detail line of flow CODFLUJO. It clears the month given by mesx/aniox, then reads five
    ''' kinds of outgoing payments and writes or adds each amount to the row for its flow detail,
    ''' year and month. Everything runs in one transaction. The function returns True only after the
    ''' commit succeeds. condiciones is appended as raw SQL after the company filter of each query,
    ''' with every "FECHA" rewritten to that query's date column, so it is expected to start with
    ''' AND.
    ''' </summary>
    Public Function ActualizarGastosOperativos(ByVal condiciones As String, ByVal empCodigo As Long, _
                                  ByVal usucodigo As Long, ByVal CODFLUJO As Long, ByVal mesx As String, ByVal aniox As String) As Boolean

        cnn = New SqlConnection
        Dim resultado As Boolean
        Dim aniio As Integer
        Dim totalImporte, totalPago As Decimal
        Dim total2 As Object
        Dim mdb As New BD.ABD
        ' Abrir supplies the connection actually used, so the SqlConnection created just above is
        ' discarded; Cerrar in the Finally block receives this same object.
        cnn = mdb.Abrir()

        Dim cms As SqlCommand = cnn.CreateCommand
        ' One table is reused for all five queries. Clear empties its rows between queries but
        ' keeps columns added by earlier fills, so only the columns named in each loop are read.
        Dim dtMovimientos As New DataTable("SALIDAS")
        Dim mes As Integer

        'Marcamos inicio de transaccion
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "GastosOperativos")
        ' ADO.NET rejects a command on a connection with a pending local transaction unless the
        ' command's Transaction is set. Every later statement reuses this cms, so all of them join
        ' the transaction and are undone together by the rollback in the Catch.
        cms.Connection = cnn
        cms.Transaction = myTrans
        Dim id_Flujo As Integer
        Try

            '''''''''''''''D4: BORRAR LA TABLA'''''''''''''''''''''''''''''''''''''''''''
            sql = ""
            ' Removes the COMPLEMENTO = 0 rows for all detail codes of this flow in the requested
            ' year and month. This lets the later sections add onto a clean total. Rows for any
            ' other month that the queries return are upserted without being cleared first.
            sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET in ( " & _
                  "(SELECT CODTIPOFLUJODET FROM TIPOFLUJODET where codtipoflujo = " & CODFLUJO & ")) " & _
                  "AND ANIO = @ANIO AND MES = @MES  AND COMPLEMENTO = 0 "

            cms.CommandText = sql
            ' Only this DELETE is parameterised, and it is the only place where mesx and aniox are
            ' used. Every later year and month comes from the dates of the queried rows.
            cms.Parameters.AddWithValue("@ANIO", aniox)
            cms.Parameters.AddWithValue("@MES", mesx)
            cms.ExecuteNonQuery()
            ' The same command object carries every following statement, so the @ANIO/@MES
            ' parameters are dropped here rather than left attached to the concatenated SQL.
            cms.Parameters.Clear()

            '''''''''''''''SALIDAS PAGOS A PROVEEDORES'''''''''''''''
            sql = ""
            ' Supplier payments: debits linked to payment orders whose supplier carries a flow
            ' detail code. Grouping by debit and flow code with MAX collapses the duplicate rows
            ' produced by joining several purchase detail lines. For example, one debit of 100
            ' joined to three product lines gives three rows of 100 and one result of 100, not
            ' 300.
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
            cms.Connection = cnn
            cms.CommandText = sql
            ' A timeout of 0 makes ADO.NET wait without limit. The SqlDataAdapter built next
            ' executes this same command, with its transaction, as its select command.
            cms.CommandTimeout = 0

            da = New SqlDataAdapter(cms)
            dtMovimientos.Clear()
            da.Fill(dtMovimientos)

            ' Rows arrive ordered by flow code, so payments of one code are consecutive. totalPago
            ' is a running sum that restarts only when the code changes, not when the month
            ' changes.
            For i As Integer = 0 To dtMovimientos.Rows.Count - 1

                id_Flujo = dtMovimientos.Rows.Item(i)("CODIGOFLUJO")
                ' total2 starts as Nothing. With Option Strict Off, the comparison is late-bound
                ' and Nothing behaves like 0, so the first row starts a new sum unless its code is
                ' 0. Example: codes 5, 5, 7 with 10, 20, 4 give totalPago values of 10, 30 and 4.
                If total2 = id_Flujo Then
                    totalPago = totalPago + dtMovimientos.Rows.Item(i)("TOTALPAGO")
                Else
                    totalPago = dtMovimientos.Rows.Item(i)("TOTALPAGO")
                    total2 = id_Flujo
                End If

                If id_Flujo = 17 Then
                    id_Flujo = 17
                End If

                aniio = dtMovimientos.Rows.Item(i)("ANIO")
                mes = dtMovimientos.Rows.Item(i)("MES")

                Dim TOTALCOMP As String
                ' The Decimal is turned into text with the current culture. The two replacements
                ' turn a comma-decimal rendering such as "1234,50" into "1234.50", the form SQL
                ' Server accepts as a numeric literal in the concatenated statement. Any dot in
                ' the text is removed first.
                TOTALCOMP = totalPago
                TOTALCOMP = TOTALCOMP.Replace(".", "")
                TOTALCOMP = TOTALCOMP.Replace(",", ".")

                ' "And" is not short-circuiting, so all three tests are evaluated. Rows with a
                ' zero or negative running total are skipped.
                If aniio > 0 And mes > 0 And totalPago > 0 Then
                    sql = ""
                    ' In this section the UPDATE overwrites TOTALCALCULADO with the running sum,
                    ' which is why totalPago accumulates in the program. After the last row of a
                    ' code, the stored value equals the sum of that code's rows. Example: 10 is
                    ' written, then overwritten by 30. The later sections add onto this value
                    ' instead.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                          " WHERE CODTIPOFLUJODET = " & id_Flujo & " AND " & vbCrLf & _
                          " ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                          "      ANIO =  " & aniio & ", MES = " & mes & ", TOTALCALCULADO =   " & TOTALCOMP & ", " & vbCrLf & _
                          "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                          "   WHERE CODTIPOFLUJODET = " & id_Flujo & " " & vbCrLf & _
                          "   AND ANIO = " & aniio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                          " END " & vbCrLf & _
                          " ELSE " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                          "   VALUES(" & id_Flujo & ", " & aniio & ", " & vbCrLf & _
                          "   " & mes & ", " & TOTALCOMP & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                          " END "
                    cms.CommandText = sql
                    cms.ExecuteNonQuery()
                End If

            Next i

            '''''''''''''''SALIDAS DE OTROS DEBITOS'''''''''''''''
            sql = ""
            ' Other debits whose debit type maps directly to a flow detail code. Grouping is by
            ' debit slip number and flow code, so debits sharing a NUMBOLETA count once, with the
            ' largest converted amount. Unlike the first query, ANULADO is compared without
            ' ISNULL, so debits with a NULL ANULADO are not included.
            sql = " SELECT MAX(YEAR(DB.FECHA)) AS ANIO , MAX(MONTH(DB.FECHA)) AS MES, " & vbCrLf & _
                  " TFD.CODTIPOFLUJODET AS CODIGOFLUJO, MAX((DB.IMPORTE) * DB.COTIZACION1) AS IMPORTE " & vbCrLf & _
                  " FROM DEBITOS DB " & vbCrLf & _
                  " INNER JOIN TIPODEBITO TC ON TC.CODTIPODEBITO = DB.CODTIPODEBITO " & vbCrLf & _
                  " INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = TC.CODTIPOFLUJODET " & vbCrLf & _
                  " WHERE DB.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "DB.FECHA") & " AND DB.ANULADO = 0  " & vbCrLf & _
                  " AND TFD.CODTIPOFLUJO =  " & CODFLUJO & _
                  "  GROUP BY DB.NUMBOLETA, TFD.CODTIPOFLUJODET " & vbCrLf & _
                  " order by TFD.CODTIPOFLUJODET  "
            cms.Connection = cnn
            cms.CommandText = sql
            cms.CommandTimeout = 0

            da = New SqlDataAdapter(cms)
            dtMovimientos.Clear()
            da.Fill(dtMovimientos)

            For i As Integer = 0 To dtMovimientos.Rows.Count - 1

                id_Flujo = dtMovimientos.Rows.Item(i)("CODIGOFLUJO")
                ' Each row is applied on its own through the additive UPDATE below, so no running
                ' sum is kept in this loop.
                totalImporte = dtMovimientos.Rows.Item(i)("IMPORTE")

                If id_Flujo = 17 Then
                    id_Flujo = 17
                End If

                aniio = dtMovimientos.Rows.Item(i)("ANIO")
                mes = dtMovimientos.Rows.Item(i)("MES")
                If id_Flujo = 28 Then
                    id_Flujo = 28
                End If
                Dim TOTALCOMP As String
                TOTALCOMP = totalImporte
                TOTALCOMP = TOTALCOMP.Replace(".", "")
                TOTALCOMP = TOTALCOMP.Replace(",", ".")

                ' Amounts of zero or less and rows without a valid year or month are not written.
                If aniio > 0 And mes > 0 And totalImporte > 0 Then
                    sql = ""
                    ' TOTALCALCULADO = TOTALCALCULADO + amount adds onto whatever the
                    ' supplier-payment section or an earlier row left for the same code, year and
                    ' month. If no row exists yet, the INSERT stores the amount as the starting
                    ' total.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                          " WHERE CODTIPOFLUJODET = " & id_Flujo & " AND " & vbCrLf & _
                          " ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                          "      ANIO =  " & aniio & ", MES = " & mes & ", TOTALCALCULADO =  TOTALCALCULADO + " & TOTALCOMP & ", " & vbCrLf & _
                          "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                          "   WHERE CODTIPOFLUJODET = " & id_Flujo & " " & vbCrLf & _
                          "   AND ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0 " & vbCrLf & _
                          " END " & vbCrLf & _
                          " ELSE " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                          "   VALUES(" & id_Flujo & ", " & aniio & ", " & vbCrLf & _
                          "   " & mes & ", " & TOTALCOMP & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                          " END "
                    cms.CommandText = sql
                    cms.ExecuteNonQuery()

                End If

            Next i

            aniio = 0
            mes = 0
            id_Flujo = 0
            totalImporte = 0.0

            '''''''''''''''E3: SALIDA DE AJUSTES DE PAGO Y SALIDAS PAGOS CON CHEQUE NO ENTREGADOS'''''''''''''''
            sql = ""
            ' Adjustments and undelivered-cheque payments. The flow code here comes from the
            ' product account's SUBCUENTA instead of the supplier. TC.CODTIPOFLUJODET IS NULL
            ' keeps only debit types without their own flow code, so debits already counted by the
            ' previous section are not added again.
            sql = " SELECT  MAX(YEAR(D.FECHA)) ANIO, MAX(MONTH(D.FECHA)) MES,  " & vbCrLf & _
                  " MAX(OP.IMPORTE * OP.COTIZACION1) AS IMPORTE, FD.CODTIPOFLUJODET AS CODIGOFLUJO  " & vbCrLf & _
                  " FROM DEBITOS D  " & vbCrLf & _
                  " INNER JOIN TIPODEBITO TC ON TC.CODTIPODEBITO = D.CODTIPODEBITO " & vbCrLf & _
                  " LEFT OUTER JOIN ORDENPAGOCHEQUE OP ON D.CODDEBITO = OP.CODDEBITO " & vbCrLf & _
                  " LEFT OUTER JOIN ORDENPAGO P ON P.NROORDEN = OP.NROORDEN AND P.CODEMPRESA = OP.CODEMPRESA  " & vbCrLf & _
                  " LEFT OUTER JOIN PROVEEDOR PRO ON  P.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
                  " LEFT OUTER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = P.CODCOMPRA " & vbCrLf & _
                  " LEFT OUTER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
                  " LEFT OUTER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
                  " INNER JOIN TIPOFLUJODET FD ON fd.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
                  " WHERE ISNULL(D.ANULADO, 0) = 0  " & vbCrLf & _
                  " AND LTRIM(STR(PL.NUMPLANCUENTAANT)) NOT  LIKE '1220%' " & vbCrLf & _
                  " AND D.CODEMPRESA =  " & empCodigo & condiciones.Replace("FECHA", "D.FECHA") & _
                  "  AND FD.CODTIPOFLUJO =  " & CODFLUJO & " AND TC.CODTIPOFLUJODET IS NULL " & _
                  "  GROUP BY D.CODDEBITO, FD.CODTIPOFLUJODET, OP.NROORDEN " & _
                  " ORDER BY FD.CODTIPOFLUJODET "
            cms.Connection = cnn
            cms.CommandText = sql
            cms.CommandTimeout = 0

            da = New SqlDataAdapter(cms)
            dtMovimientos.Clear()
            da.Fill(dtMovimientos)

            For i As Integer = 0 To dtMovimientos.Rows.Count - 1

                id_Flujo = dtMovimientos.Rows.Item(i)("CODIGOFLUJO")
                ' IMPORTE is cast straight to Decimal; a NULL from the outer-joined cheque line is
                ' not turned into zero here.
                totalImporte = dtMovimientos.Rows.Item(i)("IMPORTE")


                If id_Flujo = 28 Then
                    id_Flujo = 28
                End If

                aniio = dtMovimientos.Rows.Item(i)("ANIO")
                mes = dtMovimientos.Rows.Item(i)("MES")

                Dim TOTALCOMP As String
                TOTALCOMP = totalImporte
                TOTALCOMP = TOTALCOMP.Replace(".", "")
                TOTALCOMP = TOTALCOMP.Replace(",", ".")

                ' As in the other-debits section, only positive amounts with a known year and
                ' month are added.
                If aniio > 0 And mes > 0 And totalImporte > 0 Then
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                          " WHERE CODTIPOFLUJODET = " & id_Flujo & " AND " & vbCrLf & _
                          " ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                          "      ANIO =  " & aniio & ", MES = " & mes & ", TOTALCALCULADO =  TOTALCALCULADO  + " & TOTALCOMP & ", " & vbCrLf & _
                          "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                          "   WHERE CODTIPOFLUJODET = " & id_Flujo & " " & vbCrLf & _
                          "   AND ANIO = " & aniio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                          " END " & vbCrLf & _
                          " ELSE " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                          "   VALUES(" & id_Flujo & ", " & aniio & ", " & vbCrLf & _
                          "   " & mes & ", " & TOTALCOMP & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                          " END "
                    cms.CommandText = sql
                    cms.ExecuteNonQuery()
                End If

            Next i

            '''''''''''''''SALIDA DE CONTADO'''''''''''''''

            sql = ""
            ' Cash purchases paid from a cash box. The egress must reference a purchase with
            ' MODALIDADPAGO = 0 and a cash box type with FLUJOCAJA = 1. The flow code comes from
            ' each product's account SUBCUENTA. Grouping by egress and flow code means an egress
            ' whose products map to two codes contributes its MAX amount to each code.
            sql = " SELECT MAX(YEAR(CE.FECHAMOVIMIENTO)) AS ANIO , MAX(MONTH(CE.FECHAMOVIMIENTO)) AS MES, " & vbCrLf & _
                  " TFD.CODTIPOFLUJODET AS CODIGOFLUJO, MAX((CE.IMPORTE) * CE.COTIZACION1) AS IMPORTE " & vbCrLf & _
                  " FROM CAJAEGRESOS CE  " & _
                  " INNER JOIN CAJA C ON C.NUMCAJA = CE.NUMCAJA " & vbCrLf & _
                  " INNER JOIN TIPOCAJA TC ON TC.CODTIPOCAJA = C.CODTIPOCAJA " & vbCrLf & _
                  " INNER JOIN TIPOEGRESO TE ON CE.CODTIPOEGRESO = TE.CODTIPOEGRESO " & vbCrLf & _
                  " INNER JOIN COMPRAS CO ON CO.CODCOMPRA = CE.CODCOMPRA " & vbCrLf & _
                  " INNER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = CO.CODCOMPRA " & vbCrLf & _
                  " INNER JOIN PROVEEDOR PRO ON  CO.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
                  " INNER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
                  " INNER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
                  " INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
                  " WHERE CE.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "CE.FECHAMOVIMIENTO") & _
                  " AND TFD.CODTIPOFLUJO =  " & CODFLUJO & _
                  "  AND CO.MODALIDADPAGO = 0 AND TC.FLUJOCAJA = 1  " & _
                  " GROUP BY CE.CODEGRESO, TFD.CODTIPOFLUJODET " & vbCrLf & _
                  " order by TFD.CODTIPOFLUJODET  "
            cms.Connection = cnn
            cms.CommandText = sql
            cms.CommandTimeout = 0

            da = New SqlDataAdapter(cms)
            dtMovimientos.Clear()
            da.Fill(dtMovimientos)

            For i As Integer = 0 To dtMovimientos.Rows.Count - 1

                id_Flujo = dtMovimientos.Rows.Item(i)("CODIGOFLUJO")
                totalImporte = dtMovimientos.Rows.Item(i)("IMPORTE")

                aniio = dtMovimientos.Rows.Item(i)("ANIO")
                mes = dtMovimientos.Rows.Item(i)("MES")

                If id_Flujo = 28 Then
                    id_Flujo = 28
                End If

                Dim TOTALCOMP As String
                TOTALCOMP = totalImporte
                TOTALCOMP = TOTALCOMP.Replace(".", "")
                TOTALCOMP = TOTALCOMP.Replace(",", ".")

                ' This section has no amount test, so zero or negative egress amounts are still
                ' added to the stored total.
                If aniio > 0 And mes > 0 Then
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                          " WHERE CODTIPOFLUJODET = " & id_Flujo & " AND " & vbCrLf & _
                          " ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                          "      ANIO =  " & aniio & ", MES = " & mes & ", TOTALCALCULADO =  TOTALCALCULADO + " & TOTALCOMP & ", " & vbCrLf & _
                          "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                          "   WHERE CODTIPOFLUJODET = " & id_Flujo & " " & vbCrLf & _
                          "   AND ANIO = " & aniio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                          " END " & vbCrLf & _
                          " ELSE " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                          "   VALUES(" & id_Flujo & ", " & aniio & ", " & vbCrLf & _
                          "   " & mes & ", " & TOTALCOMP & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                          " END "
                    cms.CommandText = sql
                    cms.ExecuteNonQuery()
                End If

            Next i

            '''''''''''''''SALIDA DE CONTADO POR PAGANZA'''''''''''''''
            sql = ""
            ' Same as the cash section, but for purchases with MODALIDADPAGO = 1, reached through
            ' the egress's PAGANZAS record and the purchases it affects (FACTURAPAGOAFECTADA). An
            ' egress settling several purchases yields one row per flow code, not one per
            ' purchase, because grouping is by egress and code.
            sql = " SELECT MAX(YEAR(CE.FECHAMOVIMIENTO)) AS ANIO , MAX(MONTH(CE.FECHAMOVIMIENTO)) AS MES, " & vbCrLf & _
                  " TFD.CODTIPOFLUJODET AS CODIGOFLUJO, MAX((CE.IMPORTE) * CE.COTIZACION1) AS IMPORTE " & vbCrLf & _
                  " FROM CAJAEGRESOS CE  " & _
                  " INNER JOIN CAJA C ON C.NUMCAJA = CE.NUMCAJA " & vbCrLf & _
                  " INNER JOIN TIPOCAJA TC ON TC.CODTIPOCAJA = C.CODTIPOCAJA " & vbCrLf & _
                  " INNER JOIN TIPOEGRESO TE ON CE.CODTIPOEGRESO = TE.CODTIPOEGRESO " & vbCrLf & _
                  " INNER JOIN PAGANZAS PA ON PA.CODPAGANZAS = CE.CODPAGANZAS " & vbCrLf & _
                  " INNER JOIN FACTURAPAGOAFECTADA FPA ON FPA.CODPAGANZAS = PA.CODPAGANZAS " & vbCrLf & _
                  " INNER JOIN COMPRAS CO ON CO.CODCOMPRA = FPA.CODCOMPRA " & vbCrLf & _
                  " INNER JOIN COMPRASDETALLE CD ON CD.CODCOMPRA = CO.CODCOMPRA " & vbCrLf & _
                  " INNER JOIN PROVEEDOR PRO ON  CO.CODPROVEEDOR = PRO.CODPROVEEDOR  " & vbCrLf & _
                  " INNER JOIN PRODUCTOS Pr ON Pr.CODPRODUCTO = CD.CODPRODUCTO   " & vbCrLf & _
                  " INNER JOIN PLANCUENTAS PL ON Pr.CUENTAMERCADERIA = PL.CODPLANCUENTA  " & vbCrLf & _
                  " INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = PL.SUBCUENTA  " & vbCrLf & _
                  " WHERE CE.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "CE.FECHAMOVIMIENTO") & _
                  " AND TFD.CODTIPOFLUJO =  " & CODFLUJO & _
                  "  AND CO.MODALIDADPAGO = 1 AND TC.FLUJOCAJA = 1  " & _
                  " GROUP BY CE.CODEGRESO, TFD.CODTIPOFLUJODET " & vbCrLf & _
                  " order by TFD.CODTIPOFLUJODET  "
            cms.Connection = cnn
            cms.CommandText = sql
            cms.CommandTimeout = 0

            da = New SqlDataAdapter(cms)
            dtMovimientos.Clear()
            da.Fill(dtMovimientos)

            For i As Integer = 0 To dtMovimientos.Rows.Count - 1

                id_Flujo = dtMovimientos.Rows.Item(i)("CODIGOFLUJO")
                totalImporte = dtMovimientos.Rows.Item(i)("IMPORTE")
                aniio = dtMovimientos.Rows.Item(i)("ANIO")
                mes = dtMovimientos.Rows.Item(i)("MES")

                If id_Flujo = 28 Then
                    id_Flujo = 28
                End If

                Dim TOTALCOMP As String
                TOTALCOMP = totalImporte
                TOTALCOMP = TOTALCOMP.Replace(".", "")
                TOTALCOMP = TOTALCOMP.Replace(",", ".")

                ' Like the cash section, only year and month are checked; any amount, including
                ' zero or negative, is added.
                If aniio > 0 And mes > 0 Then
                    sql = ""
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                          " WHERE CODTIPOFLUJODET = " & id_Flujo & " AND " & vbCrLf & _
                          " ANIO = " & aniio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                          "      ANIO =  " & aniio & ", MES = " & mes & ", TOTALCALCULADO =   TOTALCALCULADO  + " & TOTALCOMP & ", " & vbCrLf & _
                          "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                          "   WHERE CODTIPOFLUJODET = " & id_Flujo & " " & vbCrLf & _
                          "   AND ANIO = " & aniio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                          " END " & vbCrLf & _
                          " ELSE " & vbCrLf & _
                          " BEGIN " & vbCrLf & _
                          "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                          "   VALUES(" & id_Flujo & ", " & aniio & ", " & vbCrLf & _
                          "   " & mes & ", " & TOTALCOMP & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                          " END "
                    cms.CommandText = sql
                    cms.ExecuteNonQuery()
                End If

            Next i

            'Finalizo la transaccion
            myTrans.Commit()
            ' resultado becomes True only here, after every section ran and the commit succeeded;
            ' any earlier exception leaves it False.
            resultado = True
        Catch ex As Exception
            ' The exception text is shown to the user in a message box before rolling back, so
            ' this method expects an interactive context.
            MsgBox(ex.Message)
            Try
                ' The rollback names the transaction given to BeginTransaction. Every DELETE,
                ' INSERT and UPDATE from all five sections is undone.
                myTrans.Rollback("GastosOperativos")
            Catch ex2 As SqlException
                ' A SqlException from the rollback itself is caught. Whichever branch runs, the
                ' method returns False. Other exception types thrown by the rollback are not
                ' caught here.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on success and on every Return False, so the connection from Abrir is always
            ' handed back to Cerrar.
            mdb.Cerrar(cnn)
        End Try
        ' Reached only when no exception occurred, returning the True set after the commit.
        Return resultado

    End Function

End Class
