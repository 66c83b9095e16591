' Stand-in for Microsoft Excel (a host program), reached as the program reaches Excel: through
' CreateObject("Excel.Application") and the Microsoft.Office.Interop.Excel names. Under Mono there
' is no COM; its CreateObject makes the class whose ProgId fits. A workbook holds one sheet of
' cells; SaveAs writes the sheet's cells to the named file as text, a line per row and a tab
' between columns.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel
    <ProgId("Excel.Application")>
    Public Class Application
        Public ReadOnly Property Workbooks() As Workbooks
        Public Property Visible() As Boolean
        Public Property DisplayAlerts() As Boolean

        ' Nothing runs behind the stand-in, so there is nothing to close.
        Public Sub Quit()
        End Sub

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly aplicacion As Application

        Friend Sub New(ByVal aplicacion As Application)
            Me.aplicacion = aplicacion
        End Sub

        Public Function Add() As Workbook
            Return New Workbook(aplicacion)
        End Function
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets() As Sheets

        Friend Sub New(ByVal aplicacion As Application)
            Worksheets = New Sheets(New Worksheet(aplicacion))
        End Sub
    End Class

    Public Class Sheets
        Private ReadOnly hojas As New List(Of Worksheet)

        Friend Sub New(ByVal hoja As Worksheet)
            hojas.Add(hoja)
        End Sub

        ' Sheets are numbered from 1.
        Default Public ReadOnly Property Item(ByVal indice As Integer) As Worksheet
            Get
                Return hojas(indice - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public ReadOnly Property Application() As Application
        Public ReadOnly Property Cells() As New Range

        Friend Sub New(ByVal aplicacion As Application)
            Application = aplicacion
        End Sub

        Public Sub SaveAs(ByVal fileName As String)
            Using archivo As New StreamWriter(fileName)
                For fila As Integer = 1 To Cells.Filas
                    Dim valores As New List(Of String)
                    For columna As Integer = 1 To Cells.Columnas
                        valores.Add(Convert.ToString(Cells(fila, columna)))
                    Next
                    archivo.WriteLine(String.Join(vbTab, valores))
                Next
            End Using
        End Sub
    End Class

    ' The sheet's cells, by row and column from 1.
    Public Class Range
        Private ReadOnly valores As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend Filas As Integer
        Friend Columnas As Integer

        Default Public Property Item(ByVal fila As Integer, ByVal columna As Integer) As Object
            Get
                Dim valor As Object = Nothing
                valores.TryGetValue(Tuple.Create(fila, columna), valor)
                Return valor
            End Get
            Set(ByVal value As Object)
                valores(Tuple.Create(fila, columna)) = value
                Filas = Math.Max(Filas, fila)
                Columnas = Math.Max(Columnas, columna)
            End Set
        End Property
    End Class
End Namespace
