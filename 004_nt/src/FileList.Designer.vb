Partial Friend Class FileList
    Inherits System.Windows.Forms.Form
    Friend WithEvents LB_Files As System.Windows.Forms.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        LB_Files = New System.Windows.Forms.ListBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        LB_Files.Location = New System.Drawing.Point(8, 8)
        LB_Files.Name = "LB_Files"
        LB_Files.Size = New System.Drawing.Size(296, 140)
        LB_Files.TabIndex = 0
        BT_OK.Location = New System.Drawing.Point(32, 160)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 1
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 160)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 2
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 190)
        Controls.Add(LB_Files)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "FileList"
        Text = "loaded files"
        ResumeLayout(False)
    End Sub
End Class
