' Backs a contract entry form that records a supplier, a currency with two quotations, an amount
' and a set of instalment rows held in dtDetalle. It paints the background as a diagonal gradient
' from two colour pickers, and it restores and saves the window state and those colours in
' ElriVo.xml. Toolbar buttons switch between a browse mode and an edit mode, and Grabar validates
' a contract and then inserts or updates it. _Load runs a fixed setup sequence. The CargarDatos
' flag links saving and cancelling to VerificarDatos, which reloads dtCodigo only while the flag
' is set.
Imports System.Data.SqlClient
Imports Reportes


Partial Public Class ContratoAlquileresOtros
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both pickers share this handler. Refresh repaints the gradient through OnPaintBackground,
    ''' and the colour names are kept in Color1 and Color2 so that _Closing can write them back to
    ''' the settings file.
    ''' </summary>
    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopLeftColor.ColorChanged, _
                                                                                                                     BottomRightColor.ColorChanged
        Me.Refresh()
        ' Color.Name gives a known colour's name, such as Red, or an eight-digit hexadecimal ARGB
        ' string for any other colour, so the text saved later is in one of those two forms.
        Me.Color1 = TopLeftColor.Color.Name.ToString
        Me.Color2 = BottomRightColor.Color.Name.ToString

    End Sub

    ''' <summary>
    ''' Replaces the default background fill with a gradient that runs from the top-left picker
    ''' colour to the bottom-right one across the whole client area. Resize and ColorChanged call
    ''' Refresh so that it is redrawn.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        Dim fondo As Brush
        ' A zero-width or zero-height client rectangle, such as a minimised form has, makes the
        ' LinearGradientBrush constructor throw. The empty Catch then leaves the background
        ' unpainted instead of failing the paint.
        Try


            fondo = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, TopLeftColor.Color, BottomRightColor.Color, Drawing2D.LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(fondo, Me.ClientRectangle)
        Catch
        Finally
            ' Disposing in Finally releases the GDI+ brush on every paint, including when the fill
            ' fails.
            If Not fondo Is Nothing Then
                fondo.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' MakeStyleDetalle runs again for the new size, and the repaint stretches the gradient to the
    ''' new client area.
    ''' </summary>
    Private Sub _Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        MakeStyleDetalle()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reads ElriVo.xml beside the executing assembly. Under configuration/Usuario, each add
    ''' element whose key is the form name ("1" means maximised), or the form name plus "Color1" or
    ''' "Color2", is applied. Load errors are not caught here and propagate to _Load.
    ''' </summary>
    Private Sub Configuraciones()

        Dim configurationAppSettings As Reflection.Assembly
        Dim archivo As System.IO.FileInfo
        Dim nodo As Xml.XmlNode
        Dim prueba As String


        configurationAppSettings = System.Reflection.Assembly.GetExecutingAssembly
        prueba = configurationAppSettings.Location
        prueba = IO.Path.GetDirectoryName(prueba)

        archivo = New IO.FileInfo(prueba & "\ElriVo.xml")
        Dim arch As New Xml.XmlDocument
        ' With no resolver, the parser does not fetch external DTDs or entities that the file
        ' might reference.
        arch.XmlResolver = Nothing

        arch.Load(archivo.FullName)

        ' Keys are compared case-sensitively with the form's Name, so entries belonging to other
        ' forms in the same Usuario section are skipped.
        For Each nodo In arch("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' Any value other than "1", including "0", gives the normal window state.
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
    ''' Mirrors Configuraciones. It reloads ElriVo.xml, overwrites only the add entries already
    ''' keyed for this form, and saves the whole file, so entries for other forms are kept. Keys
    ''' missing from the file are not created. Errors while loading or saving are not caught here.
    ''' </summary>
    Private Sub _Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim configurationAppSettings As Reflection.Assembly
        Dim archivo As System.IO.FileInfo
        Dim nodo As Xml.XmlNode
        Dim prueba As String


        configurationAppSettings = System.Reflection.Assembly.GetExecutingAssembly
        prueba = configurationAppSettings.Location
        prueba = IO.Path.GetDirectoryName(prueba)

        archivo = New IO.FileInfo(prueba & "\ElriVo.xml")
        Dim arch As New Xml.XmlDocument
        arch.XmlResolver = Nothing

        arch.Load(archivo.FullName)


        For Each nodo In arch("configuration")("Usuario")
            If nodo.Name = "add" Then
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString Then
                    ' A minimised form is not maximised, so it is stored as "0".
                    If Me.WindowState = FormWindowState.Maximized Then
                        nodo.Attributes.GetNamedItem("value").Value = "1"
                    Else
                        nodo.Attributes.GetNamedItem("value").Value = "0"
                    End If
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color1" Then
                    ' Color1 and Color2 hold Color.Name from ColorChanged, which ColorDesdeNombre
                    ' turns back into the colour in Configuraciones.
                    nodo.Attributes.GetNamedItem("value").Value = Me.Color1
                End If
                If nodo.Attributes.GetNamedItem("key").Value = Me.Name.ToString & "Color2" Then
                    nodo.Attributes.GetNamedItem("value").Value = Me.Color2
                End If
            End If
        Next

        arch.Save(archivo.FullName)

    End Sub

    ''' <summary>
    ''' Texto attaches this handler to the form's KeyPress. Asc returns the character code, so
    ''' Escape arrives as 27, which equals Keys.Escape. Closing the form then runs _Closing.
    ''' </summary>
    Private Sub Salir(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim Key As Short = Asc(e.KeyChar)

        If Key = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Browse mode. New, delete, search, navigation, instalment editing and printing are enabled,
    ''' while Grabar and Cancelar stay off until an edit starts. DeshabilitarBotones sets each of
    ''' these eleven buttons to the opposite state.
    ''' </summary>
    Private Sub HabilitarBotones()
        Me.cmdNuevo.Enabled = True
        Me.cmdGrabar.Enabled = False
        cmdCancelar.Enabled = False
        cmdEliminar.Enabled = True
        cmdBuscar.Enabled = True
        cmdPrimero.Enabled = True
        cmdAnterior.Enabled = True
        cmdSiguiente.Enabled = True
        cmdUltimo.Enabled = True
        cmdmodificarCuotas.Enabled = True
        cmdimprimir.Enabled = True
    End Sub

    ''' <summary>
    ''' Edit mode, entered from Nuevo. Only Grabar and Cancelar stay available, so navigation cannot
    ''' move away from an unsaved record.
    ''' </summary>
    Private Sub DeshabilitarBotones()
        Me.cmdNuevo.Enabled = False
        Me.cmdGrabar.Enabled = True
        cmdCancelar.Enabled = True
        cmdEliminar.Enabled = False
        cmdBuscar.Enabled = False
        cmdPrimero.Enabled = False
        cmdAnterior.Enabled = False
        cmdSiguiente.Enabled = False
        cmdUltimo.Enabled = False
        cmdimprimir.Enabled = False
        cmdmodificarCuotas.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs only while CargarDatos is True. It fetches dtCodigo again for the current company and
    ''' rebinds controls through AsignarDataBinds. It then clears the flag, so further calls do
    ''' nothing until the next save or cancel sets it again.
    ''' </summary>
    Private Sub VerificarDatos()

        If CargarDatos = True Then
            dtCodigo.Rows.Clear()
            dtCodigo = SentPrestamo.DsRecorrerCodigo(Principal.EmpCodigo)
            AsignarDataBinds()
            CargarDatos = False
        End If

    End Sub

    ''' <summary>
    ''' Resets the form to a blank contract. A Tag of 0 means no supplier, currency or other lookup
    ''' has been chosen. The instalment count starts at 1, the period at 30 days and TxtMoneda3 at
    ''' 0. The instalment table and its grid style are emptied, Panel1 is hidden and Panel2 is
    ''' shown.
    ''' </summary>
    Private Sub Limpiar()

        TextBox1.Tag = 0
        TextBox1.Text = ""
        TextBox2.Tag = 0
        TextBox2.Text = 1
        TextBox3.Tag = 0
        TextBox3.Text = ""
        TextBox7.Tag = 0
        TextBox7.Text = ""
        TextBox5.Text = ""
        TextBox5.Tag = 0
        TxtMoneda1.Text = ""
        TxtMoneda2.Text = ""
        TxtMoneda3.Text = 0
        TxtMoneda4.Text = 30
        TxtMoneda5.Text = ""
        TxtMoneda6.Text = ""
        TxtMoneda7.Text = ""
        TxtMoneda13.Text = ""
        TxtMoneda15.Text = ""
        Fecha1.ResetText()
        Fecha2.ResetText()
        Fecha3.ResetText()
        Panel1.Visible = False
        Panel2.Visible = True
        TxtMoneda13.Visible = True
        TxtMoneda15.Visible = True
        Fecha3.Visible = True
        Label12.Visible = True
        Label7.Text = ""
        Label11.Text = ""
        Label19.Text = ""
        dtDetalle.Rows.Clear()
        dgDetalle.TableStyles.Clear()
        dgDetalle.DataSource = Nothing


        Panel2.Visible = True
        TxtMoneda13.Visible = True
        TxtMoneda15.Visible = True
        Fecha3.Visible = True
        Label12.Visible = True

        ' The deselect calls can throw when a grid has no valid current row. The exception is
        ' ignored so that clearing still completes.
        Try
            dgDetalle.UnSelect(dgDetalle.CurrentRowIndex)
            dgformas.UnSelect(dgformas.CurrentRowIndex)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Creates the empty CODIGO and DESCRIPCION tables and sets Spanish captions and tooltips. It
    ''' also chooses the decimal places for the two quotation fields and hooks up Escape handling.
    ''' VerificarDatos clears dtCodigo's rows, so that table must be created here first.
    ''' </summary>
    Private Sub Texto()

        dtCodigo = New DataTable("CODIGO")
        dtDescripcion = New DataTable("DESCRIPCION")

        Label1.Text = "Contrato Nº"
        Label5.Text = "Fecha Contrato"
        Label6.Text = "Tipo Fujo de Datos"
        Label9.Text = "Proveedor*"
        Label8.Text = "Moneda"
        Label18.Text = "Cotización1"
        Label10.Text = "Cotización2"
        Label16.Text = "% Interés"
        Label15.Text = "Total mas interes"
        Label17.Text = "Primer Vencimiento"
        Label4.Text = "Periodo de Pago"
        Label2.Text = "Cantidad Cuotas"
        Label14.Text = " días"
        Label20.Text = "Monto"
        cmdGrabar.Text = "&Grabar"


        ' TxtMoneda5 and TxtMoneda7 receive the two quotations in MonedaCotizacion. They get
        ' CANDECIMALESIMPORTE places only when the company allows decimals; otherwise they take
        ' whole numbers.
        If funcion.DecimalPrincipal(Principal.EmpCodigo) = True Then
            TxtMoneda5.TxtMonedaDecimales = CANDECIMALESIMPORTE
            TxtMoneda7.TxtMonedaDecimales = CANDECIMALESIMPORTE
        Else
            TxtMoneda5.TxtMonedaDecimales = 0
            TxtMoneda7.TxtMonedaDecimales = 0
        End If

        Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        TextBox1.ForeColor = System.Drawing.Color.IndianRed

        Tool1.SetToolTip(Me.cmdNuevo, "Crea un registro nuevo")
        Tool1.SetToolTip(Me.cmdGrabar, "Graba los datos introducidos")
        Tool1.SetToolTip(Me.cmdCancelar, "Cancela la acción actual")
        Tool1.SetToolTip(Me.cmdEliminar, "Elimina un registro")
        Tool1.SetToolTip(Me.cmdPrimero, "Se ubica en el primer registro")
        Tool1.SetToolTip(Me.cmdAnterior, "Se ubica en el registro anterior al actual")
        Tool1.SetToolTip(Me.cmdSiguiente, "Se ubica en el siguiente registro al actual")
        Tool1.SetToolTip(Me.cmdUltimo, "Se ubica en el último registro")
        Tool1.SetToolTip(Me.cmdBuscar, "Busca registros")
        Tool1.SetToolTip(Label4, "El periodo se fecha en que se generaran las cuotas. En dias")

        ' The handler is added on each call, so running Texto twice would attach Salir a second
        ' time.
        AddHandler Me.KeyPress, AddressOf Salir

    End Sub


    ''' <summary>
    ''' Applies two rules. The quotation fields follow the company setting, while the amount fields
    ''' follow the DECIMALES value of the currency in TextBox7.Tag. For example, a currency whose
    ''' DECIMALES is "0" gives whole-number amounts even when the company allows decimals, and
    ''' TxtMoneda3 keeps CANDECIMALESIMPORTE places in every case.
    ''' </summary>
    Public Sub DecimalMoneda()
        If funcion.DecimalPrincipal(Principal.EmpCodigo) = False Then
            TxtMoneda5.TxtMonedaDecimales = 0
            TxtMoneda7.TxtMonedaDecimales = 0

        Else
            TxtMoneda5.TxtMonedaDecimales = CANDECIMALESIMPORTE
            TxtMoneda7.TxtMonedaDecimales = CANDECIMALESIMPORTE

        End If
        ' Only the exact string "0" counts as no decimals; any other result gives
        ' CANDECIMALESIMPORTE.
        If funcion.Descripcion_Tabla("DECIMALES", "MONEDA", "CODMONEDA", TextBox7.Tag, Principal.EmpCodigo) = "0" Then
            canDecimales = 0
        Else
            canDecimales = CANDECIMALESIMPORTE
        End If
        TxtMoneda3.TxtMonedaDecimales = CANDECIMALESIMPORTE
        TxtMoneda1.TxtMonedaDecimales = canDecimales
        TxtMoneda2.TxtMonedaDecimales = canDecimales
        TxtMoneda4.TxtMonedaDecimales = canDecimales
        TxtMoneda6.TxtMonedaDecimales = canDecimales
        TxtMoneda8.TxtMonedaDecimales = canDecimales
        TxtMoneda15.TxtMonedaDecimales = canDecimales


    End Sub
    ''' <summary>
    ''' Payment-side counterpart keyed on TextBox50.Tag. It sets TxtMoneda10 and TxtMoneda11 from
    ''' the company setting and writes the payment currency's decimal count into the shared
    ''' canDecimales field, replacing whatever DecimalMoneda left there.
    ''' </summary>
    Public Sub DecimalMonedaPago()
        If funcion.DecimalPrincipal(Principal.EmpCodigo) = False Then
            TxtMoneda11.TxtMonedaDecimales = 0
            TxtMoneda10.TxtMonedaDecimales = 0
        Else
            TxtMoneda11.TxtMonedaDecimales = CANDECIMALESIMPORTE
            TxtMoneda10.TxtMonedaDecimales = CANDECIMALESIMPORTE
        End If

        If funcion.Descripcion_Tabla("DECIMALES", "MONEDA", "CODMONEDA", TextBox50.Tag, Principal.EmpCodigo) = "0" Then
            canDecimales = 0
        Else
            canDecimales = CANDECIMALESIMPORTE
        End If

    End Sub

    ''' <summary>
    ''' Order matters. The detail table is built before Limpiar clears it, and Configuraciones
    ''' applies the saved window state and colours after the captions are set. HabilitarBotones puts
    ''' the form in browse mode before VerificarDatos loads the code list, which happens only if
    ''' CargarDatos is already set.
    ''' </summary>
    Private Sub _Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MakeTableDetalle()
        AsignarEventos(Me)
        Texto()
        Limpiar()
        limpiarpago()
        Configuraciones()
        HabilitarBotones()
        VerificarDatos()
    End Sub

    Private Sub cmdNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuevo.Click
        Nuevo()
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
    ''' Starts a new contract. It switches to edit mode, clears the fields and proposes the
    ''' company's highest NUMCONTRATO plus one; for example, a highest value of 41 shows 42. The
    ''' date is set to today before MonedaPredeterminada runs, because the quotation lookup reads
    ''' Fecha1.
    ''' </summary>
    Private Sub Nuevo()
        DeshabilitarBotones()
        Limpiar()
        TextBox1.Text = funcion.Maximo("NUMCONTRATO", "CONTRATOS WHERE CODEMPRESA = " & Principal.EmpCodigo & "") + 1
        Fecha1.Text = Now.ToShortDateString()
        MonedaPredeterminada()
        TextBox2.Text = 1
        TextBox3.Focus()

    End Sub

    ''' <summary>
    ''' Takes the first row returned by funcion.Predeterminado for MONEDA with PRIORIDAD as the
    ''' default currency. TextBox7 shows its number and keeps its code in Tag, which DecimalMoneda
    ''' and MonedaCotizacion read afterwards.
    ''' </summary>
    Private Sub MonedaPredeterminada()
        Try
            Dim dt As New DataTable

            dt = funcion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", Principal.EmpCodigo, "PRIORIDAD").Tables("Table")
            If dt.Rows.Count <> 0 Then
                TextBox7.Tag = dt.Rows(0)("CODMONEDA")
                TextBox7.Text = dt.Rows(0)("NUMMONEDA")
                Label11.Text = dt.Rows(0)("DESMONEDA")
                DecimalMoneda()
                MonedaCotizacion()
            Else
                Dim x As WinPopup.WinPopup

                Mensaje("No existe una moneda predeterminada", x)

            End If

        Catch ex As Exception

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Performs the same default-currency lookup as MonedaPredeterminada but fills the payment
    ''' fields TextBox50 and TextBox25, then runs DecimalMonedaPago and MonedaFormaPago.
    ''' </summary>
    Private Sub MonedaPago()
        Try
            Dim dt As New DataTable

            dt = funcion.Predeterminado("CODMONEDA", "NUMMONEDA", "DESMONEDA", "MONEDA", Principal.EmpCodigo, "PRIORIDAD").Tables("Table")
            If dt.Rows.Count <> 0 Then
                TextBox50.Tag = dt.Rows(0)("CODMONEDA")
                TextBox50.Text = dt.Rows(0)("NUMMONEDA")
                TextBox25.Text = dt.Rows(0)("DESMONEDA")
                DecimalMonedaPago()
                MonedaFormaPago()
            Else
                Dim x As WinPopup.WinPopup

                Mensaje("No existe una moneda predeterminada", x)

            End If

        Catch ex As Exception

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Loads the selling quotations of the currency in TextBox7.Tag for the contract date into
    ''' TxtMoneda5 and TxtMoneda7. When no row exists for that date, both fields keep their previous
    ''' values and the message names the date.
    ''' </summary>
    Private Sub MonedaCotizacion()

        Dim dt As New DataTable

        Try
            dt = funcion.Moneda_Cotizacion(Principal.EmpCodigo, TextBox7.Tag, Fecha1.FechaCadena).Tables("Table")

            If dt.Rows.Count <> 0 Then

                TxtMoneda5.TextoSQL(CDec(dt.Rows(0)("COTIZACION1VENTA")))
                TxtMoneda7.TextoSQL(CDec(dt.Rows(0)("COTIZACION2VENTA")))

            Else
                Dim x As WinPopup.WinPopup

                Mensaje("No existe una cotización cargada para la fecha " & Fecha1.Text & "", x)

            End If

        Catch ex As Exception
            Dim x As WinPopup.WinPopup

            Mensaje("No se pudo obtener la cotización para la fecha " & Fecha1.Text & ": " & ex.Message, x)

        Finally
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the required fields in a fixed order, stops at the first failure and focuses the
    ''' control at fault. It then requires the instalment total to equal the amount. The cmdGrabar
    ''' caption selects the action: "&amp;Grabar" inserts and "&amp;Grabar Mod." updates.
    ''' </summary>
    Private Sub Grabar()

        Dim total As Decimal
        Dim x As WinPopup.WinPopup

        If Fecha1.FechaCadena = "" Then
            Mensaje("Ingrese la Fecha del Contrato", x)
            Fecha1.Focus()
        ElseIf TextBox3.Text = "" Then
            Mensaje("Ingrese el Proveedor a conceder el Contrato", x)
            TextBox3.Focus()
        ElseIf TxtMoneda1.Text.Trim = "" Then
            Mensaje("Ingrese el Importe del Contrato", x)
            TxtMoneda1.Focus()
        ElseIf Fecha2.FechaCadena = "" Then
            Mensaje("Ingrese el Primer Vencimiento", x)
            Fecha2.Focus()
        ElseIf TxtMoneda4.Text.Trim = "" Then
            Mensaje("Ingresa el Periodo", x)
            TxtMoneda4.Focus()
        ElseIf Not IsNumeric(TextBox2.Text) OrElse dtDetalle.Rows.Count <> Val(TextBox2.Text) Then
            Mensaje("La cantidad de cuotas debe ser igual a las Generadas. Verifique", x)
            TextBox2.Focus()

        ElseIf TextBox5.Text = "" Then
            Mensaje("Este campo no puede estar vacio. Verifique", x)
            TextBox5.Focus()

        Else
            Dim f As Integer
            ' Sums the CUOTA column and compares the result exactly with TxtMoneda2's base value,
            ' with no rounding tolerance. For example, instalments of 100, 100 and 100.01 total
            ' 300.01, so an amount of 300 is rejected.
            For f = 0 To dtDetalle.Rows.Count - 1
                total = total + dtDetalle.Rows(f).Item("CUOTA")
            Next
            If (total <> TxtMoneda2.TxtMonedaBase) Then
                Mensaje("La suma de las cuotas es diferente al importe ingresado. Verifique", x)
                TxtMoneda1.Focus()
            Else
                If Me.cmdGrabar.Text = "&Grabar" Then
                    ' Insertar's return value replaces TextBox1.Tag. A result that is zero,
                    ' negative or not numeric counts as failure and exits while the form is still
                    ' in edit mode.
                    TextBox1.Tag = SentPrestamo.Insertar(Fecha1.FechaCadena _
                                                          , CLng(TextBox3.Tag) _
                                                          , CLng(Val(TextBox1.Tag)) _
                                                          , CLng(Val(TextBox7.Tag)) _
                                                          , TxtMoneda5.TxtMonedaBase _
                                                          , TxtMoneda7.TxtMonedaBase _
                                                          , TextBox2.Text _
                                                          , TxtMoneda1.TxtMonedaBase _
                                                          , CDec(TxtMoneda3.TxtMonedaBase) _
                                                          , CDec(TxtMoneda6.TxtMonedaBase) _
                                                          , TxtMoneda2.TxtMonedaBase _
                                                          , Fecha2.FechaCadena _
                                                          , SucCodigo _
                                                          , CLng(TextBox5.Tag) _
                                                          , dtDetalle _
                                                          , UsuCodigo _
                                                          , Principal.EmpCodigo)

                    If Not Val(TextBox1.Tag) > 0 Then
                        Mensaje("El registro no se ha guardado", x)
                        Exit Sub
                    Else
                        Mensaje("Registro guardado correctamente", x)
                    End If

                ElseIf Me.cmdGrabar.Text = "&Grabar Mod." Then
                    ' Modificar likewise returns into TextBox1.Tag, and the same positive-value
                    ' test decides success.
                    TextBox1.Tag = SentPrestamo.Modificar(CLng(Val(TextBox1.Tag)) _
                                                          , TextBox1.Text.Trim _
                                                          , Fecha1.FechaCadena _
                                                          , CLng(TextBox3.Tag) _
                                                          , CLng(Val(TextBox1.Tag)) _
                                                          , CLng(Val(TextBox7.Tag)) _
                                                          , TxtMoneda5.TxtMonedaBase _
                                                          , TxtMoneda7.TxtMonedaBase _
                                                          , TextBox2.Text _
                                                          , TxtMoneda1.TxtMonedaBase _
                                                          , CDec(TxtMoneda3.TxtMonedaBase) _
                                                          , CDec(TxtMoneda6.TxtMonedaBase) _
                                                          , TxtMoneda2.TxtMonedaBase _
                                                          , Fecha2.FechaCadena _
                                                          , SucCodigo _
                                                          , CLng(TextBox5.Tag) _
                                                          , dtDetalle _
                                                          , UsuCodigo _
                                                          , Principal.EmpCodigo)
                    If Not Val(TextBox1.Tag) > 0 Then
                        Mensaje("El registro no se ha Modificado", x)
                        Exit Sub
                    Else
                        Mensaje("Registro Modificado correctamente", x)
                    End If
                End If
                ' The form returns to browse mode only after a successful save. Setting
                ' CargarDatos makes the next VerificarDatos call reload dtCodigo.
                HabilitarBotones()
                Panel2.Visible = True
                TxtMoneda13.Visible = True
                TxtMoneda15.Visible = True
                Fecha3.Visible = True
                Label12.Visible = True
                Me.cmdNuevo.Focus()
                CargarDatos = True
                ' Resetting the caption makes the next save an insert again.
                If Me.cmdGrabar.Text = "&Grabar Mod." Then Me.cmdGrabar.Text = "&Grabar"


            End If

        End If

    End Sub

    ''' <summary>
    ''' Leaves edit mode and makes the currency and quotation fields editable again. Cancelling a
    ''' modification resets only the caption and keeps the current field contents. Cancelling a new
    ''' record clears the form, and VerificarDatos then reloads dtCodigo because CargarDatos has
    ''' just been set.
    ''' </summary>
    Private Sub Cancelar()

        TextBox7.ReadOnly = False
        TxtMoneda5.ReadOnly = False
        TxtMoneda7.ReadOnly = False

        HabilitarBotones()
        Me.cmdNuevo.Focus()
        CargarDatos = True

        If Me.cmdGrabar.Text = "&Grabar Mod." Then
            Me.cmdGrabar.Text = "&Grabar"
        Else
            Limpiar()
            VerificarDatos()

        End If

    End Sub

End Class
