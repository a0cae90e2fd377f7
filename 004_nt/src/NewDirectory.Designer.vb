Partial Public Class NewDirectory
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Path = New System.Windows.Forms.Label
        L_Name = New System.Windows.Forms.Label
        TB_Name = New nt.Controls.TextBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        '
        'L_Path
        '
        L_Path.Location = New System.Drawing.Point(20, 10)
        L_Path.Name = "L_Path"
        L_Path.Size = New System.Drawing.Size(240, 20)
        '
        'L_Name
        '
        L_Name.Location = New System.Drawing.Point(20, 40)
        L_Name.Name = "L_Name"
        L_Name.Size = New System.Drawing.Size(80, 20)
        L_Name.Text = "name"
        '
        'TB_Name
        '
        TB_Name.Location = New System.Drawing.Point(100, 40)
        TB_Name.Name = "TB_Name"
        TB_Name.Size = New System.Drawing.Size(160, 20)
        TB_Name.TabIndex = 0
        '
        'BT_OK
        '
        BT_OK.Location = New System.Drawing.Point(25, 100)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 1
        BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        BT_Cancel.Location = New System.Drawing.Point(130, 100)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 2
        BT_Cancel.Text = "cancel"
        '
        'NewDirectory
        '
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(274, 140)
        Controls.Add(BT_Cancel)
        Controls.Add(BT_OK)
        Controls.Add(TB_Name)
        Controls.Add(L_Name)
        Controls.Add(L_Path)
        Name = "NewDirectory"
        Text = "new folder"
        ResumeLayout(False)

    End Sub
End Class
