Imports Xunit

' 033 ProduccionMatadero and 025 ProduccionMataderoSub share their calls; each runs the same story
' on its own tables and codes (b: company, branch; b*10+1: the purchase's branch; b*100+n: products).
Public Class ProduccionMataderoTests
    ' A run takes its sources off stock (a purchase by weight from its branch, a transfer by
    ' units from its destination, an indirect cost not at all), adds its outputs to the branch's
    ' stock and sets their costs, skipping a zero output; after runs 9 and 10 it is run 11;
    ' Modificar gives back the stored sources' stock before it takes the new ones (a heavier
    ' purchase) and replaces the outputs, and Eliminar gives all the stock back.
    Shared Sub Corrida(p As Object, b As Long, cabecera As String, clave As String)
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (@P0, '1', 'MATADERO', @P0)", b)
        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES (@P0, 'GS', 'GUARANIES', @P0)", b)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, NUMTIPOCOMPRO, CODEMPRESA) VALUES (@P0, 'FC', @P0)", b)
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODCOMPROBANTE, NUMCOMPRA, CODSUCURSAL, CODEMPRESA) VALUES (@P0, @P0, '77', @P1, @P0)", b, b * 10 + 1)
        Sql("INSERT INTO TRANFERENCIA (CODTRANSFERENCIA, CODCOMPROBANTE, NUMTRANSFERENCIA, SUCURSALDESTINO, CODEMPRESA) VALUES (@P0, @P0, '88', @P0, @P0)", b)
        For n = 1 To 4
            Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, ULTIMOCOSTO, CODEMPRESA) VALUES (@P0, @P1, 'P', 5, @P2)", b * 100 + n, "C" & n, b)
        Next
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (@P0, @P1, 500), (@P0, @P2, 100), (@P3, @P2, 10)", b * 100 + 1, b * 10 + 1, b, b * 100 + 2)
        Dim origen = Tabla("CODCOMPRA, CODTRANSFERENCIA, CODPRODUCTO, CANTIDAD, PESO, COSTO", {b, "0", b * 100 + 1, "50", "120,5", "8.000"},
                           {"0", b, b * 100 + 1, "40", "100", "8.000"}, {"0", "0", b * 100 + 4, "1", "0", "50.000"})
        Dim stock = Function() Filas(Sql("SELECT CODSUCURSAL, CODPRODUCTO, CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL IN (@P0, @P1) ORDER BY CODSUCURSAL, CODPRODUCTO", b, b * 10 + 1))
        Sql($"INSERT INTO {cabecera} ({clave}, {clave.Replace("COD", "NUM")}) VALUES (@P0, 9), (@P0 + 1, 10)", b * 10 + 2)
        Dim numero = CLng(Sql($"SELECT MAX(CAST({clave.Replace("COD", "NUM")} AS NUMERIC(18))) + 1 FROM {cabecera}").Rows(0)(0))

        Assert.True(p.Insertar(3, b, b, b, 0, "15/03/2024", "1", "1", origen,
                               Tabla("CODPRODUCTO, CANTIDAD, COSTO, PRECIO", {b * 100 + 2, "200,5", "9.500,5", "12.000"}, {b * 100 + 3, "30", "2.000", "3.000"}, {b * 100 + 4, "0", "1", "1"})))

        Dim codigo = CLng(p.DsRecorrerCodigo(b).Rows(0)(0))
        Assert.Equal($"1 MATADERO {numero} 15/03/2024", String.Join(" ", {"NUMSUCURSAL", "DESSUCURSAL", clave.Replace("COD", "NUM"), "FECHA"}.Select(Function(c) p.DsRecorrerDescripcion(codigo).Rows(0)(c))))
        Assert.Equal({$"{b} 0 Compra 50,00000 120,50000", $"0 {b} Transferencia 40,00000 100,00000", "0 0 Costo indirecto 1,00000 0,00000"},
                     CType(p.DsRecorrerOrigenCosto(codigo), DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("CODCOMPRA"), r("CODTRANSFERENCIA"), r("TIPO"), r("CANTIDAD"), r("PESO"))))
        Assert.Equal({$"{b} {b * 100 + 1} 60,00000", $"{b} {b * 100 + 2} 210,50000", $"{b} {b * 100 + 3} 30,00000", $"{b * 10 + 1} {b * 100 + 1} 379,50000"}, stock())
        Assert.Equal("5,00000 9500,50000 9500,50000", String.Join(" ", Sql("SELECT COSTOANTERIOR, ULTIMOCOSTO, COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = @P0", b * 100 + 2).Rows(0).ItemArray))
        Assert.Equal("31/12/2023", Sql("SELECT CONVERT(VARCHAR(10), ULTIMOINVENTARIO, 103) FROM PRODUCTOSUCURSAL WHERE CODPRODUCTO = @P0", b * 100 + 3).Rows(0)(0))

        origen.Rows(0)("PESO") = "170,5"
        Assert.True(p.Modificar(codigo, 3, b, b, b, numero, "16/03/2024", "1", "1", origen, Tabla("CODPRODUCTO, CANTIDAD, COSTO, PRECIO", {b * 100 + 2, "150", "9.000", "12.000"})))
        Assert.Equal({$"{b * 100 + 2} 150,00000 9000,00000 12000,00000 1350000,0000000000"}, Filas(p.DsRecorrerDetalle(codigo)).Select(Function(f) f.Replace(" C2 P", "")))
        Assert.Equal({$"{b} {b * 100 + 1} 60,00000", $"{b} {b * 100 + 2} 160,00000", $"{b} {b * 100 + 3} 0,00000", $"{b * 10 + 1} {b * 100 + 1} 329,50000"}, stock())

        Assert.True(p.Eliminar(codigo, CStr(numero), "", 3, b, b, origen))
        Assert.Equal(0, p.DsRecorrerCodigo(b).Rows.Count)
        Assert.Equal({$"{b} {b * 100 + 1} 100,00000", $"{b} {b * 100 + 2} 10,00000", $"{b} {b * 100 + 3} 0,00000", $"{b * 10 + 1} {b * 100 + 1} 500,00000"}, stock())
    End Sub

    <Fact>
    Public Sub ProduccionMatadero()
        Corrida(New SentProduccionMatadero.ProduccionMatadero, 5033, "PRODUCCIONMATADERO", "CODPRODUCCION")
    End Sub

    <Fact>
    Public Sub ProduccionMataderoSubProductos()
        Corrida(New SentProduccionMataderoSub.ProduccionMataderoSub, 5025, "PRODUCCIONMATADEROSUB", "CODPRODUCCIONSUB")
    End Sub

    ' The weighing file is fixed-width: product, description, whole kilos, kilo decimals, pieces;
    ' what follows a comma is dropped.
    <Fact>
    Public Sub ImportarPesajes()
        Dim archivo = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(archivo, {"0000000012POLLO ENTERO".PadRight(50) & "00000123450012,X", "0000000013MENUDENCIA".PadRight(50) & "00000007050000"})
        Dim t = New SentProduccionMatadero.ProduccionMatadero().ImportarPesajes(archivo)
        Assert.Equal({"0000000012 POLLO ENTERO 123 45 12", "0000000013 MENUDENCIA 7 5 0"},
                     t.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("NUMPRODUCTO"), CStr(r("DESPRODUCTO")).Trim(), r("KILOSNETO"), r("DECIMALNETO"), r("PIEZAS"))))
    End Sub
End Class
