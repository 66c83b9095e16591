''' <summary>
''' Lets the user choose a month and year, then builds and shows one cash-flow report for each
''' checked category, each in its own maximized viewer window. Month and year come from TextBox2 and
''' TextBox3, typed directly or picked from the two calendars. The KeyPress and Validated handlers
''' keep those boxes numeric and in range, and Label3 shows the month name. When the user presses
''' the button, Mostrar runs Validaciones, then ArmarCondicion, which stores the month's date filter
''' in condiciones and shares it with every report query. After the reports it calls ProcesarSaldos
''' for the chosen year, and while the form is disabled for this work, Escape does not close it.
''' </summary>
Public Class InformeDetalladoFujoCaja
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' SQL fragment that limits FECHA to the chosen month. ArmarCondicion rebuilds it at the start
    ''' of each Mostrar run, and every report data query receives it.
    ''' </summary>
    Dim condiciones As String
    ''' <summary>
    ''' Used once per Mostrar run, for ProcesarSaldos, after all selected reports have been opened.
    ''' </summary>
    Dim funcionFlujo As New SentTipoFlujoCaja.TipoFlujoCaja
#Region "Mostrar"
    ''' <summary>
    ''' Runs the whole generation. It writes a progress log to TextBox1, opens one viewer per
    ''' checked category in checkbox order 1 to 5, then processes balances.
    ''' </summary>
    Private Sub Mostrar()
        ' Disabling the form blocks more button clicks during the run, and Salir checks Enabled so
        ' Escape cannot close the form. The early-exit path below and the last line re-enable it.
        Me.Enabled = False

        If Validaciones() Then

            Dim valor As Integer
            Dim infDetalle As Integer


            ' Must run before any report is built, so that condiciones matches the month and year
            ' now in the boxes rather than those of an earlier run.
            Call ArmarCondicion()
            TextBox1.Focus()
            TextBox1.ForeColor = Color.Black

            ' Each append raises TextChanged, whose handler moves the caret to the end and
            ' scrolls, so the newest log line stays visible.
            TextBox1.Text = TextBox1.Text & vbCrLf
            TextBox1.Text = TextBox1.Text & vbCrLf


            TextBox1.Text = TextBox1.Text & "Inicio de actualización..."
            TextBox1.Text = TextBox1.Text & vbCrLf
            ' Label3 holds the month name, not its number, so month 3 of 2020 logs as "Desde Fecha
            ' 01/Marzo/2020".
            TextBox1.Text = TextBox1.Text & "Desde Fecha 01/" & Label3.Text & "/" & TextBox3.Text
            TextBox1.Text = TextBox1.Text & vbCrLf
            ' DaysInMonth takes the year first, then the month. Both strings convert implicitly
            ' and Validaciones has made sure they are not empty. For month 2 and year 2020 this
            ' gives 29, so the line reads "Hasta Fecha 29/Febrero/2020".
            TextBox1.Text = TextBox1.Text & "Hasta Fecha " & DateTime.DaysInMonth(TextBox3.Text, TextBox2.Text) & "/" & Label3.Text & "/" & TextBox3.Text

            TextBox1.Text = TextBox1.Text & vbCrLf
            TextBox1.Text = TextBox1.Text & vbCrLf

            ' The five checkbox blocks are independent Ifs, so checking several opens several
            ' viewer windows in one run. Validaciones guarantees at least one is checked.
            If FlatCheckBox1.Checked Then
                ' The DESTIPOFLUJO text filter picks the flow type for this category. The result,
                ' infDetalle, is the code that is then passed to the report query.
                infDetalle = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%ENTRADAS NORMALES%' AND ''", "", EmpCodigo)
                valor = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", infDetalle, EmpCodigo)

                Dim nFunciones As New Funcion.Sistema
                Dim nSentenciasVentas As New SentInformes.Informes
                Dim nConsulta As New VerInformes

                ' Finds the folder holding DsInforme.xsd. If the application path ends in "bin",
                ' the last four characters ("\bin") are cut off, so "C:\App\bin" becomes "C:\App"
                ' and then "C:\App\DsInforme.xsd".
                Dim _PathDsPrirabex = nFunciones.AppPath(False)

                Dim BqDs As String
                ' The Try has a Finally but no Catch. If the path is shorter than three
                ' characters, Substring throws and the exception leaves Mostrar without
                ' re-enabling the form.
                Try
                    BqDs = _PathDsPrirabex.Substring(_PathDsPrirabex.Length - 3, 3)
                    If BqDs = "bin" Then
                        _PathDsPrirabex = _PathDsPrirabex.Substring(0, _PathDsPrirabex.Length - 4)
                    End If
                Finally
                End Try

                _PathDsPrirabex = _PathDsPrirabex & "\DsInforme.xsd"

                'Pasamos la Ubicacion del Archivo o Dataset Por Parametro.
                Dim frm As New VerInformes
                ' The report class chosen here decides the layout. The matching query on the next
                ' numbered line supplies its data.
                reporte = New Reportes.InfFlujoEntradasNormales
                '--<< Añadido >>--
                frm.MyCrystalReportViewer1.DisplayGroupTree = frm.MyCrystalReportViewer1.DisplayGroupTree

                ' Arguments are the schema path, the month filter, company and user codes, the
                ' flow-type code, and month and year. Val turns the last two into numbers, so " 3"
                ' gives 3.
                reporte.SetDataSource(nSentenciasVentas.InformeEntradasNormalesconVentasCobranza(_PathDsPrirabex, condiciones, EmpCodigo, UsuCodigo, infDetalle, Val(TextBox2.Text), Val(TextBox3.Text)))

                frm.MyCrystalReportViewer1.ReportSource = reporte
                frm.WindowState = FormWindowState.Maximized
                ' Show is not modal, so the method goes straight on to the next checked category
                ' while this viewer stays open.
                frm.Show()

            End If

            If FlatCheckBox2.Checked Then
                ' Same steps as the first block. Only the DESTIPOFLUJO filter text, the report
                ' class and the query method change.
                infDetalle = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%ENTRADAS EXCEPCIONALES%' AND ''", "", EmpCodigo)
                valor = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", infDetalle, EmpCodigo)

                '******************************************

                Dim nFunciones As New Funcion.Sistema
                Dim nSentenciasVentas As New SentInformes.Informes
                Dim nConsulta As New VerInformes

                Dim _PathDsPrirabex = nFunciones.AppPath(False)

                Dim BqDs As String
                Try
                    BqDs = _PathDsPrirabex.Substring(_PathDsPrirabex.Length - 3, 3)
                    If BqDs = "bin" Then
                        _PathDsPrirabex = _PathDsPrirabex.Substring(0, _PathDsPrirabex.Length - 4)
                    End If
                Finally
                End Try

                _PathDsPrirabex = _PathDsPrirabex & "\DsInforme.xsd"

                'Pasamos la Ubicacion del Archivo o Dataset Por Parametro.
                Dim frm As New VerInformes
                ' Exceptional-inflows layout, filled by InformeEntradasExcepcionales below.
                reporte = New Reportes.InfFlujoEntradasExcepcionales
                '--<< Añadido >>--
                frm.MyCrystalReportViewer1.DisplayGroupTree = frm.MyCrystalReportViewer1.DisplayGroupTree

                reporte.SetDataSource(nSentenciasVentas.InformeEntradasExcepcionales(_PathDsPrirabex, condiciones, EmpCodigo, UsuCodigo, infDetalle, Val(TextBox2.Text), Val(TextBox3.Text)))

                frm.MyCrystalReportViewer1.ReportSource = reporte
                frm.WindowState = FormWindowState.Maximized
                frm.Show()


            End If

            If FlatCheckBox3.Checked Then
                ' Third category. The filter text selects the normal-outflows flow type.
                infDetalle = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%SALIDAS NORMALES%' AND ''", "", EmpCodigo)
                valor = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", infDetalle, EmpCodigo)

                '******************************************

                Dim nFunciones As New Funcion.Sistema
                Dim nSentenciasVentas As New SentInformes.Informes
                Dim nConsulta As New VerInformes

                Dim _PathDsPrirabex = nFunciones.AppPath(False)

                Dim BqDs As String
                Try
                    BqDs = _PathDsPrirabex.Substring(_PathDsPrirabex.Length - 3, 3)
                    If BqDs = "bin" Then
                        _PathDsPrirabex = _PathDsPrirabex.Substring(0, _PathDsPrirabex.Length - 4)
                    End If
                Finally
                End Try

                _PathDsPrirabex = _PathDsPrirabex & "\DsInforme.xsd"

                'Pasamos la Ubicacion del Archivo o Dataset Por Parametro.
                Dim frm As New VerInformes
                ' Normal-outflows layout, paired with InformeSalidasNormales.
                reporte = New Reportes.InfFlujoSalidasNormales
                '--<< Añadido >>--
                frm.MyCrystalReportViewer1.DisplayGroupTree = frm.MyCrystalReportViewer1.DisplayGroupTree

                reporte.SetDataSource(nSentenciasVentas.InformeSalidasNormales(_PathDsPrirabex, condiciones, EmpCodigo, UsuCodigo, infDetalle, Val(TextBox2.Text), Val(TextBox3.Text)))

                frm.MyCrystalReportViewer1.ReportSource = reporte
                frm.WindowState = FormWindowState.Maximized
                frm.Show()

            End If

            If FlatCheckBox4.Checked Then
                ' Fourth category. The filter text selects the operating-expenses flow type.
                infDetalle = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%GASTOS OPERATIVO%' AND ''", "", EmpCodigo)
                valor = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", infDetalle, EmpCodigo)


                '******************************************

                Dim nFunciones As New Funcion.Sistema
                Dim nSentenciasVentas As New SentInformes.Informes
                Dim nConsulta As New VerInformes

                Dim _PathDsPrirabex = nFunciones.AppPath(False)

                Dim BqDs As String
                Try
                    BqDs = _PathDsPrirabex.Substring(_PathDsPrirabex.Length - 3, 3)
                    If BqDs = "bin" Then
                        _PathDsPrirabex = _PathDsPrirabex.Substring(0, _PathDsPrirabex.Length - 4)
                    End If
                Finally
                End Try

                _PathDsPrirabex = _PathDsPrirabex & "\DsInforme.xsd"

                'Pasamos la Ubicacion del Archivo o Dataset Por Parametro.
                Dim frm As New VerInformes
                ' Operating-expenses layout, paired with InformeGastosOperativos.
                reporte = New Reportes.InfFlujoGastosOperativos
                '--<< Añadido >>--
                frm.MyCrystalReportViewer1.DisplayGroupTree = frm.MyCrystalReportViewer1.DisplayGroupTree

                reporte.SetDataSource(nSentenciasVentas.InformeGastosOperativos(_PathDsPrirabex, condiciones, EmpCodigo, UsuCodigo, infDetalle, Val(TextBox2.Text), Val(TextBox3.Text)))

                frm.MyCrystalReportViewer1.ReportSource = reporte
                frm.WindowState = FormWindowState.Maximized
                frm.Show()
            End If

            If FlatCheckBox5.Checked Then
                ' Fifth category. The filter text is in mixed case, unlike the other four.
                infDetalle = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%Salidas Excepciona%' AND ''", "", EmpCodigo)
                valor = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", infDetalle, EmpCodigo)


                '******************************************

                Dim nFunciones As New Funcion.Sistema
                Dim nSentenciasVentas As New SentInformes.Informes
                Dim nConsulta As New VerInformes

                Dim _PathDsPrirabex = nFunciones.AppPath(False)

                Dim BqDs As String
                Try
                    BqDs = _PathDsPrirabex.Substring(_PathDsPrirabex.Length - 3, 3)
                    If BqDs = "bin" Then
                        _PathDsPrirabex = _PathDsPrirabex.Substring(0, _PathDsPrirabex.Length - 4)
                    End If
                Finally
                End Try

                _PathDsPrirabex = _PathDsPrirabex & "\DsInforme.xsd"

                'Pasamos la Ubicacion del Archivo o Dataset Por Parametro.
                Dim frm As New VerInformes
                ' Exceptional-outflows layout, paired with InformeSalidasExcepcionales.
                reporte = New Reportes.InfFlujoSalidasExcepcionales
                '--<< Añadido >>--
                frm.MyCrystalReportViewer1.DisplayGroupTree = frm.MyCrystalReportViewer1.DisplayGroupTree

                reporte.SetDataSource(nSentenciasVentas.InformeSalidasExcepcionales(_PathDsPrirabex, condiciones, EmpCodigo, UsuCodigo, infDetalle, Val(TextBox2.Text), Val(TextBox3.Text)))

                frm.MyCrystalReportViewer1.ReportSource = reporte
                frm.WindowState = FormWindowState.Maximized
                frm.Show()


            End If

            ' Runs once per run, whichever boxes are checked, and after every selected report is
            ' already on screen. It receives only the year and the company, not the month. On
            ' False it shows a message, re-enables the form and returns before the final Refresh.
            If Not (funcionFlujo.ProcesarSaldos(Val(TextBox3.Text.Trim), EmpCodigo)) Then
                MsgBox("El Proceso no puede continuar", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "ElriVo")
                Me.Enabled = True
                Exit Sub
            End If

            Me.Refresh()
        End If

        Me.Enabled = True

    End Sub
