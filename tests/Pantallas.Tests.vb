Imports System.Reflection
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports INFORMESGERENCIALES
Imports Xunit

' P3, P4, P6, P18, P19 (and P20): the data-entry screens of part 021, opened from Madre's menu and
' driven as a user would, for company 48 (branch 48); the month's flow build for company 49.
Public Class PantallasTests
    Implements IDisposable

    ''' <summary>
    ''' Emp is used as both the company and the branch code for the screens; the seed rows use codes
    ''' 48xx.
    ''' </summary>
    Private Const Emp As Long = 48
    ''' <summary>
    ''' These hold Principal's company and branch from before the test, and Dispose puts them back.
    ''' </summary>
    Private ReadOnly empresa, sucursal As Long
    ''' <summary>
    ''' Madre is the MDI parent: its menu items open the screens, and WinPopup1 holds the last
    ''' message.
    ''' </summary>
    Private ReadOnly madre As New Madre
    ''' <summary>
    ''' A modal dialog runs its own message loop inside PerformClick, so only a Windows Forms timer
    ''' on that loop can answer it; it polls every 100 ms.
    ''' </summary>
    Private ReadOnly reloj As New Timer With {.Interval = 100}
    ' What the user does in Buscar before it closes.
    Private enBuscar As Action(Of Buscar)

    ''' <summary>
    ''' Principal's codes are saved before they are switched to 48, so that Dispose can restore
    ''' them.
    ''' </summary>
    Public Sub New()
        empresa = Principal.EmpCodigo : sucursal = Principal.SucCodigo
        Principal.EmpCodigo = Emp : Principal.SucCodigo = Emp
        madre.Show()
        AddHandler reloj.Tick, AddressOf Responder
        reloj.Start()
    End Sub

    ''' <summary>
    ''' The timer is disposed first, so Responder cannot run while the windows close. The report
    ''' window is closed only if a test opened one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        reloj.Dispose()
        If Principal.Ver IsNot Nothing Then Principal.Ver.Close()
        madre.Close()
        Principal.EmpCodigo = empresa : Principal.SucCodigo = sucursal
    End Sub

    ' The user answers the dialogs a screen opens: Aceptar in frmMensaje, enBuscar in Buscar; any
    ' other (a MsgBox) is closed.
    Private Sub Responder(sender As Object, e As EventArgs)
        ' ToList takes a snapshot because closing a form changes Application.OpenForms during the
        ' loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
            If TypeOf f Is frmMensaje Then
                ' frmMensaje is answered through its Aceptar button rather than by being closed.
                DirectCast(f, frmMensaje).cmdAceptar.PerformClick()
            Else
                ' The test's action runs before Close, so the selection it makes is in place when
                ' Buscar ends.
                If TypeOf f Is Buscar Then enBuscar(f)
                f.Close()
            End If
        Next
    End Sub

    Private Function Abrir(Of T As Form)(menu As MenuItem) As T
        menu.PerformClick()
        ' Single throws unless the menu click left exactly one MDI child of type T.
        Return madre.MdiChildren.OfType(Of T).Single()
    End Function

    ' The message Principal.Mensaje last showed.
    Private Function Mensaje() As String
        ' Only the last message is kept, so each check must come right after the action that
        ' showed it.
        Return madre.WinPopup1.WinPopupMensaje
    End Function

    ' The user leaves a box as a focus change does: Validating, which must let the focus go, then
    ' Validated. Or types a key in it.
    Private Shared Sub Validar(c As Control)
        Dim salir As New System.ComponentModel.CancelEventArgs
        ' OnValidating and OnValidated are protected, so they are reached through reflection. This
        ' runs the screen's handlers without a real focus change; Cancel set by a handler means
        ' the box would hold the focus.
        GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {salir})
        Assert.False(salir.Cancel, c.Name & " keeps the focus")
        GetType(Control).GetMethod("OnValidated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Sub Tecla(c As Control, k As Char)
        ' ChrW(13) passed here acts as Enter, which commits a cell edit in the contract grid.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyPressEventArgs(k)})
    End Sub

    ' A table of the DataSet the report window shows.
    Private Shared Function Informe(tabla As String) As DataTable
        ' The report window holds a ReportClass whose DataSet rows are the data handed to the
        ' report.
        Return DirectCast(Principal.Ver.MyCrystalReportViewer1.ReportSource, ReportClass).Data.Tables(tabla)
    End Function

    ' Buscar keeps its window state in the settings from one opening to the next (read from the
    ' unshown form: under Xvfb, with no window manager, a shown window always reads Normal).
    <Fact>
    Public Sub BuscarRecuerdaSuEstado()
        ' Both states are tried, so the test passes only if each value is really saved and read
        ' back, not because one is the default.
        For Each estado In {FormWindowState.Maximized, FormWindowState.Normal}
            Dim antes As New Buscar With {.WindowState = estado}
            ' OnClosing is called on a form that was never shown, and that saves its state;
            ' Configuraciones on a new Buscar reads it back.
            GetType(Form).GetMethod("OnClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(antes, {New System.ComponentModel.CancelEventArgs})
            Dim despues As New Buscar
            despues.Configuraciones()
            Assert.Equal(estado, despues.WindowState)
        Next
    End Sub

    ' Amounts keep their decimals. In Buscar a click on the second of two complements of another
    ' line (the one of 2013) brings it back, and Modificar and Eliminar act on it. (Enter closes
    ' Form.ActiveForm, which no window manager sets here; Responder closes the dialog instead.)
    <Fact>
    Public Sub ComplementoCreaModificaRecorreInformaBuscaYElimina()
        ' C48 is entered through the screen; O48 gets rows inserted straight into FLUJODEDATOS
        ' later.
        Sql("INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, NUMTIPOFLUJODET, DESTIPOFLUJODET, CODEMPRESA) VALUES (4801, 'C48', 'COMPLEMENTO 48', @P0), (4807, 'O48', 'OTRO 48', @P0)", Emp)
        Dim f = Abrir(Of Complemento)(madre.mnuComplemento)
        ' fila and complementos are functions, so each call queries again after the screen has
        ' written.
        Dim fila = Function() Sql("SELECT TOTALCALCULADO FROM FLUJODEDATOS WHERE CODTIPOFLUJODET = 4801 AND ANIO = 2014 AND MES = 5 AND COMPLEMENTO = 1 AND CODEMPRESA = @P0", Emp)
        Dim complementos = Function() Filas(Sql("SELECT CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO FROM FLUJODEDATOS WHERE COMPLEMENTO = 1 AND CODEMPRESA = @P0 ORDER BY CODTIPOFLUJODET, ANIO DESC", Emp))
        f.cmdNuevo.PerformClick()
        f.numericUp.Value = 2014
        f.TextBox3.Text = "C48" : Validar(f.TextBox3)
        f.TxtMoneda1.Text = "1.500,5" : Validar(f.TxtMoneda1)
        f.cmdGrabar.PerformClick()
        Assert.Equal("Ingrese un mes", Mensaje())
        ' A month of blanks is rejected when the box is left, before any Grabar.
        f.TextBox2.Text = "  " : Validar(f.TextBox2)
        Assert.Equal("Numero de mes incorrecto. Verifique!", Mensaje())
        ' Here the month is set without Validar, and Grabar still accepts "5".
        f.TextBox2.Text = "5"
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Mensaje())
        ' "1.500,5" is stored as 1500.5.
        Assert.Equal(1500.5D, CDec(fila().Rows.Cast(Of DataRow).Single()(0)))

        f.cmdPrimero.PerformClick()
        ' The amount is shown with two decimals ("1.500,50"), and Label6 shows the description
        ' found for C48.
        Assert.Equal({"2014", "5", "C48", "COMPLEMENTO 48", "1.500,50"}, {f.TextBox1.Text, f.TextBox2.Text, f.TextBox3.Text, f.Label6.Text, f.TxtMoneda1.Text})
        f.cmdModificar.PerformClick()
        ' During Modificar the year box is locked.
        Assert.False(f.numericUp.Enabled)
        f.TxtMoneda1.Text = "2.000" : Validar(f.TxtMoneda1)
        f.cmdGrabar.PerformClick()
        Assert.Equal(2000D, CDec(fila().Rows.Cast(Of DataRow).Single()(0)))

        f.cmdReporte.PerformClick()
        Assert.Equal(2000D, CDec(Informe("Complementos").Select("NUMTIPOFLUJODET = 'C48'").Single()("TOTALCALCULADO")))
        Sql("INSERT INTO FLUJODEDATOS (CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, COMPLEMENTO, CODEMPRESA) VALUES (4807, 2014, 5, 700, 1, @P0), (4807, 2013, 3, 300, 1, @P0)", Emp)
        enBuscar = Sub(b)
                       ' The index is found in lstDetalle2 by its "año - mes" text but applied to
                       ' lstDetalle1, so the test relies on both lists holding the same records at
                       ' the same positions.
                       b.lstDetalle1.SelectedIndex = b.lstDetalle2.FindStringExact("2013 - 3")
                       GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(b.lstDetalle1, {EventArgs.Empty})
                   End Sub
        f.cmdBuscar.PerformClick()
        Assert.Equal({"2013", "3", "O48", "300,00"}, {f.TextBox1.Text, f.TextBox2.Text, f.TextBox3.Text, f.TxtMoneda1.Text})
        f.cmdModificar.PerformClick()
        ' No Validar follows this edit, yet the save below stores 900.
        f.TxtMoneda1.Text = "900"
        f.cmdGrabar.PerformClick()
        ' The 2014 row of O48 keeps 700; only the 2013 row that Buscar brought back changed.
        Assert.Equal({"4801 2014 5 2000,00000", "4807 2014 5 700,00000", "4807 2013 3 900,00000"}, complementos())
        f.cmdEliminar.PerformClick()
        Assert.Equal("Registro Eliminado", Mensaje())
        ' Eliminar removes only the record on screen, the 2013 row of O48.
        Assert.Equal({"4801 2014 5 2000,00000", "4807 2014 5 700,00000"}, complementos())
    End Sub

    ' A click on an instalment's row of the contract's grid.
    Private Shared Sub ClicEnCuota(f As ContratoAlquileresOtros, fila As Integer)
        ' The click lands 2 pixels inside the cell in column 1, so the point falls within row
        ' `fila`.
        Dim celda = f.dgDetalle.GetCellBounds(fila, 1)
        ' The left-button MouseUp is raised through reflection because no real mouse event reaches
        ' the grid here.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.dgDetalle, {New MouseEventArgs(MouseButtons.Left, 1, celda.X + 2, celda.Y + 2, 0)})
    End Sub

    ' 2000 in 3 instalments of 667 leaves 1 too many, taken off the last one. One instalment is then
    ' changed in the grid (a click on its row, a new due date, Enter). A US$ contract (2 decimals)
    ' of 1.500,50 in 2 instalments is split 750,25 + 750,25, and its second instalment is edited.
    <Fact>
    Public Sub ContratoCreaConSusCuotasModificaUnaCuotaYElimina()
        Sql("INSERT INTO SUCURSAL (CODSUCURSAL, NUMSUCURSAL, DESSUCURSAL, CODEMPRESA) VALUES (@P0, '48', 'SUCURSAL 48', @P0)", Emp)
        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES, PRIORIDAD, CODEMPRESA) VALUES (4803, 'G48', 'GUARANI 48', 0, 1, @P0)", Emp)
        ' The second rate, 7000, becomes the contract's COTIZACION2.
        Sql("INSERT INTO COTIZACION (CODEMPRESA, CODMONEDA, FECHA, COTIZACION1VENTA, COTIZACION2VENTA) VALUES (@P0, 4803, @P1, 1, 7000)", Emp, #1/1/2012#)
        Sql("INSERT INTO PROVEEDOR (CODPROVEEDOR, NUMPROVEEDOR, APELLIDO, NOMBRE, CODEMPRESA) VALUES (4804, 'P48', 'PEREZ', 'ANA', @P0)", Emp)
        Sql("INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, NUMTIPOFLUJODET, DESTIPOFLUJODET, CODEMPRESA) VALUES (4805, 'A48', 'ALQUILERES 48', @P0)", Emp)
        Dim f = Abrir(Of ContratoAlquileresOtros)(madre.mnuContratoAlquileresOtros)
        ' The format "0.##" drops trailing zeros, so 667,00 prints as 667 while 750,25 keeps its
        ' decimals.
        Dim cuotas = Function() Sql("SELECT D.IMPORTECUOTA, D.FECHAVCTO FROM CONTRATOSDETALLE D INNER JOIN CONTRATOS C ON C.CODCONTRATO = D.CODCONTRATO " &
                                    "WHERE C.CODEMPRESA = @P0 ORDER BY D.NUMEROCUOTA", Emp).Rows.Cast(Of DataRow).Select(Function(r) CDec(r(0)).ToString("0.##") & " " & CDate(r(1)).ToString("dd/MM/yyyy"))
        f.cmdNuevo.PerformClick()
        f.Fecha1.Text = "01/03/2013" : f.TxtMoneda1.Text = "2000" : f.TextBox2.Text = "3" : f.Fecha2.Text = "01/04/2013"
        ' Leaving TxtMoneda3 builds the instalment schedule from the amount, count and first due
        ' date typed above.
        Validar(f.TxtMoneda3)
        f.TextBox5.Text = "A48" : Validar(f.TextBox5)
        f.cmdGrabar.PerformClick()
        ' Grabar refuses a contract that has no supplier.
        Assert.Equal("Ingrese el Proveedor a conceder el Contrato", Mensaje())
        f.TextBox3.Text = "P48" : Validar(f.TextBox3)
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Mensaje())
        ' Single also checks that the company has only one contract.
        Dim contrato = Sql("SELECT MONTO, TOTALCONTRATO, CANTIDADCUOTAS, COTIZACION2, CODPROVEEDOR, CODTIPOFLUJODET FROM CONTRATOS WHERE CODEMPRESA = @P0", Emp).Rows.Cast(Of DataRow).Single()
        Assert.Equal({2000D, 2000D, 3D, 7000D, 4804D, 4805D}, contrato.ItemArray.Select(Function(v) CDec(v)))
        Assert.Equal({"667 01/04/2013", "667 01/05/2013", "666 31/05/2013"}, cuotas())

        f.cmdPrimero.PerformClick()
        ' The amount shows with no decimals; currency 4803 was seeded with DECIMALES 0.
        Assert.Equal({"P48", "PEREZ ANA", "A48", "2.000"}, {f.TextBox3.Text, f.Label7.Text, f.TextBox5.Text, f.TxtMoneda2.Text})
        f.cmdmodificarCuotas.PerformClick()
        ' Rows are counted from zero, so row 2 is the third instalment, and its due date loads
        ' into Fecha3.
        ClicEnCuota(f, 2)
        Assert.Equal("31/05/2013", f.Fecha3.Text)
        ' The schedule regenerated with a row picked edits that row.
        Validar(f.TxtMoneda3)
        Assert.Equal("3 Cuotas generadas...", Mensaje())
        ' The row is clicked again after the schedule is rebuilt, before the date is edited.
        ClicEnCuota(f, 2)
        ' Enter in Fecha3 moves the new date into the selected instalment.
        f.Fecha3.Text = "15/06/2013" : Tecla(f.Fecha3, ChrW(13))
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro Modificado correctamente", Mensaje())
        Assert.Equal({"667 01/04/2013", "667 01/05/2013", "666 15/06/2013"}, cuotas())

        f.cmdEliminar.PerformClick()
        Assert.Equal("Registro Eliminado", Mensaje())
        Assert.Empty(cuotas())
        Assert.Equal(0, Sql("SELECT CODCONTRATO FROM CONTRATOS WHERE CODEMPRESA = @P0", Emp).Rows.Count)

        Sql("INSERT INTO MONEDA (CODMONEDA, NUMMONEDA, DESMONEDA, DECIMALES, PRIORIDAD, CODEMPRESA) VALUES (4806, 'D48', 'DOLAR 48', 2, 2, @P0)", Emp)
        f.cmdNuevo.PerformClick()
        ' The currency is chosen by its code, D48, which has 2 decimals.
        f.Fecha1.Text = "01/03/2013" : f.TextBox7.Text = "D48" : Validar(f.TextBox7)
        f.TxtMoneda1.Text = "1.500,50" : f.TextBox2.Text = "2" : f.Fecha2.Text = "01/04/2013"
        Validar(f.TxtMoneda3)
        f.TextBox3.Text = "P48" : Validar(f.TextBox3) : f.TextBox5.Text = "A48" : Validar(f.TextBox5)
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Mensaje())
        Assert.Equal(1500.5D, CDec(Sql("SELECT MONTO FROM CONTRATOS WHERE CODEMPRESA = @P0", Emp).Rows(0)(0)))
        ' 1.500,50 / 2 = 750,25 exactly, so nothing is left over for the last instalment.
        Assert.Equal({"750,25 01/04/2013", "750,25 01/05/2013"}, cuotas())
        f.cmdPrimero.PerformClick()
        f.cmdmodificarCuotas.PerformClick()
        ' Row 1 is the second instalment, and its amount loads into TxtMoneda15.
        ClicEnCuota(f, 1)
        Assert.Equal("750,25", f.TxtMoneda15.Text)
        ' The amount is retyped unchanged and validated, so only the due date changes.
        f.TxtMoneda15.Text = "750,25" : Validar(f.TxtMoneda15)
        f.Fecha3.Text = "15/05/2013" : Tecla(f.Fecha3, ChrW(13))
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro Modificado correctamente", Mensaje())
        Assert.Equal({"750,25 01/04/2013", "750,25 15/05/2013"}, cuotas())
    End Sub

    ' January 2013: a cash sale (1000), a bank credit (300), and debits for the three outflow types
    ' (200, 150, 100) are rebuilt into the month's flow lines, replacing the stale 999 and keeping the
    ' complement (50); the year's opening 5000 then carries 5000 + 1350 - 450 into February onwards.
    <Fact>
    Public Sub GenerarDatosFujoCajaRehaceElMesYLosSaldos()
        ' The flow build uses company 49, apart from Emp; Dispose restores Principal.EmpCodigo.
        Const Flujo As Long = 49
        Principal.EmpCodigo = Flujo
        Dim tipos = {"ENTRADAS NORMALES", "ENTRADAS EXCEPCIONALES", "SALIDAS NORMALES", "GASTOS OPERATIVOS", "SALIDAS EXCEPCIONALES"}
        For i = 0 To 4
            ' The first two flow types get TIPOFLUJO 1 and the other three get 2; ORDEN1 runs 1 to
            ' 5.
            Sql("INSERT INTO TIPOFLUJO (CODTIPOFLUJO, NUMTIPOFLUJO, DESTIPOFLUJO, TIPOFLUJO, ORDEN1, CODEMPRESA) VALUES (@P0, @P0, @P1, @P2, @P3, @P4)", 4811 + i, tipos(i), If(i < 2, 1, 2), i + 1, Flujo)
            Sql("INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, CODTIPOFLUJO, NUMTIPOFLUJODET, DESTIPOFLUJODET, ORDEN2, CODEMPRESA) VALUES (@P0, @P1, @P0, @P2, 1, @P3)", 4821 + i, 4811 + i, "LINEA " & tipos(i), Flujo)
        Next
        For i = 0 To 2
            Sql("INSERT INTO TIPODEBITO (CODTIPODEBITO, CODTIPOFLUJODET) VALUES (@P0, @P1)", 4837 + 2 * i, 4823 + i)
            Sql("INSERT INTO DEBITOS (CODDEBITO, NUMBOLETA, CODTIPODEBITO, IMPORTE, COTIZACION1, ANULADO, FECHA, CODEMPRESA) VALUES (@P0, @P0, @P1, @P2, 1, 0, @P3, @P4)", 4836 + 2 * i, 4837 + 2 * i, {200, 150, 100}(i), #1/10/2013#, Flujo)
        Next
        Sql("INSERT INTO VENTAS (CODVENTA, ESTADO, MODALIDADPAGO, FECHAVENTA, COTIZACION1, CODEMPRESA) VALUES (4831, 0, 0, @P0, 1, @P1)", #1/15/2013#, Flujo)
        Sql("INSERT INTO VENTASDETALLE (CODVENTA, CODPRODUCTO, CANTIDADVENTA, CANTIDADMINIMA, CANTIDADENVASE, PRECIOVENTABRUTO) VALUES (4831, 4832, 2, 0, 1, 500)")
        Sql("INSERT INTO PRODUCTOS (CODPRODUCTO, CUENTAVENTA, CODFAMILIA, CODEMPRESA) VALUES (4832, 4833, 0, @P0)", Flujo)
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTA, SUBCUENTA, CODEMPRESA) VALUES (4833, '4010148', 4821, @P0)", Flujo)
        Sql("INSERT INTO TIPOCREDITO (CODTIPOCREDITO, CODTIPOFLUJODET) VALUES (4835, 4822)")
        Sql("INSERT INTO CREDITOS (CODCREDITO, CODTIPOCREDITO, EFECTIVO, IMPORTE, COTIZACION1, FECHA, CODEMPRESA) VALUES (4834, 4835, 0, 300, 1, @P0, @P1)", #1/20/2013#, Flujo)
        ' The row with COMPLEMENTO 0 (999) is the one rebuilt; the row with COMPLEMENTO 1 (50) is
        ' kept.
        Sql("INSERT INTO FLUJODEDATOS (CODTIPOFLUJODET, ANIO, MES, TOTALCALCULADO, COMPLEMENTO, CODEMPRESA) VALUES (4821, 2013, 1, 999, 0, @P0), (4821, 2013, 1, 50, 1, @P0)", Flujo)
        Sql("INSERT INTO FLUJOCAJAINICIAL (CODFLUJOINICIAL, ANIO, SALDOINICIAL, CODEMPRESA) VALUES (4842, 2013, 5000, @P0)", Flujo)
        Dim f = Abrir(Of GenerarDatosFujoCaja)(madre.mnuGenerarDatosFujoCaja)
        ' Month 13 is rejected as soon as the box is left.
        f.TextBox2.Text = "13" : Validar(f.TextBox2)
        Assert.Equal("Numero de mes incorrecto. Verifique!", Mensaje())
        f.TextBox2.Text = "1" : f.TextBox3.Text = "2013"
        f.cmdProcesar.PerformClick()

        Assert.EndsWith("Actualización de Datos para Flujo de Caja terminado", f.TextBox1.Text)
        Assert.Equal({"4821 50 1", "4821 1000 0", "4822 300 0", "4823 200 0", "4824 150 0", "4825 100 0"},
                     Sql("SELECT CODTIPOFLUJODET, TOTALCALCULADO, COMPLEMENTO FROM FLUJODEDATOS WHERE ANIO = 2013 AND MES = 1 AND CODEMPRESA = @P0 ORDER BY CODTIPOFLUJODET, COMPLEMENTO DESC", Flujo).
                         Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(v) CInt(v)))))
        ' Only the first month has movements, so the same 5900 carries unchanged into MES2 and on
        ' through MES12.
        Assert.Equal({5900D, 5900D}, Sql("SELECT MES2, MES12 FROM FLUJOCAJAINICIAL WHERE CODFLUJOINICIAL = 4842").Rows(0).ItemArray.Select(Function(v) CDec(v)))
    End Sub

    <Fact>
    Public Sub SaldoInicialCreaModificaRecorreInformaYElimina()
        Dim f = Abrir(Of SaldoInicial)(madre.mnuSaldoInicial)
        Dim fila = Function() Sql("SELECT SALDOINICIAL, PROYECTA FROM FLUJOCAJAINICIAL WHERE ANIO = 2012 AND CODEMPRESA = @P0", Emp)
        f.cmdNuevo.PerformClick()
        f.numericUp.Value = 2012
        ' Grabar with only the year refuses until an amount is entered.
        f.cmdGrabar.PerformClick()
        Assert.Equal("Ingrese el monto inicial", Mensaje())
        f.TxtMoneda1.Text = "10.000" : f.TxtMoneda2.Text = "5"
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Mensaje())
        ' TxtMoneda2 is stored in PROYECTA, so "5" reads back as 5.
        Assert.Equal({10000D, 5D}, fila().Rows(0).ItemArray.Select(Function(v) CDec(v)))

        f.cmdPrimero.PerformClick()
        ' Both amounts show with two decimals: "10.000,00" and "5,00".
        Assert.Equal({"2012", "10.000,00", "5,00"}, {f.TextBox1.Text, f.TxtMoneda1.Text, f.TxtMoneda2.Text})
        f.cmdModificar.PerformClick()
        f.TxtMoneda1.Text = "12.000" : Validar(f.TxtMoneda1)
        f.cmdGrabar.PerformClick()
        Assert.Equal(12000D, CDec(fila().Rows(0)(0)))

        f.cmdReporte.PerformClick()
        Assert.Equal(12000D, CDec(Informe("SaldoInicial").Select("ANIO = 2012").Single()("SALDOINICIAL")))
        ' Eliminar deletes the record on screen, the 2012 row just modified.
        f.cmdEliminar.PerformClick()
        Assert.Equal("Registro Eliminado", Mensaje())
        Assert.Equal(0, fila().Rows.Count)

        ' Saved and modified at once, with no move through the records: the update reaches the new row.
        f.cmdNuevo.PerformClick()
        f.numericUp.Value = 2012
        f.TxtMoneda1.Text = "7.000" : f.TxtMoneda2.Text = "5"
        f.cmdGrabar.PerformClick()
        f.cmdModificar.PerformClick()
        f.TxtMoneda1.Text = "8.000" : Validar(f.TxtMoneda1)
        f.cmdGrabar.PerformClick()
        Assert.Equal(8000D, CDec(fila().Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub SaldoInicialFinancieroCreaModificaBuscaInformaYElimina()
        ' The account is seeded with ASENTABLE 1, and the user types its number 1010148 with no
        ' separators.
        Sql("INSERT INTO PLANCUENTAS (CODPLANCUENTA, NUMPLANCUENTA, DESPLANCUENTA, ASENTABLE, CODEMPRESA) VALUES (4802, '1010148', 'CAJA 48', 1, @P0)", Emp)
        Dim f = Abrir(Of SaldoInicialFinanciero)(madre.mnuSaldoInicialFinanciero)
        Dim fila = Function() Sql("SELECT CODPLANCUENTA, SALDOINICIAL FROM SALDOINICIALFINANCIERO WHERE CODEMPRESA = @P0", Emp)
        f.cmdNuevo.PerformClick()
        f.Fecha1.Text = "01/01/2013" : f.Fecha2.Text = "31/12/2013"
        ' Leaving TxtConta1 looks up the account; its code, 4802, is later found in the box's Tag.
        f.TxtConta1.Text = "1010148" : Validar(f.TxtConta1)
        f.cmdGrabar.PerformClick()
        Assert.Equal("Ingrese el monto inicial", Mensaje())
        f.TxtMoneda1.Text = "3.500,25"
        f.cmdGrabar.PerformClick()
        Assert.Equal("Registro guardado correctamente", Mensaje())
        Assert.Equal({4802D, 3500.25D}, fila().Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(v) CDec(v)))

        ' "CAJA 4" is only part of the description "CAJA 48".
        enBuscar = Sub(b) b.txtBuscar.Text = "CAJA 4"
        f.cmdBuscar.PerformClick()
        Assert.Equal({"01/01/2013", "31/12/2013", "10.10.14.8", "CAJA 48", "4802"}, {f.Fecha1.Text, f.Fecha2.Text, f.TxtConta1.Text, f.Label6.Text, CStr(f.TxtConta1.Tag)})
        f.cmdModificar.PerformClick()
        f.TxtMoneda1.Text = "12.500" : Validar(f.TxtMoneda1)
        f.cmdGrabar.PerformClick()
        ' This screen's message is "Registro Modificado", without the "correctamente" the contract
        ' screen adds.
        Assert.Equal("Registro Modificado", Mensaje())
        Assert.Equal({4802D, 12500D}, fila().Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(v) CDec(v)))

        f.cmdReporte.PerformClick()
        ' The report table SaldoInicial is filtered by the account number, not by the code.
        Assert.Equal(12500D, CDec(Informe("SaldoInicial").Select("NUMPLANCUENTA = '1010148'").Single()("SALDOINICIAL")))
        ' cmdPrimero moves to the first record before Eliminar deletes it.
        f.cmdPrimero.PerformClick()
        f.cmdEliminar.PerformClick()
        Assert.Equal("Registro Eliminado", Mensaje())
        Assert.Equal(0, fila().Rows.Count)
    End Sub
End Class
