' Filter screen for a contracts-by-supplier report. The user enters a supplier range, a flow-type
' range and a start-date range. Mostrar validates the supplier and date ranges, ArmarConsulta
' turns all three ranges into the SQL condition text kept in the condiciones field, and
' InfContratos passes that text to SentInformes.Informes to fill either the summary or the detail
' report, which is shown in a VerInformes window. The four code boxes accept '*' to open
' Buscar_Tabla and read the picked key back from Campo_clave_tablas; each box keeps its resolved
' key in Tag and the description in a label. Window state and the two gradient colours are loaded
' from ElriVo.xml when the form loads and written back when it closes.
Imports System.Data.SqlClient
Imports System.IO
Public Class InfContratoPorProveedor
    Inherits System.Windows.Forms.Form
    Dim SentInformes As New SentInformes.Informes
    Dim sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' SQL condition text rebuilt from scratch by ArmarConsulta and read by InfContratos, so it
    ''' always reflects the filters as they were when Mostrar was last pressed.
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

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Colour names captured by ColorChanged and written to ElriVo.xml by _Closing; both stay
    ''' Nothing until ColorChanged has run at least once.
    ''' </summary>
    Private Color1, Color2 As String
    Private decimales, candecimales As Integer
    ''' <summary>
    ''' Repaints first so the gradient shows the new colours, then stores Color.Name, which is a
    ''' known colour's name or the ARGB hex text for a custom colour.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged

        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString()
        Color2 = BottomRightColor.Color.Name.ToString()

    End Sub

    ''' <summary>
    ''' Paints the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' instead of a flat background. The empty Catch drops any drawing error, such as the brush
    ''' rejecting a zero-size rectangle, and the brush is disposed whether or not painting
    ''' succeeded.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim b As Brush
        Try
            b = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        Catch
        Finally

            If Not (b Is Nothing) Then b.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Forces a full repaint on every resize so the gradient is redrawn to the new client size
    ''' rather than only over the newly exposed strip.
    ''' </summary>
    Private Sub Linea_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml next to the executing assembly. Under configuration/Usuario, an "add"
    ''' entry keyed by the form name holds "1" for maximised; any other value gives Normal. Keys
    ''' "&lt;form name&gt;Color1" and "&lt;form name&gt;Color2" hold the gradient colour names.
    ''' </summary>
    Private Sub Configuraciones()

        Dim ArchivoXML As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim appinfo As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(ArchivoXML.Location) & "\ElriVo.xml")
        Dim vDocumentMain As New System.Xml.XmlDocument
        vDocumentMain.Load(appinfo.FullName)

        Dim element As System.Xml.XmlNode
        ' Walks the children of configuration/Usuario; nodes other than "add" are skipped, and one
        ' node can match at most one of the three keys.
        For Each element In vDocumentMain("configuration")("Usuario")

            If element.Name = "add" Then

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() Then

                    If element.Attributes.GetNamedItem("value").Value = "1" Then

                        Me.WindowState = FormWindowState.Maximized

                    Else

                        Me.WindowState = FormWindowState.Normal

                    End If

                End If

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color1" Then

                    ' The stored name is turned back into a Color by ColorDesdeNombre, the
                    ' counterpart of the Color.Name text saved on close.
                    TopLeftColor.Color = ColorDesdeNombre(element.Attributes.GetNamedItem("value").Value.ToString())

                End If

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color2" Then

                    BottomRightColor.Color = ColorDesdeNombre(element.Attributes.GetNamedItem("value").Value.ToString())

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reverses Configuraciones: it rewrites the value of the matching "add" entries in ElriVo.xml
    ''' and saves the file. Entries that do not already exist are not created, so only keys already
    ''' in the file are persisted.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim ArchivoXML As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim appinfo As New System.IO.FileInfo(System.IO.Path.GetDirectoryName(ArchivoXML.Location) & "\ElriVo.xml")
        Dim vDocumentMain As New System.Xml.XmlDocument
        vDocumentMain.Load(appinfo.FullName)

        Dim element As System.Xml.XmlNode
        For Each element In vDocumentMain("configuration")("Usuario")

            If element.Name = "add" Then

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() Then

                    ' Stored as "1" for maximised and "0" otherwise; a minimised window is
                    ' therefore saved as "0" and reopens Normal.
                    If Me.WindowState = FormWindowState.Maximized Then

                        element.Attributes.GetNamedItem("value").Value = "1"

                    Else

                        element.Attributes.GetNamedItem("value").Value = "0"

                    End If

                End If

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color1" Then

                    element.Attributes.GetNamedItem("value").Value = Color1

                End If

                If element.Attributes.GetNamedItem("key").Value = Me.Name.ToString() & "Color2" Then

                    element.Attributes.GetNamedItem("value").Value = Color2

                End If
            End If
        Next

        vDocumentMain.Save(appinfo.FullName)
    End Sub

    ''' <summary>
    ''' Attached by AsignarEventos to each top-level control, so pressing Escape (ASCII 27) in any
    ''' of them closes the form and triggers _Closing.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Styles each direct child of elControl by the short name of its runtime type and gives it the
    ''' Escape handler. The loop does not recurse, so controls inside a GroupBox or panel keep their
    ''' own font and get no Escape handler.
    ''' </summary>
    Private Sub AsignarEventos(ByVal elControl As System.Windows.Forms.Control)
        Dim sentFuncion As New Funcion.Funcion
        Dim elTextBox As System.Windows.Forms.Control

        ' Font sizes come from the shared size values plus a quarter point; the Font constructor
        ' below reads them in points.
        Dim TipoLetraGeneral As Single = TAMANO1 + 0.25
        Dim TipoLetraTitulo As Single = TAMANO2 + 0.25
        Dim TipoLetraBotones As Single = TAMANO3 + 0.25
        Dim TipoLetraTitulo2 As Single = TAMANO4 + 0.25


        For Each elTextBox In elControl.Controls

            AddHandler elTextBox.KeyPress, AddressOf Salir


            ' Matching is on GetType.Name, so a subclass with any other type name is left unstyled
            ' even if it derives from TextBox or Button.
            If elTextBox.GetType.Name = "TextBox" Or elTextBox.GetType.Name = "RadioButton" Or elTextBox.GetType.Name = "TxtConta" Or elTextBox.GetType.Name = "ComboBox" Then
                elTextBox.Font = New Font("Microsoft Sans Serif", TipoLetraGeneral, FontStyle.Regular, GraphicsUnit.Point, 0)
                elTextBox.ForeColor = Color.FromArgb(sentFuncion.ColorRed(CONCOLOR1), sentFuncion.ColorGreen(CONCOLOR1), sentFuncion.ColorBlue(CONCOLOR1))
            End If

            If elTextBox.GetType.Name = "Label" Or elTextBox.GetType.Name = "GroupBox" Then
                elTextBox.Font = New Font("Microsoft Sans Serif", TipoLetraTitulo, FontStyle.Regular, GraphicsUnit.Point, 0)
                elTextBox.ForeColor = Color.FromArgb(sentFuncion.ColorRed(CONCOLOR2), sentFuncion.ColorGreen(CONCOLOR2), sentFuncion.ColorBlue(CONCOLOR2))
            End If


            If elTextBox.GetType.Name = "CheckBox" Then
                elTextBox.Font = New Font("Microsoft Sans Serif", TipoLetraGeneral, FontStyle.Regular, GraphicsUnit.Point, 0)
                elTextBox.ForeColor = Color.FromArgb(sentFuncion.ColorRed(CONCOLOR4), sentFuncion.ColorGreen(CONCOLOR4), sentFuncion.ColorBlue(CONCOLOR4))
            End If

            If elTextBox.GetType.Name = "Button" Then
                elTextBox.Font = New Font("Microsoft Sans Serif", TipoLetraBotones, FontStyle.Regular, GraphicsUnit.Point, 0)
                elTextBox.ForeColor = Color.FromArgb(sentFuncion.ColorRed(CONCOLOR3), sentFuncion.ColorGreen(CONCOLOR3), sentFuncion.ColorBlue(CONCOLOR3))
            End If


        Next
    End Sub

    ''' <summary>
    ''' The Fecha controls return "0" from Mensaje when they have nothing to report, so that value
    ''' is treated as no message and nothing pops up.
    ''' </summary>
    Public Sub Mensaje(ByVal mensaje_desplegar As String)

        If Not (mensaje_desplegar = "0") Then

            WinPopup1.WinPopupTitulo = "OndaNet"
            WinPopup1.WinPopupMensaje = mensaje_desplegar
            WinPopup1.WinPopupAutoHide = True
            WinPopup1.WinPopupGosthSpeed = 25
            WinPopup1.WinPopupAutoShow = True
            WinPopup1.WinPopupGosth = True
        End If
    End Sub

    ''' <summary>
    ''' Resets every filter to its empty state: a Tag of 0 means no resolved key, and
    ''' Campo_clave_tablas is zeroed so a stale lookup result cannot fill a box. Fecha2 ends up as
    ''' today's date, so a blank form filters from the beginning up to today.
    ''' </summary>
    Public Sub Limpiar()
        Me.TextBox1.Text = ""
        Me.TextBox2.Text = ""
        Me.Fecha1.ResetText()
        Me.Fecha2.ResetText()
        Me.TextBox1.Text = ""
        Me.TextBox1.Tag = 0
        Me.TextBox2.Text = ""
        Me.TextBox2.Tag = 0
        Me.TextBox3.Text = ""
        Me.TextBox3.Tag = 0
        Me.TextBox4.Text = ""
        Me.TextBox4.Tag = 0
        Me.Fecha2.Text = Today.ToShortDateString
        Me.Label18.Text = ""
        Me.Label30.Text = ""
        Me.Label6.Text = ""
        Me.Label7.Text = ""
        Campo_clave_tablas = 0
        fecha_ingreso = False
        Me.TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' The four captions ending in '*' are the boxes whose KeyPress handler opens a lookup when '*'
    ''' is typed.
    ''' </summary>
    Public Sub texto()
        Me.Label1.Text = "Desde Proveedor*"
        Me.Label13.Text = "Hasta Proveedor*"
        Me.Label5.Text = "Desde Fecha Inicio"
        Me.Label2.Text = "Hasta Fecha Inicio"
        Me.Label3.Text = "Desde Flujo*"
        Me.Label4.Text = "Hasta Flujo*"
        Me.RadioButton3.Text = "Resumen"
        Me.RadioButton4.Text = "Detalle"
        Me.cmdMostrar.Text = "&Mostrar"
        Me.cmdLimpiar.Text = "&Limpiar"
    End Sub
    ''' <summary>
    ''' Limpiar runs before Configuraciones, so the restored window state and colours are applied to
    ''' an already cleared form with focus in TextBox1.
    ''' </summary>
    Private Sub ChequesEmitidosXProveedor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AsignarEventos(Me)
        Me.Limpiar()
        Me.texto()
        Me.Configuraciones()
    End Sub

    ''' <summary>
    ''' Enter (13) moves to TextBox2 and '*' (42) opens the supplier lookup. Unlike TextBox2 to
    ''' TextBox4, this box has no character filter, so any other key is typed normally.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Me.TextBox2.Focus()
        End If
        ' After the lookup, zero in Campo_clave_tablas is handled as nothing chosen and clears the
        ' box; otherwise the key goes to Tag, NUMPROVEEDOR becomes the box text and the name goes
        ' to Label18.
        If KeyAscii = 42 Then
            Buscar_Tabla("PROVEEDOR", "RTRIM(APELLIDO) +' '+ RTRIM(NOMBRE)", "CODPROVEEDOR", "NUMPROVEEDOR", "Buscar Proveedor", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox1.Tag = 0
                TextBox1.Text = ""
                Label18.Text = ""
            Else
                TextBox1.Tag = Campo_clave_tablas
                TextBox1.Text = sentFuncion.Descripcion_Tabla("NUMPROVEEDOR", "PROVEEDOR", "CODPROVEEDOR", Campo_clave_tablas, Principal.EmpCodigo)
                Label18.Text = sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) +' '+ RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", Campo_clave_tablas, Principal.EmpCodigo)
            End If
            ' Zeroing KeyAscii marks the '*' as consumed, so e.Handled keeps it out of the text
            ' that the lookup has just set.
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub


    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim VALORES_VALIDOS As Object
        ' Whitelist of letters, accented vowels, digits, a few symbols, space, backspace (8) and
        ' Enter (13). '*' is included so it can reach the lookup branch below.
        VALORES_VALIDOS = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        ' A character missing from the list sets KeyAscii to 0, which sets e.Handled at the end
        ' and discards the keystroke; for example '%' is never typed.
        If InStr(CStr(VALORES_VALIDOS), Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Me.TextBox3.Focus()
            End If
        End If


        If KeyAscii = 42 Then
            Buscar_Tabla("PROVEEDOR", "RTRIM(APELLIDO) +' '+ RTRIM(NOMBRE)", "CODPROVEEDOR", "NUMPROVEEDOR", "Buscar Proveedor", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox2.Tag = 0
                TextBox2.Text = ""
                Label30.Text = ""
            Else
                TextBox2.Tag = Campo_clave_tablas
                TextBox2.Text = sentFuncion.Descripcion_Tabla("NUMPROVEEDOR", "PROVEEDOR", "CODPROVEEDOR", Campo_clave_tablas, Principal.EmpCodigo)
                Label30.Text = sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO) +' '+ RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", Campo_clave_tablas, Principal.EmpCodigo)
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' '*' here does not open a lookup; it shows whatever message the date control currently
    ''' reports.
    ''' </summary>
    Private Sub Fecha1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Me.Fecha2.Focus()
        End If
        If KeyAscii = 42 Then
            Me.Mensaje(Fecha1.Mensaje)
        End If
    End Sub

    Private Sub Fecha2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Fecha2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 13 Then
            Me.cmdMostrar.Focus()
        End If
        If KeyAscii = 42 Then
            Me.Mensaje(Fecha2.Mensaje)
        End If
    End Sub

    ''' <summary>
    ''' Up and Down step through the fields in a ring: TextBox1, TextBox2, TextBox3, then (by Enter)
    ''' TextBox4, Fecha1, Fecha2 and back to TextBox1. TextBox3 and TextBox4 have no arrow handlers
    ''' of their own.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha2.Focus()
            Case Keys.Down
                Me.TextBox2.Focus()
        End Select
    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox1.Focus()
            Case Keys.Down
                Me.TextBox3.Focus()
        End Select
    End Sub

    Private Sub Fecha1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha1.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.TextBox4.Focus()
            Case Keys.Down
                Me.Fecha2.Focus()
        End Select
    End Sub

    Private Sub Fecha2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Fecha2.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                Me.Fecha1.Focus()
            Case Keys.Down
                Me.TextBox1.Focus()
        End Select
    End Sub

    Private Sub cmdLimpiar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLimpiar.Click
        Limpiar()
    End Sub
    ''' <summary>
    ''' Rejects a reversed supplier or date range; each check runs only when both ends are filled.
    ''' The flow-type range in TextBox3 and TextBox4 is not compared here.
    ''' </summary>
    Public Function Validaciones() As Boolean
        If TextBox1.Text.Length <> 0 And TextBox2.Text.Length <> 0 Then
            ' Supplier numbers are compared as strings, so "10" counts as less than "9" and a "10"
            ' to "9" range is refused.
            If TextBox2.Text < TextBox1.Text Then
                Mensaje("El Hasta no puede ser menor al desde. Favor Verifique....")
                TextBox2.Focus()
                Return False
            End If
        End If
        ' An empty FechaCadena means the date box is blank; only two real dates are compared,
        ' using their FechaDate values.
        If Fecha1.FechaCadena <> "" And Fecha2.FechaCadena <> "" Then
            If Fecha2.FechaDate < Fecha1.FechaDate Then
                Mensaje("La fecha debe ser mayor")
                Fecha2.Focus()
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' When focus leaves the box, the typed NUMPROVEEDOR is resolved against PROVEEDOR for the
    ''' current company. Tag receives the key, with 0 meaning not found; in that case the user is
    ''' told and focus is sent back. Label18 shows the name for whatever key was found.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        If RTrim(TextBox1.Text.Trim) <> "" Then
            TextBox1.Tag = sentFuncion.Validar_Tabla("CODPROVEEDOR", "PROVEEDOR", "NUMPROVEEDOR", TextBox1.Text, CStr(EmpCodigo))
            Label18.Text = sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO)+', '+RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", CStr(TextBox1.Tag), EmpCodigo)
            If TextBox1.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox1.Focus()
            End If
        Else
            Label18.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Same resolution as TextBox1_Validated, for the upper end of the supplier range, with the
    ''' name shown in Label30.
    ''' </summary>
    Private Sub TextBoX2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If RTrim(TextBox2.Text.Trim) <> "" Then
            TextBox2.Tag = sentFuncion.Validar_Tabla("CODPROVEEDOR", "PROVEEDOR", "NUMPROVEEDOR", TextBox2.Text, CStr(EmpCodigo))
            Label30.Text = sentFuncion.Descripcion_Tabla("RTRIM(APELLIDO)+', '+RTRIM(NOMBRE)", "PROVEEDOR", "CODPROVEEDOR", CStr(TextBox2.Tag), EmpCodigo)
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
    ''' A blank Fecha2 is set back to today, so the upper date bound is never left empty after the
    ''' user leaves the box.
    ''' </summary>
    Private Sub Fecha2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Fecha2.Validated
        Mensaje(Fecha2.Mensaje)
        If Fecha2.FechaCadena = "" Then Fecha2.Text = Today.ToShortDateString
    End Sub
    ''' <summary>
    ''' Each range contributes inclusive &gt;= and &lt;= terms, or just one of them when only one
    ''' end is filled, so every combination of blank and filled ends works. Every fragment starts
    ''' with AND and ends with a space, so fragments concatenate in any order. Quotes in typed codes
    ''' are doubled to keep them inside the SQL string literal. For example, TextBox1 "P01" with
    ''' TextBox2 blank gives "AND P.NUMPROVEEDOR &gt;= 'P01' ".
    ''' </summary>
    Public Sub ArmarConsulta()
        condiciones = ""

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length <> 0 Then
            ' The range is applied to the typed text, not to the Tag keys, so it works on
            ' NUMPROVEEDOR values even if validation failed.
            condiciones = condiciones & "AND P.NUMPROVEEDOR >= '" & TextBox1.Text.Replace("'", "''") & "' AND P.NUMPROVEEDOR <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length <> 0 And TextBox2.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND P.NUMPROVEEDOR >= '" & TextBox1.Text.Replace("'", "''") & "' "
        End If

        If TextBox1.Text.Trim.Length = 0 And TextBox2.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND P.NUMPROVEEDOR <= '" & TextBox2.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Trim.Length <> 0 And TextBox4.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND TFD.NUMTIPOFLUJODET >= '" & TextBox3.Text.Replace("'", "''") & "' AND TFD.NUMTIPOFLUJODET <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Trim.Length <> 0 And TextBox4.Text.Trim.Length = 0 Then
            condiciones = condiciones & "AND TFD.NUMTIPOFLUJODET >= '" & TextBox3.Text.Replace("'", "''") & "' "
        End If

        If TextBox3.Text.Trim.Length = 0 And TextBox4.Text.Trim.Length <> 0 Then
            condiciones = condiciones & "AND TFD.NUMTIPOFLUJODET <= '" & TextBox4.Text.Replace("'", "''") & "' "
        End If

        ' The date text from FechaCadena is placed inside a CAST, so the server's date settings
        ' decide how it is parsed. The bounds 00:00:00 and 23:59:59 make both end days fully
        ' inclusive.
        If Me.Fecha1.FechaCadena <> "" And Me.Fecha2.FechaCadena <> "" Then
            condiciones = condiciones & " AND FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) AND FECHA <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If

        If Me.Fecha1.FechaCadena <> "" And Me.Fecha2.FechaCadena = "" Then
            condiciones = condiciones & " AND FECHA >= CAST('" & Me.Fecha1.FechaCadena & " 00:00:00 ' AS DATETIME) "
        End If

        If Me.Fecha1.FechaCadena = "" And Me.Fecha2.FechaCadena <> "" Then
            condiciones = condiciones & " AND FECHA <= CAST('" & Me.Fecha2.FechaCadena & " 23:59:59 ' AS DATETIME) "
        End If

    End Sub
    ''' <summary>
    ''' Requires ArmarConsulta to have run first, because it only reads the condiciones field. It
    ''' locates DsInforme.xsd, builds the summary or detail report from the SentInformes dataset,
    ''' and opens it maximised in a new VerInformes window.
    ''' </summary>
    Public Sub InfContratos()

        Dim Consulta As String
        Dim ReporteInformes As New VerInformes

        Dim ImpInf As New Funcion.Sistema
        Dim DsInf As New SentInformes.Informes
        ' When the application path ends in "bin", the last four characters (the separator plus
        ' "bin") are cut off. For example, "...\App\bin" becomes "...\App", so DsInforme.xsd is
        ' looked for in the parent folder.
        Consulta = ImpInf.AppPath(False)
        Try
            ' Obtiene los ultimos 3 caracteres del PATH de ejecución
            Dim strUltimosTres As String = Consulta.Substring(Consulta.Length - 3, 3)
            ' Lo compara con el supuesto texto BIN
            If strUltimosTres = "bin" Then
                Consulta = Consulta.Substring(0, Consulta.Length - 4)
            Else
                ' No esta en modo debug por lo que no tiene que cortarle las últimas 3 letras
            End If
        Finally
        End Try
        Consulta = Consulta & "\DsInforme.xsd"
        ReporteInformes = New VerInformes

        ' RadioButton3 ("Resumen") selects the summary report; any other state, including neither
        ' button checked, gives the detail report.
        If RadioButton3.Checked = True Then
            reporte = New Reportes.InfContratosResumen
            ReporteInformes.MyCrystalReportViewer1.DisplayGroupTree = ReporteInformes.MyCrystalReportViewer1.DisplayGroupTree

            ' Along with the conditions and company code, the raw date texts and the four
            ' description labels are passed, which lets the dataset carry the chosen filters as
            ' shown on screen.
            reporte.SetDataSource(DsInf.infContratosResumen(Consulta, condiciones, Fecha1.Text, Fecha2.Text, Label18.Text, Label30.Text, Label6.Text, Label7.Text, EmpCodigo))
        Else
            reporte = New Reportes.InfContratosDetalle
            ReporteInformes.MyCrystalReportViewer1.DisplayGroupTree = ReporteInformes.MyCrystalReportViewer1.DisplayGroupTree

            reporte.SetDataSource(DsInf.infContratosDetallado(Consulta, condiciones, Fecha1.Text, Fecha2.Text, Label18.Text, Label30.Text, Label6.Text, Label7.Text, EmpCodigo))
        End If

        ReporteInformes.MyCrystalReportViewer1.ReportSource = reporte
        ReporteInformes.WindowState = FormWindowState.Maximized
        ReporteInformes.Show()


    End Sub

    ''' <summary>
    ''' Builds today's date as two-digit day, two-digit month and four-digit year joined by slashes,
    ''' independent of the regional short-date format.
    ''' </summary>
    Private Function funFecha() As String

        Dim HoraAc As String
        HoraAc = Format(Now, "dd")
        HoraAc = HoraAc & "/" & Format(Now, "MM")
        HoraAc = HoraAc & "/" & Format(Now, "yyyy")

        Return HoraAc
    End Function

    Private Sub cmdCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Order matters: validation first, then the conditions are rebuilt from the current fields,
    ''' then the report is produced from them; on a failed validation nothing is rebuilt and no
    ''' report opens.
    ''' </summary>
    Private Sub cmdMostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMostrar.Click
        If Validaciones() Then
            ArmarConsulta()
            InfContratos()
        End If
    End Sub

    ''' <summary>
    ''' Same whitelist filter as TextBox2. Enter moves to TextBox4, and '*' opens the flow-type
    ''' lookup on TIPOFLUJODET, filling the box with NUMTIPOFLUJODET and Label6 with the
    ''' description. Unlike the supplier boxes, these flow boxes have no Validated handler, so a
    ''' typed code is never resolved into Tag.
    ''' </summary>
    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim VALORES_VALIDOS As Object
        VALORES_VALIDOS = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(CStr(VALORES_VALIDOS), Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Me.TextBox4.Focus()
            End If
        End If


        If KeyAscii = 42 Then
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox3.Tag = 0
                TextBox3.Text = ""
                Label6.Text = ""
            Else
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, Principal.EmpCodigo)
                Label6.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, Principal.EmpCodigo)
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Upper end of the flow-type range. It mirrors TextBox3, with Label7 for the description, and
    ''' Enter moves on to Fecha1.
    ''' </summary>
    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Dim VALORES_VALIDOS As Object
        VALORES_VALIDOS = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" & Chr(8) & Chr(13) & " "
        If InStr(CStr(VALORES_VALIDOS), Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                Me.Fecha1.Focus()
            End If
        End If


        If KeyAscii = 42 Then
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox4.Tag = 0
                TextBox4.Text = ""
                Label7.Text = ""
            Else
                TextBox4.Tag = Campo_clave_tablas
                TextBox4.Text = sentFuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, Principal.EmpCodigo)
                Label7.Text = sentFuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, Principal.EmpCodigo)
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged

    End Sub
End Class
