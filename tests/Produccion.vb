Imports Xunit

' Shared by the tests of production orders (017, 024, 032) and output receipts (009, 026, 030):
' the three orders, and the three receipts, have the same public calls. With a base code b, the
' branch, voucher type, supplier, currency, unit and workstation range all take the code b; the
' products are b*10 (made), b*10+1 (raw, stock kept) and b*10+2 (raw, no stock kept).
Public MustInherit Class Produccion
    Protected Const Dia = "15/03/2024", Ip = "127.0.0.1"

    Protected Shared Function Columna(t As DataTable, nombre As String) As Object()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) r(nombre)).ToArray()
    End Function

    Protected Shared Function Stock(b As Long) As Object()
        Return Columna(Sql("SELECT CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = @P0 ORDER BY CODPRODUCTO", b), "CANTIDAD")
    End Function

    ' The rows the lookups join.
    Private Shared Sub Maestros(e As Long, b As Long)
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA, CODSUCURSALPERTENECE) VALUES (@P0, 'S1', @P2, @P1, @P0)", b, e, "SUC" & b)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, CODEMPRESA, NUMTIPOCOMPRO, DESCOMPROBANTE) VALUES (@P0, @P1, 'OP', 'ORDEN')", b, e)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, CODEMPRESA) VALUES (@P0, 'P1', 'NOM', 'AP', @P1)", b, e)
        Sql("INSERT INTO MONEDA (CODMONEDA, CODEMPRESA, NUMMONEDA, DESMONEDA) VALUES (@P0, @P1, 'GS', 'GUARANI')", b, e)
        Sql("INSERT INTO UNIDADMEDIDA (CODMEDIDA, NUMMEDIDA, DESMEDIDA) VALUES (@P0, 'KG', 'KILO')", b)
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, DESPRODUCTO, CODIGOBARRA, CODMEDIDA, ACTUALIZARSTOCK, ULTIMOCOSTO) VALUES " &
            "(@P0 * 10, @P1, 'ALIMENTO', 'A', @P0, 1, 100), (@P0 * 10 + 1, @P1, 'MAIZ', 'M', @P0, 1, 0), (@P0 * 10 + 2, @P1, 'AGUA', 'W', @P0, 0, 0)", b, e)
    End Sub

    ' The audit trail of the branch: INSERTAR, ELIMINAR of each entry.
    Private Shared Function Auditoria(b As Long) As String
        Return String.Join(" ", Filas(Sql("SELECT INSERTAR, ELIMINAR FROM AUDITORIA WHERE SUCURSAL = @P0 ORDER BY ELIMINAR", "SUC" & b)))
    End Function

    ' An active formula of b*10 (tables PREFIJOFORMULA, PREFIJOFORMULADETALLE): 0,4 of b*10+1, 0,1 of b*10+2.
    Protected Shared Sub Formula(prefijo As String, e As Long, b As Long)
        Sql("INSERT INTO " & prefijo & "FORMULA (CODFORMULA, CODEMPRESA, CODPRODUCTO, ESTADO) VALUES (@P0, @P1, @P0 * 10, 1)", b, e)
        Sql("INSERT INTO " & prefijo & "FORMULADETALLE (CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (@P0, 1, @P0 * 10 + 1, 0.4), (@P0, 2, @P0 * 10 + 2, 0.1)", b)
    End Sub

    ' An order for 1.000 and 500 of b*10 (two lines) from 400,5 of b*10+1 and 100 of b*10+2 takes the
    ' number after the workstation's last (7) and takes the raw material out of stock, once, where
    ' the product keeps stock;
    ' browsed, then cancelled with the browsed raw material, it puts that stock back.
    Protected Shared Sub CicloOrden(orden As Object, e As Long, b As Long)
        Maestros(e, b)
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (@P0 * 10 + 1, @P0, 1000), (@P0 * 10 + 2, @P0, 50)", b)
        Sql("INSERT INTO DETPC (CODCOMPROBANTE, CODEMPRESA, CODSUCURSAL, IP, ULTIMO) VALUES (@P0, @P1, @P0, @P2, 7)", b, e, Ip)
        Dim productos = Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODFORMULA", {b * 10, 1, "1.000", "2.500,5", b}, {b * 10, 2, "500", "2.500,5", b})
        Dim materia = Tabla("CODPRODUCTO,CODSUCURSAL,LIN,CANTIDAD,COSTO", {b * 10 + 1, b, 1, "400,5", "10"}, {b * 10 + 2, b, 2, "100", "5"})

        Dim codigo As Long = orden.Insertar(b, b, b, b, Dia, "LOTE", b, "1", "1", productos, materia, Ip, 1, e)

        Assert.Equal(8D, Sql("SELECT ULTIMO FROM DETPC WHERE CODCOMPROBANTE = @P0", b).Rows(0)(0))
        Assert.Equal({599.5D, 50D}, Stock(b))
        Assert.Equal({codigo}, Columna(orden.DsRecorrerCodigo(e), "CODORDENPRODUCCION").Select(Function(c) CLng(c)))
        Dim cabecera As DataRow = orden.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("8 15/03/2024 AP NOM LOTE SUC" & b, String.Join(" ", {"NUMERO", "FECHA", "PROVEEDOR", "OBSERVACION", "DESSUCURSAL"}.Select(Function(c) cabecera(c))))
        Dim producto As DataRow = orden.DsRecorrerProductos(codigo).Rows(0)
        Assert.Equal({1000D, 2500.5D}, {producto("CANTIDAD"), producto("COSTO")})
        Dim usada As DataTable = orden.DsRecorrerMateriaPrima(codigo)
        Assert.Equal({b * 10D + 1, 400.5D, b * 10D + 2, 100D}, usada.Rows.Cast(Of DataRow)().SelectMany(Function(r) {r("CODPRODUCTO"), r("CANTIDAD")}))

        Assert.True(orden.Eliminar(codigo, "8", b, b, b, Dia, "LOTE", b, "1", "1", productos, usada, Ip, 1, e))
        Assert.Equal({1000D, 50D}, Stock(b))
        Assert.Equal(0, orden.DsRecorrerCodigo(e).Rows.Count)
        Assert.Equal(0, orden.DsRecorrerMateriaPrima(codigo).Rows.Count)
        Assert.Equal("1 0 0 1", Auditoria(b))
    End Sub

    ' Against an order line of 100 of b*10 (order b, number 7, in the tables given), a receipt
    ' of 60 at cost 1.250,5 takes number 1 (the workstation's range has no last number yet), adds
    ' the stock and moves the product's costs; the checks then allow 40 more and no more. Browsed,
    ' then deleted, it takes its stock back and the order is open for 100 again.
    Protected Shared Sub CicloIngreso(ingreso As Object, e As Long, b As Long, ordenes As String, lineas As String)
        Maestros(e, b)
        Dim p = b * 10, estado As Integer
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (@P0, @P1, 5)", p, b)
        Sql("INSERT INTO DETPC (CODCOMPROBANTE, CODEMPRESA, CODSUCURSAL, IP) VALUES (@P0, @P1, @P0, @P2)", b, e, Ip)
        Sql("INSERT INTO " & ordenes & " (CODORDENPRODUCCION, CODCOMPROBANTE, NUMEROOP) VALUES (@P0, @P0, '7')", b)
        Sql("INSERT INTO " & lineas & " (CODORDENPRODUCCION, CODPRODUCTO, CANTIDAD) VALUES (@P0, @P1, 100)", b, p)
        Assert.Equal(100D, CDec(ingreso.DevuelveCantidad(b, p)))
        Assert.Equal("La cantidad ingresada no puede ser mayor a la cantidad producida...", CStr(ingreso.VerificaCantidad(b, p, "100,5", estado)))
        Assert.Equal(1, estado)
        Dim detalle = Tabla("LIN,CODPRODUCTO,Cantidad,Costo,CODORDEN", {1, p, "60", "1.250,5", b})

        Dim codigo As Long = ingreso.Insertar(1, e, b, b, b, b, Dia, b, "1", "1", detalle, Ip)

        Assert.Equal({65D}, Stock(b))
        Assert.Equal({100D, 1250.5D, 1250.5D}, Sql("SELECT COSTOANTERIOR, ULTIMOCOSTO, COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = @P0", p).Rows(0).ItemArray)
        Assert.Equal(40D, CDec(ingreso.DevuelveCantidad(b, p)))
        Assert.Equal("0", CStr(ingreso.VerificaCantidad(b, p, "40", estado)))
        Assert.Equal(0, estado)
        Assert.Equal("La cantidad ingresada no puede ser mayor a la producida mas la que ya fue recibida...", CStr(ingreso.VerificaCantidad(b, p, "40,5", estado)))
        Assert.Equal("No existen Ordenes de Producción para el código ingresado...", CStr(ingreso.VerificaCantidad(b + 1, p, "1", estado)))
        Assert.Contains(CDec(codigo), Columna(ingreso.DsRecorrerCodigo(e), "CODINGRESOPROTER"))
        Dim cabecera As DataRow = ingreso.DsRecorrerDescripcion(codigo).Rows(0)
        Assert.Equal("1 15/03/2024 AP NOM SUC" & b & " GUARANI", String.Join(" ", {"NUMERO", "FECHACOMPROBANTE", "PROVEEDOR", "DESSUCURSAL", "DESMONEDA"}.Select(Function(c) cabecera(c))))
        Dim linea As DataRow = ingreso.DrRecorrerDetalle(codigo).Rows(0)
        Assert.Equal({60D, 1250.5D, "7"}, {linea("CANTIDAD"), linea("COSTO"), linea("NUMERO")})

        Assert.True(ingreso.Eliminar(codigo, "1", 1, e, b, b, b, Dia, b, "1", "1", detalle))
        Assert.Equal({5D}, Stock(b))
        Assert.Equal(100D, CDec(ingreso.DevuelveCantidad(b, p)))
        Assert.Equal(0, ingreso.DsRecorrerDescripcion(codigo).Rows.Count)
        Assert.Equal("1 0 0 1", Auditoria(b))
    End Sub
End Class
