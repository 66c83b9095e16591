<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Madre
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Madre))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFlujo = New System.Windows.Forms.MenuItem
        Me.mnuComplemento = New System.Windows.Forms.MenuItem
        Me.mnuSaldoInicial = New System.Windows.Forms.MenuItem
        Me.mnuGenerarDatosFujoCaja = New System.Windows.Forms.MenuItem
        Me.mnuInformeDetalladoFujoCaja = New System.Windows.Forms.MenuItem
        Me.mnuInfFlujoActual = New System.Windows.Forms.MenuItem
        Me.mnuInfFlujoProyectado = New System.Windows.Forms.MenuItem
        Me.mnuInfFlujoAsignado = New System.Windows.Forms.MenuItem
        Me.mnuInfTipoFlujo = New System.Windows.Forms.MenuItem
        Me.mnuInfDebitosxFlujoCaja = New System.Windows.Forms.MenuItem
        Me.mnuContratos = New System.Windows.Forms.MenuItem
        Me.mnuContratoAlquileresOtros = New System.Windows.Forms.MenuItem
        Me.mnuInfContratoPorProveedor = New System.Windows.Forms.MenuItem
        Me.mnuFinanciero = New System.Windows.Forms.MenuItem
        Me.mnuAnalisisFinanciero = New System.Windows.Forms.MenuItem
        Me.mnuControlMovimiento = New System.Windows.Forms.MenuItem
        Me.mnuInfEstadoFCtaContable = New System.Windows.Forms.MenuItem
        Me.mnuSaldoInicialFinanciero = New System.Windows.Forms.MenuItem
        Me.mnuProduccion = New System.Windows.Forms.MenuItem
        Me.mnuRangoProduccionMatadero = New System.Windows.Forms.MenuItem
        Me.mnuRangoProduccionMataderoSubProducto = New System.Windows.Forms.MenuItem
        Me.mnuRangoProduccionPolloCuentaContable = New System.Windows.Forms.MenuItem
        Me.WinPopup1 = New WinPopup.WinPopup
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFlujo, Me.mnuContratos, Me.mnuFinanciero, Me.mnuProduccion})
        '
        'mnuFlujo
        '
        Me.mnuFlujo.Index = 0
        Me.mnuFlujo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuComplemento, Me.mnuSaldoInicial, Me.mnuGenerarDatosFujoCaja, Me.mnuInformeDetalladoFujoCaja, Me.mnuInfFlujoActual, Me.mnuInfFlujoProyectado, Me.mnuInfFlujoAsignado, Me.mnuInfTipoFlujo, Me.mnuInfDebitosxFlujoCaja})
        Me.mnuFlujo.Text = "&Flujo de Caja"
        '
        'mnuComplemento
        '
        Me.mnuComplemento.Index = 0
        Me.mnuComplemento.Text = "Complemento del Flujo de Caja"
        '
        'mnuSaldoInicial
        '
        Me.mnuSaldoInicial.Index = 1
        Me.mnuSaldoInicial.Text = "Saldo Inicial del Flujo de Caja"
        '
        'mnuGenerarDatosFujoCaja
        '
        Me.mnuGenerarDatosFujoCaja.Index = 2
        Me.mnuGenerarDatosFujoCaja.Text = "Generar Datos del Flujo de Caja"
        '
        'mnuInformeDetalladoFujoCaja
        '
        Me.mnuInformeDetalladoFujoCaja.Index = 3
        Me.mnuInformeDetalladoFujoCaja.Text = "Informe Detallado del Flujo de Caja"
        '
        'mnuInfFlujoActual
        '
        Me.mnuInfFlujoActual.Index = 4
        Me.mnuInfFlujoActual.Text = "Flujo de Caja Actual"
        '
        'mnuInfFlujoProyectado
        '
        Me.mnuInfFlujoProyectado.Index = 5
        Me.mnuInfFlujoProyectado.Text = "Flujo de Caja Proyectado"
        '
        'mnuInfFlujoAsignado
        '
        Me.mnuInfFlujoAsignado.Index = 6
        Me.mnuInfFlujoAsignado.Text = "Flujos Asignados"
        '
        'mnuInfTipoFlujo
        '
        Me.mnuInfTipoFlujo.Index = 7
        Me.mnuInfTipoFlujo.Text = "Tipos de Flujo"
        '
        'mnuInfDebitosxFlujoCaja
        '
        Me.mnuInfDebitosxFlujoCaja.Index = 8
        Me.mnuInfDebitosxFlujoCaja.Text = "Débitos por Flujo de Caja"
        '
        'mnuContratos
        '
        Me.mnuContratos.Index = 1
        Me.mnuContratos.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuContratoAlquileresOtros, Me.mnuInfContratoPorProveedor})
        Me.mnuContratos.Text = "&Contratos"
        '
        'mnuContratoAlquileresOtros
        '
        Me.mnuContratoAlquileresOtros.Index = 0
        Me.mnuContratoAlquileresOtros.Text = "Contratos de Alquileres y Otros"
        '
        'mnuInfContratoPorProveedor
        '
        Me.mnuInfContratoPorProveedor.Index = 1
        Me.mnuInfContratoPorProveedor.Text = "Contratos por Proveedor"
        '
        'mnuFinanciero
        '
        Me.mnuFinanciero.Index = 2
        Me.mnuFinanciero.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAnalisisFinanciero, Me.mnuControlMovimiento, Me.mnuInfEstadoFCtaContable, Me.mnuSaldoInicialFinanciero})
        Me.mnuFinanciero.Text = "F&inanciero"
        '
        'mnuAnalisisFinanciero
        '
        Me.mnuAnalisisFinanciero.Index = 0
        Me.mnuAnalisisFinanciero.Text = "Análisis Financiero"
        '
        'mnuControlMovimiento
        '
        Me.mnuControlMovimiento.Index = 1
        Me.mnuControlMovimiento.Text = "Control de Movimientos"
        '
        'mnuInfEstadoFCtaContable
        '
        Me.mnuInfEstadoFCtaContable.Index = 2
        Me.mnuInfEstadoFCtaContable.Text = "Estado Financiero por Cuenta Contable"
        '
        'mnuSaldoInicialFinanciero
        '
        Me.mnuSaldoInicialFinanciero.Index = 3
        Me.mnuSaldoInicialFinanciero.Text = "Saldo Inicial Financiero"
        '
        'mnuProduccion
        '
        Me.mnuProduccion.Index = 3
        Me.mnuProduccion.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRangoProduccionMatadero, Me.mnuRangoProduccionMataderoSubProducto, Me.mnuRangoProduccionPolloCuentaContable})
        Me.mnuProduccion.Text = "&Producción"
        '
        'mnuRangoProduccionMatadero
        '
        Me.mnuRangoProduccionMatadero.Index = 0
        Me.mnuRangoProduccionMatadero.Text = "Producción de Matadero"
        '
        'mnuRangoProduccionMataderoSubProducto
        '
        Me.mnuRangoProduccionMataderoSubProducto.Index = 1
        Me.mnuRangoProduccionMataderoSubProducto.Text = "Producción de Subproductos de Matadero"
        '
        'mnuRangoProduccionPolloCuentaContable
        '
        Me.mnuRangoProduccionPolloCuentaContable.Index = 2
        Me.mnuRangoProduccionPolloCuentaContable.Text = "Producción de Pollos por Cuenta Contable"
        '
        'WinPopup1
        '
        Me.WinPopup1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinPopup1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.WinPopup1.Location = New System.Drawing.Point(552, 448)
        Me.WinPopup1.Name = "WinPopup1"
        Me.WinPopup1.Size = New System.Drawing.Size(230, 100)
        Me.WinPopup1.TabIndex = 1
        Me.WinPopup1.Visible = False
        '
        'Madre
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 558)
        Me.Controls.Add(Me.WinPopup1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.Name = "Madre"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElriVo - Informes Gerenciales"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFlujo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuComplemento As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaldoInicial As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGenerarDatosFujoCaja As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInformeDetalladoFujoCaja As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfFlujoActual As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfFlujoProyectado As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfFlujoAsignado As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfTipoFlujo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfDebitosxFlujoCaja As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContratos As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContratoAlquileresOtros As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfContratoPorProveedor As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFinanciero As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAnalisisFinanciero As System.Windows.Forms.MenuItem
    Friend WithEvents mnuControlMovimiento As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfEstadoFCtaContable As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaldoInicialFinanciero As System.Windows.Forms.MenuItem
    Friend WithEvents mnuProduccion As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRangoProduccionMatadero As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRangoProduccionMataderoSubProducto As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRangoProduccionPolloCuentaContable As System.Windows.Forms.MenuItem
    Friend WithEvents WinPopup1 As WinPopup.WinPopup
End Class
