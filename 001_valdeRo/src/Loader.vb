Public Class Loader
    Private Shared AlarmsForm As Alarms, FileManagerForm As FileManager

    ''' <summary>
    ''' Entry point that creates the alarm clock and the file manager; each adds itself to the menu.
    ''' </summary>
    Public Shared Sub load()
        AlarmsForm = New Alarms
        FileManagerForm = New FileManager
    End Sub

End Class
