Partial Public Class FileFilter
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Pattern As System.Windows.Forms.Label
    Friend WithEvents TB_Pattern As nt.Controls.TextBox
    Friend WithEvents CB_Internal As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Pattern = New System.Windows.Forms.Label
        Me.TB_Pattern = New nt.Controls.TextBox
        Me.CB_Internal = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Pattern
        '
        Me.L_Pattern.Location = New System.Drawing.Point(10, 10)
        Me.L_Pattern.Name = "L_Pattern"
        Me.L_Pattern.Size = New System.Drawing.Size(80, 20)
        Me.L_Pattern.Text = "show files"
        '
        'TB_Pattern
        '
        Me.TB_Pattern.Location = New System.Drawing.Point(100, 10)
        Me.TB_Pattern.Name = "TB_Pattern"
        Me.TB_Pattern.Size = New System.Drawing.Size(160, 20)
        Me.TB_Pattern.TabIndex = 0
        Me.TB_Pattern.Text = ""
        '
        'CB_Internal
        '
        Me.CB_Internal.Location = New System.Drawing.Point(10, 40)
        Me.CB_Internal.Name = "CB_Internal"
        Me.CB_Internal.Size = New System.Drawing.Size(250, 20)
        Me.CB_Internal.TabIndex = 1
        Me.CB_Internal.Text = "show internal files"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 70)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 70)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'FileFilter
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 110)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Internal)
        Me.Controls.Add(Me.TB_Pattern)
        Me.Controls.Add(Me.L_Pattern)
        Me.Name = "FileFilter"
        Me.Text = "filter"
        Me.ResumeLayout(False)

    End Sub
End Class
