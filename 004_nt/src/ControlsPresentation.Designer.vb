Partial Class ControlsPresentation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Braille As System.Windows.Forms.Label
    Friend WithEvents LB_Braille As nt.Controls.ListBox
    Friend WithEvents L_BrailleShort As System.Windows.Forms.Label
    Friend WithEvents LB_BrailleShort As nt.Controls.ListBox
    Friend WithEvents BT_Toggle As System.Windows.Forms.Button
    Friend WithEvents BT_Up As System.Windows.Forms.Button
    Friend WithEvents BT_Down As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Braille = New System.Windows.Forms.Label
        Me.LB_Braille = New nt.Controls.ListBox
        Me.L_BrailleShort = New System.Windows.Forms.Label
        Me.LB_BrailleShort = New nt.Controls.ListBox
        Me.BT_Toggle = New System.Windows.Forms.Button
        Me.BT_Up = New System.Windows.Forms.Button
        Me.BT_Down = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Braille
        '
        Me.L_Braille.Location = New System.Drawing.Point(3, 3)
        Me.L_Braille.Name = "L_Braille"
        Me.L_Braille.Size = New System.Drawing.Size(120, 20)
        Me.L_Braille.Text = "braille"
        '
        'LB_Braille
        '
        Me.LB_Braille.Location = New System.Drawing.Point(130, 3)
        Me.LB_Braille.Name = "LB_Braille"
        Me.LB_Braille.Size = New System.Drawing.Size(140, 20)
        Me.LB_Braille.TabIndex = 1
        '
        'L_BrailleShort
        '
        Me.L_BrailleShort.Location = New System.Drawing.Point(3, 29)
        Me.L_BrailleShort.Name = "L_BrailleShort"
        Me.L_BrailleShort.Size = New System.Drawing.Size(120, 20)
        Me.L_BrailleShort.Text = "braille short"
        '
        'LB_BrailleShort
        '
        Me.LB_BrailleShort.Location = New System.Drawing.Point(130, 29)
        Me.LB_BrailleShort.Name = "LB_BrailleShort"
        Me.LB_BrailleShort.Size = New System.Drawing.Size(140, 20)
        Me.LB_BrailleShort.TabIndex = 3
        '
        'BT_Toggle
        '
        Me.BT_Toggle.Location = New System.Drawing.Point(3, 60)
        Me.BT_Toggle.Name = "BT_Toggle"
        Me.BT_Toggle.Size = New System.Drawing.Size(80, 20)
        Me.BT_Toggle.TabIndex = 4
        Me.BT_Toggle.Text = "show/hide"
        '
        'BT_Up
        '
        Me.BT_Up.Location = New System.Drawing.Point(90, 60)
        Me.BT_Up.Name = "BT_Up"
        Me.BT_Up.Size = New System.Drawing.Size(80, 20)
        Me.BT_Up.TabIndex = 5
        Me.BT_Up.Text = "move up"
        '
        'BT_Down
        '
        Me.BT_Down.Location = New System.Drawing.Point(177, 60)
        Me.BT_Down.Name = "BT_Down"
        Me.BT_Down.Size = New System.Drawing.Size(80, 20)
        Me.BT_Down.TabIndex = 6
        Me.BT_Down.Text = "move down"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 150)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 7
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 8
        Me.BT_Cancel.Text = "cancel"
        '
        'ControlsPresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Down)
        Me.Controls.Add(Me.BT_Up)
        Me.Controls.Add(Me.BT_Toggle)
        Me.Controls.Add(Me.LB_BrailleShort)
        Me.Controls.Add(Me.L_BrailleShort)
        Me.Controls.Add(Me.LB_Braille)
        Me.Controls.Add(Me.L_Braille)
        Me.Name = "ControlsPresentation"
        Me.Text = "template"
        Me.ResumeLayout(False)

    End Sub
End Class
