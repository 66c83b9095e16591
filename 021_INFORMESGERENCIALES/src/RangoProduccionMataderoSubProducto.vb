' Collects branch, date, production-number and currency criteria on a form, turns them into an SQL
' condition string, and opens one of four report layouts in a maximized viewer window. On Load the
' form resets its inputs and sets its captions. It then reads the window state and gradient
' colours from ElriVo.xml and runs ConfiguracionProduccion; on Closing it writes the same keys
' back. Key handlers move focus through the inputs and open lookup grids on '*', and a pick comes
' back through the shared Campo_clave_tablas, Campo_numero_tablas and Campo_descripcion_tablas
' values. Clicking Mostrar validates the inputs, rebuilds condiciones and only then builds the
' report, so the condition always matches the current inputs.
Imports System.Reflection
Imports System.Xml
Imports System.IO

Public Class RangoProduccionMataderoSubProducto
    ''' <summary>
    ''' Filter fragment built by ArmarCondicion and passed to the informe queries. It stays empty
    ''' until the first valid Mostrar click, and ProduccionMataderoSubProducto uses whatever was
    ''' last built, so ArmarCondicion must run before it.
    ''' </summary>
    Dim condiciones As String = ""
    ''' <summary>
    ''' Colour names stored by ColorChanged and written back to ElriVo.xml by _Closing; like any
    ''' String field they stay Nothing until ColorChanged runs.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    ''' <summary>
    ''' Decimal count of the selected currency, set by DecimalMoneda to either 0 or
    ''' CANDECIMALESIMPORTE.
    ''' </summary>
    Dim canDecimales As Integer

    ''' <summary>
    ''' InitializeComponent creates the designer controls; criteria, captions and saved settings are
    ''' only applied later, in _Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    ''' <summary>
    ''' Handles both colour pickers. It repaints so OnPaintBackground draws the gradient with the
    ''' new colour, then records both names. Color.Name gives a known colour's name, or the ARGB hex
    ''' digits for a custom colour, and that text is what _Closing saves.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Replaces the default background with a diagonal gradient from TopLeftColor to
    ''' BottomRightColor over the whole client area; the base method is not called, so nothing else
    ''' is painted underneath.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim pincel As Brush = Nothing
        Try
            ' The LinearGradientBrush constructor throws when the rectangle has zero width or
            ' height, as in a minimized window. The empty Catch then skips the fill, and Finally
            ' still disposes any brush that was created.
            pincel = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(pincel, Me.ClientRectangle)
        Catch
        Finally
            If Not pincel Is Nothing Then pincel.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is computed from the full client size, so a resize repaints everything;
    ''' otherwise the part already painted would keep the gradient computed for the old size.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the window state and colours from ElriVo.xml beside the executing assembly, under the
    ''' "add" entries of configuration/Usuario. Value "1" maximizes and anything else restores
    ''' normal size. There is no exception handling, so a missing file or section makes the Load
    ''' handler fail.
    ''' </summary>
    Private Sub Configuraciones()
        Dim MyAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim MyKeyFileString As String = Nothing

        MyKeyFileString = MyAssembly.Location
        MyKeyFileString = Path.GetDirectoryName(MyKeyFileString)

        Dim fi As New FileInfo(MyKeyFileString + "\ElriVo.xml")
        Dim Doc As XmlDocument = New XmlDocument
        Doc.Load(fi.FullName)

        Dim reader As XmlNode
        ' Children of Usuario are scanned one at a time, and each add element is tested against
        ' all three keys, so their order in the file does not matter and other keys are ignored.
        For Each reader In Doc.Item("configuration").Item("Usuario")
            'Verifica si es un elemento valido
            If reader.Name = "add" Then
                'Verifica si es el atributo que estamos buscando
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion" Then
                    If reader.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(reader.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(reader.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones: it loads the same ElriVo.xml, edits the value attributes of the
    ''' three keys in memory and saves the whole document over the file. Window state is stored as
    ''' "1" for Maximized and "0" otherwise, so a form closed while minimized reopens at normal
    ''' size. Failures while loading or saving the file propagate out of the Closing handler.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim MyAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim MyKeyFileString As String = Nothing

        MyKeyFileString = MyAssembly.Location
        MyKeyFileString = Path.GetDirectoryName(MyKeyFileString)

        Dim fi As New FileInfo(MyKeyFileString + "\ElriVo.xml")
        Dim Doc As XmlDocument = New XmlDocument
        Doc.Load(fi.FullName)

        Dim reader As XmlNode
        For Each reader In Doc.Item("configuration").Item("Usuario")
            'Verifica si es un elemento valido
            If reader.Name = "add" Then
                'Verifica si es el atributo que estamos buscando
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccion" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        reader.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        reader.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor1" Then
                    reader.Attributes.GetNamedItem("value").Value = Color1
                End If
                If reader.Attributes.GetNamedItem("key").Value = "ControlCargaOrdenProduccionColor2" Then
                    reader.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saving happens only after the loop, so an add element without a key attribute raises an
        ' exception before the file is touched.
        Doc.Save(fi.FullName)
    End Sub

    ''' <summary>
    ''' Form-level KeyPress handler attached in Texto. Esc (character 27) closes the form, which
    ''' raises Closing and so saves the settings through _Closing.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Resets every criterion: the branches, numbers and currency are emptied, the dates are
    ''' cleared with Fecha2 set to today, and FlatRadioButton1, 3 and 5 are selected. Fecha2 must be
    ''' filled before MonedaPredeterminada runs, because MonedaCotizacion looks up the quote for the
    ''' date in Fecha2.Text.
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
        Fecha2.Text = Now.ToShortDateString
        ' Clears the key left by an earlier lookup, so later checks of Campo_clave_tablas start
        ' from zero.
        Campo_clave_tablas = 0
        Call MonedaPredeterminada()
        FlatRadioButton1.Checked = True
        FlatRadioButton3.Checked = True
        FlatRadioButton5.Checked = True
        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Sets captions and tooltips and hooks Salir to the form's KeyPress. AddHandler is not paired
    ''' with a RemoveHandler, so each call adds another subscription; _Load calls it once.
    ''' </summary>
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
        Tool.SetToolTip(cmdMostrar, "Muestra el Informe")
        Tool.SetToolTip(cmdLimpiar, "Limpia todos los criterios de seleccion")

        AddHandler KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' AsignarEventos runs before any field is filled. If Configuraciones throws, for example
    ''' because ElriVo.xml is missing, ConfiguracionProduccion and the final focus call are skipped.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call AsignarEventos(Me)
        Limpiar()
        Texto()
        Configuraciones()
        ConfiguracionProduccion()
        cmdMostrar.Focus()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Validation gates the query. A failed check leaves condiciones and any open viewer untouched;
    ''' otherwise the condition is rebuilt from the current inputs before the report reads it.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarCondicion()
            ProduccionMataderoSubProducto()
        End If
    End Sub

    ''' <summary>
    ''' A typed character is kept only if it appears in StringCadena; any other is swallowed through
    ''' KeyAscii 0 and e.Handled. So '*' (42) must be in StringCadena for the branch lookup to open.
    ''' After a pick, Tag gets the key, the text gets the number and Label2 the description, and the
    ''' '*' itself is never inserted.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = System.Windows.Forms.Keys.Enter Then
            TextBox2.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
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
    ''' Same filter and lookup as TextBox1, for the upper branch bound: results go to TextBox2, its
    ''' Tag and Label4, and Enter moves to Fecha1.
    ''' </summary>
    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = System.Windows.Forms.Keys.Enter Then
            Fecha1.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("SUCURSAL", "DESSUCURSAL", "CODSUCURSAL", "NUMSUCURSAL", "Buscar Sucursal", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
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

    ''' <summary>
    ''' Enter moves to Fecha2, and '*' shows the date control's own Mensaje text; the character is
    ''' not marked handled here.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            Fecha2.Focus()
        End If
        If KeyAscii = 42 Then
            Mensaje(Fecha1.Mensaje, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Enter moves to TextBox4, and '*' shows Fecha2's Mensaje text.
    ''' </summary>
    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            TextBox4.Focus()
        End If
        If KeyAscii = 42 Then
            Mensaje(Fecha2.Mensaje, Nothing)
        End If
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        ' Only digits, '*', Enter and Backspace get through for batch numbers.
        If InStr("0123456789*" & vbCr & vbBack, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = System.Windows.Forms.Keys.Enter Then
            TextBox5.Focus()
        End If
        If KeyAscii = 42 Then
            ' Lookup over production records joined to their branch and filtered by company
            ' through the "PM.CODEMPRESA = " fragment; style 103 in CONVERT shows the production
            ' date as dd/mm/yyyy. Only the number is copied back, not the key, because
            ' ArmarCondicion filters on the NUMPRODUCCIONSUB text.
            Buscar_Tabla("PRODUCCIONMATADEROSUB PM INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PM.CODSUCURSAL", "RTRIM(NUMPRODUCCIONSUB) + ' - ' + RTRIM(S.DESSUCURSAL)", "CODPRODUCCIONSUB", "RTRIM(NUMPRODUCCIONSUB)", "Buscar Producción de SubProductos de Matadero", "PM.CODEMPRESA = ", "", "", "CONVERT(VARCHAR(10), FECHAPRODSUB,103)", "Fecha", "RTRIM(S.NUMSUCURSAL) + ' ' + RTRIM(S.DESSUCURSAL)", "Sucursal", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox4.Text = Campo_numero_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Upper bound of the production-number range, with the same digit filter and lookup as
    ''' TextBox4; Enter moves to TextBox3.
    ''' </summary>
    Private Sub TextBox5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox5.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr("0123456789*" & vbCr & vbBack, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = System.Windows.Forms.Keys.Enter Then
            TextBox3.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("PRODUCCIONMATADEROSUB PM INNER JOIN SUCURSAL S ON S.CODSUCURSAL = PM.CODSUCURSAL", "RTRIM(NUMPRODUCCIONSUB) + ' - ' + RTRIM(S.DESSUCURSAL)", "CODPRODUCCIONSUB", "RTRIM(NUMPRODUCCIONSUB)", "Buscar Producción de SubProductos de Matadero", "PM.CODEMPRESA = ", "", "", "CONVERT(VARCHAR(10), FECHAPRODSUB,103)", "Fecha", "RTRIM(S.NUMSUCURSAL) + ' ' + RTRIM(S.DESSUCURSAL)", "Sucursal", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox5.Text = Campo_numero_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The currency field accepts any character. '*' opens the currency lookup, and a pick sets Tag
    ''' to CODMONEDA, which MonedaCotizacion and the report query use. The '*' is dropped by setting
    ''' e.Handled directly rather than through KeyAscii.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            TxtMoneda1.Focus()
        End If
        If KeyAscii = 42 Then
            Buscar_Tabla("MONEDA", "DESMONEDA", "CODMONEDA", "NUMMONEDA", "Buscar Moneda", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas <> 0 Then
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = Campo_numero_tablas
                Label11.Text = Campo_descripcion_tablas
            End If
            e.Handled = True
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Exchange-rate field. Enter sends focus to cmdMostrar, so a further Enter presses that button
    ''' and runs the report.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            cmdMostrar.Focus()
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Up and Down move focus around a ring in the same order as the Enter chain: TextBox1,
    ''' TextBox2, Fecha1, Fecha2, TextBox4, TextBox5, TextBox3, TxtMoneda1 and back to TextBox1. Up
    ''' from this first field wraps to TxtMoneda1, and each remaining KeyDown handler makes one step
    ''' of the ring.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TxtMoneda1.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
            Case Keys.Down
                Fecha1.Focus()
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox2.Focus()
            Case Keys.Down
                Fecha2.Focus()
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
            Case Keys.Down
                TextBox4.Focus()
        End Select
    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
            Case Keys.Down
                TextBox5.Focus()
        End Select
    End Sub

    Private Sub TextBox5_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox5.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
            Case Keys.Down
                TextBox3.Focus()
        End Select
    End Sub

    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox5.Focus()
            Case Keys.Down
                TxtMoneda1.Focus()
        End Select
    End Sub

    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
            Case Keys.Down
                TextBox1.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Builds conditions that each start with AND and end with a space, so the string can be
    ''' appended after an existing WHERE clause. The company is always included. Each range adds a
    ''' lower bound, an upper bound or both, depending on which ends are filled, and adds nothing
    ''' when both ends are empty. Single quotes are doubled so a typed quote stays inside the SQL
    ''' literal. Example: with EmpCodigo 3, TextBox1 "02" and TextBox2 empty, the result is "AND
    ''' PM.CODEMPRESA = 3 AND S.NUMSUCURSAL &gt;= '02' ".
    ''' </summary>
    Private Sub ArmarCondicion()
        condiciones = "AND PM.CODEMPRESA = " & EmpCodigo & " "

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            condiciones &= "AND S.NUMSUCURSAL >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' AND S.NUMSUCURSAL <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones &= "AND S.NUMSUCURSAL >= '" & TextBox1.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length <> 0 Then
            condiciones &= "AND S.NUMSUCURSAL <= '" & TextBox2.Text.Trim.Replace("'", "''") & "' "
        End If

        ' Emptiness is judged by FechaCadena, but the SQL uses the displayed Fecha1.Text and
        ' Fecha2.Text, which CAST to DATETIME reads according to the server session's date format.
        ' With both ends filled, BETWEEN includes both bounds.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            condiciones &= "AND PM.FECHAPRODSUB BETWEEN CAST('" & Fecha1.Text.Trim.Replace("'", "''") & "' AS DATETIME) AND CAST('" & Fecha2.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condiciones &= "AND PM.FECHAPRODSUB >= CAST('" & Fecha1.Text.Trim.Replace("'", "''") & "'AS DATETIME) "
        End If
        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condiciones &= "AND PM.FECHAPRODSUB <= CAST('" & Fecha2.Text.Trim.Replace("'", "''") & "' AS DATETIME) "
        End If

        ' NUMPRODUCCIONSUB bounds go into the SQL as quoted literals, with the same empty-end
        ' rules as the branch range.
        If TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length <> 0 Then
            condiciones &= "AND PM.NUMPRODUCCIONSUB >= '" & TextBox4.Text.Trim.Replace("'", "''") & "' AND PM.NUMPRODUCCIONSUB <= '" & TextBox5.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length = 0 Then
            condiciones &= "AND PM.NUMPRODUCCIONSUB >= '" & TextBox4.Text.Trim.Replace("'", "''") & "' "
        End If
        If TextBox4.Text.Trim.Length = 0 And TextBox5.Text.Trim.Length <> 0 Then
            condiciones &= "AND PM.NUMPRODUCCIONSUB <= '" & TextBox5.Text.Trim.Replace("'", "''") & "' "
        End If
    End Sub

    ''' <summary>
    ''' Returns False on the first inverted range, after showing a message and moving focus to its
    ''' upper-bound field; a range with an empty end is not checked. Branch numbers are compared as
    ''' strings under the project's Option Compare setting, while production numbers go through Val.
    ''' Example: TextBox4 "12" and TextBox5 "9" give 12 &gt; 9, so the check fails.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            If TextBox1.Text > TextBox2.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox2.Focus()
                Return False
            End If
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            ' Compared through FechaDate, and only when both dates are filled; equal dates pass.
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha desde debe ser Menor", Nothing)
                Fecha2.Focus()
                Return False
            End If
        End If

        If TextBox4.Text.Trim.Length <> 0 And TextBox5.Text.Trim.Length <> 0 Then
            If Val(TextBox4.Text) > Val(TextBox5.Text) Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....", Nothing)
                TextBox5.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Picks the report class and its data query from two radio groups. FlatRadioButton3 or 4
    ''' selects the Rango or the Mes queries, and FlatRadioButton1 or 2 selects one of the two
    ''' layouts within that pair. Tipo is 1 for FlatRadioButton5 and 0 for FlatRadioButton6, and
    ''' stays at the Byte default 0 if neither is checked. Each query receives the displayed
    ''' descriptions, dates, numbers, currency key and rate, plus condiciones and UsuNivel.
    ''' </summary>
    Public Sub ProduccionMataderoSubProducto()
        Dim Tipo As Byte

        If FlatRadioButton5.Checked Then
            Tipo = 1
        ElseIf FlatRadioButton6.Checked Then
            Tipo = 0
        End If
        ' A new viewer is created on each call, so repeated clicks open several viewer windows.
        Ver = New VerInformes


        If FlatRadioButton3.Checked Then
            If FlatRadioButton1.Checked Then
                reporte = New Reportes.infRangoProduccionMataderoSUB
            ElseIf FlatRadioButton2.Checked Then
                reporte = New Reportes.infRangoResumenProduccionMataderoSUB
            End If
            reporte.SetDataSource(informe.infRangoProduccionMataderoSubProducto(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, Tipo))
        ElseIf FlatRadioButton4.Checked Then
            If FlatRadioButton1.Checked Then
                reporte = New Reportes.infRangoResumenProduccionMataderoMesDetalleSUB
                reporte.SetDataSource(informe.infRangoProduccionMataderoMesDetalleSUB(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, Tipo))
            ElseIf FlatRadioButton2.Checked Then
                reporte = New Reportes.infRangoResumenProduccionMataderoMesSUB
                reporte.SetDataSource(informe.infRangoProduccionMataderoMesAUB(Label2.Text, Label4.Text, Fecha1.Text, Fecha2.Text, TextBox4.Text, TextBox5.Text, TextBox3.Tag, Label11.Text, TxtMoneda1.Text, condiciones, UsuNivel, Tipo))
            End If
        End If
        ' Hides the group tree, attaches the report and shows the viewer maximized and non-modal,
        ' so the criteria form stays usable.
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    ''' <summary>
    ''' After the field is left, it passes TextBox1, Label2 and the SUCURSAL columns to
    ''' descripcion_rango and shows the returned text through Mensaje.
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

    ''' <summary>
    ''' Production numbers have no description label on the form, so a throwaway Label fills
    ''' descripcion_rango's label parameter, and whatever is written to it is discarded.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Dim etiqueta As New Label
        Mensaje(funcion.descripcion_rango(TextBox4, etiqueta, "NUMPRODUCCIONSUB", "PRODUCCIONMATADEROSUB", "NUMPRODUCCIONSUB", EmpCodigo))
    End Sub

    Private Sub TextBox5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.Validated
        Dim etiqueta As New Label
        Mensaje(funcion.descripcion_rango(TextBox5, etiqueta, "NUMPRODUCCIONSUB", "PRODUCCIONMATADEROSUB", "NUMPRODUCCIONSUB", EmpCodigo))
    End Sub

    ''' <summary>
    ''' Besides the description, the currency key is looked up again from the typed number, because
    ''' typing (unlike a lookup pick) never sets Tag. An empty field falls back to the default
    ''' currency; otherwise decimals and then the quote are reloaded for the new currency.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        Mensaje(funcion.descripcion_rango(TextBox3, Label11, "NUMMONEDA", "MONEDA", "DESMONEDA", EmpCodigo))
        TextBox3.Tag = funcion.Validar_Tabla("CODMONEDA", "MONEDA", "NUMMONEDA", TextBox3.Text.Trim, EmpCodigo)
        If TextBox3.Text = "" Then
            Call MonedaPredeterminada()
        Else
            Call DecimalMoneda()
            Call MonedaCotizacion()
        End If
    End Sub


    ''' <summary>
    ''' Binds TextBox3 (number and key) and Label11 to the current, first row of the
    ''' default-currency query. DecimalMoneda and MonedaCotizacion run after the binding because
    ''' they read TextBox3.Text and Tag. The old bindings are cleared first, since a second binding
    ''' of the same property on one control raises an exception. Any failure is swallowed, and
    ''' Finally warns only when TextBox3 is still empty.
    ''' </summary>
    Private Sub MonedaPredeterminada()
        Dim ds As New DataSet
        Try
            ds = funcion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", EmpCodigo, "PRIORIDAD")
            TextBox3.DataBindings.Clear()
            Label11.DataBindings.Clear()

            Label11.DataBindings.Add(New Binding("Text", ds, "Table.DESMONEDA"))
            TextBox3.DataBindings.Add(New Binding("Text", ds, "Table.NUMMONEDA"))
            TextBox3.DataBindings.Add(New Binding("Tag", ds, "Table.CODMONEDA"))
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
    ''' Looks up the quote for the currency key in TextBox3.Tag at the date in Fecha2.Text and takes
    ''' Cotizacion1Compra from the first row into TxtMoneda1. The binding is removed once the value
    ''' is in place, so later edits are not tied to the dataset. Errors are shown in full with
    ''' MsgBox, and Finally warns whenever the field is still empty, naming the date used.
    ''' </summary>
    Private Sub MonedaCotizacion()
        Dim ds As New DataSet
        Try
            ds = funcion.Moneda_Cotizacion(EmpCodigo, TextBox3.Tag, Fecha2.Text)
            TxtMoneda1.DataBindings.Clear()
            TxtMoneda1.DataBindings.Add(New Binding("Text", ds, "Table.Cotizacion1Compra"))
            TxtMoneda1.DataBindings.Clear()
            TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If TxtMoneda1.Text.Length = 0 Then
                Mensaje("No existe una cotización cargada para la fecha " & Fecha2.Text & " , por favor ingrese una", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets two values independently. TxtMoneda1's decimals follow the company-wide
    ''' DecimalPrincipal flag. canDecimales follows the DECIMALES column of the currency in
    ''' TextBox3: "0" means none, and any other value means CANDECIMALESIMPORTE.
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
End Class
