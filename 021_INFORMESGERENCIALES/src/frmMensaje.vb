''' <summary>
''' The question the screens ask before deleting: lblMensaje holds it; Aceptar answers Yes and
''' Cancelar (or Esc) No.
''' </summary>
Public Class frmMensaje
End Class
