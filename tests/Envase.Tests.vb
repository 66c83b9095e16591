Imports Xunit

Public Class EnvaseTests
    ''' <summary>
    ''' Company 101 scopes the rows DsRecorrerCodigo and the audit query return.
    ''' </summary>
    Const Empresa As Long = 101

    <Fact>
    Public Sub AltasModificacionBajaConsultasYAuditoria()
        Dim envase As New SentEnvase.Envase
        ' Insertar takes its quantity as text ("1.5"). The two integer flags and the user code (7)
        ' come before the company.
        Assert.True(envase.Insertar("E1", "CAJA", "1.5", 1, 0, 7, Empresa))
        Assert.True(envase.Insertar("E2", "BOLSA", "2", 0, 1, 7, Empresa))
        Dim codigos = envase.DsRecorrerCodigo(Empresa)
        Assert.Equal(2, codigos.Rows.Count)
        ' DsRecorrerCodigo returns the codes in ascending order, and consecutive inserts get
        ' consecutive codes.
        Dim caja = CLng(codigos.Rows(0)("CODENVASE")), bolsa = CLng(codigos.Rows(1)("CODENVASE"))
        Assert.Equal(caja + 1, bolsa)

        ' Modificar takes the code as text, a new description and amount, swapped flags and user
        ' 8.
        Assert.True(envase.Modificar(CStr(caja), "E1", "CAJA GRANDE", "3", 0, 1, 8, Empresa))
        Assert.True(envase.Eliminar(bolsa, "E2", "BOLSA", 8, Empresa))
        ' A code that no longer exists: no row changes, still True and audited.
        Assert.True(envase.Modificar(CStr(bolsa), "E2", "NINGUNA", "1", 0, 0, 8, Empresa))

        codigos = envase.DsRecorrerCodigo(Empresa)
        Assert.Equal(1, codigos.Rows.Count)
        Assert.Equal(caja, CLng(codigos.Rows(0)("CODENVASE")))
        Dim fila = envase.DsRecorrerDescripcion(caja).Rows(0)
        ' The description row holds the number, name, amount and the two flags. "3" is stored and
        ' read back as 3.
        Assert.Equal("E1 CAJA GRANDE 3 0 1", String.Join(" ", fila.ItemArray))
        Assert.Equal(0, envase.DsRecorrerDescripcion(bolsa).Rows.Count)

        Dim auditoria = Sql("SELECT CODIGO, DESCRIPCION, INSERTAR, MODIFICAR, ELIMINAR, CODUSUARIO FROM AUDITORIA " &
                            "WHERE TABLA = 'Envase' AND CODEMPRESA = @P0", Empresa)
        ' The audit table promises no row order, so rows are sorted ordinally before comparing.
        ' There are five: two inserts, two changes and one deletion.
        Assert.Equal({"E1 CAJA 1 0 0 7", "E1 CAJA GRANDE 0 1 0 8", "E2 BOLSA 0 0 1 8", "E2 BOLSA 1 0 0 7", "E2 NINGUNA 0 1 0 8"},
                     Filas(auditoria).OrderBy(Function(t) t, StringComparer.Ordinal))
    End Sub
End Class
