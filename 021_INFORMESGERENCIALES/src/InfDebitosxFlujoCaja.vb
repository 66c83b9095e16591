' Provides a filter form for a report of debits grouped by cash-flow type. The user fills
' debit-number, cash-flow-number and date ranges. Pressing '*' in a range box opens a search, and
' leaving a box runs a lookup. Either way the found key goes into the box's Tag and a description
' into a label. Mostrar runs Validaciones, then ArmarConsulta writes the SQL filter into
' condiciones, then InfContratos passes that filter and the labels to the report. Configuraciones
' restores the window state and gradient colours from ElriVo.xml at load, and _Closing writes them
' back.
Imports System.Drawing.Drawing2D
Public Class InfDebitosxFlujoCaja
    Inherits System.Windows.Forms.Form

    Dim SentInformes As New SentInformes.Informes
    Dim sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' SQL fragment that ArmarConsulta rebuilds on every Mostrar and InfContratos reads. Every
    ''' clause it adds begins with AND.
    ''' </summary>
    Dim condiciones As String = ""
    Dim orden As String = ""
    Dim existencia As Long = 0
    Dim costo As Long = 0
    Dim moneda_informe As Long = 0
    Private fecha_ingreso As Boolean
    Dim ann As New Funcion.Sistema
    Private CargarDatos As Boolean = True
    Private ds As New DataSet
    Private Dsdetalle As New DataSet
    ''' <summary>
    ''' Colour names that ColorChanged fills and _Closing writes to the settings file.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
    Private decimales As Integer
    Private candecimales As Integer

    ''' <summary>
    ''' Keeps the colour names so _Closing can save them. Configuraciones reads them back with
    ''' ColorDesdeNombre.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Repaints at once so OnPaintBackground redraws the gradient with the newly picked
        ' colours.
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the client area with a diagonal gradient from TopLeftColor to BottomRightColor instead
    ''' of a solid back colour. The empty Catch swallows drawing errors, such as the brush
    ''' constructor rejecting a zero-sized client rectangle while the form is minimized. If the
    ''' constructor threw, brush is still Nothing, which is why Finally checks it before disposing.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As Brush
        Try
            brush = New LinearGradientBrush(Me.ClientRectangle, Me.TopLeftColor.Color, Me.BottomRightColor.Color, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not brush Is Nothing Then
                brush.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The gradient is stretched over ClientRectangle, so any size change must repaint the whole
    ''' form, not just the newly exposed strip.
    ''' </summary>
    Private Sub Linea_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml next to the executing assembly. The file and its configuration/Usuario
    ''' element must exist, because Load and Item are used without checks. A value of "1" maximizes
    ''' the form, and any other value leaves it Normal.
    ''' </summary>
    Private Sub Configuraciones()
        Dim appPath As Reflection.Assembly
        ' GetExecutingAssembly is Shared, so calling it through the still-unassigned variable
        ' works.
        appPath = appPath.GetExecutingAssembly
        Dim RutaSentencia As String
        RutaSentencia = appPath.Location
        Dim Ruta As String = RutaSentencia
        Ruta = System.IO.Path.GetDirectoryName(RutaSentencia)
        Dim fileInfo As New System.IO.FileInfo(Ruta & "\ElriVo.xml")
        Dim xmlDocument As New System.Xml.XmlDocument
        ' With no resolver, loading does not fetch any DTD or external entity the file might
        ' reference.
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(fileInfo.FullName)
        Dim xmlNodoHijo As System.Xml.XmlNode
        ' Each add element is matched on its key attribute against the form's Name. The exact name
        ' selects the window state. The name plus "Color1" or "Color2", e.g.
        ' "InfDebitosxFlujoCajaColor1", selects a gradient colour. Every add element must have a
        ' key attribute, because GetNamedItem would return Nothing and the .Value access would
        ' fail.
        For Each xmlNodoHijo In xmlDocument.Item("configuration").Item("Usuario")
            If xmlNodoHijo.Name = "add" Then
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If xmlNodoHijo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(xmlNodoHijo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(xmlNodoHijo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones, but writes instead of reading. It only updates add entries that
    ''' already exist, so a key missing from the file is never created and that setting is not
    ''' saved.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim appPath As Reflection.Assembly
        appPath = appPath.GetExecutingAssembly

        Dim RutaSentencia As String
        RutaSentencia = appPath.Location
        Dim Ruta As String = RutaSentencia
        Ruta = System.IO.Path.GetDirectoryName(RutaSentencia)
        Dim fileInfo As New System.IO.FileInfo(Ruta & "\ElriVo.xml")
        Dim xmlDocument As New System.Xml.XmlDocument
        xmlDocument.XmlResolver = Nothing
        xmlDocument.Load(fileInfo.FullName)
        Dim xmlNodoHijo As System.Xml.XmlNode
        For Each xmlNodoHijo In xmlDocument.Item("configuration").Item("Usuario")
            If xmlNodoHijo.Name = "add" Then
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Only Maximized is stored as "1". Normal and Minimized both become "0", so a
                    ' form closed while minimized reopens Normal.
                    If Me.WindowState = FormWindowState.Maximized Then
                        xmlNodoHijo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xmlNodoHijo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color1" Then
                    xmlNodoHijo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If xmlNodoHijo.Attributes.GetNamedItem("key").Value = Me.Name.ToString + "Color2" Then
                    xmlNodoHijo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Rewrites the whole settings file in place, including entries of other forms that were
        ' read and left untouched.
        xmlDocument.Save(fileInfo.FullName)
    End Sub

    ''' <summary>
    ''' Attached by AsignarEventos to the form's child controls, so Esc (character 27) closes the
    ''' form from whichever of them has focus.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Key As Short = Asc(e.KeyChar)
        If Key = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Styles controls by their exact runtime type name, so a subclass is only styled if its name
    ''' is listed, as TxtConta is. Each font is a TAMANO size plus 0.25 points. Each colour is
    ''' rebuilt from a CONCOLOR value split into red, green and blue by Funcion. The loop covers
    ''' only the direct children of elControl and does not recurse, so controls nested inside a
    ''' GroupBox get neither the style nor the Esc handler.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Control)

        Dim Rut_Funciones As New Funcion.Funcion

        Dim otroControl As Control

        Dim TamanoLetra1 As New System.Single
        Dim TamanoLetra2 As New System.Single
        Dim TamanoLetra3 As New System.Single
        Dim TamanoLetra4 As New System.Single
        TamanoLetra1 = TAMANO1 + 0.25
        TamanoLetra2 = TAMANO2 + 0.25
        TamanoLetra3 = TAMANO3 + 0.25
        TamanoLetra4 = TAMANO4 + 0.25

        For Each otroControl In elControl.Controls
            Dim nombreControl As String
            'Salir de los formularios con ESC
            AddHandler otroControl.KeyPress, AddressOf Salir
            nombreControl = otroControl.GetType.Name
            If nombreControl = "TextBox" Or nombreControl = "RadioButton" Or nombreControl = "TxtConta" Or nombreControl = "ComboBox" Then
                otroControl.Font = New Font("Microsoft Sans Serif", TamanoLetra1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(Rut_Funciones.ColorRed(CONCOLOR1), Rut_Funciones.ColorGreen(CONCOLOR1), Rut_Funciones.ColorBlue(CONCOLOR1))
            End If

            If nombreControl = "Label" Or nombreControl = "GroupBox" Then
                otroControl.Font = New Font("Microsoft Sans Serif", TamanoLetra2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(Rut_Funciones.ColorRed(CONCOLOR2), Rut_Funciones.ColorGreen(CONCOLOR2), Rut_Funciones.ColorBlue(CONCOLOR2))
            End If

            If nombreControl = "CheckBox" Then
                otroControl.Font = New Font("Microsoft Sans Serif", TamanoLetra1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(Rut_Funciones.ColorRed(CONCOLOR4), Rut_Funciones.ColorGreen(CONCOLOR4), Rut_Funciones.ColorBlue(CONCOLOR4))
            End If

            If nombreControl = "Button" Then
                otroControl.Font = New Font("Microsoft Sans Serif", TamanoLetra3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                otroControl.ForeColor = Color.FromArgb(Rut_Funciones.ColorRed(CONCOLOR3), Rut_Funciones.ColorGreen(CONCOLOR3), Rut_Funciones.ColorBlue(CONCOLOR3))
            End If

        Next otroControl

    End Sub

    ''' <summary>
    ''' "0" means there is nothing to show, so callers can pass a Fecha control's Mensaje value
    ''' without checking it first. Any other text is shown in the auto-showing, auto-hiding, fading
    ''' popup.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)

        If mensaje_desplegar <> "0" Then
            WinPopup1.WinPopupTitulo = "ElriVo"
            WinPopup1.WinPopupMensaje = mensaje_desplegar
            WinPopup1.WinPopupAutoHide = True
            WinPopup1.WinPopupGosthSpeed = 25
            WinPopup1.WinPopupAutoShow = True
            WinPopup1.WinPopupGosth = True
        End If

    End Sub

    ''' <summary>
    ''' A Tag of 0 marks a range box with no looked-up key, and each label is the description paired
    ''' with one box. Resetting Campo_clave_tablas keeps an old search result from leaking into the
    ''' next lookup.
    ''' </summary>
    Public Sub Limpiar()

        TextBox1.Text = ""
        TextBox2.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()

        TextBox1.Text = ""
        TextBox1.Tag = 0
        TextBox2.Text = ""
        TextBox2.Tag = 0
        TextBox3.Text = ""
        TextBox3.Tag = 0
        TextBox4.Text = ""
        TextBox4.Tag = 0

        ' After clearing, the upper date defaults to today, so ArmarConsulta will add an upper
        ' date limit unless the user empties Fecha2.
        Fecha2.Text = Today.ToShortDateString
        Label18.Text = ""
        Label30.Text = ""
        Label6.Text = ""
        Label7.Text = ""

        Campo_clave_tablas = 0
        fecha_ingreso = False

        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' The trailing asterisk appears on exactly the four range fields whose KeyPress opens a search
    ''' when '*' is pressed.
    ''' </summary>
    Public Sub texto()

        Label1.Text = "Desde Débito*"
        Label13.Text = "Hasta Débito*"
        Label5.Text = "Desde Fecha Inicio"
        Label2.Text = "Hasta Fecha Inicio"
        Label3.Text = "Desde Flujo*"
        Label4.Text = "Hasta Flujo*"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"
    End Sub

    ''' <summary>
    ''' AsignarEventos runs first so every child control already has its Esc handler and style.
    ''' Configuraciones runs last so the saved window state and colours override the designer
    ''' values.
    ''' </summary>
    Private Sub ChequesEmitidosXProveedor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AsignarEventos(Me) 'ASIGNO EL EVENTO KEY PRESS A TODOS LOS COMPONENTES PARA EFECTOS DE ESC
        Limpiar() 'LIMPIO TODOS LOS COMPONENTES
        texto() 'LE CARGO EL TEXTO A LOS LABELS
        Configuraciones()
    End Sub

    ''' <summary>
    ''' Enter (13) moves to the next box. '*' (42) opens the debit search, which reports its result
    ''' through the shared Campo_clave_tablas (0 when nothing was chosen) and Campo_numero_tablas.
    ''' Unlike TextBox2, this box applies no character filter.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        Dim Key As Short = Asc(e.KeyChar)
        If Key = 13 Then
            TextBox2.Focus()
        End If


        If Key = 42 Then 'BUSCADOR GENERAL
            Buscar_Tabla("DEBITOS", "NOMBREBENE", "CODDEBITO", "CONVERT(VARCHAR(25),NUMBOLETA)", "Buscar Débito", "", "", " ", "CONVERT(VARCHAR(10),FECHA,103)", "Emisión", "CONVERT(VARCHAR(10),FECHAVENCIMIENTO,103)", "Vencimiento", "LTRIM(STR(IMPORTE,18,2))", "Importe", "NUMCUENTA", "Cuenta", "")
            If Campo_clave_tablas = 0 Then
                TextBox1.Tag = 0
                TextBox1.Text = ""
                Label18.Text = ""
            Else
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = Campo_numero_tablas
                ' Shows the bank number and name and the account number of the chosen debit, read
                ' from DEBITOS joined to BANCO.
                Label18.Text = sentFuncion.Descripcion_Tabla("LTRIM(RTRIM((SELECT 'Banco:(' + rtrim(NUMBANCO) + ') ' + DESBANCO FROM BANCO WHERE CODBANCO = D.CODBANCO))) + '  - Nº de Cuenta: ' + RTRIM(LTRIM(D.NUMCUENTA))", "DEBITOS D", "D.CODDEBITO", TextBox1.Tag, EmpCodigo)
            End If
            ' Setting Key to 0 makes the last line mark the event handled, so the '*' itself is
            ' not typed into the box.
            Key = 0
        End If
        If Key = 0 Then e.Handled = True
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim Key As Short = Asc(e.KeyChar)
        Dim p As Object
        ' Whitelist of characters the box accepts. It includes backspace, Enter and space so
        ' editing and navigation still work, and '*' so the search branch can run. Any other
        ' character, such as '-', sets Key to 0 and is swallowed.
        p = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(p, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                TextBox3.Focus()
            End If

        End If

        If Key = 42 Then 'BUSCADOR GENERAL
            Buscar_Tabla("DEBITOS", "NOMBREBENE", "CODDEBITO", "CONVERT(VARCHAR(25),NUMBOLETA)", "Buscar Débito", "", "", " ", "CONVERT(VARCHAR(10),FECHA,103)", "Emisión", "CONVERT(VARCHAR(10),FECHAVENCIMIENTO,103)", "Vencimiento", "LTRIM(STR(IMPORTE,18,2))", "Importe", "NUMCUENTA", "Cuenta", "")
            If Campo_clave_tablas = 0 Then
                TextBox2.Tag = 0
                TextBox2.Text = ""
                Label30.Text = ""
            Else
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = Campo_numero_tablas
                Label30.Text = sentFuncion.Descripcion_Tabla("LTRIM(RTRIM((SELECT 'Banco:(' + rtrim(NUMBANCO) + ') ' + DESBANCO FROM BANCO WHERE CODBANCO = D.CODBANCO))) + '  - Nº de Cuenta: ' + RTRIM(LTRIM(D.NUMCUENTA))", "DEBITOS D", "D.CODDEBITO", TextBox2.Tag, EmpCodigo)

            End If
            Key = 0
        End If
        If Key = 0 Then e.Handled = True

    End Sub

    ''' <summary>
    ''' Date boxes have no search, so '*' instead shows whatever message the date control reports
    ''' through Mensaje.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim Key As Short = Asc(e.KeyChar)
        If Key = 13 Then Fecha2.Focus()
        If Key = 42 Then 'BUSCADOR GENERAL
            Mensaje(Fecha1.Mensaje)
        End If
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim Key As Short = Asc(e.KeyChar)
        If Key = 13 Then Me.cmdMostrar.Focus()
        If Key = 42 Then 'BUSCADOR GENERAL
            Mensaje(Fecha2.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Up and Down arrows move focus around the debit and date boxes. TextBox3 and TextBox4 have no
    ''' working arrow handling, so the ring only passes through them via Enter.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                Fecha2.Focus()
            Case Keys.Down
                TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox1.Focus()
            Case Keys.Down
                TextBox3.Focus()
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
            Case Keys.Down
                Fecha2.Focus()
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                Fecha1.Focus()
            Case Keys.Down
                TextBox1.Focus()
        End Select
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' The debit bounds are compared as strings, not numbers. For example "10" &lt; "9" is True, so
    ''' a From of 9 and a To of 10 is rejected. Dates are compared as dates, and only when both are
    ''' filled. The cash-flow range is not checked. A failure shows the message and returns focus to
    ''' the upper-bound control.
    ''' </summary>
    Function Validaciones() As Boolean

        If (TextBox1.Text.Length() <> 0) And (TextBox2.Text.Length <> 0) Then
            If TextBox2.Text < TextBox1.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If
        If ( _
            Fecha1.FechaCadena <> "" And _
            Fecha2.FechaCadena <> "") Then
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor")
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        If RTrim(TextBox1.Text.Trim()) <> "" Then
            ' Validar_Tabla turns the typed NUMBOLETA into its CODDEBITO key, and the code treats
            ' 0 as not found. The report filters on the typed text, not on this Tag.
            TextBox1.Tag = sentFuncion.Validar_Tabla("CODDEBITO", "DEBITOS", "NUMBOLETA", TextBox1.Text, EmpCodigo)
            Label18.Text = sentFuncion.Descripcion_Tabla("LTRIM(RTRIM((SELECT 'Banco:(' + rtrim(NUMBANCO) + ') ' + DESBANCO FROM BANCO WHERE CODBANCO = D.CODBANCO))) + '  - Nº de Cuenta: ' + RTRIM(LTRIM(D.NUMCUENTA))", "DEBITOS D", "D.CODDEBITO", TextBox1.Tag, EmpCodigo)
            ' On an unknown number the message is shown and focus goes back to the box. The text
            ' itself is kept.
            If TextBox1.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox1.Focus()
            End If
        Else
            Label18.Text = ""
        End If
    End Sub

    Private Sub TextBoX2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If RTrim(TextBox2.Text.Trim()) <> "" Then
            TextBox2.Tag = sentFuncion.Validar_Tabla("CODDEBITO", "DEBITOS", "NUMBOLETA", TextBox2.Text, EmpCodigo)
            Label30.Text = sentFuncion.Descripcion_Tabla("LTRIM(RTRIM((SELECT 'Banco:(' + rtrim(NUMBANCO) + ') ' + DESBANCO FROM BANCO WHERE CODBANCO = D.CODBANCO))) + '  - Nº de Cuenta: ' + RTRIM(LTRIM(D.NUMCUENTA))", "DEBITOS D", "D.CODDEBITO", TextBox2.Tag, EmpCodigo)

            If TextBox2.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox2.Focus()
            End If
        Else
            Label30.Text = ""
        End If
    End Sub

    Private Sub Fecha1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha1.Validated
        Mensaje(Fecha1.Mensaje)
    End Sub

    ''' <summary>
    ''' An emptied Fecha2 is refilled with today, so the upper date bound is almost always present
    ''' when the report runs.
    ''' </summary>
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
        If Fecha2.FechaCadena = "" Then
            Fecha2.Text = Today.ToShortDateString
        End If

    End Sub

    ''' <summary>
    ''' Each pair of bounds gives one of three cases. Both filled gives a closed range, one filled
    ''' gives an open-ended bound, and neither adds nothing. Emptiness is tested on trimmed text,
    ''' but the untrimmed text goes into the SQL. Single quotes are doubled so a typed apostrophe
    ''' stays inside the literal. For example, From "100" with To empty adds "AND D.NUMBOLETA &gt;=
    ''' '100' ".
    ''' </summary>
    Sub ArmarConsulta()
        condiciones = ""
        If (TextBox1.Text.Trim.Length() <> 0) And (TextBox2.Text.Trim.Length <> 0) Then
            ' NUMBOLETA is compared as a quoted string, so the database orders it as text,
            ' matching the string check in Validaciones.
            condiciones &= "AND D.NUMBOLETA >= '" & Replace(TextBox1.Text, "'", "''") & "' AND D.NUMBOLETA <= '" & Replace(TextBox2.Text, "'", "''") & "' "
        End If

        If (TextBox1.Text.Trim.Length() <> 0) And (TextBox2.Text.Trim.Length() = 0) Then
            condiciones &= "AND D.NUMBOLETA >= '" & Replace(TextBox1.Text, "'", "''") & "' "
        End If

        If (TextBox1.Text.Trim.Length() = 0) And (TextBox2.Text.Trim.Length() <> 0) Then
            condiciones &= "AND D.NUMBOLETA <= '" & Replace(TextBox2.Text, "'", "''") & "' "
        End If

        If (TextBox3.Text.Trim.Length() <> 0) And (TextBox4.Text.Trim.Length <> 0) Then
            condiciones &= "AND TD.NUMTIPOFLUJODET >= '" & Replace(TextBox3.Text, "'", "''") & "' AND TD.NUMTIPOFLUJODET <= '" & Replace(TextBox4.Text, "'", "''") & "' "
        End If

        If (TextBox3.Text.Trim.Length() <> 0) And (TextBox4.Text.Trim.Length() = 0) Then
            condiciones &= "AND TD.NUMTIPOFLUJODET >= '" & Replace(TextBox3.Text, "'", "''") & "' "
        End If

        If (TextBox3.Text.Trim.Length() = 0) And (TextBox4.Text.Trim.Length() <> 0) Then
            condiciones &= "AND TD.NUMTIPOFLUJODET <= '" & Replace(TextBox4.Text, "'", "''") & "' "
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            ' The start date is widened to 00:00:00 and the end date to 23:59:59, so debits with a
            ' time of day on the last selected date are still included.
            condiciones &= " AND D.FECHA >= CAST('" & Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) AND D.FECHA <= CAST('" & Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If

        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena = "" Then
            condiciones &= " AND D.FECHA >= CAST('" & Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) "
        End If

        If Fecha1.FechaCadena = "" And Fecha2.FechaCadena <> "" Then
            condiciones &= " AND D.FECHA <= CAST('" & Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If

    End Sub

    ''' <summary>
    ''' Builds and shows the report from the condiciones fragment set by ArmarConsulta. The date
    ''' texts and the four description labels are also passed to infDebitosSegunFlujo, together with
    ''' the XSD location that describes its dataset.
    ''' </summary>
    Sub InfContratos()

        Dim Ruta As String
        Dim ln_Sistema As New Funcion.Sistema
        Dim sentInforme As New SentInformes.Informes
        Dim FrmInforme As New VerInformes

        Ruta = ln_Sistema.AppPath(False)
        Dim res As String
        Try
            ' When the application path ends in "bin", the last four characters (the separator and
            ' "bin") are cut, so the XSD is read from the parent folder. The Try has no Catch, so
            ' a path shorter than three characters still throws out of this method.
            res = Ruta.Substring(Ruta.Length() - 3, 3)
            If res = "bin" Then
                Ruta = Ruta.Substring(0, Ruta.Length() - 4)
            End If
        Finally
        End Try

        'Paso 2. Localizar el archivo XSD (llamado DsInforme.xsd)
        Dim UbicacionArchivoXSD As String = Ruta & "\DsInforme.xsd"
        Dim FrmMuestraInforme As New VerInformes

        ' A fresh report object is created on each call, and each call opens a new, non-modal
        ' maximized viewer, so repeated clicks leave several viewers open.
        reporte = New Reportes.InfDebitoxFlujo

        FrmMuestraInforme.MyCrystalReportViewer1.DisplayGroupTree = FrmMuestraInforme.MyCrystalReportViewer1.DisplayGroupTree
        reporte.SetDataSource(sentInforme.infDebitosSegunFlujo(UbicacionArchivoXSD, condiciones, Fecha1.Text, Fecha2.Text, Me.Label18.Text, Me.Label30.Text, Me.Label6.Text, Label7.Text, EmpCodigo))
        FrmMuestraInforme.MyCrystalReportViewer1.ReportSource = reporte
        FrmMuestraInforme.WindowState = FormWindowState.Maximized

        FrmMuestraInforme.Show()

    End Sub

    ''' <summary>
    ''' Builds the current date as day/month/four-digit year from separate Format calls, so the
    ''' order does not depend on the culture's short date pattern. Day 5 of month 3, for example,
    ''' gives "05/03/" followed by the year.
    ''' </summary>
    Private Function funFecha() As String

        Dim fecha_str, s_ano As String
        fecha_str = Format(Now, "dd")
        fecha_str = fecha_str & "/" & Format(Now, "MM")

        s_ano = (Format(Now, "yyyy"))

        fecha_str = fecha_str & "/" & s_ano

        funFecha = fecha_str

    End Function

    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The order matters. Validation must pass first, and ArmarConsulta must refresh condiciones
    ''' before InfContratos reads it, or the report would use the previous filter.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarConsulta()
            InfContratos()
        End If

    End Sub

    ''' <summary>
    ''' Same whitelist and Enter handling as TextBox2. Here '*' searches TIPOFLUJODET, and the box
    ''' is filled with NUMTIPOFLUJODET read back by key, not with Campo_numero_tablas.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim Key As Short = Asc(e.KeyChar)
        Dim p As Object
        p = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(p, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                TextBox4.Focus()
            End If

        End If

        If Key = 42 Then 'BUSCADOR GENERAL
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox3.Tag = 0
                TextBox3.Text = ""
                Label6.Text = ""
            Else
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
                Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
            End If
            Key = 0
        End If
        If Key = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Enter here moves focus to Fecha1, carrying the Enter chain from the cash-flow range into the
    ''' dates.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress

        Dim Key As Short = Asc(e.KeyChar)

        Dim p As Object
        p = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(p, Chr(Key)) = 0 Then
            Key = 0
        Else
            If Key = 13 Then
                Me.Fecha1.Focus()
            End If

        End If

        ' Same cash-flow search as TextBox3, but the result goes to TextBox4 and Label7, the upper
        ' bound and its description.
        If Key = 42 Then 'BUSCADOR GENERAL
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox4.Tag = 0
                TextBox4.Text = ""
                Label7.Text = ""
            Else
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
                Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
            End If
            Key = 0
        End If
        If Key = 0 Then e.Handled = True
    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If RTrim(TextBox3.Text.Trim()) <> "" Then
            ' Looks up the cash-flow key by its number. This path shows DESTIPOFLUJODET without
            ' the RTRIM the '*' search applies, so the label may keep trailing spaces.
            TextBox3.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox3.Text, EmpCodigo)
            Label6.Text = sentFuncion.Descripcion_Tabla("DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", TextBox3.Tag, EmpCodigo)
            If TextBox3.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox3.Focus()
            End If
        Else
            Label6.Text = ""
        End If

    End Sub

    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        If RTrim(TextBox4.Text.Trim()) <> "" Then
            ' Same lookup as TextBox3_Validated for the upper cash-flow bound. A Tag of 0 keeps
            ' focus here until a valid number or an empty box is entered.
            TextBox4.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox4.Text, EmpCodigo)
            Label7.Text = sentFuncion.Descripcion_Tabla("DESTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", TextBox4.Tag, EmpCodigo)

            If TextBox4.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox4.Focus()
            End If
        Else
            Label7.Text = ""
        End If

    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown

    End Sub

    Private Sub Fecha2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fecha2.TextChanged

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
