Imports Xunit

' 028 GenerarDatosFinancieros: each posting method on rows of March 2024 of its own company.
' Accounts: 11 cash, 13 customers, 21/22 IVA debit/credit, 31 suppliers, 41 sales, 51 stock, 61 cost.
Public Class GenerarDatosFinancierosTests
    ''' <summary>
    ''' Marzo is a ready-made SQL condition on FECHA covering March 2024, passed as text to each
    ''' posting method. Methods that also take Hasta date their postings on that last day, as the
    ''' "31/03" checks show.
    ''' </summary>
    Const Marzo = " AND FECHA BETWEEN '01/03/2024' AND '31/03/2024'", Hasta = "31/03/2024"
    ''' <summary>
    ''' xUnit creates a new instance of the test class for each test, so each test runs on a new
    ''' GenerarDatosFinancieros.
    ''' </summary>
    ReadOnly g As New SentEstadoFinanciero.GenerarDatosFinancieros
    ''' <summary>
    ''' Dia is 15 March 2024, inside Marzo. Tests move it by days or years to place rows inside or
    ''' across a run.
    ''' </summary>
    Shared ReadOnly Dia As New Date(2024, 3, 15)

    ' What every posting reads for company e: its currency without decimals (rate 1 today), IVA 10 %, branch e.
    Shared Sub Base(e As Long)
        ' With DECIMALES 0 and PRIORIDAD 1, amounts in currency e are whole numbers. Currencies
        ' added later with 2 decimals keep cents.
        Fila("MONEDA", "CODEMPRESA, CODMONEDA, DECIMALES, PRIORIDAD", e, e, 0, 1)
        ' The quote is dated Today, so a rate for the current day exists whenever the tests run.
        ' All rates are 1, so amounts pass through unchanged.
        Fila("COTIZACION", "CODEMPRESA, CODMONEDA, FECHA, COTIZACION1VENTA, COTIZACION2VENTA, COTIZACION1COMPRA, COTIZACION2COMPRA", e, e, Today, 1, 1, 1, 1)
        ' COHEFICIENTE 1.1 splits a price with IVA included: 1100 / 1.1 = 1000 net plus 100 tax.
        ' In every expected entry, IVA debits go to CUENTADEBE 21 and IVA credits to CUENTAHABER
        ' 22.
        Fila("IVA", "CODEMPRESA, CODIVA, PORCENTAJEIVA, COHEFICIENTE, CUENTADEBE, CUENTAHABER, NUMIVA", e, e, 10, 1.1, 21, 22, "10")
        Fila("SUCURSAL", "CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA, CODSUCURSALPERTENECE", e, "01", "CENTRAL", e, e)
        ' Document type e carries account 11. Cash sales and withholdings debit it in the expected
        ' entries.
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE, CODEMPRESA, CODPLANCUENTA, COBROS, NCREDITO, NUMTIPOCOMPRO", e, e, 11, 1, 0, "FAC")
        ' Customer e posts to 13. Note that CLIENTES gets no company column.
        Fila("CLIENTES", "CODCLIENTE, APELLIDO, NOMBRE, RUC, CODPLANCUENTA", e, "PEREZ", "ANA", "80001", 13)
        Fila("PROVEEDOR", "CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODPLANCUENTA, CODEMPRESA", e, "P1", "GOMEZ", "LUIS", 31, e)
        Fila("PRODUCTOS", "CODPRODUCTO, CODEMPRESA, CUENTAVENTA, CUENTAMERCADERIA, CUENTACOSTO", e, e, 41, 51, 61)
    End Sub

    ' The lines company e has posted: "account debit credit", by posting and account.
    Shared Function Asiento(e As Long) As String
        ' Lines are ordered by posting, account and debit, so expected strings do not depend on
        ' insert order. The 0.## format drops zero decimals (5200) but keeps cents such as 0,95.
        Return String.Join("; ", Sql("SELECT D.CODPLANCUENTA, D.IMPORTEDEBE, D.IMPORTEHABER FROM MOVIFINANCIERODET D " &
            "INNER JOIN MOVIFINANCIERO M ON M.CODFINANCIERO = D.CODFINANCIERO WHERE M.CODEMPRESA = @P0 " &
            "ORDER BY D.CODFINANCIERO, D.CODPLANCUENTA, D.IMPORTEDEBE", e).Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)} {CDec(r(1)):0.##} {CDec(r(2)):0.##}"))
    End Function

    ' The source codes (column of MOVIFINANCIEROMOVI) that company e's postings point to.
    Shared Function Movi(e As Long, columna As String) As String
        ' The column name is concatenated into the query. Links with a NULL in that column are
        ' skipped, so only one kind of source is listed, in ascending order.
        Return String.Join(" ", Sql("SELECT MM." & columna & " FROM MOVIFINANCIEROMOVI MM INNER JOIN MOVIFINANCIERO M ON M.CODFINANCIERO = MM.CODFINANCIERO " &
            "WHERE M.CODEMPRESA = @P0 AND MM." & columna & " IS NOT NULL ORDER BY 1", e).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
    End Function

    ' The dates of company e's postings.
    Shared Function Fechas(e As Long) As String
        ' One day/month per posting, in the order the postings were created.
        Return String.Join(" ", Sql("SELECT FECHAMOVI FROM MOVIFINANCIERO WHERE CODEMPRESA = @P0 ORDER BY CODFINANCIERO", e).Rows.Cast(Of DataRow)().Select(Function(r) CDate(r(0)).ToString("dd/MM")))
    End Function

    <Fact>
    Public Sub VentasStock()
        Const e = 2801
        Base(e)
        ' A cash sale (15/03) and a credit sale (20/03) of 2 x 1100 with IVA, the cash one with 3000 exempt
        ' more; a void sale of 20/03.
        For v = 1 To 3
            ' v=1 is a cash sale on Dia (MODALIDADPAGO 0). v=2 is a credit sale five days later
            ' (1). v=3 is void (ESTADO 1) on the same day as v=2.
            Fila("VENTAS", "CODVENTA, NUMVENTA, CODMONEDA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, FECHAVENTA, ESTADO, COTIZACION1, COTIZACION2, MODALIDADPAGO, CODEMPRESA",
                 e * 10 + v, "00" & v, e, e, e, e, Dia.AddDays(If(v = 1, 0, 5)), If(v = 3, 1, 0), 1, 1, v - 1, e)
            Fila("VENTASDETALLE", "CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, [DESC], IVA, CANTIDADMINIMA, CANTIDADENVASE", e * 10 + v, e, 2, 1100, 0, 10, 0, 1)
        Next
        ' The cash sale also gets an exempt line (IVA 0) of 1 x 3000.
        Fila("VENTASDETALLE", "CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, [DESC], IVA, CANTIDADMINIMA, CANTIDADENVASE", e * 10 + 1, e, 1, 3000, 0, 0, 0, 1)
        ' The count is 2 because the void sale is left out. Cash: 2200 + 3000 = 5200 to 11.
        ' Credit: 2200 to 13. IVA: 200 + 200 = 400 to 22. Sales: 2000 + 3000 + 2000 = 7000 to 41.
        ' Debits 7400 equal credits 7400.
        Assert.Equal(" -Datos:  2", g.VentasStock(e, 1, 0, Marzo))
        Const esperado = "11 5200 0; 13 2200 0; 22 0 400; 41 0 7000"
        Assert.Equal(esperado, Asiento(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODVENTA"))
        ' The posted sales are linked: a second run posts nothing.
        Assert.Equal(" -Sin Datos.", g.VentasStock(e, 1, 0, Marzo))
        Assert.Equal(esperado, Asiento(e))

        ' A credit sale of 10,50 with IVA in a currency with 2 decimals, at a rate of 7,25: the cents stay.
        Const e2 = 2815
        Base(e2)
        ' A second currency with 2 decimals and priority 2. The sale below uses it, and the call
        ' passes 2 as the decimals argument.
        Fila("MONEDA", "CODEMPRESA, CODMONEDA, DECIMALES, PRIORIDAD", e2, e2 * 10, 2, 2)
        Fila("VENTAS", "CODVENTA, NUMVENTA, CODMONEDA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, FECHAVENTA, ESTADO, COTIZACION1, COTIZACION2, MODALIDADPAGO, CODEMPRESA",
             e2, "001", e2 * 10, e2, e2, e2, Dia, 0, 1, 7.25, 1, e2)
        Fila("VENTASDETALLE", "CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, [DESC], IVA, CANTIDADMINIMA, CANTIDADENVASE", e2, e2, 1, 10.5, 0, 10, 0, 1)
        Assert.Equal(" -Datos:  1", g.VentasStock(e2, 1, 2, Marzo))
        ' 10,50 / 1.1 = 9,545…, so the tax rounds to 0,95 and the net to 9,55. 0,95 + 9,55 gives
        ' back the 10,50 owed on 13.
        Assert.Equal("13 10,5 0; 22 0 0,95; 41 0 9,55", Asiento(e2))
        ' The sale's COTIZACION2 of 7,25 is kept on the posting header.
        Assert.Equal(7.25D, CDec(Sql("SELECT MAX(COTIZACION2) FROM MOVIFINANCIERO WHERE CODEMPRESA = @P0", e2).Rows(0)(0)))

        ' Sales in March 2023 and March 2024 in one run: each year's month is posted and linked on its own.
        Const e3 = 2816
        Base(e3)
        For a = 0 To 1
            ' a=0 is a sale in March 2023 at 1100; a=1 is one in March 2024 at 2200.
            Fila("VENTAS", "CODVENTA, NUMVENTA, CODMONEDA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, FECHAVENTA, ESTADO, COTIZACION1, COTIZACION2, MODALIDADPAGO, CODEMPRESA",
                 e3 * 10 + a, "00" & a, e3, e3, e3, e3, Dia.AddYears(a - 1), 0, 1, 1, 1, e3)
            Fila("VENTASDETALLE", "CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, [DESC], IVA, CANTIDADMINIMA, CANTIDADENVASE", e3 * 10 + a, e3, 1, 1100 * (a + 1), 0, 10, 0, 1)
        Next
        Assert.Equal(" -Datos:  2", g.VentasStock(e3, 1, 0, " AND FECHA BETWEEN '01/03/2023' AND '31/03/2024'"))
        ' 1100 splits into 1000 net and 100 tax, 2200 into 2000 and 200. The sale's code appears
        ' only next to each year's customer line; the left join leaves it empty on the tax and
        ' sales lines.
        Assert.Equal({"2023 13 1100 0 " & e3 * 10, "2023 22 0 100 ", "2023 41 0 1000 ", "2024 13 2200 0 " & e3 * 10 + 1, "2024 22 0 200 ", "2024 41 0 2000 "},
                     Filas(Sql("SELECT YEAR(M.FECHAMOVI), D.CODPLANCUENTA, CAST(D.IMPORTEDEBE AS INT), CAST(D.IMPORTEHABER AS INT), MM.CODVENTA FROM MOVIFINANCIERO M " &
                               "INNER JOIN MOVIFINANCIERODET D ON D.CODFINANCIERO = M.CODFINANCIERO LEFT JOIN MOVIFINANCIEROMOVI MM ON MM.CODFINANCIERO = M.CODFINANCIERO " &
                               "WHERE M.CODEMPRESA = @P0 ORDER BY 1, 2", e3)))
    End Sub

    <Fact>
    Public Sub VentasStockConDosTasasCuadra()
        Const e = 2812
        Base(e)
        ' A second IVA code, 5 % with coefficient 1.05, posting to the same accounts 21 and 22.
        Fila("IVA", "CODEMPRESA, CODIVA, PORCENTAJEIVA, COHEFICIENTE, CUENTADEBE, CUENTAHABER, NUMIVA", e, e * 10, 5, 1.05, 21, 22, "5")
        ' A credit sale of 11000 at 10 % and 10500 at 5 %: the customer owes both taxes.
        Fila("VENTAS", "CODVENTA, NUMVENTA, CODMONEDA, CODSUCURSAL, CODCLIENTE, CODCOMPROBANTE, FECHAVENTA, ESTADO, COTIZACION1, COTIZACION2, MODALIDADPAGO, CODEMPRESA",
             e, "001", e, e, e, e, Dia, 0, 1, 1, 1, e)
        For Each t In {10, 5}
            ' 11000 − (10 − t) × 100 gives 11000 at 10 % and 10500 at 5 %.
            Fila("VENTASDETALLE", "CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTABRUTO, [DESC], IVA, CANTIDADMINIMA, CANTIDADENVASE", e, e, 1, 11000 - (10 - t) * 100, 0, t, 0, 1)
        Next
        Assert.Equal(" -Datos:  1", g.VentasStock(e, 1, 0, Marzo))
        ' 11000 / 1.1 = 10000 plus 1000 tax, and 10500 / 1.05 = 10000 plus 500 tax. The customer
        ' owes 21500 = 1500 + 20000.
        Assert.Equal("13 21500 0; 22 0 1500; 41 0 20000", Asiento(e))
    End Sub

    <Fact>
    Public Sub ComprasStock()
        Const e = 2802
        Base(e)
        ' Payment type EFE carries account 11, which the cash purchase is paid from.
        Fila("TIPOPAGO", "CODTIPOPAGO, CODEMPRESA, NUMTIPOPAGO, CODPLANCUENTA", e, e, "EFE", 11)
        ' A cash purchase and a credit purchase of 2 x 1100 with IVA.
        For c = 1 To 2
            ' c=1 is a cash purchase (MODALIDADPAGO 0), c=2 a credit one. Each totals 2000 net +
            ' 200 IVA = 2200.
            Fila("COMPRAS", "CODCOMPRA, NUMCOMPRA, FECHACOMPRA, CODPROVEEDOR, MODALIDADPAGO, CODMONEDA, COTIZACION1, COTIZACION2, CODSUCURSAL, CODCOMPROBANTE, IMPORTACION, TOTALIVA, BASEIMPONIBLE, TOTALCOMPRA, CODEMPRESA",
                 e * 10 + c, "00" & c, Dia, e, c - 1, e, 1, 1, e, e, 0, 200, 2000, 2200, e)
            Fila("COMPRASDETALLE", "CODCOMPRA, CODPRODUCTO, COSTOBRUTO, CANTIDADCOMPRA, IVA, FACTORPROMEDIO", e * 10 + c, e, 1100, 2, 10, 0)
        Next
        ' Only the cash purchase has a payment row, 2200 by type e.
        Fila("COMPRASFORMAPAGO", "CODCOMPRA, CODTIPOPAGO, IMPORTE, COTIZACION1", e * 10 + 1, e, 2200, 1)
        Assert.Equal(" -OK", g.ComprasStock(e, 1, CStr(e), 0, Marzo))
        ' One posting per purchase. The cash one debits 21 200 and 51 2000 against 11 2200. The
        ' credit one debits the same against supplier account 31 2200.
        Assert.Equal("11 0 2200; 21 200 0; 51 2000 0; 21 200 0; 31 0 2200; 51 2000 0", Asiento(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODCOMPRA"))

        ' Credit purchases from two suppliers in one run: each is owed on its own account.
        Const e2 = 2813
        Base(e2)
        ' A second supplier with its own account 32.
        Fila("PROVEEDOR", "CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODPLANCUENTA, CODEMPRESA", e2 * 10, "P2", "ROJAS", "EVA", 32, e2)
        For Each p In {e2, e2 * 10}
            ' Purchase codes are p + 1 (e2+1 and e2*10+1), so they cannot clash with each other's
            ' supplier codes.
            Fila("COMPRAS", "CODCOMPRA, NUMCOMPRA, FECHACOMPRA, CODPROVEEDOR, MODALIDADPAGO, CODMONEDA, COTIZACION1, COTIZACION2, CODSUCURSAL, CODCOMPROBANTE, IMPORTACION, TOTALIVA, BASEIMPONIBLE, TOTALCOMPRA, CODEMPRESA",
                 p + 1, CStr(p), Dia, p, 1, e2, 1, 1, e2, e2, 0, 200, 2000, 2200, e2)
            Fila("COMPRASDETALLE", "CODCOMPRA, CODPRODUCTO, COSTOBRUTO, CANTIDADCOMPRA, IVA, FACTORPROMEDIO", p + 1, e2, 1100, 2, 10, 0)
        Next
        Assert.Equal(" -OK", g.ComprasStock(e2, 1, CStr(e2), 0, Marzo))
        ' Each credit purchase is owed on its own supplier's account, 31 and 32, rather than
        ' merged.
        Assert.Equal("21 200 0; 31 0 2200; 51 2000 0; 21 200 0; 32 0 2200; 51 2000 0", Asiento(e2))
    End Sub

    <Fact>
    Public Sub DevolucionesDeComprasYDeVentas()
        Const e = 2803
        Base(e)
        ' 2 x 1100 with IVA back to the supplier; 2 x 1100 (cost 700) back from the customer.
        Fila("DEVOLUCIONCOMPRA", "CODDEVOLUCION, NUMDEVOLUCION, CODMONEDA, CODSUCURSAL, CODEMPRESA, CODPROVEEDOR, CODCOMPROBANTE, FECHADEVOLUCION, COTIZACION1, COTIZACION2",
             e, "1", e, e, e, e, e, Dia, 1, 1)
        ' 2 x 1100 with IVA included sent back to supplier e.
        Fila("DEVOLUCIONCOMPRADETALLE", "CODDEVOLUCION, CODPRODUCTO, COSTOBRUTO, CANTIDADDEVUELTA, IVA", e, e, 1100, 2, 10)
        Assert.Equal(" -OK.", g.DevolucionesDeCompras(e, 1, 0, e, Marzo))
        ' Reverses a credit purchase. Supplier 31 is debited 2200; stock 51 and IVA 22 are
        ' credited 2000 and 200.
        Assert.Equal("22 0 200; 31 2200 0; 51 0 2000", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODDEVOLUCIONCOMPRA"))
        ' 10,50 with IVA back in a currency with 2 decimals: the IVA keeps its cents and the entry balances.
        Const e2 = 2814
        Base(e2)
        Fila("MONEDA", "CODEMPRESA, CODMONEDA, DECIMALES, PRIORIDAD", e2, e2 * 10, 2, 2)
        Fila("DEVOLUCIONCOMPRA", "CODDEVOLUCION, NUMDEVOLUCION, CODMONEDA, CODSUCURSAL, CODEMPRESA, CODPROVEEDOR, CODCOMPROBANTE, FECHADEVOLUCION, COTIZACION1, COTIZACION2",
             e2, "1", e2 * 10, e2, e2, e2, e2, Dia, 1, 1)
        Fila("DEVOLUCIONCOMPRADETALLE", "CODDEVOLUCION, CODPRODUCTO, COSTOBRUTO, CANTIDADDEVUELTA, IVA", e2, e2, 10.5, 1, 10)
        Assert.Equal(" -OK.", g.DevolucionesDeCompras(e2, 1, 2, e2, Marzo))
        ' 10,5 splits as 9,55 net and 0,95 tax, so 31 debit 10,5 equals the credits.
        Assert.Equal("22 0 0,95; 31 10,5 0; 51 0 9,55", Asiento(e2))
        Fila("DEVOLUCION", "CODDEVOLUCION, NUMDEVOLUCION, CODSUCURSAL, FECHADEVOLUCION, CODCLIENTE, CODCOMPROBANTE, CODEMPRESA, COTIZACION1", e, "1", e, Dia, e, e, e, 1)
        ' Two units at 1100 come back from the customer, with average cost 700 each.
        Fila("DEVOLUCIONDETALLE", "CODDEVOLUCION, CODPRODUCTO, PRECIOBRUTO, CANTIDADDEVUELTA, [DESC], IVA, COSTOPROMEDIO", e, e, 1100, 2, 0, 10, 700)
        Assert.Equal(" -OK.", g.DevolucionesDeVentas(e, 1, 0, e, Marzo))
        ' The first three lines are the purchase return. The sale return debits 41 2000 and 21 200
        ' against 13 2200, then posts the cost back: 51 debit 1400 against 61, 2 x 700.
        Assert.Equal("22 0 200; 31 2200 0; 51 0 2000; 13 0 2200; 21 200 0; 41 2000 0; 51 1400 0; 61 0 1400", Asiento(e))
        ' The return is linked twice, once to its sales posting and once to its cost posting.
        Assert.Equal($"{e} {e}", Movi(e, "CODDEVOLUCION"))

        ' Returns on two days in one run: each is linked once to its sales posting and once to its cost posting.
        For d = 1 To 2
            Fila("DEVOLUCION", "CODDEVOLUCION, NUMDEVOLUCION, CODSUCURSAL, FECHADEVOLUCION, CODCLIENTE, CODCOMPROBANTE, CODEMPRESA, COTIZACION1", e * 10 + d, CStr(d + 1), e, Dia.AddDays(d), e, e, e, 1)
            Fila("DEVOLUCIONDETALLE", "CODDEVOLUCION, CODPRODUCTO, PRECIOBRUTO, CANTIDADDEVUELTA, [DESC], IVA, COSTOPROMEDIO", e * 10 + d, e, 1100, 1, 0, 10, 700)
        Next
        Assert.Equal(" -OK.", g.DevolucionesDeVentas(e, 1, 0, e, Marzo))
        ' Return e, already linked, is not posted again. Each of the two new returns gets its own
        ' pair of links.
        Assert.Equal($"{e} {e} {e * 10 + 1} {e * 10 + 1} {e * 10 + 2} {e * 10 + 2}", Movi(e, "CODDEVOLUCION"))
    End Sub

    <Fact>
    Public Sub CobrosYPagos()
        Const e = 2804
        Base(e)
        ' A receipt of 1000 in cash through till e (cash account 11).
        Fila("TIPOFORMACOBRO", "CODFORCOBRO, NUMFORCOBRO, CODPLANCUENTA", e, "EFE", 11)
        ' The receipt's income row points to till e. Till e maps form EFE to account 11, which the
        ' receipt debits.
        Fila("CAJAINGRESOS", "CODINGRESO, NUMCAJA, CODEMPRESA", e, e, e)
        Fila("CAJA", "NUMCAJA, CODEMPRESA", e, e)
        Fila("CUENTACAJA", "NUMCAJA, CODFORCOBRO, CODPLANCUENTA", e, e, 11)
        Fila("CAJAFACTURASCREDITO", "CODINGRESO, CODCOBRANZA, CODFORCOBRO", e, e, e)
        Fila("COBRANZAS", "CODCOBRANZA, CODCLIENTE, CODFORCOBRO, CODSUCURSAL, CODCOMPROBANTE, NUMCOMPROBANTE, IMPORTECOBRO, COTIZACION1, IMPORTERECIBO, COTIZACION1MR, FECHACOBRO, CODEMPRESA",
             e, e, e, e, e, "7", 1000, 1, 1000, 1, Dia, e)
        Assert.Equal(" -OK.", g.CobrosAClientes(e, 1, 0, e, Marzo))
        ' 1000 received in cash: 11 debited, customer account 13 credited.
        Assert.Equal("11 1000 0; 13 0 1000", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODCOBRANZA"))
        ' A payment of 700 in cash to the supplier.
        Fila("TIPOPAGO", "CODTIPOPAGO, CODEMPRESA, NUMTIPOPAGO, CODPLANCUENTA", e, e, "EFE", 11)
        Fila("PAGANZAS", "CODPAGANZAS, IMPORTE, COTIZACION1, CODPROVEEDOR, CODTIPOPAGO, CODSUCURSAL, CODCOMPROBANTE, NUMCOMPROBANTE, FECHAPAGO, CODEMPRESA",
             e, 700, 1, e, e, e, e, "8", Dia, e)
        Assert.Equal(" -OK.", g.PagosAProveedores(e, 1, 0, e, Marzo))
        ' The payment adds 31 debited and 11 credited for 700, after the receipt's posting.
        Assert.Equal("11 1000 0; 13 0 1000; 11 0 700; 31 700 0", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODPAGANZAS"))
    End Sub

    <Fact>
    Public Sub AjustesPorMortandadYPorInventario()
        Const e = 2805
        Base(e)
        ' Document type AJ- carries account 71, which the mortality adjustment debits.
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE, CODEMPRESA, CODPLANCUENTA, NUMTIPOCOMPRO", e * 10, e, 71, "AJ-")
        ' The concept account 72 appears in no expected line.
        Fila("CONCEPTO", "CODCONCEPTO, CODPLANCUENTA", e, 72)
        ' 3 x 100 dead (AJ-, ESTADO NULL) and 2 x 100 found in the count (ESTADO 1).
        For Each a In {New Object() {1, 0, e * 10, 3, DBNull.Value}, New Object() {2, 1, e, 2, 1}}
            Fila("AJUSTE", "CODAJUSTE, CODSUCURSAL, FECHAAJUSTE, CODCOMPROBANTE, CODCONCEPTO, TIPOAJUSTE, ESTADO, COTIZACION1, CODEMPRESA",
                 e * 10 + a(0), e, Dia, a(2), e, a(1), a(4), 1, e)
            Fila("AJUSTEDETALLE", "CODAJUSTE, CODPRODUCTO, CANTIDADAJUSTE, COSTOPROMEDIO", e * 10 + a(0), e, a(3), 100)
        Next
        Assert.Equal(" -OK.", g.Ajustes(e, 1, 0, e, Marzo, Hasta))
        ' Mortality: 3 x 100 = 300 from stock 51 to 71. Count: 2 x 100 = 200 into 51 against cost
        ' 61.
        Assert.Equal("51 0 300; 51 200 0; 61 0 200; 71 300 0", Asiento(e))
        ' Both adjustments of 15 March land in one posting dated Hasta, not on their own day.
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODAJUSTE"))

        ' A count of December 2023 in a run from December to March: posted on its own month and year.
        Fila("AJUSTE", "CODAJUSTE, CODSUCURSAL, FECHAAJUSTE, CODCOMPROBANTE, CODCONCEPTO, TIPOAJUSTE, ESTADO, COTIZACION1, CODEMPRESA",
             e * 10 + 3, e, New Date(2023, 12, 15), e, e, 1, 1, 1, e)
        Fila("AJUSTEDETALLE", "CODAJUSTE, CODPRODUCTO, CANTIDADAJUSTE, COSTOPROMEDIO", e * 10 + 3, e, 1, 100)
        ' The December count posts 51 100 against 61 100. The March adjustments, already linked,
        ' are not posted again.
        Assert.Equal(" -OK.", g.Ajustes(e, 1, 0, e, " AND FECHA BETWEEN '01/12/2023' AND '31/03/2024'", Hasta))
        Assert.Equal("51 0 300; 51 200 0; 61 0 200; 71 300 0; 51 100 0; 61 0 100", Asiento(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2} {e * 10 + 3}", Movi(e, "CODAJUSTE"))
    End Sub

    <Fact>
    Public Sub TransferenciaDeInsumosALaGranja()
        Const e = 2806
        Base(e)
        ' The destination branch, DEPOSITO.
        Fila("SUCURSAL", "CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA, CODSUCURSALPERTENECE", e * 10, "02", "DEPOSITO", e, e * 10)
        Fila("PRODUCTOS", "CODPRODUCTO, CODEMPRESA, CUENTAMERCADERIA", e * 10, e, 52)
        ' The configuration names product e*10, whose stock account is 52, as the chick product.
        Fila("PRODUCCIONCONFIG", "CODEMPRESA, CODPOLLITO, CODPOLLO", e, e * 10, e * 10 + 1)
        Fila("CONFIGURACION", "CODEMPRESA, CUENTAPOLLOFAENADO, CUENTAVENTAPOLLOFAENADO", e, 53, 42)
        ' 4 x 50 of a supply (stock 51) go to the chicks' account (52).
        Fila("TRANFERENCIA", "CODTRANSFERENCIA, CODSUCURSAL, SUCURSALDESTINO, FECHATRANSFERENCIA, COTIZACION1, CODEMPRESA", e, e, e * 10, Dia, 1, e)
        Fila("TRANSFERENCIASDETALLE", "CODTRANSFERENCIA, CODPRODUCTO, CANTIDADTRANFERENCIA, COSTOPROMEDIO", e, e, 4, 50)
        Assert.Equal(" -OK.", g.Transferencias(e, 1, 0, e, Marzo, Hasta))
        ' 4 x 50 = 200 leaves the supply's stock account 51 and lands on 52, in one posting dated
        ' Hasta.
        Assert.Equal("51 0 200; 52 200 0", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODTRANSFERENCIA"))
    End Sub

    <Fact>
    Public Sub DiferenciaDeCambioPerdida()
        Const e = 2807
        Base(e)
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO", e * 10, e, "DC")
        Fila("TIPOGASTODET", "CODTIPOGASTODET, NUMTIPOGASTODET, CODPLANCUENTA", e, "DCP", 81)
        ' A purchase of document type DC with an exempt total of 150 and an expense detail whose
        ' account is 81.
        Fila("COMPRAS", "CODCOMPRA, NUMCOMPRA, FECHACOMPRA, CODPROVEEDOR, CODMONEDA, CODSUCURSAL, CODCOMPROBANTE, CODTIPOGASTODET, ESTADO, CODCOMPRADIF, CODPAGODIF, TOTALEXENTA, CODEMPRESA",
             e, "9", Dia, e, e, e, e * 10, e, 5, 1, 1, 150, e)
        Assert.Equal(" -OK.", g.DiferenciaCambioMES(e, 1, 0, e, Marzo))
        ' The loss debits 81 and credits supplier account 31 by the exempt total, 150.
        Assert.Equal("31 0 150; 81 150 0", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODCOMPRA"))
    End Sub

    <Fact>
    Public Sub Retenciones()
        Const e = 2808
        Base(e)
        ' The credit goes to the account of the default withholding type.
        If Sql("SELECT 1 FROM TIPORETENCION WHERE PRIORIDAD = 1").Rows.Count = 0 Then Fila("TIPORETENCION", "CODTIPORETEN, PRIORIDAD, CODPLANCUENTA", e, 1, 23)
        Fila("PAGORETENCION", "CODRETEN, NUMRETEN, CODSUCURSAL, CODCOMPROBANTE, FECHAEMISION, IMPORTE, COTIZACION1, ESTADO, CODEMPRESA", e, "5", e, e, Dia, 500, 1, 0, e)
        Assert.Equal(" -OK ", g.Retenciones(e, 1, 0, e, Marzo, Hasta))
        Dim cuenta = Sql("SELECT CODPLANCUENTA FROM TIPORETENCION WHERE PRIORIDAD = 1").Rows(0)(0)
        ' The 500 withheld is debited to 11, the account of document type e, and credited to the
        ' default withholding type's account.
        Assert.Equal($"11 500 0; {cuenta} 0 500", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODRETENCION"))
    End Sub

    <Fact>
    Public Sub ProduccionDeMataderoYDeGraseria()
        Const e = 2809
        Base(e)
        Fila("CONFIGURACION", "CODEMPRESA, CUENTAPOLLOFAENADO", e, 53)
        Fila("PRODUCTOS", "CODPRODUCTO, CODEMPRESA", e * 10, e)
        ' Slaughter: 10 own chickens at 30 and 20 kg bought at 10; a run with a product without account is left out.
        For p = 1 To 2
            Fila("PRODUCCIONMATADERO", "CODPRODUCCION, CODSUCURSAL, FECHAPRODUCCION, COTIZACION1, CODEMPRESA", e * 10 + p, e, Dia, 1, e)
        Next
        ' 10 of the company's own chickens at 30 = 300.
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION, CODPRODUCTO, CANTIDAD, PESO, COSTO", e * 10 + 1, e, 10, 0, 30)
        ' 20 kg bought at 10: CANTIDAD is 0 and CODCOMPRA is set, and the 200 comes from the
        ' weight.
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION, CODPRODUCTO, CANTIDAD, PESO, COSTO, CODCOMPRA", e * 10 + 1, e, 0, 20, 10, 1)
        ' A second run uses product e*10, which has no accounts.
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION, CODPRODUCTO, CANTIDAD, PESO, COSTO", e * 10 + 2, e * 10, 1, 0, 1)
        Assert.Equal(" -OK", g.ProduccionMatadero(e, 1, 0, e, Marzo, Hasta))
        ' 300 + 200 = 500 moves from stock 51 into the slaughtered-chicken account 53. The second
        ' run adds no lines.
        Assert.Equal("51 0 500; 53 500 0", Asiento(e))
        Assert.Equal(CStr(e * 10 + 1), Movi(e, "CODPRODUCCIONMATADERO"))
        ' Rendering: 5 at 40 into the account of family 9.
        Fila("FAMILIA", "CODFAMILIA, NUMFAMILIA", e, "9")
        ' Product e*10+1 puts family e ("9") together with account 54.
        Fila("PRODUCTOS", "CODPRODUCTO, CODEMPRESA, CODFAMILIA, CUENTAMERCADERIA", e * 10 + 1, e, e, 54)
        For p = 1 To 2
            Fila("PRODUCCIONMATADEROSUB", "CODPRODUCCIONSUB, CODSUCURSAL, FECHAPRODSUB, COTIZACION1, CODEMPRESA", e * 10 + p, e, Dia, 1, e)
            ' p=1 renders product e; p=2 renders product e*10, which has no accounts. Each is 5 x
            ' 40.
            Fila("PRODUCCIONMATADEROSUBINGRESO", "CODPRODUCCIONSUB, CODPRODUCTO, CANTIDAD, COSTO", e * 10 + p, If(p = 1, e, e * 10), 5, 40)
        Next
        Assert.Equal(" -OK", g.ProduccionGraseria(e, 1, 0, e, Marzo, Hasta))
        ' 5 x 40 = 200 moves from 51 to 54. Only run e*10+1 is posted and linked.
        Assert.Equal("51 0 500; 53 500 0; 51 0 200; 54 200 0", Asiento(e))
        Assert.Equal(CStr(e * 10 + 1), Movi(e, "CODPRODUCCIONMATADEROSUB"))
    End Sub

    <Fact>
    Public Sub ChequesDepositosSuDeshacerEIngresosPorCuenta()
        ' Bank and credit-type account codes are built from e, so they differ from the accounts
        ' shared by Base.
        Const e = 2810, banco = e * 100 + 12, tipo = e * 100 + 11
        Base(e)
        Fila("CUENTABANCARIA", "CODBANCO, NUMCUENTA, CODPLANCUENTA, CODEMPRESA", e, "CC1", banco, e)
        Fila("TIPODEBITO", "CODTIPODEBITO, CODPLANCUENTA", e, 31)
        Fila("TIPOCREDITO", "CODTIPOCREDITO, CODPLANCUENTA", e, tipo)
        For Each c In {banco, tipo}
            Fila("PLANCUENTAS", "CODPLANCUENTA, NUMPLANCUENTA, CODEMPRESA", c, CStr(c), e)
        Next
        ' A cheque of 600 to the supplier; a deposit of 800 in cheques and 200 in cash.
        Fila("DEBITOS", "CODDEBITO, CODBANCO, NUMCUENTA, CODTIPODEBITO, FECHAVENCIMIENTO, IMPORTE, COTIZACION1, ANULADO, CODEMPRESA", e, e, "CC1", e, Dia, 600, 1, 0, e)
        ' A deposit of 800 in cheques plus 200 in cash (EFECTIVO) into account CC1.
        Fila("CREDITOS", "CODCREDITO, CODBANCO, NUMCUENTA, CODTIPOCREDITO, FECHA, IMPORTE, EFECTIVO, COTIZACION1, CODEMPRESA", e, e, "CC1", e, Dia, 800, 200, 1, e)
        ' Cheques first, on a new GenerarDatosFinancieros.
        Assert.Equal(" -Cheques OK.", g.Cheques(e, 1, 0, e, Marzo))
        Assert.Equal(" -Depósitos OK.", g.Depositos(e, 1, 0, e, Marzo))
        ' The cheque debits supplier type account 31 600 against the bank account. The deposit
        ' debits the bank 800 + 200 = 1000 against the credit type's account.
        Dim esperado = $"31 600 0; {banco} 0 600; {tipo} 0 1000; {banco} 1000 0"
        Assert.Equal(esperado, Asiento(e))
        Assert.Equal($"{e} {e}", Movi(e, "CODDEBITO") & " " & Movi(e, "CODCREDITO"))
        ' Undone, the sources post again.
        Assert.Equal(" Registros eliminados correctamente", g.EliminarDatosFinanaciero(e, Marzo))
        Assert.Equal("", Asiento(e) & Movi(e, "CODDEBITO") & Movi(e, "CODCREDITO"))
        ' A second deletion with nothing left returns a different message instead of failing.
        Assert.Equal("No existen registros a eliminar", g.EliminarDatosFinanaciero(e, Marzo))
        g.Cheques(e, 1, 0, e, Marzo)
        g.Depositos(e, 1, 0, e, Marzo)
        Assert.Equal(esperado, Asiento(e))
        ' The deposit counts as income of both accounts; a second run adds to the month's totals.
        For i = 1 To 2
            ' Each run adds the deposit's 1000 to both accounts' March total, so nothing is
            ' replaced.
            Assert.True(g.IngresosPorCtaContable(Marzo, e, 1))
        Next
        ' After two runs each account shows 2 x 1000 = 2000 for year 2024, month 3.
        Assert.Equal($"{tipo} 2024 3 2000; {banco} 2024 3 2000", String.Join("; ", Sql("SELECT CODPLANCUENTA, ANIO, MES, TOTALCALCULADO FROM DATOSFINANCIEROS " &
            "WHERE CODPLANCUENTA IN (@P0, @P1) ORDER BY CODPLANCUENTA", banco, tipo).Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)} {r(1)} {r(2)} {CDec(r(3)):0.##}")))
    End Sub

    <Fact>
    Public Sub OrdenesDeProduccion()
        Const e = 2811
        Base(e)
        Fila("PRODUCTOS", "CODPRODUCTO, CODEMPRESA, CUENTAMERCADERIA", e * 10, e, 55)
        ' Each kind of order turns 10 x 20 of raw material (51) into its product (55).
        For Each t In {"ORDENPRODUCCION", "ORDENPRODUCCIONDERIVADO", "ORDENPRODUCCIONFABRICA"}
            ' All three order kinds share code e and are read from their own tables.
            Fila(t, "CODORDENPRODUCCION, CODSUCURSAL, FECHAOP, COTIZACION1, CODEMPRESA", e, e, Dia, 1, e)
        Next
        For Each t In {"ORDENPRODUCCIONMATERIAPRIMA", "ORDENPRODUCCIONDERIVADOMATERIAPRIMA"}
            ' Each order uses 10 x 20 of raw material e to make product e*10, whose stock account
            ' is 55.
            Fila(t, "CODORDENPRODUCCION, CODPRODUCTO, CODPRODUCTOMATERIAPRIMA, CANTIDAD, COSTO", e, e * 10, e, 10, 20)
        Next
        Fila("ORDENPRODUCCIONMATERIAPRIMAFABRICA", "CODORDENPRODUCCION, CODPRODUCTOMATERIAPRIMA, CANTIDAD, COSTO", e, e, 10, 20)
        ' The factory order lists its product separately, 1 unit at 200.
        Fila("ORDENPRODUCCIONDETALLEFABRICA", "CODORDENPRODUCCION, CODPRODUCTO, CANTIDAD, COSTO", e, e * 10, 1, 200)
        Assert.Equal(" -Balanceado OK.", g.OrdenProduccionBalanceados(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal(" -Derivados OK.", g.OrdenProduccionDerivados(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal(" -Fábrica OK.", g.OrdenProduccionFabrica(e, 1, 0, e, Marzo, Hasta))
        ' Each order moves 10 x 20 = 200 from 51 to 55, giving three separate postings.
        Assert.Equal("51 0 200; 55 200 0; 51 0 200; 55 200 0; 51 0 200; 55 200 0", Asiento(e))
        Assert.Equal("31/03 31/03 31/03", Fechas(e))
        ' The empty suffix selects CODORDENPRODUCCION. Each order kind is linked through its own
        ' column.
        Assert.Equal($"{e} {e} {e}", String.Join(" ", {"", "DERIVADO", "FABRICA"}.Select(Function(t) Movi(e, "CODORDENPRODUCCION" & t))))
    End Sub
End Class
