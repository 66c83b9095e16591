Imports Xunit

' Output receipts of feed (026) and of by-products (030) against their orders (see Produccion.vb).
Public Class IngresoProductosTerminadosTests
    Inherits Produccion

    ''' <summary>
    ''' Each test class here runs the same receipt cycle; only the receipt class, company, order
    ''' code and order tables passed to CicloIngreso differ.
    ''' </summary>
    <Fact>
    Public Sub IngresoCantidadesConsultasYBaja()
        ' Company 926 with order 9261 on the ORDENPRODUCCION header and detail tables.
        CicloIngreso(New sentIngresoProductosTerminados.IngresoProductosTerminados, 926, 9261, "ORDENPRODUCCION", "ORDENPRODUCCIONDETALLE")
    End Sub
End Class

Public Class IngresoDerivadosProductosTerminadosTests
    Inherits Produccion

    <Fact>
    Public Sub IngresoCantidadesConsultasYBaja()
        ' Company 930 with order 9301 on the by-product order tables.
        CicloIngreso(New SentIngresoDerivadosProductosTerminados.IngresoDerivadosProductosTerminados, 930, 9301, "ORDENPRODUCCIONDERIVADO", "ORDENPRODUCCIONDERIVADODETALLE")
    End Sub
End Class
