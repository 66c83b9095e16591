Imports Xunit

Public Class SaldoInicialFinancieroTests
    ''' <summary>
    ''' Saldos reads only Empresa, so the rows the other test adds for Otra never reach its
    ''' assertions.
    ''' </summary>
    Const Empresa As Long = 628, Otra As Long = 629

    ''' <summary>
    ''' Balance rows of Empresa sorted by account as "account balance start", the balance without
    ''' decimals and the start as day/month/year.
    ''' </summary>
    Shared Function Saldos() As String()
        Return Sql("SELECT CODPLANCUENTA, SALDOINICIAL, INICIOPERIODO FROM SALDOINICIALFINANCIERO WHERE CODEMPRESA = @P0 ORDER BY CODPLANCUENTA", Empresa).Rows.Cast(Of DataRow)().
            Select(Function(r) CStr(r(0) & " " & CDec(r(1)).ToString("0") & " " & CDate(r(2)).ToString("dd/MM/yyyy"))).ToArray()
    End Function

    ' Modificar changes the balance of the same period; only the insert and the delete are audited.
    <Fact>
    Public Sub AltaModificacionConsultaYBaja()
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA, NIVELCUENTA) VALUES (62810, @P0, '110', 'CAJA', 2)", Otra)
        Dim s As New SentEstadoFinanciero.SaldoInicialFinanciero
        ' Every value goes in as text; the user 7 comes back as CODUSUARIO of the insert's audit
        ' row.
        Assert.True(s.Insertar("01/01/2092", "31/12/2092", "62810", "1500000", "7", CStr(Otra)))
        Dim codigo = CInt(s.DsRecorrerCodigo(Otra).Tables(0).Rows.Cast(Of DataRow)().Single()(0))
        Assert.True(s.Modificar(codigo, "01/01/2092", "31/12/2092", "62810", "2000000", 8, Otra))
        ' Decimals are printed without decimals so the match does not depend on the column's
        ' scale; the account's number and name follow the dates and the balance.
        Assert.Equal("01/01/2092 31/12/2092 2000000 110 CAJA", String.Join(" ", s.DsRecorrerDescripcion(codigo, Otra).Tables(0).Rows(0).ItemArray.Select(Function(v) If(TypeOf v Is Decimal, CDec(v).ToString("0"), v))))

        Assert.True(s.Eliminar(CStr(codigo), 8, Otra))
        Assert.Equal(0, s.DsRecorrerCodigo(Otra).Tables(0).Rows.Count)
        ' No row comes from Modificar: the insert's row carries the first balance, the delete's
        ' row the user 8.
        Assert.Equal({"Saldo: 1500000 1 0 7", "Eliminación de Saldo 0 1 8"},
                     Filas(Sql("SELECT DESCRIPCION, INSERTAR, ELIMINAR, CODUSUARIO FROM AUDITORIA WHERE CODEMPRESA = @P0 ORDER BY INSERTAR DESC", Otra)))
    End Sub

    ' Opening balances from the ledger of the whole years of the period: debit less credit for
    ' assets, credit less debit for liabilities and income; closing entries, other years and
    ' accounts with no movement or an unpadded number are left out. The undo removes them.
    <Fact>
    Public Sub DatosInicialesDesdeElMayorYSuBaja()
        ' Gives the leading digit of each class of account: 1 assets, 2 liabilities, 4 income.
        Sql("INSERT INTO ORDENPLANDECUENTAS (CODEMPRESA, ACTIVO, PASIVO, PATRIMONIO, INGRESOS, EGRESOS, RESULTADO) VALUES (@P0, '1', '2', '3', '4', '5', '6')", Empresa)
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, CODEMPRESA, NUMPLANCUENTA, DESPLANCUENTA, NIVELCUENTA) VALUES " &
            "(62801, @P0, '1', 'ACTIVO', 1), (62802, @P0, '101', 'CAJA', 2), (62803, @P0, '201', 'PROVEEDORES', 2), (62804, @P0, '40101', 'VENTAS', 3), (62805, @P0, '12', 'OTRA', 2)", Empresa)
        Sql("INSERT INTO ASIENTOS (CODASIENTO, CODEMPRESA, CODMONEDA, COTIZACION1, FECHAASIENTO, MARCACIERRE, NUMASIENTO) VALUES " &
            "(62801, @P0, 1, 1, '15/01/2091', 0, '1'), (62802, @P0, 1, 2, '20/11/2091', 0, '2'), (62803, @P0, 1, 1, '31/12/2091', 1, '3'), (62804, @P0, 1, 1, '10/10/2090', 0, '4')", Empresa)
        Sql("INSERT INTO DETASIENTO (CODASIENTO, CODDETASIENTO, CODPLANCUENTA, IMPORTED, IMPORTEH) VALUES " &
            "(62801, 1, 62802, 1500, 0), (62801, 2, 62803, 0, 1500), (62802, 3, 62802, 0, 200), (62802, 4, 62804, 0, 150), (62802, 5, 62803, 50, 0), (62802, 6, 62805, 99, 0), " &
            "(62803, 7, 62802, 0, 5000), (62804, 8, 62802, 0, 7000)")
        Dim s As New SentEstadoFinanciero.SaldoInicialFinanciero

        Assert.True(s.DatosInicialesFinanaciero(Empresa, 1, "01/03/2091", "30/06/2091", 7))

        ' 1100 for CAJA is the 1500 debit less the 200 credit at rate 2, 1400 is 1500 less 50 × 2
        ' and 300 is 150 × 2; the closing entry and the earlier year's entry are left out, and the
        ' period's start is each row's date.
        Assert.Equal({"62802 1100 01/03/2091", "62803 1400 01/03/2091", "62804 300 01/03/2091"}, Saldos())
        ' The undo is keyed by the period's dates alone.
        Assert.True(s.EliminarDatosInicialesFinanaciero("01/03/2091", "30/06/2091"))
        Assert.Empty(Saldos())
    End Sub
End Class
