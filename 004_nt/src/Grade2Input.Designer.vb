Partial Friend Class Grade2Input
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Typed As System.Windows.Forms.Label
    Friend WithEvents TB_Word As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Typed = New System.Windows.Forms.Label
        TB_Word = New nt.Controls.TextBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_Typed.Location = New System.Drawing.Point(8, 8)
        L_Typed.Name = "L_Typed"
        L_Typed.Size = New System.Drawing.Size(296, 20)
        TB_Word.Location = New System.Drawing.Point(8, 32)
        TB_Word.Name = "TB_Word"
        TB_Word.Size = New System.Drawing.Size(296, 20)
        TB_Word.TabIndex = 0
        BT_OK.Location = New System.Drawing.Point(32, 64)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 1
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 64)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 2
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 94)
        Controls.Add(L_Typed)
        Controls.Add(TB_Word)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "Grade2Input"
        Text = "contracted word"
        ResumeLayout(False)
    End Sub
End Class
