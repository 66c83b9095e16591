Imports Xunit

' The formulas of part 027: feed (PRODUCCIONFORMULA), by-product (PRODUCCIONDERIVADOFORMULA) and
' factory (PRODUCCIONFORMULAFABRICA) formulas. Each test has its company E, its products E*10+1
' (the formula's product) to E*10+3 (ingredients) and its currency E.
Public Class FormulaTests

    ''' <summary>
    ''' Each company e gets the formula product e*10+1 with zero costs, and ingredients e*10+2 and
    ''' e*10+3. MAIZ has previous cost 90 and last cost 100; SOJA has last cost 200. It also gets
    ''' currency e.
    ''' </summary>
    Private Shared Sub Datos(e As Long)
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO, CODMONEDA, COSTOANTERIOR, ULTIMOCOSTO) VALUES " &
            "(@P0 * 10 + 1, @P0, 'B1', 'BALANCEADO', @P0, 0, 0), (@P0 * 10 + 2, @P0, 'B2', 'MAIZ', @P0, 90, 100), (@P0 * 10 + 3, @P0, 'B3', 'SOJA', @P0, 0, 200); " &
            "INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA) VALUES (@P0, 'GS', 'GUARANI')", e)
    End Sub

    Private Shared Function Campos(fila As DataRow, columnas As String) As String
        ' Splits the column list on commas and joins that row's values with spaces, so a check can
        ' name only the fields it compares.
        Return String.Join(" ", columnas.Split(","c).Select(Function(c) fila(c)))
    End Function

    ' Two formulas of one product: activating one switches the other off; a change replaces the
    ' lines; a deletion takes them along. alta inserts, f does the rest (the same class, or
    ' FormulaFabrica working on the feed formulas).
    Private Shared Sub Ciclo(alta As Object, f As Object, e As Long)
        Datos(e)
        Dim producto = e * 10 + 1
        ' The first formula has two ingredient lines. "1.234,5" must be read as 1234,5 and "0,25"
        ' as 0,25. The trailing "1" and "2" are the rates.
        Assert.True(alta.Insertar(producto, "15/03/2024", "1000", 0, 1, e, Tabla("CodProducto,Cantidad", {producto + 1, "1.234,5"}, {producto + 2, "0,25"}), e, "1", "2"))
        ' A second formula of the same product, dated a day later, with one line.
        Assert.True(alta.Insertar(producto, "16/03/2024", "900", 0, 1, e, Tabla("CodProducto,Cantidad", {producto + 2, "3"}), e, "1", "2"))
        Dim codigos As DataTable = f.DsRecorrerCodigo(e)
        ' Codes come back in insertion order: uno is the first formula, dos the second.
        Dim uno = CLng(codigos.Rows(0)(0)), dos = CLng(codigos.Rows(1)(0))
        ' The lambda re-reads both headers on each call, so it shows ESTADO as stored after each
        ' switch.
        Dim estados = Function() String.Join(" ", {uno, dos}.Select(Function(k) CType(f.DsRecorrerDescripcion(k), DataTable).Rows(0)("ESTADO")))
        Assert.True(f.Activar(uno, 1, e))
        Assert.True(f.Activar(dos, 1, e))
        ' Activating dos after uno leaves only dos on, "0 1". A product keeps at most one active
        ' formula.
        Assert.Equal("0 1", estados())
        Assert.True(f.Desactivar(dos, 1, e))
        Assert.Equal("0 0", estados())

        Dim detalle As DataTable = f.DsRecorrerDetalle(uno)
        ' Lines are numbered from 1. Each line takes its code, name and COSTOULTIMO from the
        ' product's ULTIMOCOSTO: 100 for MAIZ, 200 for SOJA.
        Assert.Equal({"1 " & producto + 1 & " B2 MAIZ 1234,50000 100,00000", "2 " & producto + 2 & " B3 SOJA 0,25000 200,00000"},
                     detalle.Rows.Cast(Of DataRow)().Select(Function(r) Campos(r, "CODLINEA,CODPRODUCTO,CODIGOBARRA,DESPRODUCTO,CANTIDAD,COSTOULTIMO")))
        ' The change gives a new date, amount and state, one line of 2,5 and rates "3" and "4".
        Assert.True(f.Modificar(uno, producto, "17/03/2024", "1100", 1, 2, e, Tabla("CodProducto,Cantidad", {producto + 2, "2,5"}), e, "3", "4"))
        Dim cabecera As DataRow = CType(f.DsRecorrerDescripcion(uno), DataTable).Rows(0)
        ' The header joins the product and currency names. It shows the new date, ESTADO 1 and the
        ' rates 3 and 4.
        Assert.Equal(uno & " " & producto & " B1 BALANCEADO 17/03/2024 1 " & e & " GS GUARANI 3,00000 4,00000",
                     Campos(cabecera, "CODFORMULA,CODPRODUCTO,CODIGOBARRA,DESPRODUCTO,FECHA,ESTADO,CODMONEDA,NUMMONEDA,DESMONEDA,COTIZACION1,COTIZACION2"))
        detalle = f.DsRecorrerDetalle(uno)
        ' The lines come in a table of their own: the header read before keeps its row.
        Assert.Equal(uno & " " & producto, Campos(cabecera.Table.Rows(0), "CODFORMULA,CODPRODUCTO"))
        ' The old two lines are gone, and the single new line is renumbered 1.
        Assert.Equal({"1 2,50000"}, detalle.Rows.Cast(Of DataRow)().Select(Function(r) Campos(r, "CODLINEA,CANTIDAD")))
        ' COSTOPP comes back 0,00000, since Datos sets no such cost. The other fields are the
        ' ingredient's stored costs.
        Assert.Equal("MAIZ 90,00000 100,00000 0,00000", Campos(CType(f.ProductoDatos(producto + 1), DataTable).Rows(0), "DESPRODUCTO,COSTOANTERIOR,ULTIMOCOSTO,COSTOPP"))

        Assert.True(f.Eliminar(dos, producto, 2, e))
        ' Only uno remains. Its code is compared as a Decimal because the query returns it that
        ' way.
        Assert.Equal(New Object() {CDec(uno)}, CType(f.DsRecorrerCodigo(e), DataTable).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        Assert.Equal(0, CType(f.DsRecorrerDetalle(dos), DataTable).Rows.Count)
        ' Seven audit rows for this company: 2 inserts + 2 activations + 1 deactivation + 1 change
        ' + 1 deletion.
        Assert.Equal(7, Sql("SELECT * FROM AUDITORIA WHERE CODEMPRESA = @P0", e).Rows.Count)
    End Sub

    <Fact>
    Public Sub FormulaBalanceado()
        Dim f As New SentFormula.FormulaBalanceado
        Ciclo(f, f, 4271)
    End Sub

    <Fact>
    Public Sub FormulaDerivado()
        Dim f As New SentFormula.FormulaDerivado
        Ciclo(f, f, 4272)
    End Sub

    <Fact>
    Public Sub FormulaFabricaSobreBalanceados()
        ' Feed formulas are inserted through FormulaBalanceado, and FormulaFabrica runs the rest
        ' of the cycle on them. FormulaFabrica's non-factory methods must therefore work on the
        ' feed formula tables.
        Ciclo(New SentFormula.FormulaBalanceado, New SentFormula.FormulaFabrica, 4273)
    End Sub

    ' A factory formula has ingredient lines and product lines; switching it on or off leaves a
    ' feed formula of the same code alone.
    <Fact>
    Public Sub FormulaFabrica()
        Const E = 4274
        Datos(E)
        Dim f As New SentFormula.FormulaFabrica
        ' A factory formula has a text code ("MEZCLA"), ingredient lines with quantities, and
        ' product lines with yields ("0,75" is read as 0,75).
        Assert.True(f.Insertar("MEZCLA", "15/03/2024", "1000", 0, 1, E, Tabla("CodProducto,Cantidad", {42742, "1.234,5"}, {42743, "0,25"}),
                               Tabla("CodProducto,Rendimiento", {42741, "0,75"}), E, "1", "1"))
        ' Single makes the check fail unless exactly one factory formula exists for the company.
        Dim k = CLng(f.DsRecorrerCodigofabrica(E).Rows.Cast(Of DataRow)().Single()(0))
        Assert.Equal(k & " MEZCLA 15/03/2024 0 4274 GS GUARANI", Campos(f.DsRecorrerDescripcionFabrica(k).Rows(0), "CODFORMULA,CODIGOBARRA,FECHA,ESTADO,CODMONEDA,NUMMONEDA,DESMONEDA"))
        Assert.Equal({"1 42742 1234,50000", "2 42743 0,25000"}, f.DsRecorrerDetalleFabrica(k).Rows.Cast(Of DataRow)().Select(Function(r) Campos(r, "CODLINEA,CODPRODUCTO,CANTIDAD")))
        ' Product lines carry their line number, product, the product's code and name, and the
        ' yield.
        Assert.Equal({"1 42741 B1 BALANCEADO 0,75000"}, Filas(f.DsRecorrerDetalleProductosFabrica(k)))

        ' A feed formula is given the same code as the factory formula, switched off. Its ESTADO
        ' shows whether the factory switches reach the other table.
        Sql("INSERT INTO PRODUCCIONFORMULA (CODFORMULA, CODEMPRESA, ESTADO) VALUES (@P0, @P1, 0)", k, E)
        Dim estados = Function() String.Join(" ", Sql("SELECT F.ESTADO, B.ESTADO FROM PRODUCCIONFORMULAFABRICA F, PRODUCCIONFORMULA B WHERE F.CODFORMULA = @P0 AND B.CODFORMULA = @P0 AND B.CODEMPRESA = @P1", k, E).Rows(0).ItemArray)
        Assert.True(f.ActivarFabrica(k, 1, E))
        ' Factory on, feed still 0: ActivarFabrica touches only PRODUCCIONFORMULAFABRICA.
        Assert.Equal("1 0", estados())
        Sql("UPDATE PRODUCCIONFORMULA SET ESTADO = 1 WHERE CODFORMULA = @P0 AND CODEMPRESA = @P1", k, E)
        Assert.True(f.DesactivarFabrica(k, 1, E))
        ' Factory off, feed still 1 after being set by hand, so DesactivarFabrica leaves the feed
        ' formula alone too.
        Assert.Equal("0 1", estados())

        Assert.True(f.ModificarFabrica(k, "MEZCLA 2", "16/03/2024", "1200", 1, 2, E, Tabla("CodProducto,Cantidad", {42743, "3"}), Tabla("CodProducto,Rendimiento", {42742, "1"}), E, "1", "1"))
        Assert.Equal({"1 42743 3,00000"}, f.DsRecorrerDetalleFabrica(k).Rows.Cast(Of DataRow)().Select(Function(r) Campos(r, "CODLINEA,CODPRODUCTO,CANTIDAD")))
        ' Both line sets are replaced. Product lines are numbered in their own LINEA column from
        ' 1.
        Assert.Equal({"1 42742 1,00000"}, f.DsRecorrerDetalleProductosFabrica(k).Rows.Cast(Of DataRow)().Select(Function(r) Campos(r, "LINEA,CODPRODUCTO,RENDIMIENTO")))
        ' The text code changes, and ESTADO reads 1 after the change although the formula had just
        ' been switched off.
        Assert.Equal("MEZCLA 2 1", Campos(f.DsRecorrerDescripcionFabrica(k).Rows(0), "CODIGOBARRA,ESTADO"))
        Assert.True(f.EliminarFabrica(k, 0, 2, E))
        Assert.Equal(0, f.DsRecorrerCodigofabrica(E).Rows.Count)
        ' Deletion removes the ingredient and product lines with the header. The UNION ALL counts
        ' both tables at once.
        Assert.Equal(0, Sql("SELECT CODFORMULA FROM PRODUCCIONFORMULADETALLEFABRICA WHERE CODFORMULA = @P0 UNION ALL SELECT CODFORMULA FROM PRODUCCIONFORMULAPRODUCTOFABRICA WHERE CODFORMULA = @P0", k).Rows.Count)
    End Sub
End Class
