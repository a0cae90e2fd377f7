Namespace StandardDialogs
Partial Public Class OpenFileDlg
    Inherits System.Windows.Forms.Form
    Public WithEvents FileList As System.Windows.Forms.ListBox
    Friend WithEvents BT_Shown1 As System.Windows.Forms.Button
    Friend WithEvents BT_Shown2 As System.Windows.Forms.Button

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        FileList = New System.Windows.Forms.ListBox
        BT_Shown1 = New System.Windows.Forms.Button
        BT_Shown2 = New System.Windows.Forms.Button
        SuspendLayout()
        '
        'FileList
        '
        FileList.Location = New System.Drawing.Point(10, 10)
        FileList.Name = "FileList"
        FileList.Size = New System.Drawing.Size(254, 150)
        FileList.TabIndex = 0
        '
        'BT_Shown2
        '
        BT_Shown2.Location = New System.Drawing.Point(25, 170)
        BT_Shown2.Name = "BT_Shown2"
        BT_Shown2.Size = New System.Drawing.Size(72, 20)
        BT_Shown2.TabIndex = 1
        BT_Shown2.Text = "OK"
        '
        'BT_Shown1
        '
        BT_Shown1.Location = New System.Drawing.Point(130, 170)
        BT_Shown1.Name = "BT_Shown1"
        BT_Shown1.Size = New System.Drawing.Size(72, 20)
        BT_Shown1.TabIndex = 2
        BT_Shown1.Text = "cancel"
        '
        'OpenFileDlg
        '
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(274, 200)
        Controls.Add(BT_Shown1)
        Controls.Add(BT_Shown2)
        Controls.Add(FileList)
        Name = "OpenFileDlg"
        Text = "open file"
        ResumeLayout(False)

    End Sub
End Class
End Namespace
