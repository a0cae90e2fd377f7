' Passes text to the global system log file, ignoring null or empty messages.
Namespace Tools
Public Class Logfile

    Public Shared Sub write(ByVal text As String)

        If (String.IsNullOrEmpty(text)) Then
            Exit Sub
        End If

        Globals.syslog_file.write(text)

    End Sub

End Class
End Namespace
