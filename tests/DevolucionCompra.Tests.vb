Imports Xunit

Public Class DevolucionCompraTests
    ''' <summary>
    ''' All rows here belong to company 5023. The second test uses 5024, so its return stays apart
    ''' from this one.
    ''' </summary>
    Const Empresa As Long = 5023

    ' A return of a purchase: lowers the branch's stock (a product it did not hold goes negative),
    ' books the chicks returned against the branch's open batch, sets the workstation's last
    ' number; the balances read it back; deleting it gives the stock back.
    <Fact>
    Public Sub RegistrarConsultarSaldosYEliminar()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (5023, '1', 'GRANJA', @P0)", Empresa)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA) VALUES (5023, 'DV', 'DEVOLUCION', @P0), (50231, 'FC', 'FACTURA', @P0)", Empresa)
        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES (5023, 'GS', 'GUARANIES', @P0)", Empresa)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODEMPRESA) VALUES (5023, 'P1', 'PEREZ', 'JUAN', @P0)", Empresa)
        Sql("INSERT INTO IVA (CODIVA, COHEFICIENTE, CODEMPRESA) VALUES (5023, 11, @P0)", Empresa)
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODIVA, CODEMPRESA) VALUES (502301, 'PT', 'POLLITO', 5023, @P0), (502302, 'BL', 'BALANCEADO', 5023, @P0)", Empresa)
        ' The branch holds only the chicks (1000). The feed has no stock row, which the insert
        ' must create.
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (502301, 5023, 1000)")
        ' The branch's open batch has 1000 chicks and none returned yet. Its first detail line
        ' links it to purchase 5023.
        Sql("INSERT INTO PRODUCCIONPOLLO (CODPRODUCCION, CODSUCURSAL, CODEMPRESA, CANTIDADACTUAL, CANTIDADDEVUELTA) VALUES (5023, 5023, @P0, 1000, 0)", Empresa)
        Sql("INSERT INTO PRODUCCIONPOLLODETALLE (CODPRODUCCION, LINEANUMERO, CODCOMPRA) VALUES (5023, 1, 5023)")
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODCOMPROBANTE, NUMCOMPRA, CODPROVEEDOR, COTIZACION1, CODEMPRESA) VALUES (5023, 50231, '77', 5023, 2, @P0)", Empresa)
        ' Instalment balances 100 + 50 + 0 = 150. At the purchase's rate COTIZACION1 = 2, that is
        ' the 300 both balance checks expect.
        Sql("INSERT INTO FACTURAPAGAR (CODCOMPRA, NUMEROCUOTA, FECHAVCTO, SALDOCUOTA) VALUES (5023, 1, '01/03/2024', 100), (5023, 2, '01/04/2024', 50), (5023, 3, '01/05/2024', 0)")
        ' The workstation's last number for the return type is 14. The return is numbered 15, and
        ' ULTIMO must follow it.
        Sql("INSERT INTO DETPC (CODCOMPROBANTE, CODEMPRESA, CODSUCURSAL, IP, ULTIMO) VALUES (5023, @P0, 5023, '127.0.0.1', 14)", Empresa)
        Dim d As New SentDevolucionCompra.DevolucionCompra
        ' Quantities and costs arrive as screen text: "1.000" reads as 1000 and "2,5" as 2.5.
        Dim lineas = Tabla("CODPRODUCTO, CANTIDAD, COSTOBRUTO, COSTONETO, COSTOPROMEDIO, ULTIMOCOSTO, PORIVA, PORDESC, PORCENCOMI",
                           {502301, "100", "2,5", "2,5", "2", "2,5", "10", "0", "0"}, {502302, "1.000", "3", "3", "3", "3", "10", "0", "0"})

        ' The last argument names the chicks product, whose returned quantity is booked against
        ' the open batch.
        Dim codigo = d.insertar(5023, 3, Empresa, 5023, 5023, 5023, "15", #3/15/2024#, "1", "1", "0", "3250", "325", "3575", "0", "5023", "0", lineas, "127.0.0.1", True, 502301)

        Assert.NotEqual(0L, codigo)
        Assert.Equal(15D, Sql("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = @P0", Empresa).Rows(0)(0))
        ' Chicks: 1000 − 100 = 900, with their inventory date left NULL. The feed gets a new row
        ' at −1000, dated 31/12/2023.
        Assert.Equal({"502301 900,00000 ", "502302 -1000,00000 31/12/2023"},
                     Filas(Sql("SELECT CODPRODUCTO, CANTIDAD, CONVERT(VARCHAR(10), ULTIMOINVENTARIO, 103) FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = 5023 ORDER BY CODPRODUCTO")))
        ' The batch records 100 returned, and its current count drops from 1000 to 900.
        Assert.Equal("100,00000 900,00000", String.Join(" ", Sql("SELECT CANTIDADDEVUELTA, CANTIDADACTUAL FROM PRODUCCIONPOLLO WHERE CODPRODUCCION = 5023").Rows(0).ItemArray))
        Assert.Equal({$"2 15/03/2024 100,00000 2,50000 502301 1000,00000 {codigo}"},
                     Filas(Sql("SELECT LINEANUMERO, CONVERT(VARCHAR(10), FECHA, 103), CANTIDAD, COSTO, CODPRODUCTO, CANTIDADFECHA, CODDEVOLUCIONCOMPRA FROM PRODUCCIONPOLLODETALLE WHERE CODDEVOLUCIONCOMPRA IS NOT NULL AND CODPRODUCCION = 5023")))
        Assert.Equal({codigo.ToString()}, Filas(d.DsRecorrerCodigo(Empresa)))
        Dim cabecera = d.DsRecorrerDescripcion(codigo).Rows(0)
        ' The header reads back the number, date, supplier name and the purchase with its document
        ' type and number.
        Assert.Equal("15 15/03/2024 PEREZ JUAN 5023 FC 77", String.Join(" ", {"NUMDEVOLUCION", "FECHADEVOLUCION", "NOMBREPROVEEDOR", "CODCOMPRA", "NUMCOMPROBANTECOMPRA", "NUMCOMPRA"}.Select(Function(c) cabecera(c))))
        Assert.Equal({"502301 100,00000", "502302 1000,00000"}, d.DsRecorrerDetalle(codigo).Rows.Cast(Of DataRow).Select(Function(r) r("CODPRODUCTO") & " " & r("CANTIDADDEVUELTA")))
        Assert.Equal(100D, d.cantidad_devuelta(5023, 502301))
        ' Both balances come out at 300, matching 150 owed times the rate 2. The supplier balance
        ' also covers the instalment due on 01/04/2024.
        Assert.Equal(300D, d.SaldoFactura(5023))
        Assert.Equal(300D, d.SaldoProveedor(5023, "01/04/2024"))

        ' Deletion gets the lines again as text. Each quantity is added back to the branch stock.
        Assert.True(d.eliminar(codigo, 5023, Tabla("CODPRODUCTO, CANTIDAD", {502301, "100"}, {502302, "1.000"}), 3, Empresa, 5023, 5023, "1", "1", "15/03/2024", "3575", "15"))
        ' 900 + 100 = 1000 for the chicks, and −1000 + 1000 = 0 for the feed. The feed's row stays
        ' rather than being removed.
        Assert.Equal({"502301 1000,00000", "502302 0,00000"}, Filas(Sql("SELECT CODPRODUCTO, CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = 5023 ORDER BY CODPRODUCTO")))
        Assert.Equal(0, d.DsRecorrerCodigo(Empresa).Rows.Count)
        ' The batch's returned count is back to 0, so the batch line added by the insert no longer
        ' counts.
        Assert.Equal(0D, d.cantidad_devuelta(5023, 502301))
        ' One audit row for the insert and one for the deletion. Both carry the branch and
        ' document type names and the number 15.
        Assert.Equal({"GRANJA DEVOLUCION  15  1 0 0", "GRANJA DEVOLUCION  15 0 0 1"},
                     Filas(Sql("SELECT SUCURSAL, COMPROBANTE, CODIGO, INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIA WHERE CODEMPRESA = @P0 ORDER BY ELIMINAR", Empresa)))
    End Sub

    ' A quantity that does not read as a number fails the deletion and rolls back the stock
    ' already given back for the lines before it.
    <Fact>
    Public Sub EliminarConCantidadInvalidaNoCambiaNada()
        ' Only the header exists; no stock row or detail links it to a purchase. Its presence
        ' afterwards shows the deletion did not happen.
        Sql("INSERT INTO DEVOLUCIONCOMPRA (CODDEVOLUCION, CODEMPRESA) VALUES (50231, @P0)", Empresa + 1)
        ' A stock of 5 lets the check tell whether the first line's 2 was given back and kept.
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (502303, 50231, 5)")

        ' The first line "2" is valid, but the second "dos" is not a number, so eliminar returns
        ' False.
        Assert.False(New SentDevolucionCompra.DevolucionCompra().eliminar(50231, 50231, Tabla("CODPRODUCTO, CANTIDAD", {502303, "2"}, {502303, "dos"}), 3, Empresa + 1, 0, 0, "1", "1", "", "", ""))

        ' Stock is still 5, not 7: the 2 given back for the first line was rolled back along with
        ' the failure.
        Assert.Equal(5D, CDec(Sql("SELECT CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = 50231").Rows(0)(0)))
        Assert.Equal(1, Sql("SELECT * FROM DEVOLUCIONCOMPRA WHERE CODDEVOLUCION = 50231").Rows.Count)
    End Sub
End Class
