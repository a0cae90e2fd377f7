''' <summary>
''' Data passed to and returned by the FileSaveOrNew dialog.
''' </summary>
Friend Class clsDlgSaveOrNew_data
    Public path As String = ""
    Public fname As String = ""
    Public ext_info As String = ""
    Public filetype As New clsEditorFileType
    Public brfSettings As BrailleCoding.BRFparameters
    Public TypeNewFile As Boolean = False
    Public lcid As Integer
    Public result As DialogResult = DialogResult.Cancel

    ''' <summary>
    ''' Copies the given file type into a new object, so the dialog's changes do not alter the
    ''' caller's. brfSettings, TypeNewFile and result keep their values.
    ''' </summary>
    Public Sub init(ByVal path As String, ByVal fname As String, ByVal type As clsEditorFileType, ByVal lcid As Integer)
        Me.path = path
        Me.fname = fname
        Me.ext_info = ""
        Me.filetype = New clsEditorFileType(type)
        Me.lcid = lcid
    End Sub
End Class
