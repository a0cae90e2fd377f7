Partial Public Class Editor

    ''' <summary>
    ''' The editor's braille dialog (Extras > Braille): how the text appears on the braille line.
    ''' The settings are saved to Editor.xml on OK.
    ''' </summary>
    Friend Class BrailleSettings
        ''' <summary>
        ''' Handlers learn through done whether the dialog ended with OK or with Cancel.
        ''' </summary>
        Public Event done(ByVal result As DialogResult)

        Private WithEvents FormReader As FormReader

        Public Sub New()
            InitializeComponent()
            FormReader = New FormReader(Me, False)
            FormReader.LocalizeControls("Editor.xml", Nothing)
            FormReader.SetDefaultButton(BT_OK)
            FormReader.SetCancelButton(BT_Cancel)
        End Sub

        Public Overloads Sub Show()
            ' The check boxes are refilled from EditorSettings on every Show, so values from a
            ' cancelled visit are dropped.
            CB_WholeWords.Checked = EditorSettings.BrlShowWholeWords
            CB_FormattingChars.Checked = EditorSettings.BrlShowFormattingChars
            MyBase.Show()
            CB_WholeWords.Focus()
        End Sub

        Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
            ' Both values go into EditorSettings before Editor.settings.save, so the save includes
            ' them.
            EditorSettings.BrlShowWholeWords = CB_WholeWords.Checked
            EditorSettings.BrlShowFormattingChars = CB_FormattingChars.Checked
            Editor.settings.save()
            Hide()
            ' The event is raised after Hide, so its handlers run with the dialog already hidden.
            RaiseEvent done(DialogResult.OK)
        End Sub

        Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
            Hide()
            RaiseEvent done(DialogResult.Cancel)
        End Sub
    End Class

End Class
