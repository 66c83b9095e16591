' A form that takes a year, lets the user choose one of six financial analyses, and shows the
' matching report in a maximized viewer window. On load it sets captions and default dates, clears
' the year box, and applies saved window state and gradient colours from ElriVo.xml. Mostrar
' validates the year and then builds the report. Closing writes the same settings back to the
' file. Color1 and Color2 are shared between the colour-change handler and the closing handler,
' while Ver, reporte, informe and Mensaje are used here but declared outside this class.
Imports INFORMESGERENCIALES.Principal
Imports Excel = Microsoft.Office.Interop.Excel

Public Class AnalisisFinanciero
    Dim Funcion As New Funcion.Funcion
    Dim FlujoCaja As New SentTipoFlujoCaja.TipoFlujoCaja
    Dim aExel As New SentTipoFlujoCaja.EportarExel
    Dim i As Integer
    Dim condicion As String
    Dim orden As String
    Dim canDecimales As Integer
    Dim tipo As Integer
    ''' <summary>
    ''' These hold the colour names captured in ColorChanged, and _Closing saves them under the form
    ''' name plus "Color1" and "Color2".
    ''' </summary>
    Dim Color1, Color2 As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Refresh repaints the background so the gradient in OnPaintBackground picks up the new
        ' colour straight away.
        Me.Refresh()
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As System.Drawing.Brush = Nothing
        Try
            ' The ForwardDiagonal mode blends from TopLeftColor at the top-left corner to
            ' BottomRightColor at the bottom-right. LinearGradientBrush throws when the rectangle
            ' has zero width or height, and the empty Catch then skips the fill instead of failing
            ' the paint.
            br = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, ClientRectangle)
        Catch
        Finally
            ' The brush is disposed in Finally, so its GDI+ handle is released even when the fill
            ' throws.
            If Not br Is Nothing Then
                br.Dispose()
            End If
        End Try
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is sized to ClientRectangle, so a full repaint is needed after each resize
        ' to stretch it over the new area.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Needs ElriVo.xml beside the assembly, with a configuration/Usuario element. The keys are
    ''' the form name, then the form name plus "Color1" and "Color2".
    ''' </summary>
    Private Sub Configuraciones()
        Dim Ensamblado As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim I As System.IO.FileInfo = New System.IO.FileInfo(System.IO.Path.GetDirectoryName(Ensamblado.Location) & "\ElriVo.xml")
        Dim Documento As New System.Xml.XmlDocument()
        ' With no resolver, Load does not fetch external DTDs or entities that the file refers to.
        Documento.XmlResolver = Nothing

        Documento.Load(I.FullName)

        For Each Nodo As System.Xml.XmlNode In Documento("configuration")("Usuario")
            If Nodo.Name = "add" Then 'Si es un nodo "add", entonces procesa el nodo
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Only the exact text "1" maximizes the form; any other value, including "0",
                    ' restores it to normal size.
                    If Nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' The stored colour name is passed to ColorDesdeNombre, and the result sets
                    ' the gradient's top-left end.
                    TopLeftColor.Color = ColorDesdeNombre(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(Nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If 'IF Nodo.Name
        Next
    End Sub

    ''' <summary>
    ''' Writes the window state and both gradient colours back to ElriVo.xml, using the same keys
    ''' Configuraciones reads. Only existing "add" entries are changed; a missing key is not
    ''' created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Ensamblado As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim I As System.IO.FileInfo = New System.IO.FileInfo(System.IO.Path.GetDirectoryName(Ensamblado.Location) & "\ElriVo.xml")
        Dim Documento As New System.Xml.XmlDocument()
        Documento.XmlResolver = Nothing

        Documento.Load(I.FullName)

        For Each Nodo As System.Xml.XmlNode In Documento("configuration")("Usuario")
            If Nodo.Name = "add" Then 'Si es un nodo "add", entonces procesa el nodo
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        Nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        Nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If Nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    Nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        Documento.Save(I.FullName)
    End Sub
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Tecla As Short = Asc(e.KeyChar)

        ' 27 is the Escape key code, so Escape closes the form, which also runs _Closing and saves
        ' the settings.
        If Tecla = 27 Then Me.Close()
    End Sub

    Private Sub Limpiar()
        ' Fecha2 is left blank, so the user must supply a year before Mostrar passes validation.
        Fecha2.Text = ""
        FlatCheckBox1.Checked = True
    End Sub

    Private Sub Texto()
        Label1.Text = "Desde Fecha: "
        ' Fecha1 gets 01/01 of the current year and Fecha2 gets 31/12, both in day/month/year
        ' text. _Load then calls Limpiar, which blanks Fecha2 again.
        Fecha1.Text = "01/01/" & CDate(Now.ToShortDateString).Year
        Label2.Text = "Hasta Fecha: "
        Fecha2.Text = "31/12/" & CDate(Now.ToShortDateString).Year
        FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "Mos&trar"
        cmdLimpiar.Text = "Li&mpiar"
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe en Formato de Impresion")
        Tool1.SetToolTip(cmdLimpiar, "Limpia la pantalla")
        ' Salir is attached here rather than through Handles, so Texto must run only once per
        ' form, or Escape would be handled twice.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        ' Configuraciones runs after Texto and Limpiar, so the saved window state and colours
        ' override whatever the designer set.
        AsignarEventos(Me)
        Configuraciones()
        Fecha2.Focus()
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            infRatiosFinancieros()
        End If
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    Public Function Validaciones() As Boolean
        If Me.Fecha2.Text = "" Then
            ' The two checks trace like this: an empty box fails here; a box of only spaces passes
            ' this test but trims to length 0 and fails the next one; any text of four or more
            ' characters passes.
            Mensaje("Ingrese un año", Nothing)
            Return False
        End If
        If Me.Fecha2.Text.Trim.Length < 4 Then
            Mensaje("Ingrese un año valido", Nothing)
            Return False
        End If

        Return True
    End Function

    Private Sub infRatiosFinancieros()
        Dim t As Byte
        ' Only RadioButtons 1–3 load a report; options 4–6 show a notice and return before the
        ' viewer is shown.
        If FlatCheckBox1.Checked = True Then t = 1 Else t = 0
        Ver = New VerInformes


        If RadioButton1.Checked = True Then 'analisis de la aplicacion de capita
            reporte = New Reportes.infAnalisisFinancieroI
            ' Every call passes the same empty-company code and description, the Fecha1 and Fecha2
            ' texts as typed, and the fixed trailing arguments 1, 1, 1, 2, 0.
            reporte.SetDataSource(informe.InfAnalisisFinancieroI(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If

        If RadioButton2.Checked = True Then 'analisis de la liquidez
            reporte = New Reportes.infAnalisisFinanciero
            reporte.SetDataSource(informe.InfAnalisisFinancieroII(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If


        If RadioButton3.Checked = True Then  'analisis de la solvencia
            reporte = New Reportes.infAnalisisFinancieroIII
            reporte.SetDataSource(informe.InfAnalisisFinancieroIII(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If

        If RadioButton4.Checked = True Then  'analisis de la rentabilidad
            Mensaje("Esta opción aun no ha sido instalada. Disculpe las molestias", Nothing)
            Exit Sub
        End If

        If RadioButton5.Checked = True Then  'Analisis de la gestion
            Mensaje("Esta opción aun no ha sido instalada. Disculpe las molestias", Nothing)
            Exit Sub
        End If

        If RadioButton6.Checked = True Then 'resumen
            Mensaje("Esta opción aun no ha sido instalada. Disculpe las molestias", Nothing)
            Exit Sub
        End If

        ' The group tree is hidden so the report fills the whole maximized viewer.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        MonthCalendar2.Visible = True
        MonthCalendar2.Focus()
    End Sub

    Private Sub MonthCalendar2_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        ' Only the year of the picked day is kept, so Fecha2 gets four digits, which passes the
        ' length check in Validaciones.
        Dim c As Object = MonthCalendar2.SelectionStart.Year
        Fecha2.Text = CStr(c)
        MonthCalendar2.Visible = False
        ' Moving focus to Mostrar lets the user press Enter straight away to run the report.
        cmdMostrar.Focus()

    End Sub

    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim Tecla As Short = Asc(e.KeyChar)
        ' 13 is Enter; here it closes the calendar without changing Fecha2 and sends focus back to
        ' the year box.
        If Tecla = 13 Then
            MonthCalendar2.Visible = False
            Fecha2.Focus()
        End If
    End Sub

    Private Sub MonthCalendar2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar2.LostFocus
        ' The calendar hides when it loses focus, so it does not stay open over the form after the
        ' user clicks elsewhere.
        MonthCalendar2.Visible = False
    End Sub

    Private Sub FECHA2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim Tecla As Short = Asc(e.KeyChar)
        ' Together with Fecha1_KeyPress, this gives an Enter-key path from Fecha1 to Fecha2 to the
        ' Mostrar button.
        If Tecla = 13 Then
            cmdMostrar.Focus()
        End If
    End Sub


    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim Tecla As Short = Asc(e.KeyChar)
        If Tecla = 13 Then
            Fecha2.Focus()
        End If
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
    End Sub
End Class
