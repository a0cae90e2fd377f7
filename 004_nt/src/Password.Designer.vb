<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Password

    Inherits System.Windows.Forms.Form

#Region " Windows-Forms-Designer"

    'The form overrides the dispose method to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents CB_ShowPW As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.CB_ShowPW = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(154, 156)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 4
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(49, 156)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 5
        Me.BT_OK.Text = "OK"
        '
        'CB_ShowPW
        '
        Me.CB_ShowPW.Location = New System.Drawing.Point(21, 28)
        Me.CB_ShowPW.Name = "CB_ShowPW"
        Me.CB_ShowPW.Size = New System.Drawing.Size(236, 20)
        Me.CB_ShowPW.TabIndex = 6
        Me.CB_ShowPW.Text = "show clear password in braille"
        '
        'Password
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.CB_ShowPW)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "Password"
        Me.Text = "Password"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
