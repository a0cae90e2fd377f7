Partial Class Accelerators
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CB_ShowInBraille As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Speak As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CB_ShowInBraille = New System.Windows.Forms.CheckBox
        Me.CB_Speak = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CB_ShowInBraille
        '
        Me.CB_ShowInBraille.Location = New System.Drawing.Point(3, 39)
        Me.CB_ShowInBraille.Name = "CB_ShowInBraille"
        Me.CB_ShowInBraille.Size = New System.Drawing.Size(255, 20)
        Me.CB_ShowInBraille.TabIndex = 0
        Me.CB_ShowInBraille.Text = "show accelerators in braille"
        '
        'CB_Speak
        '
        Me.CB_Speak.Location = New System.Drawing.Point(3, 65)
        Me.CB_Speak.Name = "CB_Speak"
        Me.CB_Speak.Size = New System.Drawing.Size(255, 20)
        Me.CB_Speak.TabIndex = 1
        Me.CB_Speak.Text = "speak accelerators"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'Accelerators
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Speak)
        Me.Controls.Add(Me.CB_ShowInBraille)
        Me.Name = "Accelerators"
        Me.Text = "accelerators"
        Me.ResumeLayout(False)

    End Sub
End Class
