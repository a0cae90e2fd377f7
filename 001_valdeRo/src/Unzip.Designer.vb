Partial Public Class Unzip
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Zipfile As System.Windows.Forms.Label
    Friend WithEvents L_Dest As System.Windows.Forms.Label
    Friend WithEvents TB_Dest As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Zipfile = New System.Windows.Forms.Label
        Me.L_Dest = New System.Windows.Forms.Label
        Me.TB_Dest = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Zipfile
        '
        Me.L_Zipfile.Location = New System.Drawing.Point(10, 10)
        Me.L_Zipfile.Name = "L_Zipfile"
        Me.L_Zipfile.Size = New System.Drawing.Size(250, 20)
        Me.L_Zipfile.Text = ""
        '
        'L_Dest
        '
        Me.L_Dest.Location = New System.Drawing.Point(10, 40)
        Me.L_Dest.Name = "L_Dest"
        Me.L_Dest.Size = New System.Drawing.Size(80, 20)
        Me.L_Dest.Text = "unzip to"
        '
        'TB_Dest
        '
        Me.TB_Dest.Location = New System.Drawing.Point(100, 40)
        Me.TB_Dest.Name = "TB_Dest"
        Me.TB_Dest.Size = New System.Drawing.Size(160, 20)
        Me.TB_Dest.TabIndex = 0
        Me.TB_Dest.Text = ""
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 70)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 70)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 2
        Me.BT_Cancel.Text = "cancel"
        '
        'Unzip
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 110)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Dest)
        Me.Controls.Add(Me.L_Dest)
        Me.Controls.Add(Me.L_Zipfile)
        Me.Name = "Unzip"
        Me.Text = "unzip"
        Me.ResumeLayout(False)

    End Sub
End Class
