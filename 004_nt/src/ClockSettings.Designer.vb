Partial Class ClockSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Time As System.Windows.Forms.Label
    Friend WithEvents TB_Time As nt.Controls.TextBox
    Friend WithEvents L_Date As System.Windows.Forms.Label
    Friend WithEvents TB_Date As nt.Controls.TextBox
    Friend WithEvents L_TimePattern As System.Windows.Forms.Label
    Friend WithEvents TB_TimePattern As nt.Controls.TextBox
    Friend WithEvents L_DatePattern As System.Windows.Forms.Label
    Friend WithEvents TB_DatePattern As nt.Controls.TextBox
    Friend WithEvents CB_LongTime As System.Windows.Forms.CheckBox
    Friend WithEvents CB_LongDate As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Time = New System.Windows.Forms.Label
        Me.TB_Time = New nt.Controls.TextBox
        Me.L_Date = New System.Windows.Forms.Label
        Me.TB_Date = New nt.Controls.TextBox
        Me.L_TimePattern = New System.Windows.Forms.Label
        Me.TB_TimePattern = New nt.Controls.TextBox
        Me.L_DatePattern = New System.Windows.Forms.Label
        Me.TB_DatePattern = New nt.Controls.TextBox
        Me.CB_LongTime = New System.Windows.Forms.CheckBox
        Me.CB_LongDate = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Time
        '
        Me.L_Time.Location = New System.Drawing.Point(3, 3)
        Me.L_Time.Name = "L_Time"
        Me.L_Time.Size = New System.Drawing.Size(120, 20)
        Me.L_Time.Text = "time"
        '
        'TB_Time
        '
        Me.TB_Time.Location = New System.Drawing.Point(130, 3)
        Me.TB_Time.Name = "TB_Time"
        Me.TB_Time.Size = New System.Drawing.Size(100, 20)
        Me.TB_Time.TabIndex = 1
        '
        'L_Date
        '
        Me.L_Date.Location = New System.Drawing.Point(3, 29)
        Me.L_Date.Name = "L_Date"
        Me.L_Date.Size = New System.Drawing.Size(120, 20)
        Me.L_Date.Text = "date"
        '
        'TB_Date
        '
        Me.TB_Date.Location = New System.Drawing.Point(130, 29)
        Me.TB_Date.Name = "TB_Date"
        Me.TB_Date.Size = New System.Drawing.Size(100, 20)
        Me.TB_Date.TabIndex = 3
        '
        'L_TimePattern
        '
        Me.L_TimePattern.Location = New System.Drawing.Point(3, 55)
        Me.L_TimePattern.Name = "L_TimePattern"
        Me.L_TimePattern.Size = New System.Drawing.Size(120, 20)
        Me.L_TimePattern.Text = "time pattern"
        '
        'TB_TimePattern
        '
        Me.TB_TimePattern.Location = New System.Drawing.Point(130, 55)
        Me.TB_TimePattern.Name = "TB_TimePattern"
        Me.TB_TimePattern.Size = New System.Drawing.Size(100, 20)
        Me.TB_TimePattern.TabIndex = 5
        '
        'L_DatePattern
        '
        Me.L_DatePattern.Location = New System.Drawing.Point(3, 81)
        Me.L_DatePattern.Name = "L_DatePattern"
        Me.L_DatePattern.Size = New System.Drawing.Size(120, 20)
        Me.L_DatePattern.Text = "date pattern"
        '
        'TB_DatePattern
        '
        Me.TB_DatePattern.Location = New System.Drawing.Point(130, 81)
        Me.TB_DatePattern.Name = "TB_DatePattern"
        Me.TB_DatePattern.Size = New System.Drawing.Size(100, 20)
        Me.TB_DatePattern.TabIndex = 7
        '
        'CB_LongTime
        '
        Me.CB_LongTime.Location = New System.Drawing.Point(3, 107)
        Me.CB_LongTime.Name = "CB_LongTime"
        Me.CB_LongTime.Size = New System.Drawing.Size(255, 20)
        Me.CB_LongTime.TabIndex = 8
        Me.CB_LongTime.Text = "announce time with seconds"
        '
        'CB_LongDate
        '
        Me.CB_LongDate.Location = New System.Drawing.Point(3, 133)
        Me.CB_LongDate.Name = "CB_LongDate"
        Me.CB_LongDate.Size = New System.Drawing.Size(255, 20)
        Me.CB_LongDate.TabIndex = 9
        Me.CB_LongDate.Text = "announce date with weekday"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 170)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 10
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 170)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 11
        Me.BT_Cancel.Text = "cancel"
        '
        'ClockSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_LongDate)
        Me.Controls.Add(Me.CB_LongTime)
        Me.Controls.Add(Me.TB_DatePattern)
        Me.Controls.Add(Me.L_DatePattern)
        Me.Controls.Add(Me.TB_TimePattern)
        Me.Controls.Add(Me.L_TimePattern)
        Me.Controls.Add(Me.TB_Date)
        Me.Controls.Add(Me.L_Date)
        Me.Controls.Add(Me.TB_Time)
        Me.Controls.Add(Me.L_Time)
        Me.Name = "ClockSettings"
        Me.Text = "date and time"
        Me.ResumeLayout(False)

    End Sub
End Class
