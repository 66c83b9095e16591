' Stand-in for LaMarvin.Windows.Forms.ColorPicker (a third-party colour-picker control): a small
' box painted in Color; a click opens the colour dialog, and a new colour raises ColorChanged.
' TextDisplayed tells whether the control's Text is drawn over the colour.
Imports System.Drawing
Imports System.Windows.Forms

Namespace LaMarvin.Windows.Forms
    Public Class ColorPicker
        Inherits Control

        Private elegido As Color = SystemColors.Control

        Public Event ColorChanged As EventHandler

        Public Property Color() As Color
            Get
                Return elegido
            End Get
            Set(ByVal value As Color)
                If value = elegido Then Return
                elegido = value
                Invalidate()
                RaiseEvent ColorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property TextDisplayed() As Boolean = True

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using dialogo As New ColorDialog
                dialogo.Color = elegido
                If dialogo.ShowDialog() = DialogResult.OK Then Color = dialogo.Color
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using pincel As New SolidBrush(elegido)
                e.Graphics.FillRectangle(pincel, ClientRectangle)
            End Using
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            If TextDisplayed Then TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor)
            MyBase.OnPaint(e)
        End Sub
    End Class
End Namespace
