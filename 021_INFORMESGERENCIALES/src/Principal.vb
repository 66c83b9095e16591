Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' The session's state that the screens read and the helpers they share. The values come from
''' the add entries under configuration/Usuario of ElriVo.xml, the settings file beside the
''' program, when the module is first used.
''' </summary>
Public Module Principal
    Public EmpCodigo As Long
    Public EmpDescripcion As String
    Public SucCodigo As Long
    Public SucDescripcion As String
    Public UsuCodigo As Long
    Public UsuNivel As Integer
    ''' <summary>
    ''' Font sizes: 1 for text boxes, radio and check boxes, 2 for labels and frames, 3 for buttons.
    ''' </summary>
    Public TAMANO1, TAMANO2, TAMANO3, TAMANO4 As Single
    ''' <summary>
    ''' Colours as ARGB numbers, split by Funcion.ColorRed, ColorGreen and ColorBlue.
    ''' </summary>
    Public CONCOLOR1, CONCOLOR2, CONCOLOR3, CONCOLOR4 As Integer
    Public CANDECIMALESCANTIDAD As Integer
    Public CANDECIMALESIMPORTE As Integer
    ''' <summary>
    ''' The products of the production settings (PRODUCCIONCONFIG), set by ConfiguracionProduccion.
    ''' </summary>
    Public CODPOLLITO, CODPOLLO, CODSUBPRODUCTO As Long
    ''' <summary>
    ''' The keys the code and amount boxes accept: letters, digits, separators, '*' for the lookup,
    ''' Backspace and Enter.
    ''' </summary>
    Public StringCadena As String = "ABCDEFGHIJKLMNÑOPQRSTUVWXYZabcdefghijklmnñopqrstuvwxyzÁÉÍÓÚáéíóú0123456789 .,-/*" & Chr(8) & Chr(13)

    Public funcion As New Funcion.Funcion
    Public informe As New SentInformes.Informes
    Public reporte As CrystalDecisions.CrystalReports.Engine.ReportClass
    Public Ver As VerInformes

    Sub New()
        Dim archivo As String = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "ElriVo.xml")
        Dim valores As New Collections.Generic.Dictionary(Of String, String)
        Dim documento As New XmlDocument
        documento.Load(archivo)
        For Each nodo As XmlNode In documento("configuration")("Usuario")
            If nodo.Name = "add" Then valores(nodo.Attributes("key").Value) = nodo.Attributes("value").Value
        Next
        EmpCodigo = valores("EmpCodigo")
        EmpDescripcion = valores("EmpDescripcion")
        SucCodigo = valores("SucCodigo")
        SucDescripcion = valores("SucDescripcion")
        UsuCodigo = valores("UsuCodigo")
        UsuNivel = valores("UsuNivel")
        TAMANO1 = Val(valores("TAMANO1"))
        TAMANO2 = Val(valores("TAMANO2"))
        TAMANO3 = Val(valores("TAMANO3"))
        TAMANO4 = Val(valores("TAMANO4"))
        CONCOLOR1 = valores("CONCOLOR1")
        CONCOLOR2 = valores("CONCOLOR2")
        CONCOLOR3 = valores("CONCOLOR3")
        CONCOLOR4 = valores("CONCOLOR4")
        CANDECIMALESCANTIDAD = valores("CANDECIMALESCANTIDAD")
        CANDECIMALESIMPORTE = valores("CANDECIMALESIMPORTE")
    End Sub

    ''' <summary>
    ''' Shows texto in popup, or in the main window's popup when none is given. An empty text is
    ''' a check that passed and shows nothing.
    ''' </summary>
    Public Sub Mensaje(ByVal texto As String, Optional ByVal popup As WinPopup.WinPopup = Nothing)
        If texto = "" Then Exit Sub
        If popup Is Nothing Then popup = CType(Application.OpenForms("Madre"), Madre).WinPopup1
        popup.WinPopupTitulo = "ElriVo"
        popup.WinPopupMensaje = texto
        popup.WinPopupAutoHide = True
        popup.WinPopupGosthSpeed = 25
        popup.WinPopupAutoShow = True
        popup.WinPopupGosth = True
    End Sub

    ''' <summary>
    ''' Gives the direct children of elControl the session's fonts and colours, by type name, as
    ''' the screens' own AsignarEventos do.
    ''' </summary>
    Public Sub AsignarEventos(ByVal elControl As Control)
        Dim tamano1 As Single = Principal.TAMANO1 + 0.25
        Dim tamano2 As Single = Principal.TAMANO2 + 0.25
        Dim tamano3 As Single = Principal.TAMANO3 + 0.25
        For Each c As Control In elControl.Controls
            Select Case c.GetType.Name
                Case "TextBox", "RadioButton", "TxtConta", "ComboBox"
                    c.Font = New Font("Microsoft Sans Serif", tamano1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    c.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR1), funcion.ColorGreen(CONCOLOR1), funcion.ColorBlue(CONCOLOR1))
                Case "Label", "GroupBox"
                    c.Font = New Font("Microsoft Sans Serif", tamano2, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    c.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR2), funcion.ColorGreen(CONCOLOR2), funcion.ColorBlue(CONCOLOR2))
                Case "CheckBox"
                    c.Font = New Font("Microsoft Sans Serif", tamano1, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    c.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR4), funcion.ColorGreen(CONCOLOR4), funcion.ColorBlue(CONCOLOR4))
                Case "Button"
                    c.Font = New Font("Microsoft Sans Serif", tamano3, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    c.ForeColor = Color.FromArgb(funcion.ColorRed(CONCOLOR3), funcion.ColorGreen(CONCOLOR3), funcion.ColorBlue(CONCOLOR3))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads the company's production settings: the chick, chicken and by-product codes. Without a
    ''' row they stay 0.
    ''' </summary>
    Public Sub ConfiguracionProduccion()
        Dim abd As New BD.ABD
        Dim cnn As SqlConnection = abd.Abrir()
        Try
            Dim cmd As New SqlCommand("SELECT CODPOLLITO, CODPOLLO, CODSUBPRODUCTO FROM PRODUCCIONCONFIG WHERE CODEMPRESA = @CODEMPRESA ORDER BY CODCONFIGURACION", cnn)
            cmd.Parameters.AddWithValue("@CODEMPRESA", EmpCodigo)
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            While dr.Read
                CODPOLLITO = dr("CODPOLLITO")
                CODPOLLO = dr("CODPOLLO")
                CODSUBPRODUCTO = dr("CODSUBPRODUCTO")
            End While
            dr.Close()
        Finally
            abd.Cerrar(cnn)
        End Try
    End Sub

    ''' <summary>
    ''' A colour saved by its Color.Name: a known colour by that name, a custom one by the
    ''' hexadecimal ARGB value that Color.Name gives it.
    ''' </summary>
    Public Function ColorDesdeNombre(ByVal nombre As String) As Color
        Dim argb As Integer
        If Not Color.FromName(nombre).IsKnownColor AndAlso Integer.TryParse(nombre, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, argb) Then
            Return Color.FromArgb(argb)
        End If
        Return Color.FromName(nombre)
    End Function
End Module
