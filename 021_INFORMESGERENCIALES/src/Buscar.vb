' Implements a search dialog over rows read from a SqlDataReader. Cargar_Datos fills three
' index-aligned list boxes with description, NumCodigo and Codigo; typing in txtBuscar selects the
' first description that begins with the typed text, and the selection handlers move the other two
' lists to the same row and copy its Codigo into txtResultado. Enter closes the form, the Closing
' handler turns the encontrado flag into OK or Cancel, and the caller reads the code through
' ResultadoBusqueda. Skin builds a borderless frame painted with a diagonal gradient between two
' color pickers, and the window state and both colors are read from and written back to
' ElriVo.xml.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Friend Class Buscar
    Dim Direccion
    Dim Tira As String
    ''' <summary>
    ''' Row count of the last Cargar_Datos call, reset to zero at the start of each load.
    ''' </summary>
    Dim items As Integer = 0
    ''' <summary>
    ''' True when the last non-empty search text matched a description; an empty text leaves it as
    ''' it was. The Enter handlers and Buscar_Closing read it to decide between returning a code and
    ''' cancelling.
    ''' </summary>
    Dim encontrado As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Skin runs after InitializeComponent because it reads Me.Size and sets properties on
        ' TopLeftColor and BottomRightColor, which must already exist.
        Skin()
    End Sub

#End Region

