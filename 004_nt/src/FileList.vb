''' <summary>
''' The editor's list of loaded files; the chosen index goes back through done (-1 on cancel).
''' </summary>
Friend Class FileList
    Public Event done(ByVal ListIndex As Integer)

    Private WithEvents FormReader As FormReader

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' FullNames lists the files with their folders, otherwise by name only.
    ''' </summary>
    Public Overloads Sub Show(ByVal files As List(Of clsFParam), ByVal FullNames As Boolean)
        LB_Files.Items.Clear()
        For Each f As clsFParam In files
            LB_Files.Items.Add(If(FullNames, f.fullname, IO.Path.GetFileName(f.fullname)))
        Next
        If LB_Files.Items.Count > 0 Then LB_Files.SelectedIndex = 0
        MyBase.Show()
        LB_Files.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        RaiseEvent done(LB_Files.SelectedIndex)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(-1)
    End Sub
End Class