#End Region
#Region "Salir"
    ''' <summary>
    ''' Attached to the form's KeyPress in the constructor. Escape (27) closes the form, but only
    ''' while it is enabled, so a run in progress cannot be closed this way.
    ''' </summary>
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Int16 = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            If Not (Me.Enabled) Then Exit Sub
            Me.Close()
        End If

    End Sub
#End Region
#Region "cmdMostrar_Click"
    ''' <summary>
    ''' The single entry point to report generation.
    ''' </summary>
    Private Sub cmdProcesar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcesar.Click
        Call Mostrar()
    End Sub
#End Region
#Region "TextBox1_TextChanged"
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Putting the caret at the end of the text and scrolling to it keeps the latest appended
        ' log line in view.
        TextBox1.SelectionStart = Len(TextBox1.Text)
        TextBox1.ScrollToCaret()
        Me.Refresh()
    End Sub
#End Region
#Region "Validaciones()"
    ''' <summary>
    ''' Checks presence only: month, then year, then at least one category. It returns on the first
    ''' failure and moves focus to the box concerned. Range checks for month and year happen
    ''' earlier, in the Validated handlers.
    ''' </summary>
    Function Validaciones() As Boolean

        If TextBox2.Text = "" Then
            MsgBox("Ingrese Numero del mes", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            TextBox2.Focus()
            Return False
        End If

        If TextBox3.Text = "" Then
            MsgBox("Ingrese Año", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            TextBox3.Focus()
            Return False
        End If

        ' True only when all five boxes are unchecked. The constructor clears them, so the user
        ' must always pick at least one.
        If Not FlatCheckBox1.Checked And Not FlatCheckBox2.Checked And Not FlatCheckBox3.Checked And Not FlatCheckBox4.Checked And Not FlatCheckBox5.Checked Then
            MsgBox("Seleccione actualización...", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            TextBox3.Focus()
            Return False
        End If
        Return True
    End Function
#End Region
#Region "ArmarCondicion()"
    ''' <summary>
    ''' Leaves condiciones empty when either box is blank. Mostrar calls it only after Validaciones,
    ''' so in practice the filter is always built.
    ''' </summary>
    Private Sub ArmarCondicion()

        condiciones = ""

        '*** AGREGA AÑO Y MES

        If Not (TextBox2.Text.Trim = "") And Not (TextBox3.Text.Trim = "") Then
            ' The fragment starts with AND so it can be appended to an existing WHERE clause. For
            ' month 3 of 2020 it reads " AND FECHA BETWEEN CAST('01/3/2020' AS DATETIME ) AND
            ' CAST('31/3/2020' AS DATETIME ) ", in day/month/year order with an unpadded month.
            condiciones = condiciones & " AND FECHA BETWEEN CAST('" & "01/" & TextBox2.Text.Trim & "/" & TextBox3.Text.Trim & "' AS DATETIME ) AND CAST('" _
                        & DateTime.DaysInMonth(TextBox3.Text, TextBox2.Text).ToString & "/" & TextBox2.Text.Trim & "/" & TextBox3.Text.Trim & "' AS DATETIME ) "
        End If

    End Sub
#End Region
#Region "ActualizarCostoPromedio_EnabledChanged"
    Private Sub ActualizarCostoPromedio_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged


    End Sub
#End Region

    ''' <summary>
    ''' Opens the month calendar and hides the year calendar, so only one calendar is visible at a
    ''' time.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        MonthCalendar1.Visible = True
        MonthCalendar2.Visible = False
        MonthCalendar1.Focus()
    End Sub

    ''' <summary>
    ''' Only the month of the clicked date is kept. The day and year are ignored, Label3 is
    ''' refreshed, and focus moves on to the year box.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Dim mes

        mes = MonthCalendar1.SelectionStart.Month

        TextBox2.Text = mes

        MostrarMes()
        MonthCalendar1.Visible = False
        TextBox3.Focus()
    End Sub

    ''' <summary>
    ''' Opens the year calendar and hides the month calendar.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        MonthCalendar2.Visible = True
        MonthCalendar1.Visible = False
        MonthCalendar2.Focus()
    End Sub

    ''' <summary>
    ''' Only the year of the clicked date is kept. Focus then goes to the button, since month and
    ''' year are both set.
    ''' </summary>
    Private Sub MonthCalendar2_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim año

        año = MonthCalendar2.SelectionStart.Year


        TextBox3.Text = año
        MonthCalendar2.Visible = False
        cmdProcesar.Focus()
    End Sub

    ''' <summary>
    ''' Enter closes the calendar without taking a date and returns focus to the month box.
    ''' </summary>
    Private Sub MonthCalendar1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim KeyAscii As Int16 = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            MonthCalendar1.Visible = False
            TextBox2.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter closes the year calendar without taking a date and returns focus to the year box.
    ''' </summary>
    Private Sub MonthCalendar2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim KeyAscii As Int16 = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            MonthCalendar2.Visible = False
            TextBox3.Focus()
        End If
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
    End Sub

    ''' <summary>
    ''' Normalizes what was typed. Val ignores spaces and CInt drops leading zeros, so " 03" becomes
    ''' "3" before Label3 is updated. An empty box also clears the month name.
    ''' </summary>
    Private Sub TextBox2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.LostFocus
        If TextBox2.Text <> "" Then
            TextBox2.Text = CInt(Val(TextBox2.Text.Trim))
            MostrarMes()
        Else
            Label3.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Rejects 0 and anything above 12 by clearing the box, so Validaciones will later report the
    ''' month as missing. Values 1 to 12 pass unchanged.
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text <> "" Then
            Dim Ms As WinPopup.WinPopup

            If CInt(Val(TextBox2.Text.Trim)) > 12 Then
                Call Mensaje("Numero de mes incorrecto. Verifique!", Ms)
                TextBox2.Text = ""
                Exit Sub
            ElseIf CInt(Val(TextBox2.Text.Trim)) = 0 Then
                Call Mensaje("Numero de mes incorrecto. Verifique!", Ms)
                TextBox2.Text = ""
                Exit Sub

            Else

            End If

        Else

        End If
    End Sub

    ''' <summary>
    ''' Accepts years from 1990 up to the current year, except 2011. A rejected year is cleared, so
    ''' Validaciones then reports it as missing.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.Validated

        If TextBox3.Text <> "" Then
            Dim Ms As WinPopup.WinPopup

            If CInt(Val(TextBox3.Text.Trim)) < 1990 Then
                Call Mensaje("Año incorrecto. Verifique!", Ms)
                TextBox3.Text = ""
                Exit Sub
            ElseIf CInt(Val(TextBox3.Text.Trim)) > Now.Year Then
                Call Mensaje("Año No valido.", Ms)
                TextBox3.Text = ""
                Exit Sub
            ElseIf CInt(Val(TextBox3.Text.Trim)) = 2011 Then
                Call Mensaje("Año 2011 no puede ser procesado.Por favor verifique!", Ms)
                TextBox3.Text = ""
                Exit Sub
            Else

            End If

        Else

        End If


    End Sub

    ''' <summary>
    ''' Allows only digits, backspace, Enter and space. Any other key is suppressed by setting
    ''' Handled. Enter normalizes the month the same way LostFocus does and moves focus to the year
    ''' box.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim cadena As String
        Dim KeyAscii As Int16 = CShort(Asc(e.KeyChar))
        cadena = "0123456789" & Chr(8) & vbCr & " "
        If InStr(cadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = 13 Then 'Enter se pulso
            If TextBox2.Text <> "" Then
                TextBox2.Text = CInt(Val(TextBox2.Text))
            End If
            TextBox3.Focus()
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same key filter as the month box. Enter normalizes the year, for example "02020" to "2020",
    ''' and moves focus to the button.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim cadena As String
        Dim KeyAscii As Int16 = CShort(Asc(e.KeyChar))
        cadena = "0123456789" & Chr(8) & vbCr & " "
        If InStr(cadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = 13 Then 'Enter se pulso
            If TextBox3.Text <> "" Then
                TextBox3.Text = CInt(Val(TextBox3.Text))
            End If
            cmdProcesar.Focus()
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Turns the month number into its Spanish name in Label3. Numbers outside 1 to 12 blank the
    ''' label. Text that CInt cannot convert throws, the empty Catch absorbs it, and Label3 keeps
    ''' its previous value.
    ''' </summary>
    Public Sub MostrarMes()
        Try
            If TextBox2.Text.Trim <> "" Then
                Select Case CInt(TextBox2.Text.Trim)
                    Case 1 : Label3.Text = "Enero"
                    Case 2 : Label3.Text = "Febrero"
                    Case 3 : Label3.Text = "Marzo"
                    Case 4 : Label3.Text = "Abril"
                    Case 5 : Label3.Text = "Mayo"
                    Case 6 : Label3.Text = "Junio"
                    Case 7 : Label3.Text = "Julio"
                    Case 8 : Label3.Text = "Agosto"
                    Case 9 : Label3.Text = "Septiembre"
                    Case 10 : Label3.Text = "Octubre"
                    Case 11 : Label3.Text = "Noviembre"
                    Case 12 : Label3.Text = "Diciembre"
                    Case Else : Label3.Text = ""
                End Select
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Puts the cursor in the month box first, matching the month-then-year-then-button focus
    ''' chain.
    ''' </summary>
    Private Sub GenerarDatosFujoCaja_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox2.Focus()
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

    Private Sub FlatCheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlatCheckBox1.CheckedChanged

    End Sub

    ''' <summary>
    ''' Sets up the designer controls before anything else touches them, then wires Escape handling
    ''' to Salir and starts with every category unchecked.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        Call Principal.ConfiguracionProduccion()

        'Add any initialization after the InitializeComponent() call
        AddHandler KeyPress, AddressOf Salir

        ' Desmarcar los chekbox
        FlatCheckBox1.Checked = False
        ' With every box cleared at start, the user has to choose categories on purpose before
        ' Validaciones lets a run begin.
        FlatCheckBox2.Checked = False
        FlatCheckBox3.Checked = False
        FlatCheckBox4.Checked = False
        FlatCheckBox5.Checked = False

    End Sub

End Class
