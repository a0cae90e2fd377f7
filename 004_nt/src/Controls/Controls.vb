Namespace Controls

''' <summary>
''' The program's list box. FormReader moves through it with the list keys; with Cyclic set the
''' last item is followed by the first and the first preceded by the last.
''' </summary>
Public Class ListBox
    Inherits System.Windows.Forms.ListBox
    <System.ComponentModel.DefaultValue(False)> _
    Public Property Cyclic() As Boolean
End Class

''' <summary>The program's button; FormReader presents it by the Button template.</summary>
Public Class Button
    Inherits System.Windows.Forms.Button
End Class

''' <summary>The program's check box; FormReader presents it by the CheckBox template.</summary>
Public Class CheckBox
    Inherits System.Windows.Forms.CheckBox
End Class

End Namespace
