Imports System.Drawing
Imports System.Windows.Forms

' The message pop-up the screens hold (and Principal.Mensaje takes): a title and a message.
' Setting WinPopupAutoShow to True shows it, when there is a message; with WinPopupAutoHide it
' hides itself again after a while, first fading out to its container's colour when
' WinPopupGosth is set, one step every WinPopupGosthSpeed milliseconds.
Public Class WinPopup
    Inherits UserControl

    ''' <summary>
    ''' At the default 25 ms a tick, 200 ticks hide the pop-up after 5 s; when there is a fade, it
    ''' takes the second half.
    ''' </summary>
    Private Const Pasos As Integer = 200
    Private ReadOnly titulo As New Label
    Private ReadOnly mensaje As New Label
    Private WithEvents reloj As New Timer
    Private paso As Integer
    Private mostrado As Boolean
    Private colorFondo As Color

    Public Sub New()
        titulo.Dock = DockStyle.Top
        titulo.Font = New Font(Font, FontStyle.Bold)
        titulo.Height = 20
        mensaje.Dock = DockStyle.Fill
        mensaje.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(mensaje)
        Controls.Add(titulo)
        BorderStyle = BorderStyle.FixedSingle
    End Sub

    Public Property WinPopupTitulo() As String
        Get
            Return titulo.Text
        End Get
        Set(ByVal value As String)
            titulo.Text = value
        End Set
    End Property

    Public Property WinPopupMensaje() As String
        Get
            Return mensaje.Text
        End Get
        Set(ByVal value As String)
            mensaje.Text = value
        End Set
    End Property

    Public Property WinPopupAutoHide() As Boolean

    Public Property WinPopupGosth() As Boolean

    Public Property WinPopupGosthSpeed() As Integer = 25

    Public Property WinPopupAutoShow() As Boolean
        Get
            Return mostrado
        End Get
        Set(ByVal value As Boolean)
            reloj.Stop()
            ' Puts back the colour saved at the last show, so a fade cut short is not saved as the
            ' next base colour.
            If colorFondo <> Color.Empty Then BackColor = colorFondo
            ' With no message the pop-up stays hidden and this property reads False.
            mostrado = value AndAlso WinPopupMensaje <> ""
            Visible = mostrado
            If Not mostrado Then Return
            colorFondo = BackColor
            BringToFront()
            paso = 0
            ' Timer.Interval rejects values below 1, so a zero or negative speed becomes 1 ms.
            reloj.Interval = Math.Max(WinPopupGosthSpeed, 1)
            If WinPopupAutoHide Then reloj.Start()
        End Set
    End Property

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        paso += 1
        If paso >= Pasos Then
            reloj.Stop()
            mostrado = False
            Visible = False
            BackColor = colorFondo
        ElseIf WinPopupGosth AndAlso Parent IsNot Nothing AndAlso paso > Pasos \ 2 Then
            ' f runs from 0.01 at tick 101 to 0.99 at tick 199; at tick 150 a channel going from
            ' 240 to 40 shows 140.
            Dim f As Double = (paso - Pasos \ 2) / (Pasos \ 2)
            Dim hasta As Color = Parent.BackColor
            ' CInt on the target makes each difference signed, since the channels are Byte; alpha
            ' is not passed, so the colour stays opaque.
            BackColor = Color.FromArgb(CInt(colorFondo.R + (CInt(hasta.R) - colorFondo.R) * f), CInt(colorFondo.G + (CInt(hasta.G) - colorFondo.G) * f), CInt(colorFondo.B + (CInt(hasta.B) - colorFondo.B) * f))
        End If
    End Sub
End Class
