Partial Class Versions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TB_Versions As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TB_Versions = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TB_Versions
        '
        Me.TB_Versions.Multiline = True
        Me.TB_Versions.ReadOnly = True
        Me.TB_Versions.Location = New System.Drawing.Point(3, 3)
        Me.TB_Versions.Name = "TB_Versions"
        Me.TB_Versions.Size = New System.Drawing.Size(268, 140)
        Me.TB_Versions.TabIndex = 0
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(100, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'Versions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Versions)
        Me.Name = "Versions"
        Me.Text = "versions"
        Me.ResumeLayout(False)

    End Sub
End Class
