Imports System.Data.SqlClient
Imports System.Globalization

' The data of the management reports of part 021: each public method returns the DataSet that its
' screen gives to the report (or walks for its Excel export), read from the tables the other parts
' write. Reports laid out on DsBalance get the tables "Cabecera" and "Detalle" with its column
' names (Campo1.., Numero1..); the screens that pass the path of DsInforme.xsd get that schema
' filled. A report's filters, as the screen shows them, go to the one-row table "Cabecera"
' (Campo1, Campo2 ...). Dates and amounts come as the screens' text, in the program's culture
' (d/M/yyyy, decimal ","). The condiciones the screens build are SQL fragments that begin with
' AND and use the aliases named at each method.
Public Class Informes
    Private ser As New BD.ABD

#Region "Ayudas"

    ' Runs sql with its parameters (name, value, name, value ...) and fills table tabla of ds.
    Private Function Llenar(ByVal ds As DataSet, ByVal tabla As String, ByVal sql As String, ByVal ParamArray parametros() As Object) As DataTable
        Dim cnn As SqlConnection = ser.Abrir()
        Try
            Dim cmd As New SqlCommand(sql, cnn)
            cmd.CommandTimeout = 0
            For i As Integer = 0 To parametros.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(parametros(i)), If(parametros(i + 1), DBNull.Value))
            Next
            Call New SqlDataAdapter(cmd).Fill(ds, tabla)
        Finally
            ser.Cerrar(cnn)
        End Try
        Return ds.Tables(tabla)
    End Function

    ' Adds the one-row table "Cabecera" with the given values as text in Campo1, Campo2 ...
    Private Sub Cabecera(ByVal ds As DataSet, ByVal ParamArray valores() As Object)
        If Not ds.Tables.Contains("Cabecera") Then ds.Tables.Add("Cabecera")
        Dim tabla As DataTable = ds.Tables("Cabecera")
        Dim fila As DataRow
        For i As Integer = 1 To valores.Length
            If Not tabla.Columns.Contains("Campo" & i) Then tabla.Columns.Add("Campo" & i, GetType(String))
        Next
        fila = tabla.NewRow()
        For i As Integer = 1 To valores.Length
            fila("Campo" & i) = Convert.ToString(valores(i - 1))
        Next
        tabla.Rows.Add(fila)
    End Sub

    ' A DataSet shaped as 021's DsBalance.
    Private Shared Function NuevoDsBalance() As DataSet
        Return New DataSet("DsBalance")
    End Function

    ' The year of a screen's text: a bare year ("2024") or a date ("31/12/2024").
    Private Shared Function Anio(ByVal texto As String) As Integer
        If texto.Trim.Length > 4 Then Return Year(CDate(texto))
        Return CInt(Val(texto))
    End Function

    ' The first day of a period: a date, or the 1 January of a bare year; an empty text is read
    ' as SQL Server reads an empty date (1/1/1900), so the period has no lower bound.
    Private Shared Function Desde(ByVal texto As String) As Date
        If texto.Trim.Length = 0 Then Return New Date(1900, 1, 1)
        If texto.Trim.Length > 4 Then Return CDate(texto).Date
        Return New Date(Anio(texto), 1, 1)
    End Function

    ' The day after the last day of a period (a date, or the 31 December of a bare year), so
    ' that "< Hasta" takes in the whole last day.
    Private Shared Function Hasta(ByVal texto As String) As Date
        If texto.Trim.Length > 4 Then Return CDate(texto).Date.AddDays(1)
        Return New Date(Anio(texto) + 1, 1, 1)
    End Function

    ' The exchange rate a report's amounts are divided by; 1 when the text holds no positive
    ' amount.
    Private Shared Function Cotizacion(ByVal texto As String) As Decimal
        Dim valor As Decimal
        If Decimal.TryParse(texto, NumberStyles.Number, CultureInfo.CurrentCulture, valor) AndAlso valor > 0 Then Return valor
        Return 1
    End Function

#End Region

