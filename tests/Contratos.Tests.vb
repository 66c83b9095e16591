Imports Xunit

Public Class ContratosTests
    ''' <summary>
    ''' Company 5022 keys every row this test inserts and every query it checks, so the AUDITORIA
    ''' and DsRecorrerCodigo checks see only this test's contract.
    ''' </summary>
    Const Empresa As Long = 5022

    ' The contract takes the next number of all companies' contracts and stores one instalment
    ' per grid row, its balance equal to its amount; Modificar (amounts and rates as the screen
    ' gives them, "2.000,5") replaces the schedule,
    ' ActualizarVencimiento moves the listed instalments to one date, Eliminar removes it all.
    <Fact>
    Public Sub CrearModificarReprogramarEliminar()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (5022, '1', 'CENTRAL', @P0)", Empresa)
        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, CODEMPRESA) VALUES (5022, 'GS', 'GUARANIES', @P0)", Empresa)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODEMPRESA) VALUES (5022, 'P1', 'PEREZ', 'JUAN', @P0)", Empresa)
        ' Puts a contract of company 0 at the current highest number plus 40. The next number
        ' therefore comes from all companies' contracts, not just 5022's.
        Sql("INSERT INTO CONTRATOS (CODCONTRATO, NUMCONTRATO, CODEMPRESA) SELECT ISNULL(MAX(CODCONTRATO), 0) + 1, ISNULL(MAX(NUMCONTRATO), 0) + 40, 0 FROM CONTRATOS")
        ' The expected contract number is read after that insert, so it is the table-wide maximum
        ' plus 1.
        Dim numero = CLng(Sql("SELECT MAX(NUMCONTRATO) + 1 FROM CONTRATOS").Rows(0)(0))
        Dim c As New SentContratos.Contratos
        ' Three instalments as the screen gives them, with dd/MM/yyyy dates and a comma for
        ' decimals: 1.100,5 reads as 1100,5.
        Dim cuotas = Tabla("VENCIMIENTO, CUOTA", {"10/02/2024", "1.100,5"}, {"10/03/2024", "1.100,5"}, {"10/04/2024", "1.100"})

        Dim codigo = c.Insertar("10/01/2024", 5022, 0, 5022, "7.300,5", "1", "3", "3000", 10D, 301D, "3301", "10/02/2024", 5022, 7, cuotas, 3, Empresa)

        Assert.NotEqual(0L, codigo)
        ' "7.300,5" is stored as 7300,50000. The row joins the branch, supplier and currency read
        ' from the codes given to Insertar.
        Assert.Equal({$"5022 1 CENTRAL {codigo} {numero} 10/01/2024 5022 P1 PEREZ JUAN 5022 GS GUARANIES 7300,50000 1,00000 3 7 3000,00000 10,00000 301,00000 3301,00000 10/02/2024"},
                     Filas(c.DsRecorrerDescripcion(codigo)))
        ' Each instalment is numbered from 1 in grid order, and its balance (fourth value) equals
        ' its amount.
        Assert.Equal({"1 10/02/2024 1100,50000 1100,50000", "2 10/03/2024 1100,50000 1100,50000", "3 10/04/2024 1100,00000 1100,00000"}, Filas(c.DsRecorrerDetalle(codigo)))

        Assert.Equal(codigo, c.Modificar(codigo, CStr(numero), "11/01/2024", 5022, 0, 5022, "1", "7.300,5", "2", "2.000,5", 5D, 100D, "2.100,5", "11/02/2024", 5022, 7,
                                         Tabla("VENCIMIENTO, CUOTA", {"11/02/2024", "1.050,25"}, {"11/03/2024", "1.050,25"}), 4, Empresa))
        ' The detail read with DsConsultarDetalle supplies the instalments that move to
        ' 15/05/2024.
        Assert.True(c.ActualizarVencimiento(codigo, c.DsConsultarDetalle(codigo), "15/05/2024"))
        ' After the change there are only two instalments of 1050,25, both on the new date, and
        ' each row now ends with an empty fifth field.
        Assert.Equal({"1 15/05/2024 1050,25000 1050,25000 ", "2 15/05/2024 1050,25000 1050,25000 "}, Filas(c.DsRecorrerDetalle(codigo)))
        ' The header now holds 2 instalments, 2000,5 and 2100,5. COTIZACION2 shows 7300,5, which
        ' is the value Modificar was given in that argument position.
        Assert.Equal("2 2000,50000 2100,50000 7300,50000", String.Join(" ", Sql("SELECT CANTIDADCUOTAS, MONTO, TOTALCONTRATO, COTIZACION2 FROM CONTRATOS WHERE CODCONTRATO = @P0", codigo).Rows(0).ItemArray))
        Assert.Equal({codigo.ToString()}, Filas(c.DsRecorrerCodigo(Empresa)))

        Assert.True(c.Eliminar(codigo, CStr(numero), "11/01/2024", 5022, 5022, "1", "1", "2", "2000", "2000", "5", "100", "2100", "11/02/2024", 5022, 4, Empresa))
        Assert.Equal(0, c.DsRecorrerCodigo(Empresa).Rows.Count)
        Assert.Equal(0, Sql("SELECT * FROM CONTRATOSDETALLE WHERE CODCONTRATO = @P0", codigo).Rows.Count)
        ' The three audit rows are sorted by ELIMINAR, then MODIFICAR: the insert (amount written
        ' with a point, 7300.5), the instalment change under the contract code, then the deletion.
        Assert.Equal({$"Contratos {numero} Empleado = PEREZ JUAN 7300.5 1 0 0", $"Contratos-Cuotas {codigo}  0 1 0", $"Contratos {numero} Empleado = PEREZ JUAN 1 0 0 1"},
                     Filas(Sql("SELECT TABLA, CODIGO, COTIZACION1, INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIA WHERE CODEMPRESA = @P0 ORDER BY ELIMINAR, MODIFICAR", Empresa)))
    End Sub
End Class
