' Stand-in for vbWindowsUI.FlatCheckBox and vbWindowsUI.FlatRadioButton (a third-party library of
' flat-styled controls): the standard check box and option button drawn flat.
Imports System.Windows.Forms

Namespace vbWindowsUI
    Public Class FlatCheckBox
        Inherits CheckBox

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub
    End Class

    Public Class FlatRadioButton
        Inherits RadioButton

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub
    End Class
End Namespace
