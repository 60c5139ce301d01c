''' <summary>
''' The window's own button, label and check box, used by MultiConvertForm.Designer.vb.
''' </summary>
Public Class ButtonEx
    Inherits Button
End Class

Public Class LabelEx
    Inherits Label
End Class

Public Class CheckBoxEx
    Inherits CheckBox
End Class
