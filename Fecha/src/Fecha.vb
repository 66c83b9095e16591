Imports System.Globalization
Imports System.Windows.Forms

' The date box of the screens: the user types the date as dd/mm/yyyy.
' FechaDate, FechaCadena and Mensaje read the date from the text as it stands.
Public Class Fecha
    Inherits TextBox

    Private fechaSinTexto As Date

    ' The date in the text; while the text holds no valid date, the value last given here.
    Public Property FechaDate() As Date
        Get
            Dim valor As Date
            If Leer(valor) Then Return valor
            Return fechaSinTexto
        End Get
        Set(ByVal value As Date)
            fechaSinTexto = value
        End Set
    End Property

    ' The date in the text as dd/mm/yyyy, or "" when the text holds no valid date.
    Public ReadOnly Property FechaCadena() As String
        Get
            Dim valor As Date
            If Leer(valor) Then Return valor.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            Return ""
        End Get
    End Property

    ' The message the screens show for the text: "" when it is empty or a valid date.
    Public ReadOnly Property Mensaje() As String
        Get
            Dim valor As Date
            If Text.Trim = "" OrElse Leer(valor) Then Return ""
            Return "La fecha " & Text.Trim & " no es válida, ingrésela como dd/mm/aaaa"
        End Get
    End Property

    ' Day/month/4-digit year; a time after the date (as a bound DATETIME may bring) is ignored.
    Private Function Leer(ByRef valor As Date) As Boolean
        Dim partes() As String = Text.Trim.Split(" "c)
        Return Date.TryParseExact(partes(0), "d/M/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, valor)
    End Function
End Class
