Partial Public Class Search
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_Search As System.Windows.Forms.Label
    Friend WithEvents TB_Search As nt.Controls.TextBox
    Friend WithEvents LB_Result As System.Windows.Forms.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Search = New System.Windows.Forms.Label
        Me.TB_Search = New nt.Controls.TextBox
        Me.LB_Result = New System.Windows.Forms.ListBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Search
        '
        Me.L_Search.Location = New System.Drawing.Point(10, 10)
        Me.L_Search.Name = "L_Search"
        Me.L_Search.Size = New System.Drawing.Size(80, 20)
        Me.L_Search.Text = "find"
        '
        'TB_Search
        '
        Me.TB_Search.Location = New System.Drawing.Point(100, 10)
        Me.TB_Search.Name = "TB_Search"
        Me.TB_Search.Size = New System.Drawing.Size(160, 20)
        Me.TB_Search.TabIndex = 0
        Me.TB_Search.Text = ""
        '
        'LB_Result
        '
        Me.LB_Result.Location = New System.Drawing.Point(10, 40)
        Me.LB_Result.Name = "LB_Result"
        Me.LB_Result.Size = New System.Drawing.Size(250, 90)
        Me.LB_Result.TabIndex = 1
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 140)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 140)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'Search
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 180)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Result)
        Me.Controls.Add(Me.TB_Search)
        Me.Controls.Add(Me.L_Search)
        Me.Name = "Search"
        Me.Text = "find"
        Me.ResumeLayout(False)

    End Sub
End Class
