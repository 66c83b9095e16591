' Windows Forms screen for entering, editing, deleting and browsing one opening balance per year,
' with an amount and a second value stored as PROYECTA, through the SaldoInicialFlujo data object.
' On load it resets the fields, reads window state and gradient colours from ElriVo.xml, and
' fetches the company's record list into ds; Closing writes those settings back. Navigation moves
' a BindingContext over ds to pick a CODFLUJOINICIAL key held in TextBox1.Tag, then fetches that
' record's detail into DsMover and copies its values into the controls. The CargarDatos flag
' decides when VerificarDatos reloads ds, and the caption of cmdGrabar tells Grabar whether to
' insert or update.
Imports System.Reflection

Public Class SaldoInicial
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Data object used for every insert, update, delete and list or detail query on this screen.
    ''' </summary>
    Private SaldoInicialFlujo As New SentSaldoInicialFlujo.SaldoInicialFlujo
    ''' <summary>
    ''' When True, the next VerificarDatos call refetches the record list; it starts True so the
    ''' first load fills ds, and is set True again after a save, a delete or cancelling a new entry.
    ''' </summary>
    Private CargarDatos As Boolean = True
    Private tipo As Integer 'Si es 1 reporte se reporta por Codigo 
    ''' <summary>
    ''' List of records for the company, one row per key in Table.CODFLUJOINICIAL; the navigation
    ''' buttons move a position over it.
    ''' </summary>
    Private ds As New DataSet
    ''' <summary>
    ''' Detail of the current record, refetched on every move or search; its values are copied into
    ''' the controls and the bindings are then removed.
    ''' </summary>
    Private DsMover As New DataSet
    ''' <summary>
    ''' Colour names for the gradient, written to ElriVo.xml on Closing; they stay Nothing unless a
    ''' picker's colour changes while the form is open.
    ''' </summary>
    Private Color1 As String
    Private Color2 As String
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' Repaints with the new gradient and remembers both colour names so Closing can save them.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
        Me.Refresh()
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
    End Sub

    ''' <summary>
    ''' Fills the whole client area with a diagonal gradient from TopLeftColor to BottomRightColor
    ''' in place of the plain background; errors while creating or filling are swallowed, and the
    ''' brush is disposed in Finally whenever it was created.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lgBrush As Brush
        Try
            lgBrush = New System.Drawing.Drawing2D.LinearGradientBrush(ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(lgBrush, ClientRectangle)
        Catch
        Finally
            If Not lgBrush Is Nothing Then
                lgBrush.Dispose()
            End If
        End Try
    End Sub
    '---------------Manejan Colores------------------
    Private Sub _Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' A full refresh on resize makes the gradient stretch to the new size instead of
        ' repainting only the exposed strip.
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Applies saved settings by scanning the add nodes under configuration/Usuario in ElriVo.xml.
    ''' </summary>
    Private Sub Configuraciones()
        Dim ensamblado As [Assembly] = [Assembly].GetExecutingAssembly
        Dim s As String = ensamblado.Location
        Dim s2 As String = s
        ' Only the directory of the assembly path is kept, so the settings file must sit beside
        ' the running assembly.
        s2 = IO.Path.GetDirectoryName(s)
        Dim infoReader As New System.IO.FileInfo(s2 & "\ElriVo.xml")
        Dim archivo As New Xml.XmlDocument
        ' Load throws if the file is missing or malformed, and nothing here catches it, so the
        ' error reaches the form's Load event.
        archivo.Load(infoReader.FullName)

        ' Every "add" node under configuration/Usuario needs both key and value attributes. Keys
        ' are the form Name (value "1" means maximized) and the Name plus Color1 or Color2 (a
        ' colour name for ColorDesdeNombre).
        For Each nodo As Xml.XmlNode In archivo.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Any value other than 1 leaves the form in normal state.
                    If nodo.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    TopLeftColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(nodo.Attributes.GetNamedItem("value").Value.ToString)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Writes the current window state and both colour names back into the matching add nodes and
    ''' saves the file; no node is created, so each key must already be present in the file to be
    ''' saved.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim ensamblado As [Assembly] = [Assembly].GetExecutingAssembly
        Dim s As String = ensamblado.Location
        Dim s2 As String = s
        s2 = IO.Path.GetDirectoryName(s)
        Dim infoReader As New System.IO.FileInfo(s2 & "\ElriVo.xml")
        Dim archivo As New Xml.XmlDocument
        archivo.Load(infoReader.FullName)

        For Each nodo As Xml.XmlNode In archivo.Item("configuration").Item("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1" 'Maximized
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' The file is overwritten in place beside the assembly, so that folder must be writable
        ' when the form closes.
        archivo.Save(infoReader.FullName)
    End Sub
    ''' <summary>
    ''' Attached to KeyPress in Texto; closes the form when Escape (code 27) is pressed.
    ''' </summary>
    Private Sub Salir(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If KeyAscii = 27 Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Browse mode: every command is usable except Grabar and Cancelar.
    ''' </summary>
    Private Sub HabilitarBotones()
        Me.cmdNuevo.Enabled = True
        Me.cmdModificar.Enabled = True
        Me.cmdGrabar.Enabled = False
        Me.cmdCancelar.Enabled = False
        Me.cmdEliminar.Enabled = True
        Me.cmdBuscar.Enabled = True
        Me.cmdPrimero.Enabled = True
        Me.cmdAnterior.Enabled = True
        Me.cmdSiguiente.Enabled = True
        Me.cmdUltimo.Enabled = True
        Me.cmdReporte.Enabled = True
    End Sub
    ''' <summary>
    ''' Edit mode, the inverse of HabilitarBotones: only Grabar and Cancelar are usable, so the user
    ''' cannot navigate, search or delete mid-edit.
    ''' </summary>
    Private Sub DeshabilitarBotones()
        Me.cmdNuevo.Enabled = False
        Me.cmdModificar.Enabled = False
        Me.cmdGrabar.Enabled = True
        Me.cmdCancelar.Enabled = True
        Me.cmdEliminar.Enabled = False
        Me.cmdBuscar.Enabled = False
        Me.cmdPrimero.Enabled = False
        Me.cmdAnterior.Enabled = False
        Me.cmdSiguiente.Enabled = False
        Me.cmdUltimo.Enabled = False
        Me.cmdReporte.Enabled = False
    End Sub
    ''' <summary>
    ''' Blank state: a Tag of 0 marks no current record, which Eliminar checks before deleting; the
    ''' second amount defaults to 0.
    ''' </summary>
    Private Sub Limpiar()
        Me.TextBox1.Tag = 0
        Me.TxtMoneda1.Text = ""
        Me.TxtMoneda2.Text = "0"
        Me.Label4.Text = ""
    End Sub
    ''' <summary>
    ''' Sets captions, tooltips and the decimal places for both amount boxes, and hooks the Escape
    ''' handler.
    ''' </summary>
    Private Sub Texto()
        Me.Label1.Text = "Año"
        Me.Label2.Text = "Monto Inicial"
        Me.Label3.Text = "Fecha de Grabación: "
        Me.TxtMoneda1.TxtMonedaDecimales = CANDECIMALESCANTIDAD
        Me.TxtMoneda2.TxtMonedaDecimales = CANDECIMALESCANTIDAD
        Me.cmdNuevo.Text = "&Nuevo"
        Me.cmdModificar.Text = "&Modificar"
        Me.cmdGrabar.Text = "&Grabar"
        Me.cmdCancelar.Text = "&Cancelar"
        Me.cmdEliminar.Text = "&Eliminar"
        Me.cmdBuscar.Text = "&Buscar"
        Me.cmdPrimero.Text = "&Primero"
        Me.cmdAnterior.Text = "&Anterior"
        Me.cmdSiguiente.Text = "&Siguiente"
        Me.cmdUltimo.Text = "&Ultimo"
        Me.Tool1.SetToolTip(Me.cmdNuevo, "Crea un registro nuevo")
        Me.Tool1.SetToolTip(Me.cmdModificar, "Modifica un registro")
        Me.Tool1.SetToolTip(Me.cmdGrabar, "Graba los datos introducidos")
        Me.Tool1.SetToolTip(Me.cmdCancelar, "Cancela la acción actual")
        Me.Tool1.SetToolTip(Me.cmdEliminar, "Elimina un registro")
        Me.Tool1.SetToolTip(Me.cmdPrimero, "Se ubica en el primer registro")
        Me.Tool1.SetToolTip(Me.cmdAnterior, "Se ubica en el registro anterior al actual")
        Me.Tool1.SetToolTip(Me.cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Me.Tool1.SetToolTip(Me.cmdUltimo, "Se ubica en el último registro")
        Me.Tool1.SetToolTip(Me.cmdBuscar, "Busca registros")
        ' Wired at runtime instead of with Handles, so each call to Texto attaches Salir once
        ' more.
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub
    ''' <summary>
    ''' Order matters: controls are blanked and settings applied before VerificarDatos, whose
    ''' initial CargarDatos of True makes it fetch ds and show the first record.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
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
    ''' <summary>
    ''' Starts a new entry: buttons switch to edit mode and the save time shown is the current date
    ''' and time; cmdGrabar keeps its plain &amp;Grabar caption, so Grabar will insert.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        Label4.Text = Now.ToShortDateString() & "  " & System.DateTime.Now.ToShortTimeString
        TextBox1.Focus()
    End Sub
    ''' <summary>
    ''' Edits the shown record: the year box becomes read-only, and the caption &amp;Grabar Mod.
    ''' makes Grabar update instead of insert.
    ''' </summary>
    Private Sub Modificar()
        Me.TextBox1.ReadOnly = True
        DeshabilitarBotones()
        Me.cmdGrabar.Text = "&Grabar Mod."
        TxtMoneda1.Focus()
    End Sub
    ''' <summary>
    ''' Validates and saves; the year is taken from numericUp through TextBox1, and the caption of
    ''' cmdGrabar picks insert or update.
    ''' </summary>
    Private Sub Grabar()
        TextBox1.Text = Me.numericUp.Text.Trim
        Dim codigo As Integer
        If TextBox1.Text.Trim = "" Then
            Mensaje("Ingrese un año", Nothing)
            numericUp.Focus()
            Exit Sub
        Else
            codigo = TextBox1.Text.Trim
            ' Rejects a future year: if the current year is N, N+1 is refused and N is accepted.
            If codigo > Year(DateAndTime.Now.ToShortDateString) Then
                Mensaje("El año no puede ser mayor al actual", Nothing)
                numericUp.Focus()
                Exit Sub
            End If
        End If

        If TxtMoneda1.Text.Trim = "" Then
            Mensaje("Ingrese el monto inicial", Nothing)
            TxtMoneda1.Focus()
            Exit Sub
        End If
        If Me.cmdGrabar.Text = "&Grabar" Then
            ' Insert path: a positive result from looking up ANIO by this year and company is
            ' taken as an existing record, so each year holds one balance per company.
            If funcion.Descripcion_Tabla("ANIO", "FLUJOCAJAINICIAL", "ANIO", CStr(codigo), EmpCodigo) > 0 Then
                Mensaje("El Saldo de ese año ya fue ingresado. Verifique", Nothing)
                numericUp.Focus()
                Exit Sub
            End If
            If SaldoInicialFlujo.Insertar(TextBox1.Text, TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo, TxtMoneda2.TxtMonedaBase) = True Then
                ' After an insert the new key is read back by year, so a following Modificar or
                ' Eliminar targets this row.
                TextBox1.Tag = funcion.Descripcion_Tabla("CODFLUJOINICIAL", "FLUJOCAJAINICIAL", "ANIO", CStr(codigo), EmpCodigo)
                Mensaje("Registro guardado correctamente", Nothing)
            Else
                Mensaje("El registro no se ha guardado", Nothing)
                Exit Sub
            End If
        Else 'Modificar
            ' The update key is TextBox1.Tag, set by the CODFLUJOINICIAL binding, by Buscar or
            ' after an insert.
            If SaldoInicialFlujo.Modificar(Val(TextBox1.Tag), TextBox1.Text, TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo, TxtMoneda2.TxtMonedaBase) = True Then
                Mensaje("Registro Modificado", Nothing)
            Else
                Mensaje("Registro No se Modifico", Nothing)
                Exit Sub
            End If
        End If
        ' On success the form returns to browse mode, and CargarDatos True makes the next
        ' navigation refetch ds so the new or changed row appears.
        Me.TextBox1.ReadOnly = False
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        ' Restores the insert caption after an update so the next Nuevo inserts.
        If Me.cmdGrabar.Text = "&Grabar Mod." Then
            Me.cmdGrabar.Text = "&Grabar"
        Else
            CargarDatos = True
            HabilitarBotones()
            cmdNuevo.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Abandons the edit. After a modify the controls keep the typed values until the next
    ''' navigation reloads ds; after a new entry they are blanked and the list is reloaded at once.
    ''' </summary>
    Private Sub Cancelar()
        Me.TextBox1.ReadOnly = False
        HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True 'Para que realice la carga de data.
        If Me.cmdGrabar.Text = "&Grabar Mod." Then
            Me.cmdGrabar.Text = "&Grabar"
        Else 'Va a un nuevo registro, limpiar los textos
            Limpiar()
            VerificarDatos()
        End If
    End Sub
    ''' <summary>
    ''' Deletes only when a record is current (Tag not 0) and the user answers Yes in frmMensaje; on
    ''' success the fields are cleared and the list is reloaded.
    ''' </summary>
    Private Sub Eliminar()
        If Val(TextBox1.Tag) <> 0 Then
            Dim i As New frmMensaje
            i.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
            i.ShowDialog()
            If i.DialogResult = DialogResult.Yes Then
                If SaldoInicialFlujo.Eliminar(TextBox1.Tag, UsuCodigo, EmpCodigo) = True Then
                    Limpiar()
                    CargarDatos = True
                    VerificarDatos()
                    Mensaje("Registro Eliminado", Nothing)
                Else
                    Mensaje("Registro no fue Eliminado", Nothing)
                End If
            End If
        End If
        cmdNuevo.Focus()
    End Sub
    '-----------------------------------Controlan todo el manejo de Botones
    Public Sub Siguiente()
        ' Each move first lets VerificarDatos refetch ds if a change flagged it; the
        ' BindingManagerBase keeps Position in range, so Siguiente on the last row stays there.
        VerificarDatos()
        Dim administrador As BindingManagerBase
        administrador = BindingContext(ds, "Table")
        administrador.Position = administrador.Position + 1
        ' AsignarDataBinds reads the key at the new position and loads that record into the
        ' controls.
        AsignarDataBinds(ds)
    End Sub
    Public Sub Anterior()
        VerificarDatos()
        Dim administrador As BindingManagerBase
        administrador = BindingContext(ds, "Table")
        administrador.Position = administrador.Position - 1
        AsignarDataBinds(ds)
    End Sub
    Public Sub Ultimo()
        VerificarDatos()
        ' Count minus 1 is the last index: with 5 rows the position becomes 4.
        BindingContext(ds, "Table").Position = (BindingContext(ds, "Table").Count - 1)
        AsignarDataBinds(ds)
    End Sub
    Public Sub Primero()
        VerificarDatos()
        BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
    End Sub
    ''' <summary>
    ''' Opens the shared search over FLUJOCAJAINICIAL; a Campo_clave_tablas of 0 is treated as
    ''' nothing chosen, otherwise that key becomes current and its detail is shown.
    ''' </summary>
    Private Sub Buscar()
        Buscar_Tabla("FLUJOCAJAINICIAL", "SALDOINICIAL", "CODFLUJOINICIAL", "ANIO", "Buscar Saldo inicial del Flujo de Caja", "", "", "", "FECGRA", "Fecha de Grabación", "", "", "", "", "", "", "")
        If Campo_clave_tablas <> 0 Then
            TextBox1.Tag = Campo_clave_tablas
            AsignarDataBindsBuscar(Campo_clave_tablas)
        End If
    End Sub
    ''' <summary>
    ''' Removes every binding so the controls keep the values just copied and no longer follow
    ''' DsMover.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        TxtMoneda1.DataBindings.Clear()
        TxtMoneda2.DataBindings.Clear()
        Label4.DataBindings.Clear()
    End Sub
    ''' <summary>
    ''' Only when CargarDatos is set, replaces ds with a fresh list for the company and shows the
    ''' record at the current position of the new list.
    ''' </summary>
    Public Sub VerificarDatos()
        If CargarDatos = True Then
            ds.Clear()
            ds = SaldoInicialFlujo.DsRecorrerCodigo(EmpCodigo)
            AsignarDataBinds(ds)
            CargarDatos = False
        End If
    End Sub
    ''' <summary>
    ''' Two-step load: a temporary binding copies the key at ds's current position into
    ''' TextBox1.Tag, then the detail for that key is fetched and briefly bound so ANIO,
    ''' SALDOINICIAL, PROYECTA and FECGRA reach the controls, after which all bindings are dropped.
    ''' </summary>
    Private Sub AsignarDataBinds(ByVal ds As System.Data.DataSet)
        LimpiarDatabinds()
        TextBox1.DataBindings.Add(New Binding("Tag", ds, "Table.CODFLUJOINICIAL"))
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = SaldoInicialFlujo.DsRecorrerDescripcion(Val(TextBox1.Tag), EmpCodigo)
        TextBox1.DataBindings.Add(New Binding("Text", DsMover, "Table.ANIO"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.SALDOINICIAL"))
        TxtMoneda2.DataBindings.Add(New Binding("Text", DsMover, "Table.PROYECTA"))
        Label4.DataBindings.Add(New Binding("Text", DsMover, "Table.FECGRA"))
        ' The year is mirrored into numericUp because Grabar reads the year from there, not from
        ' TextBox1.
        numericUp.Text = TextBox1.Text.Trim
        LimpiarDatabinds()
        ' Once unbound, each amount box is given its loaded text through TextoSQL; Grabar later
        ' reads TxtMonedaBase from these boxes.
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        TxtMoneda2.TextoSQL(TxtMoneda2.Text)

    End Sub
    ''' <summary>
    ''' Same load as AsignarDataBinds but for a key chosen in Buscar; ds and its position are left
    ''' untouched, so the next navigation continues from the old position.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        LimpiarDatabinds()
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = SaldoInicialFlujo.DsRecorrerDescripcion(Val(parametro), EmpCodigo)
        TextBox1.DataBindings.Add(New Binding("Text", DsMover, "Table.ANIO"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.SALDOINICIAL"))
        TxtMoneda2.DataBindings.Add(New Binding("Text", DsMover, "Table.PROYECTA"))
        Label4.DataBindings.Add(New Binding("Text", DsMover, "Table.FECGRA"))
        numericUp.Text = TextBox1.Text.Trim
        LimpiarDatabinds()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
        TxtMoneda2.TextoSQL(TxtMoneda2.Text)
    End Sub
    ''' <summary>
    ''' Only characters found in StringCadena get through; Enter moves to the second amount, and any
    ''' rejected key is swallowed by setting Handled.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TxtMoneda2.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Up and Down arrows step through year, first amount and second amount as a cycle.
    ''' </summary>
    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                numericUp.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                TxtMoneda2.Focus()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Same character filter as the first amount; Enter jumps to the save button.
    ''' </summary>
    Private Sub TxtMoneda2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                cmdGrabar.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Down wraps back to the year, closing the arrow-key cycle.
    ''' </summary>
    Private Sub TxtMoneda2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda2.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                TxtMoneda1.Focus()
                e.Handled = True
            Case System.Windows.Forms.Keys.Down
                numericUp.Focus()
                e.Handled = True
        End Select
    End Sub
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        Mensaje(funcion.crear_validated_codigo(cmdGrabar, TextBox1, TxtMoneda1, "ANIO", "FLUJOCAJAINICIAL", "SALDOINICIAL", EmpCodigo), Nothing)
    End Sub
    ''' <summary>
    ''' Opens the report viewer maximized, with the report filled from informe using the order held
    ''' in tipo.
    ''' </summary>
    Private Sub InfSaldoInicial()
        Ver = New VerInformes
        reporte = New Reportes.InfSaldoInicial
        reporte.SetDataSource(informe.infSaldoInicialFlujo(tipo))
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        Ver.Show()
    End Sub
    Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim res As String
            res = InputBox("Ingrese el orden del reporte" & vbCrLf & "1 Orden Alfabético" & vbCrLf & "2 Orden Numerico")
            If res = "2" Then
                tipo = 1
            Else
                tipo = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps TextBox1 in step with the year picker; Grabar copies it once more before validating.
    ''' </summary>
    Private Sub numericUp_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericUp.ValueChanged
        TextBox1.Text = Me.numericUp.Text.Trim
    End Sub
    ''' <summary>
    ''' Same character filter on the year picker; Enter moves to the first amount.
    ''' </summary>
    Private Sub numericUp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles numericUp.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        Else
            If KeyAscii = 13 Then
                TxtMoneda1.Focus()
            End If
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    Private Sub cmdReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        InfSaldoInicial()
    End Sub
    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click

    End Sub
End Class
