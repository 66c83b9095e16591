Imports System.IO
Imports Xunit

' The master tables of parts 002, 004-016, 034 and 035: changes, lookups and audit rows. Each
' class works on its own company code (its part number, e.g. 404 for Feriados).
Public Class MaestrosTests

    ' Inserts n1 "UNO" and n2 "DOS", changes the first to "UNO BIS" and deletes the second; the
    ' lookups list only the first, the deleted one has no description. Returns the first's key.
    Private Shared Function Ciclo(n1 As String, n2 As String, insertar As Func(Of String, String, Boolean),
                                  modificar As Func(Of Object, String, String, Boolean), eliminar As Func(Of Object, String, String, Boolean),
                                  codigos As Func(Of DataTable), descripcion As Func(Of Object, DataTable)) As Object
        ' Both inserts must report True before any key is read, because Ciclo takes the lookup's
        ' first row as n1 and its second as n2.
        Assert.True(insertar(n1, "UNO"))
        Assert.True(insertar(n2, "DOS"))
        Dim c = codigos()
        ' Exactly two rows means the company held none before, so the test's company code must not
        ' be reused by another test.
        Assert.Equal(2, c.Rows.Count)
        Dim uno = c.Rows(0)(0), dos = c.Rows(1)(0)
        ' Keys travel as Object because the classes use numbers, date strings or text as keys; the
        ' number and text are passed again because some classes write them into the audit row.
        Assert.True(modificar(uno, n1, "UNO BIS"))
        ' The delete receives the original text "DOS", which is the text the audit row for the
        ' delete is expected to carry.
        Assert.True(eliminar(dos, n2, "DOS"))
        ' After the change and the delete, the code list must hold only the first key, proving the
        ' delete removed the row and the change did not add one.
        Assert.Equal({uno}, codigos().Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        ' A deleted key's description lookup returns an empty table instead of failing.
        Assert.Equal(0, descripcion(dos).Rows.Count)
        ' Contains rather than a fixed column, since each class places its text in a different
        ' column of the description row.
        Assert.Contains("UNO BIS", descripcion(uno).Rows(0).ItemArray)
        ' The key is returned so callers can check class-specific columns of the surviving row.
        Return uno
    End Function

    ' The classes of one shape: the description is the number and the text, and each change is
    ' audited with both.
    Private Shared Sub CicloSimple(empresa As Long, n1 As String, n2 As String, insertar As Func(Of String, String, Boolean),
                                   modificar As Func(Of Object, String, String, Boolean), eliminar As Func(Of Object, String, String, Boolean),
                                   codigos As Func(Of DataTable), descripcion As Func(Of Object, DataTable))
        Dim uno = Ciclo(n1, n2, insertar, modificar, eliminar, codigos, descripcion)
        Dim fila = descripcion(uno).Rows(0).ItemArray
        ' A one-column row must be just "UNO BIS"; a wider one must join to the number and the
        ' text, e.g. columns "G1" and "UNO BIS" give "G1 UNO BIS".
        Assert.Equal(If(fila.Length = 1, "", n1 & " ") & "UNO BIS", String.Join(" ", fila))
        ' Each insert is audited 1 0 0, the change 0 1 0 with the new text, and the delete 0 0 1
        ' with the text passed to it.
        Auditado(empresa, n1 & " UNO 1 0 0", n2 & " DOS 1 0 0", n1 & " UNO BIS 0 1 0", n2 & " DOS 0 0 1")
    End Sub

    ' The company's audit rows: CODIGO DESCRIPCION INSERTAR MODIFICAR ELIMINAR.
    Private Shared Sub Auditado(empresa As Long, ParamArray filas() As String)
        ' The filter is the company alone, so any other audit row under the same company code
        ' makes the exact match fail.
        Dim t = Sql("SELECT CODIGO, DESCRIPCION, INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIA WHERE CODEMPRESA = @P0", empresa)
        ' Both lists are sorted ordinally, so row order is ignored but the count and duplicates
        ' must match; each expected string gives the five columns separated by single spaces.
        Assert.Equal(filas.OrderBy(Function(f) f, StringComparer.Ordinal),
                     Tablas.Filas(t).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    ' A zone of the company in its city, department and country; its code is empresa * 100 + 1.
    Private Shared Function NuevaZona(empresa As Long) As Long
        ' For company 411 this is 41101; one code serves as country, department, city and zone,
        ' and distinct companies can never share it.
        Dim c = empresa * 100 + 1
        ' Rows go in parent-to-child order; zone lookups later show them as "NORTE / PARAGUAY /
        ' CENTRAL / LUQUE" followed by the code.
        Sql("INSERT INTO PAIS (CODPAIS, DESPAIS, CODEMPRESA) VALUES (@P0, 'PARAGUAY', @P1); " &
            "INSERT INTO DEPARTAMENTO (CODDEPARTAMENTO, CODPAIS, DESDEPARTAMENTO) VALUES (@P0, @P0, 'CENTRAL'); " &
            "INSERT INTO CIUDAD (CODCIUDAD, CODDEPARTAMENTO, DESCIUDAD) VALUES (@P0, @P0, 'LUQUE'); " &
            "INSERT INTO ZONA (CODZONA, CODCIUDAD, CODEMPRESA, NUMZONA, DESZONA) VALUES (@P0, @P0, @P1, 'Z1', 'NORTE')", c, empresa)
        Return c
    End Function

    ' A lookup table's rows as "DESCRIPCION CODIGO".
    Private Shared Function Opciones(t As DataTable) As IEnumerable(Of String)
        ' For zone 41101 this yields "NORTE / PARAGUAY / CENTRAL / LUQUE 41101".
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("DESCRIPCION") & " " & r("CODIGO")))
    End Function

    <Fact>
    Public Sub Feriados()
        Dim f As New SentFeriados.Feriados
        ' Holidays are numbered by date text; Feriados.Modificar takes the number and text before
        ' the key, so this lambda reorders the arguments, unlike the other classes.
        CicloSimple(404, "01/05/2024", "15/08/2024", Function(n, d) f.Insertar(n, d, 1, 404), Function(k, n, d) f.Modificar(n, d, k, 2, 404),
                    Function(k, n, d) f.Eliminar(k, n, d, 2, 404), Function() f.DsRecorrerCodigo(404), Function(k) f.DsRecorrerDescripcion(k))
    End Sub

    <Fact>
    Public Sub GastoCompra()
        Dim g As New SentGastoCompra.GastoCompra
        CicloSimple(405, "G1", "G2", Function(n, d) g.Insertar(n, d, 1, 405), Function(k, n, d) g.Modificar(k, n, d, 2, 405),
                    Function(k, n, d) g.Eliminar(k, n, d, 2, 405), Function() g.DsRecorrerCodigo(405), Function(k) g.DsRecorrerDescripcion(k))
    End Sub

    <Fact>
    Public Sub Rubro()
        Dim r As New sentRubro.Rubro
        ' Rubro passes the extra string "Rubro" in every change call, as Linea does with "Linea".
        CicloSimple(407, "R1", "R2", Function(n, d) r.Insertar(n, d, "Rubro", 1, 407), Function(k, n, d) r.Modificar(k, n, d, "Rubro", 2, 407),
                    Function(k, n, d) r.Eliminar(k, n, d, "Rubro", 2, 407), Function() r.DsRecorrerCodigo(407), Function(k) r.DsRecorrerDescripcion(k))
    End Sub

    <Fact>
    Public Sub TipoVendedor()
        Dim t As New sentTipoVendedor.SentTipoVendedor
        CicloSimple(408, "T1", "T2", Function(n, d) t.Insertar(n, d, 1, 408), Function(k, n, d) t.Modificar(k, n, d, 2, 408),
                    Function(k, n, d) t.Eliminar(k, n, d, 2, 408), Function() t.DsRecorrerCodigo(408), Function(k) t.DsRecorrerDescripcion(k))
    End Sub

    <Fact>
    Public Sub Pais()
        Dim p As New SentPais.Pais
        ' Countries use the codes PY and AR as numbers; their description is looked up by key
        ' alone.
        CicloSimple(412, "PY", "AR", Function(n, d) p.Insertar(n, d, 1, 412), Function(k, n, d) p.Modificar(k, n, d, 2, 412),
                    Function(k, n, d) p.Eliminar(k, n, d, 2, 412), Function() p.DsRecorrerCodigo(412), Function(k) p.DsRecorrerDescripcion(k))
    End Sub

    <Fact>
    Public Sub Linea()
        Dim l As New SentLinea.sentLinea
        CicloSimple(414, "L1", "L2", Function(n, d) l.Insertar(n, d, "Linea", 1, 414), Function(k, n, d) l.Modificar(k, n, d, "Linea", 2, 414),
                    Function(k, n, d) l.Eliminar(k, n, d, "Linea", 2, 414), Function() l.DsRecorrerCodigo(414), Function(k) l.DsRecorrerDescripcion(k))
    End Sub

    ' Sizes are keyed by their number within the company: another company's XS outlives the
    ' deletion of this one's.
    <Fact>
    Public Sub Talle()
        Dim t As New SentTalle.Talle
        ' XS under company 4160 is inserted first, so the later deletion of company 416's XS can
        ' be checked against it.
        Assert.True(t.Insertar("XS", "OTRA", "Talle", 1, 4160))
        ' Talle's Modificar and Eliminar take the key and text without the number, and its
        ' description lookup also needs the company.
        CicloSimple(416, "XL", "XS", Function(n, d) t.Insertar(n, d, "Talle", 1, 416), Function(k, n, d) t.Modificar(k, d, "Talle", 2, 416),
                    Function(k, n, d) t.Eliminar(k, d, "Talle", 2, 416), Function() t.DsRecorrerCodigo(416), Function(k) t.DsRecorrerDescripcion(k, 416))
        ' Company 4160's XS is still listed after CicloSimple deleted company 416's XS.
        Assert.Equal({"XS"}, t.DsRecorrerCodigo(4160).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
    End Sub

    ' The key comes from Funcion.Maximo; the description joins the three products.
    <Fact>
    Public Sub ProduccionConfig()
        Const E = 402
        ' Each product carries a code, barcode and name, and the description lists all three for
        ' each product.
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO) VALUES (40201, @P0, 'B1', 'POLLITO'), (40202, @P0, 'B2', 'POLLO'), (40203, @P0, 'B3', 'MENUDO')", E)
        Dim c As New SentProduccionConfig.ProduccionConfig
        Assert.True(c.Insertar(40201, 40202, 40203, 1, E))
        Dim cod = CLng(c.DsRecorrerCodigo(E).Rows(0)(0))
        ' The key read from the lookup must equal the table-wide maximum, so the insert took the
        ' highest configuration code.
        Assert.Equal(cod, CLng(Sql("SELECT MAX(CODCONFIGURACION) FROM PRODUCCIONCONFIG").Rows(0)(0)))
        ' The second and third products are swapped; the description then follows 40201, 40203,
        ' 40202.
        Assert.True(c.Modificar(cod, 40201, 40203, 40202, 2, E))
        Assert.Equal("40201 B1 POLLITO 40203 B3 MENUDO 40202 B2 POLLO", String.Join(" ", c.DsRecorrerDescripcion(cod).Rows(0).ItemArray))
        ' Eliminar takes the key as text.
        Assert.True(c.Eliminar(CStr(cod), 2, E))
        Assert.Equal(0, c.DsRecorrerCodigo(E).Rows.Count)
        ' The audit texts must match character for character, including "polllo"; the delete row
        ' carries a fixed text instead of the products.
        Auditado(E, cod & " codpollito: 40201 cod polllo: 40202 cod sub producto: 40203 1 0 0",
                 cod & " codpollito: 40201 cod polllo: 40203 cod sub producto: 40202 0 1 0", cod & " EliminarProduccionConfig 0 0 1")
    End Sub

    ' A complement is keyed by flow line, year and month; a failed audit rolls the insert back.
    <Fact>
    Public Sub Complemento()
        Const E = 406
        Sql("INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, NUMTIPOFLUJODET, DESTIPOFLUJODET, CODEMPRESA) VALUES (40601, 'F1', 'VENTAS', @P0)", E)
        Dim c As New SentComplemento.SentComplemento
        ' All arguments are strings: year, month, flow line, amount, then "1" and the company.
        Assert.True(c.Insertar("2024", "3", "40601", "1500", "1", CStr(E)))
        ' With "X" where the first call passed "1", the insert returns False, and the next check
        ' finds only month 3.
        Assert.False(c.Insertar("2024", "4", "40601", "1", "X", CStr(E)))
        ' This class returns a DataSet, so rows are read from Tables(0); the key columns are flow
        ' line, year and month.
        Assert.Equal("40601 2024 3", String.Join(" ", c.DsRecorrerCodigo(E).Tables(0).Rows.Cast(Of DataRow)().Single().ItemArray))
        Assert.True(c.Modificar(40601, 2024, "3", "2000", 2, E))
        Dim fila = c.DsRecorrerDescripcion(40601, 2024, "3", E).Tables(0).Rows(0)
        ' The first seven columns are the flow code, its number and text, the year, the amount
        ' 2000 after the change, then year and month again as integers.
        Assert.Equal(New Object() {40601D, "F1", "VENTAS", 2024, 2000D, 2024, 3}, fila.ItemArray.Take(7).ToArray())
        ' FECGRA is text starting with the day/month/year date; only that date part is checked,
        ' not the time after the space.
        Assert.StartsWith(Today.ToString("dd/MM/yyyy "), CStr(fila("FECGRA")))
        Assert.True(c.Eliminar(40601, 2024, "3", 2, E))
        Assert.Equal(0, c.DsRecorrerCodigo(E).Tables(0).Rows.Count)
        ' Only the insert and the delete are audited; the change adds no audit row.
        Auditado(E, "40601 Complemento: 1500 1 0 0", "40601 Eliminacion de Complemento 0 0 1")
    End Sub

    <Fact>
    Public Sub SucursalLimiteProd()
        Const E = 410
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (41001, 'S1', 'CENTRAL', @P0)", E)
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CODEMPRESA, CODIGOBARRA, DESPRODUCTO) VALUES (41001, @P0, 'B1', 'POLLO')", E)
        Dim l As New sentSucursalLimiteProd.sentSucursalLimiteProd
        ' Insertar takes branch, product, the maximum quantity as text, and the branch and product
        ' names that appear in the audit text.
        Assert.True(l.Insertar(41001, 41001, "25", "CENTRAL", "POLLO", 1, E))
        Assert.Equal(New Object() {41001D, 41001D}, l.DsRecorrerCodigo(E).Rows(0).ItemArray)
        Assert.True(l.Modificar(41001, "CENTRAL", 41001, "POLLO", "30", 2, E))
        ' The description row gives branch number and name, product barcode and name, and the
        ' quantity, 30 after the change.
        Assert.Equal(New Object() {"S1", "CENTRAL", "B1", "POLLO", 30D}, l.DsRecorrerDescripcion(41001, 41001).Rows(0).ItemArray)
        Assert.True(l.Eliminar(41001, "CENTRAL", 41001, "POLLO", "30", 2, E))
        Assert.Equal(0, l.DsRecorrerCodigo(E).Rows.Count)
        ' Spacing in these texts must match exactly; the delete row repeats the quantity passed to
        ' Eliminar.
        Auditado(E, "Sucursal =  CENTRAL Producto = POLLO  Cantidad Maxima = 25  1 0 0", "Sucursal =  CENTRAL Producto = POLLO  Cantidad Maxima = 30  0 1 0",
                 "Sucursal =  CENTRAL Producto = POLLO  Cantidad Maxima = 30  0 0 1")
    End Sub

    ' A branch may hang from another; the export lists the branches that do, with their state.
    ' Deleting a branch takes its stock rows with no quantity along.
    <Fact>
    Public Sub Sucursal()
        Const E = 411
        Dim zona = NuevaZona(E)
        ' Branch 41100 belongs to company 1 and never shows in company 411's lookups.
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, CODEMPRESA) VALUES (41100, 1)")
        Dim s As New SentSucursal.Sucursal
        ' Parent "0" marks a branch hanging from no other; the zone is passed as text.
        Assert.True(s.Insertar("S1", "CENTRAL", CStr(zona), "CALLE 1", "021 111", 1, E, "0"))
        Dim central = CLng(s.DsRecorrerCodigo(E).Rows(0)(0))
        ' No zone (Nothing), and the first branch's code as parent.
        Assert.True(s.Insertar("S.2", "ÑEMBY", Nothing, "CALLE 2", "021 222", 1, E, CStr(central)))
        ' The second insert is expected to take the code right after the first's.
        Dim norte = central + 1
        Assert.True(s.Modificar(central, "S1", "CENTRAL BIS", CStr(zona), "CALLE 3", "021 333", 2, E, "0"))
        ' With no parent, the parent code is 0 and its number and name are empty.
        Assert.Equal(New Object() {"S1", "CENTRAL BIS", CDec(zona), "NORTE", "CALLE 3", "021 333", 0D, "", ""}, s.DsRecorrerDescripcion(central).Rows(0).ItemArray)
        ' With no zone, the zone code is 0 and its name a single space; the parent's current
        ' number and name are shown.
        Assert.Equal(New Object() {"S.2", "ÑEMBY", 0D, " ", "CALLE 2", "021 222", CDec(central), "S1", "CENTRAL BIS"}, s.DsRecorrerDescripcion(norte).Rows(0).ItemArray)
        Assert.Equal({"NORTE / PARAGUAY / CENTRAL / LUQUE " & zona}, Opciones(s.Zona(E)))

        ' Only branches with a parent reach DsRecorrerDatos, so the parentless CENTRAL is absent
        ' and the child shows its new state 1.
        Assert.True(s.ActualizarEstado(norte, E, "1"))
        Dim datos = s.DsRecorrerDatos(E)
        Assert.Equal(New Object() {"S.2", "ÑEMBY", 1}, datos.Rows.Cast(Of DataRow)().Single().ItemArray)
        Dim carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "erp411")).FullName
        Assert.True(s.Exportartxt(carpeta, E, datos))
        ' Fixed-width Windows-1252 line: number without its dot padded to 10 ("S2" plus 8 spaces),
        ' name padded to 50 (5 letters plus 45 spaces), then the state.
        Assert.Equal({"S2        ÑEMBY" & Space(45) & "1"}, File.ReadAllLines(Path.Combine(carpeta, "sucursales.txt"), Text.Encoding.GetEncoding(1252)))

        ' Stock rows under the branch to be deleted: product 1 with quantity 0, product 2 with 5.
        Sql("INSERT INTO PRODUCTOSUCURSAL (CODPRODUCTO, CODSUCURSAL, CANTIDAD) VALUES (1, @P0, 0), (2, @P0, 5)", central)
        Assert.True(s.Eliminar(central, "S1", "CENTRAL BIS", 2, E))
        Assert.Equal(New Object() {CDec(norte)}, s.DsRecorrerCodigo(E).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        ' Only product 2's row, holding 5, survives the branch's deletion.
        Assert.Equal(New Object() {5D}, Sql("SELECT CANTIDAD FROM PRODUCTOSUCURSAL WHERE CODSUCURSAL = @P0 AND CODPRODUCTO IN (1, 2)", central).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        Auditado(E, "S1 CENTRAL 1 0 0", "S.2 ÑEMBY 1 0 0", "S1 CENTRAL BIS 0 1 0", "S1 CENTRAL BIS 0 0 1")
    End Sub

    <Fact>
    Public Sub Supervisor()
        Const E = 413
        Dim zona = NuevaZona(E)
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (41301, 'S9', 'SUR', @P0)", E)
        Dim s As New sentSupervisor.sentSupervisor
        ' The insert leaves zone, phones and branch at 0 or empty; the change fills zone, both
        ' phones, branch 41301 and the last two strings.
        Dim uno = Ciclo("SV1", "SV2", Function(n, d) s.Insertar(n, d, 0, "", "", 0, 1, E, "", ""),
                        Function(k, n, d) s.Modificar(k, n, d, zona, "021", "0981", 41301, 2, E, "200", "20"),
                        Function(k, n, d) s.Eliminar(k, n, d, 2, E), Function() s.DsRecorrerCodigo(E), Function(k) s.DsRecorrerDescripcion(k))
        ' The description adds the zone's number and name and the branch's number and name to the
        ' supervisor's own fields.
        Assert.Equal(New Object() {"SV1", "UNO BIS", "021", "0981", CDec(zona), "Z1", "NORTE", 41301D, "S9", "SUR", "200", "20"}, s.DsRecorrerDescripcion(uno).Rows(0).ItemArray)
        Assert.Equal({"NORTE / PARAGUAY / CENTRAL / LUQUE " & zona}, Opciones(s.Zona(E)))
        Auditado(E, "SV1 UNO 1 0 0", "SV2 DOS 1 0 0", "SV1 UNO BIS 0 1 0", "SV2 DOS 0 0 1")
    End Sub

    <Fact>
    Public Sub Vehiculos()
        Const E = 415
        ' LUIS is stored with surrounding spaces, and ANA is inserted second.
        Sql("INSERT INTO CHOFERES (CODCHOFER, CODEMPRESA, DESCHOFER, NUMCEDULA) VALUES (41501, @P0, ' LUIS ', '456'), (41502, @P0, 'ANA', '123')", E)
        Dim v As New SentVehiculos.Vehiculos
        Dim uno = Ciclo("V1", "V2", Function(n, d) v.Insertar(n, d, "PROPIO", 41501, "AAA 111", 1, E),
                        Function(k, n, d) v.Modificar(k, n, d, 41502, "ALQUILADO", " BBB 222 ", 2, E),
                        Function(k, n, d) v.Eliminar(k, n, d, 2, E), Function() v.DsRecorrerCodigo(E), Function(k) v.DsRecorrerDescripcion(k))
        ' The plate passed as " BBB 222 " comes back trimmed.
        Assert.Equal(New Object() {41502D, "V1", "UNO BIS", "ALQUILADO", "BBB 222"}, v.DsRecorrerDescripcion(uno).Rows(0).ItemArray)
        ' The driver lookup trims LUIS and lists ANA first although ANA was inserted second.
        Assert.Equal({"ANA C.I.N. 123 41502", "LUIS C.I.N. 456 41501"}, Opciones(v.CHOFER(E).Tables(0)))
        ' The audit keeps the untrimmed plate in the change row; the delete row carries no plate.
        Auditado(E, "V1 UNO AAA 111 1 0 0", "V2 DOS AAA 111 1 0 0", "V1 UNO BIS   BBB 222  0 1 0", "V2 DOS 0 0 1")
    End Sub

    ' The last number counts only numeric supplier numbers, compared as numbers.
    <Fact>
    Public Sub Proveedor()
        Const E = 434
        Dim zona = NuevaZona(E)
        Dim p As New SentProiveedor.Proveedor
        Dim uno = Ciclo("10", "11", Function(n, d) p.Insertar(n, d, "JUAN", "111", "80-1", "CALLE", 0, "021", "0981", "", "", "", "0", "", "T1", "31/12/2025", 1, 1, E),
                        Function(k, n, d) p.Modificar(k, n, d, "JUAN", "111", "80-1", "CALLE 2", zona, "021", "0981", "", "a@b.c", "", "0", "OBS", "T2", "", 0, 2, E),
                        Function(k, n, d) p.Eliminar(k, n, "111", "80-1", d, "JUAN", 2, E), Function() p.DsRecorrerCodigo(E), Function(k) p.DsRecorrerDescripcion(k))
        Assert.Equal(New Object() {uno, "10", "JUAN", "UNO BIS", "111", "80-1", "CALLE 2", "021", "0981", "", "a@b.c", "", CDec(zona), "Z1", "NORTE", 0D, " ", " ", "OBS", "T2", "", 0},
                     p.DsRecorrerDescripcion(uno).Rows(0).ItemArray)
        Assert.True(p.Insertar("9", "OTRO", "", "", "", "", 0, "", "", "", "", "", "", "", "", "01/02/2026", 0, 1, E))
        Assert.True(p.Insertar("A3", "OTRO", "", "", "", "", 0, "", "", "", "", "", "", "", "", "", 0, 1, E))
        ' Supplier 11 was deleted in Ciclo, so 10 is the highest left; compared as text, "9" would
        ' outrank "10", and "A3" is ignored.
        Assert.Equal("10", p.UltimoNumero(E))
        ' The validity given as "01/02/2026" is read back with style 103 (dd/mm/yyyy) unchanged,
        ' so day and month were not swapped.
        Assert.Equal("01/02/2026", Sql("SELECT CONVERT(VARCHAR(10), VALIDEZ, 103) FROM PROVEEDOR WHERE NUMPROVEEDOR = '9' AND CODEMPRESA = @P0", E).Rows(0)(0))
        Assert.Equal({"NORTE / PARAGUAY / CENTRAL / LUQUE " & zona}, Opciones(p.Zona(E)))
        ' Empty DNI and RUC leave double spaces in the audit texts of the last two inserts.
        Auditado(E, "Codigo = 10 DNI = 111 RUC = 80-1 UNO JUAN 1 0 0", "Codigo = 11 DNI = 111 RUC = 80-1 DOS JUAN 1 0 0", "Codigo = 10 DNI = 111 RUC = 80-1 UNO BIS JUAN 0 1 0",
                 "Codigo = 11 DNI = 111 RUC = 80-1 DOS JUAN 0 0 1", "Codigo = 9 DNI =  RUC =  OTRO  1 0 0", "Codigo = A3 DNI =  RUC =  OTRO  1 0 0")
    End Sub

    ' Workstations are keyed by IP within the company; a change may move one to another branch.
    <Fact>
    Public Sub RangoComprobante()
        Const E = 435
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (43501, 'S1', 'CENTRAL', @P0), (43503, 'S3', 'NORTE', @P0)", E)
        Dim r As New SentRangoComprobante.RangoComprobante
        Dim codigos = Function() Filas(r.DsRecorrerCodigo(E))
        Assert.True(r.Insertar("10.0.0.1", "CAJA", "PC1", 1, E, 43501))
        Assert.True(r.Insertar("10.0.0.2", "DEPOSITO", "PC2", 1, E, 43501))
        Assert.True(r.Modificar("10.0.0.1", "PC9", "CAJA 2", 2, E, 43503))
        Assert.Equal({"10.0.0.2 43501 435", "10.0.0.1 43503 435"}, codigos())
        ' The description lookup needs the branch, the IP and the company, and joins the branch's
        ' name and number.
        Assert.Equal(New Object() {"10.0.0.1", "PC9", "CAJA 2", 43503D, "NORTE", "S3"}, r.DsRecorrerDescripcion(43503, "10.0.0.1", E).Rows(0).ItemArray)
        ' Deletion is by IP and branch, leaving only the moved workstation.
        Assert.True(r.Eliminar("10.0.0.2", 43501, E))
        Assert.Equal({"10.0.0.1 43503 435"}, codigos())
    End Sub
End Class
