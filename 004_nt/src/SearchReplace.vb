''' <summary>
''' The editor's Find and Replace dialog. OK stores the entries in the search data and raises done
''' with result Yes.
''' </summary>
Friend Class SearchReplace
    Public Event done(ByVal data As clsDlgSearchData)

    Private WithEvents FormReader As FormReader
    Private data As clsDlgSearchData

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show(ByVal data As clsDlgSearchData)
        ' The form keeps this object: OK and Cancel write into it and pass it to done, so Show
        ' must run before either button is used.
        Me.data = data
        TB_SearchFor.Text = data.SearchFor
        TB_ReplaceWith.Text = data.ReplaceWith
        ' With Replace off, the replace box is hidden, but OK still copies its text, which keeps
        ' the value set here, back into ReplaceWith.
        L_ReplaceWith.Visible = data.Replace
        TB_ReplaceWith.Visible = data.Replace
        CB_Back.Checked = data.back
        CB_Capitals.Checked = data.capitals
        CB_Word.Checked = data.word
        MyBase.Show()
        TB_SearchFor.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        data.SearchFor = TB_SearchFor.Text
        data.ReplaceWith = TB_ReplaceWith.Text
        data.back = CB_Back.Checked
        data.capitals = CB_Capitals.Checked
        data.word = CB_Word.Checked
        ' An empty search text turns OK into a cancel, although the entries are still stored.
        data.result = If(data.SearchFor = "", DialogResult.Cancel, DialogResult.Yes)
        ' The form is hidden before done is raised, so a handler may show it again at once.
        Hide()
        RaiseEvent done(data)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Cancel changes only result and leaves the stored entries as they were.
        data.result = DialogResult.Cancel
        Hide()
        RaiseEvent done(data)
    End Sub
End Class
