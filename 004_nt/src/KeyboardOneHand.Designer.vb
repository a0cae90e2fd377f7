Partial Class KeyboardOneHand
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_B1 As System.Windows.Forms.Label
    Friend WithEvents LB_B1 As nt.Controls.ListBox
    Friend WithEvents L_B2 As System.Windows.Forms.Label
    Friend WithEvents LB_B2 As nt.Controls.ListBox
    Friend WithEvents L_B3 As System.Windows.Forms.Label
    Friend WithEvents LB_B3 As nt.Controls.ListBox
    Friend WithEvents L_B4 As System.Windows.Forms.Label
    Friend WithEvents LB_B4 As nt.Controls.ListBox
    Friend WithEvents L_B5 As System.Windows.Forms.Label
    Friend WithEvents LB_B5 As nt.Controls.ListBox
    Friend WithEvents L_B6 As System.Windows.Forms.Label
    Friend WithEvents LB_B6 As nt.Controls.ListBox
    Friend WithEvents L_B7 As System.Windows.Forms.Label
    Friend WithEvents LB_B7 As nt.Controls.ListBox
    Friend WithEvents L_B8 As System.Windows.Forms.Label
    Friend WithEvents LB_B8 As nt.Controls.ListBox
    Friend WithEvents L_B9 As System.Windows.Forms.Label
    Friend WithEvents LB_B9 As nt.Controls.ListBox
    Friend WithEvents L_B0 As System.Windows.Forms.Label
    Friend WithEvents LB_B0 As nt.Controls.ListBox
    Friend WithEvents L_Timeout As System.Windows.Forms.Label
    Friend WithEvents TB_Timeout As nt.Controls.TextBox
    Friend WithEvents L_Macros As System.Windows.Forms.Label
    Friend WithEvents TB_Macros As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_B1 = New System.Windows.Forms.Label
        Me.LB_B1 = New nt.Controls.ListBox
        Me.L_B2 = New System.Windows.Forms.Label
        Me.LB_B2 = New nt.Controls.ListBox
        Me.L_B3 = New System.Windows.Forms.Label
        Me.LB_B3 = New nt.Controls.ListBox
        Me.L_B4 = New System.Windows.Forms.Label
        Me.LB_B4 = New nt.Controls.ListBox
        Me.L_B5 = New System.Windows.Forms.Label
        Me.LB_B5 = New nt.Controls.ListBox
        Me.L_B6 = New System.Windows.Forms.Label
        Me.LB_B6 = New nt.Controls.ListBox
        Me.L_B7 = New System.Windows.Forms.Label
        Me.LB_B7 = New nt.Controls.ListBox
        Me.L_B8 = New System.Windows.Forms.Label
        Me.LB_B8 = New nt.Controls.ListBox
        Me.L_B9 = New System.Windows.Forms.Label
        Me.LB_B9 = New nt.Controls.ListBox
        Me.L_B0 = New System.Windows.Forms.Label
        Me.LB_B0 = New nt.Controls.ListBox
        Me.L_Timeout = New System.Windows.Forms.Label
        Me.TB_Timeout = New nt.Controls.TextBox
        Me.L_Macros = New System.Windows.Forms.Label
        Me.TB_Macros = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_B1
        '
        Me.L_B1.Location = New System.Drawing.Point(3, 3)
        Me.L_B1.Name = "L_B1"
        Me.L_B1.Size = New System.Drawing.Size(40, 20)
        Me.L_B1.Text = "key 1"
        '
        'LB_B1
        '
        Me.LB_B1.Location = New System.Drawing.Point(45, 3)
        Me.LB_B1.Name = "LB_B1"
        Me.LB_B1.Size = New System.Drawing.Size(90, 20)
        Me.LB_B1.TabIndex = 1
        '
        'L_B2
        '
        Me.L_B2.Location = New System.Drawing.Point(3, 29)
        Me.L_B2.Name = "L_B2"
        Me.L_B2.Size = New System.Drawing.Size(40, 20)
        Me.L_B2.Text = "key 2"
        '
        'LB_B2
        '
        Me.LB_B2.Location = New System.Drawing.Point(45, 29)
        Me.LB_B2.Name = "LB_B2"
        Me.LB_B2.Size = New System.Drawing.Size(90, 20)
        Me.LB_B2.TabIndex = 3
        '
        'L_B3
        '
        Me.L_B3.Location = New System.Drawing.Point(3, 55)
        Me.L_B3.Name = "L_B3"
        Me.L_B3.Size = New System.Drawing.Size(40, 20)
        Me.L_B3.Text = "key 3"
        '
        'LB_B3
        '
        Me.LB_B3.Location = New System.Drawing.Point(45, 55)
        Me.LB_B3.Name = "LB_B3"
        Me.LB_B3.Size = New System.Drawing.Size(90, 20)
        Me.LB_B3.TabIndex = 5
        '
        'L_B4
        '
        Me.L_B4.Location = New System.Drawing.Point(3, 81)
        Me.L_B4.Name = "L_B4"
        Me.L_B4.Size = New System.Drawing.Size(40, 20)
        Me.L_B4.Text = "key 4"
        '
        'LB_B4
        '
        Me.LB_B4.Location = New System.Drawing.Point(45, 81)
        Me.LB_B4.Name = "LB_B4"
        Me.LB_B4.Size = New System.Drawing.Size(90, 20)
        Me.LB_B4.TabIndex = 7
        '
        'L_B5
        '
        Me.L_B5.Location = New System.Drawing.Point(3, 107)
        Me.L_B5.Name = "L_B5"
        Me.L_B5.Size = New System.Drawing.Size(40, 20)
        Me.L_B5.Text = "key 5"
        '
        'LB_B5
        '
        Me.LB_B5.Location = New System.Drawing.Point(45, 107)
        Me.LB_B5.Name = "LB_B5"
        Me.LB_B5.Size = New System.Drawing.Size(90, 20)
        Me.LB_B5.TabIndex = 9
        '
        'L_B6
        '
        Me.L_B6.Location = New System.Drawing.Point(140, 3)
        Me.L_B6.Name = "L_B6"
        Me.L_B6.Size = New System.Drawing.Size(40, 20)
        Me.L_B6.Text = "key 6"
        '
        'LB_B6
        '
        Me.LB_B6.Location = New System.Drawing.Point(182, 3)
        Me.LB_B6.Name = "LB_B6"
        Me.LB_B6.Size = New System.Drawing.Size(90, 20)
        Me.LB_B6.TabIndex = 11
        '
        'L_B7
        '
        Me.L_B7.Location = New System.Drawing.Point(140, 29)
        Me.L_B7.Name = "L_B7"
        Me.L_B7.Size = New System.Drawing.Size(40, 20)
        Me.L_B7.Text = "key 7"
        '
        'LB_B7
        '
        Me.LB_B7.Location = New System.Drawing.Point(182, 29)
        Me.LB_B7.Name = "LB_B7"
        Me.LB_B7.Size = New System.Drawing.Size(90, 20)
        Me.LB_B7.TabIndex = 13
        '
        'L_B8
        '
        Me.L_B8.Location = New System.Drawing.Point(140, 55)
        Me.L_B8.Name = "L_B8"
        Me.L_B8.Size = New System.Drawing.Size(40, 20)
        Me.L_B8.Text = "key 8"
        '
        'LB_B8
        '
        Me.LB_B8.Location = New System.Drawing.Point(182, 55)
        Me.LB_B8.Name = "LB_B8"
        Me.LB_B8.Size = New System.Drawing.Size(90, 20)
        Me.LB_B8.TabIndex = 15
        '
        'L_B9
        '
        Me.L_B9.Location = New System.Drawing.Point(140, 81)
        Me.L_B9.Name = "L_B9"
        Me.L_B9.Size = New System.Drawing.Size(40, 20)
        Me.L_B9.Text = "key 9"
        '
        'LB_B9
        '
        Me.LB_B9.Location = New System.Drawing.Point(182, 81)
        Me.LB_B9.Name = "LB_B9"
        Me.LB_B9.Size = New System.Drawing.Size(90, 20)
        Me.LB_B9.TabIndex = 17
        '
        'L_B0
        '
        Me.L_B0.Location = New System.Drawing.Point(140, 107)
        Me.L_B0.Name = "L_B0"
        Me.L_B0.Size = New System.Drawing.Size(40, 20)
        Me.L_B0.Text = "key 0"
        '
        'LB_B0
        '
        Me.LB_B0.Location = New System.Drawing.Point(182, 107)
        Me.LB_B0.Name = "LB_B0"
        Me.LB_B0.Size = New System.Drawing.Size(90, 20)
        Me.LB_B0.TabIndex = 19
        '
        'L_Timeout
        '
        Me.L_Timeout.Location = New System.Drawing.Point(3, 133)
        Me.L_Timeout.Name = "L_Timeout"
        Me.L_Timeout.Size = New System.Drawing.Size(120, 20)
        Me.L_Timeout.Text = "timeout (ms)"
        '
        'TB_Timeout
        '
        Me.TB_Timeout.NumericEntry = True
        Me.TB_Timeout.Location = New System.Drawing.Point(130, 133)
        Me.TB_Timeout.Name = "TB_Timeout"
        Me.TB_Timeout.Size = New System.Drawing.Size(60, 20)
        Me.TB_Timeout.TabIndex = 21
        '
        'L_Macros
        '
        Me.L_Macros.Location = New System.Drawing.Point(3, 159)
        Me.L_Macros.Name = "L_Macros"
        Me.L_Macros.Size = New System.Drawing.Size(120, 20)
        Me.L_Macros.Text = "macros"
        '
        'TB_Macros
        '
        Me.TB_Macros.Location = New System.Drawing.Point(130, 159)
        Me.TB_Macros.Name = "TB_Macros"
        Me.TB_Macros.Size = New System.Drawing.Size(140, 20)
        Me.TB_Macros.TabIndex = 23
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 190)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 24
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 190)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 25
        Me.BT_Cancel.Text = "cancel"
        '
        'KeyboardOneHand
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 220)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Macros)
        Me.Controls.Add(Me.L_Macros)
        Me.Controls.Add(Me.TB_Timeout)
        Me.Controls.Add(Me.L_Timeout)
        Me.Controls.Add(Me.LB_B0)
        Me.Controls.Add(Me.L_B0)
        Me.Controls.Add(Me.LB_B9)
        Me.Controls.Add(Me.L_B9)
        Me.Controls.Add(Me.LB_B8)
        Me.Controls.Add(Me.L_B8)
        Me.Controls.Add(Me.LB_B7)
        Me.Controls.Add(Me.L_B7)
        Me.Controls.Add(Me.LB_B6)
        Me.Controls.Add(Me.L_B6)
        Me.Controls.Add(Me.LB_B5)
        Me.Controls.Add(Me.L_B5)
        Me.Controls.Add(Me.LB_B4)
        Me.Controls.Add(Me.L_B4)
        Me.Controls.Add(Me.LB_B3)
        Me.Controls.Add(Me.L_B3)
        Me.Controls.Add(Me.LB_B2)
        Me.Controls.Add(Me.L_B2)
        Me.Controls.Add(Me.LB_B1)
        Me.Controls.Add(Me.L_B1)
        Me.Name = "KeyboardOneHand"
        Me.Text = "one-hand settings"
        Me.ResumeLayout(False)

    End Sub
End Class
