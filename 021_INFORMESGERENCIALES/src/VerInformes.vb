''' <summary>
''' The report window: the screens put their report in MyCrystalReportViewer1.ReportSource and
''' show it.
''' </summary>
Public Class VerInformes
End Class
