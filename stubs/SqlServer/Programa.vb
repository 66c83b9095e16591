' Stand-in for Microsoft SQL Server, which cannot be had here: a small server that listens on
' 127.0.0.1, speaks the part of TDS that System.Data.SqlClient uses, keeps the data in one SQLite
' file (Microsoft.Data.Sqlite) and runs the T-SQL that the project sends, parsed with ScriptDom.
'   dotnet SqlServer.dll <port> <database file> [schema file, default BD/src/schema.sql]
' A new database file gets the schema (batches split on lines holding only GO).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Programa
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("use: SqlServer <port> <database file> [schema file]")
            Return 2
        End If
        Motor.Abrir(args(1), If(args.Length > 2, args(2), IO.Path.Combine("BD", "src", "schema.sql")))
        Dim escucha As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        escucha.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim cliente = escucha.AcceptTcpClient()
            cliente.NoDelay = True
            Dim t As New Thread(AddressOf New Tds(cliente).Atender) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
