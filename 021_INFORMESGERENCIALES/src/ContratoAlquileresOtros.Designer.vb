Partial Class ContratoAlquileresOtros
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Fecha1 As Fecha.Fecha
    Friend WithEvents Fecha2 As Fecha.Fecha
    Friend WithEvents Fecha3 As Fecha.Fecha
    Friend WithEvents cmdmodificarCuotas As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label

End Class
