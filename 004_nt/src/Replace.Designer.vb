Partial Friend Class Replace
    Inherits System.Windows.Forms.Form
    Friend WithEvents TB_Found As System.Windows.Forms.TextBox
    Friend WithEvents BT_Replace As System.Windows.Forms.Button
    Friend WithEvents BT_Skip As System.Windows.Forms.Button
    Friend WithEvents BT_All As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        TB_Found = New System.Windows.Forms.TextBox
        BT_Replace = New System.Windows.Forms.Button
        BT_Skip = New System.Windows.Forms.Button
        BT_All = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        TB_Found.Location = New System.Drawing.Point(8, 8)
        TB_Found.Name = "TB_Found"
        TB_Found.Size = New System.Drawing.Size(296, 20)
        TB_Found.ReadOnly = True
        TB_Found.TabIndex = 4
        BT_Replace.Location = New System.Drawing.Point(8, 40)
        BT_Replace.Name = "BT_Replace"
        BT_Replace.Size = New System.Drawing.Size(72, 20)
        BT_Replace.TabIndex = 0
        BT_Replace.Text = "&replace"
        BT_Skip.Location = New System.Drawing.Point(84, 40)
        BT_Skip.Name = "BT_Skip"
        BT_Skip.Size = New System.Drawing.Size(72, 20)
        BT_Skip.TabIndex = 1
        BT_Skip.Text = "&skip"
        BT_All.Location = New System.Drawing.Point(160, 40)
        BT_All.Name = "BT_All"
        BT_All.Size = New System.Drawing.Size(72, 20)
        BT_All.TabIndex = 2
        BT_All.Text = "replace &all"
        BT_Cancel.Location = New System.Drawing.Point(236, 40)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 3
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(316, 70)
        Controls.Add(TB_Found)
        Controls.Add(BT_Replace)
        Controls.Add(BT_Skip)
        Controls.Add(BT_All)
        Controls.Add(BT_Cancel)
        Name = "Replace"
        Text = "replace"
        ResumeLayout(False)
    End Sub
End Class
