' Keeps a form's installment schedule and payment entry in step. The schedule lives in dtDetalle,
' shown in dgDetalle. CargarDetalle fills it from stored rows, and GenerarCuotas rebuilds it from
' the amount, count, first-date and day-step fields. dtDetalle must come from MakeTableDetalle
' before either of them runs. The fields linea and estadoDetalle are shared: a grid click sets
' estadoDetalle to 2, MakeDatasetDetalle then rewrites only row linea, and MakeDatasetDetalle or
' limpiarpago set both back to 0. The payment fields move focus from one to the next on Enter, and
' '*' opens a lookup; detallepago checks every field and then clears them.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports CrystalDecisions.Windows.Forms
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class ContratoAlquileresOtros
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the grid from rows returned for the key in TextBox1.Tag. Each stored CUOTA goes
    ''' through TxtMoneda8.TextoSQL and is read back from TxtMonedaBase, so the grid shows the
    ''' amount in that control's form, not the raw stored value.
    ''' </summary>
    Private Sub CargarDetalle()
        Dim num As Integer
        Dim a As New DataTable

        Dim rowc As DataGridCell
        Dim num_expli As Integer
        a = SentPrestamo.DsRecorrerDetalle(Val(TextBox1.Tag))
        num = 0

        ' Clearing first means Rows(num) below is the row just added in the same pass.
        dtDetalle.Rows.Clear()

        Try
            For num = 0 To a.Rows.Count - 1
                newRow1 = dtDetalle.NewRow()

                TxtMoneda8.TextoSQL(a.Rows(num)("CUOTA"))
                TxtMoneda9.TextoSQL(a.Rows(num).Item("VENCIMIENTO"))
                newRow1("LIN") = num + 1
                dtDetalle.Rows.Add(newRow1)
                dtDetalle.Rows(num)("VENCIMIENTO") = a.Rows(num).Item("VENCIMIENTO")
                dtDetalle.Rows(num)("CUOTA") = TxtMoneda8.TxtMonedaBase

            Next

            MakeStyleDetalle()

            ' The table style is reapplied on each load. A non-empty grid gets its current cell on
            ' the last row; an empty one loses its style and data source.
            If dtDetalle.Rows.Count <> 0 Then

                dgDetalle.DataSource = dtDetalle

                num_expli = dtDetalle.Rows.Count - 1
                rowc = New DataGridCell(num_expli, 0)
                dgDetalle.CurrentCell = rowc
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If
        Catch ex As Exception
            ' The full exception text is shown. The Finally block still disposes the fetched table
            ' and moves focus to cmdNuevo.
            MsgBox(ex.ToString)
        Finally
            a.Dispose()
            cmdNuevo.Focus()
        End Try

    End Sub

    ''' <summary>
    ''' The table name "dtDetalle" must match the MappingName in MakeStyleDetalle, or the grid would
    ''' ignore the column styles. CUOTA and VENCIMIENTO are text columns, so amounts and dates are
    ''' stored in their displayed form.
    ''' </summary>
    Private Sub MakeTableDetalle()
        dtDetalle = New DataTable("dtDetalle")
        Dim col1, col2, col3 As DataColumn
        dtDetalle.Clear()
        col1 = New Data.DataColumn("LIN", GetType(System.Int64))
        col2 = New Data.DataColumn("CUOTA", GetType(System.String))
        col3 = New Data.DataColumn("VENCIMIENTO", GetType(System.String))

        dtDetalle.Columns.Add(col1)
        dtDetalle.Columns.Add(col2)
        dtDetalle.Columns.Add(col3)

    End Sub


    ''' <summary>
    ''' Builds a fresh read-only style with three columns (line number, amount, due date) on each
    ''' call.
    ''' </summary>
    Private Sub MakeStyleDetalle()
        Dim TextCol As DataGridTextBoxColumn
        Dim StyleOrdenCompra As DataGridTableStyle

        ' 1) creamos el table style para la grilla
        StyleOrdenCompra = New DataGridTableStyle()

        ' 2) En la propiedad MappingName indicamos la Tabla
        '     a mostrar
        StyleOrdenCompra.MappingName = "dtDetalle"
        StyleOrdenCompra.AlternatingBackColor = Color.LightGray
        StyleOrdenCompra.AllowSorting = False
        ' With both the style and the grid read-only, a row is changed only through the
        ' TxtMoneda13/TxtMoneda15/Fecha3 fields that MakeDatasetDetalle copies back.
        StyleOrdenCompra.ReadOnly = True

        ' 3) Creamos una columna y mapearla con el dataset
        TextCol = New DataGridTextBoxColumn
        TextCol.MappingName = "LIN"
        TextCol.HeaderText = "Nº"
        TextCol.Width = 40
        ' --- Agregamos esta columna al table style
        StyleOrdenCompra.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.MappingName = "CUOTA"
        TextCol.HeaderText = "Cuota"
        TextCol.Width = 100
        StyleOrdenCompra.GridColumnStyles.Add(TextCol)

        TextCol = New DataGridTextBoxColumn
        TextCol.MappingName = "VENCIMIENTO"
        TextCol.HeaderText = "Vencimiento"
        TextCol.Width = 100

        StyleOrdenCompra.GridColumnStyles.Add(TextCol)

        StyleOrdenCompra.SelectionBackColor = Drawing.Color.PaleGreen
        StyleOrdenCompra.HeaderBackColor = BottomRightColor.Color

        dgDetalle.ReadOnly = True
        ' Agrega la tablestyle a la grilla
        dgDetalle.TableStyles.Clear()
        ' The collection is cleared first because DataGrid rejects a second table style with the
        ' same MappingName.
        dgDetalle.TableStyles.Add(StyleOrdenCompra)

    End Sub

    ''' <summary>
    ''' Works in two modes. If estadoDetalle is 2, it overwrites the single row linea. Otherwise it
    ''' appends TextBox2 installments to an already cleared table and then makes their sum match
    ''' TxtMoneda2.
    ''' </summary>
    Private Sub MakeDatasetDetalle()
        Dim montofinanc As Decimal
        Dim monto As Decimal

        Dim codigo As Decimal
        Dim fechavenc As Date

        Dim diferencia As Decimal
        Dim putear As Decimal

        Dim montoporind As Decimal

        montofinanc = TxtMoneda1.TxtMonedaBase

        monto = TxtMoneda6.TxtMonedaBase

        ' codigo holds the installment count and is later used to reach the last row as codigo -
        ' 1.
        codigo = TextBox2.Text
        fechavenc = CDate(Fecha2.FechaCadena)

        ' The per-installment amount is (financed + TxtMoneda6 charge) / count, computed in Double
        ' and held in TxtMoneda8. An empty count makes CDbl throw, and the error reaches
        ' GenerarCuotas' handler.
        TxtMoneda8.TextoSQL(Convert.ToDouble(montofinanc + monto) / CDbl(TextBox2.Text))


        ' Single-row edit: the line number, amount and due date come from the edit fields. linea
        ' and estadoDetalle are then reset, so the next call regenerates the whole schedule.
        If estadoDetalle = 2 Then

            dtDetalle.Rows(linea).Item("LIN") = TxtMoneda13.Text
            dtDetalle.Rows(linea).Item("CUOTA") = TxtMoneda15.TxtMonedaBase

            dtDetalle.Rows(linea).Item("VENCIMIENTO") = Fecha3.FechaCadena

            linea = 0
            estadoDetalle = 0
        Else

            ' Val of an empty or non-numeric count gives 0, so the loop adds no rows.
            For i = 1 To Val(TextBox2.Text)
                newRow = dtDetalle.NewRow

                newRow("LIN") = i

                dtDetalle.Rows.Add(newRow)

                dtDetalle.Rows(i - 1)("CUOTA") = TxtMoneda8.TxtMonedaBase

                ' The first installment falls on Fecha2. Each later one adds TxtMoneda4 days, so
                ' with a step of 30 the dates go Fecha2, +30, +60 and so on.
                dtDetalle.Rows(i - 1)("VENCIMIENTO") = fechavenc.ToShortDateString
                ' montoporind totals the amounts actually written, so it can be compared with the
                ' target TxtMoneda2.
                montoporind = montoporind + CDbl(TxtMoneda8.TxtMonedaBase)

                fechavenc = fechavenc.AddDays(CDbl(TxtMoneda4.Text))
            Next

            putear = montoporind

            ' Suppose each of 3 rows holds 333.33 and TxtMoneda2 is 1000. The sum 999.99 is short
            ' by 0.01, so row 0 becomes 333.34 and the schedule adds up to 1000.
            If putear < CDec(TxtMoneda2.TxtMonedaBase) Then
                diferencia = Math.Round(TxtMoneda2.TxtMonedaBase - montoporind, canDecimales)
                TxtMoneda8.TextoSQL(CDec(dtDetalle.Rows(0)("CUOTA")) + diferencia)
                dtDetalle.Rows(0)("CUOTA") = TxtMoneda8.TxtMonedaBase
                montoporind = montoporind + diferencia
            ElseIf putear > CDec(TxtMoneda2.TxtMonedaBase) Then
                diferencia = Math.Round(montoporind - TxtMoneda2.TxtMonedaBase, canDecimales)
                dtDetalle.Rows(codigo - 1)("CUOTA") = dtDetalle.Rows(codigo - 1)("CUOTA") - diferencia

                montoporind = montoporind - diferencia
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the table unless this is a single-row edit, builds the rows, restyles the grid, binds
    ''' it and puts the current cell on the last row. The message repeats the count typed in
    ''' TextBox2.
    ''' </summary>
    Private Sub GenerarCuotas()
        Dim rowc As DataGridCell
        Dim num_expli As Integer

        Try

            ' The rows are cleared before regeneration so that index i - 1 in the loop is always
            ' the row just added. A single-row edit (estadoDetalle 2) keeps them.
            If estadoDetalle <> 2 Then dtDetalle.Rows.Clear()
            MakeDatasetDetalle()

            MakeStyleDetalle()
            If dtDetalle.Rows.Count <> 0 Then

                dgDetalle.DataSource = dtDetalle

                num_expli = dtDetalle.Rows.Count - 1
                rowc = New DataGridCell(num_expli, 0)
                dgDetalle.CurrentCell = rowc
            Else
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
            End If

            Principal.Mensaje(Me.TextBox2.Text + " Cuotas generadas...")
        Catch ex As Exception
            ' Any failure, including an empty count, gives only this generic message. Focus then
            ' goes to the payment-type field.
            Principal.Mensaje("Ha ocurrido un error en la generación de Cuotas")
        Finally
            TextBox51.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Interest charge = financed amount × rate% / 100 × number of installments. For example, 1000
    ''' at 2 over 12 installments gives 1000 × 2 / 100 × 12 = 240. The result goes into TxtMoneda6,
    ''' which MakeDatasetDetalle adds to the financed amount before dividing.
    ''' </summary>
    Private Sub Cuota()
        Dim montofinanc As Decimal
        Dim monto As Decimal

        Dim cantidad As Integer


        montofinanc = TxtMoneda1.TxtMonedaBase

        cantidad = CInt(Val(TextBox2.Text))

        ' With a zero rate the charge stays 0, so TxtMoneda6 is reset rather than keeping an older
        ' value.
        monto = 0
        If TxtMoneda3.Text <> 0 Then
            monto = montofinanc * CDec(TxtMoneda3.Text) / 100 * cantidad
        End If

        TxtMoneda6.TextoSQL(monto)

    End Sub

    ''' <summary>
    ''' Moves focus off the grid while it scrolls: to the save button when saving is enabled,
    ''' otherwise to cmdNuevo.
    ''' </summary>
    Private Sub dgDetalle_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDetalle.Scroll
        If cmdGrabar.Enabled = True Then
            Me.cmdGrabar.Focus()
        Else
            Me.cmdNuevo.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Only in editing mode (cmdGrabar enabled): the hit test finds the row under the pointer,
    ''' which becomes linea. estadoDetalle is set to 2 so that the next generation rewrites only
    ''' that row. CargarLineaCuotas then loads the row for editing.
    ''' </summary>
    Private Sub dgDetalle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgDetalle.MouseUp
        If cmdGrabar.Enabled = True Then
            Dim lineatemp As Integer

            Try

                Dim grid As DataGrid
                grid = DirectCast(sender, DataGrid)
                Dim hti As DataGrid.HitTestInfo
                hti = grid.HitTest(e.X, e.Y)
                lineatemp = linea
                linea = hti.Row
                dgDetalle.Select(hti.Row)
                estadoDetalle = 2

                CargarLineaCuotas()
            Catch ex As Exception
                ' The old linea is restored on failure. estadoDetalle stays at 2 if the failure
                ' came from CargarLineaCuotas.
                linea = lineatemp
            Finally
                TxtMoneda15.Focus()
            End Try
        Else
            Me.cmdNuevo.Focus()

        End If
    End Sub

    ''' <summary>
    ''' Shows or hides Panel1 on each click.
    ''' </summary>
    Private Sub cmdpagos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Panel1.Visible = True Then
            Panel1.Visible = False

        Else
            Panel1.Visible = True
        End If
    End Sub

    Private Sub Volcar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Volcar2.Click
        detallepago()
    End Sub

    ''' <summary>
    ''' Runs only while saving is enabled and the payment type is EFE or CHE. The throwaway label
    ''' receives the looked-up description, which is copied into TextBox24. After that, TIPOEGRESO
    ''' must have entries numbered 10 and 11 for this company; a result of 0 means one is missing
    ''' and sends focus back.
    ''' </summary>
    Private Sub TextBox51_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox51.Validated
        Dim label As New Windows.Forms.Label
        Dim mensaje As String
        Dim msgS As String
        label.Text = ""

        If cmdGrabar.Enabled = True And (TextBox51.Text = "EFE" Or TextBox51.Text = "CHE") Then
            mensaje = funcion.validacion_codigo_tabla_dependiente(Me.cmdGrabar, TextBox51, label, "CODTIPOPAGO", "TIPOPAGO", "DESTIPOPAGO", "NUMTIPOPAGO", EmpCodigo)
            Principal.Mensaje(mensaje)
            TextBox24.Text = label.Text
            msgS = funcion.Validar_Tabla("CODTIPOEGRESO", "TIPOEGRESO", "NUMTIPOEGRESO", 10, EmpCodigo)
            If msgS = 0 Then
                Principal.Mensaje("Debe crear un Tipo de Egreso para ADELANTO, con Codigo = 10 ")
                TextBox51.Focus()
                Exit Sub
            End If
            msgS = funcion.Validar_Tabla("CODTIPOEGRESO", "TIPOEGRESO", "NUMTIPOEGRESO", 11, EmpCodigo)
            If msgS = 0 Then
                Principal.Mensaje("Debe crear un Tipo de Egreso para ADELANTO COMISION, con Codigo = 11 ")
                TextBox51.Focus()
                Exit Sub
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resolves the currency code into its description in TextBox25, then calls MonedaCotizacion.
    ''' </summary>
    Private Sub TextBox50_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox50.Validated
        Dim label As New Windows.Forms.Label
        Dim mensaje As String

        label.Text = ""

        mensaje = funcion.validacion_codigo_tabla_dependiente(Me.cmdGrabar, TextBox50, label, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", EmpCodigo)
        Principal.Mensaje(mensaje)
        TextBox25.Text = label.Text
        MonedaCotizacion()


    End Sub

    ''' <summary>
    ''' Loads the two selling rates for the currency key in TextBox50.Tag on date Fecha1 and binds
    ''' them to TxtMoneda11 and TxtMoneda10.
    ''' </summary>
    Private Sub MonedaFormaPago()
        Try
            Dim tablaCot As New DataSet

            tablaCot = funcion.Moneda_Cotizacion(EmpCodigo, TextBox50.Tag, Fecha1.FechaCadena)

            ' Old bindings are removed first because a control cannot hold two bindings on its
            ' Text property.
            TxtMoneda11.DataBindings.Clear()
            TxtMoneda10.DataBindings.Clear()

            TxtMoneda11.DataBindings.Add(New Binding("Text", tablaCot, "Table.Cotizacion1Venta"))
            TxtMoneda10.DataBindings.Add(New Binding("Text", tablaCot, "Table.Cotizacion2Venta"))

            ' Passing the bound text back through TextoSQL reformats it in the control's own
            ' format.
            TxtMoneda11.TextoSQL((TxtMoneda11.Text))
            TxtMoneda10.TextoSQL((TxtMoneda10.Text))

        Catch
        Finally
            ' Errors are swallowed by the empty Catch, so a failed lookup shows up only as an
            ' empty rate and this message.
            If TxtMoneda11.Text.Length = 0 Or TxtMoneda10.Text.Length = 0 Then
                Principal.Mensaje("No existe una cotización cargada para la fecha " & Fecha1.FechaCadena & " , por favor ingrese una")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks, in order, payment type, currency, amount, both rates and, for CHE or EFE, the bank
    ''' or cash box in TextBox4. The first missing value gets a message and focus, and the method
    ''' exits. When all are present, Total and AgregarNuevoPago run, and the entry fields are
    ''' cleared for the next payment.
    ''' </summary>
    Sub detallepago()
        If TextBox51.Text.Length = 0 Then
            Principal.Mensaje("Ingrese Forma de Pago")
            TextBox51.Focus()
            Exit Sub
        End If

        If TextBox50.Text.Length = 0 Then
            Principal.Mensaje("Ingrese la Moneda")
            TextBox50.Focus()
            Exit Sub
        End If

        If TxtMoneda14.Text.Length = 0 Then
            Principal.Mensaje("Ingrese Importe de Forma de Pago")
            TxtMoneda14.Focus()
            Exit Sub
        End If

        If TxtMoneda11.Text.Length = 0 Then
            Principal.Mensaje("Ingrese Cotizacion")
            TxtMoneda11.Focus()
            Exit Sub
        End If

        If TxtMoneda10.Text.Length = 0 Then
            Principal.Mensaje("Ingrese Cotizacion")
            TxtMoneda10.Focus()
            Exit Sub
        End If

        Select Case TextBox51.Text
            Case "CHE"
                If TextBox4.Text.Length = 0 Then
                    Principal.Mensaje("Ingrese el Banco")
                    TextBox4.Focus()
                    Exit Sub
                End If

            ' For cash payments the cash-box field may still be hidden, so it is shown before
            ' focus is given to it.
            Case "EFE"
                If TextBox4.Text.Length = 0 Then
                    Principal.Mensaje("Ingrese la Caja Correspondiente")
                    Label13.Visible = True
                    TextBox4.Visible = True
                    TextBox4.Focus()
                    Exit Sub
                End If
        End Select

        Total()
        AgregarNuevoPago()
        TextBox51.Focus()
    End Sub

    Sub AgregarNuevoPago()
        limpiarpago()
        Me.TextBox51.Focus()

    End Sub
    ''' <summary>
    ''' Clears the single-installment edit fields that MakeDatasetDetalle copies back in edit mode.
    ''' </summary>
    Sub limpiarcuota()
        TxtMoneda13.Text = ""
        TxtMoneda15.Text = ""
        Fecha3.Text = ""
    End Sub

    Sub AgregarNuevaCuota()
        limpiarcuota()
        TxtMoneda15.Focus()

    End Sub
    ''' <summary>
    ''' Besides clearing and hiding the payment and cheque fields, it resets linea and
    ''' estadoDetalle. Any pending single-row grid edit is dropped, so the next generation rebuilds
    ''' the whole schedule.
    ''' </summary>
    Private Sub limpiarpago()
        Me.TextBox50.Text = ""
        TextBox51.Text = ""
        TextBox24.Text = ""
        TextBox25.Text = ""
        TxtMoneda11.Text = ""
        TxtMoneda10.Text = ""
        TxtMoneda14.Text = ""
        TxtMoneda12.Text = ""
        Me.Label22.Text = "Total "

        TextBox4.Text = ""
        TextBox8.Text = ""
        TextBox11.Text = ""
        TextBox13.Text = ""
        TextBox14.Text = ""

        linea = 0
        estadoDetalle = 0

        TextBox4.Visible = False
        TextBox8.Visible = False
        TextBox11.Visible = False
        TextBox13.Visible = False
        TextBox14.Visible = False
        Label13.Visible = False
        Label3.Visible = False
        Label61.Visible = False
        Label63.Visible = False
        Label64.Visible = False

    End Sub


    ''' <summary>
    ''' Sets TxtMoneda12 to 0. The remaining amount worked out in TextBox51_KeyPress therefore
    ''' equals the full TxtMoneda2 total.
    ''' </summary>
    Private Sub Total()
        Dim montopago As Decimal

        montopago = 0
        TxtMoneda12.TextoSQL(montopago)
    End Sub

    ''' <summary>
    ''' Characters not found in StringCadena are swallowed by setting Handled. Enter moves to the
    ''' currency field. '*' opens the payment-type lookup and copies the key, number and description
    ''' when the key returned is non-zero; the '*' itself is then swallowed.
    ''' </summary>
    Private Sub TextBox51_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox51.KeyPress
        Dim pago As Decimal
        Dim Key As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                TextBox50.Focus()
            End If

            If Key = 42 Then

                Buscar_Tabla("TIPOPAGO", "DESTIPOPAGO", "CODTIPOPAGO", "NUMTIPOPAGO", "Buscar Tipos de Pagos", "", "", "", "", "", "", "", "", "", "", "", "")

                If Campo_clave_tablas <> 0 Then
                    TextBox51.Tag = Campo_clave_tablas
                    TextBox51.Text = (Campo_numero_tablas)
                    TextBox24.Text = Campo_descripcion_tablas
                End If

                Key = 0
            End If
            ' Every accepted key presets the payment amount to TxtMoneda2 - TxtMoneda12. For
            ' example, 1000 - 0 gives 1000.
            MonedaPago()
            pago = CDec(TxtMoneda2.TxtMonedaBase) - CDec(TxtMoneda12.TxtMonedaBase)
            TxtMoneda14.TextoSQL(pago)
        End If

        If Key = 0 Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Same filter and lookup pattern as the payment-type field. Enter moves to the amount, and
    ''' every accepted key reloads the exchange rates through MonedaFormaPago.
    ''' </summary>
    Private Sub TextBox50_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox50.KeyPress
        Dim Key As Short = Asc(e.KeyChar)

        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0

        Else
            If Key = 13 Then
                TxtMoneda14.Focus()

            End If


            If Key = 42 Then
                Buscar_Tabla("MONEDA", "DESMONEDA", "CODMONEDA", "NUMMONEDA", "Buscar Monedas", "", "", "", "", "", "", "", "", "", "", "", "")
                If Campo_clave_tablas <> 0 Then
                    TextBox50.Tag = Campo_clave_tablas
                    TextBox50.Text = (Campo_numero_tablas)
                    TextBox25.Text = Campo_descripcion_tablas

                End If

                Key = 0
            End If
            MonedaFormaPago()

        End If
        If Key = 0 Then
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Enter moves focus to TextBox4 and then lets verificaformapago reveal the fields for the
    ''' payment type.
    ''' </summary>
    Private Sub TxtMoneda14_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtMoneda14.KeyPress
        Dim Key As Short = Asc(e.KeyChar)


        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                TextBox4.Focus()
                verificaformapago()
            End If
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' CHE shows the bank and cheque fields. In edit mode they are only blanked; otherwise
    ''' LimpiarCheque runs and the date and the TextBox14 value get defaults. EFE shows only the
    ''' cash-box field and, in edit mode, also blanks the cheque fields.
    ''' </summary>
    Private Sub verificaformapago()
        Dim tpago As String
        tpago = TextBox51.Text.Trim
        Select Case tpago
            Case "CHE"
                If estadoDetalle = 2 Then
                    TextBox4.Visible = True
                    TextBox8.Visible = True
                    TextBox11.Visible = True
                    TextBox13.Visible = True
                    TextBox14.Visible = True
                    Label60.Visible = True
                    Label61.Visible = True
                    Label63.Visible = True
                    Label64.Visible = True
                    TextBox4.Text = ""
                    TextBox8.Text = ""
                    TextBox11.Text = ""
                    TextBox13.Text = ""
                    TextBox14.Text = ""
                    TextBox4.Focus()
                Else
                    LimpiarCheque()
                    TextBox4.Focus()
                    TextBox13.Text = Now.ToShortDateString
                    TextBox14.Text = Label7.Text
                End If


            Case "EFE"

                If estadoDetalle = 2 Then
                    Label13.Visible = True
                    TextBox4.Visible = True
                    TextBox4.Text = ""
                    TextBox8.Text = ""
                    TextBox11.Text = ""
                    TextBox13.Text = ""
                    TextBox14.Text = ""
                    TextBox4.Focus()
                Else
                    Label13.Visible = True
                    TextBox4.Visible = True
                    TextBox4.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Blanks the bank and cheque fields, makes them and their labels visible, and focuses the
    ''' first one.
    ''' </summary>
    Private Sub LimpiarCheque()
        TextBox4.Text = ""
        TextBox8.Text = ""
        TextBox11.Text = ""
        TextBox13.Text = ""
        TextBox14.Text = ""
        TextBox4.Visible = True
        TextBox8.Visible = True
        TextBox11.Visible = True
        TextBox13.Visible = True
        TextBox14.Visible = True
        Label13.Visible = True
        Label3.Visible = True
        Label61.Visible = True
        Label63.Visible = True
        Label64.Visible = True

        TextBox4.Focus()
    End Sub


    ''' <summary>
    ''' Enter moves to TextBox8. '*' opens the bank lookup for CHE and the cash-box lookup for any
    ''' other type.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox4.KeyPress

        Dim Key As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                TextBox8.Focus()
            End If


            If Key = 42 Then

                If TextBox51.Text = "CHE" Then

                    Buscar_Tabla("BANCO", "DESBANCO", "CODBANCO", "NUMBANCO", "Buscar Bancos", "", "", "", "", "", "", "", "", "", "", "", "")
                    If Campo_clave_tablas <> 0 Then
                        TextBox4.Tag = Campo_clave_tablas
                        TextBox4.Text = (Campo_numero_tablas)
                    End If
                Else

                    Buscar_Tabla("CAJA", "NUMEROCAJA", "NUMCAJA", "NUMEROCAJA", "Buscar Caja", "", "", "", "", "", "", "", "", "", "", "", "")
                    If Campo_clave_tablas <> 0 Then
                        TextBox4.Tag = Campo_clave_tablas
                        TextBox4.Text = (Campo_numero_tablas)
                    End If

                End If
                Key = 0
            End If

            ' For cash, each accepted key checks TextBox4 against CAJA and stores the key found in
            ' Tag; "0" means no match. KeyPress fires before the typed character is inserted, so
            ' the check sees the text as it was before this key. A valid cash box makes
            ' detallepago run, which clears the payment fields.
            If TextBox51.Text = "EFE" Then
                TextBox4.Tag = funcion.Validar_Tabla("NUMCAJA", "CAJA", "NUMEROCAJA", TextBox4.Text, EmpCodigo)
                If TextBox4.Tag = "0" Then
                    Principal.Mensaje("La Caja Ingresada no es valida. Verifique")
                    TextBox4.Focus()
                    Exit Sub
                Else
                    detallepago()
                End If
            End If

            Total()
        End If
        If Key = 0 Then
            e.Handled = True
        End If
    End Sub

End Class
