' Windows form for keeping one amount per company, year, month and cash-flow detail code, with
' browsing, searching, inserting, modifying and deleting through SentComplemento. A key list, ds,
' is loaded from DsRecorrerCodigo. Each move along it briefly binds the controls to ds and to a
' second detail query, DsMover, so the values are copied into the controls, then removes the
' bindings. The caption of cmdGrabar records whether Grabar inserts or updates. The CargarDatos
' flag decides whether the next VerificarDatos reloads the list. Window state and the two gradient
' colours are read from ElriVo.xml on load and written back on close, under keys built from the
' form's Name.
Imports System.Data.SqlClient
Imports System.Math
Imports SentComplemento
Imports Reportes
Imports System.ComponentModel

Public Class Complemento

    ''' <summary>
    ''' Data-access object; every insert, update, delete and row query on this form goes through it.
    ''' </summary>
    Dim SentComplemento As New SentComplemento.SentComplemento
    Dim sentFuncion As New Funcion.Funcion
    ''' <summary>
    ''' Starts True so the first VerificarDatos in _Load fills ds. Grabar, Cancelar and Eliminar set
    ''' it True again so the next navigation reloads the list.
    ''' </summary>
    Dim CargarDatos As Boolean = True
    ''' <summary>
    ''' Report order passed to informe.infComplementos. It stays 0 unless cmdReporte_MouseDown
    ''' changes it.
    ''' </summary>
    Dim tipo As Integer
    ''' <summary>
    ''' Key list walked by the navigation buttons through BindingContext(ds, "Table").
    ''' VerificarDatos replaces it with a new DataSet, so the binding position starts again at 0
    ''' after each reload.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' One-row detail set for the current key. It is replaced on every AsignarDataBinds and
    ''' AsignarDataBindsBuscar.
    ''' </summary>
    Dim DsMover As New DataSet
    ''' <summary>
    ''' Colour names written to ElriVo.xml by _Closing. They are filled only in ColorChanged.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String


    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush = Nothing
        ' LinearGradientBrush throws when the client rectangle has zero width or height, as when
        ' the form is minimized. The empty Catch then leaves the background unpainted instead of
        ' raising from the paint routine.
        Try
            br = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        Catch
        Finally
            If br IsNot Nothing Then
                br.Dispose()
            End If
        End Try
    End Sub

    Private Sub ColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, BottomRightColor.ColorChanged
        ' Refresh repaints the whole form so OnPaintBackground draws the new gradient at once.
        Me.Refresh()
        ' Colour names are kept for _Closing, which writes them back. Configuraciones turns them
        ' into colours again with ColorDesdeNombre.
        Color1 = TopLeftColor.Color.Name.ToString
        ' Color.Name returns the known-colour name, or a hex ARGB string for custom colours.
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Refresh()
    End Sub

    Private Sub Configuraciones()
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim dir As System.String = myAssembly.Location
        Dim patch As System.String
        patch = dir
        patch = System.IO.Path.GetDirectoryName(dir)
        ' ElriVo.xml must sit beside the executing assembly and contain configuration/Usuario.
        ' XmlDocument.Load throws if the file is missing.
        Dim fi As New System.IO.FileInfo(patch & "\ElriVo.xml")
        Dim xmlD As New Xml.XmlDocument()
        xmlD.Load(fi.FullName)
        ' Only "add" elements under configuration/Usuario are read. Three keys matter: the bare
        ' form name, which holds "1" for maximized and any other value for normal, and the form
        ' name followed by Color1 or Color2. Keys that are absent leave the form's defaults
        ' unchanged.
        For Each n As Xml.XmlNode In xmlD("configuration")("Usuario")
            If n.Name = "add" Then
                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If n.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre( _
                                         n.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre( _
                                           n.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next
    End Sub

    Private Sub _Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim dir As System.String = myAssembly.Location
        Dim patch As System.String
        patch = dir
        patch = System.IO.Path.GetDirectoryName(dir)
        Dim fi As New System.IO.FileInfo(patch & "\ElriVo.xml")
        Dim xmlD As New Xml.XmlDocument()
        xmlD.Load(fi.FullName)
        ' Only keys that already exist in the file are updated. A form whose keys are missing
        ' saves nothing, because no new "add" elements are created.
        For Each n As Xml.XmlNode In xmlD("configuration")("Usuario")
            If n.Name = "add" Then
                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        n.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        n.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    n.Attributes.GetNamedItem("value").Value = Color1
                End If
                If n.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    n.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        xmlD.Save(fi.FullName)
    End Sub

    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Esc (27) closes the form. Texto attaches this handler to the form's own KeyPress event.
        Dim intKeyAscii As Short = Asc(e.KeyChar)

        Select Case intKeyAscii
            Case 27
                Me.Close()
        End Select
    End Sub

    Private Sub HabilitarBotones()
        ' Browse mode: the navigation, search, report and edit-start buttons are on, and Grabar
        ' and Cancelar are off. DeshabilitarBotones sets the exact opposite, so at any time only
        ' one of the two groups can be clicked.
        cmdNuevo.Enabled = True
        cmdModificar.Enabled = True
        cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscar.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True
        cmdReporte.Enabled = True
    End Sub

    Private Sub DeshabilitarBotones()
        cmdNuevo.Enabled = False
        cmdModificar.Enabled = False
        cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscar.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdReporte.Enabled = False
    End Sub

    Private Sub Limpiar()
        ' The year goes into both Tag and Text. Eliminar's guard reads TextBox1.Tag, so after a
        ' clear that guard still sees a non-zero value.
        TextBox1.Tag = Now.Year
        TextBox1.Text = Now.Year
        TextBox2.Text = ""
        TextBox3.Tag = ""
        TextBox3.Text = ""
        TxtMoneda1.Text = ""
        Label4.Text = ""
        Label6.Text = ""
    End Sub

    Private Sub Texto()
        Label1.Text = "Año"
        Label2.Text = "Monto Complemento"
        Label3.Text = "Fecha de Grabación: "
        TxtMoneda1.TxtMonedaDecimales = CANDECIMALESCANTIDAD
        cmdNuevo.Text = "&Nuevo"
        cmdModificar.Text = "&Modificar"
        cmdGrabar.Text = "&Grabar"
        cmdCancelar.Text = "&Cancelar"
        cmdEliminar.Text = "&Eliminar"
        cmdBuscar.Text = "&Buscar"
        cmdPrimero.Text = "&Primero"
        cmdAnterior.Text = "&Anterior"
        cmdSiguiente.Text = "&Siguiente"
        cmdUltimo.Text = "&Ultimo"
        Tool1.SetToolTip(cmdNuevo, "Crea un registro nuevo")
        Tool1.SetToolTip(cmdModificar, "Modifica un registro")
        Tool1.SetToolTip(cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(cmdCancelar, "Cancela la acción actual")
        Tool1.SetToolTip(cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(cmdBuscar, "Busca registros")
        AddHandler KeyPress, AddressOf Salir
    End Sub


    Private Sub _Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Controls are cleared before anything else, and Texto runs before Configuraciones and the
        ' first load. VerificarDatos comes last, so the first row overwrites the cleared values
        ' once the buttons are in browse mode.
        Limpiar()
        AsignarEventos(Me)
        Texto()

        Configuraciones()
        HabilitarBotones()
        VerificarDatos()

    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub


    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        ' cmdGrabar's caption is left as it is, so Grabar treats the entry as an insert only while
        ' the caption is "&Grabar".
        Label4.Text = Now.ToShortDateString & "  " & Now.ToShortTimeString()
        TextBox1.Focus()
    End Sub

    Private Sub Modificar()
        ' In modify mode only the amount stays editable. Year, month and code are locked because
        ' Grabar sends them as the record's identity to SentComplemento.Modificar.
        TextBox1.ReadOnly = True
        TextBox2.ReadOnly = True
        TextBox3.ReadOnly = True
        numericUp.Enabled = False
        DeshabilitarBotones()
        ' This caption is the only signal Grabar and Cancelar use to tell an update from an
        ' insert.
        cmdGrabar.Text = "&Grabar Mod."
        TxtMoneda1.Focus()
    End Sub

    Private Sub Grabar()
        ' The year is taken from numericUp on each save, so whatever was typed into TextBox1 is
        ' replaced first.
        TextBox1.Text = numericUp.Text.Trim
        Dim Anio As Integer
        ' Checks run in this order: year present, month present, year not later than the current
        ' year, amount present. The first failure shows a message, focuses the control and leaves
        ' edit mode as it is. For example, with the current year 2025, an entry of 2026 stops at
        ' the third check.
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese un año")
            numericUp.Focus()
            Exit Sub
        End If
        If TextBox2.Text.Trim = "" Then
            Mensaje("Ingrese un mes")
            TextBox2.Focus()
            Exit Sub
        End If
        Anio = CInt(TextBox1.Text.Trim)
        If Anio > Year(CDate(Now.ToShortDateString)) Then
            Mensaje("El año no puede ser mayor al actual")
            numericUp.Focus()
            Exit Sub
        End If
        If TxtMoneda1.Text.Trim = "" Then
            Mensaje("Ingrese el complemento")
            TxtMoneda1.Focus()
            Exit Sub
        End If
        Dim respuesta As Boolean
        If cmdGrabar.Text = "&Grabar" Then
            ' Inserts with TextBox3.Tag as the detail code, filled by TextBox3_Validated or the
            ' '*' search. The amount comes from TxtMoneda1.TxtMonedaBase rather than the formatted
            ' Text.
            respuesta = SentComplemento.Insertar(TextBox1.Text, TextBox2.Text, TextBox3.Tag, TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo)
            If respuesta = True Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                ' On a failed save the form stays in edit mode, so the user can correct the entry
                ' and try again.
                Exit Sub
            End If
        Else
            respuesta = SentComplemento.Modificar(TextBox3.Tag, TextBox1.Text, TextBox2.Text, TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo)
            If respuesta = True Then
                Mensaje("Registro Modificado")
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If

        TextBox1.ReadOnly = False
        TextBox2.ReadOnly = False
        TextBox3.ReadOnly = False
        numericUp.Enabled = True

        HabilitarBotones()
        cmdNuevo.Focus()
        ' Setting CargarDatos makes the next navigation call reload ds, so the saved row appears
        ' in the list.
        CargarDatos = True

        ' Both outcomes end in browse mode. The only difference is that a modify resets
        ' cmdGrabar's caption to the insert caption.
        respuesta = cmdGrabar.Text = "&Grabar Mod."
        If respuesta Then
            cmdGrabar.Text = "&Grabar"
        Else
            CargarDatos = True
            HabilitarBotones()
            cmdNuevo.Focus()
        End If

    End Sub

    Private Sub Cancelar()
        TextBox1.ReadOnly = False
        TextBox2.ReadOnly = False
        TextBox3.ReadOnly = False
        numericUp.Enabled = True

        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        ' Cancelling a modify keeps the shown record and only restores the caption. Cancelling a
        ' new entry clears the controls and reloads the list, because CargarDatos was just set
        ' True.
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()
        End If
    End Sub

    Private Sub Eliminar()
        ' The delete key is TextBox3.Tag as the code, TextBox1.Tag as the year and TextBox2.Text
        ' as the month, which together identify the row to remove.
        If Val(TextBox1.Tag) <> 0 Then
            Dim frm As New frmMensaje
            frm.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            frm.ShowDialog()
            If frm.DialogResult = DialogResult.Yes Then
                If SentComplemento.Eliminar(TextBox3.Tag, TextBox1.Tag, TextBox2.Text, UsuCodigo, EmpCodigo) Then
                    Limpiar()
                    CargarDatos = True
                    ' After a successful delete, the list is reloaded before the message so that
                    ' the form shows a remaining row.
                    VerificarDatos()
                    Mensaje("Registro Eliminado")
                Else
                    Mensaje("Registro no fue Eliminado")
                End If
            End If
        End If
        cmdNuevo.Focus()
    End Sub

    Sub Siguiente()
        VerificarDatos()
        ' CurrencyManager clamps Position to the range 0 to Count - 1. Pressing Siguiente on the
        ' last row, or Anterior on the first, leaves the position where it is and shows the same
        ' row again.
        BindingContext(ds, "Table").Position = BindingContext(ds, "Table").Position + 1
        AsignarDataBinds(ds)
    End Sub

    Sub Anterior()
        VerificarDatos()
        BindingContext(ds, "Table").Position = BindingContext(ds, "Table").Position - 1
        AsignarDataBinds(ds)
    End Sub

    Sub Ultimo()
        VerificarDatos()
        ' On an empty ds, Count - 1 is -1, and the clamp keeps Position at its lowest value.
        BindingContext(ds, "Table").Position = BindingContext(ds, "Table").Count - 1
        AsignarDataBinds(ds)
    End Sub

    Sub Primero()
        VerificarDatos()
        BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
    End Sub

    Private Sub Buscar()
        ' Buscar_Tabla sets Campo_clave_tablas to the chosen detail code, or 0 when nothing is
        ' chosen, and Campo_numero_tablas to the displayed number column. Here that column is the
        ' year, " - " and the month, which AsignarDataBindsBuscar splits apart again.
        Buscar_Tabla("FLUJODEDATOS f inner join tipoflujodet tf on tf.CODTIPOFLUJODET = f.CODTIPOFLUJODET", "tf.destipoflujodet", "f.CODTIPOFLUJODET", "str(ANIO) + ' - ' + ltrim(str(MES))", "Buscar Complemento del Flujo de Caja", "f.Complemento = 1 and f.codempresa = ", "", "", "f.FECGRA", "Fecha de Grabación", "totalcalculado", "Complemento", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            TextBox3.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(Campo_clave_tablas, Campo_numero_tablas)
        End If
    End Sub

    Private Sub LimpiarDatabinds()
        ' The form's own bindings are cleared as well as each control's. AsignarDataBinds relies
        ' on this to turn its bindings into a one-time copy.
        DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TextBox2.DataBindings.Clear()
        TextBox3.DataBindings.Clear()
        TxtMoneda1.DataBindings.Clear()
        Label4.DataBindings.Clear()
        Label6.DataBindings.Clear()
    End Sub

    Public Sub VerificarDatos()
        If CargarDatos Then
            ' The reload happens only while CargarDatos is True. Plain navigation therefore reuses
            ' the cached ds and keeps its position.
            ds.Clear()
            ds = SentComplemento.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub

    Private Sub AsignarDataBinds(ByVal ds As DataSet)
        LimpiarDatabinds()
        ' These bindings push the current ds row's code, year and month into the controls at once.
        ' The next query reads those pushed values back as its parameters.
        TextBox3.DataBindings.Add(New Binding("Tag", ds, "Table.CODTIPOFLUJODET"))
        TextBox1.DataBindings.Add(New Binding("Tag", ds, "Table.ANIO"))
        TextBox1.DataBindings.Add(New Binding("Text", ds, "Table.ANIO"))
        TextBox2.DataBindings.Add(New Binding("Text", ds, "Table.MES"))

        DsMover.Dispose()
        DsMover.Clear()

        ' CInt(Val(...)) turns an empty or non-numeric control value into 0, so an empty ds yields
        ' a detail query with zeros instead of a conversion error.
        DsMover = SentComplemento.DsRecorrerDescripcion(CInt(Val(TextBox3.Tag)), CInt(Val(TextBox1.Text)), CStr(Val(TextBox2.Text)), EmpCodigo)
        TextBox3.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMTIPOFLUJODET"))
        Label6.DataBindings.Add(New Binding("Text", DsMover, "Table.DESTIPOFLUJODET"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.totalcalculado"))
        Label4.DataBindings.Add(New Binding("Text", DsMover, "Table.FECGRA"))
        ' numericUp is set from the bound year so that the next Grabar, which copies numericUp
        ' into TextBox1, saves the same year.
        numericUp.Text = TextBox1.Text.Trim
        ' Clearing the bindings leaves the copied values in the controls but detaches them from ds
        ' and DsMover. Later edits on screen therefore change no dataset row, and changes reach
        ' the database only through Grabar.
        LimpiarDatabinds()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long, ByVal parametro2 As String)
        LimpiarDatabinds()
        ' parametro2 is expected to be four year digits, then " - ", then the month starting at
        ' index 7. For example, "2023 - 11" has length 9 and gives month "11", while "2023 - 5"
        ' has length 8 and gives "5".
        TextBox1.Text = parametro2.Substring(0, 4)
        TextBox1.Tag = TextBox1.Text
        If parametro2.Trim.Length = 9 Then
            TextBox2.Text = parametro2.Substring(7, 2)
        Else
            TextBox2.Text = parametro2.Substring(7, 1)
        End If
        DsMover.Dispose()
        DsMover.Clear()
        ' The code chosen in the search is used instead of TextBox3.Tag, because the search gives
        ' no ds row to bind from.
        DsMover = SentComplemento.DsRecorrerDescripcion(CInt(Val(parametro)), CInt(Val(TextBox1.Text.Trim)), CStr(Val(TextBox2.Text.Trim)), EmpCodigo)
        TextBox3.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMTIPOFLUJODET"))
        Label6.DataBindings.Add(New Binding("Text", DsMover, "Table.DESTIPOFLUJODET"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.totalcalculado"))
        Label4.DataBindings.Add(New Binding("Text", DsMover, "Table.FECGRA"))
        numericUp.Text = TextBox1.Text.Trim
        LimpiarDatabinds()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    Private Sub TxtMoneda1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
        Dim intKeyAscii As Short = Asc(e.KeyChar)

        ' Any character not found in StringCadena is swallowed. Enter (13) moves focus to Grabar
        ' only if StringCadena itself contains Chr(13); otherwise the first branch already rejects
        ' it.
        If InStr(StringCadena, Chr(intKeyAscii)) = 0 Then
            intKeyAscii = 0
        ElseIf intKeyAscii = 13 Then
            cmdGrabar.Focus()
        End If
        If intKeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TxtMoneda1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            ' Up and Down both move focus to the year selector, and Handled stops the key from
            ' reaching the amount box.
            Case Keys.Up
                numericUp.Focus()
                e.Handled = True
            Case Keys.Down
                numericUp.Focus()
                e.Handled = True
        End Select
    End Sub

    Private Sub TextBox1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim input As String
        input = funcion.crear_validated_codigo(cmdGrabar, TextBox1, TxtMoneda1, "ANIO", "FLUJOCAJAINICIAL", "SALDOINICIAL", EmpCodigo)
        Mensaje(input)
    End Sub

    Private Sub InfSaldoInicial()
        Ver = New VerInformes
        reporte = New InfComplementos
        ' The report data comes from informe.infComplementos with the current tipo and is shown in
        ' a new maximized viewer window each time.
        reporte.SetDataSource(informe.infComplementos(tipo))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub

    Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            ' An answer of "2" selects tipo 1 for numeric order. Any other answer, including the
            ' empty string InputBox returns on Cancel, selects tipo 0.
            Dim input As String = InputBox("Ingrese el orden del reporte" & Chr(13) & Chr(10) & "1 Orden Alfabético" & Chr(13) & Chr(10) & "2 Orden Numerico")
            If input = CStr(2) Then
                tipo = 1
            Else
                tipo = 0
            End If
        End If
    End Sub

    Private Sub numericUp_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericUp.ValueChanged
        ' Keeps TextBox1 matching the selector while the user changes the year.
        TextBox1.Text = numericUp.Text.Trim
    End Sub

    Private Sub numericUp_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles numericUp.KeyPress
        Dim intKeyAscii As Short = Asc(e.KeyChar)

        ' Same filter as the amount box. Here Enter moves on to the amount.
        If InStr(StringCadena, Chr(intKeyAscii)) = 0 Then
            intKeyAscii = 0
        ElseIf intKeyAscii = 13 Then
            TxtMoneda1.Focus()
        End If
        If intKeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        InfSaldoInicial()
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox2.KeyPress
        Dim intKeyAscii As Short = Asc(e.KeyChar)
        Dim stringbase As String
        ' Only digits, backspace, Enter and space are accepted, so a negative or decimal month
        ' cannot be typed.
        stringbase = "0123456789" + Chr(8) + Chr(13) + " "
        If InStr(stringbase, Chr(intKeyAscii)) = 0 Then
            intKeyAscii = 0
        ElseIf intKeyAscii = 13 Then
            If TextBox2.Text <> "" Then
                ' Val skips blanks, so "0 5" becomes 5 and "1 2" becomes 12 before focus moves to
                ' the code box.
                TextBox2.Text = CInt(Val(TextBox2.Text))
            End If
            TextBox3.Focus()
        End If
        If intKeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.LostFocus
        If TextBox2.Text <> "" Then
            ' The month is normalized the same way as on Enter before its name is shown in Label3.
            ' An emptied box clears Label3 instead.
            TextBox2.Text = CInt(Val(TextBox2.Text.Trim))
            MostrarMes()
        Else
            Label3.Text = ""
        End If
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        If TextBox2.Text <> "" Then
            ' The accepted range is 1 to 12. For example, 13 fails this first check and 0 fails
            ' the next one, and in both cases the box is emptied so Grabar's "Ingrese un mes"
            ' check catches it.
            If CInt(Val(TextBox2.Text.Trim)) > 12 Then
                Mensaje("Numero de mes incorrecto. Verifique!")
                TextBox2.Text = ""
                Exit Sub
            End If
            If CInt(Val(TextBox2.Text.Trim)) = 0 Then
                Mensaje("Numero de mes incorrecto. Verifique!")
                TextBox2.Text = ""
            End If
        End If
    End Sub

    Sub MostrarMes()
        Try
            If TextBox2.Text.Trim <> "" Then
                ' CInt throws on text such as "1 2" that Val would accept. The empty Catch then
                ' leaves Label3 as it was.
                Select Case CInt(TextBox2.Text.Trim)
                    Case 1
                        Label3.Text = "Enero"
                    Case 2
                        Label3.Text = "Febrero"
                    Case 3
                        Label3.Text = "Marzo"
                    Case 4
                        Label3.Text = "Abril"
                    Case 5
                        Label3.Text = "Mayo"
                    Case 6
                        Label3.Text = "Junio"
                    Case 7
                        Label3.Text = "Julio"
                    Case 8
                        Label3.Text = "Agosto"
                    Case 9
                        Label3.Text = "Septiembre"
                    Case 10
                        Label3.Text = "Octubre"
                    Case 11
                        Label3.Text = "Noviembre"
                    Case 12
                        Label3.Text = "Diciembre"
                    Case Else
                        Label3.Text = ""
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox3.KeyPress

        Dim intKeyAscii As Short = Asc(e.KeyChar)
        Dim stringbase
        ' '*' is in the allowed set so that it reaches the search branch below. It never stays in
        ' the box, because the branch sets intKeyAscii to 0.
        stringbase = "abcdefghijklmnñopqrstuvwxyzABCDEFGHIJKLMNÑOPQRSTUVWXYZáéíóúÁÉÍÓÚ/&#@0123456789*" + Chr(8) + Chr(13) + " "
        If InStr(stringbase, Chr(intKeyAscii)) = 0 Then
            intKeyAscii = 0
        ElseIf intKeyAscii = 13 Then
            TxtMoneda1.Focus()
        End If

        If intKeyAscii = 42 Then 'Asterisco para buscar
            ' A '*' opens a lookup over TIPOFLUJODET. Choosing an entry fills the code into Tag,
            ' the visible number into Text and the description into Label6. Closing without a
            ' choice (0) clears all three.
            Buscar_Tabla("TIPOFLUJODET", "RTRIM(DESTIPOFLUJODET)", "CODTIPOFLUJODET", "NUMTIPOFLUJODET", "Buscar Flujo de Caja", "", "", "", "", "", "", "", "", "", "", "", "")
            If Campo_clave_tablas = 0 Then
                TextBox3.Tag = 0
                TextBox3.Text = ""
                Label6.Text = ""
            Else
                TextBox3.Tag = Campo_clave_tablas
                TextBox3.Text = sentfuncion.Descripcion_Tabla("NUMTIPOFLUJODET", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
                Label6.Text = sentfuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", Campo_clave_tablas, EmpCodigo)
            End If
            intKeyAscii = 0
        End If
        If intKeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox3.Validated
        If RTrim(TextBox3.Text.Trim) <> "" Then

            ' Validar_Tabla turns the typed visible number into the internal code stored in Tag,
            ' with 0 meaning no match. Grabar and Eliminar send that Tag, not the typed text.
            TextBox3.Tag = sentfuncion.Validar_Tabla("CODTIPOFLUJODET", "TIPOFLUJODET", "NUMTIPOFLUJODET", TextBox3.Text, EmpCodigo)
            Label6.Text = sentfuncion.Descripcion_Tabla("RTRIM(DESTIPOFLUJODET) ", "TIPOFLUJODET", "CODTIPOFLUJODET", TextBox3.Tag, EmpCodigo)
            ' An unknown number is rejected by clearing the box and description and returning
            ' focus, so a 0 code stays in Tag until a valid number is entered.
            If TextBox3.Tag = 0 Then
                Mensaje("Codigo No Existe!!!")
                TextBox3.Text = ""
                Label6.Text = ""
                TextBox3.Focus()
            End If
        Else
            Label6.Text = ""
        End If
    End Sub
End Class
