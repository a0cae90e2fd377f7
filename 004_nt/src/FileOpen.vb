''' <summary>
''' The editor's File > Open dialog: a folder's subfolders and the files the editor can open.
''' Choosing a folder enters it; choosing a file raises done with Yes.
''' </summary>
Friend Class FileOpen
    Public Event done(ByVal result As DialogResult, ByVal openReadonly As Boolean, ByVal fullname As String)

    Private WithEvents FormReader As FormReader
    Private folder As String = ""

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' AllowReadonly shows the option to open the file protected.
    ''' </summary>
    Public Overloads Sub Show(ByVal AllowReadonly As Boolean)
        CB_ReadOnly.Visible = AllowReadonly
        CB_ReadOnly.Checked = False
        If folder = "" Then folder = EditorSettings.FilePath
        FillList()
        MyBase.Show()
        LB_Files.Focus()
    End Sub

    ''' <summary>
    ''' Folders are listed with a leading backslash; ".." leads to the parent folder.
    ''' </summary>
    Private Sub FillList()
        LB_Files.Items.Clear()
        L_Folder.Text = folder
        If IO.Path.GetDirectoryName(folder.TrimEnd("\"c)) <> "" Then LB_Files.Items.Add("\..")
        Dim allowed As String = "," & clsEditorFileType.AllowedExtensions.ToLower & ","
        Try
            For Each d As String In IO.Directory.GetDirectories(folder)
                LB_Files.Items.Add("\" & IO.Path.GetFileName(d))
            Next
            For Each f As String In IO.Directory.GetFiles(folder)
                If allowed.Contains("," & IO.Path.GetExtension(f).TrimStart("."c).ToLower & ",") Then LB_Files.Items.Add(IO.Path.GetFileName(f))
            Next
        Catch ex As Exception
        End Try
        If LB_Files.Items.Count > 0 Then LB_Files.SelectedIndex = 0
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        If LB_Files.SelectedItem Is Nothing Then Exit Sub
        Dim item As String = LB_Files.SelectedItem.ToString
        If item = "\.." Then
            folder = IO.Path.GetDirectoryName(folder.TrimEnd("\"c)) & "\"
            FillList()
        ElseIf item.StartsWith("\") Then
            folder = folder.TrimEnd("\"c) & item & "\"
            FillList()
        Else
            Hide()
            RaiseEvent done(DialogResult.Yes, CB_ReadOnly.Checked, folder.TrimEnd("\"c) & "\" & item)
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, False, "")
    End Sub
End Class
