Namespace Applications
''' <summary>
''' Lets any part open the file manager at a folder; the file manager app handles evShow.
''' </summary>
Public Class FileManager
    Public Shared Event evShow(ByVal path As String)

    Public Shared Sub Show(ByVal path As String)
        RaiseEvent evShow(path)
    End Sub
End Class
End Namespace
