''' <summary>
''' A Windows Forms filter form that gathers lot-number, start-date, end-date and movement-date
''' ranges plus a currency and exchange rate, turns them into SQL condition fragments, and opens one
''' of three report variants in a viewer form. On load it clears the inputs, sets the captions,
''' restores the window state and gradient colours from ElriVo.xml, and then calls
''' ConfiguracionProduccion. On closing it writes the window state and colours back to the same
''' file. The Mostrar button runs Validaciones, then ArmarCondicion, then
''' ControlCargaOrdenProduccion, in that order, because the report call reads the condition fields
''' that ArmarCondicion fills. Enter and the arrow keys move focus around a fixed cycle of fields,
''' and "*" opens a lookup or shows a field message.
''' </summary>
Public Class RangoProduccionPolloCuentaContable

    ''' <summary>
    ''' Company, lot and start/end date filters built by ArmarCondicion; every fragment starts with
    ''' " AND ", so the whole string can be appended to an existing WHERE clause.
    ''' </summary>
    Dim condiciones As String = ""
    ''' <summary>
    ''' Movement-date filter kept apart from condiciones because it tests an unqualified FECHA
    ''' column; it stays empty when neither Fecha5 nor Fecha6 holds a date.
    ''' </summary>
    Dim condicionesMovimiento As String = ""
    ''' <summary>
    ''' Colour names come from Color.Name and are read back with ColorDesdeNombre, so they
    ''' round-trip between sessions.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Set by DecimalMoneda to either 0 or CANDECIMALESIMPORTE, depending on the DECIMALES column
    ''' of the selected currency.
    ''' </summary>
    Dim canDecimales As Integer

    ''' <summary>
    ''' Refresh forces OnPaintBackground to redraw the gradient with the new colour; the colour
    ''' names are kept so _Closing can write them to ElriVo.xml.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged

        'Disparo del Evento Repaint, evidentemente una estupida.
        Me.Refresh()
        'Con esto basta para mantener la solidez de los cambios
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    ''' <summary>
    ''' Paints a diagonal gradient from the top-left colour to the bottom-right colour over the
    ''' whole client area in place of the plain background.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

        Dim brush As Brush = Nothing

        Try

            ' LinearGradientBrush throws on an empty rectangle, for example when the client area
            ' has zero width or height; the empty Catch swallows that and any painting error,
            ' leaving the background unpainted.
            brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, ClientRectangle)

        Catch

        Finally

            ' The brush stays Nothing when its constructor threw, so it is disposed only if it was
            ' created.
            If brush IsNot Nothing Then
                brush.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' A resize changes ClientRectangle, so the gradient must be repainted across the new size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the running assembly. Load throws if the file is
    ''' missing. Each "add" element under configuration/Usuario must carry both key and value
    ''' attributes.
    ''' </summary>
    Private Sub Configuraciones()

        ' The settings file is looked up next to the running assembly, not in the working
        ' directory.
        Dim asm As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()

        Dim stringPathAsm As String = asm.Location

        Dim stringPathFolder As String = stringPathAsm
        stringPathFolder = System.IO.Path.GetDirectoryName(stringPathAsm)

        ' Creacion del Objeto Fichero predeterminado de configuraciones 
        Dim ConfigFile As New System.IO.FileInfo(stringPathFolder + "\ElriVo.xml")

        ' Creacion del Documento para Plasmar el contenido de el fichero de Configuraciones.
        Dim ConfigDocument As New System.Xml.XmlDocument()
        ConfigDocument.Load(ConfigFile.FullName)

        Dim nodo As System.Xml.XmlNode

        ' If configuration or Usuario is absent, Item returns Nothing and the For Each throws,
        ' which aborts _Load before ConfiguracionProduccion runs.
        For Each nodo In ConfigDocument.Item("configuration").Item("Usuario")

            If nodo.Name = "add" Then

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion") Then
                    ' Only the exact value "1" maximises the form; any other value, including an
                    ' empty one, gives a normal window.
                    If (nodo.Attributes.GetNamedItem("value").Value = "1") Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1") Then
                    ' Setting the control colours here may raise ColorChanged, which repaints the
                    ' form and copies the names into Color1 and Color2.
                    Me.TopLeftColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2") Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If


            End If

        Next


    End Sub

    ''' <summary>
    ''' Uses the same file and the same three keys as Configuraciones; it changes values of existing
    ''' add elements only, so a key missing from the file is never created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim asm As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()

        Dim stringPathAsm As String = asm.Location

        Dim stringPathFolder As String = stringPathAsm
        stringPathFolder = System.IO.Path.GetDirectoryName(stringPathAsm)

        ' Creacion del Objeto Fichero predeterminado de configuraciones 
        Dim ConfigFile As New System.IO.FileInfo(stringPathFolder + "\ElriVo.xml")

        ' Creacion del Documento para Plasmar el contenido de el fichero de Configuraciones.
        Dim ConfigDocument As New System.Xml.XmlDocument()
        ConfigDocument.Load(ConfigFile.FullName)

        Dim nodo As System.Xml.XmlNode

        For Each nodo In ConfigDocument.Item("configuration").Item("Usuario")

            If nodo.Name = "add" Then

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion") Then

                    ' Any state other than Maximized, minimised included, is stored as "0", so the
                    ' next load opens a normal window.
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If

                End If

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1") Then

                    nodo.Attributes.GetNamedItem("value").Value = Color1

                End If

                If (nodo.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2") Then

                    nodo.Attributes.GetNamedItem("value").Value = Color2

                End If

            End If

        Next

        ' Rewrites the whole document; an error here surfaces while the form is closing.
        ConfigDocument.Save(ConfigFile.FullName)

    End Sub

    ''' <summary>
    ''' Attached to the form's KeyPress in Texto; Esc (27) closes the form, which also raises
    ''' _Closing and saves the settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 27 Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Blanks every criterion and then restores defaults; MonedaPredeterminada must come after the
    ''' text boxes are cleared, or the default currency and rate would be wiped again.
    ''' </summary>
    Sub Limpiar()

        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.TextBox3.Text = ""
        Me.TxtMoneda1.Text = ""

        Me.Label2.Text = ""
        Me.Label4.Text = ""
        Me.Label11.Text = ""

        Me.Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha3.ResetText()
        Fecha4.ResetText()
        Fecha5.ResetText()
        Fecha6.ResetText()

        ' Resets the shared lookup result so a stale key from an earlier search is not read as a
        ' new selection.
        MdBuscador.Campo_clave_tablas = 0
        MonedaPredeterminada()

        ' These defaults give Formato 1 and the daily report in ControlCargaOrdenProduccion.
        Me.FlatRadioButton1.Checked = True
        Me.FlatRadioButton3.Checked = True
        Me.FlatCheckBox1.Checked = False

        Me.TextBox1.Focus()

    End Sub

    Sub Texto()

        Label1.Text = "Desde Lote Nº"
        Label3.Text = "Hasta Lote Nº"

        Label5.Text = "Desde Inicio"
        Label6.Text = "Hasta Inicio"

        Label7.Text = "Desde Fin"
        Label8.Text = "Hasta Fin"

        Label9.Text = "Moneda"
        Label10.Text = "Cotización"

        Label12.Text = "Desde Movimiento"
        Label13.Text = "Hasta Movimiento"

        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"

        Tool.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool.SetToolTip(cmdLimpiar, "Limpia todos los criterios de seleccion")

        ' AddHandler adds one more handler on each call, so Texto is expected to run once, as it
        ' does from _Load.
        AddHandler KeyPress, AddressOf Salir

    End Sub

    ''' <summary>
    ''' Limpiar runs before Configuraciones, so a missing settings file still leaves the inputs
    ''' cleared with the default currency loaded.
    ''' </summary>
    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Principal.AsignarEventos(Me)

        Limpiar()
        Texto()

        Configuraciones()

        ConfiguracionProduccion()

        cmdMostrar.Focus()

    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click

        ' ArmarCondicion and the report run only after every range has passed its check.
        If Validaciones() Then
            ArmarCondicion()
            ControlCargaOrdenProduccion()
        End If

    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        ' Characters not found in StringCadena are reduced to 0 and swallowed; "*" reaches the
        ' lookup only if StringCadena contains it, since otherwise it has already become 0.
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Me.TextBox2.Focus()
            End If
        End If
        If KeyAscii = 42 Then

            ' Opens the shared lookup over SUCURSAL rows whose description contains LOTE; the
            ' chosen code, number and description come back through the Campo_* values, and a key
            ' of 0 means nothing was picked.
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Lote", "DESSUCURSAL LIKE '%LOTE%' AND CODEMPRESA =", "", "", "", "", "", "", "", "", "", "", "")

            If Not Campo_clave_tablas = 0 Then
                Me.TextBox1.Tag = Campo_clave_tablas
                Me.TextBox1.Text = Campo_numero_tablas
                Me.Label2.Text = Campo_descripcion_tablas
            End If

            ' Zeroing the key keeps the "*" itself from being typed into the box.
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Me.Fecha1.Focus()
            End If
        End If
        If KeyAscii = 42 Then

            ' Same lookup as TextBox1, filling the upper bound of the lot range and its
            ' description.
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Lote", "DESSUCURSAL LIKE '%LOTE%' AND CODEMPRESA = ", "", "", "", "", "", "", "", "", "", "", "")

            If Not Campo_clave_tablas = 0 Then
                Me.TextBox2.Tag = Campo_clave_tablas
                Me.TextBox2.Text = Campo_numero_tablas
                Me.Label4.Text = Campo_descripcion_tablas
            End If

            KeyAscii = 0
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Enter moves to the next date field, and "*" shows the date control's own message; neither
    ''' key is marked handled here.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Fecha2.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje)
        End If

    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Fecha3.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje)
        End If

    End Sub

    Private Sub Fecha3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha3.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Fecha4.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha3.Mensaje)
        End If

    End Sub

    Private Sub Fecha4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha4.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Fecha5.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha4.Mensaje)
        End If

    End Sub

    Private Sub Fecha5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha5.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Fecha6.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha5.Mensaje)
        End If

    End Sub

    Private Sub Fecha6_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha6.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            TextBox3.Focus()
        End If

        If KeyAscii = 42 Then
            Mensaje(Fecha6.Mensaje)
        End If

    End Sub

    ''' <summary>
    ''' Unlike the lot boxes, this field has no StringCadena filter, so any typed character is
    ''' accepted and only "*" is swallowed.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Me.TxtMoneda1.Focus()
        End If

        If KeyAscii = 42 Then
            ' Currency lookup with no extra filter; a pick sets the currency code in Tag, which
            ' MonedaCotizacion and the report read.
            Buscar_Tabla("MONEDA", "DESMONEDA", "CODMONEDA", "NUMMONEDA", "Buscar Moneda", "", "", "", "", "", "", "", "", "", "", "", "")

            If Not Campo_clave_tablas = 0 Then
                Me.TextBox3.Tag = Campo_clave_tablas
                Me.TextBox3.Text = Campo_numero_tablas
                Me.Label11.Text = Campo_descripcion_tablas
            End If

            e.Handled = True
        End If

        ' KeyAscii is never reset in this handler, so this only catches a typed NUL character.
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Enter jumps straight to the Mostrar button, ending the Enter chain that starts at TextBox1.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            Me.cmdMostrar.Focus()
        End If

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Up and Down walk a closed cycle, TextBox1, TextBox2, Fecha1 to Fecha6, TextBox3, TxtMoneda1,
    ''' and back to TextBox1, so Up here wraps to the last field.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.TxtMoneda1.Focus()
            Case Keys.Down
                Me.TextBox2.Focus()
        End Select

    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.TextBox1.Focus()
            Case Keys.Down
                Me.Fecha1.Focus()
        End Select

    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.TextBox2.Focus()
            Case Keys.Down
                Me.Fecha2.Focus()
        End Select

    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha1.Focus()
            Case Keys.Down
                Me.Fecha3.Focus()
        End Select

    End Sub

    Private Sub Fecha3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha3.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha2.Focus()
            Case Keys.Down
                Me.Fecha4.Focus()
        End Select

    End Sub

    Private Sub Fecha4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha4.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha3.Focus()
            Case Keys.Down
                Me.Fecha5.Focus()
        End Select

    End Sub

    Private Sub Fecha5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha5.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha4.Focus()
            Case Keys.Down
                Me.Fecha6.Focus()
        End Select

    End Sub

    Private Sub Fecha6_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha6.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha5.Focus()
            Case Keys.Down
                Me.TextBox3.Focus()
        End Select

    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.Fecha6.Focus()
            Case Keys.Down
                Me.TxtMoneda1.Focus()
        End Select

    End Sub

    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown

        Select Case e.KeyCode

            Case Keys.Up
                Me.TextBox3.Focus()
            Case Keys.Down
                Me.TextBox1.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Both strings are rebuilt from scratch on each call, so repeated clicks on Mostrar do not
    ''' pile up old filters.
    ''' </summary>
    Private Sub ArmarCondicion()

        condiciones = " AND PP.CODEMPRESA = " & EmpCodigo & " "
        condicionesMovimiento = ""

        ' Each range gives one of three shapes: both bounds, lower only, or upper only. For
        ' example, with EmpCodigo 3, TextBox1 "0005" and TextBox2 empty, condiciones becomes " AND
        ' PP.CODEMPRESA = 3  AND L.NUMSUCURSAL >= '0005' ".
        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            ' Single quotes are doubled so a quote typed by the user stays inside the SQL string
            ' literal.
            condiciones = condiciones & " AND L.NUMSUCURSAL >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND L.NUMSUCURSAL <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & " AND L.NUMSUCURSAL >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & " AND L.NUMSUCURSAL <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        'CONDICION DE FECHA DE INICIO.

        If Not Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
            ' FechaCadena only decides whether a bound is present; the SQL receives the control's
            ' Text, which the server must be able to CAST to DATETIME. BETWEEN includes both ends.
            condiciones = condiciones & " AND PP.FECHAINICIO BETWEEN CAST('" & Fecha1.Text.Trim.Replace("'", "''") & "' AS DATETIME) AND CAST('" & Fecha2.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        If Not Fecha1.FechaCadena = "" And Fecha2.FechaCadena = "" Then
            condiciones = condiciones & " AND PP.FECHAINICIO >= CAST('" & Fecha1.Text.Trim.Replace("'", "''") & "'AS DATETIME) "
        End If

        If Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
            condiciones = condiciones & " AND PP.FECHAINICIO <= CAST('" & Fecha2.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        'CONDICION DE FECHA DE FIN. 

        If Not Fecha3.FechaCadena = "" And Not Fecha4.FechaCadena = "" Then
            condiciones = condiciones & " AND PP.FECHAFIN BETWEEN CAST('" & Fecha3.Text.Trim.Replace("'", "''") & "' AS DATETIME) AND CAST('" & Fecha4.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        If Not Fecha3.FechaCadena = "" And Fecha4.FechaCadena = "" Then
            condiciones = condiciones & " AND PP.FECHAFIN >= CAST('" & Fecha3.Text.Trim.Replace("'", "''") & "'AS DATETIME) "
        End If

        If Fecha3.FechaCadena = "" And Not Fecha4.FechaCadena = "" Then
            condiciones = condiciones & " AND PP.FECHAFIN <= CAST('" & Fecha4.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        ' The movement range uses the same three shapes but goes into the separate movement
        ' string.
        If Not Fecha5.FechaCadena = "" And Not Fecha6.FechaCadena = "" Then
            condicionesMovimiento = condicionesMovimiento & " AND FECHA BETWEEN CAST('" & Fecha5.Text.Trim.Replace("'", "''") & "' AS DATETIME) AND CAST('" & Fecha6.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        If Not Fecha5.FechaCadena = "" And Fecha6.FechaCadena = "" Then
            condicionesMovimiento = condicionesMovimiento & " AND FECHA >= CAST('" & Fecha5.Text.Trim.Replace("'", "''") & "'AS DATETIME) "
        End If

        If Fecha5.FechaCadena = "" And Not Fecha6.FechaCadena = "" Then
            condicionesMovimiento = condicionesMovimiento & " AND FECHA <= CAST('" & Fecha6.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If


    End Sub

    ''' <summary>
    ''' Returns False on the first range whose upper bound is below its lower bound, showing a
    ''' message and focusing the offending upper-bound field; ranges with a missing bound are not
    ''' checked.
    ''' </summary>
    Function Validaciones() As Boolean

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            ' This is a string comparison on the untrimmed text, so "9" against "10" is rejected
            ' because "9" sorts after "1", even though 9 is below 10 numerically.
            If TextBox1.Text > TextBox2.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If

        If Not Fecha1.FechaCadena = "" And Not Fecha2.FechaCadena = "" Then
            ' Equal dates pass; only an upper date strictly earlier than the lower one is
            ' rejected.
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha desde debe ser Menor")
                Fecha2.Focus()
                Return False
            End If
        End If

        If Not Fecha3.FechaCadena = "" And Not Fecha4.FechaCadena = "" Then
            If Fecha4.FechaDate < Fecha3.FechaDate Then
                Mensaje("La fecha desde debe ser Menor")
                Fecha4.Focus()
                Return False
            End If
        End If

        If Not Fecha5.FechaCadena = "" And Not Fecha6.FechaCadena = "" Then
            If Fecha6.FechaDate < Fecha5.FechaDate Then
                Mensaje("La fecha desde debe ser Menor")
                Fecha6.Focus()
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Chooses the format, the discount flag and the report variant from the option controls, then
    ''' feeds the condition strings built by ArmarCondicion into the matching data call and shows
    ''' the result in a new maximised viewer.
    ''' </summary>
    Sub ControlCargaOrdenProduccion()

        Dim Formato As Integer
        Dim Descontar As Integer

        ' Any state other than FlatRadioButton1 gives Formato 2.
        If FlatRadioButton1.Checked = True Then
            Formato = 1
        Else
            Formato = 2
        End If

        If FlatCheckBox1.Checked Then
            Descontar = 1
        Else
            Descontar = 0
        End If

        ' A new viewer is created on each click, so earlier reports stay open in their own
        ' windows.
        Ver = New VerInformes()

        ' FlatRadioButton3 selects the daily variant, FlatRadioButton4 the plain one, and anything
        ' else the monthly one; all three take the same argument list.
        If FlatRadioButton3.Checked = True Then

            reporte = New Reportes.infProduccionPolloCuentaContableDiario()

            ' The lot and date texts travel alongside the conditions, while Fecha5 and Fecha6
            ' reach the query only through condicionesMovimiento.
            reporte.SetDataSource(informe.infProduccionPolloCuentaContableDiario(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, Fecha3.Text, Fecha4.Text, Me.TextBox3.Tag, LABEL11.Text, TXTMONEDA1.TXTMONEDABASE, condiciones, condicionesMovimiento, CODPOLLITO, CODPOLLO, Formato, Descontar))

        Else

            If FlatRadioButton4.Checked = True Then

                reporte = New Reportes.infProduccionPolloCuentaContable()

                reporte.SetDataSource(informe.infProduccionPolloCuentaContable(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, Fecha3.Text, Fecha4.Text, Me.TextBox3.Tag, LABEL11.Text, TXTMONEDA1.TXTMONEDABASE, condiciones, condicionesMovimiento, CODPOLLITO, CODPOLLO, Formato, Descontar))

            Else

                reporte = New Reportes.infProduccionPolloCuentaContableMensual()

                reporte.SetDataSource(informe.infProduccionPolloCuentaContableMensual(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, Fecha3.Text, Fecha4.Text, Me.TextBox3.Tag, LABEL11.Text, TXTMONEDA1.TXTMONEDABASE, condiciones, condicionesMovimiento, CODPOLLITO, CODPOLLO, Formato, Descontar))


            End If

        End If

        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()

    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Whatever message descripcion_rango returns for the lot number is shown through Mensaje.
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))

    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))

    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
    End Sub

    Private Sub Fecha3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha3.Validated
        Mensaje(Fecha3.Mensaje)
    End Sub

    Private Sub Fecha4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha4.Validated
        Mensaje(Fecha4.Mensaje)
    End Sub

    ''' <summary>
    ''' Refreshes the currency description and sets Tag to the code looked up from the typed number;
    ''' an emptied field falls back to the default currency, otherwise the decimals and today's rate
    ''' are reloaded for the new currency.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated

        Mensaje(funcion.descripcion_rango(TextBox3, Label11, "NUMMONEDA", "MONEDA", "DESMONEDA", EmpCodigo))
        TextBox3.Tag = funcion.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", TextBox3.Text.Trim, EmpCodigo)

        If TextBox3.Text = "" Then
            MonedaPredeterminada()
        Else
            DecimalMoneda()
            MonedaCotizacion()
        End If


    End Sub

    ''' <summary>
    ''' Loads the default currency and binds its description, number and code to the first row of
    ''' the result's "Table" table, then sets decimals and the rate for it.
    ''' </summary>
    Private Sub MonedaPredeterminada()

        Try

            Dim dsMonedaPredeteminada As New DataSet
            dsMonedaPredeteminada = funcion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", EmpCodigo, "PRIORIDAD")


            ' WinForms throws if a second binding targets the same property, so old bindings must
            ' be cleared before this runs again from Limpiar or TextBox3_Validated.
            Me.TextBox3.DataBindings.Clear()
            Me.Label11.DataBindings.Clear()

            Me.Label11.DataBindings.Add(New Binding("Text", dsMonedaPredeteminada, "Table.DESMONEDA"))
            Me.TextBox3.DataBindings.Add(New Binding("Text", dsMonedaPredeteminada, "Table.NUMMONEDA"))
            Me.TextBox3.DataBindings.Add(New Binding("Tag", dsMonedaPredeteminada, "Table.CODMONEDA"))

            DecimalMoneda()
            MonedaCotizacion()

        Catch

        Finally

            If Me.TextBox3.Text = "" Then
                Mensaje("No existe una moneda predeterminada, por favor ingrese una")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Fills TxtMoneda1 with today's purchase rate for the currency code in TextBox3.Tag; the rate
    ''' date is always today, whatever dates the filters hold.
    ''' </summary>
    Private Sub MonedaCotizacion()
        Try
            Try
                Dim dsCotizacion As New DataSet()
                dsCotizacion = funcion.Moneda_Cotizacion(EmpCodigo, Me.TextBox3.Tag, Now.ToShortDateString)

                Me.TXTMONEDA1.DataBindings.Clear()
                ' The binding is added only to copy the first row's value into Text, then removed
                ' at once, so later edits by the user are not tied to the data set.
                Me.TXTMONEDA1.DataBindings.Add(New Binding("Text", dsCotizacion, "Table.Cotizacion1Compra"))

                Me.TXTMONEDA1.DataBindings.Clear()
                ' The bound text is passed to the control's TextoSQL after the binding is gone, so
                ' the value stays in place afterwards.
                Me.TXTMONEDA1.TextoSQL(Me.TXTMONEDA1.Text)

            Catch ex As Exception
                ' Errors are shown in full, and the Finally still runs, so an empty field also
                ' gets the missing-rate message.
                MsgBox(ex.ToString)
            End Try
        Finally
            If TxtMoneda1.Text.Length = 0 Then
                Mensaje("No existe una cotización cargada para la fecha " & Now.ToShortDateString & " , por favor ingrese una")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets two separate things: the display decimals of the rate box from the company setting, and
    ''' canDecimales from the selected currency's DECIMALES value, where only the string "0" means
    ''' none.
    ''' </summary>
    Private Sub DecimalMoneda()

        If funcion.DecimalPrincipal(EmpCodigo) = False Then
            TXTMONEDA1.TxtMonedaDecimales = 0
        Else
            TXTMONEDA1.TxtMonedaDecimales = CANDECIMALESIMPORTE
        End If

        If funcion.Descripcion_Tabla("DECIMALES", "MONEDA", "NUMMONEDA", Me.TextBox3.Text, EmpCodigo) = "0" Then
            canDecimales = 0
        Else
            canDecimales = CANDECIMALESIMPORTE
        End If

    End Sub

End Class
