Partial Class MessageSettings

    Inherits System.Windows.Forms.Form

#Region " Windows-Forms-Designer"

    'The form overrides the dispose method to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Friend WithEvents L_Timeout As Label
    Friend WithEvents TB_Timeout As nt.Controls.TextBox
    Friend WithEvents CB_timeout As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Hints As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Timeout = New System.Windows.Forms.Label
        Me.TB_Timeout = New nt.Controls.TextBox
        Me.CB_timeout = New System.Windows.Forms.CheckBox
        Me.CB_Hints = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 153)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 153)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Timeout
        '
        Me.L_Timeout.Location = New System.Drawing.Point(10, 105)
        Me.L_Timeout.Name = "L_Timeout"
        Me.L_Timeout.Size = New System.Drawing.Size(100, 20)
        Me.L_Timeout.Text = "timeout:"
        '
        'TB_Timeout
        '
        Me.TB_Timeout.Location = New System.Drawing.Point(140, 105)
        Me.TB_Timeout.Name = "TB_Timeout"
        Me.TB_Timeout.NumericEntry = True
        Me.TB_Timeout.Size = New System.Drawing.Size(100, 23)
        Me.TB_Timeout.TabIndex = 15
        '
        'CB_timeout
        '
        Me.CB_timeout.Location = New System.Drawing.Point(10, 63)
        Me.CB_timeout.Name = "CB_timeout"
        Me.CB_timeout.Size = New System.Drawing.Size(255, 20)
        Me.CB_timeout.TabIndex = 21
        Me.CB_timeout.Text = "hide after timeout"
        '
        'CB_Hints
        '
        Me.CB_Hints.Location = New System.Drawing.Point(10, 16)
        Me.CB_Hints.Name = "CB_Hints"
        Me.CB_Hints.Size = New System.Drawing.Size(255, 20)
        Me.CB_Hints.TabIndex = 26
        Me.CB_Hints.Text = "show hints"
        '
        'MessageSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(276, 200)
        Me.Controls.Add(Me.CB_Hints)
        Me.Controls.Add(Me.CB_timeout)
        Me.Controls.Add(Me.TB_Timeout)
        Me.Controls.Add(Me.L_Timeout)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "MessageSettings"
        Me.Text = "Message Settings"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
