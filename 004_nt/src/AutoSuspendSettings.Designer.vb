Partial Class AutoSuspendSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CB_AutoPowerOff As System.Windows.Forms.CheckBox
    Friend WithEvents L_Minutes As System.Windows.Forms.Label
    Friend WithEvents TB_Minutes As nt.Controls.TextBox
    Friend WithEvents CB_Beep As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CB_AutoPowerOff = New System.Windows.Forms.CheckBox
        Me.L_Minutes = New System.Windows.Forms.Label
        Me.TB_Minutes = New nt.Controls.TextBox
        Me.CB_Beep = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CB_AutoPowerOff
        '
        Me.CB_AutoPowerOff.Location = New System.Drawing.Point(3, 3)
        Me.CB_AutoPowerOff.Name = "CB_AutoPowerOff"
        Me.CB_AutoPowerOff.Size = New System.Drawing.Size(255, 20)
        Me.CB_AutoPowerOff.TabIndex = 0
        Me.CB_AutoPowerOff.Text = "switch off automatically"
        '
        'L_Minutes
        '
        Me.L_Minutes.Location = New System.Drawing.Point(3, 29)
        Me.L_Minutes.Name = "L_Minutes"
        Me.L_Minutes.Size = New System.Drawing.Size(120, 20)
        Me.L_Minutes.Text = "after minutes"
        '
        'TB_Minutes
        '
        Me.TB_Minutes.NumericEntry = True
        Me.TB_Minutes.Location = New System.Drawing.Point(130, 29)
        Me.TB_Minutes.Name = "TB_Minutes"
        Me.TB_Minutes.Size = New System.Drawing.Size(60, 20)
        Me.TB_Minutes.TabIndex = 2
        '
        'CB_Beep
        '
        Me.CB_Beep.Location = New System.Drawing.Point(3, 55)
        Me.CB_Beep.Name = "CB_Beep"
        Me.CB_Beep.Size = New System.Drawing.Size(255, 20)
        Me.CB_Beep.TabIndex = 3
        Me.CB_Beep.Text = "beep before switching off"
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
        'AutoSuspendSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Beep)
        Me.Controls.Add(Me.TB_Minutes)
        Me.Controls.Add(Me.L_Minutes)
        Me.Controls.Add(Me.CB_AutoPowerOff)
        Me.Name = "AutoSuspendSettings"
        Me.Text = "auto suspend"
        Me.ResumeLayout(False)

    End Sub
End Class
