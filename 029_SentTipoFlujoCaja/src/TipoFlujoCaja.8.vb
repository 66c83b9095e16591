Imports System.Data.SqlClient

Partial Public Class TipoFlujoCaja

#Region "Actualizar el tipo de Flujo de Caja Ventas y Cobros"
    ''' <summary>
    ''' Turns sales and collections for one company into monthly cash-flow totals and writes them to
    ''' FLUJODEDATOS within a single transaction on the shared cnn and myTrans members. Sales with
    ''' ESTADO = 0 and MODALIDADPAGO = 0 are summed overall and by branch type. Net cash-drawer
    ''' receipts whose collection form has FLUJO = 0 are subtracted from the salon share.
    ''' Collections whose form has FLUJO = 1 are then summed, converting currency where needed. Each
    ''' figure is summed over every month the query returns and written under the latest year and
    ''' month, only when that period and the amount are positive. The condiciones argument is
    ''' spliced into every query with its FECHA token replaced by that query's date column, so it
    ''' must be SQL text that begins with AND.
    ''' </summary>
    Public Function ActualizarEntradasNormalesconCobranza(ByVal condiciones As String, ByVal empCodigo As Long, ByVal usucodigo As Long) As Boolean

        cnn = New SqlConnection

        'Abrir la conexion con la BD
        Dim Connect As New BD.ABD
        ' Abrir supplies the connection used by every command below; the Finally block hands it
        ' back to Cerrar.
        cnn = Connect.Abrir()

        Dim cmd As SqlCommand = cnn.CreateCommand
        ' One DataTable named ENTRADAS is reused by all three queries in turn.
        Dim dt As New DataTable("ENTRADAS")
        ' All four writes share this named ReadCommitted transaction, so they either commit
        ' together or are rolled back together by the same name in the Catch.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntradasNormales")
        cmd.Connection = cnn
        ' Every query and write below goes through this one command, so each runs inside myTrans;
        ' SqlClient rejects a command on a connection with a pending transaction unless it is
        ' attached this way.
        cmd.Transaction = myTrans

        Try
            '********************************************* VENTAS GRANJA VENTAS CONTADO ****************************************************************
            Dim anio, mes As Integer
            Dim codtflujodet, codtflujodet2, codtflujodet3, codtflujodet4 As Integer
            ' Text forms of the totals, spliced into the SQL as numeric literals.
            Dim condicionchar, totaldecimal, granjachar, variaschar As String
            ' Running sums over the rows of the first query; totalvariasmatadero and totalcontado
            ' are recomputed from them on each pass, so after the loop they reflect all rows.
            Dim totaltotal, totalgranja, totalvarias, totalmatadero, totalvariasmatadero, totalcontado As Decimal

            sql = ""
            ' Four UNION ALL branches share the same sales filter, leave out the 'ACTIVO NO
            ' CORRIENTE' family, and each fill one amount column with the others at 0: all
            ' branches, branches named like VARIAS, FRIGORIFICO but not VARIAS, and granja. When
            ' CANTIDADMINIMA is 0, a line is CANTIDADVENTA × PRECIOVENTABRUTO × COTIZACION1,
            ' otherwise CANTIDADMINIMA × CANTIDADENVASE × price × rate. The matadero branch always
            ' uses the first formula. Grouping by CANTIDADMINIMA keeps it constant for the CASE,
            ' so one month may yield several rows per branch.
            sql = " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbCrLf & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) " & vbCrLf & _
                    " ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbCrLf & _
                    " AS TOTALVENTA, 0 TOTALVARIAS, 0 TOTALGRANJA, 0 TOTALMATADERO, 0 AS DEVOLUCION, 'TODOS' AS TIPO " & vbCrLf & _
                    " FROM VENTASDETALLE VD " & vbCrLf & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbCrLf & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                    " WHERE V.CODEMPRESA = " & empCodigo _
                    & " And  V.ESTADO = 0 " & vbCrLf & _
                    " AND V.MODALIDADPAGO = 0 " & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                    & " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE DESFAMILIA = 'ACTIVO NO CORRIENTE') " & vbCrLf & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbCrLf & _
                    " UNION ALL " & vbCrLf & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES,  0 TOTALVENTA," & vbCrLf & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbCrLf & _
                    " TOTALVARIAS,  0 TOTALGRANJA, 0 TOTALMATADERO, 0 AS DEVOLUCION, 'VENTAS VARIAS' AS TIPO " & vbCrLf & _
                    " FROM VENTASDETALLE VD " & vbCrLf & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbCrLf & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                    " WHERE V.CODEMPRESA = " & empCodigo _
                    & " And  V.ESTADO = 0 " & vbCrLf & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                    & " AND V.CODSUCURSAL IN (SELECT CODSUCURSAL FROM SUCURSAL s WHERE DESSUCURSAL like '%VARIAS%' AND S.CODSUCURSAL = V.CODSUCURSAL) " & vbCrLf & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE DESFAMILIA = 'ACTIVO NO CORRIENTE') " & vbCrLf & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbCrLf & _
                    " UNION ALL " & vbCrLf & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbCrLf & _
                    " 0 TOTALVENTA, 0 TOTALVARIAS, 0 TOTALGRANJA, " & vbCrLf & _
                    " SUM(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * V.COTIZACION1) TOTALMATADERO, 0 AS DEVOLUCION, 'VENTAS MATADERO' AS TIPO " & vbCrLf & _
                    " FROM VENTASDETALLE VD " & vbCrLf & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbCrLf & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                    " WHERE V.CODEMPRESA = " & empCodigo _
                    & " And  V.ESTADO = 0 " & vbCrLf & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                    & " AND V.CODSUCURSAL IN (SELECT CODSUCURSAL FROM SUCURSAL s WHERE DESSUCURSAL like '%FRIGORIFICO%' " & vbCrLf & _
                    " AND DESSUCURSAL NOT LIKE '%VARIAS%' AND S.CODSUCURSAL = V.CODSUCURSAL) " & vbCrLf & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE DESFAMILIA = 'ACTIVO NO CORRIENTE') " & vbCrLf & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbCrLf & _
                    " UNION ALL " & vbCrLf & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, 0 TOTALVENTA, 0 TOTALVARIAS, " & vbCrLf & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) " & vbCrLf & _
                    " ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbCrLf & _
                    " TOTALGRANJA, 0 TOTALMATADERO, 0 AS DEVOLUCION, 'VENTAS GRANJA' AS TIPO " & vbCrLf & _
                    " FROM VENTASDETALLE VD " & vbCrLf & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbCrLf & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbCrLf & _
                    " WHERE V.CODEMPRESA = " & empCodigo _
                    & " And  V.ESTADO = 0 " & vbCrLf & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") _
                    & " AND V.CODSUCURSAL IN (SELECT CODSUCURSAL FROM SUCURSAL s WHERE DESSUCURSAL like '%granja%' AND S.CODSUCURSAL = V.CODSUCURSAL) " & vbCrLf & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE DESFAMILIA = 'ACTIVO NO CORRIENTE') " & vbCrLf & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbCrLf & _
                    " ORDER BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA) "

            cmd.Connection = cnn
            cmd.CommandText = sql
            ' A timeout of 0 lets the query run without a time limit.
            cmd.CommandTimeout = 0
            ' da is replaced with a new adapter for each query rather than reused.
            da = New SqlDataAdapter(cmd)
            ' Rows are emptied before each Fill so that only this query's rows are summed.
            dt.Clear()
            da.Fill(dt)
            Dim I As Integer

            ' Amounts are accumulated across every year and month returned; they are not separated
            ' by period.
            For I = 0 To dt.Rows.Count - 1

                totaltotal = totaltotal + dt.Rows(I).Item("TOTALVENTA")
                totalgranja = totalgranja + dt.Rows(I).Item("TOTALGRANJA")
                totalvarias = totalvarias + dt.Rows(I).Item("TOTALVARIAS")
                totalmatadero = totalmatadero + dt.Rows(I).Item("TOTALMATADERO")
                totalvariasmatadero = totalvarias + totalmatadero
                ' The salon figure is what remains after granja, varias and matadero. Example:
                ' total 1000, granja 300, varias 100 and matadero 200 give 1000 − 300 − 300 = 400.
                totalcontado = totaltotal - totalgranja - totalvariasmatadero
                ' The query is ordered by year and month, so anio and mes end with the last row's
                ' period, the latest month returned; with no rows they stay 0, which blocks the
                ' sales writes below.
                anio = CInt(dt.Rows(I).Item("ANIO"))
                mes = CInt(dt.Rows(I).Item("MES"))

            Next

            ' The next query returns one row with the sum of IMPORTE × COTIZACION1 for receipts
            ' whose collection form has FLUJO = 0. It then adds one row per receipt with that
            ' receipt's largest VUELTO, so change is counted once however many forms paid the
            ' receipt.
            dt.Rows.Clear()

            '********************************************* COBROS CON FORMA DE COBRO CHEQUES ****************************************************************
            sql = " SELECT ISNULL((SUM(CFC.IMPORTE * CFC.COTIZACION1)),0) as IMPORTECOBRO, 0 AS VUELTO " & vbCrLf & _
                  " FROM CAJAFORMACOBRO CFC " & vbCrLf & _
                  " INNER JOIN CAJAINGRESOS CI ON CFC.CODINGRESO = CI.CODINGRESO    " & vbCrLf & _
                  " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CFC.CODFORCOBRO AND TF.FLUJO = 0    " & vbCrLf & _
                  " WHERE  CI.CODEMPRESA = " & empCodigo _
                  & condiciones.Replace("FECHA", "CI.FECINGRESO") _
                  & " UNION ALL " & vbCrLf & _
                  " SELECT 0 as IMPORTECOBRO, ISNULL(MAX(CI.VUELTO),0) AS VUELTO " & vbCrLf & _
                  " FROM CAJAFORMACOBRO CFC " & vbCrLf & _
                  " INNER JOIN CAJAINGRESOS CI ON CFC.CODINGRESO = CI.CODINGRESO  " & vbCrLf & _
                  " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = CFC.CODFORCOBRO AND TF.FLUJO = 0  " & vbCrLf & _
                  " WHERE  CI.CODEMPRESA = " & empCodigo _
                  & condiciones.Replace("FECHA", "CI.FECINGRESO") _
                  & " GROUP BY CI.CODINGRESO "

            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)
            Dim AAA As Integer
            Dim importedecimal, vueltodecimal As Decimal

            For AAA = 0 To dt.Rows.Count - 1
                vueltodecimal = vueltodecimal + dt.Rows(AAA).Item("VUELTO")
                importedecimal = importedecimal + dt.Rows(AAA).Item("IMPORTECOBRO")
            Next
            ' Net receipts are gross minus change. Example: rows (500, 0), (0, 20) and (0, 0) give
            ' 500 − 20 = 480.
            importedecimal = importedecimal - vueltodecimal

            ' Subtracting receipts can leave the salon total at zero or below, and then its row is
            ' not written.
            totalcontado = totalcontado - importedecimal

            ' Assigning a Decimal to a String formats it with the current culture; the Replace
            ' calls drop dots and turn the comma into a dot, so "1234,5" becomes the literal
            ' 1234.5. The result is correct only when the current culture writes decimals with a
            ' comma.
            granjachar = totalgranja
            granjachar = granjachar.Replace(".", "")
            granjachar = granjachar.Replace(",", ".")

            ' Varias and matadero are written together as one figure under the VENTAS VARIAS code.
            variaschar = totalvariasmatadero
            variaschar = variaschar.Replace(".", "")
            variaschar = variaschar.Replace(",", ".")

            ' condicionchar carries totalcontado for the VENTAS CONTADO SALON write.
            condicionchar = totalcontado
            condicionchar = condicionchar.Replace(".", "")
            condicionchar = condicionchar.Replace(",", ".")

            ' Descripcion_Tabla is given the description "VENTAS GRANJAS" and the company, and its
            ' result is used as CODTIPOFLUJODET in the write below.
            codtflujodet = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                            "DESTIPOFLUJODET", "VENTAS GRANJAS", empCodigo)

            ' A write needs a period and a positive amount; VB's And evaluates all three
            ' comparisons, which is harmless here.
            If anio > 0 And mes > 0 And totalgranja > 0 Then
                sql = ""
                ' Upsert keyed on code, year, month and COMPLEMENTO = 0. An existing row gets the
                ' new TOTALCALCULADO, user, company and GETDATE(); otherwise a row is inserted
                ' with the same values. Re-running for a month overwrites the stored figure
                ' instead of adding to it. The other three writes follow the same pattern.
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                      " WHERE CODTIPOFLUJODET = " & codtflujodet & " AND " & vbCrLf & _
                      " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                      "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & _
                      granjachar & ", " & vbCrLf & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                      "   WHERE CODTIPOFLUJODET = " & codtflujodet & " " & vbCrLf & _
                      "   AND ANIO = " & anio & " AND MES = " & mes _
                      & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                      " END " & vbCrLf & _
                      " ELSE " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                      "   VALUES(" & codtflujodet & ", " & anio & ", " & vbCrLf & _
                      "   " & mes & ", " & granjachar & ", " & _
                      usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                      " END "


                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            codtflujodet2 = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                            "DESTIPOFLUJODET", "VENTAS VARIAS", empCodigo)


            ' Skipped when the varias plus matadero sum is not positive.
            If anio > 0 And mes > 0 And totalvariasmatadero > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                      " WHERE CODTIPOFLUJODET = " & codtflujodet2 & " AND " & vbCrLf & _
                      " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "   UPDATE FLUJODEDATOS SET  " & vbCrLf & _
                      "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & _
                      variaschar & ", " & vbCrLf & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                      "   WHERE CODTIPOFLUJODET = " & codtflujodet2 & " " & vbCrLf & _
                      "   AND ANIO = " & anio & " AND MES = " & mes _
                      & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                      " END " & vbCrLf & _
                      " ELSE " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                      "   VALUES(" & codtflujodet2 & ", " & anio & ", " & vbCrLf & _
                      "   " & mes & ", " & variaschar & ", " & _
                      usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                      " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' This code receives the salon figure computed above.
            codtflujodet3 = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                            "DESTIPOFLUJODET", "VENTAS CONTADO SALON", empCodigo)

            If anio > 0 And mes > 0 And totalcontado > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                      " WHERE CODTIPOFLUJODET = " & codtflujodet3 & " AND " & vbCrLf & _
                      " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                      "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & _
                      condicionchar & ", " & vbCrLf & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                      "   WHERE CODTIPOFLUJODET = " & codtflujodet3 & " " & vbCrLf & _
                      "   AND ANIO = " & anio & " AND MES = " & mes _
                      & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                      " END " & vbCrLf & _
                      " ELSE " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                      "   VALUES(" & codtflujodet3 & ", " & anio & ", " & vbCrLf & _
                      "   " & mes & ", " & condicionchar & ", " & _
                      usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                      " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The period is reset so the card section writes only when its own query returns rows,
            ' never under the sales month.
            mes = 0
            anio = 0
            dt.Rows.Clear()
            '********************************************** Fin Ventas Granja Ventas Contado ***********************************************************



            ''''''''''''''''''''''''''''''''''''''''''''' Cobro de Facturas con Tarjetas '''''''''''''''''''''''''''''''''''''''
            Dim importecobrotarjeta As Decimal
            sql = ""
            ' One row per collection, grouped by year, month and CODCOBRANZA, whose form has FLUJO
            ' = 1. IMPORTE sums the collection's lines, and currency and rate are taken as MAX
            ' within the group. Ordering by ANIO and MES leaves the latest period in anio and mes
            ' after the loop.
            sql = " SELECT MAX(YEAR(C.FECHACOBRO)) AS ANIO, MAX(MONTH(C.FECHACOBRO)) AS MES,  " & vbCrLf & _
                  "MAX(C.MONEDARECIBO) AS CODMONEDA, MAX(C.COTIZACION1MR) AS COTIZACION, " & vbCrLf & _
                  " SUM(C.IMPORTECOBRO) AS IMPORTE  " & vbCrLf & _
                  " FROM COBRANZAS C " & vbCrLf & _
                  "INNER JOIN MONEDA M ON M.CODMONEDA = C.MONEDARECIBO  " & vbCrLf & _
                  " INNER JOIN TIPOFORMACOBRO TF ON TF.CODFORCOBRO = C.CODFORCOBRO " & vbCrLf & _
                  " WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHACOBRO") _
                  & " AND TF.FLUJO = 1 " & vbCrLf & _
                  " GROUP BY YEAR(C.FECHACOBRO), MONTH(C.FECHACOBRO), C.CODCOBRANZA  " & vbCrLf & _
                  "ORDER BY ANIO, MES "

            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)
            Dim ii As Integer

            For ii = 0 To dt.Rows.Count - 1

                ' Currency code 1 is added unchanged; any other is multiplied by COTIZACION and
                ' rounded to a whole number. Example: IMPORTE 12.35 at COTIZACION 3 gives 37.05,
                ' so 37 is added.
                If dt.Rows(ii).Item("CODMONEDA") = 1 Then
                    importecobrotarjeta = importecobrotarjeta + dt.Rows(ii).Item("IMPORTE")
                Else
                    importecobrotarjeta = importecobrotarjeta + Math.Round(dt.Rows(ii).Item("IMPORTE") * dt.Rows(ii).Item("COTIZACION"))
                End If

                ' As with sales, every month returned is summed into one total, which is written
                ' under the last row's period.
                anio = CInt(dt.Rows(ii).Item("ANIO"))
                mes = CInt(dt.Rows(ii).Item("MES"))
            Next

            ' This uses the same culture-dependent conversion to a SQL literal as the sales
            ' totals.
            totaldecimal = importecobrotarjeta
            totaldecimal = totaldecimal.Replace(".", "")
            totaldecimal = totaldecimal.Replace(",", ".")

            ' Card collections are written under the COBRANZAS A CLIENTES code.
            codtflujodet4 = sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                        "DESTIPOFLUJODET", "COBRANZAS A CLIENTES", empCodigo)

            If anio > 0 And mes > 0 And importecobrotarjeta > 0 Then
                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbCrLf & _
                      " WHERE CODTIPOFLUJODET = " & codtflujodet4 & " AND " & vbCrLf & _
                      " ANIO = " & anio & " AND MES = " & mes & " AND COMPLEMENTO = 0) " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "   UPDATE FLUJODEDATOS SET " & vbCrLf & _
                      "      ANIO =  " & anio & ", MES = " & mes & ", TOTALCALCULADO = " & _
                      totaldecimal & ", " & vbCrLf & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , FECGRA = GETDATE() " & vbCrLf & _
                      "   WHERE CODTIPOFLUJODET = " & codtflujodet4 & " " & vbCrLf & _
                      "   AND ANIO = " & anio & " AND MES = " & mes _
                      & "  AND COMPLEMENTO = 0 " & vbCrLf & _
                      " END " & vbCrLf & _
                      " ELSE " & vbCrLf & _
                      " BEGIN " & vbCrLf & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbCrLf & _
                      "   VALUES(" & codtflujodet4 & ", " & anio & ", " & vbCrLf & _
                      "   " & mes & ", " & totaldecimal & ", " & _
                      usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbCrLf & _
                      " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ''''''''''''''''''''' Fin Cobro de Facturas con Tarjetas ''''''''''''''''''''

            myTrans.Commit()
            ' Reached only after every write has run and the transaction has committed.
            Return True
        Catch ex As Exception
            ' Any failure in the queries, lookups, conversions or writes lands here; the message
            ' is shown before the rollback.
            MsgBox(ex.Message)
            Try
                ' Rolling back by the name given in BeginTransaction undoes every write made in
                ' this call.
                myTrans.Rollback("EntradasNormales")
            Catch ex1 As SqlException
                ' If the rollback throws a SqlException, False is returned either way; a rollback
                ' failure of another exception type leaves the method after Finally runs.
                If Not myTrans.Connection Is Nothing Then
                    Return False
                End If
            End Try
            Return False
        Finally
            ' Runs on every exit from the Try, including the returns in Try and Catch, so the
            ' connection from Abrir is handed to Cerrar each time.
            Connect.Cerrar(cnn)
        End Try

    End Function
#End Region

End Class
