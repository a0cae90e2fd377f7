''' <summary>
''' Dialog that edits a file list's FilterSettings object in place. Show loads the pattern and the
''' internal-files flag. OK writes the edited values back into that same object and raises done with
''' whether anything differed. Cancel raises done(False) and leaves the object untouched.
''' </summary>
Public Class FileFilter

    Public Event done(ByVal ValuesChanged As Boolean)

    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' The caller's own object. OK changes it directly, so the caller sees the new values without
    ''' copying them.
    ''' </summary>
    Private Settings As nt.FormReader.clsFileListBox.FilterSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>ShowInternalOption offers the choice to show internal files.</summary>
    Public Overloads Sub Show(ByVal Settings As nt.FormReader.clsFileListBox.FilterSettings, ByVal ShowInternalOption As Boolean)
        Me.Settings = Settings
        TB_Pattern.Text = Settings.FileSearchPattern
        CB_Internal.Checked = Settings.ShowInternalFiles
        ' A hidden checkbox still holds the loaded value, so OK writes the setting back unchanged.
        CB_Internal.Visible = ShowInternalOption
        FormReader.SetInitialFocus(TB_Pattern)
        MyBase.Show()
    End Sub

    ''' <summary>An empty pattern shows all files.</summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim pattern As String = TB_Pattern.Text.Trim
        If pattern = "" Then pattern = "*"
        ' The normalized pattern is what gets compared. If the old pattern is "*" and the box is
        ' blank, both sides are "*", so changed is False unless the checkbox moved.
        Dim changed As Boolean = pattern <> Settings.FileSearchPattern OrElse CB_Internal.Checked <> Settings.ShowInternalFiles
        Settings.FileSearchPattern = pattern
        Settings.ShowInternalFiles = CB_Internal.Checked
        Hide()
        RaiseEvent done(changed)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(False)
    End Sub

End Class
