Partial Public Class PasswordDlg
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_File As System.Windows.Forms.Label
    Friend WithEvents L_Password As System.Windows.Forms.Label
    Friend WithEvents TB_Password As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Skip As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_File = New System.Windows.Forms.Label
        Me.L_Password = New System.Windows.Forms.Label
        Me.TB_Password = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Skip = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_File
        '
        Me.L_File.Location = New System.Drawing.Point(10, 10)
        Me.L_File.Name = "L_File"
        Me.L_File.Size = New System.Drawing.Size(250, 20)
        Me.L_File.Text = ""
        '
        'L_Password
        '
        Me.L_Password.Location = New System.Drawing.Point(10, 40)
        Me.L_Password.Name = "L_Password"
        Me.L_Password.Size = New System.Drawing.Size(80, 20)
        Me.L_Password.Text = "password"
        '
        'TB_Password
        '
        Me.TB_Password.Location = New System.Drawing.Point(100, 40)
        Me.TB_Password.Name = "TB_Password"
        Me.TB_Password.Size = New System.Drawing.Size(160, 20)
        Me.TB_Password.TabIndex = 0
        Me.TB_Password.Text = ""
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(10, 70)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Skip
        '
        Me.BT_Skip.Location = New System.Drawing.Point(95, 70)
        Me.BT_Skip.Name = "BT_Skip"
        Me.BT_Skip.Size = New System.Drawing.Size(72, 20)
        Me.BT_Skip.TabIndex = 2
        Me.BT_Skip.Text = "skip"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(180, 70)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'PasswordDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 110)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_Skip)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Password)
        Me.Controls.Add(Me.L_Password)
        Me.Controls.Add(Me.L_File)
        Me.Name = "PasswordDlg"
        Me.Text = "password"
        Me.ResumeLayout(False)

    End Sub
End Class
