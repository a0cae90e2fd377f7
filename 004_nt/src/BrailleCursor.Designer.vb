Partial Class BrailleCursor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Dots As System.Windows.Forms.Label
    Friend WithEvents TB_Dots As nt.Controls.TextBox
    Friend WithEvents CB_Inverted As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Blinking As System.Windows.Forms.CheckBox
    Friend WithEvents L_Interval As System.Windows.Forms.Label
    Friend WithEvents TB_Interval As nt.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Dots = New System.Windows.Forms.Label
        Me.TB_Dots = New nt.Controls.TextBox
        Me.CB_Inverted = New System.Windows.Forms.CheckBox
        Me.CB_Blinking = New System.Windows.Forms.CheckBox
        Me.L_Interval = New System.Windows.Forms.Label
        Me.TB_Interval = New nt.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Dots
        '
        Me.L_Dots.Location = New System.Drawing.Point(3, 3)
        Me.L_Dots.Name = "L_Dots"
        Me.L_Dots.Size = New System.Drawing.Size(120, 20)
        Me.L_Dots.Text = "cursor dots"
        '
        'TB_Dots
        '
        Me.TB_Dots.Location = New System.Drawing.Point(130, 3)
        Me.TB_Dots.Name = "TB_Dots"
        Me.TB_Dots.Size = New System.Drawing.Size(60, 20)
        Me.TB_Dots.TabIndex = 1
        '
        'CB_Inverted
        '
        Me.CB_Inverted.Location = New System.Drawing.Point(3, 29)
        Me.CB_Inverted.Name = "CB_Inverted"
        Me.CB_Inverted.Size = New System.Drawing.Size(255, 20)
        Me.CB_Inverted.TabIndex = 2
        Me.CB_Inverted.Text = "inverted"
        '
        'CB_Blinking
        '
        Me.CB_Blinking.Location = New System.Drawing.Point(3, 55)
        Me.CB_Blinking.Name = "CB_Blinking"
        Me.CB_Blinking.Size = New System.Drawing.Size(255, 20)
        Me.CB_Blinking.TabIndex = 3
        Me.CB_Blinking.Text = "blinking"
        '
        'L_Interval
        '
        Me.L_Interval.Location = New System.Drawing.Point(3, 81)
        Me.L_Interval.Name = "L_Interval"
        Me.L_Interval.Size = New System.Drawing.Size(120, 20)
        Me.L_Interval.Text = "blink interval (ms)"
        '
        'TB_Interval
        '
        Me.TB_Interval.NumericEntry = True
        Me.TB_Interval.Location = New System.Drawing.Point(130, 81)
        Me.TB_Interval.Name = "TB_Interval"
        Me.TB_Interval.Size = New System.Drawing.Size(60, 20)
        Me.TB_Interval.TabIndex = 5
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
        Me.BT_Cancel.TabIndex = 7
        Me.BT_Cancel.Text = "cancel"
        '
        'BrailleCursor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Interval)
        Me.Controls.Add(Me.L_Interval)
        Me.Controls.Add(Me.CB_Blinking)
        Me.Controls.Add(Me.CB_Inverted)
        Me.Controls.Add(Me.TB_Dots)
        Me.Controls.Add(Me.L_Dots)
        Me.Name = "BrailleCursor"
        Me.Text = "braille cursor"
        Me.ResumeLayout(False)

    End Sub
End Class
