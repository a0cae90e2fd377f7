Partial Class BraillePresentation
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

	'Required by the Windows Form Designer
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_LeftMargin As System.Windows.Forms.Label
    Friend WithEvents TB_LeftMargin As nt.Controls.TextBox
    Friend WithEvents L_RightMargin As System.Windows.Forms.Label
    Friend WithEvents TB_RightMargin As nt.Controls.TextBox
    Friend WithEvents LB_CursorTrack As nt.Controls.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CB_WholeWordsOnMessages As System.Windows.Forms.CheckBox
    Friend WithEvents L_DotStrength As System.Windows.Forms.Label
    Friend WithEvents LB_DotStrength As nt.Controls.ListBox
    Friend WithEvents CB_Jumping As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_LeftMargin = New System.Windows.Forms.Label
        Me.L_RightMargin = New System.Windows.Forms.Label
        Me.CB_Jumping = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LB_CursorTrack = New nt.Controls.ListBox
        Me.TB_RightMargin = New nt.Controls.TextBox
        Me.TB_LeftMargin = New nt.Controls.TextBox
        Me.CB_WholeWordsOnMessages = New System.Windows.Forms.CheckBox
        Me.L_DotStrength = New System.Windows.Forms.Label
        Me.LB_DotStrength = New nt.Controls.ListBox
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 169)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 169)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_LeftMargin
        '
        Me.L_LeftMargin.Location = New System.Drawing.Point(8, 3)
        Me.L_LeftMargin.Name = "L_LeftMargin"
        Me.L_LeftMargin.Size = New System.Drawing.Size(100, 20)
        Me.L_LeftMargin.Text = "&Left Margin:"
        '
        'L_RightMargin
        '
        Me.L_RightMargin.Location = New System.Drawing.Point(8, 30)
        Me.L_RightMargin.Name = "L_RightMargin"
        Me.L_RightMargin.Size = New System.Drawing.Size(100, 20)
        Me.L_RightMargin.Text = "&Right Margin:"
        '
        'CB_Jumping
        '
        Me.CB_Jumping.Location = New System.Drawing.Point(8, 68)
        Me.CB_Jumping.Name = "CB_Jumping"
        Me.CB_Jumping.Size = New System.Drawing.Size(200, 20)
        Me.CB_Jumping.TabIndex = 0
        Me.CB_Jumping.Text = "jumping"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(103, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 48)
        Me.Label1.Text = "Cursor tracking mode:"
        '
        'LB_CursorTrack
        '
        Me.LB_CursorTrack.Cyclic = True
        Me.LB_CursorTrack.Location = New System.Drawing.Point(171, 68)
        Me.LB_CursorTrack.Name = "LB_CursorTrack"
        Me.LB_CursorTrack.Size = New System.Drawing.Size(100, 18)
        Me.LB_CursorTrack.TabIndex = 11
        '
        'TB_RightMargin
        '
        Me.TB_RightMargin.Location = New System.Drawing.Point(120, 30)
        Me.TB_RightMargin.Name = "TB_RightMargin"
        Me.TB_RightMargin.NumericEntry = True
        Me.TB_RightMargin.Size = New System.Drawing.Size(100, 23)
        Me.TB_RightMargin.TabIndex = 1
        '
        'TB_LeftMargin
        '
        Me.TB_LeftMargin.Location = New System.Drawing.Point(120, 3)
        Me.TB_LeftMargin.Name = "TB_LeftMargin"
        Me.TB_LeftMargin.NumericEntry = True
        Me.TB_LeftMargin.Size = New System.Drawing.Size(100, 23)
        Me.TB_LeftMargin.TabIndex = 3
        '
        'CB_WholeWordsOnMessages
        '
        Me.CB_WholeWordsOnMessages.Location = New System.Drawing.Point(8, 119)
        Me.CB_WholeWordsOnMessages.Name = "CB_WholeWordsOnMessages"
        Me.CB_WholeWordsOnMessages.Size = New System.Drawing.Size(263, 20)
        Me.CB_WholeWordsOnMessages.TabIndex = 14
        Me.CB_WholeWordsOnMessages.Text = "show whole words on messages"
        '
        'L_DotStrength
        '
        Me.L_DotStrength.Location = New System.Drawing.Point(8, 142)
        Me.L_DotStrength.Name = "L_DotStrength"
        Me.L_DotStrength.Size = New System.Drawing.Size(100, 20)
        Me.L_DotStrength.Text = "Dot Strength"
        '
        'LB_DotStrength
        '
        Me.LB_DotStrength.Cyclic = True
        Me.LB_DotStrength.Location = New System.Drawing.Point(120, 142)
        Me.LB_DotStrength.Name = "LB_DotStrength"
        Me.LB_DotStrength.Size = New System.Drawing.Size(100, 18)
        Me.LB_DotStrength.TabIndex = 24
        '
        'BraillePresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.LB_DotStrength)
        Me.Controls.Add(Me.L_DotStrength)
        Me.Controls.Add(Me.CB_WholeWordsOnMessages)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LB_CursorTrack)
        Me.Controls.Add(Me.CB_Jumping)
        Me.Controls.Add(Me.TB_RightMargin)
        Me.Controls.Add(Me.L_RightMargin)
        Me.Controls.Add(Me.TB_LeftMargin)
        Me.Controls.Add(Me.L_LeftMargin)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "BraillePresentation"
        Me.Text = "Braille-Line"
        Me.ResumeLayout(False)

    End Sub

End Class
