Partial Public Class ZipDlg
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As nt.Controls.TextBox
    Friend WithEvents L_Password As System.Windows.Forms.Label
    Friend WithEvents TB_Password As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New nt.Controls.TextBox
        Me.L_Password = New System.Windows.Forms.Label
        Me.TB_Password = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(10, 10)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(80, 20)
        Me.L_Name.Text = "zip file"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(100, 10)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(160, 20)
        Me.TB_Name.TabIndex = 0
        Me.TB_Name.Text = ""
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
        Me.TB_Password.TabIndex = 1
        Me.TB_Password.Text = ""
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 70)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 70)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'ZipDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 110)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Password)
        Me.Controls.Add(Me.L_Password)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "ZipDlg"
        Me.Text = "zip"
        Me.ResumeLayout(False)

    End Sub
End Class
