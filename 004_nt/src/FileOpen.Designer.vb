Partial Friend Class FileOpen
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Folder As System.Windows.Forms.Label
    Friend WithEvents LB_Files As System.Windows.Forms.ListBox
    Friend WithEvents CB_ReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Folder = New System.Windows.Forms.Label
        LB_Files = New System.Windows.Forms.ListBox
        CB_ReadOnly = New System.Windows.Forms.CheckBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_Folder.Location = New System.Drawing.Point(8, 8)
        L_Folder.Name = "L_Folder"
        L_Folder.Size = New System.Drawing.Size(296, 20)
        LB_Files.Location = New System.Drawing.Point(8, 30)
        LB_Files.Name = "LB_Files"
        LB_Files.Size = New System.Drawing.Size(296, 120)
        LB_Files.TabIndex = 0
        CB_ReadOnly.Location = New System.Drawing.Point(8, 155)
        CB_ReadOnly.Name = "CB_ReadOnly"
        CB_ReadOnly.Size = New System.Drawing.Size(200, 20)
        CB_ReadOnly.TabIndex = 1
        CB_ReadOnly.Text = "open &read only"
        BT_OK.Location = New System.Drawing.Point(32, 180)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 2
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 180)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 3
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 210)
        Controls.Add(L_Folder)
        Controls.Add(LB_Files)
        Controls.Add(CB_ReadOnly)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "FileOpen"
        Text = "open file"
        ResumeLayout(False)
    End Sub
End Class
