Imports System.Data.SqlClient

Partial Public Class TipoFlujoCaja

    ''' <summary>
    ''' Sets the MARCA value on the TIPOFLUJODET rows whose number, description and company match,
    ''' inside a named transaction, and returns True after commit or False on any error.
    ''' </summary>
    Public Function ModificarMARCA(ByVal NroFlujo As String, ByVal DesFlujo As String, ByVal marca As Integer, ByVal CodEmpresa As Long) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "ModificarMarca")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            ' Only the two text values are sent as parameters; marca and CodEmpresa are numeric,
            ' so CStr yields plain digits inside the SQL text.
            sql = "UPDATE TIPOFLUJODET SET MARCA = " & CStr(marca) & " " & vbCrLf & _
                    " WHERE NUMTIPOFLUJODET = @NUMTIPOFLUJODET AND DESTIPOFLUJODET = @DESTIPOFLUJODET " & vbCrLf & _
                    " AND CODEMPRESA = " & CStr(CodEmpresa) & " "
            cmd.CommandText = sql
            ' A Nothing argument becomes an empty string so the parameter still receives a value;
            ' AddWithValue with Nothing would leave it unsupplied.
            cmd.Parameters.AddWithValue("@NUMTIPOFLUJODET", If(NroFlujo, String.Empty))
            cmd.Parameters.AddWithValue("@DESTIPOFLUJODET", If(DesFlujo, String.Empty))
            cmd.ExecuteNonQuery()
            myTrans.Commit()
            ModificarMARCA = True

        Catch ex As Exception
            Try
                ' When the rollback itself fails and the transaction still has a connection, the
                ' method returns False without showing the message. Otherwise the message box
                ' below shows the full exception text.
                myTrans.Rollback("ModificarMarca")
            Catch ex2 As Exception
                If Not myTrans.Connection Is Nothing Then
                    ModificarMARCA = False
                    Exit Function
                End If
            End Try
            MsgBox(ex.ToString)
            ModificarMARCA = False
        Finally
            ' Runs on every path, including the Exit Function inside the Catch, so the connection
            ' from BD.Abrir is always handed back to BD.Cerrar.
            BD.Cerrar(cnn)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the computed cash-flow rows (COMPLEMENTO = 0) of one flow type in a single
    ''' transaction. It deletes the requested month, then upserts per-detail sales totals, then one
    ''' total from CAJAFORMACOBRO and one from COBRANZAS. Only after all of them succeed is the work
    ''' committed. CODIGOFLUJO is ByRef but is only read here.
    ''' </summary>
    Public Function ActualizarEntradasNormalesconVentasCobranza(ByVal condiciones As String, ByVal empCodigo As Long, _
                                                                ByVal usucodigo As Long, ByRef CODIGOFLUJO As Long, ByVal mesx As String, ByVal aniox As String) As Boolean
        cnn = New SqlConnection
        Dim BD As New BD.ABD
        cnn = BD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim dt As New DataTable("ENTRADAS")

        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntradasNormales")
        cmd.Connection = cnn
        cmd.Transaction = myTrans

        Try
            sql = ""
            sql = ""
            ' Clears the previously computed rows for the month given by mesx/aniox before
            ' recalculating. Rows typed by hand with COMPLEMENTO other than 0 are kept.
            sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET in " & _
            "( (SELECT CODTIPOFLUJODET FROM TIPOFLUJODET where codtipoflujo = " & CODIGOFLUJO & ")) AND ANIO = @ANIO AND " & _
                 "MES = @MES  AND COMPLEMENTO = 0 "
            cmd.CommandText = sql
            cmd.Parameters.AddWithValue("@ANIO", aniox)
            cmd.Parameters.AddWithValue("@MES", mesx)
            cmd.ExecuteNonQuery()
            ' The later statements reuse this same cmd object, so the @ANIO/@MES parameters are
            ' removed before it is reused.
            cmd.Parameters.Clear()


            ' Totals sales per year, month and flow detail. When CANTIDADMINIMA is 0 a line counts
            ' CANTIDADVENTA × price × COTIZACION1, e.g. 3 × 10 × 1 = 30. Otherwise it counts
            ' CANTIDADMINIMA × CANTIDADENVASE × price × COTIZACION1, e.g. 2 × 12 × 10 × 1 = 240.
            ' The detail is reached through the product's sales account, whose SUBCUENTA must
            ' equal CODTIPOFLUJODET. The condiciones fragment is appended after the fixed filters
            ' with every occurrence of FECHA replaced by the date column, so it is expected to
            ' begin with AND.
            sql = " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbCrLf & _
                                 " sum(CASE VD.CANTIDADMINIMA " & _
                                             " WHEN 0" & _
                                             " THEN ((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1)  " & vbCrLf & _
                                             " else ((((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) end )    " & vbCrLf & _
                                             " AS VENTA, tfd.CODTIPOFLUJODET " & vbCrLf & _
                                 " FROM VENTASDETALLE VD " & vbCrLf & _
                                 " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbCrLf & _
                                 " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                                 " INNER JOIN PLANCUENTAS pl ON PL.CODPLANCUENTA = P.CUENTAVENTA " & vbCrLf & _
                                 " INNER JOIN TIPOFLUJODET TFD ON PL.SUBCUENTA = TFD.CODTIPOFLUJODET " & vbCrLf & _
                                 " WHERE V.CODEMPRESA = " & empCodigo & _
                    " And  V.ESTADO = 0 " & vbCrLf & _
                    " AND V.MODALIDADPAGO = 0 " & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE DESFAMILIA = 'ACTIVO NO CORRIENTE') " & vbCrLf & _
                    " and TFD.CODTIPOFLUJO = " & CODIGOFLUJO & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA), tfd.CODTIPOFLUJODET  "

            cmd.Connection = cnn
            cmd.CommandText = sql
            ' A timeout of 0 lets the query run with no time limit.
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            Dim ventas As Decimal
            Dim IDdet As Long
            dt.Clear()
            da.Fill(dt)
            Dim anio As Integer
            Dim mes As Integer
            Dim ventas_ As String
            For j As Integer = 0 To dt.Rows.Count - 1
                ventas = dt.Rows(j).Item("VENTA")
                IDdet = dt.Rows(j).Item("CODTIPOFLUJODET")
                anio = dt.Rows(j).Item("ANIO")
                mes = dt.Rows(j).Item("MES")
                ' The Decimal is converted with the current culture. In a culture with a comma
                ' decimal separator, 1234.5 becomes "1234,5"; the two Replace calls then turn it
                ' into "1234.5", the form that SQL text needs.
                ventas_ = ventas
                ventas_ = ventas_.Replace(".", "")
                ventas_ = ventas_.Replace(",", ".")

                ' Only rows with a positive year, month and total are written. A zero or negative
                ' sales total leaves any existing row for that month as it is.
                If anio > 0 And mes > 0 And ventas > 0 Then
                    sql = ""
                    ' An upsert keyed on detail, year, month and COMPLEMENTO = 0. An existing row
                    ' has TOTALCALCULADO overwritten, not added to, along with the user, the
                    ' company and the timestamp.
                    sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                           " WHERE CODTIPOFLUJODET = " & dt.Rows(j).Item("CODTIPOFLUJODET") & " AND " & vbCrLf & _
                           " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                           " BEGIN " & vbCrLf & _
                           "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                           "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & ventas_ & ", " & vbCrLf & _
                           "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                           "   WHERE CODTIPOFLUJODET = " & dt.Rows(j).Item("CODTIPOFLUJODET") & " " & vbCrLf & _
                           "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                           " END " & vbCrLf & _
                           " ELSE " & vbCrLf & _
                           " BEGIN " & vbCrLf & _
                           "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                           "   VALUES(" & dt.Rows(j).Item("CODTIPOFLUJODET") & ", " & anio & ", " & vbCrLf & _
                           "   " & mes & ", " & ventas_ & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                           " END "
                    cmd.CommandText = sql
                    cmd.ExecuteNonQuery()
                End If
            Next
            dt.Rows.Clear()

            ' Sums the collections whose payment form has TF.FLUJO = 0, converted with
            ' COTIZACION1, grouped by month. VUELTO is always the constant 0.
            sql = " SELECT ISNULL((SUM(ISNULL(CFC.IMPORTE,0) * CFC.COTIZACION1)),0) as IMPORTECOBRO, 0 AS VUELTO, " & vbCrLf & _
                " ISNULL(MONTH(CI.FECINGRESO), 0 ) AS MES, ISNULL(YEAR(CI.FECINGRESO), 0) AS ANIO" & vbCrLf & _
                " FROM CAJAFORMACOBRO CFC " & vbCrLf & _
                " INNER JOIN CAJAINGRESOS CI ON CFC.CODINGRESO = CI.CODINGRESO    " & vbCrLf & _
                " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CFC.CODFORCOBRO AND TF.FLUJO = 0    " & vbCrLf & _
                " WHERE  CI.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "CI.FECINGRESO") & _
                " GROUP BY YEAR(CI.FECINGRESO), MONTH(CI.FECINGRESO) "

            Dim importeCobrado As Decimal = 0
            Dim vuelto As Decimal = 0
            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)
            Dim CobroCondicionContado As String
            Dim CoIDdet As Integer

            ' The amounts of every returned month are added together, while anio and mes keep only
            ' the values of the last row read. The single total is therefore written under that
            ' one month.
            For i As Integer = 0 To dt.Rows.Count - 1
                vuelto += dt.Rows(i).Item("VUELTO")
                importeCobrado += dt.Rows(i).Item("IMPORTECOBRO")
                anio = dt.Rows(i).Item("ANIO")
                mes = dt.Rows(i).Item("MES")
            Next

            ' The collected amount is stored as a negative figure, which is why the test below
            ' checks for a non-zero value rather than a positive one.
            importeCobrado = importeCobrado * -1
            CobroCondicionContado = importeCobrado
            CobroCondicionContado = CobroCondicionContado.Replace(".", "")
            CobroCondicionContado = CobroCondicionContado.Replace(",", ".")

            ' Descripcion_Tabla is given the code column, the table, the description column, a
            ' fixed description and the company. Its result is used as the CODTIPOFLUJODET key of
            ' the row written below.
            CoIDdet = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET", "(Cobros sin Flujo de Caja)", empCodigo)

            If anio > 0 And mes > 0 And importeCobrado <> 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                                " WHERE CODTIPOFLUJODET = " & CoIDdet & " AND " & vbCrLf & _
                                " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                                " BEGIN " & vbCrLf & _
                                "   UPDATE FLUJODEDATOS SET  " & vbCrLf & _
                                "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & CobroCondicionContado & ", " & vbCrLf & _
                                "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                                "   WHERE CODTIPOFLUJODET = " & CoIDdet & " " & vbCrLf & _
                                "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                                " END " & vbCrLf & _
                                " ELSE " & vbCrLf & _
                                " BEGIN " & vbCrLf & _
                                "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                                "   VALUES(" & CoIDdet & ", " & anio & ", " & vbCrLf & _
                                "   " & mes & ", " & CobroCondicionContado & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                                " END "
                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' Resetting anio and mes means that, if the next query returns no rows, the check at
            ' the end fails instead of reusing the month from the previous step.
            mes = 0
            anio = 0
            dt.Rows.Clear()
            sql = ""
            ' Returns one row per collection per month for payment forms with TF.FLUJO = 1, taking
            ' the collection's currency and rate through MAX.
            sql = " SELECT MAX(YEAR(C.FECHACOBRO)) AS ANIO, MAX(MONTH(C.FECHACOBRO)) AS MES,  " & vbCrLf & _
                  "MAX(C.MONEDARECIBO) AS CODMONEDA, MAX(C.COTIZACION1) AS COTIZACION, " & vbCrLf & _
                  " SUM(C.IMPORTECOBRO) AS IMPORTE  " & vbCrLf & _
                  " FROM COBRANZAS C " & vbCrLf & _
                  "INNER JOIN MONEDA M ON M.CODMONEDA = C.MONEDARECIBO  " & vbCrLf & _
                  " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = C.CODFORCOBRO " & vbCrLf & _
                  " WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHACOBRO") & _
                  " AND TF.FLUJO = 1 " & vbCrLf & _
                  " GROUP BY YEAR(C.FECHACOBRO), MONTH(C.FECHACOBRO), C.CODCOBRANZA  " & vbCrLf & _
                  "ORDER BY ANIO, MES "

            Dim CCcobro As Decimal = 0
            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)
            Dim COCOND As String
            Dim IDdetCobranza As Integer

            For g As Integer = 0 To dt.Rows.Count - 1
                ' Amounts in currency code 1 are added unchanged. Other currencies are multiplied
                ' by their rate and rounded to a whole number with Math.Round, which rounds halves
                ' to even: 100 × 7.35 gives 735, and 2.5 × 5 = 12.5 gives 12.
                If dt.Rows(g).Item("CODMONEDA") = 1 Then
                    CCcobro += dt.Rows(g).Item("IMPORTE")
                Else
                    CCcobro += Math.Round(dt.Rows(g).Item("IMPORTE") * dt.Rows(g).Item("COTIZACION"))
                End If
                anio = dt.Rows(g).Item("ANIO")
                mes = dt.Rows(g).Item("MES")
            Next
            COCOND = CCcobro
            COCOND = COCOND.Replace(".", "")
            COCOND = COCOND.Replace(",", ".")
            IDdetCobranza = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET", "COBRANZAS A CLIENTES", empCodigo)

            ' Uses the same upsert shape as the sales rows, under the detail found by the
            ' description "COBRANZAS A CLIENTES" and the month of the last collection row. The
            ' rows come sorted by ANIO and MES, so this is the latest month.
            If anio > 0 And mes > 0 And CCcobro > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                      " WHERE CODTIPOFLUJODET = " & IDdetCobranza & " AND " & vbCrLf & _
                      " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                      "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & COCOND & ", " & vbCrLf & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                      "   WHERE CODTIPOFLUJODET = " & IDdetCobranza & " " & vbCrLf & _
                      "   AND ANIO = " & anio & " AND MES = " & mes & "  AND COMPLEMENTO = 0  " & vbCrLf & _
                      " END " & vbCrLf & _
                      " ELSE " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                      "   VALUES(" & IDdetCobranza & ", " & anio & ", " & vbCrLf & _
                      "   " & mes & ", " & COCOND & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                      " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' All three writes and the initial delete become visible together. Any exception
            ' before this point reaches the Catch and rolls them all back.
            myTrans.Commit()
            ActualizarEntradasNormalesconVentasCobranza = True

        Catch ex As Exception
            ' The message is shown before the rollback is attempted. Only a SqlException raised by
            ' Rollback is caught here.
            MsgBox(ex.Message)
            Try
                myTrans.Rollback("EntradasNormales")
            Catch ex2 As SqlException
                If Not myTrans.Connection Is Nothing Then
                    ActualizarEntradasNormalesconVentasCobranza = False
                    Exit Function
                End If
            End Try
            ActualizarEntradasNormalesconVentasCobranza = False
        Finally
            BD.Cerrar(cnn)
        End Try
    End Function

End Class
