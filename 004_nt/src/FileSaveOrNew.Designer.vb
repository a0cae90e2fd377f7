Partial Friend Class FileSaveOrNew
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Path As nt.Controls.TextBox
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As nt.Controls.TextBox
    Friend WithEvents L_Type As System.Windows.Forms.Label
    Friend WithEvents LB_Type As System.Windows.Forms.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Path = New System.Windows.Forms.Label
        TB_Path = New nt.Controls.TextBox
        L_Name = New System.Windows.Forms.Label
        TB_Name = New nt.Controls.TextBox
        L_Type = New System.Windows.Forms.Label
        LB_Type = New System.Windows.Forms.ListBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_Name.Location = New System.Drawing.Point(8, 8)
        L_Name.Name = "L_Name"
        L_Name.Size = New System.Drawing.Size(80, 20)
        L_Name.Text = "&name:"
        TB_Name.Location = New System.Drawing.Point(90, 8)
        TB_Name.Name = "TB_Name"
        TB_Name.Size = New System.Drawing.Size(214, 20)
        TB_Name.TabIndex = 0
        L_Path.Location = New System.Drawing.Point(8, 34)
        L_Path.Name = "L_Path"
        L_Path.Size = New System.Drawing.Size(80, 20)
        L_Path.Text = "&folder:"
        TB_Path.Location = New System.Drawing.Point(90, 34)
        TB_Path.Name = "TB_Path"
        TB_Path.Size = New System.Drawing.Size(214, 20)
        TB_Path.TabIndex = 1
        L_Type.Location = New System.Drawing.Point(8, 60)
        L_Type.Name = "L_Type"
        L_Type.Size = New System.Drawing.Size(80, 20)
        L_Type.Text = "file &type:"
        LB_Type.Location = New System.Drawing.Point(90, 60)
        LB_Type.Name = "LB_Type"
        LB_Type.Size = New System.Drawing.Size(214, 90)
        LB_Type.TabIndex = 2
        BT_OK.Location = New System.Drawing.Point(32, 160)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 3
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 160)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 4
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 190)
        Controls.Add(L_Name)
        Controls.Add(TB_Name)
        Controls.Add(L_Path)
        Controls.Add(TB_Path)
        Controls.Add(L_Type)
        Controls.Add(LB_Type)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "FileSaveOrNew"
        Text = "save file"
        ResumeLayout(False)
    End Sub
End Class
