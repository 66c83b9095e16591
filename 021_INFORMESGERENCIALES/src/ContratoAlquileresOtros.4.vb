' Handles the record-level work of a contract form: deleting a contract, moving through the
' contract list, searching for a contract, loading it into the controls, and guiding keyboard
' entry and field validation. Navigation and a successful search both end by reading the
' contract's description rows through SentPrestamo.DsRecorrerDescripcion. Those rows are bound to
' the controls only long enough to copy the values in, and then unbound so the controls can be
' edited freely. Enter and the arrow keys move focus along a fixed chain of fields, and "*"
' (character 42) opens a lookup or shows a date message. While cmdGrabar is enabled, validating
' the interest field recomputes the total and regenerates the installment grid.
Partial Public Class ContratoAlquileresOtros
    Inherits System.Windows.Forms.Form


#Region " CODIGO NO GENERADO POR EL DISEÑADOR DE WINDOWS FORMS "



#End Region



#Region "Menu Principal"

    ''' <summary>
    ''' Deletes the contract whose key is in TextBox1.Tag, after a warning if installments were
    ''' already processed and after an explicit confirmation. Every value passed to
    ''' SentPrestamo.Eliminar is read from the controls, so they must still hold the loaded contract
    ''' when this runs.
    ''' </summary>
    Private Sub Eliminar()

        ' Counts the installments of this contract and company whose amount differs from their
        ' remaining balance, meaning some payment has been applied. Any result other than "0"
        ' raises a warning that the user may override. The result passes through CDec before CStr,
        ' so a non-numeric result throws instead of being treated as zero.
        If CStr(CDec(funcion.Descripcion_Tabla("'') AS NADA, ISNULL(COUNT(NUMEROCUOTA),0", "CONTRATOSDETALLE PD " & _
                                         "INNER JOIN CONTRATOS PP ON PD.CODCONTRATO = PP.CODCONTRATO", _
                                         "PD.IMPORTECUOTA <> PD.SALDOCUOTA AND " & _
                                         "PD.CODCONTRATO =  " & TextBox1.Tag & "  AND " & _
                                         "CODEMPRESA = " & EmpCodigo & " --------", " ", 1))) <> "0" Then

            ' Answering No abandons the deletion. Answering Yes still leads to the normal
            ' confirmation below, so the user confirms twice.
            If MsgBox("¿Este Contrato posee 1 o mas cuotas procesadas desea continuar?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Préstamos") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' Val of an empty or zero Tag gives 0, meaning no contract is loaded, so nothing is
        ' deleted; the processed-installment check above has already run by then.
        If Val(TextBox1.Tag) <> 0 Then

            Dim msg As New frmMensaje
            msg.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            msg.ShowDialog()

            If msg.DialogResult = DialogResult.Yes Then

                ' Returns True on success. Arguments are positional and must keep this order; the
                ' empty string fills one position that no control on this form supplies.
                If SentPrestamo.Eliminar(CLng(Val(TextBox1.Tag)), RTrim(TextBox1.Text), Fecha1.FechaCadena, CLng(Val(TextBox3.Tag)), _
                                         CLng(Val(TextBox7.Tag)), TxtMoneda5.TxtMonedaBase, TxtMoneda7.TxtMonedaBase, _
                                         RTrim(TextBox2.Text), TxtMoneda1.TxtMonedaBase, "", _
                                         TxtMoneda3.TxtMonedaBase, TxtMoneda6.TxtMonedaBase, TxtMoneda2.TxtMonedaBase, _
                                         Fecha2.FechaCadena, SucCodigo, UsuCodigo, EmpCodigo) Then
                    Limpiar()

                    ' CargarDatos is set before VerificarDatos is called, so that call runs with
                    ' the flag raised.
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If
            End If
        End If

        ' Focus returns to cmdNuevo whether the deletion succeeded, failed or was cancelled.
        cmdNuevo.Focus()
    End Sub

    ''' <summary>
    ''' Each navigation method calls VerificarDatos first, then moves the BindingContext position of
    ''' dtCodigo, then reloads the controls for the new current row through AsignarDataBinds.
    ''' </summary>
    Private Sub Primero()
        VerificarDatos()
        BindingContext(dtCodigo).Position = 0

        AsignarDataBinds()
    End Sub

    Private Sub Anterior()
        VerificarDatos()
        ' Going below position 0 is harmless, because the CurrencyManager clamps Position to the
        ' valid range, so on the first record this stays there.
        BindingContext(dtCodigo).Position -= 1

        AsignarDataBinds()
    End Sub

    Private Sub Siguiente()
        VerificarDatos()
        BindingContext(dtCodigo).Position += 1

        AsignarDataBinds()
    End Sub

    Private Sub Ultimo()
        VerificarDatos()
        ' Count - 1 selects the last row; with 10 rows the position becomes 9.
        BindingContext(dtCodigo).Position = BindingContext(dtCodigo).Count - 1

        AsignarDataBinds()
    End Sub

    Private Sub Buscar()
        ' Opens the contract lookup over contracts joined with their details and providers,
        ' restricted to the current company, with aggregated columns so that each contract yields
        ' one row. The chosen key comes back in Campo_clave_tablas.
        Buscar_Tabla("CONTRATOS PE INNER JOIN CONTRATOSDETALLE PD ON PE.CODCONTRATO = PD.CODCONTRATO " & _
                     "INNER JOIN PROVEEDOR E ON PE.CODPROVEEDOR = E.CODPROVEEDOR", _
                     "MAX(LTRIM(RTRIM(E.APELLIDO)+ ' ' + RTRIM(E.NOMBRE)))", "MAX(PE.CODCONTRATO)", "MAX(CAST(PE.NUMCONTRATO AS VARCHAR))", _
                     "Buscar Contrato", "PE.CODEMPRESA = ", "PE.CODCONTRATO", "", _
                     "CONVERT(VARCHAR(10), MAX(PE.FECHACONTRATO), 103)", "Fecha Contrato", "", "", "", "", "", "", "")


        ' A key of 0 means nothing was chosen. Otherwise the key is stored in TextBox1.Tag so
        ' Eliminar and later loads act on the found contract.
        If Campo_clave_tablas <> 0 Then
            TextBox1.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(CLng(Campo_clave_tablas))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Removes every binding from the form and from each control that the load methods bind. It
    ''' runs before binding because adding a second binding to the same property throws. It runs
    ''' again after loading so the controls stop writing back into dtDescripcion.
    ''' </summary>
    Private Sub LimpiarDatabinds()

        DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()
        Label7.DataBindings.Clear()
        TextBox5.DataBindings.Clear()
        TextBox7.DataBindings.Clear()
        Label11.DataBindings.Clear()
        Fecha1.DataBindings.Clear()
        Fecha2.DataBindings.Clear()
        TxtMoneda1.DataBindings.Clear()
        TxtMoneda2.DataBindings.Clear()
        TxtMoneda3.DataBindings.Clear()
        TxtMoneda6.DataBindings.Clear()
        TxtMoneda5.DataBindings.Clear()
        TxtMoneda7.DataBindings.Clear()
    End Sub

    Private Sub AsignarDataBinds()

        LimpiarDatabinds()
        ' The Tag binding to dtCodigo's current row supplies the contract key used for the
        ' description query just below.
        TextBox1.DataBindings.Add(New Binding("Tag", dtCodigo, "CODCONTRATO"))

        dtDescripcion.Rows.Clear()
        ' Val turns an empty Tag into 0.
        dtDescripcion = SentPrestamo.DsRecorrerDescripcion(CLng(Val(TextBox1.Tag)))
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCONTRATO"))
        Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHACONTRATO"))
        TextBox3.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODPROVEEDOR"))
        TextBox3.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMPROVEEDOR"))
        Label7.DataBindings.Add(New Binding("Text", dtDescripcion, "PROVEEDOR"))
        TxtMoneda5.DataBindings.Add(New Binding("Text", dtDescripcion, "COTIZACION1"))
        TxtMoneda7.DataBindings.Add(New Binding("Text", dtDescripcion, "COTIZACION2"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", dtDescripcion, "MONTO"))
        TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "CANTIDADCUOTAS"))
        Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "PRIMERVENCIMIENTO"))
        TxtMoneda3.DataBindings.Add(New Binding("Text", dtDescripcion, "PORINTERES"))
        TxtMoneda6.DataBindings.Add(New Binding("Text", dtDescripcion, "INTERES"))
        TxtMoneda2.DataBindings.Add(New Binding("Text", dtDescripcion, "TOTAL"))

        TextBox7.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODMONEDA"))
        TextBox7.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMMONEDA"))
        Label11.DataBindings.Add(New Binding("Text", dtDescripcion, "DESMONEDA"))

        TextBox5.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODTIPOFLUJODET"))
        ' These lookups read TextBox5.Tag right after it is bound, relying on the binding having
        ' already pushed CODTIPOFLUJODET into it. Label19 is filled directly and never bound.
        TextBox5.Text = funcion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", CStr(TextBox5.Tag), EmpCodigo)
        Label19.Text = funcion.Descripcion_Tabla("DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", CStr(TextBox5.Tag), EmpCodigo)

        ' DecimalMoneda runs after TextBox7.Tag holds the contract's currency. Each amount field
        ' is then passed its own text back through TextoSQL.
        DecimalMoneda()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        TxtMoneda2.TextoSQL(TxtMoneda2.Text)
        TxtMoneda3.TextoSQL(TxtMoneda3.Text)
        TxtMoneda5.TextoSQL(TxtMoneda5.Text)
        TxtMoneda6.TextoSQL(TxtMoneda6.Text)
        TxtMoneda7.TextoSQL(TxtMoneda7.Text)
        ' Unbinding keeps the copied values in the controls but detaches them from dtDescripcion,
        ' so edits do not flow back and the next load starts clean.
        LimpiarDatabinds()

        ' CargarDetalle runs last, once the header fields are filled.
        CargarDetalle()

    End Sub

    ''' <summary>
    ''' Loads the same fields as AsignarDataBinds, but keyed by the given contract key instead of
    ''' dtCodigo's current row, and without binding TextBox1.Tag; Buscar sets that Tag beforehand.
    ''' Any change to the binding list has to be made in both methods.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)

        LimpiarDatabinds()

        dtDescripcion.Clear()
        dtDescripcion = SentPrestamo.DsRecorrerDescripcion(parametro)
        TextBox1.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMCONTRATO"))
        Fecha1.DataBindings.Add(New Binding("Text", dtDescripcion, "FECHACONTRATO"))
        TextBox3.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODPROVEEDOR"))
        TextBox3.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMPROVEEDOR"))
        Label7.DataBindings.Add(New Binding("Text", dtDescripcion, "PROVEEDOR"))
        TxtMoneda5.DataBindings.Add(New Binding("Text", dtDescripcion, "COTIZACION1"))
        TxtMoneda7.DataBindings.Add(New Binding("Text", dtDescripcion, "COTIZACION2"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", dtDescripcion, "MONTO"))
        TextBox2.DataBindings.Add(New Binding("Text", dtDescripcion, "CANTIDADCUOTAS"))
        Fecha2.DataBindings.Add(New Binding("Text", dtDescripcion, "PRIMERVENCIMIENTO"))
        TxtMoneda3.DataBindings.Add(New Binding("Text", dtDescripcion, "PORINTERES"))
        TxtMoneda6.DataBindings.Add(New Binding("Text", dtDescripcion, "INTERES"))
        TxtMoneda2.DataBindings.Add(New Binding("Text", dtDescripcion, "TOTAL"))

        TextBox7.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODMONEDA"))
        TextBox7.DataBindings.Add(New Binding("Text", dtDescripcion, "NUMMONEDA"))
        Label11.DataBindings.Add(New Binding("Text", dtDescripcion, "DESMONEDA"))

        TextBox5.DataBindings.Add(New Binding("Tag", dtDescripcion, "CODTIPOFLUJODET"))
        TextBox5.Text = funcion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", CStr(TextBox5.Tag), EmpCodigo)
        Label19.Text = funcion.Descripcion_Tabla("DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", CStr(TextBox5.Tag), EmpCodigo)

        DecimalMoneda()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        TxtMoneda2.TextoSQL(TxtMoneda2.Text)
        TxtMoneda3.TextoSQL(TxtMoneda3.Text)
        TxtMoneda5.TextoSQL(TxtMoneda5.Text)
        TxtMoneda6.TextoSQL(TxtMoneda6.Text)
        TxtMoneda7.TextoSQL(TxtMoneda7.Text)
        LimpiarDatabinds()

        CargarDetalle()

    End Sub

    ''' <summary>
    ''' Accepts only digits, backspace, Enter and "*"; any other key is swallowed by setting
    ''' Handled. Enter moves to Fecha1, and "*" passes through with no action here.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        Const StringValido As String = "0123456789" & vbBack & Chr(13) & Chr(42)

        If InStr(StringValido, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then Fecha1.Focus()
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' Keys are not filtered here. Enter moves on to TextBox3, and "*" shows Fecha1.Mensaje.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then TextBox3.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje)
        End If

    End Sub



    ''' <summary>
    ''' Characters missing from StringCadena are suppressed. "*" opens the provider lookup, and a
    ''' non-zero choice fills the key, the provider number and the full name.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox7.Focus()

            If KeyAscii = 42 Then

                Buscar_Tabla("PROVEEDOR", "APELLIDO", "CODPROVEEDOR", "NUMPROVEEDOR", "Buscar Proveedor", "", "", "", "NOMBRE", "Nombre", "", "", "", "", "", "", "")

                If Campo_clave_tablas <> 0 Then
                    TextBox3.Tag = Campo_clave_tablas
                    TextBox3.Text = Campo_numero_tablas
                    Label7.Text = funcion.Descripcion_Tabla("RTRIM(APELLIDO) + ' ' + RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", CStr(Val(Campo_clave_tablas)), EmpCodigo)
                End If

                ' Zeroing KeyAscii after the lookup marks the key handled, so "*" never lands in
                ' the text.
                KeyAscii = 0
            End If
        End If


        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Filters by StringCadena, and Enter moves on to TxtMoneda1.
    ''' </summary>
    Private Sub Textbox7_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox7.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TxtMoneda1.Focus()
        End If

        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Filters by StringCadena, and Enter moves on to Fecha2.
    ''' </summary>
    Private Sub Textbox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then Fecha2.Focus()
        End If


        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter moves on to TxtMoneda4, and "*" shows Fecha2.Mensaje.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then TxtMoneda4.Focus()

        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If

    End Sub

    ''' <summary>
    ''' Filters by StringCadena, and Enter moves on to TxtMoneda3.
    ''' </summary>
    Private Sub TxtMoneda4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TxtMoneda3.Focus()
        End If

        If KeyAscii = 0 Then e.Handled = True

    End Sub

    ''' <summary>
    ''' Filters by StringCadena, and Enter moves on to TextBox5.
    ''' </summary>
    Private Sub TxtMoneda3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox5.Focus()
        End If

        If KeyAscii = 0 Then e.Handled = True
    End Sub


    ''' <summary>
    ''' The Up/Down handlers link TextBox1, Fecha1, TextBox3 and TextBox7, then TextBox2, Fecha2,
    ''' TxtMoneda4 and TxtMoneda3, with TxtMoneda3 and TextBox1 joined end to end. Setting Handled
    ''' stops the control's own handling of the arrow keys.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda3.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha1.Focus()
                e.Handled = True

        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox3.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox7.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox7_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox7.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda1.Focus()
                e.Handled = True
        End Select
    End Sub


    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda1.Focus()
                e.Handled = True
            Case Keys.Down
                Fecha2.Focus()
                e.Handled = True

        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda4.Focus()
                e.Handled = True

        End Select
    End Sub

    Private Sub TxtMoneda4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
                e.Handled = True
            Case Keys.Down
                TxtMoneda3.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TxtMoneda3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda4.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox1.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Shows the control's message, then rejects any contract year up to and including 2011: 2011
    ''' fails and 2012 passes. On rejection focus returns to the field, but the value stays.
    ''' </summary>
    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)

        If Fecha1.Text.Trim() <> "" Then
            If Year(CDate(Fecha1.FechaCadena)) <= 2011 Then
                Mensaje("Los contratos deben ser posteriores al año 2011")
                Fecha1.Focus()
            Else
            End If
        Else
        End If
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)

        ' An empty first due date or contract date skips the check. A date equal to the contract
        ' date passes, because only a strictly earlier date is rejected.
        If (Fecha2.FechaCadena <> "") And Fecha1.FechaCadena <> "" Then
            ' A rejected due date keeps its value; focus is only sent back to the field.
            If CDate(Fecha2.FechaCadena) < CDate(Fecha1.FechaCadena) Then
                Mensaje("La Fecha de Vencimiento debe ser mayor a la Fecha del Contrato")
                Fecha2.Focus()
            Else
            End If
        Else
        End If

    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        ' Checks the typed provider number against PROVEEDOR for this company and fills Label7;
        ' cmdGrabar is passed along with it.
        Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdGrabar, TextBox3, Label7, "CODPROVEEDOR", "PROVEEDOR", "LTRIM(APELLIDO +' '+ NOMBRE)", "NUMPROVEEDOR", CStr(EmpCodigo)))
    End Sub

    Private Sub TextBox7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox7.Validated
        Mensaje(funcion.validacion_codigo_tabla_dependiente(cmdGrabar, TextBox7, Label11, "CODMONEDA", "MONEDA", "DESMONEDA", "NUMMONEDA", CStr(EmpCodigo)))
        ' A non-empty currency code refreshes the decimal places and the exchange rates, and a
        ' blank one falls back to MonedaPredeterminada.
        If TextBox7.Text.Trim() <> "" Then
            DecimalMoneda()
            MonedaCotizacion()
        Else
            MonedaPredeterminada()
        End If

    End Sub

    Private Sub TxtMoneda3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtMoneda3.Validated
        ' Recalculation happens only while cmdGrabar is enabled. A blank interest rate clears the
        ' installment grid and stops.
        If (cmdGrabar.Enabled) Then
            If TxtMoneda3.Text = "" Then

                dtDetalle.Rows.Clear()
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
                Exit Sub
            End If

            ' Cuota runs first, so the total below reads TxtMoneda1 and TxtMoneda6 as they stand
            ' after it.
            Cuota()

            ' Example: an amount of 1000 and interest of 150 give 1150, which is written into
            ' TxtMoneda2.
            Dim res3 As Decimal = CDec(TxtMoneda1.TxtMonedaBase) + CDec(TxtMoneda6.TxtMonedaBase)

            TxtMoneda2.TextoSQL(CStr(res3))

            ' GenerarCuotas runs only after the total is set, and then the installment panel and
            ' its fields are shown.
            GenerarCuotas()

            Panel2.Visible = True
            TxtMoneda13.Visible = True
            TxtMoneda15.Visible = True
            Fecha3.Visible = True
            Label12.Visible = True

        End If

    End Sub


    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        ' While editing, a blank total clears the grid. A count that Val reads as 0, such as "0",
        ' "" or "abc", shows a warning and sends focus back to the count.
        If (cmdGrabar.Enabled) Then
            If TxtMoneda2.Text = "" Then

                dtDetalle.Rows.Clear()
                dgDetalle.TableStyles.Clear()
                dgDetalle.DataSource = Nothing
                Exit Sub
            End If

            If Val(TextBox2.Text) = 0 Then
                Mensaje("Debe Indicar la cantidad de cuotas que se Generaran")
                TextBox2.Focus()
            Else
            End If

        Else
        End If
    End Sub


End Class
