''' <summary>
''' The editor's File > New and File > Save As dialog: folder, name and file type.
''' </summary>
Friend Class FileSaveOrNew
    Public Event done(ByVal data As clsDlgSaveOrNew_data, ByRef ShowMeAgain As Boolean)

    Private WithEvents FormReader As FormReader
    Private data As clsDlgSaveOrNew_data

    ''' <summary>
    ''' The types the editor can write.
    ''' </summary>
    Private Shared ReadOnly WritableTypes() As enEditorFileType = {enEditorFileType.RTF, enEditorFileType.AnsiText, _
        enEditorFileType.UnicodeText, enEditorFileType.UnicodeText_BigEndian, enEditorFileType.UTF8, enEditorFileType.BRF}

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show(ByVal data As clsDlgSaveOrNew_data)
        Me.data = data
        TB_Path.Text = data.path
        TB_Name.Text = data.fname
        LB_Type.Items.Clear()
        For Each t As enEditorFileType In WritableTypes
            LB_Type.Items.Add(New clsEditorFileType(t))
            If data.filetype = t Then LB_Type.SelectedIndex = LB_Type.Items.Count - 1
        Next
        If LB_Type.SelectedIndex < 0 Then LB_Type.SelectedIndex = 0
        MyBase.Show()
        TB_Name.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        data.path = TB_Path.Text.Trim
        If Not data.path.EndsWith("\") Then data.path &= "\"
        data.fname = TB_Name.Text.Trim
        data.filetype = New clsEditorFileType(DirectCast(LB_Type.SelectedItem, clsEditorFileType))
        data.result = DialogResult.OK
        Finish()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        data.result = DialogResult.Cancel
        Finish()
    End Sub

    ''' <summary>
    ''' The dialog stays open when the editor asks to show it again (a bad name or path).
    ''' </summary>
    Private Sub Finish()
        Dim again As Boolean = False
        Hide()
        RaiseEvent done(data, again)
        If again Then MyBase.Show() : TB_Name.Focus()
    End Sub
End Class
