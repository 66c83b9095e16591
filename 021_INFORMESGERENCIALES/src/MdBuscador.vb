Imports System.Data.SqlClient

''' <summary>
''' The lookup the screens open with '*'. Buscar_Tabla shows the rows it selects in the Buscar
''' dialog and leaves the one chosen in Campo_clave_tablas (0 when nothing is chosen),
''' Campo_numero_tablas and Campo_descripcion_tablas.
''' </summary>
Public Module MdBuscador
    Public Campo_clave_tablas As Long
    Public Campo_numero_tablas As String
    Public Campo_descripcion_tablas As String

    ''' <summary>
    ''' What Buscar hands back: the key of the chosen row.
    ''' </summary>
    Public Class parametros
        Public CodBuscar As String
    End Class

    ''' <summary>
    ''' Selects clave, numero and descripcion (SQL expressions) from tabla for the session's company:
    ''' condicion, when given, ends in the comparison the company code completes; agrupar is a
    ''' GROUP BY and orden an ORDER BY (by description when blank). Buscar lists only the
    ''' description and the number, so the further columns and their titles are not shown.
    ''' </summary>
    Public Sub Buscar_Tabla(ByVal tabla As String, ByVal descripcion As String, ByVal clave As String, ByVal numero As String, ByVal titulo As String, _
                            ByVal condicion As String, ByVal agrupar As String, ByVal orden As String, _
                            ByVal campo1 As String, ByVal titulo1 As String, ByVal campo2 As String, ByVal titulo2 As String, _
                            ByVal campo3 As String, ByVal titulo3 As String, ByVal campo4 As String, ByVal titulo4 As String, ByVal otro As String)
        Dim sql As String = "SELECT " & clave & " AS Codigo, " & numero & " AS NumCodigo, " & descripcion & " AS Descripcion FROM " & tabla & _
                            " WHERE " & IIf(condicion = "", "CODEMPRESA = ", condicion) & " @CODEMPRESA"
        If agrupar <> "" Then sql = sql & " GROUP BY " & agrupar
        sql = sql & " ORDER BY " & IIf(orden.Trim = "", descripcion, orden)

        Campo_clave_tablas = 0
        Campo_numero_tablas = ""
        Campo_descripcion_tablas = ""
        Dim frm As New Buscar
        frm.Text = titulo
        Dim abd As New BD.ABD
        Dim cnn As SqlConnection = abd.Abrir()
        Try
            Dim cmd As New SqlCommand(sql, cnn)
            cmd.Parameters.AddWithValue("@CODEMPRESA", EmpCodigo)
            frm.Cargar_Datos(cmd.ExecuteReader())
        Finally
            abd.Cerrar(cnn)
        End Try

        If frm.ShowDialog() = DialogResult.OK Then
            ' The three lists hold one row each at the same index and keep the one picked selected
            ' (a key can be listed more than once); the code list is the hidden one.
            Dim i As Integer = frm.lstDetalle3.SelectedIndex
            If i >= 0 Then
                Campo_clave_tablas = Val(frm.ResultadoBusqueda.CodBuscar)
                Campo_numero_tablas = frm.lstDetalle2.Items(i)
                Campo_descripcion_tablas = frm.lstDetalle1.Items(i)
            End If
        End If
        frm.Dispose()
    End Sub
End Module
