Imports System.Data.SqlClient

' Runs a statement against the SQL Server stand-in (the setting BD), values as @P0, @P1 ...
Module Datos
    Function Sql(texto As String, ParamArray valores() As Object) As DataTable
        Using cnn = New BD.ABD().Abrir(), cmd As New SqlCommand(texto, cnn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            Dim t As New DataTable
            t.Load(cmd.ExecuteReader())
            Return t
        End Using
    End Function

    ' Inserts a row: columnas "A, B, C" take the values in order.
    Sub Fila(tabla As String, columnas As String, ParamArray valores() As Object)
        Sql("INSERT INTO " & tabla & " (" & columnas & ") VALUES (" & String.Join(", ", valores.Select(Function(v, i) "@P" & i)) & ")", valores)
    End Sub
End Module
