' Event handlers for a contract entry form: they drive keyboard travel between fields, run '*'
' lookups and database checks as fields are left, pick payment lines from a grid, edit installment
' lines and open date pickers. Arrow keys move focus along fixed field chains, and Enter moves
' forward or commits a line. Some state is shared across handlers. The payment type in TextBox51
' decides how TextBox4 is checked. The key stored in TextBox4.Tag then limits the account lookup
' in TextBox8 and the cheque number check in TextBox11, so those fields must be filled in that
' order. The grid handlers share the selected row index linea and estadoDetalle with the detail
' and total routines.
Imports BD.BaseDatos
Imports Funcion
Imports WinPopup.WinPopup

Partial Public Class ContratoAlquileresOtros
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

#End Region

    ''' <summary>
    ''' Enter moves on to the cheque number. '*' opens a CUENTABANCARIA lookup whose filter is built
    ''' from TextBox4.Tag, so the bank must already be validated. Otherwise the filter contains an
    ''' empty or zero bank code.
    ''' </summary>
    Private Sub TextBox8_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox8.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            TextBox11.Focus()
        End If

        If lngKey = 42 Then
            MdBuscador.Buscar_Tabla("CUENTABANCARIA", "DESCRIPCION", "CODBANCO", "NUMCUENTA", "Buscar Cuenta Bancaria", "CODBANCO = " & TextBox4.Tag & " AND CODEMPRESA =", "", "", "", "", "", "", "", "", "", "", "")
            ' A key of 0 from the lookup means nothing was picked, so the box keeps its current
            ' tag and text.
            If MdBuscador.Campo_clave_tablas <> 0 Then
                TextBox8.Tag = MdBuscador.Campo_clave_tablas
                TextBox8.Text = MdBuscador.Campo_numero_tablas
            End If
            ' Zeroing lngKey marks the asterisk as consumed, so the shared check below stops it
            ' from being typed into the box.
            lngKey = 0
        End If

        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox11.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            TextBox13.Focus()
        End If

        ' Nothing in this handler resets lngKey, so only a NUL character is suppressed here. Every
        ' other key reaches the box.
        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox13_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox13.KeyPress
        Dim caracteres As Object
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        ' Only digits, '/', Backspace, Enter and '*' are accepted. Any other key sets lngKey to 0
        ' and is swallowed at the end of the handler.
        caracteres = "0123456789/" & vbBack & vbCr & "*"

        If InStr(caracteres, Chr(lngKey)) = 0 Then
            lngKey = 0
        Else
            ' The test runs before the key is inserted, so the slash goes in after the day and the
            ' month. Typing 1, 5, 0 gives "15/0", and then 3, 2, 4 gives "15/03/24". Backspace
            ' and Enter never add a slash.
            If Not lngKey = 8 And Not lngKey = System.Windows.Forms.Keys.Enter And (TextBox13.Text.Length = 2 Or TextBox13.Text.Length = 5) Then
                TextBox13.AppendText("/")
            End If
            If lngKey = System.Windows.Forms.Keys.Enter Then
                TextBox14.Focus()
            End If
            ' '*' replaces the whole text with today's date in the current culture's short format.
            ' Setting Handled keeps the asterisk out of the box, and any slash appended just above
            ' is overwritten.
            If lngKey = 42 Then
                TextBox13.Text = Now.ToShortDateString()
                Mensaje("Fecha de hoy cargada como fecha ", Nothing)
                e.Handled = True
            End If
        End If

        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Enter commits the payment line. Total runs after detallepago, so it sees whatever that call
    ''' changed.
    ''' </summary>
    Private Sub TextBox14_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox14.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            detallepago()
            Total()
        End If

        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Clicks only select a row while cmdGrabar is enabled; otherwise focus goes to cmdNuevo and
    ''' linea is untouched. The hit test gives the clicked row, which becomes linea, and
    ''' estadoDetalle is set to 2. If the hit test or selection throws, linea goes back to its
    ''' previous value. Focus returns to TextBox4 in every case.
    ''' </summary>
    Private Sub dgFormas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgformas.MouseUp
        Dim lineaAnterior As Integer

        If Not Me.cmdGrabar.Enabled Then
            Me.cmdNuevo.Focus()
        Else
            Try
                Dim grilla As System.Windows.Forms.DataGrid = CType(sender, System.Windows.Forms.DataGrid)
                Dim hti As System.Windows.Forms.DataGrid.HitTestInfo = grilla.HitTest(e.X, e.Y)
                lineaAnterior = linea
                linea = hti.Row
                dgformas.Select(hti.Row)
                estadoDetalle = 2
            Catch ex As Exception
                linea = lineaAnterior
            Finally
                TextBox4.Focus()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies row linea of dtDetalle into the installment editors: LIN, CUOTA and the due date. The
    ''' line number is made read-only so only amount and date can change. An out-of-range linea or a
    ''' null cell makes CDec or the indexer throw, and the error text is shown instead.
    ''' </summary>
    Private Sub CargarLineaCuotas()
        Try
            TxtMoneda13.TextoSQL(CDec(dtDetalle.Rows(linea)("LIN")))
            TxtMoneda15.TextoSQL(CDec(dtDetalle.Rows(linea)("CUOTA")))
            Fecha3.Text = dtDetalle.Rows(linea)("VENCIMIENTO")
            TxtMoneda13.ReadOnly = True
            TxtMoneda15.Focus()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' How TextBox4 is read depends on the payment type in TextBox51. "EFE" looks up a cash box
    ''' number, "CHE" looks up a bank number, and any other value is rejected. The found key goes
    ''' into Tag, where 0 means not found.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        If TextBox51.Text = "EFE" Then
            TextBox4.Tag = Principal.funcion.Validar_Tabla("NUMCAJA", "CAJA", "NUMEROCAJA", TextBox4.Text, EmpCodigo)
            If TextBox4.Tag = 0 Then
                Mensaje("Esta caja no existe. Verifique.....", Nothing)
                TextBox4.Focus()
            End If
        ElseIf TextBox51.Text = "CHE" Then
            TextBox4.Tag = Principal.funcion.Validar_Tabla("CODBANCO", "BANCO", "NUMBANCO", TextBox4.Text, EmpCodigo)
            If TextBox4.Tag = 0 Then
                Mensaje("El Banco no existe. Verifique.....", Nothing)
                TextBox4.Focus()
                ' Leaving here keeps the account check below from running with a bank key of 0.
                Exit Sub
            End If
            ' The bank key just stored is used as the search value against CODBANCO. A result of 0
            ' means the bank has no row in CUENTABANCARIA.
            If Principal.funcion.Validar_Tabla("NUMCUENTA", "CUENTABANCARIA", "CODBANCO", TextBox4.Tag, EmpCodigo) = 0 Then
                Mensaje("Este Banco no tiene una cuenta Asignada. Verifique.....", Nothing)
                TextBox4.Focus()
            End If
        Else
            Mensaje("Debe Ingresar el Banco/Caja correspondiente", Nothing)
            TextBox4.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The bank filter from TextBox4.Tag is joined to the column name, so the account number is
    ''' checked only among that bank's accounts. An empty box is rejected outright.
    ''' </summary>
    Private Sub TextBox8_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox8.Validated
        If TextBox8.Text <> "" Then
            If Principal.funcion.Validar_Tabla("NUMCUENTA", "CUENTABANCARIA", "CODBANCO = " & TextBox4.Tag & " AND NUMCUENTA ", TextBox8.Text, EmpCodigo) = 0 Then
                Mensaje("El Numero de Cuenta no existe. Verifique.....", Nothing)
                TextBox8.Focus()
            End If
        Else
            Mensaje("Debe Ingresar el Numero de Cuenta", Nothing)
            TextBox8.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Here a result above 0 is the error: the cheque number already appears in DEBITOS for this
    ''' bank, so duplicates are refused. An empty box is rejected.
    ''' </summary>
    Private Sub TextBox11_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox11.Validated
        If TextBox11.Text <> "" Then
            If Principal.funcion.Validar_Tabla("CODBANCO", "DEBITOS", "CODBANCO = " & TextBox4.Tag & " AND NUMBOLETA", TextBox11.Text, EmpCodigo) > 0 Then
                Mensaje("El Numero de Cheque ya exite. Verifique.....", Nothing)
                TextBox11.Focus()
            End If
        Else
            Mensaje("Debe Ingresar el Numero de Cheque", Nothing)
            TextBox11.Focus()
        End If
    End Sub

    ''' <summary>
    ''' When linea is negative no dialog is shown, but the payment entry is still reset and the
    ''' total recomputed below. When TextBox4.Tag reads as 0, the grid row is unselected and the
    ''' routine leaves before that refresh. On Yes, linea and estadoDetalle go back to 0; on No, the
    ''' row is only unselected.
    ''' </summary>
    Private Sub EliminarDetalle()
        If Not linea < 0 Then
            Dim frm As frmMensaje
            Dim lineaEliminada As Integer
            Dim ds As DataSet

            If Val(TextBox4.Tag) = 0 Then
                Try
                    ' Unselecting can throw when there is no current row, and that error is
                    ' ignored. Focus still returns to TextBox4.
                    dgformas.UnSelect(dgformas.CurrentRowIndex)
                Catch ex As Exception
                Finally
                    TextBox4.Focus()
                End Try
                Exit Sub
            End If

            frm = New frmMensaje
            frm.lblMensaje.Text = "Desea eliminar este detalle?"
            frm.ShowDialog()
            If frm.DialogResult = System.Windows.Forms.DialogResult.Yes Then
                ds = New DataSet
                lineaEliminada = linea
                linea = 0
                estadoDetalle = 0
            Else
                dgformas.UnSelect(dgformas.CurrentRowIndex)
            End If
            ' The dialog is disposed only after its DialogResult has been read.
            frm.Dispose()
        End If
        AgregarNuevoPago()
        Total()
    End Sub

    ''' <summary>
    ''' Borrar2 takes the click because it is the image shown while the mouse is over the button.
    ''' </summary>
    Private Sub Borrar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Borrar2.Click
        EliminarDetalle()
    End Sub

    ''' <summary>
    ''' Volcar1/Volcar2 and Borrar1/Borrar2 are swapped hover images. Moving over the first shows
    ''' the second, and leaving the second restores the first.
    ''' </summary>
    Private Sub Volcar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Volcar1.MouseMove
        Volcar1.Visible = False
        Volcar2.Visible = True
    End Sub

    Private Sub Volcar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Volcar2.MouseLeave
        Volcar1.Visible = True
        Volcar2.Visible = False
    End Sub

    Private Sub Borrar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Borrar1.MouseMove
        Borrar1.Visible = False
        Borrar2.Visible = True
    End Sub

    Private Sub Borrar2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Borrar2.MouseLeave
        Borrar1.Visible = True
        Borrar2.Visible = False
    End Sub

    ''' <summary>
    ''' The Up/Down chain runs TxtMoneda3, TextBox51, TextBox50, TxtMoneda14, TextBox4, TextBox8,
    ''' TextBox11, TextBox13. Each handler sets Handled so the arrow keys do nothing else in these
    ''' boxes.
    ''' </summary>
    Private Sub TextBox51_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox51.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda3.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox50.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox50_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox50.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox51.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda14.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub Txtmoneda14_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda14.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox50.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox4.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda14.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox8.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox8.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox11.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox11_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox11.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox8.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox13.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Val reads leading digits and uses '.' as its decimal separator. So "12abc" counts as 12 and
    ''' passes, "0.5" gives 0.5 and fails, and "1,5" stops at the comma and gives 1, which passes.
    ''' </summary>
    Private Sub TxtMoneda4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtMoneda4.Validated
        ' Empty text and values below 1 are rejected here.
        If TxtMoneda4.Text = "" OrElse Val(TxtMoneda4.Text) < 1 Then
            Mensaje("El periodo no puede ser menor a 1", Nothing)
            TxtMoneda4.Focus()
        End If
    End Sub

    ''' <summary>
    ''' An installment needs an amount in TxtMoneda13 and a due date in Fecha3; a missing date also
    ''' clears Fecha3. Otherwise the detail table and its grid style are rebuilt and bound. The
    ''' current cell moves to column 0 of the last row, so with 3 rows it lands on row 2. An empty
    ''' table unbinds the grid and drops its styles.
    ''' </summary>
    Public Sub detallecuotas()
        Dim celda As DataGridCell
        Dim ultimaFila As Integer

        If TxtMoneda13.Text.Length = 0 Then
            Mensaje("Ingrese el Importe de la cuota", Nothing)
            TxtMoneda13.Focus()
        ElseIf Fecha3.FechaCadena = "" Then
            Mensaje("Debe Ingresar la Fecha de Vencimiento de esta Cuota", Nothing)
            Fecha3.ResetText()
        Else
            MakeDatasetDetalle()
            MakeStyleDetalle()
            If Not dtDetalle.Rows.Count = 0 Then
                dgDetalle.DataSource = dtDetalle
                ultimaFila = dtDetalle.Rows.Count - 1
                celda = New DataGridCell(ultimaFila, 0)
                dgDetalle.CurrentCell = celda
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
            ' The entry for the next installment is prepared after rebinding. Focus then moves to
            ' the payment type box.
            AgregarNuevaCuota()
            TextBox51.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter on the amount moves to the due date, and Enter on the due date (next handler) commits
    ''' the installment through detallecuotas.
    ''' </summary>
    Private Sub TxtMoneda15_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda15.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            Fecha3.Focus()
        End If
    End Sub

    Private Sub Fecha3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha3.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            detallecuotas()
        End If
    End Sub

    ''' <summary>
    ''' Up and Down both lead to the same other field, so these two installment fields form a
    ''' two-field loop.
    ''' </summary>
    Private Sub Fecha3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda15.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda15.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TxtMoneda15_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda15.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha3.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha3.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Fecha2 must hold a valid date, because CDate throws before the viewer is created otherwise.
    ''' DecimalMoneda runs after the new viewer exists and before the report is attached. The viewer
    ''' shows whatever Principal.reporte holds at that moment, maximized and without blocking this
    ''' form.
    ''' </summary>
    Private Sub InfContratos()
        Dim fechaVencimiento As Date
        fechaVencimiento = CDate(Fecha2.FechaCadena)

        Principal.Ver = New VerInformes
        DecimalMoneda()
        Principal.Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Principal.Ver.MyCrystalReportViewer1.ReportSource = Principal.reporte
        Principal.Ver.WindowState = FormWindowState.Maximized
        Principal.Ver.Show()
    End Sub

    Private Sub cmdimprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdimprimir.Click
        InfContratos()
    End Sub

    ''' <summary>
    ''' Each picture button opens its own calendar; PictureBox3 also hides the other two first.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.MonthCalendar1.Visible = True
        Me.MonthCalendar1.Focus()
    End Sub


    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Dim FechaN As Object
        ' SelectionStart is the first day of the picked range. Assigning the Date to Text writes
        ' it in the current culture's date format.
        FechaN = CDate(MonthCalendar1.SelectionStart)
        Fecha1.Text = CDate(FechaN)
        MonthCalendar1.Visible = False
        ' After the contract date is picked, focus goes straight to the due date field.
        Fecha2.Focus()
    End Sub

    ''' <summary>
    ''' Enter closes a calendar and returns focus to its field without copying any date into it.
    ''' </summary>
    Private Sub MonthCalendar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            MonthCalendar1.Visible = False
            Fecha1.Focus()
        End If
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        MonthCalendar1.Visible = False
        MonthCalendar2.Visible = False
        MonthCalendar3.Visible = True
        MonthCalendar3.Focus()
    End Sub

    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            MonthCalendar2.Visible = False
            Fecha2.Focus()
        End If
    End Sub

    Private Sub MonthCalendar3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar3.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            MonthCalendar3.Visible = False
            Fecha3.Focus()
        End If
    End Sub

    Private Sub MonthCalendar3_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar3.DateSelected
        Dim FechaN As Object
        FechaN = CDate(MonthCalendar3.SelectionStart)
        Fecha3.Text = CDate(FechaN)
        MonthCalendar3.Visible = False
    End Sub

    Private Sub MonthCalendar2_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim FechaN As Object
        FechaN = CDate(MonthCalendar2.SelectionStart)
        Fecha2.Text = CDate(FechaN)
        MonthCalendar2.Visible = False
        ' After the due date is picked, focus skips ahead to TextBox3.
        TextBox3.Focus()
    End Sub


    ''' <summary>
    ''' '*' opens the flow type lookup. A pick fills the key into Tag, the number into Text and the
    ''' description into Label19, and the asterisk itself is swallowed. Enter jumps to the save
    ''' button.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)
        If lngKey = System.Windows.Forms.Keys.Enter Then
            Me.cmdGrabar.Focus()
        End If

        If lngKey = 42 Then
            MdBuscador.Buscar_Tabla("TIPOFLUJODET", "DESTIPOFLUJODET", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Tipo de Flujo", "", "", "", "", "", "", "", "", "", "", "", "")
            If MdBuscador.Campo_clave_tablas <> 0 Then
                TextBox5.Tag = MdBuscador.Campo_clave_tablas
                TextBox5.Text = MdBuscador.Campo_numero_tablas
                Label19.Text = MdBuscador.Campo_descripcion_tablas
            End If
            lngKey = 0
        End If

        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda2.Focus()
                e.Handled = True
            Case Keys.Down
                Me.cmdGrabar.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' The check of the code against TIPOFLUJODET is done by validacion_codigo_tabla_dependiente.
    ''' Whatever text it returns is handed to Mensaje.
    ''' </summary>
    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        Mensaje(Principal.funcion.validacion_codigo_tabla_dependiente(Me.cmdGrabar, TextBox5, Label19, "CODTIPOFLUJODET", "TIPOFLUJODET", "DESTIPOFLUJODET", "NUMTIPOFLUJODET", EmpCodigo), Nothing)

    End Sub
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        MonthCalendar2.Visible = True
        MonthCalendar2.Focus()
    End Sub

    ''' <summary>
    ''' Opens the installment editor and renames the save button. The '&amp;' makes G its access
    ''' key. Other buttons are disabled through DeshabilitarBotones.
    ''' </summary>
    Private Sub cmdmodificarCuotas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdmodificarCuotas.Click
        Panel2.Visible = True
        Panel2.Enabled = True
        Panel2.Visible = True
        TxtMoneda13.Visible = True
        TxtMoneda15.Visible = True
        Fecha3.Visible = True
        Label12.Visible = True
        Me.cmdGrabar.Text = "&Grabar Mod."
        DeshabilitarBotones()
        TxtMoneda15.Focus()
    End Sub


    ''' <summary>
    ''' Allowed keys come from StringCadena, and anything else is swallowed. Enter moves on only if
    ''' StringCadena contains the carriage return, because the focus jump sits inside the accepted
    ''' branch.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
        Dim lngKey As Short

        lngKey = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(lngKey)) = 0 Then
            lngKey = 0
        Else
            If lngKey = System.Windows.Forms.Keys.Enter Then
                TextBox2.Focus()
            End If
        End If

        If lngKey = 0 Then
            e.Handled = True
        End If
    End Sub


    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox7.Focus()
                e.Handled = True

            Case Keys.Down
                TextBox2.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Reads the calendar's own selection, not the Fecha1 text. Dates up to 31/12/2011 are rejected
    ''' and 01/01/2012 passes.
    ''' </summary>
    Private Sub MonthCalendar1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar1.Validated
        Dim fecha As Date
        fecha = CDate(MonthCalendar1.SelectionStart)
        If Year(fecha) <= 2011 Then
            Mensaje("Los contratos deben ser posteriores al año 2011", Nothing)
            Fecha1.Focus()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs when MonthCalendar2 is validated, but it compares the two text fields, not the calendar
    ''' selection. With a contract date of 10/05/2012, a due date of 09/05/2012 is rejected.
    ''' </summary>
    Private Sub MonthCalendar2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MonthCalendar2.Validated
        If Fecha2.FechaCadena <> "" And Fecha1.FechaCadena <> "" Then
            ' A due date equal to the contract date passes. The comparison is skipped while Fecha1
            ' is empty.
            If CDate(Fecha2.FechaCadena) < CDate(Fecha1.FechaCadena) Then
                Mensaje("La Fecha de Vencimiento debe ser mayor a la Fecha del Contrato", Nothing)
                Fecha2.Focus()
            Else
                Exit Sub
            End If
        Else
        End If
    End Sub
End Class
