''' <summary>
''' Shows the word being typed in contracted braille (the word before the cursor, contracted, plus
''' the new character), which the user finishes or corrects. done always returns the word to put in
''' place: its decontracted print form on OK, the old word unchanged on cancel.
''' </summary>
Friend Class Grade2Input
    Public Event done(ByVal result As DialogResult, ByVal old_txt As String, ByVal old_ptxt As Int32, ByVal old_cursor As Int32, ByVal new_txt As String)

    Private WithEvents FormReader As FormReader
    Private txt As String, ptxt, cur As Int32

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("Editor.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Public Overloads Sub Show(ByVal txt As String, ByVal ptxt As Int32, ByVal cur As Int32, ByVal NewTxt As String)
        Me.txt = txt : Me.ptxt = ptxt : Me.cur = cur
        L_Typed.Text = txt
        TB_Word.Text = clsGrade2Translator.Contract(txt, True) & NewTxt
        TB_Word.Select(TB_Word.TextLength, 0) ' the cells typed next follow the word
        MyBase.Show()
        TB_Word.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        RaiseEvent done(DialogResult.OK, txt, ptxt, cur, clsGrade2Translator.Decontract(TB_Word.Text))
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, txt, ptxt, cur, txt)
    End Sub
End Class
