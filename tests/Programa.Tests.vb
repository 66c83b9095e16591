Imports System.Reflection
Imports System.Windows.Forms
Imports INFORMESGERENCIALES
Imports Xunit

' P1 and P20: the program's main window, the screens its menu opens and the lookup they share.
Public Class ProgramaTests
    <Fact>
    Public Sub MadreAbreCadaPantallaDesdeSuMenu()
        ' Shown first so the screens its menu opens become MDI children listed by MdiChildren.
        Dim madre As New Madre
        madre.Show()
        Try
            Dim abiertas As New List(Of Form)
            ' Menus and their items are clicked in menu order, which is the order the expected
            ' names must follow.
            For Each menu As MenuItem In madre.MainMenu1.MenuItems.Cast(Of MenuItem).ToList()
                For Each item As MenuItem In menu.MenuItems.Cast(Of MenuItem).ToList()
                    item.PerformClick()
                    ' Lets the messages queued by the click run, so the new screen is listed
                    ' before it is looked for.
                    Application.DoEvents()
                    ' Each click must add exactly one screen not yet collected; an item that opens
                    ' none, opens two or brings back an already open one fails Single.
                    abiertas.Add(madre.MdiChildren.Single(Function(f) Not abiertas.Contains(f)))
                Next
            Next
            Assert.Equal({"Complemento", "SaldoInicial", "GenerarDatosFujoCaja", "InformeDetalladoFujoCaja", "InfFlujoActual",
                          "InfFlujoProyectado", "InfFlujoAsignado", "InfTipoFlujo", "InfDebitosxFlujoCaja", "ContratoAlquileresOtros",
                          "InfContratoPorProveedor", "AnalisisFinanciero", "ControlMovimiento", "InfEstadoFCtaContable",
                          "SaldoInicialFinanciero", "RangoProduccionMatadero", "RangoProduccionMataderoSubProducto",
                          "RangoProduccionPolloCuentaContable"}, abiertas.Select(Function(f) f.Name))
            Assert.All(abiertas, Sub(f) Assert.True(f.Visible))
        Finally
            madre.Close()
        End Try
    End Sub

    ' '*' in a code box opens Buscar on the company's rows; the row typed there lands in the screen.
    <Fact>
    Public Sub BuscarPoneEnLaPantallaElRegistroElegido()
        ' Seeds a flow line for the logged company, whose rows are the ones Buscar offers.
        Sql("INSERT INTO TIPOFLUJODET (CODTIPOFLUJODET, NUMTIPOFLUJODET, DESTIPOFLUJODET, CODEMPRESA) VALUES (@P0, 'B1', 'BUSCAR PRUEBA', @P1)", 9001, Principal.EmpCodigo)
        Dim madre As New Madre
        madre.Show()
        Try
            madre.mnuInfTipoFlujo.PerformClick()
            Dim pantalla As InfTipoFlujo = madre.MdiChildren.Single()
            ' The assertions follow the key press directly, so Buscar is handled from this timer,
            ' which polls until it is open, then types a prefix of the seeded description and
            ' closes it.
            Dim reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick, Sub()
                                       Dim buscar As Buscar = Application.OpenForms("Buscar")
                                       If buscar Is Nothing Then Return
                                       reloj.Stop()
                                       buscar.txtBuscar.Text = "BUSCAR PR"
                                       buscar.Close()
                                   End Sub
            reloj.Start()
            ' OnKeyPress is protected, so reflection raises it on TextBox3 as if '*' had been
            ' typed.
            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pantalla.TextBox3, {New KeyPressEventArgs("*"c)})
            Assert.Equal("B1", pantalla.TextBox3.Text)
            Assert.Equal("BUSCAR PRUEBA", pantalla.Label6.Text)
        Finally
            madre.Close()
        End Try
    End Sub
End Class
