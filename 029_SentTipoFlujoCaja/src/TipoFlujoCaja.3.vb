Imports System.Data.SqlClient
Partial Public Class TipoFlujoCaja

#Region "ENTRADAS NORMALES"

    ''' <summary>
    ''' Builds this company's cash-flow "entradas" for the period in condiciones. Cash sales are
    ''' summed into granja, varias and salon totals, and receipts into a cobranzas total. Each
    ''' positive total is written as one FLUJODEDATOS row with COMPLEMENTO = 0. All writes share one
    ''' transaction, and the function returns True only after the commit succeeds.
    ''' </summary>
    Public Function ActualizarEntradasNormales(ByVal condiciones As String, ByVal empCodigo As Long, ByVal usucodigo As Long) As Boolean
        Dim blnRetorno As Boolean

        ' cnn, myTrans, sql and da are fields of the class shared by its methods, so this method
        ' reassigns them each call. The connection comes already opened from ABD.Abrir and is
        ' handed back to Cerrar in Finally.
        cnn = New SqlClient.SqlConnection
        Dim conexionBD As New BD.ABD
        cnn = conexionBD.Abrir
        Dim cmd As SqlCommand = cnn.CreateCommand
        Dim dt As New DataTable("ENTRADAS")

        ' The transaction name "EntradasNormales" is the same one passed to Rollback in the Catch.
        ' Every ExecuteNonQuery below runs through cmd, which carries this transaction.
        myTrans = cnn.BeginTransaction(IsolationLevel.ReadCommitted, "EntradasNormales")
        cmd.Connection = cnn
        cmd.Transaction = myTrans
        Try

            sql = ""
            ' Four UNION ALL branches share the same filters: company, ESTADO = 0, MODALIDADPAGO =
            ' 0, the period and family not 'A02'. Each branch fills a single total column and
            ' leaves the others 0. condiciones must begin with AND, and every "FECHA" in it
            ' becomes V.FECHAVENTA. Grouping by CANTIDADMINIMA gives the CASE one value per group.
            ' With 0 it sums CANTIDADVENTA*price*rate. Otherwise it uses
            ' CANTIDADMINIMA*CANTIDADENVASE, so 2*12*5*1 = 120. Only the matadero branch skips the
            ' CASE and uses CANTIDADVENTA.
            sql = " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbNewLine & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbNewLine & _
                    " AS TOTALVENTA, 0 TOTALVARIAS, 0 TOTALGRANJA, 0 TOTALMATADERO, 'TODOS' AS TIPO " & vbNewLine & _
                    " FROM VENTASDETALLE VD " & vbNewLine & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbNewLine & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbNewLine & _
                    " WHERE V.CODEMPRESA = " & empCodigo & " And  V.ESTADO = 0 " & vbNewLine & _
                    " AND V.MODALIDADPAGO = 0 " & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE NUMFAMILIA = 'A02') " & vbNewLine & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbNewLine & _
                    " UNION ALL " & vbNewLine & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & _
                    " 0 TOTALVENTA," & vbNewLine & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbNewLine & _
                    " TOTALVARIAS,  0 TOTALGRANJA, 0 TOTALMATADERO, 'VENTAS VARIAS' AS TIPO " & vbNewLine & _
                    " FROM VENTASDETALLE VD " & vbNewLine & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbNewLine & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbNewLine & _
                    " WHERE V.CODEMPRESA = " & empCodigo & " And  V.ESTADO = 0 " & vbNewLine & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                    " AND (SELECT NUMSUCURSAL FROM SUCURSAL WHERE CODSUCURSAL = V.CODSUCURSAL) = '0620' " & vbNewLine & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE NUMFAMILIA = 'A02') " & vbNewLine & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbNewLine & _
                    " UNION ALL " & vbNewLine & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, " & vbNewLine & _
                    " 0 TOTALVENTA, 0 TOTALVARIAS, 0 TOTALGRANJA, SUM(VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO * V.COTIZACION1) TOTALMATADERO, 'VENTAS MATADERO' AS TIPO " & vbNewLine & _
                    " FROM VENTASDETALLE VD " & vbNewLine & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbNewLine & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbNewLine & _
                    " WHERE V.CODEMPRESA = " & empCodigo & " And  V.ESTADO = 0 " & vbNewLine & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                    " AND (SELECT NUMSUCURSAL FROM SUCURSAL WHERE CODSUCURSAL = V.CODSUCURSAL) = '0608' " & vbNewLine & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE NUMFAMILIA = 'A02') " & vbNewLine & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbNewLine & _
                    " UNION ALL " & vbNewLine & _
                    " SELECT YEAR(V.FECHAVENTA) AS ANIO , MONTH(V.FECHAVENTA)AS MES, 0 TOTALVENTA, 0 TOTALVARIAS, " & vbNewLine & _
                    " (SELECT CASE VD.CANTIDADMINIMA  WHEN 0 THEN SUM(((VD.CANTIDADVENTA * VD.PRECIOVENTABRUTO) * V.COTIZACION1) ) ELSE SUM(((VD.CANTIDADMINIMA * VD.CANTIDADENVASE) * VD.PRECIOVENTABRUTO) * V.COTIZACION1) END)   " & vbNewLine & _
                    " TOTALGRANJA, 0 TOTALMATADERO, 'VENTAS GRANJA' AS TIPO " & vbNewLine & _
                    " FROM VENTASDETALLE VD " & vbNewLine & _
                    " INNER JOIN VENTAS V ON VD.CODVENTA = V.CODVENTA " & vbNewLine & _
                    " INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = VD.CODPRODUCTO " & vbNewLine & _
                    " WHERE V.CODEMPRESA = " & empCodigo & " And  V.ESTADO = 0 " & vbNewLine & _
                    " AND V.MODALIDADPAGO = 0  " & condiciones.Replace("FECHA", "V.FECHAVENTA") & _
                    " AND (SELECT NUMSUCURSAL FROM SUCURSAL WHERE CODSUCURSAL = V.CODSUCURSAL) = '0609' " & vbNewLine & _
                    " AND P.CODFAMILIA NOT IN (SELECT CODFAMILIA FROM FAMILIA WHERE NUMFAMILIA = 'A02') " & vbNewLine & _
                    " GROUP BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA),VD.CANTIDADMINIMA  " & vbNewLine & _
                    " ORDER BY YEAR(V.FECHAVENTA), MONTH(V.FECHAVENTA) "


            cmd.Connection = cnn
            cmd.CommandText = sql
            ' A CommandTimeout of 0 removes the ADO.NET time limit, so a long aggregation waits
            ' instead of failing.
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)

            Dim colAnio As Integer
            Dim colMes As Integer
            Dim decTotal As Decimal
            Dim decGrabar As Decimal
            Dim strTotal As String
            Dim strEmpleados As String
            Dim strSueldos As String
            Dim intTipoFlujoDetalle As Integer

            Dim decTotalGranja As Decimal
            Dim decTotalVarias As Decimal
            Dim decTotalSalon As Decimal
            Dim decTotalMatadero As Decimal

            Dim decTotalVariasMatadero As Decimal

            ' The totals add up over every returned row, across all months in the period. colAnio
            ' and colMes keep the last row's values, which under the ORDER BY is the latest year
            ' and month. All rows are therefore saved under that single month.
            For i As Integer = 0 To dt.Rows.Count - 1
                decTotalVariasMatadero += dt.Rows(i).Item("TOTALVENTA")
                decTotalGranja += dt.Rows(i).Item("TOTALGRANJA")
                decGrabar += dt.Rows(i).Item("TOTALVARIAS")
                decTotalMatadero += dt.Rows(i).Item("TOTALMATADERO")
                ' The varias figure written to the database includes the matadero branch. With
                ' TOTALVARIAS 150 and TOTALMATADERO 100, decTotalVarias is 250.
                decTotalVarias = decGrabar + decTotalMatadero
                ' The salon figure is what is left of the all-sales total. With TOTALVENTA 1000,
                ' granja 200 and varias 250, salon is 1000 - 200 - 250 = 550.
                decTotalSalon = decTotalVariasMatadero - decTotalGranja - decTotalVarias
                colAnio = dt.Rows(i).Item("ANIO")
                colMes = dt.Rows(i).Item("MES")
            Next

            ' Converting the Decimal to String uses the current culture. The two Replace calls
            ' then turn a form like "1.234,56" into "1234.56", which SQL reads as a numeric
            ' literal. This only holds when the culture groups with "." and uses "," for decimals.
            strTotal = decTotalGranja
            strTotal = strTotal.Replace(".", "")
            strTotal = strTotal.Replace(",", ".")

            strEmpleados = decTotalVarias
            strEmpleados = strEmpleados.Replace(".", "")
            strEmpleados = strEmpleados.Replace(",", ".")

            strSueldos = decTotalSalon
            strSueldos = strSueldos.Replace(".", "")
            strSueldos = strSueldos.Replace(",", ".")

            ' Whatever Descripcion_Tabla returns for the "VENTAS GRANJA" description is used as
            ' CODTIPOFLUJODET for the granja row below.
            intTipoFlujoDetalle = Me.sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                                                                "DESTIPOFLUJODET", "VENTAS GRANJA", empCodigo)


            ' If the query returned no rows, colAnio and colMes stay 0 and nothing is written. A
            ' zero or negative total also skips the write.
            If colAnio > 0 And colMes > 0 And decTotalGranja > 0 Then
                sql = ""
                ' This upsert is keyed on type, ANIO, MES and COMPLEMENTO = 0. An existing granja
                ' row is updated in place, with TOTALCALCULADO, user, company and FECGRA replaced;
                ' otherwise a new row is inserted.
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbNewLine & _
                      " WHERE CODTIPOFLUJODET = " & intTipoFlujoDetalle & " AND " & vbNewLine & _
                      " ANIO = " & colAnio & " AND MES = " & colMes & " AND COMPLEMENTO = 0) " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "   UPDATE FLUJODEDATOS SET " & vbNewLine & _
                      "      ANIO =  " & colAnio & ", MES = " & colMes & ", TOTALCALCULADO = " & strTotal & ", " & vbNewLine & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , " & _
                      "FECGRA = GETDATE() " & vbNewLine & _
                      "   WHERE CODTIPOFLUJODET = " & intTipoFlujoDetalle & " " & vbNewLine & _
                      "   AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 " & vbNewLine & _
                      " END " & vbNewLine & _
                      " ELSE " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, " & _
                        "CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbNewLine & _
                        "   VALUES(" & intTipoFlujoDetalle & ", " & colAnio & ", " & vbNewLine & _
                        "   " & colMes & ", " & strTotal & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbNewLine & _
                        " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            Dim idTipoFlujoDetalleEmpleados As Integer
            idTipoFlujoDetalleEmpleados = Me.sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                                                                "DESTIPOFLUJODET", "VENTAS VARIAS", empCodigo)

            ' Unlike granja, varias and salon first delete the month's COMPLEMENTO = 0 row. The IF
            ' EXISTS that follows then finds nothing inside this transaction, so its INSERT branch
            ' is the one that runs.
            If colAnio > 0 And colMes > 0 And decTotalVarias > 0 Then
                sql = ""
                sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleEmpleados & _
                        " AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbNewLine & _
                      " WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleEmpleados & " AND " & vbNewLine & _
                      " ANIO = " & colAnio & " AND MES = " & colMes & " AND COMPLEMENTO = 0) " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "   UPDATE FLUJODEDATOS SET  " & vbNewLine & _
                      "      ANIO =  " & colAnio & ", MES = " & colMes & ", TOTALCALCULADO = " & strEmpleados & ", " & vbNewLine & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , " & _
                      "FECGRA = GETDATE() " & vbNewLine & _
                      "   WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleEmpleados & " " & vbNewLine & _
                      "   AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 " & vbNewLine & _
                      " END " & vbNewLine & _
                      " ELSE " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, " & _
                        "CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbNewLine & _
                        "   VALUES(" & idTipoFlujoDetalleEmpleados & ", " & colAnio & ", " & vbNewLine & _
                        "   " & colMes & ", " & strEmpleados & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbNewLine & _
                        " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            Dim idTipoFlujoDetalleSueldos As Integer
            ' The id comes from the "VENTAS SALON" description, and the row written under it
            ' carries strSueldos, the salon remainder.
            idTipoFlujoDetalleSueldos = Me.sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                                                                "DESTIPOFLUJODET", "VENTAS SALON", empCodigo)

            If colAnio > 0 And colMes > 0 And decTotalSalon > 0 Then
                sql = ""
                sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleSueldos & _
                        " AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbNewLine & _
                      " WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleSueldos & " AND " & vbNewLine & _
                      " ANIO = " & colAnio & " AND MES = " & colMes & " AND COMPLEMENTO = 0) " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "   UPDATE FLUJODEDATOS SET " & vbNewLine & _
                      "      ANIO =  " & colAnio & ", MES = " & colMes & ", TOTALCALCULADO = " & strSueldos & ", " & vbNewLine & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , " & _
                      "FECGRA = GETDATE() " & vbNewLine & _
                      "   WHERE CODTIPOFLUJODET = " & idTipoFlujoDetalleSueldos & " " & vbNewLine & _
                      "   AND ANIO = " & colAnio & " AND MES = " & colMes & " AND COMPLEMENTO = 0 " & vbNewLine & _
                      " END " & vbNewLine & _
                      " ELSE " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, " & _
                        "CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbNewLine & _
                        "   VALUES(" & idTipoFlujoDetalleSueldos & ", " & colAnio & ", " & vbNewLine & _
                        "   " & colMes & ", " & strSueldos & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbNewLine & _
                        " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If
            ' The month and year are reset so the check before the cobranzas write reflects only
            ' the rows read by the next query.
            colMes = 0
            colAnio = 0
            ' The sales rows are removed so the receipts loop below sums only cobranza rows.
            dt.Rows.Clear()
            sql = ""

            ' Grouping by CODCOBRANZA yields one row per receipt, with MAX picking that receipt's
            ' values. The MONEDA join keeps only receipts whose currency exists in MONEDA.
            ' condiciones is appended right after the company filter, with FECHA mapped to
            ' C.FECHACOBRO.
            sql = " SELECT MAX(YEAR(C.FECHACOBRO)) AS ANIO, MAX(MONTH(C.FECHACOBRO)) AS MES,  " & vbNewLine & _
                "MAX(C.MONEDARECIBO) AS CODMONEDA, MAX(C.COTIZACION1MR) AS COTIZACION, " & vbNewLine & _
                "MAX(C.IMPORTERECIBO) AS IMPORTE  " & vbNewLine & _
                " FROM COBRANZAS C " & vbNewLine & _
                "INNER JOIN MONEDA M ON M.CODMONEDA = C.MONEDARECIBO  " & vbNewLine & _
                "WHERE C.CODEMPRESA = " & empCodigo & condiciones.Replace("FECHA", "C.FECHACOBRO") & _
                " GROUP BY YEAR(C.FECHACOBRO), MONTH(C.FECHACOBRO), C.CODCOBRANZA  " & vbNewLine & _
                "ORDER BY ANIO, MES "
            cmd.Connection = cnn
            cmd.CommandText = sql
            cmd.CommandTimeout = 0
            da = New SqlDataAdapter(cmd)
            dt.Clear()
            da.Fill(dt)

            Dim strGuarani As String

            For i As Integer = 0 To dt.Rows.Count - 1

                ' Receipts in currency code 1 are added as they are. Any other currency is
                ' multiplied by its rate and rounded to a whole number, so IMPORTE 100 at
                ' COTIZACION 7300 adds 730000. Math.Round defaults to banker's rounding, so a half
                ' goes to the even integer.
                If dt.Rows(i).Item("CODMONEDA") = 1 Then
                    decTotal = decTotal + dt.Rows(i).Item("IMPORTE")
                Else
                    decTotal = decTotal + Math.Round(dt.Rows(i).Item("IMPORTE") * dt.Rows(i).Item("COTIZACION"))
                End If
                ' As with sales, the row is saved under the last, latest, year and month returned,
                ' while decTotal covers every receipt in the period.
                colAnio = dt.Rows(i).Item("ANIO")
                colMes = dt.Rows(i).Item("MES")
            Next

            ' The same culture-dependent conversion as the sales totals is applied, turning the
            ' decimal comma into a point for the SQL literal.
            strGuarani = decTotal
            strGuarani = strGuarani.Replace(".", "")
            strGuarani = strGuarani.Replace(",", ".")

            Dim idTipoFlujoCobranzas As Integer
            idTipoFlujoCobranzas = Me.sentFuncion.Descripcion_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", _
                                                                "DESTIPOFLUJODET", "COBRANZAS A CLIENTES", empCodigo)

            ' decTotal is used only for receipts and starts at 0. An empty period, or one whose
            ' converted amounts sum to zero or less, writes nothing.
            If colAnio > 0 And colMes > 0 And decTotal > 0 Then
                sql = ""
                sql = "DELETE FROM FLUJODEDATOS WHERE CODTIPOFLUJODET = " & idTipoFlujoCobranzas & _
                " AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()

                sql = ""
                sql = " IF EXISTS (SELECT CODTIPOFLUJODET FROM FLUJODEDATOS " & vbNewLine & _
                      " WHERE CODTIPOFLUJODET = " & idTipoFlujoCobranzas & " AND " & vbNewLine & _
                      " ANIO = " & colAnio & " AND MES = " & colMes & " AND COMPLEMENTO = 0) " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "   UPDATE FLUJODEDATOS SET " & vbNewLine & _
                      "      ANIO =  " & colAnio & ", MES = " & colMes & ", TOTALCALCULADO = " & strGuarani & ", " & vbNewLine & _
                      "      CODUSUARIO = " & usucodigo & ", CODEMPRESA = " & empCodigo & " , " & _
                      "FECGRA = GETDATE() " & vbNewLine & _
                      "   WHERE CODTIPOFLUJODET = " & idTipoFlujoCobranzas & " " & vbNewLine & _
                      "   AND ANIO = " & colAnio & " AND MES = " & colMes & "  AND COMPLEMENTO = 0 " & vbNewLine & _
                      " END " & vbNewLine & _
                      " ELSE " & vbNewLine & _
                      " BEGIN " & vbNewLine & _
                      "  INSERT INTO FLUJODEDATOS(CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, " & _
                        "CODUSUARIO, CODEMPRESA, FECGRA, COMPLEMENTO)" & vbNewLine & _
                        "   VALUES(" & idTipoFlujoCobranzas & ", " & colAnio & ", " & vbNewLine & _
                        "   " & colMes & ", " & strGuarani & ", " & usucodigo & ", " & empCodigo & ", GETDATE(), 0) " & vbNewLine & _
                        " END "

                cmd.CommandText = sql
                cmd.ExecuteNonQuery()
            End If

            ' The commit happens only after every write succeeds, so the four cash-flow rows are
            ' saved together or not at all.
            myTrans.Commit()
            blnRetorno = True
        Catch ex As Exception
            ' The error message is shown to the user before rollback. No exception escapes this
            ' method, so callers learn of failure only from the False result.
            MsgBox(ex.Message)
            Try
                ' The rollback uses the transaction's name. If Rollback itself raises a
                ' SqlException, it is caught here and the method still continues to return False.
                myTrans.Rollback("EntradasNormales")
            Catch exsql As SqlException
                If myTrans.Connection IsNot Nothing Then
                    blnRetorno = False
                End If
            End Try

            blnRetorno = False
        Finally
            ' This runs on both success and failure, so the connection from Abrir is always passed
            ' to Cerrar.
            conexionBD.Cerrar(cnn)
        End Try

        ' The result is True only when the Commit line was reached without an exception; any
        ' failure leaves it False.
        Return blnRetorno
    End Function

#End Region


End Class