#Region "Flujo de caja anual (InfFlujoActual, InfFlujoProyectado)"

    ' Table "Detalle", one row per flow line (per flow type in the summary) of the company, sorted
    ' by Campo5 (ORDEN1 and ORDEN2 of the type and line, then the line's number):
    ' Campo1/Campo2 number and name of the flow type, Campo3 number of the line, Campo4 its
    ' TITULOINFORME, Campo6 the name shown, Campo7 TIPOFLUJO ("1" inflows, else outflows),
    ' Campo8 the total it belongs to ("TOTAL DISPONIBLE" or "TOTAL SALIDAS");
    ' Numero1-12 the months of FLUJODEDATOS (calculated and complements), Numero13 the year;
    ' Numero25, 27 .. 47 the inflows of each month and Numero26, 28 .. 48 the outflows (the same
    ' on every row); Numero49 the year's opening balance and Numero50-61 how much each of January
    ' to December moved it, so that their running sums give each month's opening and closing balance,
    ' as the screens' Excel exports add them up (the openings are SALDOINICIAL, then MES2 to MES12 of
    ' FLUJOCAJAINICIAL, as TipoFlujoCaja.ProcesarSaldos leaves them).
    ' The projection takes the previous year's amounts times (1 + PROYECTA / 100) of the year's
    ' FLUJOCAJAINICIAL row, and its month openings follow from SALDOINICIAL and the projected
    ' months. "Cabecera": Campo1 title, Campo2 year, Campo3 the title-on-every-page flag.
    Private Function FlujoAnual(ByVal anioTexto As String, ByVal codEmpresa As Long, ByVal titulo As Integer, ByVal resumen As Boolean, ByVal proyectado As Boolean) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Dim detalle, inicial As DataTable
        Dim sql, campos, grupo As String
        Dim anioInforme As Integer = Anio(anioTexto)
        Dim factor As Decimal = 1
        Dim entradas(12), salidas(12), saldos(12) As Decimal

        inicial = Llenar(New DataSet, "Inicial", "SELECT ISNULL(SALDOINICIAL, 0) AS SALDOINICIAL, ISNULL(PROYECTA, 0) AS PROYECTA, " & _
                         "ISNULL(MES2, 0) AS MES2, ISNULL(MES3, 0) AS MES3, ISNULL(MES4, 0) AS MES4, ISNULL(MES5, 0) AS MES5, " & _
                         "ISNULL(MES6, 0) AS MES6, ISNULL(MES7, 0) AS MES7, ISNULL(MES8, 0) AS MES8, ISNULL(MES9, 0) AS MES9, " & _
                         "ISNULL(MES10, 0) AS MES10, ISNULL(MES11, 0) AS MES11, ISNULL(MES12, 0) AS MES12 " & _
                         "FROM FLUJOCAJAINICIAL WHERE ANIO = @ANIO AND CODEMPRESA = @CODEMPRESA", "@ANIO", anioInforme, "@CODEMPRESA", codEmpresa)
        If proyectado AndAlso inicial.Rows.Count > 0 Then factor = 1 + CDec(inicial.Rows(0)("PROYECTA")) / 100

        If resumen Then
            campos = "'' AS Campo3, '' AS Campo4, " & _
                     "RIGHT('00000' + CAST(ISNULL(TF.ORDEN1, 0) AS VARCHAR(5)), 5) + RTRIM(TF.NUMTIPOFLUJO) AS Campo5, RTRIM(TF.DESTIPOFLUJO) AS Campo6, "
            grupo = "TF.ORDEN1, TF.NUMTIPOFLUJO, TF.DESTIPOFLUJO, TF.TIPOFLUJO"
        Else
            campos = "RTRIM(TFD.NUMTIPOFLUJODET) AS Campo3, RTRIM(ISNULL(TFD.TITULOINFORME, '')) AS Campo4, " & _
                     "RIGHT('00000' + CAST(ISNULL(TF.ORDEN1, 0) AS VARCHAR(5)), 5) + RIGHT('00000' + CAST(ISNULL(TFD.ORDEN2, 0) AS VARCHAR(5)), 5) + RTRIM(TFD.NUMTIPOFLUJODET) AS Campo5, " & _
                     "RTRIM(TFD.DESTIPOFLUJODET) AS Campo6, "
            grupo = "TF.ORDEN1, TF.NUMTIPOFLUJO, TF.DESTIPOFLUJO, TF.TIPOFLUJO, TFD.ORDEN2, TFD.NUMTIPOFLUJODET, TFD.TITULOINFORME, TFD.DESTIPOFLUJODET"
        End If
        sql = "SELECT RTRIM(TF.NUMTIPOFLUJO) AS Campo1, RTRIM(TF.DESTIPOFLUJO) AS Campo2, " & campos & _
              "CAST(ISNULL(TF.TIPOFLUJO, 0) AS VARCHAR(2)) AS Campo7, " & _
              "CASE WHEN TF.TIPOFLUJO = 1 THEN 'TOTAL DISPONIBLE' ELSE 'TOTAL SALIDAS' END AS Campo8, "
        For mes As Integer = 1 To 12
            sql &= "SUM(CASE WHEN F.MES = " & mes & " THEN F.TOTALCALCULADO ELSE 0 END) * @FACTOR AS Numero" & mes & ", "
        Next
        sql &= "SUM(ISNULL(F.TOTALCALCULADO, 0)) * @FACTOR AS Numero13 " & _
               "FROM TIPOFLUJO TF INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJO = TF.CODTIPOFLUJO " & _
               "LEFT JOIN FLUJODEDATOS F ON F.CODTIPOFLUJODET = TFD.CODTIPOFLUJODET AND F.ANIO = @ANIO AND F.CODEMPRESA = @CODEMPRESA " & _
               "WHERE TF.CODEMPRESA = @CODEMPRESA GROUP BY " & grupo & " ORDER BY Campo5"
        detalle = Llenar(ds, "Detalle", sql, "@FACTOR", factor, "@ANIO", If(proyectado, anioInforme - 1, anioInforme), "@CODEMPRESA", codEmpresa)

        For i As Integer = 25 To 61
            detalle.Columns.Add("Numero" & i, GetType(Decimal))
        Next
        For Each fila As DataRow In detalle.Rows
            For mes As Integer = 1 To 12
                If CStr(fila("Campo7")) = "1" Then
                    entradas(mes) += CDec(fila("Numero" & mes))
                Else
                    salidas(mes) += CDec(fila("Numero" & mes))
                End If
            Next
        Next
        If inicial.Rows.Count > 0 Then saldos(1) = CDec(inicial.Rows(0)("SALDOINICIAL"))
        For mes As Integer = 2 To 12
            If proyectado Then
                saldos(mes) = saldos(mes - 1) + entradas(mes - 1) - salidas(mes - 1)
            ElseIf inicial.Rows.Count > 0 Then
                saldos(mes) = CDec(inicial.Rows(0)("MES" & mes))
            End If
        Next
        For Each fila As DataRow In detalle.Rows
            For mes As Integer = 1 To 12
                fila("Numero" & (23 + 2 * mes)) = entradas(mes)
                fila("Numero" & (24 + 2 * mes)) = salidas(mes)
                fila("Numero" & (48 + mes)) = saldos(mes) - If(mes > 1, saldos(mes - 1), 0)
            Next
            fila("Numero61") = entradas(12) - salidas(12)
        Next

        Cabecera(ds, If(proyectado, "FLUJO DE CAJA PROYECTADO", "FLUJO DE CAJA"), anioInforme, titulo)
        Return ds
    End Function

    Public Function InfFlujoActual(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, False, False)
    End Function

    Public Function InfFlujoActualResumen(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, True, False)
    End Function

    Public Function InfFlujoActualExcel(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, False, False)
    End Function

    Public Function InfFlujoProyectado(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, False, True)
    End Function

    Public Function InfFlujoProyectadoResumen(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, True, True)
    End Function

    Public Function InfFlujoProyectadoExcel(ByVal anio As String, ByVal codEmpresa As Long, ByVal titulo As Integer) As DataSet
        Return FlujoAnual(anio, codEmpresa, titulo, False, True)
    End Function

#End Region

#Region "Flujo de caja del mes por categoria (InformeDetalladoFujoCaja)"

    ' DsInforme's table "FlujoDetallado": the lines of the flow type codTipoFlujo with what
    ' FLUJODEDATOS holds for the month: CALCULADO (built by 029), COMPLEMENTO (entered by hand,
    ' 006) and TOTAL. "Cabecera": Campo1 month, Campo2 year. The month is read by ANIO and MES, so
    ' condiciones (a FECHA range over the same month) and codUsuario are not needed here.
    Private Function FlujoDelMes(ByVal rutaXsd As String, ByVal codEmpresa As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "FlujoDetallado", _
               "SELECT RTRIM(TF.DESTIPOFLUJO) AS DESTIPOFLUJO, RTRIM(TFD.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TFD.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "RTRIM(ISNULL(TFD.TITULOINFORME, '')) AS TITULOINFORME, " & _
               "SUM(CASE WHEN F.COMPLEMENTO = 1 THEN 0 ELSE ISNULL(F.TOTALCALCULADO, 0) END) AS CALCULADO, " & _
               "SUM(CASE WHEN F.COMPLEMENTO = 1 THEN F.TOTALCALCULADO ELSE 0 END) AS COMPLEMENTO, " & _
               "SUM(ISNULL(F.TOTALCALCULADO, 0)) AS TOTAL " & _
               "FROM TIPOFLUJODET TFD INNER JOIN TIPOFLUJO TF ON TF.CODTIPOFLUJO = TFD.CODTIPOFLUJO " & _
               "LEFT JOIN FLUJODEDATOS F ON F.CODTIPOFLUJODET = TFD.CODTIPOFLUJODET AND F.ANIO = @ANIO AND F.MES = @MES AND F.CODEMPRESA = @CODEMPRESA " & _
               "WHERE TFD.CODTIPOFLUJO = @CODTIPOFLUJO " & _
               "GROUP BY TF.DESTIPOFLUJO, TFD.ORDEN2, TFD.NUMTIPOFLUJODET, TFD.DESTIPOFLUJODET, TFD.TITULOINFORME " & _
               "ORDER BY TFD.ORDEN2, TFD.NUMTIPOFLUJODET", _
               "@ANIO", anio, "@MES", mes, "@CODEMPRESA", codEmpresa, "@CODTIPOFLUJO", codTipoFlujo)
        Cabecera(ds, mes, anio)
        Return ds
    End Function

    Public Function InformeEntradasNormalesconVentasCobranza(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Return FlujoDelMes(rutaXsd, codEmpresa, codTipoFlujo, mes, anio)
    End Function

    Public Function InformeEntradasExcepcionales(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Return FlujoDelMes(rutaXsd, codEmpresa, codTipoFlujo, mes, anio)
    End Function

    Public Function InformeSalidasNormales(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Return FlujoDelMes(rutaXsd, codEmpresa, codTipoFlujo, mes, anio)
    End Function

    Public Function InformeGastosOperativos(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Return FlujoDelMes(rutaXsd, codEmpresa, codTipoFlujo, mes, anio)
    End Function

    Public Function InformeSalidasExcepcionales(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal codUsuario As Long, ByVal codTipoFlujo As Long, ByVal mes As Integer, ByVal anio As Integer) As DataSet
        Return FlujoDelMes(rutaXsd, codEmpresa, codTipoFlujo, mes, anio)
    End Function

#End Region

#Region "Tipos de flujo y flujos asignados (InfTipoFlujo, InfFlujoAsignado, InfDebitosxFlujoCaja)"

    ' DsInforme's table "TipoDebito": every flow line (TIPOFLUJODET, alias TF in condiciones) of
    ' the company under its flow type, with the debit types (TIPODEBITO) assigned to it, if any.
    ' "Cabecera": Campo1 company, Campo2 branch, Campo3/Campo4 the range shown. Rows come by
    ' number; orden is not used (the only caller passes 0).
    Public Function InfTipoDebito(ByVal rutaXsd As String, ByVal codEmpresa As Long, ByVal empresa As String, ByVal codSucursal As Long, ByVal sucursal As String, _
                                  ByVal condiciones As String, ByVal desde As String, ByVal hasta As String, ByVal orden As Integer) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "TipoDebito", _
               "SELECT RTRIM(T.NUMTIPOFLUJO) AS NUMTIPOFLUJO, RTRIM(T.DESTIPOFLUJO) AS DESTIPOFLUJO, " & _
               "RTRIM(TF.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TF.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "RTRIM(ISNULL(TDB.NUMTIPODEBITO, '')) AS NUMTIPODEBITO, RTRIM(ISNULL(TDB.DESTIPODEBITO, '')) AS DESTIPODEBITO " & _
               "FROM TIPOFLUJODET TF INNER JOIN TIPOFLUJO T ON T.CODTIPOFLUJO = TF.CODTIPOFLUJO " & _
               "LEFT JOIN TIPODEBITO TDB ON TDB.CODTIPOFLUJODET = TF.CODTIPOFLUJODET " & _
               "WHERE TF.CODEMPRESA = @CODEMPRESA " & condiciones & _
               "ORDER BY T.ORDEN1, TF.NUMTIPOFLUJODET, TDB.NUMTIPODEBITO", _
               "@CODEMPRESA", codEmpresa)
        Cabecera(ds, empresa, sucursal, desde, hasta)
        Return ds
    End Function

    ' DsInforme's table "FlujoAsignado": the suppliers (PROVEEDOR) and debit types (TIPODEBITO)
    ' that have a flow line (TIPOFLUJODET, alias TFD in condiciones) assigned, with ORIGEN
    ' telling which. "Cabecera": Campo1/Campo2 the range shown.
    Public Function infFlujoAsignado(ByVal rutaXsd As String, ByVal condiciones As String, ByVal codEmpresa As Long, ByVal desde As String, ByVal hasta As String) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "FlujoAsignado", _
               "SELECT RTRIM(TF.NUMTIPOFLUJO) AS NUMTIPOFLUJO, RTRIM(TF.DESTIPOFLUJO) AS DESTIPOFLUJO, " & _
               "RTRIM(TFD.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TFD.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "'PROVEEDOR' AS ORIGEN, RTRIM(PR.NUMPROVEEDOR) AS NUMERO, RTRIM(PR.APELLIDO) + ' ' + RTRIM(PR.NOMBRE) AS DESCRIPCION " & _
               "FROM PROVEEDOR PR INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = PR.CODTIPOFLUJODET " & _
               "INNER JOIN TIPOFLUJO TF ON TF.CODTIPOFLUJO = TFD.CODTIPOFLUJO " & _
               "WHERE PR.CODEMPRESA = @CODEMPRESA " & condiciones & _
               "UNION ALL " & _
               "SELECT RTRIM(TF.NUMTIPOFLUJO) AS NUMTIPOFLUJO, RTRIM(TF.DESTIPOFLUJO) AS DESTIPOFLUJO, " & _
               "RTRIM(TFD.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TFD.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "'TIPO DE DEBITO' AS ORIGEN, RTRIM(TDB.NUMTIPODEBITO) AS NUMERO, RTRIM(TDB.DESTIPODEBITO) AS DESCRIPCION " & _
               "FROM TIPODEBITO TDB INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = TDB.CODTIPOFLUJODET " & _
               "INNER JOIN TIPOFLUJO TF ON TF.CODTIPOFLUJO = TFD.CODTIPOFLUJO " & _
               "WHERE TFD.CODEMPRESA = @CODEMPRESA " & condiciones & _
               "ORDER BY NUMTIPOFLUJODET, ORIGEN, NUMERO", _
               "@CODEMPRESA", codEmpresa)
        Cabecera(ds, desde, hasta)
        Return ds
    End Function

    ' DsInforme's table "DebitosFlujo": the company's debits that are not void, under the flow line
    ' of their debit type. condiciones use D (DEBITOS) and TD (TIPOFLUJODET). IMPORTEGUARANIES is
    ' IMPORTE times COTIZACION1. "Cabecera": Campo1/Campo2 dates, Campo3/Campo4 debits,
    ' Campo5/Campo6 flows, as shown.
    Public Function infDebitosSegunFlujo(ByVal rutaXsd As String, ByVal condiciones As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                         ByVal debitoDesde As String, ByVal debitoHasta As String, ByVal flujoDesde As String, ByVal flujoHasta As String, ByVal codEmpresa As Long) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "DebitosFlujo", _
               "SELECT RTRIM(TD.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TD.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "D.NUMBOLETA, D.FECHA, D.FECHAVENCIMIENTO, RTRIM(D.NOMBREBENE) AS NOMBREBENE, RTRIM(ISNULL(B.DESBANCO, '')) AS BANCO, " & _
               "RTRIM(D.NUMCUENTA) AS NUMCUENTA, D.IMPORTE, ISNULL(D.COTIZACION1, 1) AS COTIZACION1, D.IMPORTE * ISNULL(D.COTIZACION1, 1) AS IMPORTEGUARANIES " & _
               "FROM DEBITOS D INNER JOIN TIPODEBITO TDB ON TDB.CODTIPODEBITO = D.CODTIPODEBITO " & _
               "INNER JOIN TIPOFLUJODET TD ON TD.CODTIPOFLUJODET = TDB.CODTIPOFLUJODET " & _
               "LEFT JOIN BANCO B ON B.CODBANCO = D.CODBANCO " & _
               "WHERE D.CODEMPRESA = @CODEMPRESA AND ISNULL(D.ANULADO, 0) = 0 " & condiciones & _
               "ORDER BY TD.NUMTIPOFLUJODET, D.FECHA, D.NUMBOLETA", _
               "@CODEMPRESA", codEmpresa)
        Cabecera(ds, fechaDesde, fechaHasta, debitoDesde, debitoHasta, flujoDesde, flujoHasta)
        Return ds
    End Function

#End Region

#Region "Contratos (InfContratoPorProveedor)"

    ' The company's contracts (022). condiciones use P (PROVEEDOR), TFD (TIPOFLUJODET) and FECHA,
    ' which is the contract's date FECHACONTRATO.
    Private Const ContratosDesde As String = _
        "FROM CONTRATOS C INNER JOIN PROVEEDOR P ON P.CODPROVEEDOR = C.CODPROVEEDOR " & _
        "LEFT JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = C.CODTIPOFLUJODET " & _
        "LEFT JOIN MONEDA M ON M.CODMONEDA = C.CODMONEDA "

    Private Const ContratosCampos As String = _
        "SELECT C.NUMCONTRATO, C.FECHACONTRATO, RTRIM(P.NUMPROVEEDOR) AS NUMPROVEEDOR, RTRIM(P.APELLIDO) + ' ' + RTRIM(P.NOMBRE) AS PROVEEDOR, " & _
        "RTRIM(ISNULL(TFD.NUMTIPOFLUJODET, '')) AS NUMTIPOFLUJODET, RTRIM(ISNULL(TFD.DESTIPOFLUJODET, '')) AS DESTIPOFLUJODET, " & _
        "RTRIM(ISNULL(M.NUMMONEDA, '')) AS NUMMONEDA, C.MONTO, C.INTERES, C.TOTALCONTRATO, C.CANTIDADCUOTAS, "

    ' DsInforme's table "Contratos", one row per contract; SALDO is what its instalments still owe.
    ' "Cabecera": Campo1/Campo2 dates, Campo3/Campo4 suppliers, Campo5/Campo6 flows, as shown.
    Public Function infContratosResumen(ByVal rutaXsd As String, ByVal condiciones As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                        ByVal proveedorDesde As String, ByVal proveedorHasta As String, ByVal flujoDesde As String, ByVal flujoHasta As String, ByVal codEmpresa As Long) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "Contratos", _
               ContratosCampos & "ISNULL((SELECT SUM(CD.SALDOCUOTA) FROM CONTRATOSDETALLE CD WHERE CD.CODCONTRATO = C.CODCONTRATO), 0) AS SALDO " & _
               ContratosDesde & "WHERE C.CODEMPRESA = @CODEMPRESA " & condiciones.Replace("FECHA", "C.FECHACONTRATO") & _
               "ORDER BY P.NUMPROVEEDOR, C.NUMCONTRATO", _
               "@CODEMPRESA", codEmpresa)
        Cabecera(ds, fechaDesde, fechaHasta, proveedorDesde, proveedorHasta, flujoDesde, flujoHasta)
        Return ds
    End Function

    ' DsInforme's table "ContratosDetalle", one row per instalment of each contract.
    Public Function infContratosDetallado(ByVal rutaXsd As String, ByVal condiciones As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                          ByVal proveedorDesde As String, ByVal proveedorHasta As String, ByVal flujoDesde As String, ByVal flujoHasta As String, ByVal codEmpresa As Long) As DataSet
        Dim ds As New DataSet
        ds.ReadXmlSchema(rutaXsd)
        Llenar(ds, "ContratosDetalle", _
               ContratosCampos & "CD.NUMEROCUOTA, CD.FECHAVCTO, CD.IMPORTECUOTA, CD.SALDOCUOTA " & _
               ContratosDesde & "INNER JOIN CONTRATOSDETALLE CD ON CD.CODCONTRATO = C.CODCONTRATO " & _
               "WHERE C.CODEMPRESA = @CODEMPRESA " & condiciones.Replace("FECHA", "C.FECHACONTRATO") & _
               "ORDER BY P.NUMPROVEEDOR, C.NUMCONTRATO, CD.NUMEROCUOTA", _
               "@CODEMPRESA", codEmpresa)
        Cabecera(ds, fechaDesde, fechaHasta, proveedorDesde, proveedorHasta, flujoDesde, flujoHasta)
        Return ds
    End Function

#End Region

#Region "Listados de las pantallas de carga (Complemento, SaldoInicial, SaldoInicialFinanciero)"

    ' Table "Complementos": the hand-entered rows of FLUJODEDATOS (COMPLEMENTO = 1) with their
    ' flow line; tipo 1 orders by number, otherwise by name.
    Public Function infComplementos(ByVal tipo As Integer) As DataSet
        Dim ds As New DataSet
        Llenar(ds, "Complementos", _
               "SELECT RTRIM(TFD.NUMTIPOFLUJODET) AS NUMTIPOFLUJODET, RTRIM(TFD.DESTIPOFLUJODET) AS DESTIPOFLUJODET, " & _
               "F.ANIO, F.MES, F.TOTALCALCULADO, F.FECGRA " & _
               "FROM FLUJODEDATOS F INNER JOIN TIPOFLUJODET TFD ON TFD.CODTIPOFLUJODET = F.CODTIPOFLUJODET " & _
               "WHERE F.COMPLEMENTO = 1 ORDER BY " & If(tipo = 1, "TFD.NUMTIPOFLUJODET", "TFD.DESTIPOFLUJODET") & ", F.ANIO, F.MES")
        Return ds
    End Function

    ' Table "SaldoInicial": the yearly opening balances of the cash flow; tipo 1 orders by code,
    ' otherwise by year.
    Public Function infSaldoInicialFlujo(ByVal tipo As Integer) As DataSet
        Dim ds As New DataSet
        Llenar(ds, "SaldoInicial", _
               "SELECT ANIO, ISNULL(SALDOINICIAL, 0) AS SALDOINICIAL, ISNULL(PROYECTA, 0) AS PROYECTA, FECGRA " & _
               "FROM FLUJOCAJAINICIAL ORDER BY " & If(tipo = 1, "CODFLUJOINICIAL", "ANIO"))
        Return ds
    End Function

    ' Table "SaldoInicial": the opening balances per account (028); tipo 1 orders by account
    ' number, otherwise by its name.
    Public Function infSaldoInicialFinanciero(ByVal tipo As Integer) As DataSet
        Dim ds As New DataSet
        Llenar(ds, "SaldoInicial", _
               "SELECT RTRIM(PL.NUMPLANCUENTA) AS NUMPLANCUENTA, RTRIM(PL.DESPLANCUENTA) AS DESPLANCUENTA, " & _
               "SF.INICIOPERIODO, SF.FINPERIODO, ISNULL(SF.SALDOINICIAL, 0) AS SALDOINICIAL " & _
               "FROM SALDOINICIALFINANCIERO SF INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = SF.CODPLANCUENTA " & _
               "ORDER BY " & If(tipo = 1, "PL.NUMPLANCUENTA", "PL.DESPLANCUENTA") & ", SF.INICIOPERIODO")
        Return ds
    End Function

#End Region

#Region "Estado financiero (ControlMovimiento, InfEstadoFCtaContable, AnalisisFinanciero)"

    ' The ledger that 028 posts: MOVIFINANCIERO (FECHAMOVI, CODEMPRESA) and its lines
    ' MOVIFINANCIERODET (CODPLANCUENTA, IMPORTEDEBE, IMPORTEHABER), in the main currency.
    Private Const Libro As String = _
        "FROM MOVIFINANCIERO M INNER JOIN MOVIFINANCIERODET D ON D.CODFINANCIERO = M.CODFINANCIERO " & _
        "INNER JOIN PLANCUENTAS P ON P.CODPLANCUENTA = D.CODPLANCUENTA "

    Private Const LibroPeriodo As String = "WHERE M.CODEMPRESA = @CODEMPRESA AND M.FECHAMOVI >= @DESDE AND M.FECHAMOVI < @HASTA "

    ' Table "Detalle" of the accounts of NIVELCUENTA nivel that group the accounts moved in the
    ' period by number: Campo1 number, Campo2 name,
    ' Numero1 the opening balances (SALDOINICIALFINANCIERO) of periods that overlap this one,
    ' Numero2 debit, Numero3 credit, Numero4 debit minus credit.
    Private Function Cuentas(ByVal ds As DataSet, ByVal codEmpresa As Long, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal nivel As Integer) As DataTable
        Dim grupo As String = "INNER JOIN PLANCUENTAS G ON G.CODEMPRESA = P.CODEMPRESA AND G.NIVELCUENTA = @NIVEL " & _
                              "AND LEFT(P.NUMPLANCUENTA, LEN(G.NUMPLANCUENTA)) = RTRIM(G.NUMPLANCUENTA) "
        Return Llenar(ds, "Detalle", _
               "SELECT RTRIM(G.NUMPLANCUENTA) AS Campo1, RTRIM(G.DESPLANCUENTA) AS Campo2, " & _
               "ISNULL((SELECT SUM(S.SALDOINICIAL) FROM SALDOINICIALFINANCIERO S INNER JOIN PLANCUENTAS C ON C.CODPLANCUENTA = S.CODPLANCUENTA " & _
               "WHERE S.CODEMPRESA = @CODEMPRESA AND S.INICIOPERIODO < @HASTA AND S.FINPERIODO >= @DESDE " & _
               "AND LEFT(C.NUMPLANCUENTA, LEN(G.NUMPLANCUENTA)) = RTRIM(G.NUMPLANCUENTA)), 0) AS Numero1, " & _
               "SUM(ISNULL(D.IMPORTEDEBE, 0)) AS Numero2, SUM(ISNULL(D.IMPORTEHABER, 0)) AS Numero3, " & _
               "SUM(ISNULL(D.IMPORTEDEBE, 0) - ISNULL(D.IMPORTEHABER, 0)) AS Numero4 " & _
               Libro & grupo & LibroPeriodo & _
               "GROUP BY G.NUMPLANCUENTA, G.DESPLANCUENTA ORDER BY Campo1", _
               "@CODEMPRESA", codEmpresa, "@DESDE", Desde(fechaDesde), "@HASTA", Hasta(fechaHasta), "@NIVEL", nivel)
    End Function

    ' The five numbers the screens pass after the dates (always 1, 1, 1, 2, 0) are taken as they
    ' come and not used.
    ' "Detalle" per account moved in the period: Campo1 number, Campo2 name, Numero1-12 debit minus
    ' credit of each month (January to December, the months of every year in the period added
    ' together), Numero13 of the whole period. "Cabecera": Campo1 company, Campo2/Campo3 the dates.
    Public Function InfFinancieroCuenta(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                        ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Dim sql As String = "SELECT RTRIM(P.NUMPLANCUENTA) AS Campo1, RTRIM(P.DESPLANCUENTA) AS Campo2, "
        For mes As Integer = 1 To 12
            sql &= "SUM(CASE WHEN MONTH(M.FECHAMOVI) = " & mes & " THEN ISNULL(D.IMPORTEDEBE, 0) - ISNULL(D.IMPORTEHABER, 0) ELSE 0 END) AS Numero" & mes & ", "
        Next
        sql &= "SUM(ISNULL(D.IMPORTEDEBE, 0) - ISNULL(D.IMPORTEHABER, 0)) AS Numero13 " & _
               Libro & LibroPeriodo & "GROUP BY P.NUMPLANCUENTA, P.DESPLANCUENTA ORDER BY Campo1"
        Llenar(ds, "Detalle", sql, "@CODEMPRESA", codEmpresa, "@DESDE", Desde(fechaDesde), "@HASTA", Hasta(fechaHasta))
        Cabecera(ds, empresa, fechaDesde, fechaHasta)
        Return ds
    End Function

    ' "Detalle" per account of level 1 of the plan, summing the accounts under it (see Cuentas).
    Public Function InfFinancieroCuenta1(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                         ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Cuentas(ds, codEmpresa, fechaDesde, fechaHasta, 1)
        Cabecera(ds, empresa, fechaDesde, fechaHasta)
        Return ds
    End Function

    ' "Detalle" per account of level 2 of the plan, summing the accounts under it (see Cuentas).
    Public Function InfFinancieroCuenta2(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                         ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Cuentas(ds, codEmpresa, fechaDesde, fechaHasta, 2)
        Cabecera(ds, empresa, fechaDesde, fechaHasta)
        Return ds
    End Function

    ' "Detalle" per account moved in the period: Campo1 number, Campo2 name, Numero1 debit,
    ' Numero2 credit, Numero3 the debit balance and Numero4 the credit balance (one of them is 0).
    Public Function InfResultadoEstado(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                       ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Llenar(ds, "Detalle", _
               "SELECT RTRIM(P.NUMPLANCUENTA) AS Campo1, RTRIM(P.DESPLANCUENTA) AS Campo2, " & _
               "SUM(ISNULL(D.IMPORTEDEBE, 0)) AS Numero1, SUM(ISNULL(D.IMPORTEHABER, 0)) AS Numero2, " & _
               "CASE WHEN SUM(ISNULL(D.IMPORTEDEBE, 0)) > SUM(ISNULL(D.IMPORTEHABER, 0)) THEN SUM(ISNULL(D.IMPORTEDEBE, 0)) - SUM(ISNULL(D.IMPORTEHABER, 0)) ELSE 0 END AS Numero3, " & _
               "CASE WHEN SUM(ISNULL(D.IMPORTEHABER, 0)) > SUM(ISNULL(D.IMPORTEDEBE, 0)) THEN SUM(ISNULL(D.IMPORTEHABER, 0)) - SUM(ISNULL(D.IMPORTEDEBE, 0)) ELSE 0 END AS Numero4 " & _
               Libro & LibroPeriodo & "GROUP BY P.NUMPLANCUENTA, P.DESPLANCUENTA ORDER BY Campo1", _
               "@CODEMPRESA", codEmpresa, "@DESDE", Desde(fechaDesde), "@HASTA", Hasta(fechaHasta))
        Cabecera(ds, empresa, fechaDesde, fechaHasta)
        Return ds
    End Function

    ' The groups of the plan (ORDENPLANDECUENTAS holds the number each group's accounts begin
    ' with), tried in the order 028 uses, and the balance of each at the start and at the end of
    ' the period: opening balances plus debit minus credit for ACTIVO and EGRESOS, credit minus
    ' debit for the others.
    Private Shared ReadOnly NombresGrupos() As String = {"ACTIVO", "PATRIMONIO", "PASIVO", "INGRESOS", "EGRESOS", "RESULTADO"}

    Private Function Grupos(ByVal codEmpresa As Long, ByVal fechaDesde As String, ByVal fechaHasta As String) As Dictionary(Of String, Decimal())
        Dim saldos As New Dictionary(Of String, Decimal())
        Dim orden As DataTable = Llenar(New DataSet, "Orden", "SELECT ACTIVO, PATRIMONIO, PASIVO, INGRESOS, EGRESOS, RESULTADO FROM ORDENPLANDECUENTAS WHERE CODEMPRESA = @CODEMPRESA", "@CODEMPRESA", codEmpresa)
        ' Every account of the plan: one with an opening balance and no movement in the period
        ' still counts. Numero1 its opening balances (as in Cuentas), Numero4 debit minus credit.
        Dim cuentasPeriodo As DataTable = Llenar(New DataSet, "Cuentas", _
               "SELECT RTRIM(P.NUMPLANCUENTA) AS Campo1, " & _
               "ISNULL((SELECT SUM(S.SALDOINICIAL) FROM SALDOINICIALFINANCIERO S WHERE S.CODPLANCUENTA = P.CODPLANCUENTA " & _
               "AND S.CODEMPRESA = @CODEMPRESA AND S.INICIOPERIODO < @HASTA AND S.FINPERIODO >= @DESDE), 0) AS Numero1, " & _
               "ISNULL((SELECT SUM(ISNULL(D.IMPORTEDEBE, 0) - ISNULL(D.IMPORTEHABER, 0)) FROM MOVIFINANCIERO M " & _
               "INNER JOIN MOVIFINANCIERODET D ON D.CODFINANCIERO = M.CODFINANCIERO " & LibroPeriodo & "AND D.CODPLANCUENTA = P.CODPLANCUENTA), 0) AS Numero4 " & _
               "FROM PLANCUENTAS P WHERE P.CODEMPRESA = @CODEMPRESA", _
               "@CODEMPRESA", codEmpresa, "@DESDE", Desde(fechaDesde), "@HASTA", Hasta(fechaHasta))
        Dim prefijo As String
        Dim movimiento As Decimal

        For Each nombre As String In NombresGrupos
            saldos(nombre) = New Decimal() {0, 0}
        Next
        If orden.Rows.Count = 0 Then Return saldos
        For Each cuenta As DataRow In cuentasPeriodo.Rows
            For Each nombre As String In NombresGrupos
                prefijo = Convert.ToString(orden.Rows(0)(nombre)).Trim
                If prefijo <> "" AndAlso CStr(cuenta("Campo1")).StartsWith(prefijo) Then
                    movimiento = CDec(cuenta("Numero4"))
                    If nombre <> "ACTIVO" AndAlso nombre <> "EGRESOS" Then movimiento = -movimiento
                    saldos(nombre)(0) += CDec(cuenta("Numero1"))
                    saldos(nombre)(1) += CDec(cuenta("Numero1")) + movimiento
                    Exit For
                End If
            Next
        Next
        Return saldos
    End Function

    ' "Detalle" of an analysis: Campo1 the concept, Numero1 at the start of the period, Numero2 at
    ' the end, Numero3 the change. "Cabecera": Campo1 company, Campo2/Campo3 dates, Campo4 title.
    Private Function Analisis(ByVal titulo As String, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String) As DataSet
        Dim ds As DataSet = NuevoDsBalance()
        Dim detalle As DataTable = ds.Tables.Add("Detalle")
        detalle.Columns.Add("Campo1", GetType(String))
        For i As Integer = 1 To 5
            detalle.Columns.Add("Numero" & i, GetType(Decimal))
        Next
        Cabecera(ds, empresa, fechaDesde, fechaHasta, titulo)
        Return ds
    End Function

    Private Shared Function Linea(ByVal ds As DataSet, ByVal concepto As String, ByVal inicio As Decimal, ByVal fin As Decimal) As DataRow
        Return ds.Tables("Detalle").Rows.Add(concepto, inicio, fin, fin - inicio)
    End Function

    Private Shared Function Cociente(ByVal a As Decimal, ByVal b As Decimal) As Decimal
        If b = 0 Then Return 0
        Return Math.Round(a / b, 4)
    End Function

    ' Aplicacion de capitales: each group at the start and end; Numero4 what the change applied
    ' (a rise of ACTIVO or EGRESOS, a fall of the others) and Numero5 what it provided.
    Public Function InfAnalisisFinancieroI(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                           ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = Analisis("ANALISIS DE LA APLICACION DE CAPITALES", empresa, fechaDesde, fechaHasta)
        Dim saldos As Dictionary(Of String, Decimal()) = Grupos(codEmpresa, fechaDesde, fechaHasta)
        Dim fila As DataRow
        Dim cambio As Decimal
        For Each nombre As String In {"ACTIVO", "PASIVO", "PATRIMONIO", "INGRESOS", "EGRESOS"}
            fila = Linea(ds, nombre, saldos(nombre)(0), saldos(nombre)(1))
            cambio = saldos(nombre)(1) - saldos(nombre)(0)
            If nombre = "ACTIVO" OrElse nombre = "EGRESOS" Then cambio = -cambio
            fila("Numero4") = If(cambio < 0, -cambio, 0)
            fila("Numero5") = If(cambio > 0, cambio, 0)
        Next
        Return ds
    End Function

    ' Liquidez: ACTIVO and PASIVO, their quotient and the working capital (their difference).
    Public Function InfAnalisisFinancieroII(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                            ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = Analisis("ANALISIS DE LA LIQUIDEZ", empresa, fechaDesde, fechaHasta)
        Dim s As Dictionary(Of String, Decimal()) = Grupos(codEmpresa, fechaDesde, fechaHasta)
        Linea(ds, "ACTIVO", s("ACTIVO")(0), s("ACTIVO")(1))
        Linea(ds, "PASIVO", s("PASIVO")(0), s("PASIVO")(1))
        Linea(ds, "LIQUIDEZ (ACTIVO / PASIVO)", Cociente(s("ACTIVO")(0), s("PASIVO")(0)), Cociente(s("ACTIVO")(1), s("PASIVO")(1)))
        Linea(ds, "CAPITAL DE TRABAJO (ACTIVO - PASIVO)", s("ACTIVO")(0) - s("PASIVO")(0), s("ACTIVO")(1) - s("PASIVO")(1))
        Return ds
    End Function

    ' Solvencia: ACTIVO, PASIVO, PATRIMONIO and the quotients ACTIVO / PASIVO (solvency),
    ' PASIVO / PATRIMONIO (debt) and PATRIMONIO / ACTIVO (autonomy).
    Public Function InfAnalisisFinancieroIII(ByVal codEmpresa As Long, ByVal empresa As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                             ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer, ByVal p4 As Integer, ByVal p5 As Integer) As DataSet
        Dim ds As DataSet = Analisis("ANALISIS DE LA SOLVENCIA", empresa, fechaDesde, fechaHasta)
        Dim s As Dictionary(Of String, Decimal()) = Grupos(codEmpresa, fechaDesde, fechaHasta)
        Linea(ds, "ACTIVO", s("ACTIVO")(0), s("ACTIVO")(1))
        Linea(ds, "PASIVO", s("PASIVO")(0), s("PASIVO")(1))
        Linea(ds, "PATRIMONIO", s("PATRIMONIO")(0), s("PATRIMONIO")(1))
        Linea(ds, "SOLVENCIA (ACTIVO / PASIVO)", Cociente(s("ACTIVO")(0), s("PASIVO")(0)), Cociente(s("ACTIVO")(1), s("PASIVO")(1)))
        Linea(ds, "ENDEUDAMIENTO (PASIVO / PATRIMONIO)", Cociente(s("PASIVO")(0), s("PATRIMONIO")(0)), Cociente(s("PASIVO")(1), s("PATRIMONIO")(1)))
        Linea(ds, "AUTONOMIA (PATRIMONIO / ACTIVO)", Cociente(s("PATRIMONIO")(0), s("ACTIVO")(0)), Cociente(s("PATRIMONIO")(1), s("ACTIVO")(1)))
        Return ds
    End Function

#End Region

#Region "Produccion de mataderos (RangoProduccionMatadero, RangoProduccionMataderoSubProducto)"

    ' The runs of the slaughterhouse (PRODUCCIONMATADERO*, 033) or of its by-product plant
    ' (PRODUCCIONMATADEROSUB*, 025), alias PM, with their branch S, as condiciones name them; the
    ' outputs' amounts are turned into the report's currency: unchanged when the run is in it,
    ' otherwise times the run's COTIZACION1 and divided by the screen's rate.
    ' agrupar 0, table "Produccion": one row per output of each run, with the run's inputs
    ' (CANTIDADINGRESO, PESOINGRESO, COSTOINGRESO summed over its input lines); SUBPRODUCTO is 1 on
    ' the output that is the configured by-product. agrupar 1, table "ProduccionMes": per month and
    ' product; agrupar 2, table "ProduccionMes": per month.
    ' "Cabecera": Campo1/Campo2 branches, Campo3/Campo4 dates, Campo5/Campo6 run numbers,
    ' Campo7 currency, Campo8 rate, Campo9 "1" when the report shows dates. usuNivel is not used.
    Private Function Matadero(ByVal subProducto As Boolean, ByVal agrupar As Integer, ByVal sucursalDesde As String, ByVal sucursalHasta As String, _
                              ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal numeroDesde As String, ByVal numeroHasta As String, _
                              ByVal codMoneda As Object, ByVal moneda As String, ByVal cotizacionTexto As String, ByVal condiciones As String, _
                              ByVal mostrarFecha As Integer, ByVal codSubProducto As Object) As DataSet
        Dim ds As New DataSet
        Dim cab As String = If(subProducto, "PRODUCCIONMATADEROSUB", "PRODUCCIONMATADERO")
        Dim cod As String = If(subProducto, "CODPRODUCCIONSUB", "CODPRODUCCION")
        Dim num As String = If(subProducto, "NUMPRODUCCIONSUB", "NUMPRODUCCION")
        Dim fec As String = If(subProducto, "FECHAPRODSUB", "FECHAPRODUCCION")
        Dim cambio As String = "(CASE WHEN PM.CODMONEDA = @CODMONEDA THEN 1 ELSE ISNULL(PM.COTIZACION1, 1) / @COTIZACION END)"
        Dim desdeSql As String = "FROM " & cab & " PM INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PM.CODSUCURSAL " & _
                                 "INNER JOIN " & cab & "SALIDA PS ON PS." & cod & " = PM." & cod & " " & _
                                 "INNER JOIN PRODUCTOS P ON P.CODPRODUCTO = PS.CODPRODUCTO " & _
                                 "WHERE 1 = 1 " & condiciones
        Dim sql As String

        Select Case agrupar
            Case 0
                sql = "SELECT RTRIM(PM." & num & ") AS NUMPRODUCCION, PM." & fec & " AS FECHA, RTRIM(S.NUMSUCURSAL) AS NUMSUCURSAL, RTRIM(S.DESSUCURSAL) AS DESSUCURSAL, " & _
                      "RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, PS.CANTIDAD, " & _
                      "PS.COSTO * " & cambio & " AS COSTO, PS.PRECIO * " & cambio & " AS PRECIO, " & _
                      "PS.CANTIDAD * PS.COSTO * " & cambio & " AS TOTALCOSTO, PS.CANTIDAD * PS.PRECIO * " & cambio & " AS TOTALPRECIO, " & _
                      "CASE WHEN PS.CODPRODUCTO = @CODSUBPRODUCTO THEN 1 ELSE 0 END AS SUBPRODUCTO, " & _
                      "ISNULL((SELECT SUM(I.CANTIDAD) FROM " & cab & "INGRESO I WHERE I." & cod & " = PM." & cod & "), 0) AS CANTIDADINGRESO, " & _
                      "ISNULL((SELECT SUM(I.PESO) FROM " & cab & "INGRESO I WHERE I." & cod & " = PM." & cod & "), 0) AS PESOINGRESO, " & _
                      "ISNULL((SELECT SUM(I.COSTO) FROM " & cab & "INGRESO I WHERE I." & cod & " = PM." & cod & "), 0) * " & cambio & " AS COSTOINGRESO " & _
                      desdeSql & "ORDER BY PM." & num & ", P.CODIGOBARRA"
            Case 1
                sql = "SELECT YEAR(PM." & fec & ") AS ANIO, MONTH(PM." & fec & ") AS MES, RTRIM(P.CODIGOBARRA) AS CODIGOBARRA, RTRIM(P.DESPRODUCTO) AS DESPRODUCTO, " & _
                      "SUM(PS.CANTIDAD) AS CANTIDAD, SUM(PS.CANTIDAD * PS.COSTO * " & cambio & ") AS TOTALCOSTO, " & _
                      "SUM(PS.CANTIDAD * PS.PRECIO * " & cambio & ") AS TOTALPRECIO, " & _
                      "MAX(CASE WHEN PS.CODPRODUCTO = @CODSUBPRODUCTO THEN 1 ELSE 0 END) AS SUBPRODUCTO " & _
                      desdeSql & "GROUP BY YEAR(PM." & fec & "), MONTH(PM." & fec & "), P.CODIGOBARRA, P.DESPRODUCTO ORDER BY ANIO, MES, CODIGOBARRA"
            Case Else
                sql = "SELECT YEAR(PM." & fec & ") AS ANIO, MONTH(PM." & fec & ") AS MES, " & _
                      "SUM(PS.CANTIDAD) AS CANTIDAD, SUM(PS.CANTIDAD * PS.COSTO * " & cambio & ") AS TOTALCOSTO, " & _
                      "SUM(PS.CANTIDAD * PS.PRECIO * " & cambio & ") AS TOTALPRECIO " & _
                      desdeSql & "GROUP BY YEAR(PM." & fec & "), MONTH(PM." & fec & ") ORDER BY ANIO, MES"
        End Select
        Llenar(ds, If(agrupar = 0, "Produccion", "ProduccionMes"), sql, "@CODMONEDA", Val(codMoneda), "@COTIZACION", Cotizacion(cotizacionTexto), _
               "@CODSUBPRODUCTO", Val(codSubProducto))
        Cabecera(ds, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, moneda, cotizacionTexto, mostrarFecha)
        Return ds
    End Function

    Public Function infRangoProduccionMatadero(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                               ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                               ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer, ByVal codSubProducto As Object) As DataSet
        Return Matadero(False, 0, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, codSubProducto)
    End Function

    Public Function infRangoProduccionMataderoMesDetalle(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                         ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                                         ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer, ByVal codSubProducto As Object) As DataSet
        Return Matadero(False, 1, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, codSubProducto)
    End Function

    Public Function infRangoProduccionMataderoMes(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                  ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                                  ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer, ByVal codSubProducto As Object) As DataSet
        Return Matadero(False, 2, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, codSubProducto)
    End Function

    Public Function infRangoProduccionMataderoSubProducto(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                          ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                                          ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer) As DataSet
        Return Matadero(True, 0, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, 0)
    End Function

    Public Function infRangoProduccionMataderoMesDetalleSUB(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                            ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                                            ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer) As DataSet
        Return Matadero(True, 1, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, 0)
    End Function

    Public Function infRangoProduccionMataderoMesAUB(ByVal sucursalDesde As String, ByVal sucursalHasta As String, ByVal fechaDesde As String, ByVal fechaHasta As String, _
                                                     ByVal numeroDesde As String, ByVal numeroHasta As String, ByVal codMoneda As Object, ByVal moneda As String, _
                                                     ByVal cotizacion As String, ByVal condiciones As String, ByVal usuNivel As Integer, ByVal mostrarFecha As Integer) As DataSet
        Return Matadero(True, 2, sucursalDesde, sucursalHasta, fechaDesde, fechaHasta, numeroDesde, numeroHasta, codMoneda, moneda, cotizacion, condiciones, mostrarFecha, 0)
    End Function

#End Region

#Region "Produccion de pollos por cuenta contable (RangoProduccionPolloCuentaContable)"

    ' The movements of the chicken lots (PRODUCCIONPOLLODETALLE of PRODUCCIONPOLLO PP, 020) by the
    ' account of each product's goods (PRODUCTOS.CUENTAMERCADERIA); condiciones use L (the lot's
    ' SUCURSAL) and PP, condicionesMovimiento the movement's FECHA. Purchases and transfers in add
    ' up, returns and adjustments subtract; the chickens sent to the slaughterhouse (transfers of
    ' codPollo) subtract when descontar is 1 and are left out otherwise. Amounts are in the
    ' report's currency (unchanged when the movement is in it, otherwise times its COTIZACION1 and
    ' divided by the screen's rate). formato 1 (detail) adds the product to each row.
    ' agrupar 0, table "PolloLote": per lot and account; 1, table "PolloDia": per account and day;
    ' 2, table "PolloMes": per account and month. CANTIDAD and IMPORTE carry the signs above.
    ' "Cabecera": Campo1/Campo2 lots, Campo3-Campo6 start and end dates, Campo7 currency,
    ' Campo8 rate. codPollito is not needed: the chicks are bought like any other product.
    Private Function Pollo(ByVal agrupar As Integer, ByVal loteDesde As String, ByVal loteHasta As String, ByVal inicioDesde As String, ByVal inicioHasta As String, _
                           ByVal finDesde As String, ByVal finHasta As String, ByVal codMoneda As Object, ByVal moneda As String, ByVal cotizacionTexto As String, _
                           ByVal condiciones As String, ByVal condicionesMovimiento As String, ByVal codPollo As Object, ByVal formato As Integer, ByVal descontar As Integer) As DataSet
        Dim ds As New DataSet
        Dim signo As String = "(CASE WHEN PD.CODDEVOLUCIONCOMPRA IS NOT NULL OR PD.CODAJUSTE IS NOT NULL " & _
                              "OR (PD.CODTRANSFERENCIA IS NOT NULL AND PD.CODPRODUCTO = @CODPOLLO) THEN -1 ELSE 1 END)"
        Dim cambio As String = "(CASE WHEN PD.CODMONEDA = @CODMONEDA THEN 1 ELSE ISNULL(PD.COTIZACION1, 1) / @COTIZACION END)"
        Dim campos, grupo, orden, tabla As String

        Select Case agrupar
            Case 0
                tabla = "PolloLote"
                campos = "RTRIM(PP.NUMPRODUCCION) AS NUMPRODUCCION, RTRIM(L.NUMSUCURSAL) AS NUMLOTE, RTRIM(L.DESSUCURSAL) AS LOTE, PP.FECHAINICIO, PP.FECHAFIN, "
                grupo = "PP.NUMPRODUCCION, L.NUMSUCURSAL, L.DESSUCURSAL, PP.FECHAINICIO, PP.FECHAFIN, "
                orden = "PP.NUMPRODUCCION, "
            Case 1
                tabla = "PolloDia"
                campos = "PD.FECHA, "
                grupo = "PD.FECHA, "
                orden = "PD.FECHA, "
            Case Else
                tabla = "PolloMes"
                campos = "YEAR(PD.FECHA) AS ANIO, MONTH(PD.FECHA) AS MES, "
                grupo = "YEAR(PD.FECHA), MONTH(PD.FECHA), "
                orden = "YEAR(PD.FECHA), MONTH(PD.FECHA), "
        End Select
        campos &= "RTRIM(PL.NUMPLANCUENTA) AS NUMPLANCUENTA, RTRIM(PL.DESPLANCUENTA) AS DESPLANCUENTA, "
        grupo &= "PL.NUMPLANCUENTA, PL.DESPLANCUENTA"
        orden &= "PL.NUMPLANCUENTA"
        If formato = 1 Then
            campos &= "RTRIM(PR.CODIGOBARRA) AS CODIGOBARRA, RTRIM(PR.DESPRODUCTO) AS DESPRODUCTO, "
            grupo &= ", PR.CODIGOBARRA, PR.DESPRODUCTO"
            orden &= ", PR.CODIGOBARRA"
        End If

        Llenar(ds, tabla, _
               "SELECT " & campos & "SUM(PD.CANTIDAD * " & signo & ") AS CANTIDAD, " & _
               "SUM(PD.CANTIDAD * PD.COSTO * " & cambio & " * " & signo & ") AS IMPORTE " & _
               "FROM PRODUCCIONPOLLO PP INNER JOIN SUCURSAL L ON L.CODSUCURSAL = PP.CODSUCURSAL " & _
               "INNER JOIN PRODUCCIONPOLLODETALLE PD ON PD.CODPRODUCCION = PP.CODPRODUCCION " & _
               "INNER JOIN PRODUCTOS PR ON PR.CODPRODUCTO = PD.CODPRODUCTO " & _
               "INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = PR.CUENTAMERCADERIA " & _
               "WHERE (@DESCONTAR = 1 OR PD.CODTRANSFERENCIA IS NULL OR PD.CODPRODUCTO <> @CODPOLLO) " & _
               condiciones & condicionesMovimiento.Replace("FECHA", "PD.FECHA") & _
               "GROUP BY " & grupo & " ORDER BY " & orden, _
               "@CODPOLLO", Val(codPollo), "@DESCONTAR", descontar, "@CODMONEDA", Val(codMoneda), "@COTIZACION", Cotizacion(cotizacionTexto))
        Cabecera(ds, loteDesde, loteHasta, inicioDesde, inicioHasta, finDesde, finHasta, moneda, cotizacionTexto)
        Return ds
    End Function

    Public Function infProduccionPolloCuentaContableDiario(ByVal loteDesde As String, ByVal loteHasta As String, ByVal inicioDesde As String, ByVal inicioHasta As String, _
                                                           ByVal finDesde As String, ByVal finHasta As String, ByVal codMoneda As Object, ByVal moneda As String, ByVal cotizacion As String, _
                                                           ByVal condiciones As String, ByVal condicionesMovimiento As String, ByVal codPollito As Object, ByVal codPollo As Object, _
                                                           ByVal formato As Integer, ByVal descontar As Integer) As DataSet
        Return Pollo(0, loteDesde, loteHasta, inicioDesde, inicioHasta, finDesde, finHasta, codMoneda, moneda, cotizacion, condiciones, condicionesMovimiento, codPollo, formato, descontar)
    End Function

    Public Function infProduccionPolloCuentaContable(ByVal loteDesde As String, ByVal loteHasta As String, ByVal inicioDesde As String, ByVal inicioHasta As String, _
                                                     ByVal finDesde As String, ByVal finHasta As String, ByVal codMoneda As Object, ByVal moneda As String, ByVal cotizacion As String, _
                                                     ByVal condiciones As String, ByVal condicionesMovimiento As String, ByVal codPollito As Object, ByVal codPollo As Object, _
                                                     ByVal formato As Integer, ByVal descontar As Integer) As DataSet
        Return Pollo(1, loteDesde, loteHasta, inicioDesde, inicioHasta, finDesde, finHasta, codMoneda, moneda, cotizacion, condiciones, condicionesMovimiento, codPollo, formato, descontar)
    End Function

    Public Function infProduccionPolloCuentaContableMensual(ByVal loteDesde As String, ByVal loteHasta As String, ByVal inicioDesde As String, ByVal inicioHasta As String, _
                                                            ByVal finDesde As String, ByVal finHasta As String, ByVal codMoneda As Object, ByVal moneda As String, ByVal cotizacion As String, _
                                                            ByVal condiciones As String, ByVal condicionesMovimiento As String, ByVal codPollito As Object, ByVal codPollo As Object, _
                                                            ByVal formato As Integer, ByVal descontar As Integer) As DataSet
        Return Pollo(2, loteDesde, loteHasta, inicioDesde, inicioHasta, finDesde, finHasta, codMoneda, moneda, cotizacion, condiciones, condicionesMovimiento, codPollo, formato, descontar)
    End Function

#End Region

End Class
