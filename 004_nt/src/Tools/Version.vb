Namespace Tools
    Public Class Version
        ''' <summary>
        ''' Compares the operating system version (the last word of Globals.version_Image) with
        ''' version: below 0 when the system is older, 0 when equal, above 0 when newer. An unreadable
        ''' system version counts as older.
        ''' </summary>
        Public Shared Function Compare_OS(ByVal version As String) As Integer
            Dim os As System.Version = Nothing
            Dim words() As String = Globals.version_Image.Trim().Split(" "c)
            If Not System.Version.TryParse(words(words.Length - 1), os) Then Return -1
            Return os.CompareTo(System.Version.Parse(version))
        End Function
    End Class
End Namespace
