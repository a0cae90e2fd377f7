Partial Public Class BrailleCodePopUp
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Codes As System.Windows.Forms.Label
    Friend WithEvents LB_Codes As nt.Controls.ListBox
    Friend WithEvents CB_Always As System.Windows.Forms.CheckBox
    Friend WithEvents BT_Correct As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Codes = New System.Windows.Forms.Label
        LB_Codes = New nt.Controls.ListBox
        CB_Always = New System.Windows.Forms.CheckBox
        BT_Correct = New System.Windows.Forms.Button
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        '
        'L_Codes
        '
        L_Codes.Location = New System.Drawing.Point(10, 10)
        L_Codes.Name = "L_Codes"
        L_Codes.Size = New System.Drawing.Size(200, 20)
        L_Codes.TabIndex = 0
        L_Codes.Text = "braille code"
        '
        'LB_Codes
        '
        LB_Codes.Cyclic = True
        LB_Codes.Location = New System.Drawing.Point(10, 30)
        LB_Codes.Name = "LB_Codes"
        LB_Codes.Size = New System.Drawing.Size(200, 80)
        LB_Codes.TabIndex = 1
        '
        'CB_Always
        '
        CB_Always.Location = New System.Drawing.Point(10, 115)
        CB_Always.Name = "CB_Always"
        CB_Always.Size = New System.Drawing.Size(200, 20)
        CB_Always.TabIndex = 2
        CB_Always.Text = "always"
        '
        'BT_Correct
        '
        BT_Correct.Location = New System.Drawing.Point(10, 140)
        BT_Correct.Name = "BT_Correct"
        BT_Correct.Size = New System.Drawing.Size(72, 20)
        BT_Correct.TabIndex = 3
        BT_Correct.Text = "correct"
        '
        'BT_OK
        '
        BT_OK.Location = New System.Drawing.Point(90, 140)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(60, 20)
        BT_OK.TabIndex = 4
        BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        BT_Cancel.Location = New System.Drawing.Point(155, 140)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(60, 20)
        BT_Cancel.TabIndex = 5
        BT_Cancel.Text = "cancel"
        '
        'BrailleCodePopUp
        '
        ClientSize = New System.Drawing.Size(224, 170)
        Controls.Add(BT_Cancel)
        Controls.Add(BT_OK)
        Controls.Add(BT_Correct)
        Controls.Add(CB_Always)
        Controls.Add(LB_Codes)
        Controls.Add(L_Codes)
        Name = "BrailleCodePopUp"
        Text = "braille code"
        ResumeLayout(False)
    End Sub
End Class
