Namespace Tools
    Public Class Version
        ''' <summary>
        ''' Compares the operating system version (Globals.version_Image) with version: below 0 when
        ''' the system is older, 0 when equal, above 0 when newer. An unreadable system version
        ''' counts as older.
        ''' </summary>
        Public Shared Function Compare_OS(ByVal version As String) As Integer
            Dim os As System.Version = Nothing
            If Not System.Version.TryParse(Globals.version_Image, os) Then Return -1
            Return os.CompareTo(System.Version.Parse(version))
        End Function
    End Class
End Namespace
