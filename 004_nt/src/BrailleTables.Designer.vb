Partial Class BrailleTables
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_U2B As System.Windows.Forms.Label
    Friend WithEvents LB_U2B As nt.Controls.ListBox
    Friend WithEvents L_B2U As System.Windows.Forms.Label
    Friend WithEvents LB_B2U As nt.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_U2B = New System.Windows.Forms.Label
        Me.LB_U2B = New nt.Controls.ListBox
        Me.L_B2U = New System.Windows.Forms.Label
        Me.LB_B2U = New nt.Controls.ListBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_U2B
        '
        Me.L_U2B.Location = New System.Drawing.Point(3, 3)
        Me.L_U2B.Name = "L_U2B"
        Me.L_U2B.Size = New System.Drawing.Size(120, 20)
        Me.L_U2B.Text = "text to braille"
        '
        'LB_U2B
        '
        Me.LB_U2B.Location = New System.Drawing.Point(130, 3)
        Me.LB_U2B.Name = "LB_U2B"
        Me.LB_U2B.Size = New System.Drawing.Size(140, 20)
        Me.LB_U2B.TabIndex = 1
        '
        'L_B2U
        '
        Me.L_B2U.Location = New System.Drawing.Point(3, 29)
        Me.L_B2U.Name = "L_B2U"
        Me.L_B2U.Size = New System.Drawing.Size(120, 20)
        Me.L_B2U.Text = "braille to text"
        '
        'LB_B2U
        '
        Me.LB_B2U.Location = New System.Drawing.Point(130, 29)
        Me.LB_B2U.Name = "LB_B2U"
        Me.LB_B2U.Size = New System.Drawing.Size(140, 20)
        Me.LB_B2U.TabIndex = 3
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'BrailleTables
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_B2U)
        Me.Controls.Add(Me.L_B2U)
        Me.Controls.Add(Me.LB_U2B)
        Me.Controls.Add(Me.L_U2B)
        Me.Name = "BrailleTables"
        Me.Text = "braille tables"
        Me.ResumeLayout(False)

    End Sub
End Class
