Namespace StandardDialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtOK = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.L_Input = New System.Windows.Forms.Label
        Me.TB_Input = New nt.Controls.TextBox
        Me.SuspendLayout()
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(41, 90)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 7
        Me.BtOK.Text = "OK"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(177, 90)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(48, 20)
        Me.Btcancel.TabIndex = 8
        Me.Btcancel.Text = "cancel"
        '
        'L_Input
        '
        Me.L_Input.Location = New System.Drawing.Point(5, 23)
        Me.L_Input.Name = "L_Input"
        Me.L_Input.Size = New System.Drawing.Size(256, 20)
        '
        'TB_Input
        '
        Me.TB_Input.Location = New System.Drawing.Point(5, 46)
        Me.TB_Input.Name = "TB_Input"
        Me.TB_Input.Size = New System.Drawing.Size(256, 20)
        Me.TB_Input.TabIndex = 5
        '
        'InputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(266, 122)
        Me.Controls.Add(Me.L_Input)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.TB_Input)
        Me.Name = "InputBox"
        Me.Text = "InputBox"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TB_Input As nt.Controls.TextBox
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents L_Input As System.Windows.Forms.Label

End Class
End Namespace
