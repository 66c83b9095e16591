Imports System.Windows.Forms

' The account-number box of the screens. Mask gives the shape of an account number: each "#" is
' a digit and each "&" a level break, shown as ".". Cuenta is the number as the chart of accounts
' stores it (NUMPLANCUENTA: the digits only); SetText shows a number in the mask's shape.
Public Class txtConta
    Inherits TextBox

    Private vaciar As Boolean

    Public Property Mask() As String = "##&##&##&##&###"

    ' The account level the screen works with (set by the screen's designer).
    Public Property NivelCuenta() As Long

    ' The digits of the text; setting it shows that number.
    Public Property Cuenta() As String
        Get
            Return Digitos(Text)
        End Get
        Set(ByVal value As String)
            SetText(value)
        End Set
    End Property

    ' True empties the box (the screens set it when the account does not exist).
    Public Property Reset() As Boolean
        Get
            Return vaciar
        End Get
        Set(ByVal value As Boolean)
            vaciar = value
            If value Then Text = ""
        End Set
    End Property

    ' Shows the digits of numero in the mask's shape: "1010101" gives "10.10.10.1".
    Public Sub SetText(ByVal numero As String)
        Dim numeros As String = Digitos(numero)
        Dim texto As String = ""
        Dim i As Integer = 0
        For Each m As Char In Mask
            If i = numeros.Length Then Exit For
            If m = "#"c Then
                texto &= numeros(i)
                i += 1
            Else
                texto &= "."
            End If
        Next
        Text = texto
    End Sub

    Private Shared Function Digitos(ByVal texto As String) As String
        Return New String(texto.Where(Function(c) Char.IsDigit(c)).ToArray())
    End Function
End Class
