Partial Public Class Editor
    Partial Friend Class BrailleSettings
        Inherits System.Windows.Forms.Form
        Friend WithEvents CB_WholeWords As System.Windows.Forms.CheckBox
        Friend WithEvents CB_FormattingChars As System.Windows.Forms.CheckBox
        Friend WithEvents BT_OK As System.Windows.Forms.Button
        Friend WithEvents BT_Cancel As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            CB_WholeWords = New System.Windows.Forms.CheckBox
            CB_FormattingChars = New System.Windows.Forms.CheckBox
            BT_OK = New System.Windows.Forms.Button
            BT_Cancel = New System.Windows.Forms.Button
            SuspendLayout()
            CB_WholeWords.Location = New System.Drawing.Point(8, 8)
            CB_WholeWords.Name = "CB_WholeWords"
            CB_WholeWords.Size = New System.Drawing.Size(280, 20)
            CB_WholeWords.TabIndex = 0
            CB_WholeWords.Text = "show only &whole words"
            CB_FormattingChars.Location = New System.Drawing.Point(8, 32)
            CB_FormattingChars.Name = "CB_FormattingChars"
            CB_FormattingChars.Size = New System.Drawing.Size(280, 20)
            CB_FormattingChars.TabIndex = 1
            CB_FormattingChars.Text = "show &formatting characters"
            BT_OK.Location = New System.Drawing.Point(32, 64)
            BT_OK.Name = "BT_OK"
            BT_OK.Size = New System.Drawing.Size(72, 20)
            BT_OK.TabIndex = 2
            BT_OK.Text = "OK"
            BT_Cancel.Location = New System.Drawing.Point(180, 64)
            BT_Cancel.Name = "BT_Cancel"
            BT_Cancel.Size = New System.Drawing.Size(72, 20)
            BT_Cancel.TabIndex = 3
            BT_Cancel.Text = "cancel"
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
            ClientSize = New System.Drawing.Size(312, 94)
            Controls.Add(CB_WholeWords)
            Controls.Add(CB_FormattingChars)
            Controls.Add(BT_OK)
            Controls.Add(BT_Cancel)
            Name = "BrailleSettings"
            Text = "braille"
            ResumeLayout(False)
        End Sub
    End Class
End Class
