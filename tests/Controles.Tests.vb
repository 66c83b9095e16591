Imports System.ComponentModel
Imports Xunit

' The rules of the screens' date and amount boxes that the screens rest on (es-PY culture).
Public Class ControlesTests
    <Fact>
    Public Sub FechaLeeLaFechaTecleadaYAvisaLaInvalida()
        Dim f As New Fecha.Fecha With {.Text = "31/12/2009"}
        Assert.Equal(#12/31/2009#, f.FechaDate)
        Assert.Equal("31/12/2009", f.FechaCadena)
        Assert.Equal("", f.Mensaje)
        f.Text = "31/02/2009"
        Assert.Equal("", f.FechaCadena)
        Assert.NotEqual("", f.Mensaje)
    End Sub

    <Fact>
    Public Sub TxtMonedaGuardaLosDecimalesYMuestraElImporteRedondeado()
        Dim m As New TxtMoneda.TxtMoneda(New Container) With {.TxtMonedaDecimales = 2, .Text = "1500,75"}
        Assert.Equal("1500,75", m.TxtMonedaBase)
        m.TextoSQL(1234567.891D)
        Assert.Equal("1.234.567,89", m.Text)
        Assert.Equal("1234567,89", m.TxtMonedaBase)
        m.TextoSQL(DBNull.Value)
        Assert.Equal("", m.Text)
    End Sub
End Class
