' Lets the user pick a range of TIPOFLUJODET numbers and opens a report filtered to that range.
' Each of the two text boxes takes a number typed in and checked against the table when the box is
' validated, or one chosen from a search popup opened by typing '*'. Each box keeps the matching
' code in its Tag and shows the description in a label. cmdMostrar_Click runs Validaciones, then
' ArmarConsulta writes the SQL filter into the condiciones field, which InformeTipoDebito passes
' to the report data source. Window state and the two gradient colors are read from an XML file
' beside the assembly at load and written back on closing.
Imports System.ComponentModel
Imports System.Xml
Imports System.Reflection

Public Class InfTipoFlujo

    Private SentInformes As New SentInformes.Informes
    ''' <summary>
    ''' Shared lookup helper used by the key-press and Validated handlers to turn a TIPOFLUJODET
    ''' number into its code and description.
    ''' </summary>
    Dim sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' SQL filter fragment rebuilt by ArmarConsulta on each request and read by the report methods;
    ''' empty means no range filter.
    ''' </summary>
    Dim condiciones As String = ""
    Dim orden As String = ""
    Dim existencia As Long = 0
    Dim costo As Long = 0
    Dim moneda_informe As Long = 0
    Dim fecha_ingreso As Boolean
    Dim ann As New Funcion.Sistema
    Dim CargarDatos As Boolean = True
    Dim ds As New DataSet
    Dim Dsdetalle As New DataSet
    ''' <summary>
    ''' Names of the current gradient colors, kept in step by ColorChanged so that _Closing can save
    ''' them; until that handler runs they stay Nothing.
    ''' </summary>
    Dim Color1, Color2 As String
    Dim decimales, candecimales As Integer

    ''' <summary>
    ''' Repaints so the new gradient shows at once. Color.Name gives a known color's name, or the
    ''' hex ARGB text for other colors, and that text is what gets saved.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        Me.Refresh()
        Me.Color1 = TopLeftColor.Color.Name.ToString
        Me.Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of a flat background; the brush is released in Finally even if painting throws.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brocha As Brush = Nothing
        Try
            brocha = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(brocha, Me.ClientRectangle)
        Catch ex As Exception
        Finally
            If Not brocha Is Nothing Then
                brocha.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A gradient is sized to the client rectangle, so resizing forces a full repaint; without it,
    ''' stretched areas would keep the old gradient.
    ''' </summary>
    Private Sub Linea_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads the add entries under configuration/Usuario. The key equal to the form's Name selects
    ''' the window state, where "1" means maximized and any other value means normal. The keys
    ''' Name+"Color1" and Name+"Color2" give the gradient colors. Entries with other keys are
    ''' ignored, and missing keys leave the designer defaults.
    ''' </summary>
    Private Sub Configuraciones()
        Dim aEnsamblado As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = aEnsamblado.Location
        Dim directorio As String = System.IO.Path.GetDirectoryName(path)

        ' The settings file is looked up in the directory of the executing assembly, not the
        ' working directory.
        Dim appEXE As New System.IO.FileInfo(directorio & "\ElriVo.xml")
        Dim myXmlDoc As New XmlDocument
        myXmlDoc.Load(appEXE.FullName)

        For Each configElement As XmlNode In myXmlDoc.Item("configuration").Item("Usuario")

            If configElement.Name = "add" Then

                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    If configElement.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If

                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString + "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(configElement.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString + "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(configElement.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones in reverse: it overwrites only entries that already exist for this
    ''' form, adds none, and saves the whole file back, so every key the file holds must already be
    ''' present for a value to persist.
    ''' </summary>
    Private Sub _Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim aEnsamblado As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim path As String = aEnsamblado.Location
        Dim directorio As String = System.IO.Path.GetDirectoryName(path)

        Dim appEXE As New System.IO.FileInfo(directorio & "\ElriVo.xml")
        Dim myXmlDoc As New XmlDocument
        myXmlDoc.Load(appEXE.FullName)

        For Each configElement As XmlNode In myXmlDoc.Item("configuration").Item("Usuario")

            If configElement.Name = "add" Then

                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        configElement.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        configElement.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString + "Color1" Then
                    configElement.Attributes.GetNamedItem("value").Value = Color1
                End If
                If configElement.Attributes.GetNamedItem("key").Value = Name.ToString + "Color2" Then
                    configElement.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saving rewrites the file in place; an entry whose Color1 or Color2 is still Nothing is
        ' written from that field as it stands.
        myXmlDoc.Save(appEXE.FullName)
    End Sub

    ''' <summary>
    ''' Attached to every direct child control by AsignarEventos, so pressing Escape (code 27) in
    ''' any of them closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Gives controls the shared font sizes and colors from Principal, matching them by the exact
    ''' runtime type name. It walks only the direct children of the control passed in, with no
    ''' recursion, so controls nested inside a GroupBox or panel get neither the styling nor the
    ''' Escape handler.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As Windows.Forms.Control)
        Dim elTag1, elTag2, elTag3, elTag4 As Single
        Dim losControles As Control
        Dim funcion As New Funcion.Funcion

        ' Each size is the configured value plus a quarter point, e.g. a TAMANO1 of 8 gives 8.25
        ' pt text boxes.
        elTag1 = CDbl(Principal.TAMANO1) + 0.25
        elTag2 = CDbl(Principal.TAMANO2) + 0.25
        elTag3 = CDbl(Principal.TAMANO3) + 0.25
        elTag4 = CDbl(Principal.TAMANO4) + 0.25

        For Each losControles In elControl.Controls()
            AddHandler losControles.KeyPress, New KeyPressEventHandler(AddressOf Salir)
            ' Text boxes, radio buttons, TxtConta and combo boxes share size 1 and color 1; labels
            ' and group boxes use size 2 and color 2; check boxes use size 1 with color 4; buttons
            ' use size 3 and color 3.
            If losControles.GetType.Name = "TextBox" Or losControles.GetType.Name = "RadioButton" Or losControles.GetType.Name = "TxtConta" Or losControles.GetType.Name = "ComboBox" Then
                losControles.Font = New System.Drawing.Font("Microsoft Sans Serif", elTag1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                losControles.ForeColor = Color.FromArgb(funcion.ColorRed(Principal.CONCOLOR1), funcion.ColorGreen(Principal.CONCOLOR1), funcion.ColorBlue(Principal.CONCOLOR1))
            End If
            If losControles.GetType.Name = "Label" Or losControles.GetType.Name = "GroupBox" Then
                losControles.Font = New System.Drawing.Font("Microsoft Sans Serif", elTag2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                losControles.ForeColor = Color.FromArgb(funcion.ColorRed(Principal.CONCOLOR2), funcion.ColorGreen(Principal.CONCOLOR2), funcion.ColorBlue(Principal.CONCOLOR2))
            End If
            If losControles.GetType.Name = "CheckBox" Then
                losControles.Font = New System.Drawing.Font("Microsoft Sans Serif", elTag1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                losControles.ForeColor = Color.FromArgb(funcion.ColorRed(Principal.CONCOLOR4), funcion.ColorGreen(Principal.CONCOLOR4), funcion.ColorBlue(Principal.CONCOLOR4))
            End If
            If losControles.GetType.Name = "Button" Then
                losControles.Font = New System.Drawing.Font("Microsoft Sans Serif", elTag3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                losControles.ForeColor = Color.FromArgb(funcion.ColorRed(Principal.CONCOLOR3), funcion.ColorGreen(Principal.CONCOLOR3), funcion.ColorBlue(Principal.CONCOLOR3))
            End If
        Next losControles

    End Sub

    ''' <summary>
    ''' The text "0" suppresses the popup, so callers can pass a result code straight through; any
    ''' other text is shown in an auto-hiding popup.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)
        If Not mensaje_desplegar = "0" Then
            WinPopup1.WinPopupTitulo = "OndaNet"
            WinPopup1.WinPopupMensaje = mensaje_desplegar
            WinPopup1.WinPopupAutoHide = True
            WinPopup1.WinPopupGosthSpeed = 25
            WinPopup1.WinPopupAutoShow = True
            WinPopup1.WinPopupGosth = True
        End If
    End Sub

    ''' <summary>
    ''' A Tag of 0 marks a box with no valid code. The search helper's shared key is also reset so a
    ''' stale selection is not reused. fecha_ingreso is cleared, and focus goes back to the "from"
    ''' box.
    ''' </summary>
    Public Sub Limpiar()
        TextBox3.Text = ""
        TextBox3.Tag = 0
        TextBox4.Text = ""
        TextBox4.Tag = 0
        Label6.Text = ""
        Label7.Text = ""
        MdBuscador.Campo_clave_tablas = 0
        fecha_ingreso = False
        TextBox3.Focus()
    End Sub

    ''' <summary>
    ''' The asterisk in the captions hints that typing '*' in the boxes opens the search popup.
    ''' </summary>
    Public Sub texto()
        Label3.Text = "Desde Tipo de Flujo" + "*"
        Label4.Text = "Hasta Tipo de Flujo" + "*"
        cmdMostrar.Text = "&Mostrar"
        cmdLimpiar.Text = "&Limpiar"

    End Sub

    ''' <summary>
    ''' Configuraciones runs last, so the saved window state and colors override whatever the
    ''' earlier steps or the designer set.
    ''' </summary>
    Private Sub ChequesEmitidosXProveedor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AsignarEventos(Me)
        Limpiar()
        texto()
        Configuraciones()
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub

    ''' <summary>
    ''' Rejects a range only when both ends are filled and "to" sorts before "from". The values are
    ''' compared as strings, so "10" counts as less than "9". A half-open or empty range always
    ''' passes.
    ''' </summary>
    Public Function Validaciones() As Boolean

        If TextBox3.Text.Trim.Length <> 0 And TextBox4.Text.Trim.Length <> 0 Then
            If TextBox4.Text < TextBox3.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox4.Focus()
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a fragment that starts with AND, so it is meant to follow an existing WHERE
    ''' condition. Single quotes are doubled before the values go into the SQL. For example, from
    ''' "05" with an empty "to" gives "AND TF.NUMTIPOFLUJODET &gt;= '05' ", and both boxes empty
    ''' give "". A box holding only spaces counts as empty, but a filled box is inserted untrimmed.
    ''' </summary>
    Public Sub ArmarConsulta()
        condiciones = ""

        If TextBox3.Text.Trim.Length <> 0 And TextBox4.Text.Trim.Length <> 0 Then
            condiciones &= "AND TF.NUMTIPOFLUJODET >= '" & TextBox3.Text.Replace("'", "''") & "' AND TF.NUMTIPOFLUJODET <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Trim.Length <> 0 And TextBox4.Text.Trim.Length = 0 Then
            condiciones &= "AND TF.NUMTIPOFLUJODET >= '" & TextBox3.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Trim.Length = 0 And TextBox4.Text.Trim.Length <> 0 Then
            condiciones &= "AND TF.NUMTIPOFLUJODET <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If

    End Sub

    ''' <summary>
    ''' Same report-opening path as InformeTipoDebito, but it loads the InfFlujoAsignado report and
    ''' also passes both range descriptions to the data source.
    ''' </summary>
    Public Sub InfFlujosAsignados()

        Dim Path As String
        Dim Ls_Form As VerInformes
        Dim Aplicacion As New Funcion.Sistema
        Dim ClsInformes As New SentInformes.Informes
        Dim lista As New VerInformes
        Dim Extension As String
        Path = Aplicacion.AppPath(False)
        Try
            ' A path shorter than three characters makes Substring throw, and with only a Finally
            ' block the exception reaches the caller.
            Extension = Path.Substring(Path.Length - 3, 3)
            If Extension = "bin" Then
                Path = Path.Substring(0, Path.Length - 4)
            End If
        Finally
        End Try

        Path = Path & "\DsInforme.xsd"

        Dim reporte As VerInformes

        reporte = New VerInformes
        ' The report object is held in the shared Principal.reporte, so opening a new report
        ' replaces the previous one there.
        Principal.reporte = New Reportes.InfFlujoAsignado()

        reporte.MyCrystalReportViewer1.DisplayGroupTree = reporte.MyCrystalReportViewer1.DisplayGroupTree
        Principal.reporte.SetDataSource(ClsInformes.infFlujoAsignado(Path, condiciones, Principal.EmpCodigo, Label6.Text, Label7.Text))
        reporte.MyCrystalReportViewer1.ReportSource = Principal.reporte
        reporte.WindowState = FormWindowState.Maximized
        reporte.Show()

    End Sub

    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The filter is built only after validation passes, and it must be built before the report is
    ''' requested, because the report reads condiciones.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        'Mostrar Informe
        'Si las validaciones ok
        If Validaciones() Then
            ArmarConsulta()
            InformeTipoDebito()
        End If
    End Sub

    ''' <summary>
    ''' Up and Down arrows both jump to the "to" box, since there are only two fields to move
    ''' between.
    ''' </summary>
    Private Sub TextBox3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox3.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                TextBox4.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox4.Focus()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Filters keystrokes to letters (including Spanish accented ones), digits, / &amp; # @, '*',
    ''' backspace, Enter and space; any other key is swallowed through KeyAscii = 0. Enter moves to
    ''' the "to" box.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim tecla2 As Object

        tecla2 = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & "*" & Chr(8) & Chr(13) & Chr(32)
        If InStr(CStr(tecla2), Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = 13 Then
            TextBox4.Focus()
        End If

        ' '*' (code 42) opens the search popup over TIPOFLUJODET, which leaves the chosen code in
        ' Campo_clave_tablas, or 0 if nothing was chosen. A chosen code fills Tag with the code,
        ' Text with its number and Label6 with its description. The '*' itself is then discarded.
        If KeyAscii = 42 Then
            Dim Consulta As String
            Consulta = "TIPOFLUJODET"
            MdBuscador.Buscar_Tabla(Consulta, "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If MdBuscador.Campo_clave_tablas = 0 Then
                TextBox3.Tag = 0           'codigo
                TextBox3.Text = ""         'numero
                Label6.Text = ""           'descripcion
            Else
                TextBox3.Tag = MdBuscador.Campo_clave_tablas
                TextBox3.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", MdBuscador.Campo_clave_tablas, Principal.EmpCodigo)
                Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", MdBuscador.Campo_clave_tablas, Principal.EmpCodigo)
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If


    End Sub

    Private Sub TextBox4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox4.KeyDown

        Select Case e.KeyCode
            Case Keys.Up
                TextBox3.Focus()
                e.Handled = True
            Case Keys.Down
                TextBox3.Focus()
                e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Same filter and search as TextBox3_KeyPress, but Enter moves to the Mostrar button and the
    ''' result fills TextBox4 and Label7.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim tecla2 As Object

        tecla2 = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789" & "*" & Chr(8) & Chr(13) & Chr(32)
        If InStr(CStr(tecla2), Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        ElseIf KeyAscii = 13 Then
            cmdMostrar.Focus()
        End If

        If KeyAscii = 42 Then
            Dim Consulta As String
            Consulta = "TIPOFLUJODET"
            MdBuscador.Buscar_Tabla(Consulta, "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If MdBuscador.Campo_clave_tablas = 0 Then
                TextBox4.Tag = 0           'codigo
                TextBox4.Text = ""         'numero
                Label7.Text = ""           'descripcion
            Else
                TextBox4.Tag = MdBuscador.Campo_clave_tablas
                TextBox4.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", MdBuscador.Campo_clave_tablas, Principal.EmpCodigo)
                Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", MdBuscador.Campo_clave_tablas, Principal.EmpCodigo)
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Maps the typed number to its code with Validar_Tabla, which gives 0 when no row matches. In
    ''' that case the user is warned and the box is cleared, and focus is sent back to it. An empty
    ''' box only clears the description and keeps its Tag.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        Dim banderaError As Boolean
        If RTrim(TextBox3.Text.Trim) <> "" Then
            TextBox3.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox3.Text, Principal.EmpCodigo)
            Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", TextBox3.Tag, Principal.EmpCodigo)
            banderaError = IIf(TextBox3.Tag = 0, True, False)

            If banderaError Then
                Mensaje("Codigo No Existe!!!")
                TextBox3.Text = ""
                Label6.Text = ""
                TextBox3.Focus()
            End If
        Else
            Label6.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same check as TextBox3_Validated for the "to" box and Label7.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        Dim banderaError As Boolean
        If RTrim(TextBox4.Text.Trim) <> "" Then
            TextBox4.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox4.Text, Principal.EmpCodigo)
            Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", TextBox4.Tag, Principal.EmpCodigo)
            banderaError = IIf(TextBox4.Tag = 0, True, False)

            If banderaError Then
                Mensaje("Codigo No Existe!!!")
                TextBox4.Text = ""
                Label7.Text = ""
                TextBox4.Focus()
            End If
        Else
            Label7.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Opens the infTipoDebito report in a new maximized viewer. Its data comes from InfTipoDebito,
    ''' called with the schema path, the current company and branch from Principal, and the
    ''' condiciones filter built just before by ArmarConsulta.
    ''' </summary>
    Public Sub InformeTipoDebito()
        Dim Path As String
        Dim Ls_Form As VerInformes
        Dim Aplicacion As New Funcion.Sistema
        Dim ClsInformes As New SentInformes.Informes
        Dim lista As New VerInformes
        Dim Extension As String
        'Ruta de la aplicacion
        Path = Aplicacion.AppPath(False)
        ' When the application path ends in "bin", the last four characters (the separator and
        ' "bin") are dropped, e.g. "...\App\bin" becomes "...\App", so the schema is looked up in
        ' the parent directory.
        Try
            Extension = Path.Substring(Path.Length - 3, 3)
            If Extension = "bin" Then
                Path = Path.Substring(0, Path.Length - 4)
            End If
        Finally
        End Try

        ' The data set schema file is expected directly in the resolved application directory.
        Path = Path & "\DsInforme.xsd"

        Dim reporte As VerInformes

        reporte = New VerInformes
        Principal.reporte = New Reportes.infTipoDebito()

        reporte.MyCrystalReportViewer1.DisplayGroupTree = reporte.MyCrystalReportViewer1.DisplayGroupTree
        ' The empty strings and the 0 are passed as they stand; only the company, branch and
        ' filter values come from the current state.
        Principal.reporte.SetDataSource(ClsInformes.InfTipoDebito(Path, Principal.EmpCodigo, Principal.EmpDescripcion, Principal.SucCodigo, Principal.SucDescripcion, condiciones, "", "", 0))
        reporte.MyCrystalReportViewer1.ReportSource = Principal.reporte
        reporte.WindowState = FormWindowState.Maximized
        reporte.Show()
    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub
End Class