#Region "Colores"
    ''' <summary>
    ''' Frame controls built in code by Skin; they are declared As Object, so every property set on
    ''' them below is late-bound.
    ''' </summary>
    Dim ImagenEncabezado As Object = New System.Windows.Forms.PictureBox
    Dim btnMaximizar1 As Object = New System.Windows.Forms.PictureBox
    Dim btnCerrar As Object = New System.Windows.Forms.PictureBox
    Dim btnMinimizar As Object = New System.Windows.Forms.PictureBox
    Dim btnMaximizar2 As Object = New System.Windows.Forms.PictureBox
    Dim PanBtn As Object = New System.Windows.Forms.Panel
    Dim lblNombre As Object = New System.Windows.Forms.Label
    Dim PictureBox6 As Object = New System.Windows.Forms.PictureBox
    Dim Linea1 As Object = New System.Windows.Forms.Label
    Dim Linea2 As Object = New System.Windows.Forms.Label
    Dim Linea3 As Object = New System.Windows.Forms.Label

    ''' <summary>
    ''' Color names set only by ColorChanged and written to ElriVo.xml by the closing handler.
    ''' </summary>
    Dim color1 As String
    Dim color2 As String
    Public Sub Skin()
        ' Images are looked up in the resource set of Madre, not of this form;
        ' ResourceManager.GetObject returns Nothing for a missing key, which leaves that control
        ' without an image.
        Dim Resources = New System.Resources.ResourceManager(GetType(Madre))
        PanBtn.SuspendLayout()
        Me.SuspendLayout()

        ' Widths and x positions below come from Me.Size at this moment, and the anchors keep them
        ' on their edges after later resizes; with a form 400 pixels wide the header spans 400,
        ' btnCerrar sits at x 380 and Linea2 at x 398.
        ImagenEncabezado.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        ImagenEncabezado.Cursor = System.Windows.Forms.Cursors.Default
        ImagenEncabezado.Image = CType(Resources.GetObject("ImagenEncabezado.Image"), System.Drawing.Image)
        ImagenEncabezado.Location = New System.Drawing.Point(0, 0)
        ImagenEncabezado.Name = "ImagenEncabezado"
        ImagenEncabezado.Size = New System.Drawing.Size(Me.Size.Width, 19)
        ImagenEncabezado.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        ImagenEncabezado.TabIndex = 5
        ImagenEncabezado.TabStop = False

        btnMaximizar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar1.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar1.Image = CType(Resources.GetObject("btnMaximizar1.Image"), System.Drawing.Image)
        btnMaximizar1.Location = New System.Drawing.Point(18, 0)
        btnMaximizar1.Name = "btnMaximizar1"
        btnMaximizar1.Size = New System.Drawing.Size(19, 19)
        btnMaximizar1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMaximizar1.TabIndex = 13
        btnMaximizar1.TabStop = False

        btnCerrar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnCerrar.Cursor = System.Windows.Forms.Cursors.Default
        btnCerrar.Image = CType(Resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        btnCerrar.Location = New System.Drawing.Point(Me.Size.Width - 20, 0)
        btnCerrar.Name = "btnCerrar"
        btnCerrar.Size = New System.Drawing.Size(20, 19)
        btnCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnCerrar.TabIndex = 12
        btnCerrar.TabStop = False

        btnMinimizar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMinimizar.Cursor = System.Windows.Forms.Cursors.Arrow
        btnMinimizar.Image = CType(Resources.GetObject("btnMinimizar.Image"), System.Drawing.Image)
        btnMinimizar.Location = New System.Drawing.Point(0, 0)
        btnMinimizar.Name = "btnMinimizar"
        btnMinimizar.Size = New System.Drawing.Size(19, 19)
        btnMinimizar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        btnMinimizar.TabIndex = 10
        btnMinimizar.TabStop = False

        btnMaximizar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        btnMaximizar2.Cursor = System.Windows.Forms.Cursors.Default
        btnMaximizar2.Image = CType(Resources.GetObject("btnMaximizar2.Image"), System.Drawing.Image)
        btnMaximizar2.Location = New System.Drawing.Point(18, 0)
        btnMaximizar2.Name = "btnMaximizar2"
        btnMaximizar2.Size = New System.Drawing.Size(19, 19)
        btnMaximizar2.TabIndex = 9
        btnMaximizar2.TabStop = False
        btnMaximizar2.Visible = False

        PanBtn.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        PanBtn.Cursor = System.Windows.Forms.Cursors.Default
        PanBtn.Location = New System.Drawing.Point(Me.Size.Width - 19, 0)
        PanBtn.Name = "PanBtn"
        PanBtn.Size = New System.Drawing.Size(19, 19)
        PanBtn.TabIndex = 14
        '
        'lblNombre
        '
        lblNombre.Font = New System.Drawing.Font("Times New Roman", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblNombre.ForeColor = System.Drawing.Color.White
        lblNombre.Image = CType(Resources.GetObject("lblNombre.Image"), System.Drawing.Image)
        lblNombre.Location = New System.Drawing.Point(20, 1)
        lblNombre.Name = "lblNombre"
        lblNombre.Size = New System.Drawing.Size(180, 16)
        lblNombre.TabIndex = 16
        lblNombre.Text = "ElriVo Buscar"
        '
        'PictureBox6
        '
        PictureBox6.BackColor = System.Drawing.Color.Transparent
        PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        PictureBox6.Image = CType(Resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        PictureBox6.Location = New System.Drawing.Point(0, 0)
        PictureBox6.Name = "PictureBox6"
        PictureBox6.Size = New System.Drawing.Size(19, 19)
        PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox6.TabIndex = 15
        PictureBox6.TabStop = False
        '
        'Linea1
        '
        Linea1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        ' Linea1, Linea2 and Linea3 are 2-pixel dark strips on the left, right and bottom edges,
        ' drawing the border that FormBorderStyle.None removes further down.
        Linea1.BackColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(64, Byte), CType(64, Byte))
        Linea1.Cursor = System.Windows.Forms.Cursors.Default
        Linea1.Location = New System.Drawing.Point(0, 0)
        Linea1.Name = "Linea1"
        Linea1.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea1.TabIndex = 272
        '
        'Linea2
        '
        Linea2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Linea2.BackColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(64, Byte), CType(64, Byte))
        Linea2.Cursor = System.Windows.Forms.Cursors.SizeWE
        Linea2.Location = New System.Drawing.Point(Me.Size.Width - 2, 0)
        Linea2.Name = "Linea2"
        Linea2.Size = New System.Drawing.Size(2, Me.Size.Height)
        Linea2.TabIndex = 273
        '
        'Linea3
        '
        Linea3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Linea3.BackColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(64, Byte), CType(64, Byte))
        Linea3.Cursor = System.Windows.Forms.Cursors.SizeNS
        Linea3.Location = New System.Drawing.Point(0, Me.Size.Height - 2)
        Linea3.Name = "Linea3"
        Linea3.Size = New System.Drawing.Size(Me.Size.Width, 2)
        Linea3.TabIndex = 274
        '
        'TopLeftColor
        '
        TopLeftColor.Color = System.Drawing.Color.SteelBlue
        ' TopLeftColor sits just under the 19-pixel header and BottomRightColor 13 pixels in from
        ' the bottom-right corner; their colors, SteelBlue and PapayaWhip until Configuraciones
        ' loads others, are the two ends of the background gradient.
        TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        TopLeftColor.ForeColor = System.Drawing.Color.Cyan
        TopLeftColor.Location = New System.Drawing.Point(0, 19)
        TopLeftColor.Name = "TopLeftColor"
        TopLeftColor.Size = New System.Drawing.Size(12, 12)
        TopLeftColor.TabIndex = 277
        TopLeftColor.Text = "ColorPicker1"
        TopLeftColor.TextDisplayed = False
        '
        'BottomRightColor
        '
        BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        BottomRightColor.Color = System.Drawing.Color.PapayaWhip
        BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        BottomRightColor.Location = New System.Drawing.Point(Me.Size.Width - 13, Me.Size.Height - 13)
        BottomRightColor.Name = "BottomRightColor"
        BottomRightColor.Size = New System.Drawing.Size(12, 12)
        BottomRightColor.TabIndex = 278
        BottomRightColor.Text = "ColorPicker1"
        BottomRightColor.TextDisplayed = False
        '
        'Buscar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(230, Byte), CType(230, Byte), CType(230, Byte))
        Me.ClientSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)
        ' The border strips are added first, so in the WinForms z-order they sit in front of the
        ' controls added after them.
        Me.Controls.Add(Linea3)
        Me.Controls.Add(Linea2)
        Me.Controls.Add(Linea1)
        Me.Controls.Add(Me.TopLeftColor)
        Me.Controls.Add(Me.BottomRightColor)
        Me.Controls.Add(lblNombre)
        Me.Controls.Add(ImagenEncabezado)
        Me.Controls.Add(btnCerrar)
        ' With no system border, the header image, label and border strips added above form the
        ' visible frame.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Text = "Buscar Cuentas"
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of the flat BackColor. LinearGradientBrush throws on an empty rectangle, as when the
    ''' client area has zero width or height; the empty Catch then skips painting for that pass.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As System.Drawing.Brush
        Try
            brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            ' brush stays Nothing when the constructor throws, so it is disposed only when it was
            ' created.
            If Not (brush Is Nothing) Then
                brush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient does not depend on BackColor, but a full refresh keeps the painted background
    ''' and the child controls in step.
    ''' </summary>
    Private Sub Buscar_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.BackColorChanged
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The gradient is stretched across the client rectangle, so every size change needs a full
    ''' repaint, not just the newly exposed strip.
    ''' </summary>
    Private Sub Buscar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The names stored here are what the closing handler writes back, and Configuraciones reads
    ''' them back with ColorDesdeNombre.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        ' Color.Name gives the known-color name, such as SteelBlue, for named colors and an
        ' eight-digit hex ARGB string for others, so either form can be written to the settings
        ' file.
        color1 = TopLeftColor.Color.Name.ToString
        color2 = BottomRightColor.Color.Name.ToString
    End Sub
#End Region

    ''' <summary>
    ''' ListBox.FindString returns the first item that begins with the text, ignoring case; with
    ''' items Caja, Bancos, Banco Central and text "ban" it selects index 1. Selecting raises
    ''' SelectedIndexChanged, which moves the other two lists and fills txtResultado.
    ''' </summary>
    Private Sub FindMyString(ByVal searchString As String)
        Dim idx As Integer
        ' Ensure that a search string has been specified.
        If searchString <> String.Empty Then
            ' Search the Items collection for a match.
            idx = lstDetalle1.FindString(searchString)

            ' Determine whether a match was found.
            If idx <> ListBox.NoMatches Then
                ' Select the item found in the ListBox.
                lstDetalle1.SetSelected(idx, True)
                encontrado = True
            Else
                encontrado = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every change to the text, so the selection follows each keystroke.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles txtBuscar.TextChanged

        ' Call the FindMyString procedure.
        FindMyString(txtBuscar.Text)
    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBuscar.KeyUp
        ' Up moves one row higher only when the selected row is not the first; with no selection,
        ' index -1, nothing happens.
        If e.KeyCode = System.Windows.Forms.Keys.Up Then
            If lstDetalle1.SelectedIndex > 0 Then
                lstDetalle1.SetSelected(lstDetalle1.SelectedIndex - 1, True)
            End If
        End If

        ' Down moves one row lower while a row remains below; with 5 items and index 4 selected, 4
        ' > 4 is false and the selection stays, while with index -1 it selects row 0.
        If e.KeyCode = System.Windows.Forms.Keys.Down Then
            If (lstDetalle1.Items.Count - 1) > lstDetalle1.SelectedIndex Then
                lstDetalle1.SetSelected(lstDetalle1.SelectedIndex + 1, True)
            End If
        End If

        ' Enter closes the dialog in both branches; encontrado only decides whether txtResultado
        ' is first set to the selected Codigo, and Buscar_Closing turns it into OK or Cancel.
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If encontrado Then
                txtResultado.Text = (lstDetalle3.SelectedItem)
                ' Form.ActiveForm closes whichever form is active when the key is released.
                System.Windows.Forms.Form.ActiveForm.Close()
            Else
                System.Windows.Forms.Form.ActiveForm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives Enter in the description list the same behavior as Enter in txtBuscar.
    ''' </summary>
    Private Sub List2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstDetalle1.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If encontrado Then
                txtResultado.Text = (lstDetalle3.SelectedItem)
                System.Windows.Forms.Form.ActiveForm.Close()
            Else
                System.Windows.Forms.Form.ActiveForm.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one item per row to each list without clearing them first, so a second call adds to
    ''' the rows already shown.
    ''' </summary>
    Public Sub Cargar_Datos(ByRef dr As SqlDataReader)
        Try
            items = 0
            Do While dr.Read
                ' Each column value is converted to String on assignment, so a DBNull in
                ' Descripcion, NumCodigo or Codigo throws and ends the load, leaving the rows read
                ' so far.
                Dim desc As String = dr.Item("Descripcion")
                desc = desc.TrimStart()
                desc = desc.TrimEnd()
                Try
                    ' Drops a leading comma and space: "  , Caja General " becomes ", Caja
                    ' General" after trimming and then "Caja General". Descriptions shorter than
                    ' two characters make Substring throw, and the empty Catch keeps them
                    ' unchanged.
                    If desc.Substring(0, 2) = ", " Then
                        desc = desc.Remove(0, 2)
                    End If
                Catch ex As Exception
                End Try

                Dim cue As String = dr.Item("NumCodigo")
                Dim cod As String = dr.Item("Codigo")
                ' One item goes into each list per row, which keeps the three lists on the same
                ' index for the same row.
                lstDetalle1.Items.Add(desc.Trim)
                lstDetalle2.Items.Add(cue.Trim)
                lstDetalle3.Items.Add(cod.Trim)
                items = items + 1
            Loop
        Finally
            ' The reader passed in is closed in every case, including when a row conversion
            ' throws.
            dr.Close()
        End Try
        ' Clears any earlier match so Enter returns nothing until a new search succeeds; when the
        ' load throws, this line is not reached.
        encontrado = False
    End Sub

    ''' <summary>
    ''' Sets the dialog result on every close path, Enter, Escape or the frame, so a caller showing
    ''' the form modally gets OK only after a successful search.
    ''' </summary>
    Private Sub Buscar_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If encontrado Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Builds a new parametros on each read from the current txtResultado text; that text holds the
    ''' last selected Codigo even when the search failed, so the DialogResult tells whether a match
    ''' was found.
    ''' </summary>
    Public ReadOnly Property ResultadoBusqueda() As parametros
        Get
            Dim param As New parametros
            param.CodBuscar = txtResultado.Text
            Return param
        End Get
    End Property

    ''' <summary>
    ''' Asc of the Escape character is 27, the same value as Keys.Escape, so Escape closes the form;
    ''' a null character is marked handled so the text box ignores it.
    ''' </summary>
    Private Sub txtBuscar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBuscar.KeyPress
        Dim Tecla As Short
        Tecla = Asc(e.KeyChar)
        If Tecla = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
        If Tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Moves lstDetalle2 and lstDetalle3 to the same row; their own SelectedIndexChanged handlers
    ''' then copy the selected Codigo into txtResultado.
    ''' </summary>
    Private Sub lstDetalle1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDetalle1.SelectedIndexChanged
        lstDetalle2.SelectedIndex = lstDetalle1.SelectedIndex
        lstDetalle3.SelectedIndex = lstDetalle1.SelectedIndex
    End Sub

    ''' <summary>
    ''' Keeps lstDetalle3 on the row chosen in lstDetalle2, so a click in the NumCodigo list also
    ''' sets the result.
    ''' </summary>
    Private Sub lstDetalle2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDetalle2.SelectedIndexChanged
        lstDetalle3.SelectedIndex = lstDetalle2.SelectedIndex
        txtResultado.Text = (lstDetalle3.SelectedItem)
    End Sub

    ''' <summary>
    ''' Copying the clicked entry into txtBuscar runs the search again, which sets encontrado and
    ''' selects the first entry of that description; the clicked entry is selected again, so Enter
    ''' after a click returns it.
    ''' </summary>
    Private Sub lstDetalle1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDetalle1.Click
        Dim indice As Integer = lstDetalle1.SelectedIndex
        txtBuscar.Text = Me.lstDetalle1.SelectedItem
        lstDetalle1.SelectedIndex = indice
        txtBuscar.Focus()
    End Sub

    Private Sub lstDetalle3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDetalle3.SelectedIndexChanged
        txtResultado.Text = (lstDetalle3.SelectedItem)
    End Sub

    ''' <summary>
    ''' Walks only the direct children of elControl, not controls nested in frames, attaching Salir
    ''' to each and setting font and color by control type. Sizes are the Principal sizes plus 0.25
    ''' points, and each color is rebuilt from red, green and blue values that fuente's helpers take
    ''' from the matching Principal setting.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As System.Windows.Forms.Control)
        ' Se asignan los mismos para pasar al siguiente objeto
        Dim controlDentro As System.Windows.Forms.Control, fuente As New Funcion.Funcion
        Dim FONT_1, FONT_2, FONT_3, FONT_4 As Single
        FONT_1 = Principal.TAMANO1 + 0.25
        FONT_2 = Principal.TAMANO2 + 0.25
        FONT_3 = Principal.TAMANO3 + 0.25
        FONT_4 = Principal.TAMANO4 + 0.25

        For Each controlDentro In elControl.Controls
            AddHandler controlDentro.KeyPress, AddressOf Salir
            ' Matches the exact runtime type name, so a subclass with any other name keeps its
            ' designer font and color.
            If controlDentro.GetType.Name = "TextBox" Or controlDentro.GetType.Name = "RadioButton" Or controlDentro.GetType.Name = "TxtConta" Or controlDentro.GetType.Name = "ComboBox" Then
                controlDentro.Font = New System.Drawing.Font("Microsoft Sans Serif", FONT_1, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                controlDentro.ForeColor = Color.FromArgb(fuente.ColorRed(Principal.CONCOLOR1), fuente.ColorGreen(Principal.CONCOLOR1), fuente.ColorBlue(Principal.CONCOLOR1))
            End If
            If controlDentro.GetType.Name = "Label" Or controlDentro.GetType.Name = "GroupBox" Then
                controlDentro.Font = New System.Drawing.Font("Microsoft Sans Serif", FONT_2, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                controlDentro.ForeColor = Color.FromArgb(fuente.ColorRed(Principal.CONCOLOR2), fuente.ColorGreen(Principal.CONCOLOR2), fuente.ColorBlue(Principal.CONCOLOR2))
            End If
            If controlDentro.GetType.Name = "CheckBox" Then
                controlDentro.Font = New System.Drawing.Font("Microsoft Sans Serif", FONT_1, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                controlDentro.ForeColor = Color.FromArgb(fuente.ColorRed(Principal.CONCOLOR4), fuente.ColorGreen(Principal.CONCOLOR4), fuente.ColorBlue(Principal.CONCOLOR4))
            End If
            If controlDentro.GetType.Name = "Button" Then
                controlDentro.Font = New System.Drawing.Font("Microsoft Sans Serif", FONT_3, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(0, Byte))
                controlDentro.ForeColor = Color.FromArgb(fuente.ColorRed(Principal.CONCOLOR3), fuente.ColorGreen(Principal.CONCOLOR3), fuente.ColorBlue(Principal.CONCOLOR3))
            End If
        Next
    End Sub


    ''' <summary>
    ''' Same Escape and null-character handling as txtBuscar_KeyPress, attached at load to every
    ''' top-level control.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Tecla As Short
        Tecla = Asc(e.KeyChar)
        If Tecla = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
        If Tecla = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears both boxes and then applies fonts before reading the settings, so the gradient colors
    ''' and window state from ElriVo.xml are set last and the refresh paints with them.
    ''' </summary>
    Private Sub Buscar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtResultado.Text = ""
        txtBuscar.Text = ""

        AsignarEventos(Me)
        Configuraciones()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The settings file ElriVo.xml must sit beside the executing assembly and contain
    ''' configuration/Usuario. Every add element there needs a key attribute, or the loop throws.
    ''' </summary>
    Public Sub Configuraciones()
        ' Reads the add entries under configuration/Usuario: key Buscar sets the window state, and
        ' BuscarColor1 and BuscarColor2 set the two gradient colors through ColorDesdeNombre.
        ' Entries with any other key are ignored, and a missing file or element throws out of
        ' Load.
        Dim thisAssembly As System.Reflection.Assembly
        Dim dir As String
        Dim IMG_INFO As System.IO.FileInfo
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly
        dir = thisAssembly.Location
        Dim ver As String = dir
        ver = System.IO.Path.GetDirectoryName(dir)
        IMG_INFO = New System.IO.FileInfo(ver & "\ElriVo.xml")
        Dim XmlDoc As New Xml.XmlDocument
        XmlDoc.Load(IMG_INFO.FullName)
        Dim xnSalir As Xml.XmlNode
        For Each xnSalir In XmlDoc.Item("configuration").Item("Usuario")
            If xnSalir.Name = "add" Then
                If xnSalir.Attributes.GetNamedItem("key").Value = "Buscar" Then
                    ' Only "1" maximizes; any other value, including an empty one, opens the form
                    ' in normal state.
                    If xnSalir.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xnSalir.Attributes.GetNamedItem("key").Value = "BuscarColor1" Then
                    TopLeftColor.Color = ColorDesdeNombre(xnSalir.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If xnSalir.Attributes.GetNamedItem("key").Value = "BuscarColor2" Then
                    BottomRightColor.Color = ColorDesdeNombre(xnSalir.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current window state as "1" or "0" and both color names back into the matching
    ''' add entries, then saves the whole file. Only entries that already exist are updated; none
    ''' are created.
    ''' </summary>
    Private Sub frmMensaje_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim thisAssembly As System.Reflection.Assembly
        Dim dir As String
        Dim IMG_INFO As System.IO.FileInfo
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly
        dir = thisAssembly.Location
        Dim ver As String = dir
        ver = System.IO.Path.GetDirectoryName(dir)
        IMG_INFO = New System.IO.FileInfo(ver & "\ElriVo.xml")

        Dim XmlDoc As New Xml.XmlDocument
        XmlDoc.Load(IMG_INFO.FullName)
        Dim xnSalir As Xml.XmlNode
        For Each xnSalir In XmlDoc.Item("configuration").Item("Usuario")
            If xnSalir.Name = "add" Then
                If xnSalir.Attributes.GetNamedItem("key").Value = "Buscar" Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        xnSalir.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xnSalir.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xnSalir.Attributes.GetNamedItem("key").Value = "BuscarColor1" Then
                    xnSalir.Attributes.GetNamedItem("value").Value = color1
                End If
                If xnSalir.Attributes.GetNamedItem("key").Value = "BuscarColor2" Then
                    xnSalir.Attributes.GetNamedItem("value").Value = color2
                End If
            End If
        Next
        ' Runs on every close, so the file is rewritten even when nothing changed.
        XmlDoc.Save(IMG_INFO.FullName)

    End Sub

    Private Sub lstDetalle1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lstDetalle1.Layout

    End Sub

    Private Sub lstDetalle2_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lstDetalle2.Layout

    End Sub

    Private Sub Frame2_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Frame2.Layout

    End Sub

    Private Sub txtBuscar_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles txtBuscar.Layout

    End Sub

    Private Sub Frame1_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Frame1.Layout

    End Sub
End Class
