''' <summary>
''' One entry of the editor's history: a loaded document with its text box and file data.
''' </summary>
Friend Class clsFParam
    Public textbox As clsRichEdit_SR
    Public fullname As String = ""
    Public filetype As New clsEditorFileType
    Public BRFsettings As BrailleCoding.BRFparameters
    Public Cookie As Object = Nothing
    Public forceSaveAs As Boolean = False
    Public closeAfterSaveAs As Boolean = False
    Public ForbidChanges As Boolean = False
    Public HideSaveFunction As Boolean = False
    Public HideCloseFunction As Boolean = False
    Public TempFileName As String = ""
    ''' <summary>
    ''' An entry exists only for a document that is loaded in the editor.
    ''' </summary>
    Public opened As Boolean = True

    Public Sub New(ByVal tb As clsRichEdit_SR)
        textbox = tb
    End Sub

    ''' <summary>
    ''' The document's parameters as stored inside an RTF file: the cursor position.
    ''' </summary>
    Public Function GetParameterString() As String
        Return textbox.cursor.ToString
    End Function

    Public Sub ReadParameterString(ByVal s As String)
        Dim v As Int32
        If Int32.TryParse(s, v) Then textbox.cursor = v
    End Sub
End Class
