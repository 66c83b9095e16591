''' <summary>
''' A form that gathers ranges of sucursal, production date and production number, plus a currency
''' and its quote, checks them, and opens a production report in a new viewer window. The Mostrar
''' button runs Validaciones, then ArmarCondicion, which fills the shared condiciones field, then
''' ProduccionMatadero, which picks one of four report classes from two pairs of radio buttons.
''' Enter and the arrow keys move focus around the inputs in a fixed cycle, and '*' in the sucursal,
''' production and currency boxes opens a Buscar_Tabla lookup. Window state and the two gradient
''' colours are read from ElriVo.xml during Load and written back on Closing.
''' </summary>
Public Class RangoProduccionMatadero

    ''' <summary>
    ''' SQL fragment rebuilt in full by ArmarCondicion on every Mostrar click and read by
    ''' ProduccionMatadero. It starts with "AND", so it only works when appended after an existing
    ''' condition.
    ''' </summary>
    Private condiciones As String = ""
    ''' <summary>
    ''' Colour names written back to ElriVo.xml by _Closing. ColorChanged is the only code here that
    ''' assigns them.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
    ''' <summary>
    ''' Set by DecimalMoneda to 0 when the selected currency's DECIMALES column is "0", otherwise to
    ''' CANDECIMALESIMPORTE.
    ''' </summary>
    Private canDecimales As Integer
#Region "Configuraciones de la pantalla"
    ''' <summary>
    ''' The colour names are stored rather than the Color values because Configuraciones restores
    ''' them with ColorDesdeNombre. Refresh repaints the gradient with the new colour.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        ' Color.Name is the known colour name, such as Red, or a hexadecimal ARGB string for other
        ' colours. Whatever text is stored here is what ColorDesdeNombre receives on the next
        ' load.
        Refresh()
        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()
    End Sub

    ''' <summary>
    ''' Replaces the default background with a diagonal gradient from TopLeftColor to
    ''' BottomRightColor, and does not call the base method. LinearGradientBrush throws when the
    ''' client rectangle has zero width or height, as when the window is minimised. The empty Catch
    ''' swallows that case, so nothing is painted.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim GradientBrush As Brush = Nothing

        Try
            GradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush( _
            Me.ClientRectangle, TopLeftColor.Color, _
            BottomRightColor.Color, _
            System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)

            e.Graphics.FillRectangle(GradientBrush, ClientRectangle)
        Catch
        Finally
            ' GradientBrush stays Nothing if the constructor threw, so the check keeps Dispose
            ' from failing. The brush is disposed on every paint.
            If Not GradientBrush Is Nothing Then
                GradientBrush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is computed from the whole ClientRectangle. Without a full Refresh, a resize
    ''' would repaint only the newly exposed strips, and the old gradient would be left in place.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml from the folder of the executing assembly. The file must exist and have
    ''' configuration/Usuario. Every "add" child needs "key" and "value" attributes. Nothing here
    ''' catches a failure, and this runs during Load. Only keys already present are applied; a
    ''' missing key leaves the designer defaults.
    ''' </summary>
    Private Sub Configuraciones()
        Dim xMiDirectorio As System.Reflection.Assembly
        Dim xMiArchivoInfo As System.IO.FileInfo
        Dim lee As Xml.XmlNode

        ' ==>Obtenemos la ruta en la que estamos trabajando
        xMiDirectorio = System.Reflection.Assembly.GetExecutingAssembly()
        ' Location is the full path of the executing assembly file. GetDirectoryName strips the
        ' file name, so ElriVo.xml is looked up beside the executable, whatever the current
        ' directory is.
        Dim Path As String = xMiDirectorio.Location
        Path = System.IO.Path.GetDirectoryName(Path)

        '==> Creamos una nueva instancia al archivo
        xMiArchivoInfo = New System.IO.FileInfo(Path & "\ElriVo.xml")

        Dim dxXmlDoc As New Xml.XmlDocument
        dxXmlDoc.Load(xMiArchivoInfo.FullName)
        ' The default indexer returns the first child element with that name. The loop visits
        ' every child of Usuario in document order, so if a key repeats, the last matching entry
        ' wins.
        For Each lee In dxXmlDoc("configuration")("Usuario")
            ' Non-element children, such as XML comments (named "#comment"), fail this test and
            ' are skipped without touching their attributes.
            If lee.Name = "add" Then
                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion" Then
                    ' Only the exact text "1" maximises the window. "0", an empty string or any
                    ' other value gives Normal.
                    If lee.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1" Then
                    TopLeftColor.Color = ColorDesdeNombre(lee.Attributes.GetNamedItem("value").Value.ToString)
                End If

                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2" Then
                    BottomRightColor.Color = ColorDesdeNombre(lee.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones: it walks the same nodes and overwrites the value attribute of the
    ''' three known keys, then saves the whole document back to the same file. Keys absent from the
    ''' file are not added, so a setting with no entry in ElriVo.xml is never persisted. No
    ''' exception is caught here, so a missing file or a failed save surfaces while the form is
    ''' closing.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim xMiDirectorio As System.Reflection.Assembly
        Dim xMiArchivoInfo As System.IO.FileInfo
        Dim lee As Xml.XmlNode

        ' ==>Obtenemos la ruta en la que estamos trabajando
        xMiDirectorio = System.Reflection.Assembly.GetExecutingAssembly()
        Dim Path As String = xMiDirectorio.Location
        Path = System.IO.Path.GetDirectoryName(Path)

        '==> Creamos una nueva instancia al archivo
        xMiArchivoInfo = New System.IO.FileInfo(Path & "\ElriVo.xml")

        Dim dxXmlDoc As New Xml.XmlDocument
        dxXmlDoc.Load(xMiArchivoInfo.FullName)
        For Each lee In dxXmlDoc("configuration")("Usuario")
            If lee.Name = "add" Then
                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion" Then
                    ' A minimised window is not Maximized, so closing it while minimised stores
                    ' "0" and the form reopens as Normal.
                    If WindowState = FormWindowState.Maximized Then
                        lee.Attributes.GetNamedItem("value").Value = "1"

                    Else
                        lee.Attributes.GetNamedItem("value").Value = "0"

                    End If
                End If

                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1" Then
                    lee.Attributes.GetNamedItem("value").Value = Color1
                End If

                If lee.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2" Then
                    lee.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' The document is saved even if no key matched, which rewrites the file with the same
        ' content.
        dxXmlDoc.Save(xMiArchivoInfo.FullName)
    End Sub

    ''' <summary>
    ''' Attached to the form's KeyPress by Texto. The form itself receives key presses aimed at
    ''' child controls only when its KeyPreview property is on. Escape (27) closes the form, which
    ''' raises _Closing and saves the settings.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 27 Then Me.Close()
    End Sub
#End Region
  
    ''' <summary>
    ''' Returns every criterion to its starting state: empty ranges, an empty Fecha1, Fecha2 set to
    ''' today, the default currency, and the first option of each radio pair. FlatRadioButton1
    ''' selects detail, FlatRadioButton3 selects the non-monthly report, and FlatRadioButton5 gives
    ''' TipoVenta 1.
    ''' </summary>
    Public Sub Limpiar()
        TextBox1.Text = ""
        TextBox2.Text = ""
        TextBox3.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TxtMoneda1.Text = ""
        Label2.Text = ""
        Label4.Text = ""
        Label11.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        ' Fecha2 must hold today's date before MonedaPredeterminada runs, because MonedaCotizacion
        ' looks up the quote for Fecha2.Text.
        Fecha2.Text = Now.ToShortDateString()
        ' The KeyPress handlers treat a nonzero Campo_clave_tablas after Buscar_Tabla as a picked
        ' row. Zeroing it here keeps a key from an earlier lookup from counting as a new pick.
        Campo_clave_tablas = 0
        MonedaPredeterminada()
        FlatRadioButton1.Checked = True
        FlatRadioButton3.Checked = True
        FlatRadioButton5.Checked = True
        TextBox1.Focus()
    End Sub

    Public Sub Texto()
        Label1.Text = "Desde Sucursal"
        Label3.Text = "Hasta Sucursal"
        Label5.Text = "Desde Fecha"
        Label6.Text = "Hasta Fecha"
        Label7.Text = "Desde Número"
        Label8.Text = "Hasta Número"
        Label9.Text = "Moneda"
        Label10.Text = "Cotización"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
        Tool.SetToolTip(Me.cmdMostrar, "Muestra el Informe")
        Tool.SetToolTip(Me.cmdLimpiar, "Limpia todos los criterios de seleccion")
        ' Each call adds another handler. Load calls Texto once, so Escape closes the form once.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub


    ''' <summary>
    ''' The order matters. Limpiar loads the default currency and quote before Configuraciones
    ''' applies the saved window state and colours. An exception from Configuraciones ends Load
    ''' before ConfiguracionProduccion runs and before focus moves to cmdMostrar.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Principal.AsignarEventos(Me)
        Limpiar()
        Texto()
        Call Configuraciones()
        Call ConfiguracionProduccion()
        cmdMostrar.Focus()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' ArmarCondicion must run before ProduccionMatadero. Otherwise the report would get the
    ''' condiciones left by the previous click, or the empty initial value.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            ProduccionMatadero()
        End If
    End Sub

#Region "KeyPress"
    ''' <summary>
    ''' A key missing from StringCadena is zeroed and swallowed. So '*' (42) reaches the lookup and
    ''' Enter moves to TextBox2 only if StringCadena contains them. After a pick, Tag holds the key,
    ''' Text holds the number and Label2 holds the description. The '*' itself is never typed into
    ''' the box.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox2.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Not Campo_clave_tablas = 0 Then
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                Label2.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as TextBox1_KeyPress, for the upper sucursal bound. Enter moves on to Fecha1
    ''' and the description goes to Label4.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then Fecha1.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Not Campo_clave_tablas = 0 Then
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_numero_tablas
                Label4.Text = Campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then Fecha2.Focus()
        ' For the date boxes, '*' opens no lookup. It only passes the control's own Mensaje text
        ' to Mensaje, and the character is not marked as handled.
        If KeyAscii = 42 Then Call Mensaje(Fecha1.Mensaje, Nothing)
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then TextBox4.Focus()
        If KeyAscii = 42 Then Call Mensaje(Fecha2.Mensaje, Nothing)
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' Only digits, '*', Enter and Backspace pass; any other key is swallowed.
        If InStr("0123456789*" & vbCr & vbBack, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox5.Focus()
        End If
        If KeyAscii = 42 Then
            ' The lookup lists production rows joined to their sucursal, with extra columns for
            ' date and sucursal. Only the production number is copied into Text, because
            ' ArmarCondicion and Validaciones use the text and not a key.
            Buscar_Tabla("PRODUCCIONMATADERO PM INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PM.CODSUCURSAL", "RTRIM(NUMPRODUCCION) + ' - ' + RTRIM(S.DESSUCURSAL)", "CODPRODUCCION", "RTRIM(NUMPRODUCCION)", "Buscar Producción de Mataderos", "PM.CODEMPRESA = ", "", "", "CONVERT(VARCHAR(10), FECHAPRODUCCION,103)", "Fecha", "RTRIM(S.NUMSUCURSAL) + ' ' + RTRIM(S.DESSUCURSAL)", "Sucursal", "", "", "", "", "")
            If Not Campo_clave_tablas = 0 Then
                TextBox4.Text = Campo_numero_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same filter and lookup as TextBox4_KeyPress, for the upper production number. Enter moves on
    ''' to TextBox3.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If InStr("0123456789*" & vbCr & vbBack, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then TextBox3.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("PRODUCCIONMATADERO PM INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PM.CODSUCURSAL", "RTRIM(NUMPRODUCCION) + ' - ' + RTRIM(S.DESSUCURSAL)", "CODPRODUCCION", "RTRIM(NUMPRODUCCION)", "Buscar Producción de Mataderos", "PM.CODEMPRESA = ", "", "", "CONVERT(VARCHAR(10), FECHAPRODUCCION,103)", "Fecha", "RTRIM(S.NUMSUCURSAL) + ' ' + RTRIM(S.DESSUCURSAL)", "Sucursal", "", "", "", "", "")
            If Not Campo_clave_tablas = 0 Then
                TextBox5.Text = Campo_numero_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other boxes, no character filter applies, so any key is typed. Only '*' is
    ''' handled: it opens the currency lookup and sets Tag to the currency key, which
    ''' ProduccionMatadero later passes on.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Then TxtMoneda1.Focus()
        If KeyAscii = 42 Then
            Buscar_Tabla("MONEDA", "DESMONEDA", "CODMONEDA", "NUMMONEDA", "Buscar Moneda", "", "", "", "", "", "", "", "", "", "", "", "")
            If Not Campo_clave_tablas = 0 Then
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = Campo_numero_tablas
                Label11.Text = Campo_descripcion_tablas
            End If
            e.Handled = True
        End If
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)
        ' TxtMoneda1 is the last input, so Enter jumps straight to cmdMostrar.
        If KeyAscii = 13 Then cmdMostrar.Focus()
        If KeyAscii = 0 Then e.Handled = True
    End Sub
#End Region

#Region "KeyDown"
    ''' <summary>
    ''' The arrow-key handlers form a ring in the same order as Enter: TextBox1, TextBox2, Fecha1,
    ''' Fecha2, TextBox4, TextBox5, TextBox3, TxtMoneda1, then back to TextBox1. Up walks the ring
    ''' backwards, so Up from TextBox1 wraps to TxtMoneda1.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TxtMoneda1.Focus()
            Case Keys.Down : TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TextBox1.Focus()
            Case Keys.Down : Fecha1.Focus()
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TextBox2.Focus()
            Case Keys.Down : Fecha2.Focus()
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Fecha1.Focus()
            Case Keys.Down : TextBox4.Focus()
        End Select
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : Fecha2.Focus()
            Case Keys.Down : TextBox5.Focus()
        End Select
    End Sub

    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TextBox4.Focus()
            Case Keys.Down : TextBox3.Focus()
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TextBox5.Focus()
            Case Keys.Down : TxtMoneda1.Focus()
        End Select
    End Sub

    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up : TextBox3.Focus()
            Case Keys.Down : TextBox1.Focus()
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Doubles each single quote so the value stays inside a quoted SQL literal. For example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function EscaparTexto(ByVal valor As String) As String
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds condiciones from three optional ranges. With both ends filled, it adds &gt;= and
    ''' &lt;= (BETWEEN for dates). With one end filled, it adds only that bound. With neither, it
    ''' adds no clause. The date tests read FechaCadena, but Fecha.Text is what goes into CAST, so
    ''' SQL Server parses the date text under its own date settings. For example, with EmpCodigo 3,
    ''' TextBox1 "01" and the rest empty, the result is "AND PM.CODEMPRESA = 3 AND S.NUMSUCURSAL
    ''' &gt;= '01' ".
    ''' </summary>
    Private Sub ArmarCondicion()
        ' Assigning rather than appending discards the previous click's condition. EmpCodigo is
        ' concatenated without quotes, so it goes in as a number.
        condiciones = "AND PM.CODEMPRESA = " & EmpCodigo & " "
        '==> Sucursal
        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            '==> Si introdujo desde y hasta
            condiciones = condiciones & "AND S.NUMSUCURSAL >= '" & EscaparTexto(TextBox1.Text.Trim) & "' AND S.NUMSUCURSAL <= '" & EscaparTexto(TextBox2.Text.Trim) & "' "
        ElseIf TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length = 0 Then
            '==> Si introdujo desde
            condiciones = condiciones & "AND S.NUMSUCURSAL >= '" & EscaparTexto(TextBox1.Text.Trim) & "' "
        ElseIf TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length <> 0 Then
            '==> Si introdujo hasta
            condiciones = condiciones & "AND S.NUMSUCURSAL <= '" & EscaparTexto(TextBox2.Text.Trim) & "' "
        End If

        '==> Fecha de Produccion
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            '==> Si introdujo desde y hasta
            condiciones = condiciones & "AND PM.FECHAPRODUCCION BETWEEN CAST('" & EscaparTexto(Fecha1.Text.Trim) & "' AS DATETIME) AND CAST('" & EscaparTexto(Fecha2.Text.Trim) & "' AS DATETIME) "
        ElseIf Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            '==> Si introdujo desde
            condiciones = condiciones & "AND PM.FECHAPRODUCCION >= CAST('" & EscaparTexto(Fecha1.Text.Trim) & "'AS DATETIME) "
        ElseIf Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            '==> Si introdujo hasta
            condiciones = condiciones & "AND PM.FECHAPRODUCCION <= CAST('" & EscaparTexto(Fecha2.Text.Trim) & "' AS DATETIME) "
        End If

        '==> Produccion
        If TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length <> 0 Then
            '==> Si introdujo desde y hasta
            condiciones = condiciones & "AND PM.NUMPRODUCCION >= '" & EscaparTexto(TextBox4.Text.Trim) & "' AND PM.NUMPRODUCCION <= '" & EscaparTexto(TextBox5.Text.Trim) & "' "
        ElseIf TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length = 0 Then
            '==> Si introdujo desde
            condiciones = condiciones & "AND PM.NUMPRODUCCION >= '" & EscaparTexto(TextBox4.Text.Trim) & "' "
        ElseIf TextBox4.Text.Trim.Length = 0 And TextBox5.Text.Trim.Length <> 0 Then
            '==> Si introdujo hasta
            condiciones = condiciones & "AND PM.NUMPRODUCCION <= '" & EscaparTexto(TextBox5.Text.Trim) & "' "
        End If
    End Sub

    ''' <summary>
    ''' Checks each range only when both ends are filled, and stops at the first failure. On failure
    ''' it shows a message, focuses the upper field and returns False, which keeps cmdMostrar_Click
    ''' from building the condition or the report.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            ' Sucursal numbers are compared as text, like the quoted comparison in ArmarCondicion.
            ' For example, "2" > "10" as text, so that pair is rejected.
            If TextBox1.Text > TextBox2.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox2.Focus()
                Return False
            End If
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            ' Equal dates pass. Only a Fecha2 strictly earlier than Fecha1 is rejected.
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha desde debe ser Menor", Nothing)
                Fecha2.Focus()
                Return False
            End If
        End If

        If TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length <> 0 Then
            ' Production numbers go through Val, so they compare numerically. For example, "2" and
            ' "10" give 2 < 10 and pass.
            If Val(TextBox4.Text) > Val(TextBox5.Text) Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox5.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each call creates a new VerInformes window. Non-monthly detail and summary both take their
    ''' data from informe.infRangoProduccionMatadero and differ only in the report class. The two
    ''' monthly reports each have their own data method. Every data call receives the same
    ''' arguments, including condiciones, the currency key from TextBox3.Tag and the quote from
    ''' TxtMoneda1.
    ''' </summary>
    Public Sub ProduccionMatadero()
        ' Byte defaults to 0, so TipoVenta is 0 when neither FlatRadioButton5 nor FlatRadioButton6
        ' is checked.
        Dim TipoVenta As Byte

        If FlatRadioButton5.Checked = True Then
            TipoVenta = 1
        ElseIf FlatRadioButton6.Checked = True Then
            TipoVenta = 0
        End If

        Ver = New VerInformes

        If FlatRadioButton3.Checked = True Then
            If FlatRadioButton1.Checked = True Then
                '==> Produccion tipo "DETALLE"
                reporte = New Reportes.infRangoProduccionMatadero
            ElseIf FlatRadioButton2.Checked = True Then
                '==> Produccion tipo "RESUMEN"
                reporte = New Reportes.infRangoResumenProduccionMatadero
            End If
            ' This one call serves both non-monthly branches, so it runs after the If that picks
            ' the report class.
            reporte.SetDataSource(informe.infRangoProduccionMatadero(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, TipoVenta, CODSUBPRODUCTO))
        ElseIf FlatRadioButton4.Checked = True Then
            If FlatRadioButton1.Checked = True Then
                '==> Produccion tipo "DETALLE" por Mes
                reporte = New Reportes.infRangoResumenProduccionMataderoMesDetalle
                reporte.SetDataSource(informe.infRangoProduccionMataderoMesDetalle(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, TipoVenta, CODSUBPRODUCTO))
            ElseIf FlatRadioButton2.Checked = True Then
                '==> Produccion tipo "RESUMEN" por Mes
                reporte = New Reportes.infRangoResumenProduccionMataderoMes
                reporte.SetDataSource(informe.infRangoProduccionMataderoMes(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, TipoVenta, CODSUBPRODUCTO))
            End If
        End If

        ' The viewer is shown modelessly and maximised, so this form stays open for another query.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

#Region "Validated"
    ''' <summary>
    ''' Each Validated handler passes the box, the label for its description, the column and table
    ''' names and EmpCodigo to funcion.descripcion_rango, and hands the result to Mensaje.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        Mensaje(funcion.descripcion_rango(TextBox1, Label2, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        Mensaje(funcion.descripcion_rango(TextBox2, Label4, "NUMSUCURSAL", "SUCURSAL", "DESSUCURSAL", EmpCodigo))
    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje, Nothing)
    End Sub

    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje, Nothing)
    End Sub

    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        ' Production numbers have no description label, so a new Label is passed and its text is
        ' discarded.
        Mensaje(funcion.descripcion_rango(TextBox4, New Label, "NUMPRODUCCION", "PRODUCCIONMATADERO", "NUMPRODUCCION", EmpCodigo))
    End Sub

    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        Mensaje(funcion.descripcion_rango(TextBox5, New Label, "NUMPRODUCCION", "PRODUCCIONMATADERO", "NUMPRODUCCION", EmpCodigo))
    End Sub

    ''' <summary>
    ''' Tag is recomputed from the typed number so it holds the CODMONEDA that MonedaCotizacion and
    ''' ProduccionMatadero read. An empty box falls back to the default currency. Otherwise decimals
    ''' and the quote are reloaded for the typed currency, after Tag is set.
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
#End Region

#Region "Metodos monedas"
    ''' <summary>
    ''' Loads the default currency (ordered by PRIORIDAD) and binds its description, number and key
    ''' to Label11, TextBox3.Text and TextBox3.Tag. Then it loads decimals and the quote, both of
    ''' which read TextBox3. Any exception is swallowed. In every case, if TextBox3 is empty the
    ''' Finally asks the user to enter a currency.
    ''' </summary>
    Private Sub MonedaPredeterminada()
        Try
            Dim Moneda As New DataSet
            Moneda = funcion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", EmpCodigo, "PRIORIDAD")
            '==> Quitamos enlace de datos
            TextBox3.DataBindings.Clear()
            ' WinForms throws when two bindings in one collection target the same property.
            ' Clearing first lets Limpiar rebind on every call.
            Label11.DataBindings.Clear()

            '==> Añadimos Enlace de datos
            Label11.DataBindings.Add(New Binding("Text", Moneda, "Table.DESMONEDA"))
            ' The "Table." prefix names the DataTable inside the DataSet. The controls show the
            ' row at the current position, which is the first row of the result.
            TextBox3.DataBindings.Add(New Binding("Text", Moneda, "Table.NUMMONEDA"))
            TextBox3.DataBindings.Add(New Binding("Tag", Moneda, "Table.CODMONEDA"))

            DecimalMoneda()
            MonedaCotizacion()
        Catch
        Finally
            If TextBox3.Text = "" Then
                Mensaje("No existe una moneda predeterminada, por favor ingrese una", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the purchase quote for the currency key in TextBox3.Tag on the Fecha2 date. Adding
    ''' the binding copies the first row's Cotizacion1Compra into Text, and clearing it straight
    ''' after leaves that text as a plain value that the user can edit.
    ''' </summary>
    Private Sub MonedaCotizacion()
        Try
            Dim Moneda As New DataSet
            Moneda = funcion.Moneda_Cotizacion(EmpCodigo, TextBox3.Tag, Fecha2.Text)
            '==> Quitamos enlace de datos
            TxtMoneda1.DataBindings.Clear()

            '==> Añadimos Enlace de datos
            TxtMoneda1.DataBindings.Add(New Binding("Text", Moneda, "Table.Cotizacion1Compra"))

            '==> Quitamos enlace de datos
            TxtMoneda1.DataBindings.Clear()

            TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        Catch ex As Exception
            ' The full exception text is shown. The Finally block still runs, so an empty quote
            ' also gets its own message.
            MsgBox(ex.ToString)
        Finally
            If TxtMoneda1.Text.Length = 0 Then
                Mensaje("No existe una cotización cargada para la fecha " & Fecha2.Text & " , por favor ingrese una", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the decimal places of the quote box and of canDecimales. Both are either 0 or
    ''' CANDECIMALESIMPORTE, never the currency's own count. For example, a DECIMALES value of "2"
    ''' still yields CANDECIMALESIMPORTE. The currency is looked up by the number in TextBox3.Text,
    ''' not by its Tag.
    ''' </summary>
    Private Sub DecimalMoneda()
        If funcion.DecimalPrincipal(EmpCodigo) = False Then
            TxtMoneda1.TxtMonedaDecimales = 0
        Else
            TxtMoneda1.TxtMonedaDecimales = CANDECIMALESIMPORTE
        End If

        If funcion.Descripcion_Tabla("DECIMALES", "MONEDA", "NUMMONEDA", TextBox3.Text, EmpCodigo) = "0" Then
            canDecimales = 0
        Else
            canDecimales = CANDECIMALESIMPORTE
        End If

    End Sub
#End Region

End Class
