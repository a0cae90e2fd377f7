Partial Public Class Sorting
    Inherits System.Windows.Forms.Form
    Friend WithEvents L_SortBy As System.Windows.Forms.Label
    Friend WithEvents LB_SortBy As System.Windows.Forms.ListBox
    Friend WithEvents CB_Descending As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_SortBy = New System.Windows.Forms.Label
        Me.LB_SortBy = New System.Windows.Forms.ListBox
        Me.CB_Descending = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_SortBy
        '
        Me.L_SortBy.Location = New System.Drawing.Point(10, 10)
        Me.L_SortBy.Name = "L_SortBy"
        Me.L_SortBy.Size = New System.Drawing.Size(80, 20)
        Me.L_SortBy.Text = "sort by"
        '
        'LB_SortBy
        '
        Me.LB_SortBy.Location = New System.Drawing.Point(100, 10)
        Me.LB_SortBy.Name = "LB_SortBy"
        Me.LB_SortBy.Size = New System.Drawing.Size(160, 60)
        Me.LB_SortBy.TabIndex = 0
        '
        'CB_Descending
        '
        Me.CB_Descending.Location = New System.Drawing.Point(10, 90)
        Me.CB_Descending.Name = "CB_Descending"
        Me.CB_Descending.Size = New System.Drawing.Size(250, 20)
        Me.CB_Descending.TabIndex = 1
        Me.CB_Descending.Text = "descending"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 120)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 120)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'Sorting
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 160)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Descending)
        Me.Controls.Add(Me.LB_SortBy)
        Me.Controls.Add(Me.L_SortBy)
        Me.Name = "Sorting"
        Me.Text = "sorting"
        Me.ResumeLayout(False)

    End Sub
End Class
