' Stand-in for Crystal Reports for .NET (a report renderer): a report keeps the DataSet given to
' SetDataSource, and the viewer shows each of that data set's tables in a grid on a tab of its own,
' with the list of tables beside them while DisplayGroupTree is set. No layout is rendered.
Imports System.Windows.Forms

Namespace CrystalDecisions.CrystalReports.Engine
    ' The base of the program's own report classes (Reportes).
    Public Class ReportClass
        Private datos As DataSet

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            datos = dataSet
        End Sub

        ' What the viewer shows: the data the report was given.
        Public ReadOnly Property Data() As DataSet
            Get
                Return datos
            End Get
        End Property
    End Class
End Namespace

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly tablas As New ListBox
        Private ReadOnly paginas As New TabControl
        Private fuente As Object
        Private arbol As Boolean = True

        Public Sub New()
            paginas.Dock = DockStyle.Fill
            tablas.Dock = DockStyle.Left
            Controls.Add(paginas)
            Controls.Add(tablas)
            AddHandler tablas.SelectedIndexChanged, Sub() paginas.SelectedIndex = tablas.SelectedIndex
        End Sub

        ' A report: a tab with a grid for each of its tables.
        Public Property ReportSource() As Object
            Get
                Return fuente
            End Get
            Set(ByVal value As Object)
                fuente = value
                tablas.Items.Clear()
                paginas.TabPages.Clear()
                Dim informe = TryCast(value, CrystalDecisions.CrystalReports.Engine.ReportClass)
                If informe Is Nothing OrElse informe.Data Is Nothing Then Return
                For Each tabla As DataTable In informe.Data.Tables
                    Dim grilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .DataSource = tabla}
                    Dim pagina As New TabPage(tabla.TableName)
                    pagina.Controls.Add(grilla)
                    paginas.TabPages.Add(pagina)
                    tablas.Items.Add(tabla.TableName)
                Next
            End Set
        End Property

        ' Whether the list of the report's tables is shown beside them.
        Public Property DisplayGroupTree() As Boolean
            Get
                Return arbol
            End Get
            Set(ByVal value As Boolean)
                arbol = value
                tablas.Visible = value
            End Set
        End Property
    End Class
End Namespace
