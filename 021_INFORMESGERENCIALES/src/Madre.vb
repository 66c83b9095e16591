''' <summary>
''' The main window: each screen of the program opens from its menu as a child of this one.
''' Buscar takes its title-bar images from this form's resources, and Principal.Mensaje shows
''' in WinPopup1 when a screen gives no popup of its own.
''' </summary>
Public Class Madre

    ''' <summary>
    ''' Every menu handler below goes through here. Setting MdiParent before Show makes the new
    ''' screen open inside this window as a child, not as a separate top-level window. Setting
    ''' MdiParent works only while this form is an MDI container; otherwise Windows Forms throws
    ''' when the property is set.
    ''' </summary>
    Private Sub Abrir(ByVal pantalla As Form)
        pantalla.MdiParent = Me
        ' Show is modeless, so Abrir returns at once and the screen lives on its own until the
        ' user closes it. Closing a form opened this way also disposes it, so nothing here keeps
        ' or frees a reference.
        pantalla.Show()
    End Sub

    ''' <summary>
    ''' Each click builds a new instance with no check for one already open. Clicking the same entry
    ''' twice gives two independent copies of the screen, each with its own state.
    ''' </summary>
    Private Sub mnuComplemento_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuComplemento.Click
        Abrir(New Complemento)
    End Sub

    Private Sub mnuSaldoInicial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaldoInicial.Click
        Abrir(New SaldoInicial)
    End Sub

    Private Sub mnuGenerarDatosFujoCaja_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGenerarDatosFujoCaja.Click
        Abrir(New GenerarDatosFujoCaja)
    End Sub

    Private Sub mnuInformeDetalladoFujoCaja_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInformeDetalladoFujoCaja.Click
        Abrir(New InformeDetalladoFujoCaja)
    End Sub

    Private Sub mnuInfFlujoActual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfFlujoActual.Click
        Abrir(New InfFlujoActual)
    End Sub

    Private Sub mnuInfFlujoProyectado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfFlujoProyectado.Click
        Abrir(New InfFlujoProyectado)
    End Sub

    ''' <summary>
    ''' Here the bare name InfFlujoAsignado must resolve to a Form, since Abrir accepts only a Form.
    ''' So it is the screen, not the report class of the same name, and code in this part that needs
    ''' the report has to qualify it.
    ''' </summary>
    Private Sub mnuInfFlujoAsignado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfFlujoAsignado.Click
        Abrir(New InfFlujoAsignado)
    End Sub

    Private Sub mnuInfTipoFlujo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfTipoFlujo.Click
        Abrir(New InfTipoFlujo)
    End Sub

    Private Sub mnuInfDebitosxFlujoCaja_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfDebitosxFlujoCaja.Click
        Abrir(New InfDebitosxFlujoCaja)
    End Sub

    Private Sub mnuContratoAlquileresOtros_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContratoAlquileresOtros.Click
        Abrir(New ContratoAlquileresOtros)
    End Sub

    Private Sub mnuInfContratoPorProveedor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfContratoPorProveedor.Click
        Abrir(New InfContratoPorProveedor)
    End Sub

    Private Sub mnuAnalisisFinanciero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAnalisisFinanciero.Click
        Abrir(New AnalisisFinanciero)
    End Sub

    Private Sub mnuControlMovimiento_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuControlMovimiento.Click
        Abrir(New ControlMovimiento)
    End Sub

    Private Sub mnuInfEstadoFCtaContable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInfEstadoFCtaContable.Click
        Abrir(New InfEstadoFCtaContable)
    End Sub

    Private Sub mnuSaldoInicialFinanciero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaldoInicialFinanciero.Click
        Abrir(New SaldoInicialFinanciero)
    End Sub

    Private Sub mnuRangoProduccionMatadero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRangoProduccionMatadero.Click
        Abrir(New RangoProduccionMatadero)
    End Sub

    Private Sub mnuRangoProduccionMataderoSubProducto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRangoProduccionMataderoSubProducto.Click
        Abrir(New RangoProduccionMataderoSubProducto)
    End Sub

    Private Sub mnuRangoProduccionPolloCuentaContable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRangoProduccionPolloCuentaContable.Click
        Abrir(New RangoProduccionPolloCuentaContable)
    End Sub
End Class
