''' <summary>
''' Steps through the matches of a replace: each found place is shown with its line, and is
''' replaced, skipped, or replaced with all later ones. done reports OK when the end of the text
''' was reached, Cancel when stopped, and the position of the last match.
''' </summary>
Friend Class Replace
    Public Event done(ByVal result As DialogResult, ByVal LastFoundPos As Integer)

    Private WithEvents FormReader As FormReader
    Private data As clsDlgSearchData
    Private pos, found, lastFound As Int32

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_Replace)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show(ByVal data As clsDlgSearchData, ByVal cursor As Int32)
        Me.data = data
        pos = cursor
        lastFound = -1
        If FindNext() Then
            MyBase.Show()
            BT_Replace.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Finds the next match from pos; at the end the dialog closes with OK.
    ''' </summary>
    Private Function FindNext() As Boolean
        If data.back Then
            found = data.RichEd.Find(data.SearchFor, 0, pos, True, data.capitals, data.word)
        Else
            found = data.RichEd.Find(data.SearchFor, pos, -1, False, data.capitals, data.word)
        End If
        If found < 0 Then
            Hide()
            RaiseEvent done(DialogResult.OK, lastFound)
            Return False
        End If
        lastFound = found
        Dim first, last As Int32
        data.RichEd.LineLimits(found, first, last)
        TB_Found.Text = data.RichEd.GetText(first, last - first)
        TB_Found.SelectionStart = found - first
        TB_Found.SelectionLength = data.SearchFor.Length
        Return True
    End Function

    Private Function ReplaceFound() As Boolean
        data.RichEd.SetSel(found, found + data.SearchFor.Length)
        If data.RichEd.Replace_Sel_Text(data.ReplaceWith) <> RichEdError.ok Then
            Hide()
            RaiseEvent done(DialogResult.Cancel, lastFound)
            Return False
        End If
        pos = If(data.back, found, found + data.ReplaceWith.Length)
        Return True
    End Function

    Private Sub BT_Replace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Replace.Click
        If ReplaceFound() Then FindNext()
    End Sub

    Private Sub BT_Skip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Skip.Click
        pos = If(data.back, found, found + 1)
        FindNext()
    End Sub

    Private Sub BT_All_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_All.Click
        While ReplaceFound() AndAlso FindNext()
        End While
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, lastFound)
    End Sub
End Class
