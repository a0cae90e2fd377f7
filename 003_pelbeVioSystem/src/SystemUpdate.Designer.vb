<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SystemUpdate
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.LB_UpdateFiles = New System.Windows.Forms.ListBox
        Me.L_UpdateFiles = New System.Windows.Forms.Label
        Me.BT_Open = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(111, 233)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 21
        Me.BT_Cancel.Text = "cancel"
        '
        'LB_UpdateFiles
        '
        Me.LB_UpdateFiles.Location = New System.Drawing.Point(17, 38)
        Me.LB_UpdateFiles.Name = "LB_UpdateFiles"
        Me.LB_UpdateFiles.Size = New System.Drawing.Size(258, 146)
        Me.LB_UpdateFiles.TabIndex = 23
        '
        'L_UpdateFiles
        '
        Me.L_UpdateFiles.Location = New System.Drawing.Point(17, 9)
        Me.L_UpdateFiles.Name = "L_UpdateFiles"
        Me.L_UpdateFiles.Size = New System.Drawing.Size(120, 26)
        Me.L_UpdateFiles.Text = "update files"
        '
        'BT_Open
        '
        Me.BT_Open.Location = New System.Drawing.Point(17, 190)
        Me.BT_Open.Name = "BT_Open"
        Me.BT_Open.Size = New System.Drawing.Size(258, 20)
        Me.BT_Open.TabIndex = 25
        Me.BT_Open.Text = "open selected update"
        '
        'SystemUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(340, 272)
        Me.Controls.Add(Me.BT_Open)
        Me.Controls.Add(Me.LB_UpdateFiles)
        Me.Controls.Add(Me.L_UpdateFiles)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "SystemUpdate"
        Me.Text = "System Update"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents LB_UpdateFiles As System.Windows.Forms.ListBox
    Friend WithEvents L_UpdateFiles As System.Windows.Forms.Label
    Friend WithEvents BT_Open As System.Windows.Forms.Button
End Class
