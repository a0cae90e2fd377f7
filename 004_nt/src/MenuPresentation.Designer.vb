Partial Class MenuPresentation

    Inherits System.Windows.Forms.Form

#Region " Windows-Forms-Designer"

    'The form overrides the dispose method to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button


    Friend WithEvents CB_ScQwert As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ScDisp As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ScBraille As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_ScBraille = New System.Windows.Forms.CheckBox
        Me.CB_ScQwert = New System.Windows.Forms.CheckBox
        Me.CB_ScDisp = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_ScBraille
        '
        Me.CB_ScBraille.Location = New System.Drawing.Point(3, 39)
        Me.CB_ScBraille.Name = "CB_ScBraille"
        Me.CB_ScBraille.Size = New System.Drawing.Size(255, 20)
        Me.CB_ScBraille.TabIndex = 0
        Me.CB_ScBraille.Text = "show braille-key-shortcuts"
        '
        'CB_ScQwert
        '
        Me.CB_ScQwert.Enabled = False
        Me.CB_ScQwert.Location = New System.Drawing.Point(3, 65)
        Me.CB_ScQwert.Name = "CB_ScQwert"
        Me.CB_ScQwert.Size = New System.Drawing.Size(255, 20)
        Me.CB_ScQwert.TabIndex = 7
        Me.CB_ScQwert.Text = "show Qwert-key-shortcuts"
        '
        'CB_ScDisp
        '
        Me.CB_ScDisp.Location = New System.Drawing.Point(3, 91)
        Me.CB_ScDisp.Name = "CB_ScDisp"
        Me.CB_ScDisp.Size = New System.Drawing.Size(255, 20)
        Me.CB_ScDisp.TabIndex = 8
        Me.CB_ScDisp.Text = "show display-shortcuts"
        '
        'MenuPresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.CB_ScDisp)
        Me.Controls.Add(Me.CB_ScQwert)
        Me.Controls.Add(Me.CB_ScBraille)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "MenuPresentation"
        Me.Text = "Menu presentation"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
