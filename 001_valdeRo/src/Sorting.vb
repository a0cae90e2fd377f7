''' <summary>
''' Dialog for choosing the sort key and direction of a file list. Show selects the list line at
''' SortBy's index and loads Descending from the FileSortSettings object. OK writes both back into
''' that same object and raises done with whether either changed. Cancel raises done(False) and
''' leaves the object as it was.
''' </summary>
Public Class Sorting

    Public Event done(ByVal ValuesChanged As Boolean)

    Private Class Sorting_Strings
        Public SortByName As String = "name"
        Public SortByExtension As String = "extension"
        Public SortBySize As String = "size"
        Public SortByDate As String = "date"
    End Class
    Private str As New Sorting_Strings

    Private WithEvents FormReader As nt.FormReader
    Private Settings As nt.FormReader.clsFileListBox.FileSortSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.LocalizeStrings(str, "FileManager.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
        ' The list's order is the order of FileSortSettings.SortBy.
        LB_SortBy.Items.AddRange(New Object() {str.SortByName, str.SortByExtension, str.SortBySize, str.SortByDate})
    End Sub

    Public Overloads Sub Show(ByVal Settings As nt.FormReader.clsFileListBox.FileSortSettings)
        Me.Settings = Settings
        ' SortBy is used directly as the list index, so its values run 0 to 3 in the list's order;
        ' 2 selects "size".
        LB_SortBy.SelectedIndex = Settings.SortBy
        CB_Descending.Checked = Settings.Descending
        FormReader.SetInitialFocus(LB_SortBy)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Compares before writing, so reopening and pressing OK without changes reports False.
        Dim changed As Boolean = LB_SortBy.SelectedIndex <> Settings.SortBy OrElse CB_Descending.Checked <> Settings.Descending
        ' The selected index is stored back as SortBy; choosing "date" stores 3.
        Settings.SortBy = LB_SortBy.SelectedIndex
        Settings.Descending = CB_Descending.Checked
        Hide()
        RaiseEvent done(changed)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(False)
    End Sub

End Class
