Imports Xunit

' 028 GenerarDatosFinancieros: each posting method on rows of March 2024 of its own company.
' Accounts: 11 cash, 13 customers, 21/22 IVA debit/credit, 31 suppliers, 41 sales, 51 stock, 61 cost.
Public Class GenerarDatosFinancierosTests
    Const Marzo = " AND FECHA BETWEEN '01/03/2024' AND '31/03/2024'", Hasta = "31/03/2024"
    ReadOnly g As New SentEstadoFinanciero.GenerarDatosFinancieros
    Shared ReadOnly Dia As New Date(2024, 3, 15)

    ' Inserts one row: the table, then column, value, column, value ...
    Shared Sub Fila(tabla As String, ParamArray cv() As Object)
        Dim n = cv.Length \ 2
        Sql("INSERT INTO " & tabla & " (" & String.Join(",", Enumerable.Range(0, n).Select(Function(i) cv(2 * i))) & ") VALUES (" &
            String.Join(",", Enumerable.Range(0, n).Select(Function(i) "@P" & i)) & ")", Enumerable.Range(0, n).Select(Function(i) cv(2 * i + 1)).ToArray())
    End Sub

    ' What every posting reads for company e: its currency without decimals (rate 1 today), IVA 10 %, branch e.
    Shared Sub Base(e As Long)
        Fila("MONEDA", "CODEMPRESA", e, "CODMONEDA", e, "DECIMALES", 0, "PRIORIDAD", 1)
        Fila("COTIZACION", "CODEMPRESA", e, "CODMONEDA", e, "FECHA", Today, "COTIZACION1VENTA", 1, "COTIZACION2VENTA", 1, "COTIZACION1COMPRA", 1, "COTIZACION2COMPRA", 1)
        Fila("IVA", "CODEMPRESA", e, "CODIVA", e, "PORCENTAJEIVA", 10, "COHEFICIENTE", 1.1, "CUENTADEBE", 21, "CUENTAHABER", 22, "NUMIVA", "10")
        Fila("SUCURSAL", "CODSUCURSAL", e, "NUMSUCURSAL", "01", "DESSUCURSAL", "CENTRAL", "CODEMPRESA", e, "CODSUCURSALPERTENECE", e)
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE", e, "CODEMPRESA", e, "CODPLANCUENTA", 11, "COBROS", 1, "NCREDITO", 0, "NUMTIPOCOMPRO", "FAC")
        Fila("CLIENTES", "CODCLIENTE", e, "APELLIDO", "PEREZ", "NOMBRE", "ANA", "RUC", "80001", "CODPLANCUENTA", 13)
        Fila("PROVEEDOR", "CODPROVEEDOR", e, "NUMPROVEEDOR", "P1", "APELLIDO", "GOMEZ", "NOMBRE", "LUIS", "CODPLANCUENTA", 31, "CODEMPRESA", e)
        Fila("PRODUCTOS", "CODPRODUCTO", e, "CODEMPRESA", e, "CUENTAVENTA", 41, "CUENTAMERCADERIA", 51, "CUENTACOSTO", 61)
    End Sub

    ' The lines company e has posted: "account debit credit", by posting and account.
    Shared Function Asiento(e As Long) As String
        Return String.Join("; ", Sql("SELECT D.CODPLANCUENTA, D.IMPORTEDEBE, D.IMPORTEHABER FROM MOVIFINANCIERODET D " &
            "INNER JOIN MOVIFINANCIERO M ON M.CODFINANCIERO = D.CODFINANCIERO WHERE M.CODEMPRESA = @P0 " &
            "ORDER BY D.CODFINANCIERO, D.CODPLANCUENTA, D.IMPORTEDEBE", e).Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)} {CDec(r(1)):0.##} {CDec(r(2)):0.##}"))
    End Function

    ' The source codes (column of MOVIFINANCIEROMOVI) that company e's postings point to.
    Shared Function Movi(e As Long, columna As String) As String
        Return String.Join(" ", Sql("SELECT MM." & columna & " FROM MOVIFINANCIEROMOVI MM INNER JOIN MOVIFINANCIERO M ON M.CODFINANCIERO = MM.CODFINANCIERO " &
            "WHERE M.CODEMPRESA = @P0 AND MM." & columna & " IS NOT NULL ORDER BY 1", e).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
    End Function

    ' The dates of company e's postings.
    Shared Function Fechas(e As Long) As String
        Return String.Join(" ", Sql("SELECT FECHAMOVI FROM MOVIFINANCIERO WHERE CODEMPRESA = @P0 ORDER BY CODFINANCIERO", e).Rows.Cast(Of DataRow)().Select(Function(r) CDate(r(0)).ToString("dd/MM")))
    End Function

    <Fact>
    Public Sub VentasStock()
        Const e = 2801
        Base(e)
        ' A cash sale (15/03) and a credit sale (20/03) of 2 x 1100 with IVA, the cash one with 3000 exempt
        ' more; a void sale of 20/03.
        For v = 1 To 3
            Fila("VENTAS", "CODVENTA", e * 10 + v, "NUMVENTA", "00" & v, "CODMONEDA", e, "CODSUCURSAL", e, "CODCLIENTE", e, "CODCOMPROBANTE", e,
                 "FECHAVENTA", Dia.AddDays(If(v = 1, 0, 5)), "ESTADO", If(v = 3, 1, 0), "COTIZACION1", 1, "COTIZACION2", 1, "MODALIDADPAGO", v - 1, "CODEMPRESA", e)
            Fila("VENTASDETALLE", "CODVENTA", e * 10 + v, "CODPRODUCTO", e, "CANTIDADVENTA", 2, "PRECIOVENTABRUTO", 1100, "[DESC]", 0, "IVA", 10, "CANTIDADMINIMA", 0, "CANTIDADENVASE", 1)
        Next
        Fila("VENTASDETALLE", "CODVENTA", e * 10 + 1, "CODPRODUCTO", e, "CANTIDADVENTA", 1, "PRECIOVENTABRUTO", 3000, "[DESC]", 0, "IVA", 0, "CANTIDADMINIMA", 0, "CANTIDADENVASE", 1)
        Assert.Equal(" -Datos:  2", g.VentasStock(e, 1, 0, Marzo))
        Const esperado = "11 5200 0; 13 2200 0; 22 0 400; 41 0 7000"
        Assert.Equal(esperado, Asiento(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODVENTA"))
        ' The posted sales are linked: a second run posts nothing.
        Assert.Equal(" -Sin Datos.", g.VentasStock(e, 1, 0, Marzo))
        Assert.Equal(esperado, Asiento(e))
    End Sub

    <Fact>
    Public Sub ComprasStock()
        Const e = 2802
        Base(e)
        Fila("TIPOPAGO", "CODTIPOPAGO", e, "CODEMPRESA", e, "NUMTIPOPAGO", "EFE", "CODPLANCUENTA", 11)
        ' A cash purchase and a credit purchase of 2 x 1100 with IVA.
        For c = 1 To 2
            Fila("COMPRAS", "CODCOMPRA", e * 10 + c, "NUMCOMPRA", "00" & c, "FECHACOMPRA", Dia, "CODPROVEEDOR", e, "MODALIDADPAGO", c - 1, "CODMONEDA", e,
                 "COTIZACION1", 1, "COTIZACION2", 1, "CODSUCURSAL", e, "CODCOMPROBANTE", e, "IMPORTACION", 0, "TOTALIVA", 200, "BASEIMPONIBLE", 2000, "TOTALCOMPRA", 2200, "CODEMPRESA", e)
            Fila("COMPRASDETALLE", "CODCOMPRA", e * 10 + c, "CODPRODUCTO", e, "COSTOBRUTO", 1100, "CANTIDADCOMPRA", 2, "IVA", 10, "FACTORPROMEDIO", 0)
        Next
        Fila("COMPRASFORMAPAGO", "CODCOMPRA", e * 10 + 1, "CODTIPOPAGO", e, "IMPORTE", 2200, "COTIZACION1", 1)
        Assert.Equal(" -OK", g.ComprasStock(e, 1, CStr(e), 0, Marzo))
        Assert.Equal("11 0 2200; 21 200 0; 51 2000 0; 21 200 0; 31 0 2200; 51 2000 0", Asiento(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODCOMPRA"))
    End Sub

    <Fact>
    Public Sub DevolucionesDeComprasYDeVentas()
        Const e = 2803
        Base(e)
        ' 2 x 1100 with IVA back to the supplier; 2 x 1100 (cost 700) back from the customer.
        Fila("DEVOLUCIONCOMPRA", "CODDEVOLUCION", e, "NUMDEVOLUCION", "1", "CODMONEDA", e, "CODSUCURSAL", e, "CODEMPRESA", e, "CODPROVEEDOR", e,
             "CODCOMPROBANTE", e, "FECHADEVOLUCION", Dia, "COTIZACION1", 1, "COTIZACION2", 1)
        Fila("DEVOLUCIONCOMPRADETALLE", "CODDEVOLUCION", e, "CODPRODUCTO", e, "COSTOBRUTO", 1100, "CANTIDADDEVUELTA", 2, "IVA", 10)
        Assert.Equal(" -OK.", g.DevolucionesDeCompras(e, 1, 0, e, Marzo))
        Assert.Equal("22 0 200; 31 2200 0; 51 0 2000", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODDEVOLUCIONCOMPRA"))
        Fila("DEVOLUCION", "CODDEVOLUCION", e, "NUMDEVOLUCION", "1", "CODSUCURSAL", e, "FECHADEVOLUCION", Dia, "CODCLIENTE", e, "CODCOMPROBANTE", e, "CODEMPRESA", e, "COTIZACION1", 1)
        Fila("DEVOLUCIONDETALLE", "CODDEVOLUCION", e, "CODPRODUCTO", e, "PRECIOBRUTO", 1100, "CANTIDADDEVUELTA", 2, "[DESC]", 0, "IVA", 10, "COSTOPROMEDIO", 700)
        Assert.Equal(" -OK.", g.DevolucionesDeVentas(e, 1, 0, e, Marzo))
        Assert.Equal("22 0 200; 31 2200 0; 51 0 2000; 13 0 2200; 21 200 0; 41 2000 0; 51 1400 0; 61 0 1400", Asiento(e))
        Assert.Equal($"{e} {e}", Movi(e, "CODDEVOLUCION"))
    End Sub

    <Fact>
    Public Sub CobrosYPagos()
        Const e = 2804
        Base(e)
        ' A receipt of 1000 in cash through till e (cash account 11).
        Fila("TIPOFORMACOBRO", "CODFORCOBRO", e, "NUMFORCOBRO", "EFE", "CODPLANCUENTA", 11)
        Fila("CAJAINGRESOS", "CODINGRESO", e, "NUMCAJA", e, "CODEMPRESA", e)
        Fila("CAJA", "NUMCAJA", e, "CODEMPRESA", e)
        Fila("CUENTACAJA", "NUMCAJA", e, "CODFORCOBRO", e, "CODPLANCUENTA", 11)
        Fila("CAJAFACTURASCREDITO", "CODINGRESO", e, "CODCOBRANZA", e, "CODFORCOBRO", e)
        Fila("COBRANZAS", "CODCOBRANZA", e, "CODCLIENTE", e, "CODFORCOBRO", e, "CODSUCURSAL", e, "CODCOMPROBANTE", e, "NUMCOMPROBANTE", "7",
             "IMPORTECOBRO", 1000, "COTIZACION1", 1, "IMPORTERECIBO", 1000, "COTIZACION1MR", 1, "FECHACOBRO", Dia, "CODEMPRESA", e)
        Assert.Equal(" -OK.", g.CobrosAClientes(e, 1, 0, e, Marzo))
        Assert.Equal("11 1000 0; 13 0 1000", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODCOBRANZA"))
        ' A payment of 700 in cash to the supplier.
        Fila("TIPOPAGO", "CODTIPOPAGO", e, "CODEMPRESA", e, "NUMTIPOPAGO", "EFE", "CODPLANCUENTA", 11)
        Fila("PAGANZAS", "CODPAGANZAS", e, "IMPORTE", 700, "COTIZACION1", 1, "CODPROVEEDOR", e, "CODTIPOPAGO", e, "CODSUCURSAL", e,
             "CODCOMPROBANTE", e, "NUMCOMPROBANTE", "8", "FECHAPAGO", Dia, "CODEMPRESA", e)
        Assert.Equal(" -OK.", g.PagosAProveedores(e, 1, 0, e, Marzo))
        Assert.Equal("11 1000 0; 13 0 1000; 11 0 700; 31 700 0", Asiento(e))
        Assert.Equal(CStr(e), Movi(e, "CODPAGANZAS"))
    End Sub

    <Fact>
    Public Sub AjustesPorMortandadYPorInventario()
        Const e = 2805
        Base(e)
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE", e * 10, "CODEMPRESA", e, "CODPLANCUENTA", 71, "NUMTIPOCOMPRO", "AJ-")
        Fila("CONCEPTO", "CODCONCEPTO", e, "CODPLANCUENTA", 72)
        ' 3 x 100 dead (AJ-, ESTADO NULL) and 2 x 100 found in the count (ESTADO 1).
        For Each a In {New Object() {1, 0, e * 10, 3, DBNull.Value}, New Object() {2, 1, e, 2, 1}}
            Fila("AJUSTE", "CODAJUSTE", e * 10 + a(0), "CODSUCURSAL", e, "FECHAAJUSTE", Dia, "CODCOMPROBANTE", a(2), "CODCONCEPTO", e, "TIPOAJUSTE", a(1),
                 "ESTADO", a(4), "COTIZACION1", 1, "CODEMPRESA", e)
            Fila("AJUSTEDETALLE", "CODAJUSTE", e * 10 + a(0), "CODPRODUCTO", e, "CANTIDADAJUSTE", a(3), "COSTOPROMEDIO", 100)
        Next
        Assert.Equal(" -OK.", g.Ajustes(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal("51 0 300; 51 200 0; 61 0 200; 71 300 0", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal($"{e * 10 + 1} {e * 10 + 2}", Movi(e, "CODAJUSTE"))
    End Sub

    <Fact>
    Public Sub TransferenciaDeInsumosALaGranja()
        Const e = 2806
        Base(e)
        Fila("SUCURSAL", "CODSUCURSAL", e * 10, "NUMSUCURSAL", "02", "DESSUCURSAL", "DEPOSITO", "CODEMPRESA", e, "CODSUCURSALPERTENECE", e * 10)
        Fila("PRODUCTOS", "CODPRODUCTO", e * 10, "CODEMPRESA", e, "CUENTAMERCADERIA", 52)
        Fila("PRODUCCIONCONFIG", "CODEMPRESA", e, "CODPOLLITO", e * 10, "CODPOLLO", e * 10 + 1)
        Fila("CONFIGURACION", "CODEMPRESA", e, "CUENTAPOLLOFAENADO", 53, "CUENTAVENTAPOLLOFAENADO", 42)
        ' 4 x 50 of a supply (stock 51) go to the chicks' account (52).
        Fila("TRANFERENCIA", "CODTRANSFERENCIA", e, "CODSUCURSAL", e, "SUCURSALDESTINO", e * 10, "FECHATRANSFERENCIA", Dia, "COTIZACION1", 1, "CODEMPRESA", e)
        Fila("TRANSFERENCIASDETALLE", "CODTRANSFERENCIA", e, "CODPRODUCTO", e, "CANTIDADTRANFERENCIA", 4, "COSTOPROMEDIO", 50)
        Assert.Equal(" -OK.", g.Transferencias(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal("51 0 200; 52 200 0", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODTRANSFERENCIA"))
    End Sub

    <Fact>
    Public Sub DiferenciaDeCambioPerdida()
        Const e = 2807
        Base(e)
        Fila("TIPOCOMPROBANTE", "CODCOMPROBANTE", e * 10, "CODEMPRESA", e, "NUMTIPOCOMPRO", "DC")
        Fila("TIPOGASTODET", "CODTIPOGASTODET", e, "NUMTIPOGASTODET", "DCP", "CODPLANCUENTA", 81)
        Fila("COMPRAS", "CODCOMPRA", e, "NUMCOMPRA", "9", "FECHACOMPRA", Dia, "CODPROVEEDOR", e, "CODMONEDA", e, "CODSUCURSAL", e, "CODCOMPROBANTE", e * 10,
             "CODTIPOGASTODET", e, "ESTADO", 5, "CODCOMPRADIF", 1, "CODPAGODIF", 1, "TOTALEXENTA", 150, "CODEMPRESA", e)
        Assert.Equal(" -OK.", g.DiferenciaCambioMES(e, 1, 0, e, Marzo))
        Assert.Equal("31 0 150; 81 150 0", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODCOMPRA"))
    End Sub

    <Fact>
    Public Sub Retenciones()
        Const e = 2808
        Base(e)
        ' The credit goes to the account of the default withholding type.
        If Sql("SELECT 1 FROM TIPORETENCION WHERE PRIORIDAD = 1").Rows.Count = 0 Then Fila("TIPORETENCION", "CODTIPORETEN", e, "PRIORIDAD", 1, "CODPLANCUENTA", 23)
        Fila("PAGORETENCION", "CODRETEN", e, "NUMRETEN", "5", "CODSUCURSAL", e, "CODCOMPROBANTE", e, "FECHAEMISION", Dia, "IMPORTE", 500, "COTIZACION1", 1, "ESTADO", 0, "CODEMPRESA", e)
        Assert.Equal(" -OK ", g.Retenciones(e, 1, 0, e, Marzo, Hasta))
        Dim cuenta = Sql("SELECT CODPLANCUENTA FROM TIPORETENCION WHERE PRIORIDAD = 1").Rows(0)(0)
        Assert.Equal($"11 500 0; {cuenta} 0 500", Asiento(e))
        Assert.Equal("31/03", Fechas(e))
        Assert.Equal(CStr(e), Movi(e, "CODRETENCION"))
    End Sub

    <Fact>
    Public Sub ProduccionDeMataderoYDeGraseria()
        Const e = 2809
        Base(e)
        Fila("CONFIGURACION", "CODEMPRESA", e, "CUENTAPOLLOFAENADO", 53)
        Fila("PRODUCTOS", "CODPRODUCTO", e * 10, "CODEMPRESA", e)
        ' Slaughter: 10 own chickens at 30 and 20 kg bought at 10; a run with a product without account is left out.
        For p = 1 To 2
            Fila("PRODUCCIONMATADERO", "CODPRODUCCION", e * 10 + p, "CODSUCURSAL", e, "FECHAPRODUCCION", Dia, "COTIZACION1", 1, "CODEMPRESA", e)
        Next
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION", e * 10 + 1, "CODPRODUCTO", e, "CANTIDAD", 10, "PESO", 0, "COSTO", 30)
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION", e * 10 + 1, "CODPRODUCTO", e, "CANTIDAD", 0, "PESO", 20, "COSTO", 10, "CODCOMPRA", 1)
        Fila("PRODUCCIONMATADEROINGRESO", "CODPRODUCCION", e * 10 + 2, "CODPRODUCTO", e * 10, "CANTIDAD", 1, "PESO", 0, "COSTO", 1)
        Assert.Equal(" -OK", g.ProduccionMatadero(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal("51 0 500; 53 500 0", Asiento(e))
        Assert.Equal(CStr(e * 10 + 1), Movi(e, "CODPRODUCCIONMATADERO"))
        ' Rendering: 5 at 40 into the account of family 9.
        Fila("FAMILIA", "CODFAMILIA", e, "NUMFAMILIA", "9")
        Fila("PRODUCTOS", "CODPRODUCTO", e * 10 + 1, "CODEMPRESA", e, "CODFAMILIA", e, "CUENTAMERCADERIA", 54)
        For p = 1 To 2
            Fila("PRODUCCIONMATADEROSUB", "CODPRODUCCIONSUB", e * 10 + p, "CODSUCURSAL", e, "FECHAPRODSUB", Dia, "COTIZACION1", 1, "CODEMPRESA", e)
            Fila("PRODUCCIONMATADEROSUBINGRESO", "CODPRODUCCIONSUB", e * 10 + p, "CODPRODUCTO", If(p = 1, e, e * 10), "CANTIDAD", 5, "COSTO", 40)
        Next
        Assert.Equal(" -OK", g.ProduccionGraseria(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal("51 0 500; 53 500 0; 51 0 200; 54 200 0", Asiento(e))
        Assert.Equal(CStr(e * 10 + 1), Movi(e, "CODPRODUCCIONMATADEROSUB"))
    End Sub

    <Fact>
    Public Sub ChequesDepositosSuDeshacerEIngresosPorCuenta()
        Const e = 2810, banco = e * 100 + 12, tipo = e * 100 + 11
        Base(e)
        Fila("CUENTABANCARIA", "CODBANCO", e, "NUMCUENTA", "CC1", "CODPLANCUENTA", banco, "CODEMPRESA", e)
        Fila("TIPODEBITO", "CODTIPODEBITO", e, "CODPLANCUENTA", 31)
        Fila("TIPOCREDITO", "CODTIPOCREDITO", e, "CODPLANCUENTA", tipo)
        For Each c In {banco, tipo}
            Fila("PLANCUENTAS", "CODPLANCUENTA", c, "NUMPLANCUENTA", CStr(c), "CODEMPRESA", e)
        Next
        ' A cheque of 600 to the supplier; a deposit of 800 in cheques and 200 in cash.
        Fila("DEBITOS", "CODDEBITO", e, "CODBANCO", e, "NUMCUENTA", "CC1", "CODTIPODEBITO", e, "FECHAVENCIMIENTO", Dia, "IMPORTE", 600, "COTIZACION1", 1, "ANULADO", 0, "CODEMPRESA", e)
        Fila("CREDITOS", "CODCREDITO", e, "CODBANCO", e, "NUMCUENTA", "CC1", "CODTIPOCREDITO", e, "FECHA", Dia, "IMPORTE", 800, "EFECTIVO", 200, "COTIZACION1", 1, "CODEMPRESA", e)
        ' Cheques first, on a new GenerarDatosFinancieros.
        Assert.Equal(" -Cheques OK.", g.Cheques(e, 1, 0, e, Marzo))
        Assert.Equal(" -Depósitos OK.", g.Depositos(e, 1, 0, e, Marzo))
        Dim esperado = $"31 600 0; {banco} 0 600; {tipo} 0 1000; {banco} 1000 0"
        Assert.Equal(esperado, Asiento(e))
        Assert.Equal($"{e} {e}", Movi(e, "CODDEBITO") & " " & Movi(e, "CODCREDITO"))
        ' Undone, the sources post again.
        Assert.Equal(" Registros eliminados correctamente", g.EliminarDatosFinanaciero(e, Marzo))
        Assert.Equal("", Asiento(e) & Movi(e, "CODDEBITO") & Movi(e, "CODCREDITO"))
        Assert.Equal("No existen registros a eliminar", g.EliminarDatosFinanaciero(e, Marzo))
        g.Cheques(e, 1, 0, e, Marzo)
        g.Depositos(e, 1, 0, e, Marzo)
        Assert.Equal(esperado, Asiento(e))
        ' The deposit counts as income of both accounts; a second run adds to the month's totals.
        For i = 1 To 2
            Assert.True(g.IngresosPorCtaContable(Marzo, e, 1))
        Next
        Assert.Equal($"{tipo} 2024 3 2000; {banco} 2024 3 2000", String.Join("; ", Sql("SELECT CODPLANCUENTA, ANIO, MES, TOTALCALCULADO FROM DATOSFINANCIEROS " &
            "WHERE CODPLANCUENTA IN (@P0, @P1) ORDER BY CODPLANCUENTA", banco, tipo).Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)} {r(1)} {r(2)} {CDec(r(3)):0.##}")))
    End Sub

    <Fact>
    Public Sub OrdenesDeProduccion()
        Const e = 2811
        Base(e)
        Fila("PRODUCTOS", "CODPRODUCTO", e * 10, "CODEMPRESA", e, "CUENTAMERCADERIA", 55)
        ' Each kind of order turns 10 x 20 of raw material (51) into its product (55).
        For Each t In {"ORDENPRODUCCION", "ORDENPRODUCCIONDERIVADO", "ORDENPRODUCCIONFABRICA"}
            Fila(t, "CODORDENPRODUCCION", e, "CODSUCURSAL", e, "FECHAOP", Dia, "COTIZACION1", 1, "CODEMPRESA", e)
        Next
        For Each t In {"ORDENPRODUCCIONMATERIAPRIMA", "ORDENPRODUCCIONDERIVADOMATERIAPRIMA"}
            Fila(t, "CODORDENPRODUCCION", e, "CODPRODUCTO", e * 10, "CODPRODUCTOMATERIAPRIMA", e, "CANTIDAD", 10, "COSTO", 20)
        Next
        Fila("ORDENPRODUCCIONMATERIAPRIMAFABRICA", "CODORDENPRODUCCION", e, "CODPRODUCTOMATERIAPRIMA", e, "CANTIDAD", 10, "COSTO", 20)
        Fila("ORDENPRODUCCIONDETALLEFABRICA", "CODORDENPRODUCCION", e, "CODPRODUCTO", e * 10, "CANTIDAD", 1, "COSTO", 200)
        Assert.Equal(" -Balanceado OK.", g.OrdenProduccionBalanceados(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal(" -Derivados OK.", g.OrdenProduccionDerivados(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal(" -Fábrica OK.", g.OrdenProduccionFabrica(e, 1, 0, e, Marzo, Hasta))
        Assert.Equal("51 0 200; 55 200 0; 51 0 200; 55 200 0; 51 0 200; 55 200 0", Asiento(e))
        Assert.Equal("31/03 31/03 31/03", Fechas(e))
        Assert.Equal($"{e} {e} {e}", String.Join(" ", {"", "DERIVADO", "FABRICA"}.Select(Function(t) Movi(e, "CODORDENPRODUCCION" & t))))
    End Sub
End Class
