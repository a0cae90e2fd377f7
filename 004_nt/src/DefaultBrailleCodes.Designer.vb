Partial Class DefaultBrailleCodes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Reading As System.Windows.Forms.Label
    Friend WithEvents LB_Reading As nt.Controls.ListBox
    Friend WithEvents L_Writing As System.Windows.Forms.Label
    Friend WithEvents LB_Writing As nt.Controls.ListBox
    Friend WithEvents L_TechReading As System.Windows.Forms.Label
    Friend WithEvents LB_TechReading As nt.Controls.ListBox
    Friend WithEvents L_TechWriting As System.Windows.Forms.Label
    Friend WithEvents LB_TechWriting As nt.Controls.ListBox
    Friend WithEvents CB_SetReadingCodeInitiallyForEditing As System.Windows.Forms.CheckBox
    Friend WithEvents CB_G0Warning As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Reading = New System.Windows.Forms.Label
        Me.LB_Reading = New nt.Controls.ListBox
        Me.L_Writing = New System.Windows.Forms.Label
        Me.LB_Writing = New nt.Controls.ListBox
        Me.L_TechReading = New System.Windows.Forms.Label
        Me.LB_TechReading = New nt.Controls.ListBox
        Me.L_TechWriting = New System.Windows.Forms.Label
        Me.LB_TechWriting = New nt.Controls.ListBox
        Me.CB_SetReadingCodeInitiallyForEditing = New System.Windows.Forms.CheckBox
        Me.CB_G0Warning = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Reading
        '
        Me.L_Reading.Location = New System.Drawing.Point(3, 3)
        Me.L_Reading.Name = "L_Reading"
        Me.L_Reading.Size = New System.Drawing.Size(120, 20)
        Me.L_Reading.Text = "reading"
        '
        'LB_Reading
        '
        Me.LB_Reading.Location = New System.Drawing.Point(130, 3)
        Me.LB_Reading.Name = "LB_Reading"
        Me.LB_Reading.Size = New System.Drawing.Size(140, 20)
        Me.LB_Reading.TabIndex = 1
        '
        'L_Writing
        '
        Me.L_Writing.Location = New System.Drawing.Point(3, 29)
        Me.L_Writing.Name = "L_Writing"
        Me.L_Writing.Size = New System.Drawing.Size(120, 20)
        Me.L_Writing.Text = "writing"
        '
        'LB_Writing
        '
        Me.LB_Writing.Location = New System.Drawing.Point(130, 29)
        Me.LB_Writing.Name = "LB_Writing"
        Me.LB_Writing.Size = New System.Drawing.Size(140, 20)
        Me.LB_Writing.TabIndex = 3
        '
        'L_TechReading
        '
        Me.L_TechReading.Location = New System.Drawing.Point(3, 55)
        Me.L_TechReading.Name = "L_TechReading"
        Me.L_TechReading.Size = New System.Drawing.Size(120, 20)
        Me.L_TechReading.Text = "technical reading"
        '
        'LB_TechReading
        '
        Me.LB_TechReading.Location = New System.Drawing.Point(130, 55)
        Me.LB_TechReading.Name = "LB_TechReading"
        Me.LB_TechReading.Size = New System.Drawing.Size(140, 20)
        Me.LB_TechReading.TabIndex = 5
        '
        'L_TechWriting
        '
        Me.L_TechWriting.Location = New System.Drawing.Point(3, 81)
        Me.L_TechWriting.Name = "L_TechWriting"
        Me.L_TechWriting.Size = New System.Drawing.Size(120, 20)
        Me.L_TechWriting.Text = "technical writing"
        '
        'LB_TechWriting
        '
        Me.LB_TechWriting.Location = New System.Drawing.Point(130, 81)
        Me.LB_TechWriting.Name = "LB_TechWriting"
        Me.LB_TechWriting.Size = New System.Drawing.Size(140, 20)
        Me.LB_TechWriting.TabIndex = 7
        '
        'CB_SetReadingCodeInitiallyForEditing
        '
        Me.CB_SetReadingCodeInitiallyForEditing.Location = New System.Drawing.Point(3, 107)
        Me.CB_SetReadingCodeInitiallyForEditing.Name = "CB_SetReadingCodeInitiallyForEditing"
        Me.CB_SetReadingCodeInitiallyForEditing.Size = New System.Drawing.Size(255, 20)
        Me.CB_SetReadingCodeInitiallyForEditing.TabIndex = 8
        Me.CB_SetReadingCodeInitiallyForEditing.Text = "use reading code when editing starts"
        '
        'CB_G0Warning
        '
        Me.CB_G0Warning.Location = New System.Drawing.Point(3, 133)
        Me.CB_G0Warning.Name = "CB_G0Warning"
        Me.CB_G0Warning.Size = New System.Drawing.Size(255, 20)
        Me.CB_G0Warning.TabIndex = 9
        Me.CB_G0Warning.Text = "warn on computer braille"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 170)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 10
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 170)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 11
        Me.BT_Cancel.Text = "cancel"
        '
        'DefaultBrailleCodes
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_G0Warning)
        Me.Controls.Add(Me.CB_SetReadingCodeInitiallyForEditing)
        Me.Controls.Add(Me.LB_TechWriting)
        Me.Controls.Add(Me.L_TechWriting)
        Me.Controls.Add(Me.LB_TechReading)
        Me.Controls.Add(Me.L_TechReading)
        Me.Controls.Add(Me.LB_Writing)
        Me.Controls.Add(Me.L_Writing)
        Me.Controls.Add(Me.LB_Reading)
        Me.Controls.Add(Me.L_Reading)
        Me.Name = "DefaultBrailleCodes"
        Me.Text = "default braille codes"
        Me.ResumeLayout(False)

    End Sub
End Class
