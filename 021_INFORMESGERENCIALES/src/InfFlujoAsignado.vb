' Lets the user pick a range of cash-flow detail numbers and opens a Crystal report of assigned
' flows for that range. On load the form styles its controls, clears the inputs and restores its
' window state and gradient colours from ElriVo.xml, and on close it writes them back. Each text
' box takes either a typed number, checked when focus leaves it, or a '*' that opens a lookup and
' fills in the number and its description label. Mostrar runs Validaciones, then ArmarConsulta,
' which leaves the SQL filter in the condiciones field, then InfFlujosAsignados, which passes that
' filter and both labels to the report data source.
Imports SentInformes.Informes
Imports System.ComponentModel
Imports Reportes
Imports CrystalDecisions.Windows.Forms
Imports Funcion.Sistema
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports Microsoft.Office.Interop

Public Class InfFlujoAsignado
    Inherits System.Windows.Forms.Form
    Private SentInformes As New SentInformes.Informes()
    Private sentFuncion As New Funcion.Funcion()
    ''' <summary>
    ''' SQL filter fragment rebuilt by ArmarConsulta on each Mostrar and read by InfFlujosAsignados;
    ''' it is empty or holds one or two clauses that each start with AND.
    ''' </summary>
    Private condiciones As String = ""
    Private orden As String = ""
    Private existencia As Long = 0
    Private costo As Long = 0
    Private moneda_informe As Long = 0
    Private fecha_ingreso As Boolean
    Private ann As Funcion.Sistema = New Funcion.Sistema()
    Private CargarDatos As Boolean = True
    Private ds As DataSet = New DataSet()
    Private Dsdetalle As DataSet = New DataSet()
    ''' <summary>
    ''' Colour names captured by ColorChanged and written to the settings file by _Closing; they
    ''' stay Nothing until a colour change event fires.
    ''' </summary>
    Dim Color1 As String
    Dim Color2 As String
    Dim decimales As Integer
    Dim candecimales As Integer
    Public Sub New()
        MyBase.New()
        InitializeComponent()

    End Sub 'New

#Region " Codigo generado por el Diseñador de Windows Forms "
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged

        ' Repaints so OnPaintBackground redraws the gradient with the new colours.
        Refresh()

        ' These names are what _Closing writes to the settings file, and Configuraciones reads
        ' them back with ColorDesdeNombre.
        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

        ' Declared outside the Try so the Finally block can dispose it; it stays Nothing when the
        ' brush constructor throws, hence the check before Dispose.
        Dim brush As Brush

        Try
            ' fetch a gradient brush based on colours selected
            brush = New _
                System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, _
                        TopLeftColor.Color, BottomRightColor.Color, _
                        System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            ' ForwardDiagonal blends from TopLeftColor in the upper-left corner to
            ' BottomRightColor in the lower-right, across the whole client area.
            e.Graphics.FillRectangle(brush, ClientRectangle)
        Catch
            ' Ignore any errors (such as the bottomleft = topright length = zero)
            ' errors. Will simply not paint the gradient if this is the case.

        Finally
            If Not brush Is Nothing Then
                brush.Dispose()
            End If
        End Try

    End Sub


    Private Sub Linea_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient is sized to ClientRectangle, so a resize repaints it to span the new size.
        Refresh()
    End Sub

    ''' <summary>
    ''' Settings come from ElriVo.xml next to the assembly, under configuration/Usuario. The keys
    ''' used are the form Name (where "1" means maximized) and Name plus "Color1" or "Color2". A
    ''' missing key leaves the designer default.
    ''' </summary>
    Private Sub Configuraciones()
        Dim assembly As Assembly = Assembly.GetExecutingAssembly
        Dim ubicacion As String = assembly.Location
        Dim archivo As String = ubicacion
        ' Only the folder of the running assembly is kept, and the settings file is looked up
        ' beside it, so this method and _Closing both need ElriVo.xml in that folder.
        archivo = System.IO.Path.GetDirectoryName(ubicacion)
        Dim finfo As New FileInfo(archivo & "\ElriVo.xml")

        Dim xDoc As XmlDocument = New XmlDocument()
        xDoc.Load(finfo.FullName)

        Dim appSettings As XmlNode = xDoc("configuration"). _
        Item("Usuario")
        ' Each add entry is tested against all three keys; if a key appears more than once, the
        ' last matching entry wins.
        For Each xNode As XmlNode In appSettings
            If xNode.Name = "add" Then
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    ' Any value other than "1", including "0", restores the normal window state.
                    If xNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If

                End If
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then
                    Me.TopLeftColor.Color = ColorDesdeNombre(xNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then
                    Me.BottomRightColor.Color = ColorDesdeNombre(xNode.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors Configuraciones: it only updates the values of add entries whose keys already exist,
    ''' then saves the whole document back; keys absent from the file are not created.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim assembly As Assembly = Assembly.GetExecutingAssembly
        Dim ubicacion As String = assembly.Location
        Dim archivo As String = ubicacion
        archivo = System.IO.Path.GetDirectoryName(ubicacion)
        Dim finfo As New FileInfo(archivo & "\ElriVo.xml")

        Dim xDoc As XmlDocument = New XmlDocument()
        xDoc.Load(finfo.FullName)

        Dim appSettings As XmlNode = xDoc("configuration"). _
        Item("Usuario")
        For Each xNode As XmlNode In appSettings
            If xNode.Name = "add" Then
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString Then
                    ' Saves "1" for maximized and "0" for any other state, including minimized,
                    ' matching what Configuraciones reads back.
                    If WindowState = FormWindowState.Maximized Then
                        xNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color1" Then
                    xNode.Attributes.GetNamedItem("value").Value = Color1
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Name.ToString & "Color2" Then
                    xNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Saving happens in Closing, while the form still exists, so the file holds the window
        ' state and colours as they are at the moment of closing.
        xDoc.Save(finfo.FullName)
    End Sub

