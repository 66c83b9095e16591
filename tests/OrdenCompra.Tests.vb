Imports Xunit

Public Class OrdenCompraTests
    ''' <summary>
    ''' Empresa is CODEMPRESA in the seed rows and the company argument of every SentOrdenCompra
    ''' call; most other seed codes reuse 5019.
    ''' </summary>
    Const Empresa As Long = 5019

    ' The order takes the workstation's next number that no order of its type holds yet, stores its
    ' lines with "1.234,5" read as 1234.5, is replaced by Modificar and removed by Eliminar, each
    ' audited.
    <Fact>
    Public Sub CrearModificarEliminarYConsultar()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (5019, '1', 'CENTRAL', @P0)", Empresa)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, NUMTIPOCOMPRO, DESCOMPROBANTE, CODEMPRESA) VALUES (5019, 'OC', 'ORDEN DE COMPRA', @P0)", Empresa)
        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES (5019, 'GS', 'GUARANIES', @P0)", Empresa)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODEMPRESA) VALUES (5019, 'P1', 'PEREZ', 'JUAN', @P0)", Empresa)
        Sql("INSERT INTO TIPOTRANSPORTE (CODTRANSPORTE, NUMTRANSPORTE, DESTRANSPORTE) VALUES (5019, 'T1', 'CAMION')")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODIGOBARRA, DESPRODUCTO, CODEMPRESA) VALUES (501901, 'A', 'MAIZ', @P0), (501902, 'B', 'SOJA', @P0)", Empresa)
        ' DETPC keeps 7 as the last number for this voucher type, branch and IP, so 7 + 1 = 8 is
        ' the first number tried.
        Sql("INSERT INTO DETPC (CODCOMPROBANTE, CODEMPRESA, CODSUCURSAL, IP, ULTIMO) VALUES (5019, @P0, 5019, '127.0.0.1', 7)", Empresa)
        ' Number '8' is already held by an order of type 5019, so the insert must skip to 9. This
        ' row has CODEMPRESA 0, and the check after Eliminar expects DsRecorrerCodigo(Empresa) to
        ' count no order at all.
        Sql("INSERT INTO ORDENCOMPRA (CODORDENCOMPRA, CODCOMPROBANTE, NUMORDENCOMPRA, CODEMPRESA) SELECT ISNULL(MAX(CODORDENCOMPRA), 0) + 1, 5019, '8', 0 FROM ORDENCOMPRA")
        Dim oc As New SentOrdenCompra.OrdenCompra
        ' Amounts go in as text with "." thousands and "," decimals; the detail read back shows
        ' "3,25" as 3,25 and "1.500" as 1500.
        Dim lineas = Tabla("Codproducto, Codmoneda, Cantidad, Costo, Poriva", {501901, 5019, "1.234,5", "1.500", "10"}, {501902, 5019, "2", "3,25", "5"})

        Dim codigo = oc.insertar(5019, 5019, 3, Empresa, 5019, 5019, 1, 5019, 5019, "", "15/03/2024", "10 dias", "1", "1", lineas, "127.0.0.1", "1.858.256,5")

        Assert.NotEqual(0L, codigo)
        Assert.Equal(9D, Sql("SELECT ULTIMO FROM DETPC WHERE CODEMPRESA = @P0", Empresa).Rows(0)(0))
        ' Besides its own codes, the header row carries the names of the transport, supplier,
        ' currency, branch and voucher type that the seeded codes point to.
        Assert.Equal({codigo & " 5019 5019 5019 5019 15/03/2024 1,00000 1,00000 9 5019 10 dias T1 CAMION P1 PEREZ JUAN GS GUARANIES 1 CENTRAL OC ORDEN DE COMPRA 1 "},
                     Filas(oc.DsRecorrerDescripcion(codigo)))
        Assert.Equal({codigo & " 501901 1234,50000 1500,00000 10,00000 A MAIZ  ", codigo & " 501902 2,00000 3,25000 5,00000 B SOJA  "},
                     Filas(oc.DsRecorrerDetalle(codigo)))

        ' Modificar sends a one-line table, and the next assert shows both earlier lines are gone,
        ' so the detail is replaced, not merged.
        Assert.True(oc.Modificar(codigo, 5019, 4, Empresa, 5019, 5019, 5019, "9", "20/03/2024", "1", "1", 5019, 2, "5 dias",
                                 Tabla("Codproducto, Codmoneda, Cantidad, Costo, Poriva", {501902, 5019, "7", "4", "5"}), "28"))
        Assert.Equal({codigo & " 501902 7,00000 4,00000 5,00000 B SOJA  "}, Filas(oc.DsRecorrerDetalle(codigo)))
        ' ESTADO reads 2, the argument passed to Modificar just before "5 dias".
        Assert.Equal("20/03/2024 5 dias 2", String.Join(" ", Sql("SELECT CONVERT(VARCHAR(10), FECHAORDEN, 103), PLAZOENTREGA, ESTADO FROM ORDENCOMPRA WHERE CODORDENCOMPRA = @P0", codigo).Rows(0).ItemArray))
        Assert.Equal(codigo, CLng(oc.DsRecorrerCodigo(Empresa).Rows(0)(0)))

        Assert.True(oc.Eliminar(codigo, Empresa, 4, 5019, 5019, "9", "20/03/2024", 5019, "1", "1", lineas, "28"))
        Assert.Equal(0, oc.DsRecorrerCodigo(Empresa).Rows.Count)
        Assert.Equal(0, Sql("SELECT * FROM ORDENCOMPRADETALLE WHERE CODORDENCOMPRA = @P0", codigo).Rows.Count)
        ' Sorting by ELIMINAR, then MODIFICAR, puts the insert's row first, the modify's second
        ' and the delete's last; LINEAS reads 2, 1, 2, the size of the table each call received.
        Assert.Equal({"CENTRAL ORDEN DE COMPRA   9 GUARANIES 2 1 0 0", "CENTRAL ORDEN DE COMPRA   9 GUARANIES 1 0 1 0", "CENTRAL ORDEN DE COMPRA   9 GUARANIES 2 0 0 1"},
                     Filas(Sql("SELECT SUCURSAL, COMPROBANTE, CODIGO, MONEDA, LINEAS, INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIA WHERE TABLA = 'Orden de Compra' AND CODEMPRESA = @P0 ORDER BY ELIMINAR, MODIFICAR", Empresa)))
    End Sub
End Class
