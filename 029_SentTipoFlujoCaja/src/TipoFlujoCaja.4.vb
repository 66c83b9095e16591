Imports System.Data.SqlClient
Imports BD
Imports Funcion
Partial Public Class TipoFlujoCaja

    ''' <summary>
    ''' Recomputes one month's non-complement cash-flow entries for a flow type inside a single
    ''' transaction, using the shared connection, transaction, adapter and SQL-text fields of the
    ''' class. It first deletes the existing rows for the given year and month. It then writes three
    ''' groups of totals into FLUJODEDATOS: credit collections per flow detail, fixed-asset sales,
    ''' and customer advances. Each write updates the matching row or inserts a new one. The method
    ''' returns True only when every step succeeds and the transaction commits; any exception rolls
    ''' the whole batch back and returns False.
    ''' </summary>
    Public Function ActualizarEntradasExepcionales(ByVal condiciones As String, ByVal empCodigo As Long, _
                                          ByVal usucodigo As Long, ByVal CODFLUJO As Long, ByVal mesx As String, ByVal aniox As String) As Boolean
        cnn = New SqlConnection
        Dim retorno As Boolean
        Dim cat As New ABD
        cnn = cat.Abrir
        Dim cmd As SqlCommand
        cmd = cnn.CreateCommand
        Dim dta As New DataTable("ENTRADAS")
        Dim CODTIPOFLUJODET As Integer
        Dim IMPORTE As Decimal
        Dim ANIO As Integer
        Dim MES As Integer

        ' The transaction must be attached to the command before any statement runs, because
        ' ADO.NET rejects commands on a connection with a pending local transaction unless they
        ' carry that transaction.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntradasExepcionales")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try
            '--------------CAPIRAZ---------------'
            sql = ""
            ' Clears every COMPLEMENTO = 0 row whose detail belongs to flow CODFLUJO for the
            ' requested year and month. Rows with another COMPLEMENTO value are left untouched.
            sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET in ( " & _
                  "(SELECT CODTIPOFLUJODET FROM TIPOFLUJODET where codtipoflujo = " & CODFLUJO & ")) AND ANIO = @ANIO" & _
                  " AND MES = @MES  AND COMPLEMENTO = 0 "
            cmd.Parameters.AddWithValue("@ANIO", aniox)
            cmd.Parameters.AddWithValue("@MES", mesx)
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ' Parameters are cleared so the later concatenated statements, which reuse this
            ' command, do not carry @ANIO and @MES.
            cmd.Parameters.Clear()

            '----------------------------------TOMAR LAS COBRANZAS-------------------------------------------'
            Dim dblImporteCobranza As Decimal


            '-------CAPIRAZ----'

            sql = ""
            ' condiciones is appended straight after the company filter, so it must start with its
            ' own AND. Every "FECHA" in it becomes "CR.FECHA"; for example " AND FECHA >= '...' "
            ' turns into " AND CR.FECHA >= '...' ". It must also end in whitespace, because GROUP
            ' BY follows with no separator. Each row is one year, month and flow detail, with the
            ' amount converted by COTIZACION1.
            sql = " SELECT MAX(YEAR(CR.FECHA)) AS ANIO , MAX(MONTH(CR.FECHA)) AS MES, " & vbCrLf & _
                  " TFD.CODTIPOFLUJODET AS CODIGOFLUJO, SUM((CR.EFECTIVO + CR.IMPORTE) * CR.COTIZACION1) AS IMPORTE " & vbCrLf & _
                  " FROM CREDITOS CR " & vbCrLf & _
                  " INNER JOIN TIPOCREDITO TC ON TC.CODTIPOCREDITO = CR.CODTIPOCREDITO " & vbCrLf & _
                  " INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = TC.CODTIPOFLUJODET " & vbCrLf & _
                  " WHERE CR.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "CR.FECHA") & "GROUP BY YEAR(CR.FECHA), MONTH(CR.FECHA), TFD.CODTIPOFLUJODET "
            cmd.Connection = cnn
            cmd.CommandText = sql
            ' A timeout of 0 lets the query run with no time limit.
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            ' The same table object is reused by all three queries, so it is cleared before each
            ' fill.
            dta.Clear()
            da.Fill(dta)
            For i As Integer = 0 To dta.Rows.Count - 1
                CODTIPOFLUJODET = dta.Rows(i)("CODIGOFLUJO")
                IMPORTE = dta.Rows(i)("IMPORTE")
                ANIO = dta.Rows(i)("ANIO")
                MES = dta.Rows(i)("MES")
                '--------PARA GRABAR-------'
                Dim strImpor As String = IMPORTE
                strImpor = strImpor.Replace(".", "")
                strImpor = strImpor.Replace(",", ".")

                ' Rows whose total is zero or negative are skipped, so a month with no positive
                ' collections keeps no row after the earlier delete.
                If ANIO > 0 And MES > 0 And IMPORTE > 0 Then
                    sql = ""
                    ' This is an upsert keyed on detail, year, month and COMPLEMENTO = 0. The same
                    ' statement shape is repeated in the two later sections.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                        " WHERE CODTIPOFLUJODET = " & CODTIPOFLUJODET & " AND " & vbCrLf & _
                        " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                        " BEGIN " & vbCrLf & _
                        "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                        "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO = " & strImpor & ", " & vbCrLf & _
                        "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                        "   WHERE CODTIPOFLUJODET = " & CODTIPOFLUJODET & " " & vbCrLf & _
                        "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                        " END " & vbCrLf & _
                        " ELSE " & vbCrLf & _
                        " BEGIN " & vbCrLf & _
                        "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                        "   VALUES(" & CODTIPOFLUJODET & ", " & ANIO & ", " & vbCrLf & _
                        "   " & MES & ", " & strImpor & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                        " END "
                    '---SINGULAR---'

                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next


            ' These are reset so that, if the next query returns no rows, the year and month left
            ' over from the collections loop cannot pass the later check.
            ANIO = 0
            MES = 0

            '-------------VENTAS DE ACTIVO FIJO--------------'
            sql = ""
            ' Sums quantity times net price for sales where MODALIDADPAGO = 0 and ESTADO = 0,
            ' limited to products whose merchandise account's former number, as text, begins with
            ' 1220. The result is grouped by year and month.
            sql = " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbCrLf & _
                  " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTANETO) TOTALVENTA  " & vbCrLf & _
                  " FROM VENTASDETALLE VD  " & vbCrLf & _
                  " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA  " & vbCrLf & _
                  " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO  " & vbCrLf & _
                  "  INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = P.CUENTAMERCADERIA   " & vbCrLf & _
                  " WHERE V.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                  " AND V.MODALIDADPAGO = 0 And  V.ESTADO = 0 " & vbCrLf & _
                  " AND LTRIM(STR(PL.NUMPLANCUENTAANT)) LIKE '1220%' " & vbCrLf & _
                  " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA) " & vbCrLf & _
                  " ORDER BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA) "


            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dta.Clear()
            da.Fill(dta)


            Dim dblTotalVenta As Decimal
            dblTotalVenta = 0

            ' All returned months are added into one total, while ANIO and MES keep the values of
            ' the last row. With two rows, 3/2023 = 100 and 4/2023 = 50, the value 150 is written
            ' under year 2023, month 4.
            For i As Integer = 0 To dta.Rows.Count - 1
                dblTotalVenta = dblTotalVenta + dta.Rows(i)("TOTALVENTA")
                ANIO = dta.Rows(i)("ANIO")
                MES = dta.Rows(i)("MES")
            Next

            Dim strImporte As String
            strImporte = dblTotalVenta
            strImporte = strImporte.Replace(".", "")
            strImporte = strImporte.Replace(",", ".")
            Dim intCodigoDeFlujo As Integer

            ' The returned code is used as the CODTIPOFLUJODET for the fixed-asset sales row.
            intCodigoDeFlujo = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET LIKE 'VENTAS DE ACTIVO FIJO%' AND 'VENTAS DE ACTIVO FIJO'", "VENTAS DE ACTIVO FIJO", empCodigo)

            ' The write happens only when at least one sales row was read and the summed total is
            ' positive.
            If ANIO > 0 And MES > 0 And dblTotalVenta > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                    " WHERE CODTIPOFLUJODET = " & intCodigoDeFlujo & " AND " & vbCrLf & _
                    " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                    "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO = " & strImporte & ", " & vbCrLf & _
                    "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                    "   WHERE CODTIPOFLUJODET = " & intCodigoDeFlujo & " " & vbCrLf & _
                    "   AND ANIO = " & ANIO & " AND MES = " & MES & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                    " END " & vbCrLf & _
                    " ELSE " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                    "   VALUES(" & intCodigoDeFlujo & ", " & ANIO & ", " & vbCrLf & _
                    "   " & MES & ", " & strImporte & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                    " END "
                '---COMUN---'


                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' Resets the period again so the advances section starts with no carried-over year or
            ' month.
            MES = 0
            ANIO = 0
            dta.Rows.Clear()





            '---------------------------- ANTICIPOS DE CLIENTES ------------------------------------------'
            sql = ""
            ' Grouping by CODCOBRANZA gives one row per collection with TIPCOBRO = 0. The MAX
            ' aggregates then just pick that collection's currency, rate and receipt amount.
            sql = " SELECT MAX(YEAR(C.FECHACOBRO)) AS ANIO, MAX(MONTH(C.FECHACOBRO)) AS MES,  " & vbCrLf & _
                  "MAX(C.MONEDARECIBO) AS CODMONEDA, MAX(C.COTIZACION1MR) AS COTIZACION, " & vbCrLf & _
                  "MAX(C.IMPORTERECIBO) AS IMPORTE  " & vbCrLf & _
                  " FROM COBRANZAS C " & vbCrLf & _
                  "INNER JOIN MONEDA M ON M.CODMONEDA = C.MONEDARECIBO  " & vbCrLf & _
                  "WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHACOBRO") & _
                  " AND C.TIPCOBRO = 0  " & vbCrLf & _
                  " GROUP BY YEAR(C.FECHACOBRO), MONTH(C.FECHACOBRO), C.CODCOBRANZA  " & vbCrLf & _
                  "ORDER BY ANIO, MES "

            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dta.Clear()
            da.Fill(dta)
            For i As Integer = 0 To dta.Rows.Count - 1
                ' Currency code 1 is added as is. Other currencies are multiplied by their rate
                ' and rounded to a whole number, with ties going to the even value by default: 100
                ' × 6.965 = 696.5 becomes 696.
                If dta.Rows(i)("CODMONEDA") = 1 Then
                    ' dblImporteCobranza is declared earlier but receives values only here, so it
                    ' starts from 0.
                    dblImporteCobranza = dblImporteCobranza + dta.Rows(i)("IMPORTE")
                Else
                    dblImporteCobranza = dblImporteCobranza + Math.Round(dta.Rows(i)("IMPORTE") * dta.Rows(i)("COTIZACION"))
                End If
                ANIO = dta.Rows(i)("ANIO")
                MES = dta.Rows(i)("MES")
            Next

            '----------------RECORDAR QUE ESTA PARTE DE CODIGO SE REPITE------------------'
            '------------------------------------para cobranzas-----------------------------------------------
            Dim strImporteCobranza As String
            ' This is the same culture-dependent string rewrite used for the other amounts,
            ' turning the total into an SQL numeric literal.
            strImporteCobranza = dblImporteCobranza
            strImporteCobranza = strImporteCobranza.Replace(".", "")
            strImporteCobranza = strImporteCobranza.Replace(",", ".")
            Dim intCodFlujoIngresos As Integer
            ' Looks up the flow detail code for the advances row by its description.
            intCodFlujoIngresos = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET", "ANTICIPOS DE CLIENTES", empCodigo)

            If ANIO > 0 And MES > 0 And dblImporteCobranza > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                    " WHERE CODTIPOFLUJODET = " & intCodFlujoIngresos & " AND " & vbCrLf & _
                    " ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0) " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                    "      ANIO =  " & ANIO & ", MES = " & MES & ", TOTALCALCULADO = " & strImporteCobranza & ", " & vbCrLf & _
                    "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                    "   WHERE CODTIPOFLUJODET = " & intCodFlujoIngresos & " " & vbCrLf & _
                    "   AND ANIO = " & ANIO & " AND MES = " & MES & " AND COMPLEMENTO = 0 " & vbCrLf & _
                    " END " & vbCrLf & _
                    " ELSE " & vbCrLf & _
                    " BEGIN " & vbCrLf & _
                    "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                    "   VALUES(" & intCodFlujoIngresos & ", " & ANIO & ", " & vbCrLf & _
                    "   " & MES & ", " & strImporteCobranza & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                    " END "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' Commit is reached only after all three sections succeed, so the delete and every
            ' upsert become visible together.
            myTrans.Commit()
            retorno = True
        Catch ex As Exception
            ' The error message is shown before the rollback is attempted.
            MsgBox(ex.Message)
            Try
                ' Rolls back to the named transaction. A failure during rollback is caught here so
                ' it does not escape the method.
                myTrans.Rollback("EntradasExepcionales")
            Catch exRoll As SqlException
                If myTrans.Connection IsNot Nothing Then
                    retorno = False
                End If
            End Try
            ' Any caught exception ends in False, whether or not the rollback itself succeeded.
            retorno = False
        Finally
            ' This runs on both success and failure, passing the connection back to the same ABD
            ' instance that opened it.
            cat.Cerrar(cnn)
        End Try
        Return retorno
    End Function

End Class
