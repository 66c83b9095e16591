Imports System.Globalization
Imports Xunit

' 029: flow types and lines, the month's build of FLUJODEDATOS (each test its own company, keys
' 29n.. and year: EliminarDatos clears a month of every company) and the yearly balances.
Public Class TipoFlujoCajaTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own TipoFlujoCaja.
    ''' </summary>
    Private ReadOnly tipo As New SentTipoFlujoCaja.TipoFlujoCaja

    ' A flow type with one line per name; its code, then the lines' codes.
    Private Function Flujo(emp As Long, clase As Integer, ParamArray lineas() As String) As Long()
        ' Insertar returns the new type's code; in these tests the class is 1 for inflow types and
        ' 2 for outflow types.
        Dim f = tipo.Insertar("F" & clase, "FLUJO " & clase, clase, 1, 1, emp)
        For i = 0 To lineas.Length - 1
            ' Each line's number and ORDEN2 are its position from 1, so ordering by ORDEN2 gives
            ' the lines back in the order named.
            tipo.InsertarDet(f, CStr(i + 1), lineas(i), 1, emp, 0, CStr(i + 1), "")
        Next
        ' Element 0 is the type code and element i the i-th named line, so c(1) is the first line.
        Return {f}.Concat(Sql("SELECT CODTIPOFLUJODET FROM TIPOFLUJODET WHERE CODTIPOFLUJO = @P0 AND CODEMPRESA = @P1 ORDER BY ORDEN2", f, emp).Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0)))).ToArray()
    End Function

    ' "line=total" of the month's calculated rows of the flow's lines (line 1 is c(1)).
    Private Function Totales(c() As Long, anio As Integer, mes As Integer) As String
        ' Only calculated rows (COMPLEMENTO 0) of the type for the month; IndexOf from 1 turns
        ' each line code back into its position, and a line with no row is simply missing from the
        ' text.
        Return String.Join(" ", Sql("SELECT D.CODTIPOFLUJODET, D.TOTALCALCULADO FROM FLUJODEDATOS D INNER JOIN TIPOFLUJODET T ON T.CODTIPOFLUJODET = D.CODTIPOFLUJODET " &
                                    "WHERE T.CODTIPOFLUJO = @P0 AND D.ANIO = @P1 AND D.MES = @P2 AND D.COMPLEMENTO = 0 ORDER BY D.CODTIPOFLUJODET", c(0), anio, mes).Rows.Cast(Of DataRow)() _
                                .Select(Function(r) Array.IndexOf(c, CLng(r(0)), 1) & "=" & CDec(r(1)).ToString("0.##", CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Builds the date filter the Actualizar methods take, from the 1st to the month's last day
    ''' written day/month/year; for month 2 of a leap year the last day is 29.
    ''' </summary>
    Private Shared Function Mes(m As Integer, a As Integer) As String
        Return " AND FECHA BETWEEN CAST('01/" & m & "/" & a & "' AS DATETIME ) AND CAST('" & Date.DaysInMonth(a, m) & "/" & m & "/" & a & "' AS DATETIME ) "
    End Function

    <Fact>
    Public Sub TiposYLineasAltasModificacionBajaYConsultas()
        Const Emp As Long = 2901
        ' Types get consecutive codes, which the next line asserts.
        Dim e = tipo.Insertar("E1", "ENTRADAS", 1, 1, 7, Emp), s = tipo.Insertar("S1", "SALIDAS", 2, 2, 7, Emp)
        Assert.Equal(e + 1, s)
        ' The type is found by its number within the company; the new description and the two
        ' numbers are read back below.
        Assert.True(tipo.Modificar("E1", "ENTRADAS NORMALES", 1, 5, 8, Emp))
        Assert.Equal({e, s}, tipo.DsRecorrerCodigo(Emp).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0))))
        Assert.Equal("E1 ENTRADAS NORMALES 1 5", String.Join(" ", tipo.DsRecorrerDescripcion(e, Emp).Tables(0).Rows(0).ItemArray))

        ' Lines sharing a report title share PROYECTA2; a new title takes the next one.
        Assert.Equal(e, tipo.InsertarDet(e, "01", "VENTAS", 7, Emp, 1, "1", "TITULO A"))
        ' A new title, so this line takes the next PROYECTA2.
        tipo.InsertarDet(e, "02", "COBROS", 7, Emp, 0, "2", "TITULO B")
        tipo.InsertarDet(e, "03", "OTROS", 7, Emp, 0, "3", "TITULO A")
        Assert.True(tipo.ModificarDet(e, "02", "COBRANZAS", 8, Emp, 4, "", "TITULO A"))
        Assert.True(tipo.ModificarMARCA("01", "VENTAS", 1, Emp))
        Assert.True(tipo.EliminarDet(e, "03", Emp))
        Assert.True(tipo.GrabarColumnas(CInt(e), 8, Emp, Tabla("Codigo,Descripcion,ORDEN2", {"10", "GASTOS", 9})))

        Dim lineas = tipo.DsRecorrerCodigoDet(Emp, e).Tables(0)
        Assert.Equal(3, lineas.Rows.Count)
        ' String.Join prints decimals in the current culture, so the expected text assumes a comma
        ' separator; Skip(1) drops the first column.
        Assert.Equal("COBRANZAS 0,00000 4 TITULO A", String.Join(" ", tipo.DsRecorrerDescripcionDet(CLng(lineas.Rows(1)(0)), Emp).Tables(0).Rows(0).ItemArray.Skip(1)))
        Dim leidas As New List(Of String)
        ' The reader is disposed by Using; its rows come in ORDEN2 order 1, 4, 9, which the list
        ' comparison relies on.
        Using dr = tipo.DescripcionDet(CInt(e))
            While dr.Read()
                leidas.Add(String.Join(" ", dr("NUMTIPOFLUJODET"), dr("DESTIPOFLUJODET"), dr("PROYECTA"), dr("ORDEN2"), dr("TITULO"), dr("MARCA")))
            End While
        End Using
        Assert.Equal({"01 VENTAS 1,00000 1 TITULO A 1", "02 COBRANZAS 0,00000 4 TITULO A 0", "10 GASTOS 0,00000 9  0"}, leidas)
        Assert.Equal({1, 1}, Sql("SELECT PROYECTA2 FROM TIPOFLUJODET WHERE CODTIPOFLUJO = @P0 AND ORDEN2 < 9 ORDER BY ORDEN2", e).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0))))

        ' Removes the outflow type by its code alone; only the inflow type is left.
        Assert.True(tipo.Eliminar(s))
        Assert.Equal({e}, tipo.DsRecorrerCodigo(Emp).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CLng(r(0))))
    End Sub

    ' Sales by the line of their product's sales account (not void, cash, not fixed assets), the
    ' cash receipts in forms outside the flow (negative) and the collections in forms inside it.
    <Fact>
    Public Sub EntradasNormalesVentasYCobranzas()
        Const Emp As Long = 2902
        Dim c = Flujo(Emp, 1, "VENTAS CARNE", "VENTAS POLLO", "(Cobros sin Flujo de Caja)", "COBRANZAS A CLIENTES")
        Sql("INSERT INTO FLUJODEDATOS (CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, COMPLEMENTO) VALUES (@P0, 2042, 3, 999, 0)", c(2))
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, SUBCUENTA) VALUES (29201, @P0), (29202, @P1)", c(1), c(2))
        Sql("INSERT INTO FAMILIA (CODFAMILIA, DESFAMILIA) VALUES (29201, 'CARNES'), (29202, 'ACTIVO NO CORRIENTE')")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODFAMILIA, CUENTAVENTA) VALUES (29201, 29201, 29201), (29202, 29201, 29202), (29203, 29202, 29201)")
        ' Only the first two sales count: 29203 is void (ESTADO 1), 29204 not cash (MODALIDADPAGO
        ' 1) and 29205 of the next month.
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, FECHAVENTA, ESTADO, MODALIDADPAGO, COTIZACION1) VALUES (29201, @P0, '20420310', 0, 0, 1), " &
            "(29202, @P0, '20420320', 0, 0, 2), (29203, @P0, '20420305', 1, 0, 1), (29204, @P0, '20420306', 0, 1, 1), (29205, @P0, '20420401', 0, 0, 1)", Emp)
        Sql("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, CANTIDADMINIMA, CANTIDADENVASE, PRECIOVENTABRUTO) VALUES " &
            "(29201, 29201, 2, 0, 0, 100), (29201, 29201, 99, 3, 10, 5), (29202, 29202, 1, 0, 0, 60), (29202, 29203, 1, 0, 0, 1000), " &
            "(29203, 29201, 1, 0, 0, 7), (29204, 29201, 1, 0, 0, 7), (29205, 29201, 1, 0, 0, 7)")
        Sql("INSERT INTO TIPOFORMACOBRO (CODFORCOBRO, FLUJO) VALUES (29201, 0), (29202, 1)")
        Sql("INSERT INTO CAJAINGRESOS (CODINGRESO, CODEMPRESA, FECINGRESO, VUELTO) VALUES (29201, @P0, '20420315', 10), (29202, @P0, '20420415', 0)", Emp)
        ' Form 29201 is outside the flow (FLUJO 0), 29202 inside it.
        Sql("INSERT INTO CAJAFORMACOBRO (CODFORCOBRO, CODINGRESO, IMPORTE, COTIZACION1) VALUES (29201, 29201, 80, 1), (29201, 29201, 10, 2), (29202, 29201, 500, 1), (29201, 29202, 40, 1)")
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA) VALUES (29201, @P0)", Emp)
        Sql("INSERT INTO COBRANZAS (CODCOBRANZA, CODEMPRESA, CODFORCOBRO, FECHACOBRO, MONEDARECIBO, COTIZACION1, IMPORTECOBRO) VALUES " &
            "(29201, @P0, 29202, '20420312', 29201, 7000, 2), (29201, @P0, 29202, '20420312', 29201, 7000, 1.5), (29202, @P0, 29201, '20420312', 29201, 7000, 9)", Emp)

        Assert.True(tipo.ActualizarEntradasNormalesconVentasCobranza(Mes(3, 2042), Emp, 1, c(0), "3", "2042"))

        ' 1 = 2 × 100 + 3 × 10 × 5, the minimum times the package taking the place of the 99 sold;
        ' 2 = 60 at rate 2, the fixed-asset product left out; 3 = −(80 + 10 × 2) from the
        ' outside-flow form in the month; 4 = (2 + 1.5) × 7000 from the inside-flow form.
        Assert.Equal("1=350 2=120 3=-100 4=24500", Totales(c, 2042, 3))
    End Sub

    ' Bank credits by their type's line, sales of fixed assets (accounts 1220...) and customer
    ' advances (each receipt once, in guaraníes); another company's line of the same name is left alone.
    <Fact>
    Public Sub EntradasExcepcionales()
        Const Emp As Long = 2903
        ' A line of the same name under another company, so a lookup by name must pick this
        ' company's line.
        Flujo(Emp * 10, 1, "VENTAS DE ACTIVO FIJO")
        Dim c = Flujo(Emp, 1, "CREDITOS BANCARIOS", "APORTES", "VENTAS DE ACTIVO FIJO", "ANTICIPOS DE CLIENTES")
        Sql("INSERT INTO FLUJODEDATOS (CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, COMPLEMENTO) VALUES (@P0, 2043, 5, 9, 0)", c(2))
        Sql("INSERT INTO TIPOCREDITO (CODTIPOCREDITO, CODTIPOFLUJODET) VALUES (29301, @P0), (29302, @P1)", c(1), c(2))
        Sql("INSERT INTO CREDITOS (CODEMPRESA, CODTIPOCREDITO, FECHA, EFECTIVO, IMPORTE, COTIZACION1) VALUES (@P0, 29301, '20430502', 100, 50, 1), " &
            "(@P0, 29301, '20430520', 0, 10, 3), (@P0, 29302, '20430503', 0, 1000, 1), (@P0, 29302, '20430601', 0, 5, 1)", Emp)
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTAANT) VALUES (29301, 1220010001), (29302, 122001)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAMERCADERIA) VALUES (29301, 29301), (29302, 29302)")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, FECHAVENTA, ESTADO, MODALIDADPAGO, COTIZACION1) VALUES (29301, @P0, '20430507', 0, 0, 5000)", Emp)
        Sql("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, PRECIOVENTANETO) VALUES (29301, 29301, 2, 1500), (29301, 29302, 1, 800)")
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA) VALUES (29301, @P0)", Emp)
        ' Receipt 29301 appears twice with TIPCOBRO 0; 29302 has TIPCOBRO 1.
        Sql("INSERT INTO COBRANZAS (CODCOBRANZA, CODEMPRESA, FECHACOBRO, MONEDARECIBO, COTIZACION1MR, IMPORTERECIBO, TIPCOBRO) VALUES " &
            "(29301, @P0, '20430509', 29301, 7000, 1.5, 0), (29301, @P0, '20430509', 29301, 7000, 1.5, 0), (29302, @P0, '20430509', 29301, 7000, 4, 1)", Emp)

        Assert.True(tipo.ActualizarEntradasExepcionales(Mes(5, 2043), Emp, 1, c(0), "5", "2043"))

        ' 1 = 100 + 50 + 10 × 3; 2 = 1000, the next month's 5 left out; 3 = 2 × 1500 + 800,
        ' without the sale's rate of 5000; 4 = 1.5 × 7000, receipt 29301 counted once and the
        ' TIPCOBRO 1 receipt left out.
        Assert.Equal("1=180 2=1000 3=3800 4=10500", Totales(c, 2043, 5))
    End Sub

    ' Cheques paid to suppliers go to the supplier's line (summed per line), other debits to their
    ' type's line, and debits of suppliers without a line to the line of the bought goods' account.
    <Fact>
    Public Sub SalidasNormales()
        Const Emp As Long = 2904
        Dim c = Flujo(Emp, 2, "PROVEEDORES", "IMPUESTOS", "COMBUSTIBLE")
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODTIPOFLUJODET) VALUES (29401, @P0), (29402, NULL)", c(1))
        Sql("INSERT INTO ORDENPAGO (NROORDEN, CODEMPRESA, CODPROVEEDOR, CODCOMPRA) VALUES (29401, @P0, 29401, 29401), (29402, @P0, 29401, NULL), " &
            "(29403, @P0, 29402, 29403), (29404, @P0, 29401, 29402)", Emp)
        Sql("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO) VALUES (29401, 29401), (29401, 29401), (29402, 29402), (29403, 29403)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAMERCADERIA) VALUES (29401, 29401), (29402, 29402), (29403, 29403)")
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTAANT, SUBCUENTA) VALUES (29401, 2110000001, NULL), (29402, 1220000001, NULL), (29403, 5100000001, @P0)", c(3))
        Sql("INSERT INTO TIPODEBITO (CODTIPODEBITO, CODTIPOFLUJODET) VALUES (29401, @P0), (29402, NULL)", c(2))
        ' Debits of type 29402 have no line of their own; a NULL ANULADO counts, ANULADO 1 does
        ' not.
        Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODEMPRESA, CODTIPODEBITO, FECHA, IMPORTE, COTIZACION1, ANULADO) VALUES " &
            "(29401, 29401, @P0, 29402, '20440703', 1000, 1, 0), (29402, 29402, @P0, 29402, '20440704', 250, 2, NULL), (29403, 29403, @P0, 29402, '20440704', 70, 1, 1), " &
            "(29404, 29404, @P0, 29402, '20440704', 80, 1, 0), (29405, 29405, @P0, 29401, '20440705', 300, 1, 0), (29406, 29406, @P0, 29401, '20440706', 200, 1, 0), " &
            "(29407, 29407, @P0, 29402, '20440708', 400, 1, 0)", Emp)
        Sql("INSERT INTO ORDENPAGOCHEQUE (CODDEBITO, NROORDEN, CODEMPRESA) VALUES (29401, 29401, @P0), (29402, 29402, @P0), (29403, 29402, @P0), (29404, 29404, @P0), (29407, 29403, @P0)", Emp)

        Assert.True(tipo.ActualizarSalidasNormalesUltimo(Mes(7, 2044), Emp, 1, c(0), "7", "2044"))

        ' 1 = 1000 + 250 × 2, the annulled 70 and the 80 paid for fixed-asset goods left out, and
        ' 1000 counted once though its purchase has two detail rows; 2 = 300 + 200; 3 = 400
        ' through account 29403.
        Assert.Equal("1=1500 2=500 3=400", Totales(c, 2044, 7))

        ' A payment with cents keeps them; one for goods of a short fixed-asset account (1220001) stays out.
        Sql("INSERT INTO ORDENPAGO (NROORDEN, CODEMPRESA, CODPROVEEDOR, CODCOMPRA) VALUES (29405, @P0, 29401, 29404)", Emp)
        Sql("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO) VALUES (29404, 29404)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAMERCADERIA) VALUES (29404, 29404)")
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTAANT, SUBCUENTA) VALUES (29404, 1220001, NULL)")
        Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODEMPRESA, CODTIPODEBITO, FECHA, IMPORTE, COTIZACION1, ANULADO) VALUES " &
            "(29408, 29408, @P0, 29402, '20440803', 100.25, 1, 0), (29409, 29409, @P0, 29402, '20440804', 700, 1, 0)", Emp)
        ' 100.25 goes through order 29402 of supplier 29401; 700 pays goods of the short account
        ' 1220001.
        Sql("INSERT INTO ORDENPAGOCHEQUE (CODDEBITO, NROORDEN, CODEMPRESA) VALUES (29408, 29402, @P0), (29409, 29405, @P0)", Emp)
        Assert.True(tipo.ActualizarSalidasNormalesUltimo(Mes(8, 2044), Emp, 1, c(0), "8", "2044"))
        Assert.Equal("1=100.25", Totales(c, 2044, 8))
    End Sub

    ' As the normal outflows, plus payments of goods whose debit type has no line (by the cheque's
    ' amount) and cash paid for cash purchases and for paid invoices in cash boxes of the flow.
    <Fact>
    Public Sub GastosOperativos()
        Const Emp As Long = 2905
        Dim c = Flujo(Emp, 2, "ALQUILERES", "SUELDOS", "REPUESTOS", "LIMPIEZA")
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODTIPOFLUJODET) VALUES (29501, @P0), (29502, NULL)", c(1))
        Sql("INSERT INTO ORDENPAGO (NROORDEN, CODEMPRESA, CODPROVEEDOR, CODCOMPRA) VALUES (29501, @P0, 29501, NULL), (29502, @P0, 29502, 29502)", Emp)
        ' Purchase 29503 is cash (MODALIDADPAGO 0); 29504 is not, and is reached only through the
        ' paid invoice.
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODPROVEEDOR, MODALIDADPAGO) VALUES (29503, 29502, 0), (29504, 29502, 1)")
        Sql("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO) VALUES (29502, 29502), (29503, 29503), (29504, 29503)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAMERCADERIA) VALUES (29502, 29502), (29503, 29503)")
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTAANT, SUBCUENTA) VALUES (29502, 5100000002, @P0), (29503, 5100000003, @P1)", c(3), c(4))
        Sql("INSERT INTO TIPODEBITO (CODTIPODEBITO, CODTIPOFLUJODET) VALUES (29501, @P0), (29502, NULL)", c(2))
        Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODEMPRESA, CODTIPODEBITO, FECHA, IMPORTE, COTIZACION1, ANULADO) VALUES " &
            "(29501, 29501, @P0, 29502, '20450801', 800, 1, 0), (29502, 29502, @P0, 29501, '20450802', 100, 1, 0), (29503, 29503, @P0, 29501, '20450803', 50, 1, 0), " &
            "(29504, 29504, @P0, 29502, '20450804', 999, 1, 0)", Emp)
        ' Cheque amounts, not debit amounts, are what the goods' line takes: 70 at rate 2.
        Sql("INSERT INTO ORDENPAGOCHEQUE (CODDEBITO, NROORDEN, CODEMPRESA, IMPORTE, COTIZACION1) VALUES (29501, 29501, @P0, 800, 1), (29504, 29502, @P0, 70, 2)", Emp)
        ' A cash box of a type marked for the flow, whose outflows count.
        Sql("INSERT INTO TIPOCAJA (CODTIPOCAJA, FLUJOCAJA) VALUES (29501, 1)")
        Sql("INSERT INTO CAJA (NUMCAJA, CODTIPOCAJA) VALUES (29501, 29501)")
        Sql("INSERT INTO TIPOEGRESO (CODTIPOEGRESO) VALUES (29501)")
        Sql("INSERT INTO PAGANZAS (CODPAGANZAS) VALUES (29501)")
        Sql("INSERT INTO FACTURAPAGOAFECTADA (CODPAGANZAS, CODCOMPRA) VALUES (29501, 29504)")
        Sql("INSERT INTO CAJAEGRESOS (CODEGRESO, CODEMPRESA, NUMCAJA, CODTIPOEGRESO, CODCOMPRA, CODPAGANZAS, FECHAMOVIMIENTO, IMPORTE, COTIZACION1) VALUES " &
            "(29501, @P0, 29501, 29501, 29503, NULL, '20450810', 60, 1), (29502, @P0, 29501, 29501, NULL, 29501, '20450811', 45, 1)", Emp)

        Assert.True(tipo.ActualizarGastosOperativos(Mes(8, 2045), Emp, 1, c(0), "8", "2045"))

        ' 1 = 800 from the supplier's cheque; 2 = 100 + 50; 3 = 70 × 2 instead of the debit's 999;
        ' 4 = 60 for the cash purchase + 45 paid on invoice 29504, both of goods with account
        ' 29503.
        Assert.Equal("1=800 2=150 3=140 4=105", Totales(c, 2045, 8))

        ' A supplier's cheque and another debit on the same line and month add up.
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODTIPOFLUJODET) VALUES (29503, @P0)", c(2))
        Sql("INSERT INTO ORDENPAGO (NROORDEN, CODEMPRESA, CODPROVEEDOR, CODCOMPRA) VALUES (29503, @P0, 29503, NULL)", Emp)
        Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODEMPRESA, CODTIPODEBITO, FECHA, IMPORTE, COTIZACION1, ANULADO) VALUES " &
            "(29505, 29505, @P0, 29502, '20450901', 30, 1, 0), (29506, 29506, @P0, 29501, '20450902', 100, 1, 0)", Emp)
        Sql("INSERT INTO ORDENPAGOCHEQUE (CODDEBITO, NROORDEN, CODEMPRESA, IMPORTE, COTIZACION1) VALUES (29505, 29503, @P0, 30, 1)", Emp)
        Assert.True(tipo.ActualizarGastosOperativos(Mes(9, 2045), Emp, 1, c(0), "9", "2045"))
        ' 2 = 30 from the cheque + 100 from the typed debit, on one row.
        Assert.Equal("2=130", Totales(c, 2045, 9))
    End Sub

    ' Supplier cheques (added up), other debits by type, debits by the goods' account, purchases of
    ' fixed assets (accounts 1220...) and advances to suppliers paid from cash boxes of the flow;
    ' another company's line of the same name is left alone.
    <Fact>
    Public Sub SalidasExcepcionales()
        Const Emp As Long = 2906
        ' A same-named line under another company, so lookups by name must take this company's.
        Flujo(Emp * 10, 2, "INVERSION EN ACTIVOS FIJOS")
        Dim c = Flujo(Emp, 2, "PRESTAMOS", "DIVIDENDOS", "MAQUINAS", "INVERSION EN ACTIVOS FIJOS", "ANTICIPO A PROVEEDORES")
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, CODTIPOFLUJODET) VALUES (29601, @P0), (29602, NULL)", c(1))
        Sql("INSERT INTO ORDENPAGO (NROORDEN, CODEMPRESA, CODPROVEEDOR, CODCOMPRA) VALUES (29601, @P0, 29601, NULL), (29602, @P0, 29602, 29602), (29603, @P0, 29602, 29603)", Emp)
        Sql("INSERT INTO COMPRASDETALLE (CODCOMPRA, CODPRODUCTO) VALUES (29602, 29602), (29603, 29603)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAMERCADERIA) VALUES (29602, 29602), (29603, 29603)")
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTAANT, SUBCUENTA) VALUES (29602, 5100000004, @P0), (29603, 1220000009, @P1)", c(3), c(4))
        Sql("INSERT INTO TIPODEBITO (CODTIPODEBITO, CODTIPOFLUJODET) VALUES (29601, @P0), (29602, NULL)", c(2))
        ' 29601 and 29602 have no debit type and go by their order's supplier.
        Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODEMPRESA, CODTIPODEBITO, FECHA, IMPORTE, COTIZACION1, ANULADO) VALUES " &
            "(29601, 29601, @P0, NULL, '20460901', 300, 1, 0), (29602, 29602, @P0, NULL, '20460902', 200, 1, 0), (29603, 29603, @P0, 29601, '20460903', 90, 1, 0), " &
            "(29604, 29604, @P0, 29602, '20460904', 75, 1, 0), (29605, 29605, @P0, 29602, '20460905', 1000, 1, 0)", Emp)
        Sql("INSERT INTO ORDENPAGOCHEQUE (CODDEBITO, NROORDEN, CODEMPRESA) VALUES (29601, 29601, @P0), (29602, 29601, @P0), (29604, 29602, @P0), (29605, 29603, @P0)", Emp)
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA) VALUES (29601, @P0)", Emp)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, PAGOS) VALUES (29601, 1)")
        ' An advance of 3 at 7000 in the company's currency, paid out of the flow's cash box
        ' through CAJAEGRESOS.
        Sql("INSERT INTO PAGANZAS (CODPAGANZAS, CODEMPRESA, CODMONEDA, COTIZACION1MR, IMPORTERECIBO, TIPPAGO, CODCOMPROBANTE, FECHAPAGO) VALUES (29601, @P0, 29601, 7000, 3, 0, 29601, '20460912')", Emp)
        Sql("INSERT INTO TIPOCAJA (CODTIPOCAJA, FLUJOCAJA) VALUES (29601, 1)")
        Sql("INSERT INTO CAJA (NUMCAJA, CODTIPOCAJA) VALUES (29601, 29601)")
        Sql("INSERT INTO CAJAEGRESOS (CODEGRESO, CODEMPRESA, NUMCAJA, CODPAGANZAS) VALUES (29601, @P0, 29601, 29601)", Emp)

        Assert.True(tipo.ActualizarSalidasExepcionales(Mes(9, 2046), Emp, 1, c(0), "9", "2046"))

        ' 1 = 300 + 200 added; 2 = 90; 3 = 75 through account 29602; 4 = 1000, fixed-asset goods
        ' counted here unlike in the normal outflows; 5 = 3 × 7000.
        Assert.Equal("1=500 2=90 3=75 4=1000 5=21000", Totales(c, 2046, 9))
    End Sub
    ' The two older builds of the normal inflows: sales split by branch (farm, sundry and
    ' slaughterhouse, the rest the shop's, fixed assets left out) and the month's collections.
    ' The first finds the branches by number and takes every receipt once; the second by name,
    ' takes the shop's sales less the cash received outside the flow, and collections in forms
    ' inside it.
    <Fact>
    Public Sub EntradasNormalesAnteriores()
        Const Emp As Long = 2907
        Dim c = Flujo(Emp, 1, "VENTAS GRANJA", "VENTAS VARIAS", "VENTAS SALON", "COBRANZAS A CLIENTES", "VENTAS GRANJAS", "VENTAS CONTADO SALON")
        ' Branches by number and name: farm, sundry, slaughterhouse, and a shop that is none of
        ' them.
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL) VALUES (29701, '0609', 'GRANJA NORTE'), (29702, '0620', 'VENTAS VARIAS'), (29703, '0608', 'FRIGORIFICO'), (29704, '0001', 'SALON')")
        Sql("INSERT INTO FAMILIA (CODFAMILIA, DESFAMILIA, NUMFAMILIA) VALUES (29701, 'CARNES', 'C1'), (29702, 'ACTIVO NO CORRIENTE', 'A02')")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODFAMILIA) VALUES (29701, 29701), (29702, 29702)")
        Sql("INSERT INTO VENTAS (CODVENTA, CODEMPRESA, CODSUCURSAL, FECHAVENTA, ESTADO, MODALIDADPAGO, COTIZACION1) VALUES (29701, @P0, 29701, '20470110', 0, 0, 1), " &
            "(29702, @P0, 29702, '20470110', 0, 0, 1), (29703, @P0, 29703, '20470110', 0, 0, 1), (29704, @P0, 29704, '20470110', 0, 0, 1)", Emp)
        Sql("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, CANTIDADMINIMA, CANTIDADENVASE, PRECIOVENTABRUTO) VALUES " &
            "(29701, 29701, 3, 0, 0, 100), (29702, 29701, 1, 2, 10, 10), (29703, 29701, 1, 0, 0, 100), (29704, 29701, 4, 0, 0, 100), (29704, 29702, 1, 0, 0, 5000)")
        Sql("INSERT INTO TIPOFORMACOBRO (CODFORCOBRO, FLUJO) VALUES (29701, 0), (29702, 1)")
        Sql("INSERT INTO CAJAINGRESOS (CODINGRESO, CODEMPRESA, FECINGRESO, VUELTO) VALUES (29701, @P0, '20470105', 5)", Emp)
        Sql("INSERT INTO CAJAFORMACOBRO (CODFORCOBRO, CODINGRESO, IMPORTE, COTIZACION1) VALUES (29701, 29701, 50, 1)")
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA) VALUES (29701, @P0)", Emp)
        Sql("INSERT INTO COBRANZAS (CODCOBRANZA, CODEMPRESA, CODFORCOBRO, FECHACOBRO, MONEDARECIBO, COTIZACION1MR, IMPORTERECIBO, IMPORTECOBRO) VALUES " &
            "(29701, @P0, 29702, '20470108', 29701, 7000, 2, 1), (29701, @P0, 29702, '20470108', 29701, 7000, 2, 0.5), (29702, @P0, 29701, '20470108', 29701, 7000, 1, 1)", Emp)

        ' Takes neither a type code nor the month and year texts.
        Assert.True(tipo.ActualizarEntradasNormales(Mes(1, 2047), Emp, 1))
        ' 1 = 3 × 100 from the farm; 2 = 300 is consistent with sundry 2 × 10 × 10 plus the
        ' slaughterhouse's 100; 3 = 4 × 100 from the shop, the 5000 fixed asset left out; 4 = (2 +
        ' 1) × 7000, each receipt once whatever its form.
        Assert.Equal("1=300 2=300 3=400 4=21000", Totales(c, 2047, 1))
        Assert.True(tipo.ActualizarEntradasNormalesconCobranza(Mes(1, 2047), Emp, 1))
        Assert.Equal("1=300 2=300 3=400 4=10500 5=300 6=355", Totales(c, 2047, 1))
    End Sub

    ' EliminarDatos clears the month's calculated rows (complements stay); ProcesarSaldos carries
    ' the opening balance through each month's inflows less outflows (rounded) into MES2-MES12.
    <Fact>
    Public Sub EliminarDatosYProcesarSaldos()
        Const Emp As Long = 2908
        ' One inflow type and two outflow types, one line each.
        Dim e = Flujo(Emp, 1, "VENTAS"), s = Flujo(Emp, 2, "COMPRAS"), g = Flujo(Emp, 2, "GASTOS")
        Sql("INSERT INTO FLUJOCAJAINICIAL (ANIO, CODEMPRESA, SALDOINICIAL) VALUES (2048, @P0, 1000)", Emp)
        Sql("INSERT INTO FLUJODEDATOS (CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, COMPLEMENTO) VALUES (@P0, 2048, 1, 500, 0), (@P0, 2048, 3, 200.4, 0), " &
            "(@P0, 2048, 4, 800, 0), (@P1, 2048, 1, 300, 0), (@P1, 2048, 4, 50, 1), (@P2, 2048, 2, 100, 0)", e(1), s(1), g(1))

        ' Takes only the month and year, so it clears that month for every company.
        Assert.True(tipo.EliminarDatos("4", "2048"))
        ' Of month 4, only the complement of 50 is left.
        Assert.Equal("50 1", String.Join(" ", Sql("SELECT TOTALCALCULADO, COMPLEMENTO FROM FLUJODEDATOS WHERE ANIO = 2048 AND MES = 4").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(0)) & " " & CStr(r(1)))))
        Assert.True(tipo.ProcesarSaldos("2048", Emp))

        Dim saldos = Sql("SELECT MES2, MES3, MES4, MES5, MES6, MES12 FROM FLUJOCAJAINICIAL WHERE ANIO = 2048 AND CODEMPRESA = @P0", Emp).Rows(0).ItemArray
        ' MES2 = 1000 + 500 − 300; MES3 = 1200 − 100; MES4 = 1100 + 200.4 rounded to 1300; MES5 =
        ' 1250 shows month 4's complement on an outflow line is still subtracted; later months
        ' have no rows and carry 1250.
        Assert.Equal({1200D, 1100D, 1300D, 1250D, 1250D, 1250D}, saldos.Select(Function(v) CDec(v)))
    End Sub
End Class
