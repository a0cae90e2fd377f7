Partial Public Class Progress
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Zipfile As System.Windows.Forms.Label
    Friend WithEvents L_File As System.Windows.Forms.Label
    Friend WithEvents L_Progress As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents Tmr As System.Windows.Forms.Timer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Zipfile = New System.Windows.Forms.Label
        Me.L_File = New System.Windows.Forms.Label
        Me.L_Progress = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.Tmr = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'Tmr
        '
        Me.Tmr.Interval = 500
        '
        'L_Zipfile
        '
        Me.L_Zipfile.Location = New System.Drawing.Point(10, 10)
        Me.L_Zipfile.Name = "L_Zipfile"
        Me.L_Zipfile.Size = New System.Drawing.Size(250, 20)
        Me.L_Zipfile.Text = ""
        '
        'L_File
        '
        Me.L_File.Location = New System.Drawing.Point(10, 40)
        Me.L_File.Name = "L_File"
        Me.L_File.Size = New System.Drawing.Size(250, 20)
        Me.L_File.Text = ""
        '
        'L_Progress
        '
        Me.L_Progress.Location = New System.Drawing.Point(10, 70)
        Me.L_Progress.Name = "L_Progress"
        Me.L_Progress.Size = New System.Drawing.Size(250, 20)
        Me.L_Progress.Text = ""
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 100)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 0
        Me.BT_OK.Text = "OK"
        '
        'Progress
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 140)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.L_Progress)
        Me.Controls.Add(Me.L_File)
        Me.Controls.Add(Me.L_Zipfile)
        Me.Name = "Progress"
        Me.Text = "zip progress"
        Me.ResumeLayout(False)

    End Sub
End Class
