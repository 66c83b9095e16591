Imports CrystalDecisions.CrystalReports.Engine

' The reports the screens of part 021 open. These classes stand in for the report layouts (Crystal
' .rpt files), which can't be had: each shows the DataSet its screen gives SetDataSource.
Public Class InfComplementos : Inherits ReportClass : End Class
''' <summary>
''' Like every class in this list, it adds no members, so all it does comes from ReportClass. A
''' screen creates it with New, fills it with SetDataSource and hands it to VerInformes through
''' ReportSource. Principal.reporte, typed as ReportClass, can hold any of them.
''' </summary>
Public Class InfContratosDetalle : Inherits ReportClass : End Class
Public Class InfContratosResumen : Inherits ReportClass : End Class
Public Class InfDebitoxFlujo : Inherits ReportClass : End Class
Public Class InfFlujoActual2 : Inherits ReportClass : End Class
Public Class InfFlujoActualResumen2 : Inherits ReportClass : End Class
''' <summary>
''' It shares its name with the screen Madre opens from mnuInfFlujoAsignado, so a reference in part
''' 021 that means this report must be qualified.
''' </summary>
Public Class InfFlujoAsignado : Inherits ReportClass : End Class
Public Class InfFlujoEntradasExcepcionales : Inherits ReportClass : End Class
Public Class InfFlujoEntradasNormales : Inherits ReportClass : End Class
Public Class InfFlujoGastosOperativos : Inherits ReportClass : End Class
Public Class InfFlujoProyectado1 : Inherits ReportClass : End Class
Public Class InfFlujoProyectadoResumen : Inherits ReportClass : End Class
Public Class InfFlujoSalidasExcepcionales : Inherits ReportClass : End Class
Public Class InfFlujoSalidasNormales : Inherits ReportClass : End Class
Public Class InfRangoFinancieroCta : Inherits ReportClass : End Class
Public Class InfRangoFinancieroCta1 : Inherits ReportClass : End Class
Public Class InfSaldoInicial : Inherits ReportClass : End Class
''' <summary>
''' Visual Basic ignores case in names, so the lower-case inf prefix from here on sets nothing
''' apart. A new class may not differ from an existing one only by case.
''' </summary>
Public Class infAnalisisFinanciero : Inherits ReportClass : End Class
Public Class infAnalisisFinancieroI : Inherits ReportClass : End Class
Public Class infAnalisisFinancieroIII : Inherits ReportClass : End Class
Public Class infEstadoFinanciero : Inherits ReportClass : End Class
Public Class infProduccionPolloCuentaContable : Inherits ReportClass : End Class
Public Class infProduccionPolloCuentaContableDiario : Inherits ReportClass : End Class
Public Class infProduccionPolloCuentaContableMensual : Inherits ReportClass : End Class
''' <summary>
''' Each variant is a separate type, so a screen picks its layout by which class it creates, not by
''' a setting on a shared object.
''' </summary>
Public Class infRangoProduccionMatadero : Inherits ReportClass : End Class
Public Class infRangoProduccionMataderoSUB : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMatadero : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMataderoMes : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMataderoMesDetalle : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMataderoMesDetalleSUB : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMataderoMesSUB : Inherits ReportClass : End Class
Public Class infRangoResumenProduccionMataderoSUB : Inherits ReportClass : End Class
Public Class infTipoDebito : Inherits ReportClass : End Class
