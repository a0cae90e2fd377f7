''' <summary>
''' Hands loading to SystemTools.load, which creates the three tool forms.
''' </summary>
Public Class Loader

    Public Shared Sub load()
        SystemTools.load()
    End Sub

End Class
