Namespace StandardDialogs
    Partial Public Class PrintText
        Inherits System.Windows.Forms.Form
        Friend WithEvents RB_Marked As System.Windows.Forms.RadioButton
        Friend WithEvents RB_Page As System.Windows.Forms.RadioButton
        Friend WithEvents RB_All As System.Windows.Forms.RadioButton
        Friend WithEvents BT_OK As System.Windows.Forms.Button
        Friend WithEvents BT_Cancel As System.Windows.Forms.Button

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            RB_Marked = New System.Windows.Forms.RadioButton
            RB_Page = New System.Windows.Forms.RadioButton
            RB_All = New System.Windows.Forms.RadioButton
            BT_OK = New System.Windows.Forms.Button
            BT_Cancel = New System.Windows.Forms.Button
            SuspendLayout()
            RB_Marked.Location = New System.Drawing.Point(8, 8)
            RB_Marked.Name = "RB_Marked"
            RB_Marked.Size = New System.Drawing.Size(200, 20)
            RB_Marked.TabIndex = 0
            RB_Marked.Text = "&marked text"
            RB_Page.Location = New System.Drawing.Point(8, 30)
            RB_Page.Name = "RB_Page"
            RB_Page.Size = New System.Drawing.Size(200, 20)
            RB_Page.TabIndex = 1
            RB_Page.Text = "current &page"
            RB_All.Location = New System.Drawing.Point(8, 52)
            RB_All.Name = "RB_All"
            RB_All.Size = New System.Drawing.Size(200, 20)
            RB_All.TabIndex = 2
            RB_All.Text = "&all pages"
            BT_OK.Location = New System.Drawing.Point(32, 84)
            BT_OK.Name = "BT_OK"
            BT_OK.Size = New System.Drawing.Size(72, 20)
            BT_OK.TabIndex = 3
            BT_OK.Text = "OK"
            BT_Cancel.Location = New System.Drawing.Point(180, 84)
            BT_Cancel.Name = "BT_Cancel"
            BT_Cancel.Size = New System.Drawing.Size(72, 20)
            BT_Cancel.TabIndex = 4
            BT_Cancel.Text = "cancel"
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
            ClientSize = New System.Drawing.Size(312, 114)
            Controls.Add(RB_Marked)
            Controls.Add(RB_Page)
            Controls.Add(RB_All)
            Controls.Add(BT_OK)
            Controls.Add(BT_Cancel)
            Name = "PrintText"
            Text = "print"
            ResumeLayout(False)
        End Sub
    End Class
End Namespace
