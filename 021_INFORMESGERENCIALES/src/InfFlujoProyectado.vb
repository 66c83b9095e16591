' Lets the user pick a year and either open a report with twelve monthly columns in a report
' viewer or export the same kind of figures to a new Excel workbook. On load the form fills its
' captions and then restores its window state and gradient colours from ElriVo.xml beside the
' running assembly. On close it writes those settings back, so both walks must agree on the key
' names built from the form's Name. The year comes from the FECHA2 text box, or from
' MonthCalendar2, which writes only the year. cmdMostrar validates the year and binds an informe
' query result to a report chosen by RadioButton1, while cmdExportar sends the year to informe's
' Excel query and CreaObjetoExcel lays the returned Detalle rows out on a sheet.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class InfFlujoProyectado
    Inherits System.Windows.Forms.Form
    Dim Funcion As New Funcion.Funcion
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
    ''' These hold the current colour names between ColorChanged and _Closing; they stay Nothing
    ''' until a ColorChanged event has run.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
#Region "Control del Form"

    ' Backgroundcolor with LinearGradientBrush
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Refresh forces OnPaintBackground to run again at once, so the new colour shows without
        ' waiting for another repaint.
        Me.Refresh()

        ' Colour names are kept as text so they can be written to the settings file when the form
        ' closes and rebuilt with ColorDesdeNombre.
        Color1 = Me.TopLeftColor.Color.Name.ToString
        Color2 = Me.BottomRightColor.Color.Name.ToString
    End Sub

    ' Paint event to fill form's background.
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim b As Brush
        Try
            ' ForwardDiagonal blends from TopLeftColor at the top-left corner to BottomRightColor
            ' at the bottom-right. A client area of zero width or height, as when the form is
            ' minimized, makes the brush constructor throw. The empty Catch then skips painting
            ' for that pass instead of failing the paint.
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch

        Finally
            ' b is still Nothing when the constructor threw, so this check guards Dispose. A new
            ' brush is built on every paint, so each one is released here.
            If Not b Is Nothing Then
                b.Dispose()
            End If
        End Try
    End Sub

    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is sized from ClientRectangle. A resize must repaint the whole form, or
        ' areas painted at the old size would no longer match the new blend.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Each add node under configuration/Usuario is compared with three keys: the form's Name for
    ''' the window state, Name &amp; "Color1" and Name &amp; "Color2". For a form whose Name is Abc,
    ''' these are Abc, AbcColor1 and AbcColor2. Every add node must carry both key and value
    ''' attributes, because a missing one makes GetNamedItem return Nothing and the .Value access
    ''' fails.
    ''' </summary>
    Private Sub Configuraciones()
        ' The settings file ElriVo.xml is read from the folder of the running assembly. If it is
        ' missing, doc.Load throws and form loading stops.
        Dim c As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim RutaC As String = c.Location
        Dim Archivo1 As String = RutaC
        Archivo1 = System.IO.Path.GetDirectoryName(RutaC)
        Dim fic As New System.IO.FileInfo(Archivo1 & "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        ' With no resolver, external resources referenced by the file, such as a DTD, are not
        ' fetched while it loads.
        doc.XmlResolver = Nothing
        doc.Load(fic.FullName)
        ' Item returns Nothing when the configuration or Usuario element is absent, so the file
        ' must contain both or the loop throws.
        For Each N As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If (N.Name = "add") Then
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString) Then
                    ' Only the exact text "1" maximizes the form; "0", an empty value or any other
                    ' text gives Normal.
                    If (N.Attributes.GetNamedItem("value").Value = "1") Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1") Then
                    ' The stored name is turned back into a Color by ColorDesdeNombre, the reverse
                    ' of the Color.Name text kept in ColorChanged.
                    TopLeftColor.Color = ColorDesdeNombre(N.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2") Then
                    BottomRightColor.Color = ColorDesdeNombre(N.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next N

    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones over the same nodes and reads the file again at close instead of
    ''' reusing the one loaded at start. It only updates add nodes that already exist. A key missing
    ''' from the file is never created, so that setting is not kept.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim c As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim RutaC As String = c.Location
        Dim Archivo1 As String = RutaC
        Archivo1 = System.IO.Path.GetDirectoryName(RutaC)
        Dim fic As New System.IO.FileInfo(Archivo1 & "\ElriVo.xml")
        Dim doc As New System.Xml.XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(fic.FullName)
        For Each N As System.Xml.XmlNode In doc.Item("configuration").Item("Usuario")
            If (N.Name = "add") Then
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString) Then
                    ' Maximized saves "1"; both Normal and Minimized save "0", so a form closed
                    ' while minimized reopens Normal.
                    If (Me.WindowState = FormWindowState.Maximized) Then
                        N.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        N.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1") Then
                    N.Attributes.GetNamedItem("value").Value = Color1
                End If
                If (N.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2") Then
                    N.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next N
        ' The file is rewritten in place at the same path it was read from. Any save error is
        ' raised from inside the Closing handler.
        doc.Save(fic.FullName)
    End Sub

    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Asc gives the character code of the key. The Escape character is code 27, which is also
        ' the value of Keys.Escape, so the comparison matches Esc.
        Dim AccountKey As Short = Asc(e.KeyChar)
        Select Case (AccountKey)
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Resets the form to an empty year with the title option on. Validaciones then blocks both
    ''' report paths until a year is entered again.
    ''' </summary>
    Private Sub Limpiar()
        FECHA2.Text = ""
        FlatCheckBox1.Checked = True
    End Sub
    Private Sub Texto()
        Label2.Text = "Año: "
        ' Today's date is formatted as short-date text, parsed back with CDate, and only its
        ' four-digit year is kept as the field text.
        FECHA2.Text = CDate(Now.ToShortDateString).Year()
        FlatCheckBox1.Text = "Título en Todas las Páginas"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "Li&mpiar"
        Tool1.SetToolTip(Me.cmdMostrar, "Muestra el Informe en Formato de Impresion")
        Tool1.SetToolTip(Me.cmdLimpiar, "Limpia la pantalla")
        ' Salir is attached here instead of through Handles. Texto runs only from _Load, so the
        ' handler is added once per form instance.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Order matters. Texto writes the current year into FECHA2 and Limpiar then clears it, so the
    ''' field starts empty. Configuraciones runs after both, so the saved window state and colours
    ''' take effect last.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Texto()
        Limpiar()
        AsignarEventos(Me)
        Configuraciones()
        FECHA2.Focus()
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            infFlujoCajaProyectado()
        End If
    End Sub
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    Public Function Validaciones() As Boolean
        ' The empty check looks at the raw text, and the length check looks at the trimmed text.
        ' Three spaces pass the first test but trim to length 0 and get the second message. Only
        ' length is checked, so any text of four or more non-blank characters, such as "12345", is
        ' accepted.
        If FECHA2.Text = "" Then
            Mensaje("Ingrese un año")
            Return False
        ElseIf Me.FECHA2.Text.Trim.Length < 4 Then
            Mensaje("Ingrese un año valido")
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub infFlujoCajaProyectado()
        ' Flag is 1 when the page-title box is checked and 0 otherwise. It goes as the third
        ' argument to whichever query runs below.
        Dim Flag As Byte
        If (FlatCheckBox1.Checked) Then
            Flag = 1
        Else
            Flag = 0
        End If

        ' Each click builds a new viewer window, so several reports can be open at the same time.
        Ver = New VerInformes
        Try
            ' The report class and its query are switched as a pair, the detail pair when
            ' RadioButton1 is checked and the summary pair otherwise. Each data source must match
            ' the fields its report expects.
            If RadioButton1.Checked Then
                reporte = New Reportes.InfFlujoProyectado1
                reporte.SetDataSource(informe.InfFlujoProyectado(FECHA2.Text, EmpCodigo, Flag))
            Else
                reporte = New Reportes.InfFlujoProyectadoResumen
                reporte.SetDataSource(informe.InfFlujoProyectadoResumen(FECHA2.Text, EmpCodigo, Flag))
            End If

            ' The group tree panel is hidden, and the viewer opens non-modal and maximized.
            Ver.MyCrystalReportViewer1.DisplayGroupTree = False
            Ver.MyCrystalReportViewer1.ReportSource = reporte
            Ver.WindowState = FormWindowState.Maximized
            Ver.Show()
        Catch ex As Exception
            ' Any failure in the query, the report binding or the viewer setup ends here with a
            ' generic message. The exception itself is discarded, and the viewer already created
            ' is not shown.
            Mensaje("Ha ocurrido un error")
        End Try
    End Sub
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

        ' The calendar is shown only on demand. DateSelected, Enter or loss of focus hide it
        ' again.
        MonthCalendar2.Visible = True
        MonthCalendar2.Focus()
    End Sub

    Private Sub MonthCalendar2_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected

        Dim fecha As Object
        ' Only the year of the clicked day is kept, so every day in the same year yields the same
        ' text.
        fecha = MonthCalendar2.SelectionStart.Year()
        FECHA2.Text = fecha
        MonthCalendar2.Visible = False

        ' Focus moves to cmdMostrar, so the next Enter clicks the button and runs the report.
        cmdMostrar.Focus()
    End Sub

#End Region


    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim AccountKey As Short
        AccountKey = Asc(e.KeyChar)
        Select Case (AccountKey)
            ' Enter closes the calendar without changing FECHA2; only DateSelected writes the
            ' year.
            Case Keys.Enter
                MonthCalendar2.Visible = False
                FECHA2.Focus()
        End Select
    End Sub


    Private Sub MonthCalendar2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar2.LostFocus
        ' Hiding on focus loss keeps the calendar from staying over the form after the user clicks
        ' elsewhere.
        MonthCalendar2.Visible = False

    End Sub
    Private Sub FECHA2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FECHA2.KeyPress
        Dim AccountKey As Short
        AccountKey = Asc(e.KeyChar)
        Select Case (AccountKey)
            Case Keys.Enter
                ' Enter here only moves focus. A second Enter, now on the focused button, triggers
                ' its Click.
                cmdMostrar.Focus()
        End Select
    End Sub

    Private Sub cmdExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportar.Click
        Try
            ' Errors from InformeExcel surface here with their own message, including those
            ' rethrown by CreaObjetoExcel or raised when Excel cannot be started.
            InformeExcel()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub InformeExcel()
        Dim dates As String
        dates = Me.FECHA2.Text

        Dim NombreArchivo As String = ""

        ' A cancelled dialog leaves NombreArchivo empty, which the next check turns into a message
        ' and an early exit.
        If dlExportar.ShowDialog() = DialogResult.OK Then
            NombreArchivo = dlExportar.FileName

        End If
        If NombreArchivo = "" Then
            Mensaje("No ha Seleccionado directorio para exportar")
            Exit Sub
        End If

        Dim ds As New DataSet
        ' Unlike cmdMostrar, this path does not run Validaciones. The year text goes to the query
        ' as typed, and the flag is fixed at 1.
        ds = informe.InfFlujoProyectadoExcel(Me.FECHA2.Text, EmpCodigo, 1)
        CreaObjetoExcel(ds, NombreArchivo)

    End Sub
    ''' <summary>
    ''' Lays out the Detalle rows in sorted order as groups. A row with Campo7 = 1 opens a group and
    ''' stores a pending line, which is written just before the next row that has another Campo7
    ''' value. After the last row, the method adds a final line, an opening-balance row at sheet row
    ''' 2 and a closing-balance row.
    ''' </summary>
    Public Sub CreaObjetoExcel(ByVal dsEx As DataSet, ByVal fileName As String)
        Dim tablaAux As New DataTable
        ' resto is 1 while a group's pending line, held in Nombre and NumMes1 to NumMes12, is
        ' still waiting to be written. It is 0 once that line is on the sheet.
        Dim resto As Integer = 0

        ' All thirteen names take the Decimal type, so the Numero columns copied into them must
        ' not be null or the assignment throws.
        Dim NumMes, NumMes1, NumMes2, NumMes3, NumMes4, NumMes5, NumMes6, NumMes7, NumMes8, NumMes9, NumMes10, NumMes11, NumMes12 As Decimal
        Dim Nombre As String
        Dim x As Decimal
        Dim rIndex As Long
        Dim hoja As Excel.Workbook
        Dim NroFila As Long
        Dim hoja_trabajo As Excel.Worksheet
        Dim aplicacion As Excel.Application

        ' Excel is started before the Try. If CreateObject fails there is nothing to quit, and the
        ' error goes straight to the caller.
        aplicacion = CreateObject("Excel.Application")
        Try
        hoja = aplicacion.Workbooks.Add()
        hoja_trabajo = hoja.Worksheets.Item(1)

        rIndex = 0
        NroFila = 1

        ' The layout depends on this order, because each Campo7 = 1 row must sort ahead of the
        ' rows of its group. Table lookups by name ignore case here, so "Detalle" and "detalle"
        ' reach the same table as long as no two tables differ only by case.
        dsEx.Tables("Detalle").DefaultView.Sort = "Campo5"

        ' x is the index of the last sorted row. With an empty table x is -1, the loop never runs,
        ' and the saved sheet is blank without even headers.
        x = dsEx.Tables("Detalle").DefaultView.Count - 1

        For rIndex = 0 To dsEx.Tables("Detalle").DefaultView.Count - 1
            NroFila = NroFila + 1
            ' The month headers in row 1 are rewritten on every pass with the same values.
            hoja_trabajo.Cells(1, 1) = " "
            hoja_trabajo.Cells(1, 2) = "ENERO"
            hoja_trabajo.Cells(1, 3) = "FEBRERO"
            hoja_trabajo.Cells(1, 4) = "MARZO"
            hoja_trabajo.Cells(1, 5) = "ABRIL"
            hoja_trabajo.Cells(1, 6) = "MAYO"
            hoja_trabajo.Cells(1, 7) = "JUNIO"
            hoja_trabajo.Cells(1, 8) = "JULIO"
            hoja_trabajo.Cells(1, 9) = "AGOSTO"
            hoja_trabajo.Cells(1, 10) = "SEPTIEMBRE"
            hoja_trabajo.Cells(1, 11) = "OCTUBRE"
            hoja_trabajo.Cells(1, 12) = "NOVIEMBRE"
            hoja_trabajo.Cells(1, 13) = "DICIEMBRE"

            ' Trace for sorted rows A(Campo7=1), B(0), C(1), D(0). A goes to row 3, because the
            ' extra step below is taken when resto is 0. B flushes A's pending line at row 4 and
            ' is written at row 6. C goes to row 8, D flushes C's line at row 9 and D lands at row
            ' 11, and the final line goes at row 12 with the closing row at 13.
            If dsEx.Tables("detalle").DefaultView(rIndex).Item("Campo7") = 1 Then
                ' When the first sorted row opens a group, this extra step moves it to row 3. That
                ' keeps row 2 free for SALDO INICIAL; a first row with another Campo7 value would
                ' be written on row 2 and later overwritten there.
                If resto = 0 Then NroFila = NroFila + 1
                hoja_trabajo.Cells(NroFila, 1) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Campo6")
                hoja_trabajo.Cells(NroFila, 2) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero1")
                hoja_trabajo.Cells(NroFila, 3) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero2")
                hoja_trabajo.Cells(NroFila, 4) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero3")
                hoja_trabajo.Cells(NroFila, 5) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero4")
                hoja_trabajo.Cells(NroFila, 6) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero5")
                hoja_trabajo.Cells(NroFila, 7) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero6")
                hoja_trabajo.Cells(NroFila, 8) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero7")
                hoja_trabajo.Cells(NroFila, 9) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero8")
                hoja_trabajo.Cells(NroFila, 10) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero9")
                hoja_trabajo.Cells(NroFila, 11) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero10")
                hoja_trabajo.Cells(NroFila, 12) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero11")
                hoja_trabajo.Cells(NroFila, 13) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero12")

                resto = 1

                ' The pending line takes its label from Campo8 and its twelve values from the odd
                ' columns Numero25 through Numero47 of the group's opening row.
                Nombre = dsEx.Tables("detalle").DefaultView(rIndex).Item("Campo8")

                NumMes1 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero25")
                NumMes2 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero27")
                NumMes3 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero29")
                NumMes4 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero31")
                NumMes5 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero33")
                NumMes6 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero35")
                NumMes7 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero37")
                NumMes8 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero39")
                NumMes9 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero41")
                NumMes10 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero43")
                NumMes11 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero45")
                NumMes12 = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero47")

            Else
                ' The pending line goes on the current row. Adding 2 then leaves one blank row
                ' before this row's own figures.
                If resto = 1 Then

                    hoja_trabajo.Cells(NroFila, 1) = Nombre
                    hoja_trabajo.Cells(NroFila, 2) = NumMes1
                    hoja_trabajo.Cells(NroFila, 3) = NumMes2
                    hoja_trabajo.Cells(NroFila, 4) = NumMes3
                    hoja_trabajo.Cells(NroFila, 5) = NumMes4
                    hoja_trabajo.Cells(NroFila, 6) = NumMes5
                    hoja_trabajo.Cells(NroFila, 7) = NumMes6
                    hoja_trabajo.Cells(NroFila, 8) = NumMes7
                    hoja_trabajo.Cells(NroFila, 9) = NumMes8
                    hoja_trabajo.Cells(NroFila, 10) = NumMes9
                    hoja_trabajo.Cells(NroFila, 11) = NumMes10
                    hoja_trabajo.Cells(NroFila, 12) = NumMes11
                    hoja_trabajo.Cells(NroFila, 13) = NumMes12
                    resto = 0
                    NroFila = NroFila + 2

                End If

                ' Nombre is updated on every row, so after the loop it holds the last row's Campo8
                ' for the final line.
                Nombre = dsEx.Tables("detalle").DefaultView(rIndex).Item("Campo8")

                hoja_trabajo.Cells(NroFila, 1) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Campo6")
                hoja_trabajo.Cells(NroFila, 2) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero1")
                hoja_trabajo.Cells(NroFila, 3) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero2")
                hoja_trabajo.Cells(NroFila, 4) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero3")
                hoja_trabajo.Cells(NroFila, 5) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero4")
                hoja_trabajo.Cells(NroFila, 6) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero5")
                hoja_trabajo.Cells(NroFila, 7) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero6")
                hoja_trabajo.Cells(NroFila, 8) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero7")
                hoja_trabajo.Cells(NroFila, 9) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero8")
                hoja_trabajo.Cells(NroFila, 10) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero9")
                hoja_trabajo.Cells(NroFila, 11) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero10")
                hoja_trabajo.Cells(NroFila, 12) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero11")
                hoja_trabajo.Cells(NroFila, 13) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero12")
            End If

            ' These steps run once, on the last sorted row. The final line takes the even columns
            ' Numero26 through Numero48 from that row.
            If rIndex = x Then
                NroFila = NroFila + 1
                hoja_trabajo.Cells(NroFila, 1) = Nombre
                hoja_trabajo.Cells(NroFila, 2) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero26")
                hoja_trabajo.Cells(NroFila, 3) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero28")
                hoja_trabajo.Cells(NroFila, 4) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero30")
                hoja_trabajo.Cells(NroFila, 5) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero32")
                hoja_trabajo.Cells(NroFila, 6) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero34")
                hoja_trabajo.Cells(NroFila, 7) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero36")
                hoja_trabajo.Cells(NroFila, 8) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero38")
                hoja_trabajo.Cells(NroFila, 9) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero40")
                hoja_trabajo.Cells(NroFila, 10) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero42")
                hoja_trabajo.Cells(NroFila, 11) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero44")
                hoja_trabajo.Cells(NroFila, 12) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero46")
                hoja_trabajo.Cells(NroFila, 13) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero48")
                '****
                hoja_trabajo.Cells(2, 1) = "SALDO INICIAL"
                ' Column c of SALDO INICIAL is the running sum of Numero49 through Numero(47+c).
                ' For example, with Numero49=100, Numero50=20 and Numero51=-5, columns 2, 3 and 4
                ' get 100, 120 and 115.
                hoja_trabajo.Cells(2, 2) = dsEx.Tables("detalle").DefaultView(rIndex).Item("Numero49")
                hoja_trabajo.Cells(2, 3) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")

                hoja_trabajo.Cells(2, 4) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 5) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 6) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 7) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 8) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 9) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 10) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 11) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 12) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero59") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")
                hoja_trabajo.Cells(2, 13) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero60") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero59") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero49")


                ' The closing row goes just below the final line.
                NroFila = NroFila + 1

                hoja_trabajo.Cells(NroFila, 1) = "SALDO DEL MES"
                ' Column c here sums Numero49 through Numero(48+c), so each month's closing value
                ' equals the next month's SALDO INICIAL. With the numbers above, columns 2 and 3
                ' get 120 and 115, and December adds Numero61.
                hoja_trabajo.Cells(NroFila, 2) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50")
                hoja_trabajo.Cells(NroFila, 3) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51")
                hoja_trabajo.Cells(NroFila, 4) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52")
                hoja_trabajo.Cells(NroFila, 5) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53")
                hoja_trabajo.Cells(NroFila, 6) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54")
                hoja_trabajo.Cells(NroFila, 7) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55")
                hoja_trabajo.Cells(NroFila, 8) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56")
                hoja_trabajo.Cells(NroFila, 9) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57")
                hoja_trabajo.Cells(NroFila, 10) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58")
                hoja_trabajo.Cells(NroFila, 11) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero59")
                hoja_trabajo.Cells(NroFila, 12) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero59") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero60")
                hoja_trabajo.Cells(NroFila, 13) = dsEx.Tables("detalle").DefaultView(rIndex)("Numero49") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero50") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero51") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero52") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero53") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero54") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero55") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero56") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero57") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero58") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero59") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero60") + dsEx.Tables("detalle").DefaultView(rIndex)("Numero61")

            End If

        Next
        Catch
            ' DisplayAlerts is turned off so Quit does not prompt to save the unsaved workbook.
            ' Throw passes the original exception on to cmdExportar_Click.
            aplicacion.DisplayAlerts = False
            aplicacion.Quit()
            Throw
        End Try

        ' Excel is left running and visible for the user. SaveAs on the worksheet saves its whole
        ' workbook under fileName. It runs outside the Try, so a failed save leaves Excel open and
        ' the error propagates.
        aplicacion.Visible = True
        hoja_trabajo.SaveAs(fileName)
    End Sub

End Class
