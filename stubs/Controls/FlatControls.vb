' Stand in for vbWindowsUI.FlatCheckBox and vbWindowsUI.FlatComboBox (outside controls that cannot
' be had): a plain CheckBox and ComboBox, flat.
Namespace vbWindowsUI

    Public Class FlatCheckBox
        Inherits CheckBox

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub
    End Class

    Public Class FlatComboBox
        Inherits ComboBox

        Public Sub New()
            FlatStyle = FlatStyle.Flat
        End Sub
    End Class

End Namespace