#End Region

    ''' <summary>
    ''' Attached to each direct child control by AsignarEventos, so pressing Escape (character 27)
    ''' in any of them closes the form.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub ' Salir

    ''' <summary>
    ''' Styles each direct child of elControl by its exact type name and attaches the Escape
    ''' handler; controls nested inside a container such as a GroupBox are not visited, and a
    ''' subclass whose type name differs from the listed ones is left alone. Each size TAMANO1 to
    ''' TAMANO4 is raised by a quarter point, so 8 becomes 8.25.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As System.Windows.Forms.Control)
        Dim sentenciasql As New Funcion.Funcion
        Dim font_grande As Single = TAMANO1 + 0.25
        Dim font_normal As Single = TAMANO2 + 0.25
        Dim font_chico As Single = TAMANO3 + 0.25
        Dim font_titulo As Single = TAMANO4 + 0.25
        Dim unctrl As System.Windows.Forms.Control
        For Each unctrl In elControl.Controls
            AddHandler unctrl.KeyPress, AddressOf Me.Salir
            If unctrl.GetType.Name = "TextBox" Or unctrl.GetType.Name = "RadioButton" Or _
                unctrl.GetType.Name = "TxtConta" Or unctrl.GetType.Name = "ComboBox" Then
                unctrl.Font = New Font("Microsoft Sans Serif", font_grande, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' CONCOLOR1 is split into red, green and blue parts by the Funcion helpers, and
                ' each part is cast to Byte before the colour is built.
                unctrl.ForeColor = Color.FromArgb(CType(sentenciasql.ColorRed(CONCOLOR1), Byte), CType(sentenciasql.ColorGreen(CONCOLOR1), Byte), CType(sentenciasql.ColorBlue(CONCOLOR1), Byte))
            End If
            If unctrl.GetType.Name = "Label" Or unctrl.GetType.Name = "GroupBox" Then
                unctrl.Font = New Font("Microsoft Sans Serif", font_normal, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                unctrl.ForeColor = Color.FromArgb(CType(sentenciasql.ColorRed(CONCOLOR2), Byte), CType(sentenciasql.ColorGreen(CONCOLOR2), Byte), CType(sentenciasql.ColorBlue(CONCOLOR2), Byte))
            End If
            If unctrl.GetType.Name = "CheckBox" Then
                unctrl.Font = New Font("Microsoft Sans Serif", font_grande, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                unctrl.ForeColor = Color.FromArgb(CType(sentenciasql.ColorRed(CONCOLOR4), Byte), CType(sentenciasql.ColorGreen(CONCOLOR4), Byte), CType(sentenciasql.ColorBlue(CONCOLOR4), Byte))
            End If
            If unctrl.GetType.Name = "Button" Then
                unctrl.Font = New Font("Microsoft Sans Serif", font_chico, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                unctrl.ForeColor = Color.FromArgb(CType(sentenciasql.ColorRed(CONCOLOR3), Byte), CType(sentenciasql.ColorGreen(CONCOLOR3), Byte), CType(sentenciasql.ColorBlue(CONCOLOR3), Byte))
            End If
        Next

    End Sub

    ''' <summary>
    ''' The string "0" means no message and shows nothing; any other text, even empty, shows an
    ''' auto-hiding, fading popup titled ElriVo.
    ''' </summary>
    Sub Mensaje(ByVal mensaje_desplegar As String)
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
    ''' Tag holds the looked-up key for each text box, with 0 meaning none chosen;
    ''' Campo_clave_tablas is also zeroed so a key from an earlier lookup does not carry over.
    ''' </summary>
    Sub Limpiar()
        Me.TextBox3.Text = ""
        Me.TextBox3.Tag = 0
        Me.TextBox4.Text = ""
        Me.TextBox4.Tag = 0
        Me.Label6.Text = ""
        Me.Label7.Text = ""
        Campo_clave_tablas = 0
        fecha_ingreso = False
        ' Focus returns to the Desde box, so clearing also readies the form for a new range.
        Me.TextBox3.Focus()
    End Sub
    Sub texto()
        Me.Label3.Text = "Desde Flujo*"
        Me.Label4.Text = "Hasta Flujo*"
        Me.cmdMostrar.Text = "&Mostrar"
        Me.cmdLimpiar.Text = "&Limpiar"

    End Sub
    Private Sub ChequesEmitidosXProveedor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Styling runs first, then clearing and captions; Configuraciones runs last so the saved
        ' window state and colours are applied after everything else is set.
        AsignarEventos(Me)
        Limpiar()
        texto()
        Configuraciones()
    End Sub
    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    Function Validaciones() As Boolean
        If Me.TextBox3.Text.Trim.Length <> 0 And Me.TextBox4.Text.Trim.Length <> 0 Then
            ' Both bounds are compared as text, not as numbers, so a Desde of "9" with a Hasta of
            ' "10" is rejected because "10" sorts before "9".
            If Me.TextBox4.Text < Me.TextBox3.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                Me.TextBox4.Focus()
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Each bound is added only if its box is non-blank, which gives both bounds, one bound or no
    ''' filter at all; single quotes are doubled, so a value like 1'2 is written as '1''2'.
    ''' </summary>
    Sub ArmarConsulta()
        condiciones = ""
        If Me.TextBox3.Text.Trim.Length <> 0 And Me.TextBox4.Text.Trim.Length <> 0 Then
            condiciones &= "AND TFD.NUMTIPOFLUJODET >= '" & Replace(Me.TextBox3.Text, "'", "''") & _
                        "' AND TFD.NUMTIPOFLUJODET <= '" & Replace(Me.TextBox4.Text, "'", "''") & "' "
        End If
        If Me.TextBox3.Text.Trim.Length <> 0 And Me.TextBox4.Text.Trim.Length = 0 Then
            condiciones &= "AND TFD.NUMTIPOFLUJODET >= '" & Replace(Me.TextBox3.Text, "'", "''") & "' "
        End If
        If Me.TextBox3.Text.Trim.Length = 0 And Me.TextBox4.Text.Trim.Length <> 0 Then
            condiciones &= "AND TFD.NUMTIPOFLUJODET <= '" & Replace(Me.TextBox4.Text, "'", "''") & "' "
        End If
    End Sub

    ''' <summary>
    ''' Builds the report schema path, then hands the filter, EmpCodigo and the two description
    ''' labels to infFlujoAsignado, whose result becomes the report's data source, and shows the
    ''' report in a maximized VerInformes window.
    ''' </summary>
    Sub InfFlujosAsignados()
        Dim RutaAplicacion As String
        Dim miFuncionSistema As New Funcion.Sistema
        Dim mySent As New SentInformes.Informes
        Dim frmInformes As New VerInformes
        RutaAplicacion = miFuncionSistema.AppPath(False)
        Dim ultimos3 As String

        Try
            ' When the application path ends in bin, the last four characters are cut to drop both
            ' the separator and the folder, so ...\App\bin becomes ...\App and DsInforme.xsd is
            ' looked up in the parent folder.
            ultimos3 = RutaAplicacion.Substring(RutaAplicacion.Length - 3, 3)
            If (ultimos3 = "bin") Then
                RutaAplicacion = RutaAplicacion.Substring(0, Len(RutaAplicacion) - 4)
            End If
        Finally

        End Try
        RutaAplicacion += "\DsInforme.xsd"

        Dim objfrm As VerInformes
        objfrm = New VerInformes
        ' A new report object and viewer are created on each call, so each Mostrar opens a
        ' separate window.
        reporte = New Reportes.InfFlujoAsignado
        objfrm.MyCrystalReportViewer1.DisplayGroupTree = objfrm.MyCrystalReportViewer1.DisplayGroupTree
        reporte.SetDataSource(mySent.infFlujoAsignado(RutaAplicacion, condiciones, EmpCodigo, Me.Label6.Text, Me.Label7.Text))
        objfrm.MyCrystalReportViewer1.ReportSource = reporte
        objfrm.WindowState = FormWindowState.Maximized
        objfrm.Show()

    End Sub

    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        ' ArmarConsulta must run before InfFlujosAsignados because the report reads the
        ' condiciones field it leaves behind.
        If Validaciones() = True Then
            ArmarConsulta()
            InfFlujosAsignados()
        End If
    End Sub


    ''' <summary>
    ''' Accepted keys are letters, accented vowels, digits, / &amp; # @ *, Backspace, Enter and
    ''' space; any other key is zeroed and then swallowed through e.Handled. Enter moves focus to
    ''' the Hasta box.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim teclapres As Object
        Dim keyascii As Int16 = Asc(e.KeyChar)
        teclapres = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(teclapres, Chr(keyascii)) = 0 Then
            keyascii = 0
        Else
            If keyascii = 13 Then
                Me.TextBox4.Focus()
            End If
        End If
        ' An asterisk (42) opens the lookup instead of being typed. Afterwards a
        ' Campo_clave_tablas of 0 is treated as no selection and clears the box; any other value
        ' fills the box with the flow number and Label6 with the trimmed description for that key.
        If keyascii = 42 Then
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                Me.TextBox3.Tag = 0
                Me.TextBox3.Text = ""
                Me.Label6.Text = ""
            Else
                Me.TextBox3.Tag = Campo_clave_tablas
                Me.TextBox3.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", _
                                        "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
                Me.Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", _
                                        "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
            End If
            ' Zeroing here keeps the asterisk itself out of the text box.
            keyascii = 0
        End If
        If keyascii = 0 Then
            e.Handled = True
        End If


    End Sub

    ''' <summary>
    ''' Same key filter and lookup as TextBox3_KeyPress, but Enter moves to the Mostrar button and
    ''' the result fills TextBox4 and Label7.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim teclapres As Object
        Dim keyascii As Int16 = Asc(e.KeyChar)
        teclapres = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(teclapres, Chr(keyascii)) = 0 Then
            keyascii = 0
        Else
            If keyascii = 13 Then
                cmdMostrar.Focus()
            End If
        End If
        If keyascii = 42 Then
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                Me.TextBox4.Tag = 0
                Me.TextBox4.Text = ""
                Me.Label7.Text = ""
            Else
                Me.TextBox4.Tag = Campo_clave_tablas
                Me.TextBox4.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", _
                                        "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
                Me.Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", _
                                        "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
            End If
            keyascii = 0
        End If
        If keyascii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box: the typed number is resolved to its key in Tag and to its
    ''' description in Label6. A key of 0 is treated as not found, which warns, clears both and
    ''' returns focus; a blank box only clears the label and leaves Tag as it was.
    ''' </summary>
    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If RTrim(TextBox3.Text.Trim) <> "" Then
            Me.TextBox3.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox3.Text, EmpCodigo)
            Me.Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", _
                                    "CODTIPOFLUJODET", TextBox3.Tag, EmpCodigo)
            If TextBox3.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                Me.TextBox3.Text = ""
                Me.Label6.Text = ""
                Me.TextBox3.Focus()
            End If
        Else
            Me.Label6.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Same resolution as TextBox3_Validated, for the Hasta bound, using Label7.
    ''' </summary>
    Private Sub TextBox4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox4.Validated
        If RTrim(TextBox4.Text.Trim) <> "" Then
            Me.TextBox4.Tag = sentFuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox4.Text, EmpCodigo)
            Me.Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", _
                                    "CODTIPOFLUJODET", TextBox4.Tag, EmpCodigo)
            If TextBox4.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                Me.TextBox4.Text = ""
                Me.Label7.Text = ""
                Me.TextBox4.Focus()
            End If
        Else
            Me.Label7.Text = ""
        End If

    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub
End Class
