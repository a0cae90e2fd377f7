Partial Class BatterySettings
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Voltage As System.Windows.Forms.Label
    Friend WithEvents L_Charge As System.Windows.Forms.Label
    Friend WithEvents L_Capacity As System.Windows.Forms.Label
    Friend WithEvents L_Current As System.Windows.Forms.Label
    Friend WithEvents TB_Voltage As nt.Controls.TextBox
    Friend WithEvents TB_Charge As nt.Controls.TextBox
    Friend WithEvents TB_Capacity As nt.Controls.TextBox
    Friend WithEvents TB_Current As nt.Controls.TextBox
    Friend WithEvents CB_BattEmpty As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Private WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CB_Charging As System.Windows.Forms.CheckBox
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Level As System.Windows.Forms.Label
    Friend WithEvents TB_Level As nt.Controls.TextBox
    Friend WithEvents TB_CalibrationStatus As nt.Controls.TextBox
    Friend WithEvents L_CalibrationStatus As System.Windows.Forms.Label
    Friend WithEvents CB_WriteLogfile As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Voltage = New System.Windows.Forms.Label()
        Me.L_Charge = New System.Windows.Forms.Label()
        Me.L_Capacity = New System.Windows.Forms.Label()
        Me.L_Current = New System.Windows.Forms.Label()
        Me.TB_Voltage = New nt.Controls.TextBox()
        Me.TB_Charge = New nt.Controls.TextBox()
        Me.TB_Capacity = New nt.Controls.TextBox()
        Me.TB_Current = New nt.Controls.TextBox()
        Me.CB_BattEmpty = New System.Windows.Forms.CheckBox()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.CB_Charging = New System.Windows.Forms.CheckBox()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.CB_WriteLogfile = New System.Windows.Forms.CheckBox()
        Me.L_Level = New System.Windows.Forms.Label()
        Me.TB_Level = New nt.Controls.TextBox()
        Me.TB_CalibrationStatus = New nt.Controls.TextBox()
        Me.L_CalibrationStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'L_Voltage
        '
        Me.L_Voltage.Location = New System.Drawing.Point(8, 62)
        Me.L_Voltage.Name = "L_Voltage"
        Me.L_Voltage.Size = New System.Drawing.Size(168, 17)
        Me.L_Voltage.Text = "Voltage (V)"
        '
        'L_Charge
        '
        Me.L_Charge.Location = New System.Drawing.Point(8, 22)
        Me.L_Charge.Name = "L_Charge"
        Me.L_Charge.Size = New System.Drawing.Size(168, 17)
        Me.L_Charge.Text = "Charge (mAh)"
        '
        'L_Capacity
        '
        Me.L_Capacity.Location = New System.Drawing.Point(8, 42)
        Me.L_Capacity.Name = "L_Capacity"
        Me.L_Capacity.Size = New System.Drawing.Size(168, 17)
        Me.L_Capacity.Text = "Capacity (mAh)"
        '
        'L_Current
        '
        Me.L_Current.Location = New System.Drawing.Point(8, 82)
        Me.L_Current.Name = "L_Current"
        Me.L_Current.Size = New System.Drawing.Size(168, 17)
        Me.L_Current.Text = "Current (mA)"
        '
        'TB_Voltage
        '
        Me.TB_Voltage.Location = New System.Drawing.Point(172, 62)
        Me.TB_Voltage.Name = "TB_Voltage"
        Me.TB_Voltage.ReadOnly = True
        Me.TB_Voltage.Size = New System.Drawing.Size(100, 20)
        Me.TB_Voltage.TabIndex = 8
        '
        'TB_Charge
        '
        Me.TB_Charge.Location = New System.Drawing.Point(172, 22)
        Me.TB_Charge.Name = "TB_Charge"
        Me.TB_Charge.ReadOnly = True
        Me.TB_Charge.Size = New System.Drawing.Size(100, 20)
        Me.TB_Charge.TabIndex = 7
        '
        'TB_Capacity
        '
        Me.TB_Capacity.Location = New System.Drawing.Point(172, 42)
        Me.TB_Capacity.Name = "TB_Capacity"
        Me.TB_Capacity.ReadOnly = True
        Me.TB_Capacity.Size = New System.Drawing.Size(100, 20)
        Me.TB_Capacity.TabIndex = 6
        '
        'TB_Current
        '
        Me.TB_Current.Enabled = False
        Me.TB_Current.Location = New System.Drawing.Point(172, 82)
        Me.TB_Current.Name = "TB_Current"
        Me.TB_Current.ReadOnly = True
        Me.TB_Current.Size = New System.Drawing.Size(100, 20)
        Me.TB_Current.TabIndex = 5
        '
        'CB_BattEmpty
        '
        Me.CB_BattEmpty.Enabled = False
        Me.CB_BattEmpty.Location = New System.Drawing.Point(8, 102)
        Me.CB_BattEmpty.Name = "CB_BattEmpty"
        Me.CB_BattEmpty.Size = New System.Drawing.Size(129, 20)
        Me.CB_BattEmpty.TabIndex = 4
        Me.CB_BattEmpty.Text = "Battery is empty"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(65, 190)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'CB_Charging
        '
        Me.CB_Charging.Enabled = False
        Me.CB_Charging.Location = New System.Drawing.Point(8, 118)
        Me.CB_Charging.Name = "CB_Charging"
        Me.CB_Charging.Size = New System.Drawing.Size(129, 20)
        Me.CB_Charging.TabIndex = 2
        Me.CB_Charging.Text = "Charging"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(152, 190)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 1
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_WriteLogfile
        '
        Me.CB_WriteLogfile.Location = New System.Drawing.Point(8, 164)
        Me.CB_WriteLogfile.Name = "CB_WriteLogfile"
        Me.CB_WriteLogfile.Size = New System.Drawing.Size(232, 20)
        Me.CB_WriteLogfile.TabIndex = 0
        Me.CB_WriteLogfile.Text = "write logfile"
        '
        'L_Level
        '
        Me.L_Level.Location = New System.Drawing.Point(8, 2)
        Me.L_Level.Name = "L_Level"
        Me.L_Level.Size = New System.Drawing.Size(100, 20)
        Me.L_Level.Text = "Battery level:"
        '
        'TB_Level
        '
        Me.TB_Level.Location = New System.Drawing.Point(172, 2)
        Me.TB_Level.Name = "TB_Level"
        Me.TB_Level.ReadOnly = True
        Me.TB_Level.Size = New System.Drawing.Size(100, 20)
        Me.TB_Level.TabIndex = 14
        '
        'TB_CalibrationStatus
        '
        Me.TB_CalibrationStatus.Enabled = False
        Me.TB_CalibrationStatus.Location = New System.Drawing.Point(172, 141)
        Me.TB_CalibrationStatus.Name = "TB_CalibrationStatus"
        Me.TB_CalibrationStatus.ReadOnly = True
        Me.TB_CalibrationStatus.Size = New System.Drawing.Size(100, 20)
        Me.TB_CalibrationStatus.TabIndex = 27
        '
        'L_CalibrationStatus
        '
        Me.L_CalibrationStatus.Location = New System.Drawing.Point(8, 141)
        Me.L_CalibrationStatus.Name = "L_CalibrationStatus"
        Me.L_CalibrationStatus.Size = New System.Drawing.Size(168, 17)
        Me.L_CalibrationStatus.Text = "Calibration status"
        '
        'BatterySettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(290, 213)
        Me.Controls.Add(Me.TB_CalibrationStatus)
        Me.Controls.Add(Me.L_CalibrationStatus)
        Me.Controls.Add(Me.TB_Level)
        Me.Controls.Add(Me.L_Level)
        Me.Controls.Add(Me.CB_WriteLogfile)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.CB_Charging)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_BattEmpty)
        Me.Controls.Add(Me.TB_Current)
        Me.Controls.Add(Me.TB_Capacity)
        Me.Controls.Add(Me.TB_Charge)
        Me.Controls.Add(Me.TB_Voltage)
        Me.Controls.Add(Me.L_Current)
        Me.Controls.Add(Me.L_Capacity)
        Me.Controls.Add(Me.L_Charge)
        Me.Controls.Add(Me.L_Voltage)
        Me.Name = "BatterySettings"
        Me.Text = "Battery"
        Me.ResumeLayout(False)

    End Sub
End Class
