Partial Public Class Position
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Pos As System.Windows.Forms.Label
    Friend WithEvents TB_Pos As nt.Controls.TextBox
    Friend WithEvents L_Percent As System.Windows.Forms.Label
    Friend WithEvents TB_Percent As nt.Controls.TextBox
    Friend WithEvents L_Page As System.Windows.Forms.Label
    Friend WithEvents TB_Page As nt.Controls.TextBox
    Friend WithEvents L_Line As System.Windows.Forms.Label
    Friend WithEvents TB_Line As nt.Controls.TextBox
    Friend WithEvents L_Column As System.Windows.Forms.Label
    Friend WithEvents TB_Column As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        L_Pos = New System.Windows.Forms.Label
        TB_Pos = New nt.Controls.TextBox
        L_Percent = New System.Windows.Forms.Label
        TB_Percent = New nt.Controls.TextBox
        L_Page = New System.Windows.Forms.Label
        TB_Page = New nt.Controls.TextBox
        L_Line = New System.Windows.Forms.Label
        TB_Line = New nt.Controls.TextBox
        L_Column = New System.Windows.Forms.Label
        TB_Column = New nt.Controls.TextBox
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        SuspendLayout()
        L_Pos.Location = New System.Drawing.Point(8, 8)
        L_Pos.Name = "L_Pos"
        L_Pos.Size = New System.Drawing.Size(90, 20)
        L_Pos.Text = "&position:"
        TB_Pos.Location = New System.Drawing.Point(100, 8)
        TB_Pos.Name = "TB_Pos"
        TB_Pos.NumericEntry = True
        TB_Pos.Size = New System.Drawing.Size(80, 20)
        TB_Pos.TabIndex = 0
        L_Percent.Location = New System.Drawing.Point(8, 34)
        L_Percent.Name = "L_Percent"
        L_Percent.Size = New System.Drawing.Size(90, 20)
        L_Percent.Text = "p&ercent:"
        TB_Percent.Location = New System.Drawing.Point(100, 34)
        TB_Percent.Name = "TB_Percent"
        TB_Percent.NumericEntry = True
        TB_Percent.Size = New System.Drawing.Size(80, 20)
        TB_Percent.TabIndex = 1
        L_Page.Location = New System.Drawing.Point(8, 60)
        L_Page.Name = "L_Page"
        L_Page.Size = New System.Drawing.Size(90, 20)
        L_Page.Text = "p&age:"
        TB_Page.Location = New System.Drawing.Point(100, 60)
        TB_Page.Name = "TB_Page"
        TB_Page.NumericEntry = True
        TB_Page.Size = New System.Drawing.Size(80, 20)
        TB_Page.TabIndex = 2
        L_Line.Location = New System.Drawing.Point(8, 86)
        L_Line.Name = "L_Line"
        L_Line.Size = New System.Drawing.Size(90, 20)
        L_Line.Text = "&line:"
        TB_Line.Location = New System.Drawing.Point(100, 86)
        TB_Line.Name = "TB_Line"
        TB_Line.NumericEntry = True
        TB_Line.Size = New System.Drawing.Size(80, 20)
        TB_Line.TabIndex = 3
        L_Column.Location = New System.Drawing.Point(8, 112)
        L_Column.Name = "L_Column"
        L_Column.Size = New System.Drawing.Size(90, 20)
        L_Column.Text = "&column:"
        TB_Column.Location = New System.Drawing.Point(100, 112)
        TB_Column.Name = "TB_Column"
        TB_Column.NumericEntry = True
        TB_Column.Size = New System.Drawing.Size(80, 20)
        TB_Column.TabIndex = 4
        BT_OK.Location = New System.Drawing.Point(32, 144)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 5
        BT_OK.Text = "OK"
        BT_Cancel.Location = New System.Drawing.Point(180, 144)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 6
        BT_Cancel.Text = "cancel"
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(312, 174)
        Controls.Add(L_Pos)
        Controls.Add(TB_Pos)
        Controls.Add(L_Percent)
        Controls.Add(TB_Percent)
        Controls.Add(L_Page)
        Controls.Add(TB_Page)
        Controls.Add(L_Line)
        Controls.Add(TB_Line)
        Controls.Add(L_Column)
        Controls.Add(TB_Column)
        Controls.Add(BT_OK)
        Controls.Add(BT_Cancel)
        Name = "Position"
        Text = "position in text"
        ResumeLayout(False)
    End Sub
End Class
