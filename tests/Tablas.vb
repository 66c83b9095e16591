' Builds a grid as the screens hand it to the libraries: columns named in one text, values as given.
Module Tablas
    Function Tabla(columnas As String, ParamArray filas()() As Object) As DataTable
        Dim t As New DataTable
        For Each c In columnas.Split(","c)
            t.Columns.Add(c.Trim())
        Next
        For Each f In filas
            t.Rows.Add(f)
        Next
        Return t
    End Function

    ' The rows of a query as "a b c" texts, for short assertions.
    Function Filas(t As DataTable) As String()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToArray()
    End Function
End Module
