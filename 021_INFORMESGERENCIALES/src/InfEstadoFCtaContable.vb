' Runs a Windows form that collects a Desde/Hasta date range and shows one of four financial
' reports in a Crystal Reports viewer, chosen by RadioButton1 to RadioButton4. On load the fields
' are reset and given default dates for the whole current year, and the window state and gradient
' colours are restored from ElriVo.xml next to the executing assembly. _Closing writes the same
' entries back, so both methods depend on the file holding matching add entries under
' configuration/Usuario. The background is repainted as a diagonal gradient between the two colour
' pickers, two month calendars fill the date fields, and CreaObjetoExcel writes a monthly table
' through Excel automation.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports SentInformes.Informes
Imports SentTipoFlujoCaja.TipoFlujoCaja
Imports SentTipoFlujoCaja.EportarExel
Imports LaMarvin.Windows.Forms
Imports System.Drawing.Drawing2D

Partial Public Class InfEstadoFCtaContable

    Dim Funcion As New Funcion.Funcion
    Dim FlujoCaja As New SentTipoFlujoCaja.TipoFlujoCaja
    Dim aExel As New SentTipoFlujoCaja.EportarExel
    ''' <summary>
    ''' CreaObjetoExcel declares its own local i, which hides this field inside that method.
    ''' </summary>
    Dim i As Integer
    Dim condicion As String
    Dim orden As String
    Dim canDecimales As Integer
    Dim tipo As Integer

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Hold the names of the picker colours as last captured by ColorChanged; _Closing writes them
    ''' to ElriVo.xml. Until a picker raises ColorChanged, both fields stay Nothing.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String

    ''' <summary>
    ''' Color.Name gives a known-colour name such as Control. Configuraciones turns that name back
    ''' into a colour with ColorDesdeNombre.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Repaints at once so OnPaintBackground draws the gradient with the newly picked colour.
        Me.Refresh()

        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()
    End Sub


    ''' <summary>
    ''' Replaces the default background with a gradient over the whole client area; the base method
    ''' is not called, so this is the only background drawing.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim g As Brush
        Try
            ' ForwardDiagonal blends from the top-left corner to the bottom-right, matching the
            ' two pickers. The brush constructor throws on a zero-size rectangle, and the empty
            ' Catch turns that into an unpainted background rather than an exception.
            g = New LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(g, Me.ClientRectangle)
        Catch
        Finally
            ' g stays Nothing when the constructor throws, so this check keeps Dispose from
            ' running on a brush that was never created.
            If (Not (g Is Nothing)) Then
                g.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The gradient is stretched over the whole client area, so a resize must repaint all of it,
    ''' not just the newly exposed strip.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly. Load throws if the file is
    ''' missing or malformed, and that exception escapes the form's Load handler.
    ''' </summary>
    Private Sub Configuraciones()
        ' The path is built from the assembly's own folder, so the settings file is found
        ' regardless of the current directory.
        Dim a As Assembly = Assembly.GetExecutingAssembly
        Dim file As FileInfo
        Dim sfile As String = a.Location
        sfile = Path.GetDirectoryName(sfile)
        file = New FileInfo(sfile + "\ElriVo.xml")

        Dim doc As New XmlDocument
        doc.Load(file.FullName)
        Dim nod As XmlNode
        ' Each add child under configuration/Usuario is one key/value pair. Every add node must
        ' carry both attributes, because GetNamedItem returns Nothing for a missing one and
        ' reading .Value then fails.
        For Each nod In doc.Item("configuration").Item("Usuario")
            If nod.Name = "add" Then
                ' The key equal to the bare form name holds the window state: a value of 1
                ' maximizes the form, and any other value leaves it normal.
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If nod.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                ' Colours are read from the keys _Closing writes: the form name and Color1 or Color2.
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(nod.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nod.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites ElriVo.xml with the current window state and colour names. Only add entries already
    ''' present are updated and none are created, so a key missing from the file is never persisted.
    ''' This runs in Closing, before the form is destroyed, so WindowState still reflects what the
    ''' user left.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim a As Assembly = Assembly.GetExecutingAssembly
        Dim file As FileInfo
        Dim sfile As String = a.Location
        sfile = Path.GetDirectoryName(sfile)
        file = New FileInfo(sfile + "\ElriVo.xml")

        Dim doc As New XmlDocument
        doc.Load(file.FullName)
        Dim nod As XmlNode
        For Each nod In doc.Item("configuration").Item("Usuario")
            If nod.Name = "add" Then
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Mirrors Configuraciones: 1 for maximized and 0 otherwise, so a minimized
                    ' form is stored as 0 and reopens normal.
                    If WindowState = FormWindowState.Maximized Then
                        nod.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nod.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    nod.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nod.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    nod.Attributes.GetNamedItem("value").Value = Color2
                End If

            End If
        Next

        ' The whole document is saved back to the file it was read from, so entries belonging to
        ' other forms are kept as they were.
        doc.Save(file.FullName)
    End Sub


    ''' <summary>
    ''' Closes the form when Escape (character code 27) is typed. It has no Handles clause; Texto
    ''' attaches it to the form's KeyPress event.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Control.ResetText empties both date fields, and the title option is turned back on. Defaults
    ''' are not restored here, so after cmdLimpiar the user must enter both dates again before
    ''' Validaciones lets a report run.
    ''' </summary>
    Private Sub Limpiar()
        Fecha1.ResetText()
        Fecha2.ResetText()
        FlatCheckBox1.Checked = True
    End Sub
    ''' <summary>
    ''' Sets captions, default dates and tooltips, and attaches Salir. It must run only once,
    ''' because each call adds another KeyPress handler.
    ''' </summary>
    Private Sub Texto()
        Label1.Text = "Desde: "
        ' The defaults span the whole current year as day/month/year text: for year Y the fields
        ' read 01/01/Y and 31/12/Y. Year converts the short-date string back to a Date using the
        ' current culture.
        Fecha1.Text = "01/01/" & Year(Now.ToShortDateString)
        Label2.Text = "Hasta: "
        Fecha2.Text = "31/12/" & Year(Now.ToShortDateString)
        FlatCheckBox1.Text = "Título en Todas las Páginas"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "Li&mpiar"

        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe en Formato de Impresion")
        Tool1.SetToolTip(cmdLimpiar, "Limpia la pantalla")
        AddHandler Me.KeyPress, New System.Windows.Forms.KeyPressEventHandler(AddressOf Salir)
    End Sub

    ''' <summary>
    ''' Limpiar runs before Texto so the reset does not wipe the default dates. Configuraciones runs
    ''' after AsignarEventos, and Fecha1 gets focus only if loading the settings succeeds.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Limpiar()
        Texto()
        Principal.AsignarEventos(Me)
        Configuraciones()
        Fecha1.Focus()
    End Sub

    ''' <summary>
    ''' A report is built only when both date fields are non-empty.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If (Validaciones()) Then
            infEstadoFinanciero()
        End If
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Checks only that the fields are not empty, Desde first; the first failure shows its message
    ''' and returns False. Text that is not a date still passes and reaches the report methods
    ''' unchanged.
    ''' </summary>
    Function Validaciones() As Boolean
        If Fecha1.Text = "" Then
            Mensaje("Ingrese una fecha Desde")
            Return (False)
        End If

        If Fecha2.Text = "" Then
            Mensaje("Ingrese una fecha Hasta")
            Return (False)
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Each checked radio button picks a report class and the informe method that fills it. All
    ''' four calls pass the company code and description, both date strings as typed, and the same
    ''' trailing arguments. RadioButton2 and RadioButton3 share one report layout but load data from
    ''' different methods. The report goes to a new VerInformes window, shown maximized without the
    ''' group tree; Show is non-modal, so several report windows can be open at once.
    ''' </summary>
    Private Sub infEstadoFinanciero()
        Dim a As Byte
        If FlatCheckBox1.Checked = True Then a = 1 Else a = 0
        Ver = New VerInformes
        If RadioButton1.Checked = True Then
            reporte = New Reportes.InfRangoFinancieroCta
            reporte.SetDataSource(informe.InfFinancieroCuenta(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If
        If RadioButton2.Checked = True Then
            reporte = New Reportes.InfRangoFinancieroCta1
            reporte.SetDataSource(informe.InfFinancieroCuenta1(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If
        If RadioButton3.Checked = True Then
            reporte = New Reportes.InfRangoFinancieroCta1
            reporte.SetDataSource(informe.InfFinancieroCuenta2(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If
        If RadioButton4.Checked = True Then
            reporte = New Reportes.infEstadoFinanciero
            reporte.SetDataSource(informe.InfResultadoEstado(EmpCodigo, EmpDescripcion, Fecha1.Text, Fecha2.Text, 1, 1, 1, 2, 0))
        End If
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    ''' <summary>
    ''' Opens the pop-up calendar for the Desde date. Focusing it lets LostFocus hide it again when
    ''' the user clicks elsewhere.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        MonthCalendar1.Visible = True
        MonthCalendar1.Focus()
    End Sub

    ''' <summary>
    ''' Writes the picked date into Fecha1 as short-date text, hides the calendar and moves on to
    ''' Fecha2, so the two calendars are used in sequence.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Dim a As Object
        a = MonthCalendar1.SelectionStart.ToShortDateString
        Fecha1.Text = a
        MonthCalendar1.Visible = False
        Fecha2.Focus()
    End Sub

    Private Sub MonthCalendar1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Enter closes the calendar without changing Fecha1 and returns focus to the field.
        If KeyAscii = 13 Then
            MonthCalendar1.Visible = False
            Fecha1.Focus()
        End If
    End Sub

    Private Sub MonthCalendar1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar1.LostFocus
        MonthCalendar1.Visible = False
    End Sub

    ''' <summary>
    ''' Follows the same pattern as PictureBox1, for the Hasta date.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        MonthCalendar2.Visible = True
        MonthCalendar2.Focus()
    End Sub

    ''' <summary>
    ''' Fills Fecha2 and jumps to cmdMostrar, the next step once both dates are set.
    ''' </summary>
    Private Sub MonthCalendar2_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim a As Object
        a = MonthCalendar2.SelectionStart.ToShortDateString
        Fecha2.Text = a
        MonthCalendar2.Visible = False
        cmdMostrar.Focus()
    End Sub

    Private Sub MonthCalendar2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            MonthCalendar2.Visible = False
            Fecha2.Focus()
        End If
    End Sub

    Private Sub MonthCalendar2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar2.LostFocus
        MonthCalendar2.Visible = False
    End Sub

    ''' <summary>
    ''' Enter walks the fields in order: Fecha1, then Fecha2, then cmdMostrar.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Fecha2.Focus()
        End If
    End Sub

    Private Sub FECHA2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            cmdMostrar.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a target file and exports the RadioButton1 data to Excel through CreaObjetoExcel,
    ''' using Fecha2 as the date; the other report choices only show a message. A cancelled dialog
    ''' leaves fileName empty, and that is reported instead of exporting.
    ''' </summary>
    Private Sub InformeExcel()
        Dim fecha, fileName As String
        Dim ds As DataSet

        fecha = Fecha2.Text
        fileName = ""

        If dlExportar.ShowDialog() = DialogResult.OK Then
            fileName = dlExportar.FileName
        End If

        If fileName = "" Then
            Mensaje("No ha Seleccionado directorio para exportar")
        Else
            ds = New DataSet

            If RadioButton1.Checked = True Then
                ' InfFlujoActualExcel must return a DataSet with a Detalle table holding the Campo
                ' and Numero columns that CreaObjetoExcel reads.
                ds = informe.InfFlujoActualExcel(Fecha2.Text, EmpCodigo, 1)
                CreaObjetoExcel(ds, fileName)
            Else
                Mensaje("Esta función aun no ha sido instalada. Disculpe las molestias")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the Detalle table to a new Excel worksheet with twelve month columns, grouping
    ''' records by Campo7. A record with Campo7 = 1 opens a group and stashes its Campo8 text and
    ''' its Numero25, 27 … 47 values. The next record with any other Campo7 first writes a subtotal
    ''' row that adds those stashed values to its own Numero49 to Numero60, then writes its own
    ''' line. The last record also adds a closing row, the SALDO INICIAL row and a SALDO DEL MES
    ''' row.
    ''' </summary>
    Public Sub CreaObjetoExcel(ByVal dsEx As DataSet, ByVal fileName As String)

        Dim mesesTotal As Decimal
        Dim m01, m02, m03, m04, m05, m06, m07, m08, m09, m10, m11, m12 As Decimal
        Dim detalle As String
        Dim dt As New DataTable
        Dim i As Integer = 0
        Dim total As Decimal
        Dim long_total_registro As Long
        Dim x As Long

        'instanciamos un objeto Excel, añadimos un libro y obtenemos su primera hoja
        Dim objApp_Excel As Microsoft.Office.Interop.Excel.Application = CreateObject("Excel.Application")
        Dim objLibro_Excel As Microsoft.Office.Interop.Excel.Workbook = objApp_Excel.Workbooks.Add
        Dim objHoja_Excel As Microsoft.Office.Interop.Excel.Worksheet = objLibro_Excel.Worksheets(1)

        long_total_registro = 0
        Dim Row As Long = 1
        ' Sorting the DefaultView, not the table, fixes the order that every later DefaultView(x)
        ' read sees, so records are processed in Campo5 order. The code mixes Detalle and detalle,
        ' which DataTableCollection resolves case-insensitively when only one table matches.
        dsEx.Tables("Detalle").DefaultView.Sort = "Campo5"
        ' total is the index of the last view row, so the x = total test below runs the closing
        ' block once, on the final record. An empty view makes the loop run zero times.
        total = dsEx.Tables("Detalle").DefaultView.Count - 1

        For x = 0 To dsEx.Tables("Detalle").DefaultView.Count - 1
            ' Row advances once per record, and the steps below add gaps. Trace: a first record
            ' with Campo7 = 1 moves Row to 2, the i = 0 step moves it to 3, and it is written
            ' there. A second record with Campo7 = 0 moves Row to 4, writes the subtotal there,
            ' jumps to 6 and writes its own line at 6.
            Row = Row + 1

            ' The month header is rewritten on row 1 in every pass, which gives the same result as
            ' writing it once.
            objHoja_Excel.Cells(1, 1) = " "
            objHoja_Excel.Cells(1, 2) = "ENERO"
            objHoja_Excel.Cells(1, 3) = "FEBRERO"
            objHoja_Excel.Cells(1, 4) = "MARZO"
            objHoja_Excel.Cells(1, 5) = "ABRIL"
            objHoja_Excel.Cells(1, 6) = "MAYO"
            objHoja_Excel.Cells(1, 7) = "JUNIO"
            objHoja_Excel.Cells(1, 8) = "JULIO"
            objHoja_Excel.Cells(1, 9) = "AGOSTO"
            objHoja_Excel.Cells(1, 10) = "SEPTIEMBRE"
            objHoja_Excel.Cells(1, 11) = "OCTUBRE"
            objHoja_Excel.Cells(1, 12) = "NOVIEMBRE"
            objHoja_Excel.Cells(1, 13) = "DICIEMBRE"

            ' i is 1 while a Campo7 = 1 record is waiting for its subtotal row, and 0 otherwise.
            If dsEx.Tables("detalle").DefaultView(x)("Campo7") = 1 Then
                ' Starting a new group skips a row; for the first group this keeps row 2 free for
                ' SALDO INICIAL, which is written at the end.
                If i = 0 Then
                    Row = Row + 1
                End If
                objHoja_Excel.Cells(Row, 1) = dsEx.Tables("detalle").DefaultView(x)("Campo6")
                objHoja_Excel.Cells(Row, 2) = dsEx.Tables("detalle").DefaultView(x)("Numero1")
                objHoja_Excel.Cells(Row, 3) = dsEx.Tables("detalle").DefaultView(x)("Numero2")
                objHoja_Excel.Cells(Row, 4) = dsEx.Tables("detalle").DefaultView(x)("Numero3")
                objHoja_Excel.Cells(Row, 5) = dsEx.Tables("detalle").DefaultView(x)("Numero4")
                objHoja_Excel.Cells(Row, 6) = dsEx.Tables("detalle").DefaultView(x)("Numero5")
                objHoja_Excel.Cells(Row, 7) = dsEx.Tables("detalle").DefaultView(x)("Numero6")
                objHoja_Excel.Cells(Row, 8) = dsEx.Tables("detalle").DefaultView(x)("Numero7")
                objHoja_Excel.Cells(Row, 9) = dsEx.Tables("detalle").DefaultView(x)("Numero8")
                objHoja_Excel.Cells(Row, 10) = dsEx.Tables("detalle").DefaultView(x)("Numero9")
                objHoja_Excel.Cells(Row, 11) = dsEx.Tables("detalle").DefaultView(x)("Numero10")
                objHoja_Excel.Cells(Row, 12) = dsEx.Tables("detalle").DefaultView(x)("Numero11")
                objHoja_Excel.Cells(Row, 13) = dsEx.Tables("detalle").DefaultView(x)("Numero12")
                i = 1
                ' These stashed values carry into later passes, where the subtotal row adds them
                ' month by month to the next record's Numero49 to Numero60.
                detalle = dsEx.Tables("detalle").DefaultView(x)("Campo8")
                m01 = dsEx.Tables("detalle").DefaultView(x)("Numero25")
                m02 = dsEx.Tables("detalle").DefaultView(x)("Numero27")
                m03 = dsEx.Tables("detalle").DefaultView(x)("Numero29")
                m04 = dsEx.Tables("detalle").DefaultView(x)("Numero31")
                m05 = dsEx.Tables("detalle").DefaultView(x)("Numero33")
                m06 = dsEx.Tables("detalle").DefaultView(x)("Numero35")
                m07 = dsEx.Tables("detalle").DefaultView(x)("Numero37")
                m08 = dsEx.Tables("detalle").DefaultView(x)("Numero39")
                m09 = dsEx.Tables("detalle").DefaultView(x)("Numero41")
                m10 = dsEx.Tables("detalle").DefaultView(x)("Numero43")
                m11 = dsEx.Tables("detalle").DefaultView(x)("Numero45")
                m12 = dsEx.Tables("detalle").DefaultView(x)("Numero47")
            Else
                If i = 1 Then
                    objHoja_Excel.Cells(Row, 1) = detalle
                    ' Months pair up by position: m01 with Numero49, m02 with Numero50, through
                    ' m12 with Numero60. For example, m01 = 500 and Numero49 = 120 put 620 in the
                    ' ENERO column.
                    objHoja_Excel.Cells(Row, 2) = m01 + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                    objHoja_Excel.Cells(Row, 3) = m02 + dsEx.Tables("detalle").DefaultView(x)("Numero50")
                    objHoja_Excel.Cells(Row, 4) = m03 + dsEx.Tables("detalle").DefaultView(x)("Numero51")
                    objHoja_Excel.Cells(Row, 5) = m04 + dsEx.Tables("detalle").DefaultView(x)("Numero52")
                    objHoja_Excel.Cells(Row, 6) = m05 + dsEx.Tables("detalle").DefaultView(x)("Numero53")
                    objHoja_Excel.Cells(Row, 7) = m06 + dsEx.Tables("detalle").DefaultView(x)("Numero54")
                    objHoja_Excel.Cells(Row, 8) = m07 + dsEx.Tables("detalle").DefaultView(x)("Numero55")
                    objHoja_Excel.Cells(Row, 9) = m08 + dsEx.Tables("detalle").DefaultView(x)("Numero56")
                    objHoja_Excel.Cells(Row, 10) = m09 + dsEx.Tables("detalle").DefaultView(x)("Numero57")
                    objHoja_Excel.Cells(Row, 11) = m10 + dsEx.Tables("detalle").DefaultView(x)("Numero58")
                    objHoja_Excel.Cells(Row, 12) = m11 + dsEx.Tables("detalle").DefaultView(x)("Numero59")
                    objHoja_Excel.Cells(Row, 13) = m12 + dsEx.Tables("detalle").DefaultView(x)("Numero60")
                    i = 0
                    ' Leaves Row two below the subtotal, so one blank separator row sits before
                    ' the next line.
                    Row = Row + 2
                End If
                ' detalle is refreshed from every record, so the closing row uses the Campo8 of
                ' the last record.
                detalle = dsEx.Tables("detalle").DefaultView(x)("Campo8")
                objHoja_Excel.Cells(Row, 1) = dsEx.Tables("detalle").DefaultView(x)("Campo6")
                objHoja_Excel.Cells(Row, 2) = dsEx.Tables("detalle").DefaultView(x)("Numero1")
                objHoja_Excel.Cells(Row, 3) = dsEx.Tables("detalle").DefaultView(x)("Numero2")
                objHoja_Excel.Cells(Row, 4) = dsEx.Tables("detalle").DefaultView(x)("Numero3")
                objHoja_Excel.Cells(Row, 5) = dsEx.Tables("detalle").DefaultView(x)("Numero4")
                objHoja_Excel.Cells(Row, 6) = dsEx.Tables("detalle").DefaultView(x)("Numero5")
                objHoja_Excel.Cells(Row, 7) = dsEx.Tables("detalle").DefaultView(x)("Numero6")
                objHoja_Excel.Cells(Row, 8) = dsEx.Tables("detalle").DefaultView(x)("Numero7")
                objHoja_Excel.Cells(Row, 9) = dsEx.Tables("detalle").DefaultView(x)("Numero8")
                objHoja_Excel.Cells(Row, 10) = dsEx.Tables("detalle").DefaultView(x)("Numero9")
                objHoja_Excel.Cells(Row, 11) = dsEx.Tables("detalle").DefaultView(x)("Numero10")
                objHoja_Excel.Cells(Row, 12) = dsEx.Tables("detalle").DefaultView(x)("Numero11")
                objHoja_Excel.Cells(Row, 13) = dsEx.Tables("detalle").DefaultView(x)("Numero12")
            End If

            ' Runs only on the final record; every total in this block comes from that one row's
            ' columns.
            If x = total Then
                Row = Row + 1
                objHoja_Excel.Cells(Row, 1) = detalle
                ' The closing row takes the even columns Numero26 to Numero48, the counterparts of
                ' the odd ones stashed for subtotals.
                objHoja_Excel.Cells(Row, 2) = dsEx.Tables("detalle").DefaultView(x)("Numero26")
                objHoja_Excel.Cells(Row, 3) = dsEx.Tables("detalle").DefaultView(x)("Numero28")
                objHoja_Excel.Cells(Row, 4) = dsEx.Tables("detalle").DefaultView(x)("Numero30")
                objHoja_Excel.Cells(Row, 5) = dsEx.Tables("detalle").DefaultView(x)("Numero32")
                objHoja_Excel.Cells(Row, 6) = dsEx.Tables("detalle").DefaultView(x)("Numero34")
                objHoja_Excel.Cells(Row, 7) = dsEx.Tables("detalle").DefaultView(x)("Numero36")
                objHoja_Excel.Cells(Row, 8) = dsEx.Tables("detalle").DefaultView(x)("Numero38")
                objHoja_Excel.Cells(Row, 9) = dsEx.Tables("detalle").DefaultView(x)("Numero40")
                objHoja_Excel.Cells(Row, 10) = dsEx.Tables("detalle").DefaultView(x)("Numero42")
                objHoja_Excel.Cells(Row, 11) = dsEx.Tables("detalle").DefaultView(x)("Numero44")
                objHoja_Excel.Cells(Row, 12) = dsEx.Tables("detalle").DefaultView(x)("Numero46")
                objHoja_Excel.Cells(Row, 13) = dsEx.Tables("detalle").DefaultView(x)("Numero48")

                ' Row 2 holds running sums: column k+1 adds Numero49 through Numero(48+k). For
                ' example, Numero49 = 100, Numero50 = 20 and Numero51 = -5 give 100, 120 and 115
                ' in columns 2, 3 and 4.
                objHoja_Excel.Cells(2, 1) = "SALDO INICIAL"
                objHoja_Excel.Cells(2, 2) = dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 3) = dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 4) = dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 5) = dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 6) = dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 7) = dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 8) = dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 9) = dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 10) = dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 11) = dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 12) = dsEx.Tables("detalle").DefaultView(x)("Numero59") + dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")
                objHoja_Excel.Cells(2, 13) = dsEx.Tables("detalle").DefaultView(x)("Numero60") + dsEx.Tables("detalle").DefaultView(x)("Numero59") + dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero49")

                Row = Row + 1
                ' Each column here sums one month further than the same column of SALDO INICIAL.
                ' With the numbers above, column 2 gets 120 and column 3 gets 115, and column 13
                ' reaches Numero61.
                objHoja_Excel.Cells(Row, 1) = "SALDO DEL MES"
                objHoja_Excel.Cells(Row, 2) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50")
                objHoja_Excel.Cells(Row, 3) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51")
                objHoja_Excel.Cells(Row, 4) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52")
                objHoja_Excel.Cells(Row, 5) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53")
                objHoja_Excel.Cells(Row, 6) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54")
                objHoja_Excel.Cells(Row, 7) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55")
                objHoja_Excel.Cells(Row, 8) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56")
                objHoja_Excel.Cells(Row, 9) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero57")
                objHoja_Excel.Cells(Row, 10) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero58")
                objHoja_Excel.Cells(Row, 11) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero59")
                objHoja_Excel.Cells(Row, 12) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero59") + dsEx.Tables("detalle").DefaultView(x)("Numero60")
                objHoja_Excel.Cells(Row, 13) = dsEx.Tables("detalle").DefaultView(x)("Numero49") + dsEx.Tables("detalle").DefaultView(x)("Numero50") + dsEx.Tables("detalle").DefaultView(x)("Numero51") + dsEx.Tables("detalle").DefaultView(x)("Numero52") + dsEx.Tables("detalle").DefaultView(x)("Numero53") + dsEx.Tables("detalle").DefaultView(x)("Numero54") + dsEx.Tables("detalle").DefaultView(x)("Numero55") + dsEx.Tables("detalle").DefaultView(x)("Numero56") + dsEx.Tables("detalle").DefaultView(x)("Numero57") + dsEx.Tables("detalle").DefaultView(x)("Numero58") + dsEx.Tables("detalle").DefaultView(x)("Numero59") + dsEx.Tables("detalle").DefaultView(x)("Numero60") + dsEx.Tables("detalle").DefaultView(x)("Numero61")
            End If
        Next x

        ' Excel is made visible before saving so the user sees the sheet. SaveAs then writes it to
        ' the chosen path, and the Excel instance stays open.
        objHoja_Excel.Application.Visible = True

        objHoja_Excel.SaveAs(fileName)

    End Sub

    ''' <summary>
    ''' Arrow keys move between the date fields and the button: Up from Fecha1 goes to Fecha2, and
    ''' Down from either field goes to cmdMostrar.
    ''' </summary>
    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
            Case Keys.Down
                cmdMostrar.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Up returns to Fecha1, and Down goes to cmdMostrar, as from Fecha1.
    ''' </summary>
    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
            Case Keys.Down
                cmdMostrar.Focus()
        End Select
    End Sub
End Class
