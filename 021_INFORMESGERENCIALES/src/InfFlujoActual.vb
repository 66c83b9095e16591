' Lets the user pick a year, then either opens a report for that year in a viewer window or
' exports the same data to an Excel workbook with one column per month. On load, Texto sets the
' captions and Limpiar clears the inputs; then window state and gradient colours are read from
' ElriVo.xml. On close they are written back. Color1 and Color2 carry the colours picked during
' the session from ColorChanged to _Closing. The year typed in FECHA2, or taken from the calendar
' popup, goes through Validaciones into infFlujoCajaActual, or straight into InformeExcel and
' CreaObjetoExcel when exporting.
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Public Class InfFlujoActual

    ''' <summary>
    ''' InitializeComponent has to run before any handler touches the designer controls, because
    ''' Load, Resize and painting all read them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()


    End Sub

    Private Funcion As New Funcion.Funcion
    Private FlujoCaja As New SentTipoFlujoCaja.TipoFlujoCaja
    Private aExel As New SentTipoFlujoCaja.EportarExel
    Private i As Integer
    Private condicion As String
    Private orden As String
    Private canDecimales As Integer
    Private tipo As Integer
    ''' <summary>
    ''' Color1 and Color2 are only assigned in ColorChanged, and _Closing copies whatever they hold
    ''' into the Color1 and Color2 entries of ElriVo.xml.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
    ''' <summary>
    ''' Refresh repaints the gradient with the new colours. The colour names are then kept for
    ''' saving: Color.Name gives a known colour's name, or the ARGB hex text for a custom colour.
    ''' That stored text is what Configuraciones later hands to ColorDesdeNombre.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Refresh()
        Me.Color1 = Me.TopLeftColor.Color.Name.ToString
        Me.Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub
    ''' <summary>
    ''' Replaces the default background with a diagonal gradient from TopLeftColor in the top-left
    ''' corner to BottomRightColor in the bottom-right corner, covering the whole client area. The
    ''' empty Catch keeps a brush failure out of painting, for example when LinearGradientBrush
    ''' rejects a client rectangle with zero width or height.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            b = New Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, ClientRectangle)
        Catch
        Finally
            ' If the brush constructor threw, b was never assigned, so it is only disposed when it
            ' exists.
            If b IsNot Nothing Then b.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' The gradient is stretched over the whole ClientRectangle, so a resize changes every pixel. A
    ''' full Refresh repaints the form rather than only the newly exposed strip.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub
    ''' <summary>
    ''' Restores window state and gradient colours from ElriVo.xml next to the executing assembly,
    ''' matching add entries under configuration/Usuario by this form's Name. A missing file,
    ''' section or key attribute throws out of the Load handler.
    ''' </summary>
    Private Sub Configuraciones()
        ' The XML file is found next to the executing assembly, not in the process working
        ' directory. Launching from a shortcut with another start folder therefore still finds it.
        Dim Proceso As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim rutaAplicacion As String = Proceso.Location
        Dim directorioTrabajo As String = rutaAplicacion
        directorioTrabajo = System.IO.Path.GetDirectoryName(rutaAplicacion)
        Dim Config As System.IO.FileInfo = New System.IO.FileInfo(directorioTrabajo & "\ElriVo.xml")
        Dim xmDoc As XmlDocument = New XmlDocument
        Dim a As XmlNode
        xmDoc.Load(Config.FullName)
        ' Only the child nodes of configuration/Usuario are walked. Comments or other elements in
        ' that section are skipped by the Name = "add" test.
        For Each a In xmDoc.Item("configuration").Item("Usuario")
            If a.Name = "add" Then
                ' In this single-line form the Else belongs to the inner If. So the window state
                ' is only touched for the entry whose key equals the form's Name: value "1"
                ' maximizes, and any other value gives Normal.
                If a.Attributes.GetNamedItem("key").Value = Name.ToString Then If a.Attributes.GetNamedItem("value").Value = "1" Then WindowState = FormWindowState.Maximized Else WindowState = FormWindowState.Normal
                ' Colour keys are the form's Name plus a suffix. A form named Abc reads AbcColor1
                ' for the top-left colour and AbcColor2 for the bottom-right one.
                If a.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then TopLeftColor.Color = ColorDesdeNombre(a.Attributes.GetNamedItem("value").Value.ToString)
                If a.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then BottomRightColor.Color = ColorDesdeNombre(a.Attributes.GetNamedItem("value").Value.ToString)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same file location and traversal as Configuraciones, but writes values back into
    ''' existing add entries. A key that is not already in the file is never created, so settings
    ''' only persist for forms that already have entries.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim Proceso As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim rutaAplicacion As String = Proceso.Location
        Dim directorioTrabajo As String = rutaAplicacion
        directorioTrabajo = System.IO.Path.GetDirectoryName(rutaAplicacion)
        Dim Config As System.IO.FileInfo = New System.IO.FileInfo(directorioTrabajo & "\ElriVo.xml")
        Dim xmDoc As XmlDocument = New XmlDocument
        Dim a As XmlNode
        xmDoc.Load(Config.FullName)
        For Each a In xmDoc.Item("configuration").Item("Usuario")
            If a.Name = "add" Then
                ' Only Maximized is stored as "1". Normal and Minimized both store "0", so a form
                ' closed while minimized reopens Normal.
                If a.Attributes.GetNamedItem("key").Value = Name.ToString Then If WindowState = FormWindowState.Maximized Then a.Attributes.GetNamedItem("value").Value = "1" Else a.Attributes.GetNamedItem("value").Value = "0"
                If a.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then a.Attributes.GetNamedItem("value").Value = Color1
                If a.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then a.Attributes.GetNamedItem("value").Value = Color2
            End If
        Next
        ' The whole document is saved over the file on every close, even when nothing changed.
        xmDoc.Save(Config.FullName)
    End Sub
    ''' <summary>
    ''' Closes the form on Esc (character 27). It is attached to the form's KeyPress event in Texto
    ''' rather than through Handles.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim key As Short = Asc(e.KeyChar)
        If key = 27 Then Me.Close()
    End Sub
    ''' <summary>
    ''' Leaves the year box empty and re-checks the title-on-every-page option. Load calls this
    ''' right after Texto, so the current year that Texto writes is blanked before the user sees it.
    ''' </summary>
    Private Sub Limpiar()
        FECHA2.Text = ""
        FlatCheckBox1.Checked = True
    End Sub
    ''' <summary>
    ''' Sets captions, tooltips and the Esc handler. The &amp; in the button captions marks the Alt
    ''' access key: M for Mostrar, m for Limpiar.
    ''' </summary>
    Private Sub Texto()
        Label2.Text = "Año: "
        ' Today's short date text is converted back to a Date only to take its Year. The integer
        ' is turned into text when it is assigned to the box, e.g. "2024".
        FECHA2.Text = CType(Now.ToShortDateString, Date).Year
        FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "Li&mpiar"
        Tool1.SetToolTip(cmdMostrar, "Muestra el Informe en Formato de Impresion")
        Tool1.SetToolTip(cmdLimpiar, "Limpia la pantalla")
        ' AddHandler adds a new subscription each time Texto runs, and Texto only runs from Load.
        AddHandler KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' The order matters: captions first, then clearing, then event wiring, then the saved
    ''' settings. The colours and window state read from ElriVo.xml therefore override the designer
    ''' defaults. A missing or malformed ElriVo.xml throws out of this handler.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
        FECHA2.Focus()
    End Sub

    ''' <summary>
    ''' The report is only built when Validaciones returns True; otherwise the user has already been
    ''' shown a message.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then infFlujoCajaActual()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Only checks presence and length, not that the text is numeric. "abcd" passes, while "   "
    ''' passes the empty test (it is untrimmed) but fails the trimmed length test with "Ingrese un
    ''' año valido". "203" also fails that second test.
    ''' </summary>
    Function Validaciones() As Boolean
        If FECHA2.Text = "" Then
            Mensaje("Ingrese un año")
            Return False
        ElseIf FECHA2.Text.Trim.Length < 4 Then
            Mensaje("Ingrese un año valido")
            Return False
        End If
        Return True

    End Function
    Private Sub infFlujoCajaActual()
        Dim TF As Byte
        ' TF turns the "title on every page" checkbox into 1 or 0 and is passed as the third
        ' argument of the data call.
        If FlatCheckBox1.Checked = True Then TF = 1 Else TF = 0
        Ver = New VerInformes
        ' RadioButton1 selects the detailed report and its data. Otherwise the summary report is
        ' loaded with the summary data, both for the same year and EmpCodigo.
        If RadioButton1.Checked = True Then
            reporte = New Reportes.InfFlujoActual2
            reporte.SetDataSource(informe.InfFlujoActual(FECHA2.Text, EmpCodigo, TF))
        Else
            reporte = New Reportes.InfFlujoActualResumen2
            reporte.SetDataSource(informe.InfFlujoActualResumen(FECHA2.Text, EmpCodigo, TF))
        End If

        ' Each click creates a new viewer window, so several reports can be open at once. Show is
        ' modeless, so this form stays usable while the report is displayed.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    ''' <summary>
    ''' Opens the calendar popup and focuses it, so the LostFocus handler can hide it once the user
    ''' clicks elsewhere.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        MonthCalendar2.Visible = True
        MonthCalendar2.Focus()
    End Sub

    ''' <summary>
    ''' Only the year of the picked date is kept: choosing any day in March 2023 writes "2023" to
    ''' the box. Focus then moves to Mostrar, ready for Enter.
    ''' </summary>
    Private Sub MonthCalendar2_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim fcierre As Object
        fcierre = MonthCalendar2.SelectionStart.Year

        FECHA2.Text = fcierre
        MonthCalendar2.Visible = False
        cmdMostrar.Focus()

    End Sub

    ''' <summary>
    ''' Enter (13) closes the calendar without changing the year box and returns focus to it.
    ''' </summary>
    Private Sub MonthCalendar2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim key As Short = Asc(e.KeyChar)
        If key = 13 Then
            MonthCalendar2.Visible = False
            FECHA2.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Dismisses the popup whenever it loses focus, including when a date was just picked and focus
    ''' moved to cmdMostrar.
    ''' </summary>
    Private Sub MonthCalendar2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar2.LostFocus
        MonthCalendar2.Visible = False
    End Sub

    ''' <summary>
    ''' Enter in the year box only moves focus to Mostrar. A second Enter then presses the button;
    ''' the report is not built directly from here.
    ''' </summary>
    Private Sub FECHA2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FECHA2.KeyPress
        Dim key As Short = Asc(e.KeyChar)
        If key = 13 Then
            cmdMostrar.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Every failure during export, including a missing Excel installation or a failed COM call or
    ''' save, ends up in this message box instead of escaping the form.
    ''' </summary>
    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Try
            InformeExcel()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The target path comes from the save dialog. Cancelling leaves fileName empty, which shows a
    ''' message and stops before any data is fetched.
    ''' </summary>
    Private Sub InformeExcel()
        Dim Dfecha As String = FECHA2.Text
        Dim fileName As String = ""
        If dlExportar.ShowDialog = DialogResult.OK Then fileName = dlExportar.FileName
        If fileName = "" Then
            Mensaje("No ha Seleccionado directorio para exportar")
            Exit Sub
        End If
        Dim DsR As New DataSet
        ' Only the detailed mode can be exported; with the summary option selected the user gets a
        ' not-available message instead.
        If RadioButton1.Checked = True Then
            ' The third argument is fixed at 1 here, whatever the title checkbox says.
            DsR = informe.InfFlujoActualExcel(FECHA2.Text, EmpCodigo, 1)
            CreaObjetoExcel(DsR, fileName)
        Else : Mensaje("Esta función aun no ha sido instalada. Disculpe las molestias")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Writes a sheet whose row 1 holds month headings in columns 2 to 13. Data rows from the
    ''' Detalle table are written in Campo5 order. When a run of rows with Campo7 = 1 is followed by
    ''' another row, a combined line is written after the run. After the last row, a closing line
    ''' plus "SALDO INICIAL" in row 2 and "SALDO DEL MES" at the bottom are added. With an empty
    ''' table the loop does nothing and an empty sheet is still saved.
    ''' </summary>
    Sub CreaObjetoExcel(ByVal dsEx As DataSet, ByVal fileName As String)


        Dim DtB As New DataTable
        Dim i As Integer = 0
        ' z is the next sheet row. It starts at 1 and is bumped at the top of each iteration, so
        ' the first data row lands on row 2, or on row 3 when it starts a Campo7 = 1 run.
        Dim z As Long = 1
        Dim Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre As Decimal
        Dim Cuenta As String
        Dim xlsRow As Decimal
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
        ' CreateObject starts Excel through COM late binding, so Excel must be installed on the
        ' machine. Workbooks.Add gives a new workbook whose first sheet receives all output.
        xlApp = CreateObject("Excel.Application")
        xlWorkBook = xlApp.Workbooks.Add
        xlWorkSheet = xlWorkBook.Worksheets(1)
        Dim cont As Long = 0

        ' "Detalle" and "detalle" resolve to the same table because DataSet table lookup ignores
        ' case when only one table matches. All reads below go through DefaultView, so they all
        ' see this Campo5 ordering.
        dsEx.Tables("Detalle").DefaultView.Sort = "Campo5"
        ' xlsRow is the index of the last view row and is used to recognise the final iteration.
        ' The closing rows depend on that value, so they are emitted exactly once.
        xlsRow = dsEx.Tables("Detalle").DefaultView.Count - 1
        For cont = 0 To dsEx.Tables("Detalle").DefaultView.Count - 1

            z += 1
            ' The heading row is rewritten on every iteration with the same text, so the result
            ' equals writing it once.
            xlWorkSheet.Cells(1, 1) = " "
            xlWorkSheet.Cells(1, 2) = "ENERO"
            xlWorkSheet.Cells(1, 3) = "FEBRERO"
            xlWorkSheet.Cells(1, 4) = "MARZO"
            xlWorkSheet.Cells(1, 5) = "ABRIL"
            xlWorkSheet.Cells(1, 6) = "MAYO"
            xlWorkSheet.Cells(1, 7) = "JUNIO"
            xlWorkSheet.Cells(1, 8) = "JULIO"
            xlWorkSheet.Cells(1, 9) = "AGOSTO"
            xlWorkSheet.Cells(1, 10) = "SEPTIEMBRE"
            xlWorkSheet.Cells(1, 11) = "OCTUBRE"
            xlWorkSheet.Cells(1, 12) = "NOVIEMBRE"
            xlWorkSheet.Cells(1, 13) = "DICIEMBRE"

            ' Rows with Campo7 = 1 form a run. The first row of a run skips one extra sheet row,
            ' leaving a gap; i = 1 marks that a run is open.
            If dsEx.Tables("detalle").DefaultView.Item(cont).Item("Campo7") = 1 Then
                If i = 0 Then z = z + 1
                xlWorkSheet.Cells(z, 1) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Campo6")
                xlWorkSheet.Cells(z, 2) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero1")
                xlWorkSheet.Cells(z, 3) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero2")
                xlWorkSheet.Cells(z, 4) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero3")
                xlWorkSheet.Cells(z, 5) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero4")
                xlWorkSheet.Cells(z, 6) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero5")
                xlWorkSheet.Cells(z, 7) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero6")
                xlWorkSheet.Cells(z, 8) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero7")
                xlWorkSheet.Cells(z, 9) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero8")
                xlWorkSheet.Cells(z, 10) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero9")
                xlWorkSheet.Cells(z, 11) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero10")
                xlWorkSheet.Cells(z, 12) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero11")
                xlWorkSheet.Cells(z, 13) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero12")
                i = 1
                ' Each row of the run overwrites Cuenta and the twelve month variables from the
                ' odd columns Numero25 to Numero47. Only the last row of the run feeds the
                ' combined line written when the run ends.
                Cuenta = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Campo8")
                Enero = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero25")
                Febrero = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero27")
                Marzo = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero29")
                Abril = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero31")
                Mayo = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero33")
                Junio = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero35")
                Julio = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero37")
                Agosto = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero39")
                Septiembre = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero41")
                Octubre = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero43")
                Noviembre = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero45")
                Diciembre = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero47")
            Else
                ' A run just ended. The combined line uses the last run row's label and odd
                ' columns, plus this row's Numero49 to Numero60. For example, Enero 500 plus
                ' Numero49 = 200 shows 700 in column 2. It then skips two rows, leaving one blank
                ' row before this row's own data.
                If i = 1 Then
                    xlWorkSheet.Cells(z, 1) = Cuenta
                    xlWorkSheet.Cells(z, 2) = Enero + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                    xlWorkSheet.Cells(z, 3) = Febrero + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50")
                    xlWorkSheet.Cells(z, 4) = Marzo + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51")
                    xlWorkSheet.Cells(z, 5) = Abril + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52")
                    xlWorkSheet.Cells(z, 6) = Mayo + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53")
                    xlWorkSheet.Cells(z, 7) = Junio + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54")
                    xlWorkSheet.Cells(z, 8) = Julio + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55")
                    xlWorkSheet.Cells(z, 9) = Agosto + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56")
                    xlWorkSheet.Cells(z, 10) = Septiembre + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57")
                    xlWorkSheet.Cells(z, 11) = Octubre + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58")
                    xlWorkSheet.Cells(z, 12) = Noviembre + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59")
                    xlWorkSheet.Cells(z, 13) = Diciembre + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero60")
                    i = 0
                    z = z + 2
                End If
                ' In both branches Cuenta ends up holding the current row's Campo8. The closing
                ' line below therefore always uses the label of the last row in the view.
                Cuenta = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Campo8")
                xlWorkSheet.Cells(z, 1) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Campo6")
                xlWorkSheet.Cells(z, 2) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero1")
                xlWorkSheet.Cells(z, 3) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero2")
                xlWorkSheet.Cells(z, 4) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero3")
                xlWorkSheet.Cells(z, 5) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero4")
                xlWorkSheet.Cells(z, 6) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero5")
                xlWorkSheet.Cells(z, 7) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero6")
                xlWorkSheet.Cells(z, 8) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero7")
                xlWorkSheet.Cells(z, 9) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero8")
                xlWorkSheet.Cells(z, 10) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero9")
                xlWorkSheet.Cells(z, 11) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero10")
                xlWorkSheet.Cells(z, 12) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero11")
                xlWorkSheet.Cells(z, 13) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero12")
            End If
            ' Runs once, on the last row, and reads all of its closing values from that same last
            ' row.
            If cont = xlsRow Then
                z = z + 1
                ' The closing line takes the even columns Numero26 to Numero48 of the last row as
                ' its monthly values.
                xlWorkSheet.Cells(z, 1) = Cuenta
                xlWorkSheet.Cells(z, 2) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero26")
                xlWorkSheet.Cells(z, 3) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero28")
                xlWorkSheet.Cells(z, 4) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero30")
                xlWorkSheet.Cells(z, 5) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero32")
                xlWorkSheet.Cells(z, 6) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero34")
                xlWorkSheet.Cells(z, 7) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero36")
                xlWorkSheet.Cells(z, 8) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero38")
                xlWorkSheet.Cells(z, 9) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero40")
                xlWorkSheet.Cells(z, 10) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero42")
                xlWorkSheet.Cells(z, 11) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero44")
                xlWorkSheet.Cells(z, 12) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero46")
                xlWorkSheet.Cells(z, 13) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero48")

                ' Row 2 is filled last, overwriting anything written there earlier. Each month is
                ' a running total of Numero49 onward. With Numero49 = 100, Numero50 = 20 and
                ' Numero51 = -5, January shows 100, February 120 and March 115.
                xlWorkSheet.Cells(2, 1) = "SALDO INICIAL"
                xlWorkSheet.Cells(2, 2) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 3) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 4) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 5) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 6) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 7) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 8) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 9) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 10) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 11) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 12) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                xlWorkSheet.Cells(2, 13) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero60") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49")
                z = z + 1

                ' Each month here equals the same month in SALDO INICIAL plus the next Numero
                ' column. With the numbers above, January shows 120 and February 115, and December
                ' reaches Numero61.
                xlWorkSheet.Cells(z, 1) = "SALDO DEL MES"
                xlWorkSheet.Cells(z, 2) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50")
                xlWorkSheet.Cells(z, 3) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51")
                xlWorkSheet.Cells(z, 4) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52")
                xlWorkSheet.Cells(z, 5) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53")
                xlWorkSheet.Cells(z, 6) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54")
                xlWorkSheet.Cells(z, 7) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55")
                xlWorkSheet.Cells(z, 8) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56")
                xlWorkSheet.Cells(z, 9) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57")
                xlWorkSheet.Cells(z, 10) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58")
                xlWorkSheet.Cells(z, 11) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59")
                xlWorkSheet.Cells(z, 12) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero60")
                xlWorkSheet.Cells(z, 13) = dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero49") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero50") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero51") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero52") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero53") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero54") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero55") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero56") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero57") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero58") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero59") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero60") + dsEx.Tables("detalle").DefaultView.Item(cont).Item("Numero61")
            End If
        Next

        ' Excel is made visible before saving, so the user sees the sheet even if SaveAs fails.
        ' SaveAs writes the whole workbook to the chosen path, and the workbook stays open in that
        ' Excel window afterwards.
        xlWorkSheet.Application.Visible = True
        xlWorkSheet.SaveAs(fileName)
    End Sub

End Class
