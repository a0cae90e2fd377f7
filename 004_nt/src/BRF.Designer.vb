Partial Friend Class BRF
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Translator As System.Windows.Forms.Label
    Friend WithEvents LB_Translator As System.Windows.Forms.ListBox
    Friend WithEvents CB_Allow8Dots As System.Windows.Forms.CheckBox
    Friend WithEvents L_LineWidth As System.Windows.Forms.Label
    Friend WithEvents TB_LineWidth As nt.Controls.TextBox
    Friend WithEvents L_PageLength As System.Windows.Forms.Label
    Friend WithEvents TB_PageLength As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Translator = New System.Windows.Forms.Label
        LB_Translator = New System.Windows.Forms.ListBox
        CB_Allow8Dots = New System.Windows.Forms.CheckBox
        L_LineWidth = New System.Windows.Forms.Label
        TB_LineWidth = New nt.Controls.TextBox
        L_PageLength = New System.Windows.Forms.Label
        TB_PageLength = New nt.Controls.TextBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_Translator.Location = New System.Drawing.Point(8, 8)
        L_Translator.Name = "L_Translator"
        L_Translator.Size = New System.Drawing.Size(200, 20)
        L_Translator.Text = "braille &code:"
        LB_Translator.Location = New System.Drawing.Point(8, 28)
        LB_Translator.Name = "LB_Translator"
        LB_Translator.Size = New System.Drawing.Size(296, 66)
        LB_Translator.TabIndex = 0
        CB_Allow8Dots.Location = New System.Drawing.Point(8, 100)
        CB_Allow8Dots.Name = "CB_Allow8Dots"
        CB_Allow8Dots.Size = New System.Drawing.Size(280, 20)
        CB_Allow8Dots.TabIndex = 1
        CB_Allow8Dots.Text = "allow &8 dots"
        L_LineWidth.Location = New System.Drawing.Point(8, 126)
        L_LineWidth.Name = "L_LineWidth"
        L_LineWidth.Size = New System.Drawing.Size(120, 20)
        L_LineWidth.Text = "line &width:"
        TB_LineWidth.Location = New System.Drawing.Point(130, 126)
        TB_LineWidth.Name = "TB_LineWidth"
        TB_LineWidth.NumericEntry = True
        TB_LineWidth.Size = New System.Drawing.Size(50, 20)
        TB_LineWidth.TabIndex = 2
        L_PageLength.Location = New System.Drawing.Point(8, 152)
        L_PageLength.Name = "L_PageLength"
        L_PageLength.Size = New System.Drawing.Size(120, 20)
        L_PageLength.Text = "&lines per page:"
        TB_PageLength.Location = New System.Drawing.Point(130, 152)
        TB_PageLength.Name = "TB_PageLength"
        TB_PageLength.NumericEntry = True
        TB_PageLength.Size = New System.Drawing.Size(50, 20)
        TB_PageLength.TabIndex = 3
        BT_OK.Location = New System.Drawing.Point(32, 184)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 4
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 184)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 5
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 214)
        Controls.Add(L_Translator)
        Controls.Add(LB_Translator)
        Controls.Add(CB_Allow8Dots)
        Controls.Add(L_LineWidth)
        Controls.Add(TB_LineWidth)
        Controls.Add(L_PageLength)
        Controls.Add(TB_PageLength)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "BRF"
        Text = "braille document settings"
        ResumeLayout(False)
    End Sub
End Class
