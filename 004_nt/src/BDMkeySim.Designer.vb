Partial Class BDMkeySim
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Device As System.Windows.Forms.Label
    Friend WithEvents L_BrlSimProfile As System.Windows.Forms.Label
    Friend WithEvents LB_BrlSimProfile As nt.Controls.ListBox
    Friend WithEvents L_BrlSimDelay As System.Windows.Forms.Label
    Friend WithEvents TB_BrlSimDelay As nt.Controls.TextBox
    Friend WithEvents L_BrlSimMaxsize As System.Windows.Forms.Label
    Friend WithEvents TB_BrlSimMaxsize As nt.Controls.TextBox
    Friend WithEvents L_HidSimKbdLayout As System.Windows.Forms.Label
    Friend WithEvents LB_HidSimKbdLayout As nt.Controls.ListBox
    Friend WithEvents L_HidSimDelay As System.Windows.Forms.Label
    Friend WithEvents TB_HidSimDelay As nt.Controls.TextBox
    Friend WithEvents L_HidSimMaxsize As System.Windows.Forms.Label
    Friend WithEvents TB_HidSimMaxsize As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Device = New System.Windows.Forms.Label
        Me.L_BrlSimProfile = New System.Windows.Forms.Label
        Me.LB_BrlSimProfile = New nt.Controls.ListBox
        Me.L_BrlSimDelay = New System.Windows.Forms.Label
        Me.TB_BrlSimDelay = New nt.Controls.TextBox
        Me.L_BrlSimMaxsize = New System.Windows.Forms.Label
        Me.TB_BrlSimMaxsize = New nt.Controls.TextBox
        Me.L_HidSimKbdLayout = New System.Windows.Forms.Label
        Me.LB_HidSimKbdLayout = New nt.Controls.ListBox
        Me.L_HidSimDelay = New System.Windows.Forms.Label
        Me.TB_HidSimDelay = New nt.Controls.TextBox
        Me.L_HidSimMaxsize = New System.Windows.Forms.Label
        Me.TB_HidSimMaxsize = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Device
        '
        Me.L_Device.Location = New System.Drawing.Point(3, 3)
        Me.L_Device.Name = "L_Device"
        Me.L_Device.Size = New System.Drawing.Size(268, 20)
        Me.L_Device.Text = ""
        '
        'L_BrlSimProfile
        '
        Me.L_BrlSimProfile.Location = New System.Drawing.Point(3, 29)
        Me.L_BrlSimProfile.Name = "L_BrlSimProfile"
        Me.L_BrlSimProfile.Size = New System.Drawing.Size(120, 20)
        Me.L_BrlSimProfile.Text = "braille profile"
        '
        'LB_BrlSimProfile
        '
        Me.LB_BrlSimProfile.Location = New System.Drawing.Point(130, 29)
        Me.LB_BrlSimProfile.Name = "LB_BrlSimProfile"
        Me.LB_BrlSimProfile.Size = New System.Drawing.Size(140, 20)
        Me.LB_BrlSimProfile.TabIndex = 2
        '
        'L_BrlSimDelay
        '
        Me.L_BrlSimDelay.Location = New System.Drawing.Point(3, 55)
        Me.L_BrlSimDelay.Name = "L_BrlSimDelay"
        Me.L_BrlSimDelay.Size = New System.Drawing.Size(120, 20)
        Me.L_BrlSimDelay.Text = "braille delay (ms)"
        '
        'TB_BrlSimDelay
        '
        Me.TB_BrlSimDelay.NumericEntry = True
        Me.TB_BrlSimDelay.Location = New System.Drawing.Point(130, 55)
        Me.TB_BrlSimDelay.Name = "TB_BrlSimDelay"
        Me.TB_BrlSimDelay.Size = New System.Drawing.Size(60, 20)
        Me.TB_BrlSimDelay.TabIndex = 4
        '
        'L_BrlSimMaxsize
        '
        Me.L_BrlSimMaxsize.Location = New System.Drawing.Point(3, 81)
        Me.L_BrlSimMaxsize.Name = "L_BrlSimMaxsize"
        Me.L_BrlSimMaxsize.Size = New System.Drawing.Size(120, 20)
        Me.L_BrlSimMaxsize.Text = "braille max. size"
        '
        'TB_BrlSimMaxsize
        '
        Me.TB_BrlSimMaxsize.NumericEntry = True
        Me.TB_BrlSimMaxsize.Location = New System.Drawing.Point(130, 81)
        Me.TB_BrlSimMaxsize.Name = "TB_BrlSimMaxsize"
        Me.TB_BrlSimMaxsize.Size = New System.Drawing.Size(60, 20)
        Me.TB_BrlSimMaxsize.TabIndex = 6
        '
        'L_HidSimKbdLayout
        '
        Me.L_HidSimKbdLayout.Location = New System.Drawing.Point(3, 107)
        Me.L_HidSimKbdLayout.Name = "L_HidSimKbdLayout"
        Me.L_HidSimKbdLayout.Size = New System.Drawing.Size(120, 20)
        Me.L_HidSimKbdLayout.Text = "HID layout"
        '
        'LB_HidSimKbdLayout
        '
        Me.LB_HidSimKbdLayout.Location = New System.Drawing.Point(130, 107)
        Me.LB_HidSimKbdLayout.Name = "LB_HidSimKbdLayout"
        Me.LB_HidSimKbdLayout.Size = New System.Drawing.Size(140, 20)
        Me.LB_HidSimKbdLayout.TabIndex = 8
        '
        'L_HidSimDelay
        '
        Me.L_HidSimDelay.Location = New System.Drawing.Point(3, 133)
        Me.L_HidSimDelay.Name = "L_HidSimDelay"
        Me.L_HidSimDelay.Size = New System.Drawing.Size(120, 20)
        Me.L_HidSimDelay.Text = "HID delay (ms)"
        '
        'TB_HidSimDelay
        '
        Me.TB_HidSimDelay.NumericEntry = True
        Me.TB_HidSimDelay.Location = New System.Drawing.Point(130, 133)
        Me.TB_HidSimDelay.Name = "TB_HidSimDelay"
        Me.TB_HidSimDelay.Size = New System.Drawing.Size(60, 20)
        Me.TB_HidSimDelay.TabIndex = 10
        '
        'L_HidSimMaxsize
        '
        Me.L_HidSimMaxsize.Location = New System.Drawing.Point(3, 159)
        Me.L_HidSimMaxsize.Name = "L_HidSimMaxsize"
        Me.L_HidSimMaxsize.Size = New System.Drawing.Size(120, 20)
        Me.L_HidSimMaxsize.Text = "HID max. size"
        '
        'TB_HidSimMaxsize
        '
        Me.TB_HidSimMaxsize.NumericEntry = True
        Me.TB_HidSimMaxsize.Location = New System.Drawing.Point(130, 159)
        Me.TB_HidSimMaxsize.Name = "TB_HidSimMaxsize"
        Me.TB_HidSimMaxsize.Size = New System.Drawing.Size(60, 20)
        Me.TB_HidSimMaxsize.TabIndex = 12
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 190)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 13
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 190)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 14
        Me.BT_Cancel.Text = "cancel"
        '
        'BDMkeySim
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 220)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_HidSimMaxsize)
        Me.Controls.Add(Me.L_HidSimMaxsize)
        Me.Controls.Add(Me.TB_HidSimDelay)
        Me.Controls.Add(Me.L_HidSimDelay)
        Me.Controls.Add(Me.LB_HidSimKbdLayout)
        Me.Controls.Add(Me.L_HidSimKbdLayout)
        Me.Controls.Add(Me.TB_BrlSimMaxsize)
        Me.Controls.Add(Me.L_BrlSimMaxsize)
        Me.Controls.Add(Me.TB_BrlSimDelay)
        Me.Controls.Add(Me.L_BrlSimDelay)
        Me.Controls.Add(Me.LB_BrlSimProfile)
        Me.Controls.Add(Me.L_BrlSimProfile)
        Me.Controls.Add(Me.L_Device)
        Me.Name = "BDMkeySim"
        Me.Text = "KeySim properties"
        Me.ResumeLayout(False)

    End Sub
End Class
