<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IOProfiles
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LB_Profiles = New System.Windows.Forms.ListBox
        Me.L_Profiles = New System.Windows.Forms.Label
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.BT_Save = New System.Windows.Forms.Button
        Me.BT_Rename = New System.Windows.Forms.Button
        Me.BT_Delete = New System.Windows.Forms.Button
        Me.BT_Use = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LB_Profiles
        '
        Me.LB_Profiles.Location = New System.Drawing.Point(12, 22)
        Me.LB_Profiles.Name = "LB_Profiles"
        Me.LB_Profiles.Size = New System.Drawing.Size(160, 146)
        Me.LB_Profiles.TabIndex = 6
        '
        'L_Profiles
        '
        Me.L_Profiles.Location = New System.Drawing.Point(12, 0)
        Me.L_Profiles.Name = "L_Profiles"
        Me.L_Profiles.Size = New System.Drawing.Size(120, 20)
        Me.L_Profiles.Text = "&profiles:"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(191, 204)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(70, 20)
        Me.BT_Cancel.TabIndex = 9
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_Save
        '
        Me.BT_Save.Location = New System.Drawing.Point(178, 68)
        Me.BT_Save.Name = "BT_Save"
        Me.BT_Save.Size = New System.Drawing.Size(133, 20)
        Me.BT_Save.TabIndex = 11
        Me.BT_Save.Text = "save current settings as profile"
        '
        'BT_Rename
        '
        Me.BT_Rename.Location = New System.Drawing.Point(178, 94)
        Me.BT_Rename.Name = "BT_Rename"
        Me.BT_Rename.Size = New System.Drawing.Size(133, 20)
        Me.BT_Rename.TabIndex = 12
        Me.BT_Rename.Text = "rename profile"
        '
        'BT_Delete
        '
        Me.BT_Delete.Location = New System.Drawing.Point(178, 120)
        Me.BT_Delete.Name = "BT_Delete"
        Me.BT_Delete.Size = New System.Drawing.Size(133, 20)
        Me.BT_Delete.TabIndex = 13
        Me.BT_Delete.Text = "delete profile"
        '
        'BT_Use
        '
        Me.BT_Use.Location = New System.Drawing.Point(25, 204)
        Me.BT_Use.Name = "BT_Use"
        Me.BT_Use.Size = New System.Drawing.Size(133, 20)
        Me.BT_Use.TabIndex = 15
        Me.BT_Use.Text = "use selected profile"
        '
        'IOProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(314, 272)
        Me.Controls.Add(Me.BT_Use)
        Me.Controls.Add(Me.BT_Delete)
        Me.Controls.Add(Me.BT_Rename)
        Me.Controls.Add(Me.BT_Save)
        Me.Controls.Add(Me.LB_Profiles)
        Me.Controls.Add(Me.L_Profiles)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "IOProfiles"
        Me.Text = "IOProfiles"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LB_Profiles As System.Windows.Forms.ListBox
    Friend WithEvents L_Profiles As System.Windows.Forms.Label
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_Save As System.Windows.Forms.Button
    Friend WithEvents BT_Rename As System.Windows.Forms.Button
    Friend WithEvents BT_Delete As System.Windows.Forms.Button
    Friend WithEvents BT_Use As System.Windows.Forms.Button
End Class
