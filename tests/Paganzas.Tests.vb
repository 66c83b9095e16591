Imports Xunit

Public Class PaganzasTests
    Const Empresa As Long = 618

    ''' <summary>
    ''' The balances are ordered by NUMEROCUOTA, so index 0 is always instalment 1.
    ''' </summary>
    Shared Function Saldos(compra As Long) As Decimal()
        Return Sql("SELECT SALDOCUOTA FROM FACTURAPAGAR WHERE CODCOMPRA = @P0 ORDER BY NUMEROCUOTA", compra).Rows.Cast(Of DataRow)().Select(Function(r) CDec(r(0))).ToArray()
    End Function

    ''' <summary>
    ''' A purchase with `cuotas` instalments of 1.000.000 each, all unpaid (SALDOCUOTA equals
    ''' IMPORTECUOTA), due on the first of consecutive months, starting c months after the purchase
    ''' month.
    ''' </summary>
    Shared Sub Compra(codigo As Long, cuotas As Integer)
        Sql("INSERT INTO COMPRAS (CODCOMPRA, CODEMPRESA, CODMONEDA, CODPROVEEDOR, COTIZACION1, COTIZACION2, NUMCOMPRA, FECHACOMPRA, CODCOMPROBANTE) " &
            "VALUES (@P0, @P1, 1, 61801, 1, 1, '001-' + CAST(@P0 AS VARCHAR(10)), '01/03/2090', 61801)", codigo, Empresa)
        For c = 1 To cuotas
            Sql("INSERT INTO FACTURAPAGAR (CODCOMPRA, CODEMPRESA, FECHAVCTO, IMPORTECUOTA, NUMEROCUOTA, SALDOCUOTA) VALUES (@P0, @P1, @P2, 1000000, @P3, 1000000)",
                codigo, Empresa, New Date(2090, 3 + c, 1), c)
        Next
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The MONEDA check
    ''' lets the shared supplier, bank, branch and voucher rows be seeded only once per database.
    ''' </summary>
    Sub New()
        If Sql("SELECT * FROM MONEDA WHERE CODEMPRESA = @P0", Empresa).Rows.Count > 0 Then Return
        Sql("INSERT INTO MONEDA (CODEMPRESA, CODMONEDA, DECIMALES, DESMONEDA, NUMMONEDA, PRIORIDAD) VALUES (@P0, 1, 0, 'GUARANIES', 'GS', 1)", Empresa)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, NOMBRE, APELLIDO, CODEMPRESA) VALUES (61801, 'P1', 'ANA', 'GOMEZ', @P0)", Empresa)
        Sql("INSERT INTO BANCO (CODBANCO, NUMBANCO, DESBANCO, CODEMPRESA) VALUES (61801, 'B1', 'BANCO UNO', @P0)", Empresa)
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (1, '1', 'CENTRAL', @P0)", Empresa)
        Sql("INSERT INTO TIPOCOMPROBANTE (CODCOMPROBANTE, CODEMPRESA, DESCOMPROBANTE, NUMTIPOCOMPRO) VALUES (61801, @P0, 'ORDEN DE PAGO', 'OP')", Empresa)
    End Sub

    ' A payment of 1.500.000 settles instalment 1 and half of 2 and records its cheque; Modificar
    ' applies 500.000 more of its balance to instalment 2; Eliminar puts both instalments back.
    <Fact>
    Public Sub PagoAfectaCuotasSeAplicaYSeElimina()
        Compra(61801, 2)
        Dim p As New SentPaganzas.Paganzas
        Dim forma = Tabla("CodMoneda,CodTipoPago,importe,importeMonedaPrincipal,DecimalMonedaPrincipal,cotizacion1,cotizacion2", {1L, 1L, 1500000D, 1500000D, 0, 1D, 1D})
        ' Both instalments are offered at their full 1.000.000. The payment of 1.500.000 covers
        ' instalment 1 whole and leaves 1.500.000 − 1.000.000 = 500.000 for instalment 2.
        Dim facturas = Tabla("CodCompra,Cuota,CODMONEDA,COTIZACIONDEBITO,Importe,SALDOMONEDAPRINCIPAL,CotizacionDia,CantidadDecimales",
                             {61801L, 1L, 1L, 1D, 1000000D, 1000000D, 1D, 0}, {61801L, 2L, 1L, 1D, 1000000D, 1000000D, 1D, 0})
        ' COTIZACION2 is 0.00014 so that the cheque row read back can show this rate is stored
        ' unrounded.
        Dim cheque = Tabla("numerocheque,codmoneda,codTipoFP,codbanco,Vencimiento,importe,cotizacion1,cotizacion2,Beneficiario",
                           {"5501", 1L, 2L, 61801L, #4/1/2090#, 1500000D, 1D, 0.00014D, "ANA GOMEZ"})

        ' Insertar returns the new payment's code, which every later query and call uses.
        Dim codigo = p.Insertar(7, 1, Empresa, 61801, "OP-1", "1", "15/03/2090", "0", 1, "1", "1", 61801, forma, facturas, cheque, 0, "0")

        Assert.NotEqual(0L, codigo)
        Assert.Equal({0D, 500000D}, Saldos(61801))
        ' FACTURAPAGOAFECTADA keeps one row per instalment reached, with the amount applied to
        ' each: 1.000.000 and 500.000.
        Assert.Equal({1000000D, 500000D}, Sql("SELECT IMPORTE FROM FACTURAPAGOAFECTADA WHERE CODPAGANZAS = @P0 ORDER BY NUMEROCUOTA", codigo).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        Dim ch = p.DsCargarCheque(codigo, 1, 2, Empresa).Tables(0).Rows(0)
        Assert.Equal({5501D, 1500000D, 0.00014D}, {ch("NUMCHEQUE"), ch("IMPORTE"), ch("COTIZACION2")})
        ' Single means the company must hold exactly this one payment, for the filters "1", "1".
        Assert.Equal(codigo, CLng(p.DsRecorrerCodigo(Empresa, "1", "1").Tables(0).Rows.Cast(Of DataRow)().Single()(0)))
        Dim d = p.DsRecorrerDescripcion(codigo, Empresa).Tables(0).Rows(0)
        ' The supplier's name reads as surname, comma, first name, and SALDO is still the whole
        ' 1.500.000 right after Insertar.
        Assert.Equal("15/03/2090 GOMEZ, ANA 1500000", String.Join(" ", d("FECHAPAGO"), d("NOMBREPROVEEDOR"), CDec(d("SALDO")).ToString("0")))

        Dim formaCobro = Tabla("CodMoneda,CodTipoCobro,importe,cotizacion1,cotizacion2,cotizacion1hoy,cotizacion2hoy,cotizacion1recibohoy,cotizacion2recibohoy,CantidadDecimales,SaldoFC,DecimalMonedaPrincipal",
                               {1L, 1L, 500000D, 1D, 1D, 1D, 1D, 1D, 1D, 0, 500000D, 0})
        ' The column is named Codventa but carries the purchase code 61801; 500.000 goes to
        ' instalment 2, whose balance is exactly 500.000.
        Dim aplicar = Tabla("Codventa,Cuota,CodPagare,CODMONEDA,COTIZACIONDEBITO,Importe,SALDOMONEDAPRINCIPAL,CotizacionDia,CantidadDecimales",
                            {61801L, 2L, 1, 1L, 1D, 500000D, 500000D, 1D, 0})
        Assert.True(p.Modificar(codigo, 7, 1, Empresa, 61801, "OP-1", "1", "15/03/2090", 0D, 1, "1", "1", 61801, formaCobro, aplicar, Nothing, Nothing, Nothing, Nothing, 0, 0D))
        Assert.Equal({0D, 0D}, Saldos(61801))
        ' SALDO drops by the amount applied: 1.500.000 − 500.000 = 1.000.000.
        Assert.Equal(1000000D, CDec(Sql("SELECT SALDO FROM PAGANZAS WHERE CODPAGANZAS = @P0", codigo).Rows(0)(0)))
        Assert.Equal(500000D, CDec(Sql("SELECT IMPMONPAGO FROM APLICACIONRECIBOPAGO WHERE CODPAGANZAS = @P0 AND CODCOMPRA = 61801", codigo).Rows(0)(0)))

        ' Each instalment is listed with its full 1.000.000, not with the amount this payment
        ' applied, and both balances end at 1.000.000.
        Dim anular = Tabla("CodCompra,Cuota,Importe,CotizacionDebito", {61801L, 1L, 1000000D, 1D}, {61801L, 2L, 1000000D, 1D})
        ' Eliminar takes the payment code as a string, with the total "1500000" as its last
        ' argument.
        Assert.True(p.Eliminar(CStr(codigo), anular, 1, Empresa, 61801, 61801, "OP-1", 1, "1", "1", 7, "15/03/2090", "1500000"))
        Assert.Equal({1000000D, 1000000D}, Saldos(61801))
        ' The UNION ALL over three tables returns no rows only if the payment header, its
        ' instalment links and its cheque are all deleted.
        Assert.Equal(0, Sql("SELECT CODPAGANZAS FROM PAGANZAS WHERE CODPAGANZAS = @P0 UNION ALL SELECT CODPAGANZAS FROM FACTURAPAGOAFECTADA WHERE CODPAGANZAS = @P0 " &
                            "UNION ALL SELECT CODPAGANZAS FROM CHEQUEEMITIDO WHERE CODPAGANZAS = @P0", codigo).Rows.Count)
        ' COMPROBANTE holds the voucher description followed by "Cliente = " and the supplier's
        ' name; ELIMINAR is 1.
        Assert.Equal("CENTRAL ORDEN DE PAGO Cliente = ANA GOMEZ 1", String.Join(" ", Sql("SELECT SUCURSAL, COMPROBANTE, ELIMINAR FROM AUDITORIA WHERE TABLA = 'Pagos a Proveedores' AND CODEMPRESA = @P0 AND CODIGO = 'OP-1'", Empresa).Rows(0).ItemArray))
    End Sub

    ' An advance receipt of 800.000 is recorded unapplied; Modificar_Recibo applies it to an
    ' instalment with the day's rates; EliminarAplicacionRecibo undoes the application.
    <Fact>
    Public Sub ReciboSeAplicaYSeDesaplica()
        Compra(61802, 1)
        Dim p As New SentPaganzas.Paganzas
        Dim forma = Tabla("CodMoneda,CodTipoPago,importe,DecimalMonedaPrincipal,cotizacion1,cotizacion2", {1L, 1L, 800000D, 0, 1D, 1D})

        ' The invoice and cheque tables are passed empty, so the receipt of 800.000 is stored with
        ' nothing applied.
        Dim codigo = p.Insertar_Recibo(7, 1, Empresa, 61801, "RC-1", "0", "20/03/2090", "0", 1, "1", "1", 61801, forma, New DataTable, New DataTable, 0, "0", "800000")

        Assert.NotEqual(0L, codigo)
        ' All three amounts start equal at 800.000 because nothing has been applied yet.
        Assert.Equal({800000D, 800000D, 800000D}, Sql("SELECT SALDO, IMPORTERECIBO, SALDORECIBO FROM PAGANZAS WHERE CODPAGANZAS = @P0", codigo).Rows(0).ItemArray)

        Dim formaCobro = Tabla("CodMoneda,CodTipoCobro,importe,cotizacion1,cotizacion2,cotizacion1hoy,cotizacion2hoy,cotizacion1recibohoy,cotizacion2recibohoy,CantidadDecimales,SaldoFC,DecimalMonedaPrincipal",
                               {1L, 1L, 800000D, 1D, 1D, 1D, 0.00014D, 1D, 0.00015D, 0, 800000D, 0})
        Dim aplicar = Tabla("Codventa,Cuota,CodPagare,CODMONEDA,COTIZACIONDEBITO,Importe1,Importe,impRecibo,SALDOMONEDAPRINCIPAL,CotizacionDia,CantidadDecimales",
                            {61802L, 1L, 1, 1L, 1D, 1000000D, 1000000D, 800000D, 1000000D, 1D, 0})
        Assert.True(p.Modificar_Recibo(codigo, 7, 1, Empresa, 61801, "RC-1", "0", "25/03/2090", 0D, 1, "1", "1", 61801, formaCobro, aplicar, Nothing, Nothing, Nothing, Nothing, 0, "0"))
        Assert.Equal({200000D}, Saldos(61802))
        ' The receipt is fully used, so SALDO and SALDORECIBO both fall to 0.
        Assert.Equal({0D, 0D}, Sql("SELECT SALDO, SALDORECIBO FROM PAGANZAS WHERE CODPAGANZAS = @P0", codigo).Rows(0).ItemArray)
        Assert.Equal({800000D, 0.00014D, 0.00015D}, Sql("SELECT IMPMONPAGO, COTIZACION2, COTIZACION2REC FROM APLICACIONRECIBOPAGO WHERE CODPAGANZAS = @P0 AND CODCOMPRA = 61802", codigo).Rows(0).ItemArray)

        Dim aplicada As Long
        ' The reader supplies CODAPLICADA, which the undo table needs. It is closed at End Using,
        ' before EliminarAplicacionRecibo runs.
        Using r = p.ReciboAplicado_Facturas(codigo, Empresa)
            Assert.True(r.Read())
            aplicada = CLng(r("CODAPLICADA"))
            Assert.Equal({61802D, 1D, 800000D}, {r("CODVENTA"), r("CODNUMEROCUOTA"), r("IMPORTEDEBITO")})
        End Using
        ' CodAplicada and Codaplica both get the id read from the reader.
        Dim desaplicar = Tabla("CodAplicada,Codaplica,Codventa,Cuota,Importe", {aplicada, aplicada, 61802L, 1L, 800000D})
        Assert.True(p.EliminarAplicacionRecibo(CStr(codigo), desaplicar, Empresa, 7, 1, 61801, "RC-1", "0", "25/03/2090", 0D, 1, "1", "1", 61801, Nothing, Nothing, Nothing, Nothing, Nothing, 0, "0"))
        ' Undoing the application restores the instalment to 1.000.000 and the receipt's unapplied
        ' balance to 800.000, while the receipt itself stays.
        Assert.Equal({1000000D}, Saldos(61802))
        Assert.Equal(800000D, CDec(Sql("SELECT SALDORECIBO FROM PAGANZAS WHERE CODPAGANZAS = @P0", codigo).Rows(0)(0)))
        Assert.Equal(0, Sql("SELECT CODPAGANZAS FROM APLICACIONRECIBOPAGO WHERE CODPAGANZAS = @P0 AND CODCOMPRA = 61802 UNION ALL SELECT CODPAGANZAS FROM FACTURAPAGOAFECTADA WHERE CODPAGANZAS = @P0", codigo).Rows.Count)
    End Sub
End Class
