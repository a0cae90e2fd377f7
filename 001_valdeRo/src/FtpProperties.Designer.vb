Partial Public Class FtpProperties
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As nt.Controls.TextBox
    Friend WithEvents L_Host As System.Windows.Forms.Label
    Friend WithEvents TB_Host As nt.Controls.TextBox
    Friend WithEvents L_Port As System.Windows.Forms.Label
    Friend WithEvents TB_Port As nt.Controls.TextBox
    Friend WithEvents L_User As System.Windows.Forms.Label
    Friend WithEvents TB_User As nt.Controls.TextBox
    Friend WithEvents L_Password As System.Windows.Forms.Label
    Friend WithEvents TB_Password As nt.Controls.TextBox
    Friend WithEvents L_Folder As System.Windows.Forms.Label
    Friend WithEvents TB_Folder As nt.Controls.TextBox
    Friend WithEvents CB_Dropbox As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New nt.Controls.TextBox
        Me.L_Host = New System.Windows.Forms.Label
        Me.TB_Host = New nt.Controls.TextBox
        Me.L_Port = New System.Windows.Forms.Label
        Me.TB_Port = New nt.Controls.TextBox
        Me.L_User = New System.Windows.Forms.Label
        Me.TB_User = New nt.Controls.TextBox
        Me.L_Password = New System.Windows.Forms.Label
        Me.TB_Password = New nt.Controls.TextBox
        Me.L_Folder = New System.Windows.Forms.Label
        Me.TB_Folder = New nt.Controls.TextBox
        Me.CB_Dropbox = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(10, 10)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(80, 20)
        Me.L_Name.Text = "name"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(100, 10)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(160, 20)
        Me.TB_Name.TabIndex = 0
        Me.TB_Name.Text = ""
        '
        'L_Host
        '
        Me.L_Host.Location = New System.Drawing.Point(10, 40)
        Me.L_Host.Name = "L_Host"
        Me.L_Host.Size = New System.Drawing.Size(80, 20)
        Me.L_Host.Text = "server"
        '
        'TB_Host
        '
        Me.TB_Host.Location = New System.Drawing.Point(100, 40)
        Me.TB_Host.Name = "TB_Host"
        Me.TB_Host.Size = New System.Drawing.Size(160, 20)
        Me.TB_Host.TabIndex = 1
        Me.TB_Host.Text = ""
        '
        'L_Port
        '
        Me.L_Port.Location = New System.Drawing.Point(10, 70)
        Me.L_Port.Name = "L_Port"
        Me.L_Port.Size = New System.Drawing.Size(80, 20)
        Me.L_Port.Text = "port"
        '
        'TB_Port
        '
        Me.TB_Port.Location = New System.Drawing.Point(100, 70)
        Me.TB_Port.Name = "TB_Port"
        Me.TB_Port.Size = New System.Drawing.Size(160, 20)
        Me.TB_Port.TabIndex = 2
        Me.TB_Port.Text = ""
        '
        'L_User
        '
        Me.L_User.Location = New System.Drawing.Point(10, 100)
        Me.L_User.Name = "L_User"
        Me.L_User.Size = New System.Drawing.Size(80, 20)
        Me.L_User.Text = "user"
        '
        'TB_User
        '
        Me.TB_User.Location = New System.Drawing.Point(100, 100)
        Me.TB_User.Name = "TB_User"
        Me.TB_User.Size = New System.Drawing.Size(160, 20)
        Me.TB_User.TabIndex = 3
        Me.TB_User.Text = ""
        '
        'L_Password
        '
        Me.L_Password.Location = New System.Drawing.Point(10, 130)
        Me.L_Password.Name = "L_Password"
        Me.L_Password.Size = New System.Drawing.Size(80, 20)
        Me.L_Password.Text = "password"
        '
        'TB_Password
        '
        Me.TB_Password.Location = New System.Drawing.Point(100, 130)
        Me.TB_Password.Name = "TB_Password"
        Me.TB_Password.Size = New System.Drawing.Size(160, 20)
        Me.TB_Password.TabIndex = 4
        Me.TB_Password.Text = ""
        '
        'L_Folder
        '
        Me.L_Folder.Location = New System.Drawing.Point(10, 160)
        Me.L_Folder.Name = "L_Folder"
        Me.L_Folder.Size = New System.Drawing.Size(80, 20)
        Me.L_Folder.Text = "folder"
        '
        'TB_Folder
        '
        Me.TB_Folder.Location = New System.Drawing.Point(100, 160)
        Me.TB_Folder.Name = "TB_Folder"
        Me.TB_Folder.Size = New System.Drawing.Size(160, 20)
        Me.TB_Folder.TabIndex = 5
        Me.TB_Folder.Text = ""
        '
        'CB_Dropbox
        '
        Me.CB_Dropbox.Location = New System.Drawing.Point(10, 190)
        Me.CB_Dropbox.Name = "CB_Dropbox"
        Me.CB_Dropbox.Size = New System.Drawing.Size(250, 20)
        Me.CB_Dropbox.TabIndex = 6
        Me.CB_Dropbox.Text = "Dropbox"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 220)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 7
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 220)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 8
        Me.BT_Cancel.Text = "cancel"
        '
        'FtpProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 260)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Dropbox)
        Me.Controls.Add(Me.TB_Folder)
        Me.Controls.Add(Me.L_Folder)
        Me.Controls.Add(Me.TB_Password)
        Me.Controls.Add(Me.L_Password)
        Me.Controls.Add(Me.TB_User)
        Me.Controls.Add(Me.L_User)
        Me.Controls.Add(Me.TB_Port)
        Me.Controls.Add(Me.L_Port)
        Me.Controls.Add(Me.TB_Host)
        Me.Controls.Add(Me.L_Host)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "FtpProperties"
        Me.Text = "FTP account"
        Me.ResumeLayout(False)

    End Sub
End Class
