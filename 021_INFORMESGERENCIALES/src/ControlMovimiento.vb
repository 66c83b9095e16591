''' <summary>
''' A form where the user picks a date range and one of two financial report layouts, then opens the
''' report in a new maximized viewer window. The background is a diagonal gradient between two
''' user-chosen colours. Window state and both colours are read from the ElriVo.xml settings file on
''' Load, with keys built from the form's Name. On Closing they are written back to the same file.
''' Load first fills default dates and wires handlers, and only then applies the saved settings, so
''' saved values win.
''' </summary>
Public Class ControlMovimiento
    Inherits System.Windows.Forms.Form

    '----------------Variables Generales 
    Dim Funcion As New Funcion.Funcion
    Dim FlujoCaja As New SentTipoFlujoCaja.TipoFlujoCaja
    Dim aExel As New SentTipoFlujoCaja.EportarExel
    Dim i As Int32
    Dim condicion As String
    Dim orden As String
    Dim canDecimales As Int32
    Dim tipo As Int32

    ''' <summary>
    ''' Colour names written to the settings on closing; only ColorChanged assigns them.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        ' Color.Name gives a known name such as "Control" for SystemColors.Control, which
        ' ColorDesdeNombre turns back into the same colour when the settings are read.
        Me.Color1 = Me.TopLeftColor.Color.Name.ToString
        Me.Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a gradient from TopLeftColor to BottomRightColor.
    ''' LinearGradientBrush throws on an empty rectangle, such as a minimized window, and the empty
    ''' Catch swallows that so painting is skipped. The Finally disposes the brush only if it was
    ''' created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As System.Drawing.Brush
        Try
            brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not (brush Is Nothing) Then brush.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the whole form on resize so the gradient stretches to the new size instead of
    ''' repainting only the newly exposed strip.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The settings file is ElriVo.xml beside the executing assembly. It must exist and hold
    ''' configuration/Usuario, and every "add" element needs "key" and "value" attributes, or this
    ''' throws during Load.
    ''' </summary>
    Private Sub Configuraciones()
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim programDirectory As String = assembly.Location
        Dim pathXMLConfigura As String
        pathXMLConfigura = System.IO.Path.GetDirectoryName(programDirectory)
        Dim fileXMLConfigura As New System.IO.FileInfo(pathXMLConfigura + "\ElriVo.xml")
        Dim xmlDocumentUsuario As New System.Xml.XmlDocument
        ' With no resolver, DTDs or external entities named in the file are not fetched.
        xmlDocumentUsuario.XmlResolver = Nothing
        xmlDocumentUsuario.Load(fileXMLConfigura.FullName)
        ' Children of Usuario that are not "add" elements, such as XML comments, are skipped by
        ' the name check. For a form named ControlMovimiento the keys matched are
        ' ControlMovimiento, ControlMovimientoColor1 and ControlMovimientoColor2.
        For Each node As System.Xml.XmlNode In xmlDocumentUsuario.Item("configuration").Item("Usuario")
            If node.Name = "add" Then
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Only the value "1" maximizes; any other value, including "0" or an empty
                    ' string, gives a normal window.
                    If node.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(node.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(node.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the same entries read in Configuraciones and saves the file. Only "add" entries
    ''' that already exist are updated; missing keys are never added, so the file must be seeded
    ''' with them.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim programDirectory As String = assembly.Location
        Dim pathXMLConfigura As String
        pathXMLConfigura = System.IO.Path.GetDirectoryName(programDirectory)
        Dim fileXMLConfigura As New System.IO.FileInfo(pathXMLConfigura + "\ElriVo.xml")
        Dim xmlDocumentUsuario As New System.Xml.XmlDocument
        xmlDocumentUsuario.XmlResolver = Nothing
        xmlDocumentUsuario.Load(fileXMLConfigura.FullName)
        For Each node As System.Xml.XmlNode In xmlDocumentUsuario.Item("configuration").Item("Usuario")
            If node.Name = "add" Then
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        node.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        node.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    node.Attributes.GetNamedItem("value").Value = Me.Color1
                End If
                If node.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    node.Attributes.GetNamedItem("value").Value = Me.Color2
                End If
            End If
        Next
        xmlDocumentUsuario.Save(fileXMLConfigura.FullName)
    End Sub

    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Asc gives the character code; Escape is character 27, which equals the numeric value of
        ' Keys.Escape, so the comparison works on a KeyPress char.
        Dim kcode As Int16 = Asc(e.KeyChar)

        If kcode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clearing both dates leaves Validaciones failing until the user types or picks new ones.
    ''' </summary>
    Private Sub Limpiar()
        Me.Fecha1.ResetText()
        Me.Fecha2.ResetText()
        Me.FlatCheckBox1.Checked = True
    End Sub

    Private Sub Texto()
        Me.Label1.Text = "Desde: "
        ' Defaults the range to 01/01 through 31/12 of the current year in day/month order. Year
        ' parses the short date string back with the current culture to get the year.
        Me.Fecha1.Text = "01/01/" & CStr(Year(Now.ToShortDateString))

        Me.Label2.Text = "Hasta: "
        Me.Fecha2.Text = "31/12/" & CStr(Year(Now.ToShortDateString))

        Me.FlatCheckBox1.Text = "Título en Todas las Páginas"
        Me.cmdMostrar.Text = "&Mostrar"
        Me.cmdLimpiar.Text = "Li&mpiar"
        Tool1.SetToolTip(Me.cmdMostrar, "Muestra el Informe en Formato de Impresion")
        Tool1.SetToolTip(Me.cmdLimpiar, "Limpia la pantalla")
        ' Escape-to-close is wired here, so it exists only after Texto has run during Load.
        AddHandler Me.KeyPress, AddressOf Me.Salir
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Limpiar()
        Texto()
        AsignarEventos(Me)
        Configuraciones()
        Me.Fecha1.Focus()
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            Me.infEstadoFinanciero()
        End If
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Me.Limpiar()
    End Sub

    ''' <summary>
    ''' Checks only that both date boxes are non-empty. Format and whether Desde is before Hasta are
    ''' left to the report functions.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If Me.Fecha1.Text = "" Then
            Mensaje("Ingrese una fecha Desde")
            Return (False)
        End If
        If Me.Fecha2.Text = "" Then
            Mensaje("Ingrese una fecha Hasta")
            Return (False)
        End If
        Return (True)
    End Function

    ''' <summary>
    ''' Builds the selected report from the typed date text and shows it in a fresh VerInformes
    ''' window, so each click opens another viewer. RadioButton1 chooses InfRangoFinancieroCta and
    ''' RadioButton2 chooses InfRangoFinancieroCta1. If neither is checked, reporte is not
    ''' reassigned before being shown.
    ''' </summary>
    Private Sub infEstadoFinanciero()
        Dim tit As Byte

        If Me.FlatCheckBox1.Checked = True Then
            tit = 1
        Else
            tit = 0
        End If


        Ver = New VerInformes
        If Me.RadioButton1.Checked = True Then
            reporte = New Reportes.InfRangoFinancieroCta
            reporte.SetDataSource(informe.InfFinancieroCuenta(EmpCodigo, EmpDescripcion, Me.Fecha1.Text, Me.Fecha2.Text, 1, 1, 1, 2, 0))
        End If

        If Me.RadioButton2.Checked = True Then
            reporte = New Reportes.InfRangoFinancieroCta1
            reporte.SetDataSource(informe.InfFinancieroCuenta1(EmpCodigo, EmpDescripcion, Me.Fecha1.Text, Me.Fecha2.Text, 1, 1, 1, 2, 0))
        End If

        ' Hiding the group tree gives the report the full viewer width.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.MonthCalendar1.Visible = True
        Me.MonthCalendar1.Focus()

    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        ' The calendar writes the date in the current culture's short format, which may not match
        ' the dd/MM pattern Texto uses for the defaults.
        Dim fechaTexto = Me.MonthCalendar1.SelectionStart.ToShortDateString()
        Me.Fecha1.Text = fechaTexto
        Me.MonthCalendar1.Visible = False
        ' After picking the start date, focus moves on to the end date so entry flows Desde,
        ' Hasta, Mostrar.
        Me.Fecha2.Focus()
    End Sub
    Private Sub MonthCalendar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim kcode As Int16 = Asc(e.KeyChar)
        ' Enter arrives as character 13, the same number as Keys.Enter. It closes the calendar
        ' without changing the date and returns focus to the field it fills.
        If kcode = Keys.Enter Then
            Me.MonthCalendar1.Visible = False
            Me.Fecha1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Hides the calendar when the user clicks or tabs elsewhere, so it never stays open over other
    ''' controls.
    ''' </summary>
    Private Sub MonthCalendar1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MonthCalendar1.LostFocus
        Me.MonthCalendar1.Visible = False
    End Sub
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        Me.MonthCalendar2.Visible = True
        Me.MonthCalendar2.Focus()
    End Sub
    Private Sub MonthCalendar2_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim fechaTexto = Me.MonthCalendar2.SelectionStart.ToShortDateString()
        Me.Fecha2.Text = fechaTexto
        Me.MonthCalendar2.Visible = False
        ' After picking the end date, focus goes to Mostrar so Enter or Space runs the report.
        Me.cmdMostrar.Focus()
    End Sub
    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim kcode As Int16 = Asc(e.KeyChar)
        If kcode = Keys.Enter Then
            Me.MonthCalendar2.Visible = False
            Me.Fecha2.Focus()
        End If
    End Sub
    Private Sub MonthCalendar2_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MonthCalendar2.LostFocus
        Me.MonthCalendar2.Visible = False
    End Sub

    ''' <summary>
    ''' Enter advances focus instead of inserting anything, giving a keyboard path of Fecha1, Fecha2
    ''' and then Mostrar.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim kcode As Int16 = Asc(e.KeyChar)
        If kcode = Keys.Enter Then
            Me.Fecha2.Focus()
        End If
    End Sub
    Private Sub FECHA2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim kcode As Int16 = Asc(e.KeyChar)
        If kcode = Keys.Enter Then
            Me.cmdMostrar.Focus()
        End If
    End Sub
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Dim dCode As Keys = e.KeyCode
        Select Case dCode
            ' Up from the first date wraps to the second date, and Down jumps straight to Mostrar.
            Case Keys.Up
                Me.Fecha2.Focus()
            Case Keys.Down
                Me.cmdMostrar.Focus()
        End Select
    End Sub
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Dim dCode As Keys = e.KeyCode
        Select Case dCode
            ' Up from Fecha2 returns to Fecha1. Down goes to Mostrar, the same target Enter uses.
            Case Keys.Up
                Me.Fecha1.Focus()
            Case Keys.Down
                Me.cmdMostrar.Focus()
        End Select
    End Sub

End Class
