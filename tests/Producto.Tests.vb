Imports System.IO
Imports Xunit

Public Class ProductoTests
    ''' <summary>
    ''' Every insert and call here uses company E, and the lookup codes follow it as 403xx.
    ''' </summary>
    Const E As Long = 403

    ' A product with its image, a second one without; the lookups, the state, the three text
    ' exports for the scales (only weighed products with a scale code go to them, in code page
    ' 1252), then the change and the deletion, each audited.
    <Fact>
    Public Sub AltasConsultasExportacionesYBaja()
        ' These are the rows that DsRecorrerDescripcion joins to turn the product's codes into the
        ' descriptions checked below. Family 7 belongs to the first product and 40301 to the
        ' second.
        Sql("INSERT INTO RUBRO (CODRUBRO, NUMRUBRO, DESRUBRO, CODEMPRESA) VALUES (40301, 'R1', 'CARNES', @P0); " &
            "INSERT INTO FAMILIA (CODFAMILIA, NUMFAMILIA, DESFAMILIA) VALUES (7, 'F7', 'POLLOS'), (40301, 'F9', 'OTROS'); " &
            "INSERT INTO LINEA (CODLINEA, NUMLINEA, DESLINEA, CODEMPRESA) VALUES (40301, 'L1', 'aves', @P0), (40302, 'L2', 'varios', @P0); " &
            "INSERT INTO IVA (CODIVA, NUMIVA, DESIVA, COHEFICIENTE) VALUES (40301, 'I10', 'IVA 10', 1.1); " &
            "INSERT INTO UNIDADMEDIDA (CODMEDIDA, NUMMEDIDA, DESMEDIDA) VALUES (40301, 'KG', 'KILO'); " &
            "INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA) VALUES (40301, 'GS', 'GUARANI'); " &
            "INSERT INTO DESCUENTOPRODUCTO (CODDESCUENTO, NUMDESCUENTO, PORCENTAJEDESCUENTO) VALUES (40301, 'D0', 0); " &
            "INSERT INTO ESTADOPRODUCTO (CODESTADOPRODUCTO, NUMESTADOPRODUCTO, DESESTADOPRODUCTO) VALUES (40301, 'A', 'ACTIVO')", E)
        Dim imagen = Path.GetTempFileName()
        File.WriteAllBytes(imagen, {137, 80, 78, 71})
        Dim p As New SentProducto.Producto
        ' The first product is weighed (PESABLE 1) and has scale code "7" and an image. The second
        ' (below) is not weighed, so the scale exports leave it out.
        Assert.True(p.Insertar("B1", "123", 0, 7, 40301, 40301, "", "", "", "", 40301, 40301, "40301", 40301, 40301, "0", "0", "0",
                               "PEQUEÑO", "15/03/2024", -1, "9000", "8000", "5", "1", "100", "1", "3", "10", 1, "", "F7", "L1", "R1", 1, E, 1, "7", imagen))
        Assert.True(p.Insertar("B2", "", 0, 40301, 40302, 40301, "", "", "", "", 40301, 40301, "40301", 40301, 40301, "0", "0", "0",
                               "ALA", "16/03/2024", 1, "500", "0", "0", "0", "0", "0", "0", "0", 0, "", "F9", "L2", "R1", 1, E, 0, ""))
        ' This relies on the second insert taking the code right after the first.
        Dim pechuga = CLng(p.DsRecorrerCodigo(E, 0, 0).Rows(0)(0)), ala = pechuga + 1
        ' The filter (2, 40302) matches only the product inserted with 40302 where the first has
        ' 40301, which is its line L2.
        Assert.Equal(New Object() {CDec(ala)}, p.DsRecorrerCodigo(E, 2, 40302).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))

        Dim fila = p.DsRecorrerDescripcion(pechuga).Rows(0)
        ' The cost arguments "9000" and "8000" come back as ULTIMOCOSTO and COSTOPROMEDIO 9000 and
        ' COSTOANTERIOR 8000.
        Assert.Equal(New Object() {"B1", "123", "PEQUEÑO", "15/03/2024", 1, 8000D, 9000D, 9000D, "CARNES", "POLLOS", "aves", "IVA 10", "KILO", "GUARANI", "ACTIVO", 1, 7D},
                     {"CODIGOBARRA", "CODIGOORIGINAL", "DESPRODUCTO", "FECHAINGRESO", "PRODUCTOACTIVO", "COSTOANTERIOR", "ULTIMOCOSTO", "COSTOPROMEDIO",
                      "DESRUBRO", "DESFAMILIA", "DESLINEA", "DESIVA", "DESMEDIDA", "DESMONEDA", "DESESTADOPRODUCTO", "PESABLE", "CODIGOBALANZA"}.Select(Function(c) fila(c)))
        ' The four bytes written to the temp file come back unchanged from the IMAGEN column.
        Assert.Equal(New Byte() {137, 80, 78, 71}, fila("IMAGEN"))
        ' A product stored with an empty path reads back as an empty byte array, not as DBNull.
        Assert.Equal(New Byte() {}, p.DsRecorrerDescripcion(ala).Rows(0)("IMAGEN"))

        Assert.True(p.ActualizarEstado(pechuga, E, "1"))
        Dim datos = p.DsRecorrerDatos(E)
        ' After the state change, DsRecorrerDatos lists only B1, with state 1.
        Assert.Equal(New Object() {"B1", "PEQUEÑO", 1}, datos.Rows.Cast(Of DataRow)().Single().ItemArray)

        ' The client-type-2 price of 10000 shows as 11000 in the export lines, which matches the
        ' seeded IVA coefficient of 1.1.
        Sql("INSERT INTO PRECIO (CODPRODUCTO, CODTIPOCLIENTE, PRECIOVENTA, CODEMPRESA) VALUES (@P0, 2, 10000, @P2), (@P1, 2, 300, @P2)", pechuga, ala, E)
        Dim carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "erp403")).FullName
        ' The folder is emptied so that the pattern search for BALANZA-*.txt below finds exactly
        ' one file.
        For Each f In Directory.GetFiles(carpeta) : File.Delete(f) : Next
        ' The exports are written in code page 1252, so the file has to be read back with it for Ñ
        ' to compare equal.
        Dim ansi = Text.Encoding.GetEncoding(1252)
        Assert.True(p.Exportartxt(carpeta, E, ""))
        Assert.Equal({"00007PEQUEÑO" & Space(19) & "P11000000123"}, File.ReadAllLines(Path.Combine(carpeta, "BALANZA.txt"), ansi))
        ' When the extra filter leaves no product to export, Exportartxt returns False.
        Assert.False(p.Exportartxt(carpeta, E, " AND P.CODFAMILIA = 40301"))
        Dim mensaje = ""
        Assert.True(p.ExportarCodigotxt(carpeta, E, "", mensaje))
        ' The message counts only the weighed product.
        Assert.Equal("Proceso terminado" & vbNewLine & "1 registros exportados", mensaje)
        Dim balanza = File.ReadAllLines(Directory.GetFiles(carpeta, "BALANZA-*.txt").Single(), ansi)
        Assert.Equal("#Total de registros exportados = 1", balanza(2))
        Dim blancos = Space(23)
        ' The section, family and PLU lines start at the sixth line of the file. Empty fields are
        ' padded with 23 blanks.
        Assert.Equal({"SEC ,L1, AVES  ", "FAM ,F7, POLLOS  ",
                      " PLU ,00007,3, PEQUEÑO" & Space(19) & " ," & blancos & " ," & blancos & ", " & blancos & ",000123,PE , 11000, 00000,00000, 00000,N , 000, L1,F7, "},
                     balanza.Skip(5).Take(3))
        ' The table from DsRecorrerDatos drives this export, so only B1 appears.
        Assert.True(p.ExportartxtBascula(carpeta, E, datos))
        Assert.Equal({"B1" & Space(8) & "PEQUEÑO" & Space(43) & "1"}, File.ReadAllLines(Path.Combine(carpeta, "productos.txt"), ansi))

        ' A change sets the state back to 0 and loads the image again.
        Assert.True(p.Modificar(pechuga, "124", 0, 7, 40301, 40301, "", "", "", "", 40301, 40301, "40301", 40301, 40301, "0", "0", "0",
                                "PECHUGA ESP", "15/03/2024", 1, "9500", "9000", "9200", "5", "1", "100", "1", "3", "10", 1, "B1", "F7", "L1", "R1", "", 2, E, 1, "8", imagen))
        fila = p.DsRecorrerDescripcion(pechuga).Rows(0)
        Assert.Equal(New Object() {"124", "PECHUGA ESP", 9500D, 9200D, 8D, New Byte() {137, 80, 78, 71}},
                     {"CODIGOORIGINAL", "DESPRODUCTO", "ULTIMOCOSTO", "COSTOPROMEDIO", "CODIGOBALANZA", "IMAGEN"}.Select(Function(c) fila(c)))
        ' Modificar reset the state that ActualizarEstado had set to 1.
        Assert.Equal(0, p.DsRecorrerDatos(E).Rows(0)("ESTADO"))
        Assert.True(p.Eliminar(ala, "B2", "", "ALA", "F9", "L2", "R1", 2, E))
        Assert.Equal(New Object() {CDec(pechuga)}, p.DsRecorrerCodigo(E, 0, 0).Rows.Cast(Of DataRow)().Select(Function(r) r(0)))
        ' The audit holds two inserts, one change and one deletion, each as its own row.
        Assert.Equal({"1 0 0", "1 0 0", "0 1 0", "0 0 1"},
                     Filas(Sql("SELECT INSERTAR, MODIFICAR, ELIMINAR FROM AUDITORIA WHERE TABLA = 'Producto' AND CODEMPRESA = @P0", E)))
        ' The image file is removed only after Modificar has loaded it a second time.
        File.Delete(imagen)
    End Sub
End Class
