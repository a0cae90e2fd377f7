''' <summary>
''' The editor's user settings. The shared fields are read from and written to Editor.xml in the user folder.
''' </summary>
Friend Class EditorSettings
    Public Enum InputModeType
        insert = 0
        oversrite = 1
        append = 2
    End Enum

    Public Shared InputMode As InputModeType = InputModeType.insert
    Public Shared ReadContracted As Boolean = False
    Public Shared TypeContracted As Boolean = False
    Public Shared BrlShowWholeWords As Boolean = False
    Public Shared BrlShowFormattingChars As Boolean = False
    Public Shared Translator As String = ""
    ''' <summary>
    ''' Both paths end with a backslash, because file names are joined to them directly.
    ''' </summary>
    Public Shared FilePath As String = Strings.Pathes.Flashdisk & "\EDIT\"
    Public Shared FilePath_SuspendBackup As String = Strings.Pathes.Temp & "\EDIT\"
    Public Shared FavoriteFileType As enEditorFileType = enEditorFileType.RTF

    Public Shared ReadOnly Property FavFileType() As clsEditorFileType
        Get
            Return New clsEditorFileType(FavoriteFileType)
        End Get
    End Property

    Public Sub save()
        FormReader.WriteUserData(Me, "Editor.xml", "")
    End Sub
End Class
