Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms

' The amount box of the screens. It shows the amount in the program's culture (es-PY:
' thousands ".", decimals ","), rounded to TxtMonedaDecimales; TxtMonedaBase is the same amount
' as plain text (no thousands separators) that the screens pass on or read with CDec.
Public Class TxtMoneda
    Inherits TextBox

    Public Sub New(ByVal container As IContainer)
        container.Add(Me)
    End Sub

    ' Decimals shown, and kept by TextoSQL.
    Public Property TxtMonedaDecimales() As Integer

    ' The amount in the text, e.g. "1500,75" for "1.500,75"; "0" when the text holds no amount.
    ' Setting it shows that amount.
    Public Property TxtMonedaBase() As String
        Get
            Dim importe As Decimal
            If Not Leer(Text, importe) Then Return "0"
            Return importe.ToString(CultureInfo.CurrentCulture)
        End Get
        Set(ByVal value As String)
            TextoSQL(value)
        End Set
    End Property

    ' Shows a value (a number, or text as SQL, a binding or the user gave it) rounded to
    ' TxtMonedaDecimales with thousands separators; anything that is not a number empties the box.
    Public Sub TextoSQL(ByVal valor As Object)
        Dim importe As Decimal
        If Leer(Convert.ToString(valor, CultureInfo.CurrentCulture), importe) Then
            Text = Math.Round(importe, TxtMonedaDecimales, MidpointRounding.AwayFromZero).ToString("N" & TxtMonedaDecimales, CultureInfo.CurrentCulture)
        Else
            Text = ""
        End If
    End Sub

    ' What the user typed is shown in the amount format once the box is left.
    Protected Overrides Sub OnValidated(ByVal e As EventArgs)
        If Text.Trim <> "" Then TextoSQL(Text)
        MyBase.OnValidated(e)
    End Sub

    ' Under Mono a Binding on Text, even one the screens have cleared, stays on Validating and
    ' reads the text back without thousands separators: "7.300" fails and cancels. An amount this
    ' box reads lets the focus go.
    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        MyBase.OnValidating(e)
        If Leer(Text, New Decimal) Then e.Cancel = False
    End Sub

    Private Shared Function Leer(ByVal texto As String, ByRef importe As Decimal) As Boolean
        Return Decimal.TryParse(texto, NumberStyles.Number Or NumberStyles.AllowExponent, CultureInfo.CurrentCulture, importe)
    End Function
End Class
