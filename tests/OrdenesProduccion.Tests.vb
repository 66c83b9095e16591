Imports Xunit

' Production orders (see Produccion.vb): then the formula of the made product lists its raw
' material with the branch's stock where the product keeps stock (1.000), else with the formula
' quantity times the quantity asked (0,1 * 2), and the branches that hold it.
Public Class OrdenProduccionFabricaTests
    Inherits Produccion
    Const Empresa As Long = 924, B As Long = 9241

    <Fact>
    Public Sub OrdenConsultasAnulacionYMateriaPrimaDeLaFormula()
        Dim orden As New SentOrdenProduccionFabrica.OrdenProduccionFabrica
        CicloOrden(orden, Empresa, B)
        Sql("INSERT INTO PRODUCCIONFORMULAFABRICA (CODFORMULA, CODEMPRESA, ESTADO) VALUES (@P0, @P1, 1)", B, Empresa)
        Sql("INSERT INTO PRODUCCIONFORMULAPRODUCTOFABRICA (CODFORMULA, LINEA, CODPRODUCTO, RENDIMIENTO) VALUES (@P0, 1, @P0 * 10, 80)", B)
        Sql("INSERT INTO PRODUCCIONFORMULADETALLEFABRICA (CODFORMULA, CODLINEA, CODPRODUCTO, CANTIDAD) VALUES (@P0, 1, @P0 * 10 + 1, 0.4), (@P0, 2, @P0 * 10 + 2, 0.1)", B)
        Assert.Equal({1000D, 0.2D}, Columna(orden.DsMateriaPrima(B * 10, B, Empresa, "2"), "STOCK"))
        Assert.Equal({1000D, 0.2D}, Columna(orden.DsMateriaPrimaFormula(B, B, Empresa, "2"), "STOCK"))
        Assert.Equal({1000D}, Columna(orden.DsMateriaPrimaSucursal(B * 10 + 1, B), "CANTIDAD"))
    End Sub
End Class

Public Class OrdenProduccionTests
    Inherits Produccion
    Const Empresa As Long = 932, B As Long = 9321

    <Fact>
    Public Sub OrdenConsultasAnulacionYMateriaPrimaDeLaFormula()
        Dim orden As New SentOrdenProduccion.OrdenProduccion
        CicloOrden(orden, Empresa, B)
        Formula("PRODUCCION", Empresa, B)
        Assert.Equal({1000D, 0.2D}, Columna(orden.DsMateriaPrima(B * 10, B, Empresa, "2"), "STOCK"))
        Assert.Equal({1000D}, Columna(orden.DsMateriaPrimaSucursal(B * 10 + 1, B), "CANTIDAD"))
    End Sub

    ' A raw-material line that fails undoes the stock already put back by the lines before it.
    <Fact>
    Public Sub EliminarQueFallaNoDevuelveStock()
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, ACTUALIZARSTOCK) VALUES (93221, @P0, 1)", Empresa)
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (93221, 9322, 10)")
        Dim materia = Tabla("CODPRODUCTO,CODSUCURSAL,CANTIDAD", {93221, 9322, "5"}, {93221, 9322, "x"})
        Assert.False(New SentOrdenProduccion.OrdenProduccion().Eliminar(0, "1", 9322, 9322, 9322, Dia, "", 9322, "1", "1", Nothing, materia, Ip, 1, Empresa))
        Assert.Equal({10D}, Stock(9322))
    End Sub
End Class

' For a day other than today the stock comes from dbo.FN_STOCK_SUCURSAL, for each branch that
' belongs to the order's: as of that day, so an order of the next day (400,5 of the raw
' material) is not yet taken off.
Public Class OrdenProduccionDerivadoTests
    Inherits Produccion
    Const Empresa As Long = 917, B As Long = 9171

    <Fact>
    Public Sub OrdenConsultasAnulacionYMateriaPrimaDeLaFormula()
        Dim orden As New SentOrdenProduccionDerivado.OrdenProduccionDerivado
        CicloOrden(orden, Empresa, B)
        Formula("PRODUCCIONDERIVADO", Empresa, B)
        orden.Insertar(B, B, B, B, "16/03/2024", "LOTE", B, "1", "1", Tabla("CODPRODUCTO,LIN,CANTIDAD,COSTO,CODFORMULA", {B * 10, 1, "1.000", "1", B}),
                       Tabla("CODPRODUCTO,CODSUCURSAL,LIN,CANTIDAD,COSTO", {B * 10 + 1, B, 1, "400,5", "10"}), Ip, 1, Empresa)
        Assert.Equal({599.5D, 0.2D}, Columna(orden.DsMateriaPrima(B * 10, B, Empresa, "2", "16/03/2024", 0, 0), "STOCK"))
        Assert.Equal({1000D, 0.2D}, Columna(orden.DsMateriaPrima(B * 10, B, Empresa, "2", Dia, 0, 0), "STOCK"))
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, CODSUCURSALPERTENECE) VALUES (@P0 + 1, @P0)", B)
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (@P0 * 10 + 1, @P0 + 1, 30)", B)
        Assert.Equal({B + 1D, 30D, CDec(B), 1000D}, orden.DsMateriaPrimaSucursal(B * 10 + 1, B, Dia, 0, 0).Rows.Cast(Of DataRow)().SelectMany(Function(r) {r("CODSUCURSAL"), r("CANTIDAD")}))
    End Sub
End Class
