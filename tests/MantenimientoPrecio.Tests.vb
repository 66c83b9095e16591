Imports Xunit

Public Class MantenimientoPrecioTests
    Const E As Long = 431

    ' Prices are keyed by product, branch, customer type, currency and priority within the
    ' company; amounts come with "." thousands and "," decimals.
    <Fact>
    Public Sub PreciosAltaConsultaModificacionYBajas()
        ' Every lookup row gets the code 43101, and there is a second customer type and a second
        ' product; product 43102 is seeded with PRODUCTOACTIVO 0.
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (43101, 'S1', 'CENTRAL', @P0); " &
            "INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES) VALUES (43101, 'GS', 'GUARANI', 0); " &
            "INSERT INTO TIPOCLIENTE (CODTIPOCLIENTE, NUMTIPOCLIENTE, DESTIPOCLIENTE) VALUES (43101, 'C1', 'MINORISTA'), (43102, 'C2', 'MAYORISTA'); " &
            "INSERT INTO PRECIOPRIORIDAD (CODPRIORIDAD, NUMPRIORIDAD, DESPRIORIDAD) VALUES (43101, 'P1', 'NORMAL'); " &
            "INSERT INTO IVA (CODIVA, NUMIVA, DESIVA, COHEFICIENTE) VALUES (43101, 'I10', 'IVA 10', 1.1); " &
            "INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO, CODIVA, PRODUCTOACTIVO) VALUES (43101, @P0, 'B1', 'POLLO', 43101, 1), (43102, @P0, 'B2', 'PATO', 43101, 0)", E)
        Dim p As New sentMantenimientoPrecio.sentMantenimientoPrecio
        ' DsRecorrerCodigo yields one row whose first column equals 43101D, so the value comes
        ' back as a Decimal, not a Long.
        Assert.Equal(New Object() {43101D}, p.DsRecorrerCodigo(E).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        Assert.Equal(New Object() {43101D, "B1", "POLLO"}, p.DsRecorrerDescripcion(43101, E).Rows(0).ItemArray)
        Assert.False(p.ExistePrecio("43101", E))

        ' This call and the next differ only in the second argument (43101 against 43102), which
        ' CargarPrecio later shows as customer types C1 and C2.
        Assert.True(p.Insertar(43101, 43101, 43101, 43101, 43101, "1.234,5", 1, E))
        Assert.True(p.Insertar(43101, 43102, 43101, 43101, 43101, "1.000", 1, E))
        ' Modificar finds the row by the same five codes and replaces its amount, so "1.234,5" is
        ' gone and "2.000,75" reads back as 2000,75000.
        Assert.True(p.Modificar(43101, 43101, 43101, 43101, 43101, "2.000,75", 2, E))
        Assert.True(p.ExistePrecio("43101", E))
        ' ExisteDetallePrecio takes its codes in another order: the customer type (43102) comes
        ' fourth, after the company.
        Assert.True(p.ExisteDetallePrecio("43101", 43101, E, 43102, 43101, 43101))
        ' Each row is joined into one string and the list is sorted, so the check does not depend
        ' on row order; COHEFICIENTE 1,10000 is only in the IVA row that the product points to.
        Assert.Equal({"C1 CENTRAL GUARANI NORMAL POLLO 2000,75000 1,10000 0", "C2 CENTRAL GUARANI NORMAL POLLO 1000,00000 1,10000 0"},
                     p.CargarPrecio(43101, 0, E).Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", {"NUMTIPOCLIENTE", "DESSUCURSAL", "DESMONEDA", "DESPRIORIDAD", "DESPRODUCTO", "PRECIOVENTANETO", "COHEFICIENTE", "DECIMALES"}.Select(Function(c) r(c)))).OrderBy(Function(t) t))

        ' Eliminar removes only the C2 row (second argument 43102) and needs no amount; the next
        ' two asserts show the C1 row survives.
        Assert.True(p.Eliminar(43101, 43102, 43101, 43101, 43101, "", 2, E))
        Assert.False(p.ExisteDetallePrecio("43101", 43101, E, 43102, 43101, 43101))
        Assert.True(p.ExisteDetallePrecio("43101", 43101, E, 43101, 43101, 43101))
        ' EliminarTodo for product 43101 clears the remaining price, so ExistePrecio turns false
        ' again.
        Assert.True(p.EliminarTodo(43101, E))
        Assert.False(p.ExistePrecio("43101", E))
    End Sub
End Class
