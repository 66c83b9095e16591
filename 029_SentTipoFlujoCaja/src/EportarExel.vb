' The cash-flow screens of part 021 each hold one of these for their export to Excel; the export
' itself is done by the screens, so it has no members of its own.
Public Class EportarExel
End Class
