Imports System.Configuration
Imports System.Data.SqlClient

' The connection to the company's database. The connection string is the setting "BD" in the
' running program's .config (connectionStrings), never written in code.
Public Class ABD
    Public Shared ReadOnly Property Cadena() As String
        Get
            Return ConfigurationManager.ConnectionStrings("BD").ConnectionString
        End Get
    End Property

    ' Opens the caller's connection; one that is already open stays as it is.
    Public Sub Abrir(ByVal cnn As SqlConnection)
        If cnn.State = ConnectionState.Open Then Return
        cnn.ConnectionString = Cadena
        cnn.Open()
    End Sub

    ' Returns a new connection, already open.
    Public Function Abrir() As SqlConnection
        Dim cnn As New SqlConnection(Cadena)
        cnn.Open()
        Return cnn
    End Function

    ' Closes the connection; one that was never opened (or is Nothing) is left alone.
    Public Sub Cerrar(ByVal cnn As SqlConnection)
        If cnn IsNot Nothing AndAlso cnn.State <> ConnectionState.Closed Then cnn.Close()
    End Sub
End Class
