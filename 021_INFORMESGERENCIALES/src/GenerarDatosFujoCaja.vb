' Regenerates the cash-flow data for one month and year in up to five sections chosen with check
' boxes: normal and exceptional inflows, normal outflows, operating expenses and exceptional
' outflows. Procesar validates the input and builds the shared date filter in condiciones through
' ArmarCondicion. It may delete the month's data first, then runs each checked section through
' funcionFlujo and finally recomputes balances for the year. Progress is appended to TextBox1,
' whose TextChanged handler scrolls and repaints so the log shows during the blocking run. Month
' and year come from typing or from two calendars, filtered by KeyPress handlers and range-checked
' by Validated handlers.
Imports System.Data.SqlClient
Public Class GenerarDatosFujoCaja
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SQL date filter that ArmarCondicion rebuilds on each run and that is passed unchanged to
    ''' every section update; it stays empty when either box is blank.
    ''' </summary>
    Private condiciones As String
    ''' <summary>
    ''' One instance serves the delete, the five section updates and the balance step; each call
    ''' returns False to stop the run.
    ''' </summary>
    Dim funcionFlujo As New SentTipoFlujoCaja.TipoFlujoCaja

    ''' <summary>
    ''' The form starts with all five sections checked, so a run with the defaults first deletes the
    ''' month's data and then regenerates every section.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        ConfiguracionProduccion()

        ' Escape is wired here rather than with Handles; Salir ignores the key while a run has the
        ' form disabled.
        AddHandler Me.KeyPress, AddressOf Salir
        FlatCheckBox1.Checked = True
        FlatCheckBox2.Checked = True
        FlatCheckBox3.Checked = True
        FlatCheckBox4.Checked = True
        FlatCheckBox5.Checked = True
    End Sub

    ''' <summary>
    ''' Disabling the form fires the EnabledChanged handler, which shows the wait cursor and the
    ''' "processing" caption, and every exit path sets Enabled back to True. A False result from any
    ''' step shows a message and ends the run, and sections already finished stay as they are,
    ''' because nothing here undoes them.
    ''' </summary>
    Private Sub Procesar()
        Me.Enabled = False
        'Verificar Validaciones
        If Validaciones() Then
            ' Runs only after Validaciones has confirmed that both boxes have text, and fills
            ' condiciones before any section uses it.
            ArmarCondicion()
            'Poner el cursor en el texto
            TextBox1.Focus()
            'Poner los textos
            TextBox1.ForeColor = Color.Black
            TextBox1.Text = TextBox1.Text + vbNewLine
            TextBox1.Text = TextBox1.Text + vbNewLine
            TextBox1.Text = TextBox1.Text + "Inicio de actualización..."
            TextBox1.Text = TextBox1.Text + vbNewLine
            ' Label3 holds the month name set by MostrarMes, so month 3 and year 2023 log "Desde
            ' Fecha 01/Marzo/2023" and, on the next line, "Hasta Fecha 31/Marzo/2023", where 31
            ' comes from DaysInMonth(2023, 3).
            TextBox1.Text = TextBox1.Text + "Desde Fecha 01/" & Label3.Text & "/" & TextBox3.Text
            TextBox1.Text = TextBox1.Text + vbNewLine
            TextBox1.Text = TextBox1.Text + "Hasta Fecha " & (System.DateTime.DaysInMonth(CInt(TextBox3.Text), CInt(TextBox2.Text))).ToString & "/" & Label3.Text & "/" & TextBox3.Text
            TextBox1.Text = TextBox1.Text + vbNewLine
            TextBox1.Text = TextBox1.Text + vbNewLine

            'ELIMINAR DATOS 
            If FlatCheckBox1.Checked And FlatCheckBox2.Checked And FlatCheckBox3.Checked And FlatCheckBox4.Checked And FlatCheckBox5.Checked Then
                ' The delete runs only when all five boxes are checked; with a partial selection
                ' the chosen sections are updated without a prior delete. Val ignores spaces, so
                ' month text "1 2" is passed as 12.
                If funcionFlujo.EliminarDatos(Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If
            End If

            'Actualizar datos de Entradas Normales
            If FlatCheckBox1.Checked Then
                TextBox1.Text = TextBox1.Text + "Actualización datos de Entradas Normales..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de inicio " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                Dim iTipoEntradaNormal, iTipoEntradaNormalDET, i As Integer
                'entradas normales
                iTipoEntradaNormal = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%ENTRADAS NORMALES%' AND ''", "", EmpCodigo)
                ' Number of detail rows for this flow type, used as the upper bound of the naming
                ' loop.
                iTipoEntradaNormalDET = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", iTipoEntradaNormal, EmpCodigo)
                TextBox1.Text = TextBox1.Text + "Procesando..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                ' Each detail name is looked up by its position, ORDEN2 = i; a count of 4 gives
                ' four lookups for ORDEN2 values 1 to 4.
                For i = 1 To iTipoEntradaNormalDET
                    TextBox1.Text = TextBox1.Text + funcion.Descripcion_Tabla("DESTIPOFLUJODET", "TIPOFLUJODET", "ORDEN2 = " & i & " AND CODTIPOFLUJO", iTipoEntradaNormal, EmpCodigo) + vbNewLine
                Next i
                ' The update for this section receives the shared date filter, company, user, flow
                ' type code, month and year.
                If funcionFlujo.ActualizarEntradasNormalesconVentasCobranza(condiciones, EmpCodigo, UsuCodigo, iTipoEntradaNormal, Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If

                ' The closing lines and end time are written only after the update returns True.
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de fin " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Actualización de datos de Entradas Normales terminada"
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
            End If

            'Actualizar datos de Entradas Excepcionales
            If FlatCheckBox2.Checked Then
                TextBox1.Text = TextBox1.Text + "Actualización datos de Entradas Excepcionales..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de inicio " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                Dim iTipoEntradaExepcional, iTipoEntradaExepcionalDET As Integer
                Dim sqlDatareader As SqlDataReader
                ' The code for the exceptional inflow type is found the same way as the normal
                ' one, by matching its description text.
                iTipoEntradaExepcional = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%ENTRADAS EXCEPCIONAL%' AND ''", "", EmpCodigo)
                iTipoEntradaExepcionalDET = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", iTipoEntradaExepcional, EmpCodigo)
                ' Unlike the normal inflow block, the detail names come from a single reader over
                ' TIPOFLUJODET, filtered by flow type and company.
                sqlDatareader = funcion.Buscar_Tabla("CODTIPOFLUJODET", "NUMTIPOFLUJODET", "DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJO = " & iTipoEntradaExepcional & " AND CODEMPRESA = ", EmpCodigo, 0)

                TextBox1.Text = TextBox1.Text + "Procesando..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine

                ' Appends the Descripcion column of each row; when there are no rows nothing is
                ' logged and the update still runs.
                While sqlDatareader.Read
                    TextBox1.Text = TextBox1.Text & sqlDatareader.Item("Descripcion") & vbNewLine
                End While
                ' The reader is closed before the update call and before the next section opens a
                ' reader of its own.
                sqlDatareader.Close()
                ' Exceptional inflows get the same arguments as the normal ones, but keyed by
                ' their own flow type code.
                If funcionFlujo.ActualizarEntradasExepcionales(condiciones, EmpCodigo, UsuCodigo, iTipoEntradaExepcional, Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If

                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de fin " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Actualización de datos de Entradas Excepcionales terminada"
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
            End If

            'Actualizar datos de Salidas Normales
            If FlatCheckBox3.Checked Then
                TextBox1.Text = TextBox1.Text + "Actualización datos de Salidas Normales..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de inicio " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                Dim iTipoSalidaNormal As Integer
                Dim SqlDatareader2 As SqlDataReader
                Dim CantDet As Integer

                'salidas normales
                iTipoSalidaNormal = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%SALIDAS NORMALES%' AND ''", "", EmpCodigo)
                ' Same reader pattern as the exceptional inflows, keyed by the normal outflow
                ' code.
                SqlDatareader2 = funcion.Buscar_Tabla("CODTIPOFLUJODET", "NUMTIPOFLUJODET", "DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJO = " & iTipoSalidaNormal & " AND CODEMPRESA = ", EmpCodigo, 0)

                CantDet = funcion.Descripcion_Tabla("COUNT(CODTIPOFLUJODET)", "TIPOFLUJODET", "CODTIPOFLUJO", iTipoSalidaNormal, EmpCodigo)
                TextBox1.Text = TextBox1.Text + "Procesando..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                While SqlDatareader2.Read
                    TextBox1.Text = TextBox1.Text & SqlDatareader2.Item("Descripcion") & vbNewLine
                End While
                SqlDatareader2.Close()
                ' Normal outflows are updated through the ActualizarSalidasNormalesUltimo method.
                If funcionFlujo.ActualizarSalidasNormalesUltimo(condiciones, EmpCodigo, UsuCodigo, iTipoSalidaNormal, Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If

                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de fin " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Actualización de datos de Salidas Normales terminada"
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
            End If

            'Actualizar datos de Gastos Operativos
            If FlatCheckBox4.Checked Then
                TextBox1.Text = TextBox1.Text + "Actualización datos de Gastos Operativos..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de inicio " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                Dim iTipoGastoOperativo As Integer
                Dim SqlDatareader4 As SqlDataReader

                'gastos operativos
                iTipoGastoOperativo = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%GASTOS OPERATIVO%' AND ''", "", EmpCodigo)
                SqlDatareader4 = funcion.Buscar_Tabla("CODTIPOFLUJODET", "NUMTIPOFLUJODET", "DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJO = " & iTipoGastoOperativo & " AND CODEMPRESA = ", EmpCodigo, 0)

                TextBox1.Text = TextBox1.Text + "Procesando..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                While SqlDatareader4.Read
                    TextBox1.Text = TextBox1.Text & SqlDatareader4.Item("Descripcion") & vbNewLine
                End While
                SqlDatareader4.Close()

                ' The same date filter, month and year reach this update as every other section.
                If funcionFlujo.ActualizarGastosOperativos(condiciones, EmpCodigo, UsuCodigo, iTipoGastoOperativo, Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If

                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de fin " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Actualización de datos de Gastos Operativos terminada"
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
            End If

            'Actualizar datos de Salidas Excepcionales
            If FlatCheckBox5.Checked Then
                TextBox1.Text = TextBox1.Text + "Actualización datos de Salidas Excepcionales..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de inicio " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                Dim iTipoSalidaExepcional As Integer
                Dim SqlDatareader3 As SqlDataReader

                'salidas excepcionales
                iTipoSalidaExepcional = funcion.Descripcion_Tabla("CODTIPOFLUJO", "TIPOFLUJO", "DESTIPOFLUJO LIKE '%SALIDAS EXCEPCIONALES%' AND ''", "", EmpCodigo)
                SqlDatareader3 = funcion.Buscar_Tabla("CODTIPOFLUJODET", "NUMTIPOFLUJODET", "DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJO = " & iTipoSalidaExepcional & " AND CODEMPRESA = ", EmpCodigo, 0)

                TextBox1.Text = TextBox1.Text + "Procesando..."
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                While SqlDatareader3.Read
                    TextBox1.Text = TextBox1.Text & SqlDatareader3.Item("Descripcion") & vbNewLine
                End While
                SqlDatareader3.Close()

                ' A failure here still leaves the four earlier sections applied.
                If funcionFlujo.ActualizarSalidasExepcionales(condiciones, EmpCodigo, UsuCodigo, iTipoSalidaExepcional, Val(Me.TextBox2.Text), Val(Me.TextBox3.Text)) = False Then
                    MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                    Me.Enabled = True
                    Exit Sub
                Else
                    Me.Refresh()
                End If

                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Hora de fin " & System.DateTime.Now.ToLongTimeString
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + "Actualización de datos de Salidas Excepcionales terminada"
                TextBox1.Text = TextBox1.Text + vbNewLine
                TextBox1.Text = TextBox1.Text + vbNewLine
            End If


            'Funcion para Actualizar Saldos para Libro Banco y Informe Flujo d Caja
            If funcionFlujo.ProcesarSaldos(Val(TextBox3.Text.Trim), EmpCodigo) = False Then
                MsgBox("El Proceso no puede continuar", vbInformation, "ElriVo")
                Me.Enabled = True
                Exit Sub
            Else
                Me.Refresh()
            End If

            ' The completion line and message appear only when every selected step and the balance
            ' step returned True.
            TextBox1.Text = TextBox1.Text + "Actualización de Datos para Flujo de Caja terminado"
            MsgBox("Proceso terminado", MsgBoxStyle.Information, "ElriVo")
        End If

        ' Reached after success or after a failed validation; the failure paths above re-enable
        ' the form themselves before leaving.
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' Closes the form on Escape (character code 27, the same value as Keys.Escape); the Enabled
    ''' check keeps it from closing while Procesar is running.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = System.Windows.Forms.Keys.Escape Then
            If Not Me.Enabled Then Exit Sub
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' The Finally restores the form, cursor and button caption even if Procesar throws, for
    ''' example from CInt on the month or year or from a database call.
    ''' </summary>
    Private Sub cmdProcesar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcesar.Click
        Try
            Procesar()
        Finally
            Me.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every append Procesar makes. Moving the caret to the end and scrolling keeps the
    ''' newest line in view, and Refresh repaints while the long run blocks the message loop.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        'Auto scroll
        TextBox1.SelectionStart = Len(TextBox1.Text)
        TextBox1.ScrollToCaret()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Checks only that month and year are present and that at least one section is checked. Ranges
    ''' are enforced by the Validated handlers, which clear a bad value so that it fails here as
    ''' empty. Focus goes to the field that failed.
    ''' </summary>
    Public Function Validaciones() As Boolean
        'Verificar si existen campos vacios
        If TextBox2.Text = "" Then
            MsgBox("Ingrese Numero del mes", MsgBoxStyle.Information)
            TextBox2.Focus()
            Return False
        ElseIf TextBox3.Text = "" Then
            MsgBox("Ingrese Año", MsgBoxStyle.Information)
            TextBox3.Focus()
            Return False
            'Verificar si se han seleccionado chechboxes
        ElseIf Me.FlatCheckBox1.Checked = False And Me.FlatCheckBox2.Checked = False And Me.FlatCheckBox3.Checked = False And Me.FlatCheckBox4.Checked = False And Me.FlatCheckBox5.Checked = False Then
            MsgBox("Seleccione actualización...", MsgBoxStyle.Information)
            ' When no section is checked, focus still goes to the year box.
            TextBox3.Focus()
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Builds a day/month/year range for the whole month that starts with " AND ", so it follows
    ''' other conditions when appended; if either box is blank, condiciones stays empty.
    ''' </summary>
    Private Sub ArmarCondicion()
        condiciones = ""
        If Not TextBox2.Text.Trim = "" And Not TextBox3.Text.Trim = "" Then

            ' For month 2 and year 2024, DaysInMonth gives 29 and the result is " AND FECHA
            ' BETWEEN CAST('01/2/2024' AS DATETIME ) AND CAST('29/2/2024' AS DATETIME ) ".
            condiciones = condiciones & " AND FECHA BETWEEN CAST('01/" & TextBox2.Text.Trim & "/" & TextBox3.Text.Trim & "' AS DATETIME )" & " AND CAST('" & _
                        (System.DateTime.DaysInMonth(CInt(TextBox3.Text), CInt(TextBox2.Text))).ToString & _
                        "/" & TextBox2.Text.Trim & "/" & TextBox3.Text.Trim & "' AS DATETIME ) "

        End If
    End Sub
    ''' <summary>
    ''' Handles the form's own EnabledChanged, so every change to Me.Enabled in Procesar and
    ''' cmdProcesar_Click switches the cursor and the button caption together.
    ''' </summary>
    Private Sub ActualizarCostoPromedio_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Me.Enabled = True Then
            Cursor = Cursors.Default
            cmdProcesar.Text = "P R O C E S A R"
        Else
            Cursor = Cursors.WaitCursor
            cmdProcesar.Text = "P R O C E S A N D O"
        End If
    End Sub
    ''' <summary>
    ''' Only one calendar is visible at a time; opening the month calendar hides the year calendar.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        'Activar Calendario
        MonthCalendar1.Visible = True
        'Cerrar otro calendario
        MonthCalendar2.Visible = False
        'Poner el cursor en el calendario
        MonthCalendar1.Focus()
    End Sub

    ''' <summary>
    ''' Only the month of the chosen date is used. MostrarMes refreshes the month name, and focus
    ''' moves on to the year box.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Dim MesSistema As Object = MonthCalendar1.SelectionStart.Month
        TextBox2.Text = MesSistema
        MostrarMes()
        'limpiar el calendario y ocultar el calendario
        MonthCalendar1.Visible = False
        TextBox3.Focus()
    End Sub
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        'Activar calendario
        MonthCalendar2.Visible = True
        'Cerrar otro calendario
        MonthCalendar1.Visible = False
        'poner el cursor en el calendario
        MonthCalendar2.Focus()
    End Sub
    ''' <summary>
    ''' Only the year of the chosen date is copied into TextBox3; the calendar closes and focus
    ''' jumps to the process button.
    ''' </summary>
    Private Sub MonthCalendar2_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim AñoSistema As Object = MonthCalendar2.SelectionStart.Year
        TextBox3.Text = AñoSistema
        'ocultar el calendario
        MonthCalendar2.Visible = False
        cmdProcesar.Focus()
    End Sub
    ''' <summary>
    ''' Enter (code 13) closes the calendar without choosing a date and returns focus to the month
    ''' box.
    ''' </summary>
    Private Sub MonthCalendar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            ' Hacer invisible el control.
            MonthCalendar1.Visible = False
            ' Ir al siguiente Text
            TextBox2.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Enter closes the year calendar without choosing a date and returns focus to the year box.
    ''' </summary>
    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            ' Hacer invisible el control.
            MonthCalendar2.Visible = False
            ' Ir al siguiente Text
            TextBox3.Focus()
        End If
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
    End Sub
    ''' <summary>
    ''' Normalizes the typed month through Val and CInt, so "07" becomes 7, then refreshes the month
    ''' name; an empty box clears the name.
    ''' </summary>
    Private Sub TextBox2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.LostFocus
        If TextBox2.Text <> "" Then
            TextBox2.Text = CInt(Val(TextBox2.Text.Trim))
            MostrarMes()
        Else
            Label3.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Any month above 12, or 0, is rejected by clearing the box after a message. Val ignores
    ''' spaces, so "1 3" is read as 13 and rejected.
    ''' </summary>
    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text <> "" Then
            If CInt(Val(TextBox2.Text.Trim)) > 12 Then
                Mensaje("Numero de mes incorrecto. Verifique!", Nothing)
                TextBox2.Text = ""
                Exit Sub
            Else
                If CInt(Val(TextBox2.Text.Trim)) = 0 Then
                    Mensaje("Numero de mes incorrecto. Verifique!", Nothing)
                    TextBox2.Text = ""
                    Exit Sub
                Else
                End If
            End If
        Else
        End If
    End Sub
    ''' <summary>
    ''' Accepts years from 1990 up to the current year, except 2011; any other value is cleared
    ''' after a message, so Validaciones then reports the year as missing.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If TextBox3.Text <> "" Then
            If CInt(Val(TextBox3.Text.Trim)) < 1990 Then
                Mensaje("Año incorrecto. Verifique!", Nothing)
                TextBox3.Text = ""
                Exit Sub
            Else
                If CInt(Val(TextBox3.Text.Trim)) > Now.Year Then
                    Mensaje("Año No valido.", Nothing)
                    TextBox3.Text = ""
                    Exit Sub
                Else
                    If CInt(Val(TextBox3.Text.Trim)) = 2011 Then
                        Mensaje("Año 2011 no puede ser procesado.Por favor verifique!", Nothing)
                        TextBox3.Text = ""
                        Exit Sub
                    Else
                    End If
                End If
            End If
        Else
        End If
    End Sub
    ''' <summary>
    ''' Lets through only digits, backspace, Enter and space; any other key is swallowed by setting
    ''' Handled. Enter normalizes the text, for example "03" becomes 3, and moves focus to the year
    ''' box.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim Texto_Inicial As String = "0123456789" & vbBack & vbCr & " "
        ''.....Tecla Return (13)
        ''.....Permite Validar solo Números y vbBack
        If InStr(Texto_Inicial, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                If TextBox2.Text <> "" Then
                    TextBox2.Text = CInt(Val(TextBox2.Text))
                End If
                TextBox3.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the same key filter as the month box; Enter normalizes the year, for example "02024"
    ''' becomes 2024, and moves focus to the process button.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim Texto_Inicial As String = "0123456789" & vbBack & vbCr & " "
        ''.....Tecla Return (13)
        ''.....Permite Validar solo Números y vbBack
        If InStr(Texto_Inicial, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                If TextBox3.Text <> "" Then
                    TextBox3.Text = CInt(Val(TextBox3.Text))
                End If
                cmdProcesar.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Maps months 1 to 12 to their Spanish names in Label3, which Procesar also uses in its log
    ''' header. Any other number blanks the label, and text that CInt cannot convert leaves the
    ''' label unchanged, because the exception is caught and ignored.
    ''' </summary>
    Public Sub MostrarMes()

        Try
            If TextBox2.Text.Trim <> "" Then
                Select Case CInt(TextBox2.Text.Trim)
                    Case 1
                        Label3.Text = "Enero"
                    Case 2
                        Label3.Text = "Febrero"
                    Case 3
                        Label3.Text = "Marzo"
                    Case 4
                        Label3.Text = "Abril"
                    Case 5
                        Label3.Text = "Mayo"
                    Case 6
                        Label3.Text = "Junio"
                    Case 7
                        Label3.Text = "Julio"
                    Case 8
                        Label3.Text = "Agosto"
                    Case 9
                        Label3.Text = "Septiembre"
                    Case 10
                        Label3.Text = "Octubre"
                    Case 11
                        Label3.Text = "Noviembre"
                    Case 12
                        Label3.Text = "Diciembre"
                    Case Else
                        Label3.Text = ""
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Puts the cursor in the month box when the form loads, so input starts with the month.
    ''' </summary>
    Private Sub GenerarDatosFujoCaja_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox2.Focus()
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
    End Sub
End Class
