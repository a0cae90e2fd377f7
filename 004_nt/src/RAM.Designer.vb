Partial Class RAM
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TB_Memory As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TB_Memory = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TB_Memory
        '
        Me.TB_Memory.Multiline = True
        Me.TB_Memory.ReadOnly = True
        Me.TB_Memory.Location = New System.Drawing.Point(3, 3)
        Me.TB_Memory.Name = "TB_Memory"
        Me.TB_Memory.Size = New System.Drawing.Size(268, 140)
        Me.TB_Memory.TabIndex = 0
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(100, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'RAM
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Memory)
        Me.Name = "RAM"
        Me.Text = "memory"
        Me.ResumeLayout(False)

    End Sub
End Class
