' Maintains the initial balance records of the current company's financial statement through a
' Windows form. Each record holds a period start and end date, an opening amount and a
' chart-of-accounts entry. On load the form reads its window state and gradient colors from
' ElriVo.xml, fetches the company's record keys into ds, and shows the current record. It shows a
' record by fetching its detail into DsMover, binding the controls to it, and then unbinding them.
' Nuevo and Modificar put the buttons into edit mode, Grabar or Cancelar return them to browse
' mode, and the caption of cmdGrabar tells Grabar whether to insert or update.
Imports SentEstadoFinanciero   ' Para invocar la sentencia SQL
Imports SmoothProgressBar
Imports WinPopup
Imports Funcion
Imports CrystalDecisions.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Xml


Public Class SaldoInicialFinanciero
    Inherits System.Windows.Forms.Form
    Private f As New SentEstadoFinanciero.SaldoInicialFinanciero
    ''' <summary>
    ''' When True, the next VerificarDatos call refetches ds and redisplays it, then resets the flag
    ''' to False. Navigation therefore reloads the list only after a save, cancel or delete has set
    ''' the flag again. It starts True so the call from _Load loads data.
    ''' </summary>
    Private CargarDatos As Boolean = True
    ''' <summary>
    ''' Report order handed to the report query: cmdReporte_MouseDown sets it to 1 when the user
    ''' answers '2', and to 0 for any other answer. It starts at 0.
    ''' </summary>
    Private tipo As Integer
    ''' <summary>
    ''' Navigation list: only its CODFINANCIERO column is bound, to TextBox1.Tag, and the
    ''' BindingContext position over its Table decides which record Primero through Ultimo show.
    ''' </summary>
    Private ds As New DataSet
    ''' <summary>
    ''' Detail row of the shown record, fetched again by key on every move or search.
    ''' </summary>
    Private DsMover As New DataSet
    Dim Color1, Color2 As String
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#End Region

	''' <summary>
	''' Both color pickers share this handler, so a change to either one repaints the gradient and
	''' records the current names of both colors.
	''' </summary>
	Private Sub ColorChanged(ByVal sender As Object, ByVal e As EventArgs) _
		Handles BottomRightColor.ColorChanged, TopLeftColor.ColorChanged
		Me.Refresh() 'need to paint the back color
        ' Color names are kept here only so that _Closing can write them back to ElriVo.xml.
        Color1 = TopLeftColor.Color.Name.ToString
        Color2 = BottomRightColor.Color.Name.ToString
	End Sub

	''' <summary>
	''' Paints the client area with a diagonal gradient that runs from TopLeftColor at the upper
	''' left to BottomRightColor at the lower right, instead of the plain back color. A brush is
	''' created for each paint and released in Finally.
	''' </summary>
	Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
		Dim brush As Brush
		Try
			brush = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
			e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        Catch
        Finally
            If Not (brush Is Nothing) Then
                brush.Dispose()
            End If
        End Try
	End Sub

    ''' <summary>
    ''' The refresh makes OnPaintBackground build the gradient again for the new ClientRectangle.
    ''' </summary>
    Private Sub _Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Restores per-form settings from the add elements under configuration/Usuario, matching them
    ''' by key against the form's Name. The bare name holds the window state, and Name &amp;
    ''' 'Color1' and Name &amp; 'Color2' hold the gradient colors. For example, with Name 'X' the
    ''' keys read are 'X', 'XColor1' and 'XColor2'.
    ''' </summary>
    Private Sub Configuraciones()

        Dim miCarpeta As String
        ' Obtiene el ensamblado que se está procesando actualmente.
        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' Obtiene la ubicación completa del ensamblado.
        miCarpeta = a.Location
        ' Obtiene la carpeta del ensamblado.
        miCarpeta = System.IO.Path.GetDirectoryName(miCarpeta)

        ' ElriVo.xml must exist beside the assembly with a configuration/Usuario element, or Load
        ' or the loop throws and the form fails to open.
        Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(miCarpeta & "\ElriVo.xml")

        ' Crea un nuevo objeto Document XML.
        Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        xmlDoc.Load(fileInfo.FullName)

        Dim xNode As System.Xml.XmlNode
        ' Every child of Usuario is visited, and the Name test skips nodes that are not add
        ' elements. Each add element must carry a key attribute for the comparisons below.
        For Each xNode In xmlDoc("configuration")("Usuario")
            If xNode.Name = "add" Then
                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Only the exact string '1' maximizes the form; '0', an empty value or
                    ' anything else restores Normal.
                    If xNode.Attributes.GetNamedItem("value").Value = "1" Then
                        Me.WindowState = FormWindowState.Maximized
                    Else
                        Me.WindowState = FormWindowState.Normal
                    End If
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' Colors are stored by Color.Name and restored with ColorDesdeNombre, so each
                    ' name written on close must round-trip through it.
                    TopLeftColor.Color = ColorDesdeNombre(xNode.Attributes.GetNamedItem("value").Value.ToString())
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    BottomRightColor.Color = ColorDesdeNombre(xNode.Attributes.GetNamedItem("value").Value.ToString())
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the current settings back into the same entries that Configuraciones reads, then
    ''' saves the file. It only updates add elements that already exist, so a key missing from the
    ''' file is never created and that setting is not kept.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing  'Nombre del control lista.Evento

        Dim miCarpeta As String
        ' Obtiene el ensamblado que se está procesando actualmente.
        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' Obtiene la ubicación completa del ensamblado.
        miCarpeta = a.Location
        ' Obtiene la carpeta del ensamblado.
        miCarpeta = System.IO.Path.GetDirectoryName(miCarpeta)

        ' Same file and lookup as Configuraciones, so a missing file or a missing Usuario element
        ' makes closing throw as well.
        Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(miCarpeta & "\ElriVo.xml")

        ' Crea un nuevo objeto Document XML.
        Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        xmlDoc.Load(fileInfo.FullName)

        Dim xNode As System.Xml.XmlNode
        For Each xNode In xmlDoc("configuration")("Usuario")
            If xNode.Name = "add" Then
                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' A minimized window is stored as '0', so the form reopens Normal.
                    If Me.WindowState = FormWindowState.Maximized Then
                        xNode.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        xNode.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If

                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    xNode.Attributes.GetNamedItem("value").Value = Color1
                End If
                If xNode.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    xNode.Attributes.GetNamedItem("value").Value = Color2
                End If
            End If
        Next
        ' Save rewrites the whole file in place on every close, even when nothing has changed.
        xmlDoc.Save(fileInfo.FullName)
    End Sub

    ''' <summary>
    ''' Escape (27) closes the form. Texto attaches this handler to the form's KeyPress, so whether
    ''' it fires while a child control has focus depends on the form's KeyPreview setting.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' EVENTO PULSACION DE TECLAS EN EL FORMULARIO
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        Select Case KeyAscii
            Case 27
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Browse mode: save and cancel are off and every other button is on. DeshabilitarBotones sets
    ''' the exact inverse for edit mode, so both lists must change together when a button is added.
    ''' </summary>
    Private Sub HabilitarBotones()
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

    ''' <summary>
    ''' TextBox1.Tag carries the key of the shown record, which Grabar's update path and Eliminar
    ''' send; here it is reset to 0.
    ''' </summary>
    Private Sub Limpiar()
        Fecha1.Text = ""
        Fecha2.Text = ""
        TxtMoneda1.Text = ""
        TxtConta1.Text = ""
        Label6.Text = ""
        TextBox1.Tag = 0
    End Sub

    ''' <summary>
    ''' Sets captions, tooltips and the amount's decimal places from CANDECIMALESCANTIDAD, and
    ''' attaches Salir. It runs once from _Load; a second call would attach Salir a second time.
    ''' </summary>
    Private Sub Texto()

        Label1.Text = "Inicio Periodo"
        Label2.Text = "Fin Periodo"
        Label3.Text = "Monto Inicial"
        Label5.Text = "Cuenta Contable"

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

        ' EVENTO PULSACION DE TECLAS EN EL FORMULARIO
        AddHandler Me.KeyPress, AddressOf Salir
    End Sub

    ''' <summary>
    ''' Order matters here: Limpiar empties the controls before anything is bound, and
    ''' Configuraciones applies the saved window state and colors. VerificarDatos runs last, while
    ''' CargarDatos is still True, so it fetches the list and shows the first record.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Limpiar()
        AsignarEventos(Me)
        Texto()
        Configuraciones()
        Me.HabilitarBotones()
        VerificarDatos()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
    End Sub

    Private Sub cmdModificar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdModificar.Click
        Modificar()
    End Sub

    Private Sub cmdGrabar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGrabar.Click
        Grabar()
    End Sub

    Private Sub cmdCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelar.Click
        Cancelar()
    End Sub

    Private Sub cmdEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEliminar.Click
        Eliminar()
    End Sub

    Private Sub cmdPrimero_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrimero.Click
        Primero()
    End Sub

    Private Sub cmdAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnterior.Click
        Anterior()
    End Sub

    Private Sub cmdSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSiguiente.Click
        Siguiente()
    End Sub

    Private Sub cmdUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUltimo.Click
        Ultimo()
    End Sub

    Private Sub cmdBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuscar.Click
        Buscar()
    End Sub

    ''' <summary>
    ''' Unlocks the dates and the account, which a new record needs. cmdGrabar keeps the caption
    ''' '&amp;Grabar', and Grabar reads that caption as an insert.
    ''' </summary>
    Private Sub Nuevo()
        Me.DeshabilitarBotones()

        Me.Limpiar()
        Fecha1.ReadOnly = False
        Fecha2.ReadOnly = False
        TxtConta1.ReadOnly = False
        ' limpia los datos para poder agregar uno nuevo
    End Sub
    ''' <summary>
    ''' Edit mode is marked only by renaming cmdGrabar to '&amp;Grabar Mod.'. Grabar and Cancelar
    ''' compare against this exact text, so the caption and those literals must change together.
    ''' </summary>
    Private Sub Modificar()
        Me.DeshabilitarBotones()
        cmdGrabar.Text = "&Grabar Mod."
        TxtMoneda1.Focus()
    End Sub

    ''' <summary>
    ''' Only the amount is checked for being empty. If the insert or update fails, the method exits
    ''' before re-enabling the buttons, so the form stays in edit mode with the entered values for
    ''' another try.
    ''' </summary>
    Private Sub Grabar()
        Dim res As Boolean
        If TxtMoneda1.Text.Trim = "" Then
            Mensaje("Ingrese el monto inicial")
            TxtMoneda1.Focus()
            Exit Sub
        End If
        ' The caption is the only mode flag: '&Grabar' means insert after Nuevo, and '&Grabar
        ' Mod.' means update after Modificar.
        If cmdGrabar.Text = "&Grabar"  Then
            If f.Insertar(Fecha1.Text, Fecha2.Text, TxtConta1.Tag, TxtMoneda1.TxtMonedaBase, CStr(UsuCodigo), CStr(EmpCodigo)) Then
                Mensaje("Registro guardado correctamente")
            Else
                Mensaje("El registro no se ha guardado")
                Exit Sub
            End If
        Else
            ' The key sent is the one left in TextBox1.Tag by the last navigation or search.
            res = f.Modificar(CInt(TextBox1.Tag), Fecha1.FechaCadena, Fecha2.FechaCadena, TxtConta1.Tag, TxtMoneda1.TxtMonedaBase, UsuCodigo, EmpCodigo)
            If res Then
                Mensaje("Registro Modificado")
            Else
                Mensaje("Registro No se Modifico")
                Exit Sub
            End If
        End If
        Me.HabilitarBotones()
        cmdNuevo.Focus()
        ' Setting the flag makes the next navigation command fetch ds again, so the saved record
        ' shows up in the list.
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            CargarDatos = True
            HabilitarBotones()
            cmdNuevo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling a modification keeps the shown values on screen. Cancelling a new entry clears
    ''' the fields, and because CargarDatos was just set, VerificarDatos refetches the list and
    ''' shows its first record.
    ''' </summary>
    Private Sub Cancelar()
        Me.HabilitarBotones()
        cmdNuevo.Focus()
        CargarDatos = True
        If cmdGrabar.Text = "&Grabar Mod." Then
            cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()
        End If
    End Sub

    ''' <summary>
    ''' frmMensaje is shown modally, and only a Yes result deletes the record keyed by TextBox1.Tag.
    ''' After a successful delete the list is refetched, so the form shows the first remaining
    ''' record.
    ''' </summary>
    Private Sub Eliminar()
        Dim MensajeCodEliminar As New frmMensaje
        MensajeCodEliminar.lblMensaje.Text = "¿Está seguro de eliminar este registro?"
        MensajeCodEliminar.ShowDialog()

        If MensajeCodEliminar.DialogResult = Windows.Forms.DialogResult.Yes Then

            If f.Eliminar(TextBox1.Tag, UsuCodigo, EmpCodigo) Then
                Limpiar()
                CargarDatos = True
                VerificarDatos()
                Mensaje("Registro Eliminado")
            Else
                Mensaje("Registro no fue Eliminado")
            End If
        End If
        cmdNuevo.Focus()
    End Sub
    ''' <summary>
    ''' Each move first lets VerificarDatos reload ds if CargarDatos is set, then shifts the
    ''' position over ds.Table and redisplays it. The position manager clamps the position: with 3
    ''' rows at position 2, adding 1 asks for 3 and the position stays at 2.
    ''' </summary>
    Public Sub Siguiente()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position += 1
        AsignarDataBinds(ds)
    End Sub

    Public Sub Anterior()
        VerificarDatos()
        ' Moving back from position 0 asks for -1, which clamps to 0, so the first record stays
        ' shown.
        Me.BindingContext(ds, "Table").Position -= 1
        AsignarDataBinds(ds)
    End Sub

    Public Sub Ultimo()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = Me.BindingContext(ds, "Table").Count - 1
        AsignarDataBinds(ds)
    End Sub

    Public Sub Primero()
        VerificarDatos()
        Me.BindingContext(ds, "Table").Position = 0
        AsignarDataBinds(ds)
    End Sub
    ''' <summary>
    ''' Opens the shared lookup over saved balances joined with their accounts and filtered by
    ''' company. The chosen key comes back in campo_clave_tablas, and 0 means nothing was chosen.
    ''' The found record is shown by key only and the ds position does not move, so the next
    ''' Siguiente continues from the old list position.
    ''' </summary>
    Private Sub Buscar()
        MdBuscador.Buscar_Tabla("SALDOINICIALFINANCIERO SF INNER JOIN PLANCUENTAS PL ON PL.CODPLANCUENTA = SF.CODPLANCUENTA", "PL.DESPLANCUENTA", "SF.CODFINANCIERO", "SF.INICIOPERIODO", "Buscar Saldo inicial del Estado Financiero", "SF.CODEMPRESA=", "", "", "", "", "", "", "", "", "", "", "")
        If campo_clave_tablas = 0 Then Exit Sub
        TextBox1.Tag = campo_clave_tablas
        AsignarDataBindsBuscar(campo_clave_tablas)
    End Sub

    ''' <summary>
    ''' The bindings only copy one row into the controls. Clearing them afterwards leaves plain
    ''' values that the user can edit without writing back into DsMover.
    ''' </summary>
    Private Sub LimpiarDatabinds()
        Me.DataBindings.Clear()
        TxtMoneda1.DataBindings.Clear()
        TextBox1.DataBindings.Clear()
        Fecha1.DataBindings.Clear()
        Fecha2.DataBindings.Clear()
        TxtConta1.DataBindings.Clear()
        Label6.DataBindings.Clear()
    End Sub


    'verificaciones
    Public Sub VerificarDatos()
        ' limpia dataset
        If CargarDatos = False Then Exit Sub
        'conecta con la clase negocio y llama al metodo DsRecorrerCodigo()
        ds.Clear()
        ' ds is replaced by a new DataSet for the company. The BindingContext keeps a separate
        ' position for each DataSet instance, so the new list starts at its first row.
        ds = f.DsRecorrerCodigo(EmpCodigo)

        AsignarDataBinds(ds)
        ' Cleared so that later moves reuse ds until a save, cancel or delete sets the flag again.
        CargarDatos = False
    End Sub

    'asigna las propiedades databinds
    Private Sub AsignarDataBinds(ByVal ds As DataSet)
        LimpiarDatabinds()
        ' Binding Tag to CODFINANCIERO reads the key at the current position of ds.Table, and that
        ' key then selects the detail row fetched into DsMover.
        TextBox1.DataBindings.Add(New Binding("Tag", ds, "Table.CODFINANCIERO"))
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = f.DsRecorrerDescripcion(Val(TextBox1.Tag), EmpCodigo)
        Fecha1.DataBindings.Add(New Binding("Text", DsMover, "Table.INICIO"))
        Fecha2.DataBindings.Add(New Binding("Text", DsMover, "Table.FIN"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.SALDOINICIAL"))
        TxtConta1.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMPLANCUENTA"))
        ' Tag holds the account's key (CODPLANCUENTA), as after validation or lookup; Grabar
        ' passes it.
        TxtConta1.Tag = funcion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta1.Cuenta, CStr(EmpCodigo))
        Label6.DataBindings.Add(New Binding("Text", DsMover, "Table.DESPLANCUENTA"))
        ' A key of 0 means the account number was not found in PLANCUENTAS, so the account box is
        ' reset; otherwise the bound text is passed to SetText.
        If TxtConta1.Tag = 0 Then
            TxtConta1.Reset = True
        Else
            TxtConta1.SetText(TxtConta1.Text)
        End If
        ' Unbinding once the values are copied leaves the controls holding them, so DsMover can be
        ' replaced on the next move without bindings still pointing at the old DataSet.
        LimpiarDatabinds()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    ''' <summary>
    ''' Runs the same display steps as AsignarDataBinds, but the detail key comes from the search
    ''' result instead of ds. TextBox1.Tag is not bound here; Buscar sets it before the call.
    ''' </summary>
    Private Sub AsignarDataBindsBuscar(ByVal parametro As Long)
        LimpiarDatabinds()
        DsMover.Dispose()
        DsMover.Clear()
        DsMover = f.DsRecorrerDescripcion(Val(parametro), EmpCodigo)
        Fecha1.DataBindings.Add(New Binding("Text", DsMover, "Table.INICIO"))
        Fecha2.DataBindings.Add(New Binding("Text", DsMover, "Table.FIN"))
        TxtMoneda1.DataBindings.Add(New Binding("Text", DsMover, "Table.SALDOINICIAL"))
        TxtConta1.DataBindings.Add(New Binding("Text", DsMover, "Table.NUMPLANCUENTA"))
        TxtConta1.Tag = funcion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta1.Cuenta, CStr(EmpCodigo))
        Label6.DataBindings.Add(New Binding("Text", DsMover, "Table.DESPLANCUENTA"))
        If TxtConta1.Tag = 0 Then
            TxtConta1.Reset = True
        Else
            TxtConta1.SetText(TxtConta1.Text)
        End If
        LimpiarDatabinds()
        TxtMoneda1.TextoSQL(TxtMoneda1.Text)
    End Sub

    ''' <summary>
    ''' Keystrokes not found in StringCadena are swallowed by setting Handled; if StringCadena lacks
    ''' 'a', typing 'a' is dropped. Enter moves focus to cmdGrabar only when StringCadena contains
    ''' it.
    ''' </summary>
    Private Sub TxtMoneda1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMoneda1.KeyPress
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
    ''' The Up arrow moves to Fecha2 and the Down arrow to TxtConta1. Each is marked handled so the
    ''' amount box does not also act on it.
    ''' </summary>
    Private Sub TxtMoneda1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtMoneda1.KeyDown
        Dim KeyAscii As Keys = CShort(e.KeyCode)
        Select Case KeyAscii
            Case Keys.Up ' FLECHA ARRIBA 
                Fecha2.Focus()
                e.Handled = True
            Case Keys.Down ' FLECHA ABAJO 
                TxtConta1.Focus()
                e.Handled = True
        End Select
    End Sub


    'INFORMES
    Private Sub InfSaldoInicial()
        ' Each click creates a new viewer and a new report from the query for the current tipo (0
        ' or 1). The viewer is shown non-modally, so several report windows can be open at once.
        Ver = New VerInformes
        'Creamos un nuevo informe
        reporte = New Reportes.InfSaldoInicial
        'Asignamos el valor a la tabla que genera el reporte
        reporte.SetDataSource(informe.infSaldoInicialFinanciero(tipo))

        ' Le asignamos al Crystal Report Viewer el reporte
        Ver.MyCrystalReportViewer1.DisplayGroupTree = False
        Ver.MyCrystalReportViewer1.ReportSource = reporte
        Ver.WindowState = FormWindowState.Maximized
        'abrimos el informe
        Ver.Show()
    End Sub


    ''' <summary>
    ''' Right-click chooses the report order: the answer '2' sets tipo to 1, and any other answer,
    ''' including an empty one from Cancel, sets 0. Other buttons leave tipo unchanged.
    ''' </summary>
    Private Sub cmdReporte_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim tip As String = InputBox("Ingrese el orden del reporte" & vbCrLf & "1 Orden Alfabético" & vbCrLf & "2 Orden Numerico")
            If tip = "2" Then
                tipo = 1
            Else
                tipo = 0
            End If
        End If
    End Sub

    Private Sub cmdReporte_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReporte.Click
        InfSaldoInicial()
    End Sub


    ''' <summary>
    ''' Opening one calendar hides the other, so only one calendar is shown over the form at a time.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        MonthCalendar1.Visible = True
        MonthCalendar2.Visible = False
        MonthCalendar1.Focus()
    End Sub

    ''' <summary>
    ''' The short date string in the current culture's format becomes Fecha1's text.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Dim FechaActual As Object = MonthCalendar1.SelectionStart.ToShortDateString
        Fecha1.Text = CStr(FechaActual)
        MonthCalendar1.Visible = False
        Fecha1.Focus()
    End Sub

    ''' <summary>
    ''' Enter and Escape only hide the calendar; a date is taken only on DateSelected.
    ''' </summary>
    Private Sub MonthCalendar1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            MonthCalendar1.Visible = False
            Fecha1.Focus()
        End If
        If KeyAscii = 27 Then
            MonthCalendar1.Visible = False
            Fecha1.Focus()
        End If
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

        MonthCalendar2.Visible = True
        MonthCalendar1.Visible = False
        MonthCalendar2.Focus()
    End Sub

    Private Sub MonthCalendar2_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar2.DateSelected
        Dim FechaActual As Object = MonthCalendar2.SelectionStart.ToShortDateString
        Fecha2.Text = CStr(FechaActual)
        MonthCalendar2.Visible = False
        Fecha2.Focus()
    End Sub
    ''' <summary>
    ''' Only Enter closes this calendar; unlike MonthCalendar1, Escape leaves it open.
    ''' </summary>
    Private Sub MonthCalendar2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MonthCalendar2.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = 13 Then
            MonthCalendar2.Visible = False
            Fecha2.Focus()
        End If
    End Sub

    Private Sub TxtConta1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConta1.TextChanged

    End Sub

    ''' <summary>
    ''' The account key is looked up from the typed number on every validation, but the form reacts
    ''' only while editing (cmdGrabar enabled). An unknown number resets the box, clears the
    ''' description and shows a message; a known number shows its description from PLANCUENTAS.
    ''' </summary>
    Private Sub TxtConta1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtConta1.Validated
        TxtConta1.Tag = funcion.Validar_Tabla("CODPLANCUENTA", "PLANCUENTAS", "NUMPLANCUENTA", TxtConta1.Cuenta, CStr(EmpCodigo))
        If cmdGrabar.Enabled = True Then
            If TxtConta1.Tag = 0 Then
                TxtConta1.Reset = True
                Label6.Text = ""
                Mensaje("Código no existe")
            Else
                TxtConta1.SetText(TxtConta1.Cuenta)
                Label6.Text = funcion.Descripcion_Tabla("DESPLANCUENTA", "PLANCUENTAS", "CODPLANCUENTA", CStr(TxtConta1.Tag), EmpCodigo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keys outside StringCadena are zeroed first, so the asterisk (42) opens the account lookup
    ''' only if StringCadena contains it. The lookup is limited to ASENTABLE = 1 accounts of the
    ''' company, and a pick sets key, number and description together. The asterisk itself is always
    ''' swallowed.
    ''' </summary>
    Private Sub TxtConta1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtConta1.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        If InStr(StringCadena, Chr(KeyAscii)) = 0 Then
            KeyAscii = 0
        End If
        If KeyAscii = 13 Then
            cmdGrabar.Focus()
        End If
        If KeyAscii = 42 Then
            MdBuscador.Buscar_Tabla("PLANCUENTAS", "DESPLANCUENTA", "CODPLANCUENTA", "NUMPLANCUENTA", "Buscar Cuenta", "ASENTABLE = 1 AND CODEMPRESA =", "", "", "", "", "", "", "", "", "", "", "")
            If campo_clave_tablas <> 0 Then
                TxtConta1.Tag = campo_clave_tablas
                TxtConta1.SetText(campo_numero_tablas)
                Label6.Text = campo_descripcion_tablas
            End If
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
End Class
