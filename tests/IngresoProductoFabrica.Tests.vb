Imports Xunit

Public Class IngresoProductoFabricaTests
    Inherits Produccion
    Const Empresa As Long = 902, Comprobante As Long = 9002

    ' The receipt takes the workstation's next free number, records the lines, moves the
    ' products' costs and adds the quantities to the branch's stock (a new stock row for a
    ' product the branch did not hold).
    <Fact>
    Public Sub InsertarNumeraActualizaCostosYStock()
        Sql("INSERT INTO DETPC (CODCOMPROBANTE, CODEMPRESA, CODSUCURSAL, IP, ULTIMO) VALUES (@P0, @P1, 1, '127.0.0.1', 41)", Comprobante, Empresa)
        For Each tomado In {"42", "43"}
            Sql("INSERT INTO PRODUCCIONINGRESOPRODUCTOFABRICA (CODINGRESOPROTER, CODCOMPROBANTE, CODEMPRESA, NUMCOMPROBANTE) " &
                "SELECT ISNULL(MAX(CODINGRESOPROTER), 0) + 1, @P0, 1, @P1 FROM PRODUCCIONINGRESOPRODUCTOFABRICA", Comprobante, tomado)
        Next
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, ULTIMOCOSTO) VALUES (90201, @P0, 100), (90202, @P0, 70)", Empresa)
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD, STOCKINICIAL) VALUES (90201, 1, 10, 10)")
        Dim detalle = Tabla("LIN,CODPRODUCTO,Cantidad,Costo,CODORDEN", {1, 90201, "5,5", "1.200,5", 0}, {2, 90202, "3", "80", 0})

        Dim codigo = New SentIngresoProductoFabrica.IngresoProductoFabrica().Insertar(1, Empresa, 1, 1, 0, Comprobante, "15/03/2024", 1, "1", "1", detalle, "127.0.0.1")

        Assert.NotEqual(0L, codigo)
        Dim cabecera = Sql("SELECT NUMCOMPROBANTE, FECHACOMPROBANTE FROM PRODUCCIONINGRESOPRODUCTOFABRICA WHERE CODINGRESOPROTER = @P0", codigo).Rows(0)
        Assert.Equal("44", cabecera("NUMCOMPROBANTE"))
        Assert.Equal(#3/15/2024#, cabecera("FECHACOMPROBANTE"))
        Assert.Equal(44D, Sql("SELECT ULTIMO FROM DETPC WHERE CODCOMPROBANTE = @P0", Comprobante).Rows(0)(0))
        Assert.Equal(2, Sql("SELECT * FROM PRODUCCIONINGRESOPRODUCTODETFABRICA WHERE CODINGRESOPROTER = @P0", codigo).Rows.Count)
        Dim costos = Sql("SELECT COSTOANTERIOR, ULTIMOCOSTO, COSTOPP FROM PRODUCTOS WHERE CODPRODUCTO = 90201").Rows(0)
        Assert.Equal({100D, 1200.5D, 1200.5D}, costos.ItemArray)
        Dim stock = Sql("SELECT CODPRODUCTO, CANTIDAD, STOCKINICIAL, ULTIMOINVENTARIO FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = 1 AND CODPRODUCTO IN (90201, 90202) ORDER BY CODPRODUCTO")
        Assert.Equal({90201D, 15.5D, 10D, DBNull.Value}, stock.Rows(0).ItemArray)
        Assert.Equal({90202D, 3D, 0D, #12/31/2023#}, stock.Rows(1).ItemArray)

        ' A workstation with no counter row for the voucher type starts from 1.
        codigo = New SentIngresoProductoFabrica.IngresoProductoFabrica().Insertar(1, Empresa, 1, 1, 0, Comprobante, "16/03/2024", 1, "1", "1", detalle, "127.0.0.2")
        Assert.Equal("1", Sql("SELECT NUMCOMPROBANTE FROM PRODUCCIONINGRESOPRODUCTOFABRICA WHERE CODINGRESOPROTER = @P0", codigo).Rows(0)(0))
    End Sub

    ' Against a factory order (see Produccion.vb), and the order's products with its voucher type and number.
    <Fact>
    Public Sub IngresoCantidadesConsultasYBaja()
        Dim ingreso As New SentIngresoProductoFabrica.IngresoProductoFabrica
        CicloIngreso(ingreso, Empresa, 9021, "ORDENPRODUCCIONFABRICA", "ORDENPRODUCCIONDETALLEFABRICA")
        Assert.Equal({90210D, 9021D, "7"}, ingreso.ProductoDatos(9021).Rows(0).ItemArray)
    End Sub
End Class
