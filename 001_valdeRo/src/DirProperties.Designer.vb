Partial Public Class DirProperties
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As nt.Controls.TextBox
    Friend WithEvents L_Info As System.Windows.Forms.Label
    Friend WithEvents CB_ReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Hidden As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New nt.Controls.TextBox
        Me.L_Info = New System.Windows.Forms.Label
        Me.CB_ReadOnly = New System.Windows.Forms.CheckBox
        Me.CB_Hidden = New System.Windows.Forms.CheckBox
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
        'L_Info
        '
        Me.L_Info.Location = New System.Drawing.Point(10, 40)
        Me.L_Info.Name = "L_Info"
        Me.L_Info.Size = New System.Drawing.Size(250, 20)
        Me.L_Info.Text = ""
        '
        'CB_ReadOnly
        '
        Me.CB_ReadOnly.Location = New System.Drawing.Point(10, 70)
        Me.CB_ReadOnly.Name = "CB_ReadOnly"
        Me.CB_ReadOnly.Size = New System.Drawing.Size(120, 20)
        Me.CB_ReadOnly.TabIndex = 1
        Me.CB_ReadOnly.Text = "read only"
        '
        'CB_Hidden
        '
        Me.CB_Hidden.Location = New System.Drawing.Point(140, 70)
        Me.CB_Hidden.Name = "CB_Hidden"
        Me.CB_Hidden.Size = New System.Drawing.Size(120, 20)
        Me.CB_Hidden.TabIndex = 2
        Me.CB_Hidden.Text = "hidden"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 100)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 100)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 4
        Me.BT_Cancel.Text = "cancel"
        '
        'DirProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 140)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Hidden)
        Me.Controls.Add(Me.CB_ReadOnly)
        Me.Controls.Add(Me.L_Info)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "DirProperties"
        Me.Text = "folder properties"
        Me.ResumeLayout(False)

    End Sub
End Class
