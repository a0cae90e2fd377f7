Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Cleanup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Nicht ändern. Fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer
    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents BT_CleanupNow As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_CleanupNow = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_OsBackups = New System.Windows.Forms.CheckBox
        Me.CB_SoftwareBackups = New System.Windows.Forms.CheckBox
        Me.TB_Info = New System.Windows.Forms.TextBox
        Me.CB_Temp = New System.Windows.Forms.CheckBox
        Me.CB_MetadataUnavailable = New System.Windows.Forms.CheckBox
        Me.CB_MetadataAll = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_CleanupNow
        '
        Me.BT_CleanupNow.Location = New System.Drawing.Point(29, 192)
        Me.BT_CleanupNow.Name = "BT_CleanupNow"
        Me.BT_CleanupNow.Size = New System.Drawing.Size(274, 20)
        Me.BT_CleanupNow.TabIndex = 28
        Me.BT_CleanupNow.Text = "cleanup now"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(133, 214)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 29
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_OsBackups
        '
        Me.CB_OsBackups.Location = New System.Drawing.Point(29, 63)
        Me.CB_OsBackups.Name = "CB_OsBackups"
        Me.CB_OsBackups.Size = New System.Drawing.Size(274, 20)
        Me.CB_OsBackups.TabIndex = 32
        Me.CB_OsBackups.Text = "remove OS-backups (_SIZE_kB)"
        '
        'CB_SoftwareBackups
        '
        Me.CB_SoftwareBackups.Location = New System.Drawing.Point(29, 89)
        Me.CB_SoftwareBackups.Name = "CB_SoftwareBackups"
        Me.CB_SoftwareBackups.Size = New System.Drawing.Size(274, 20)
        Me.CB_SoftwareBackups.TabIndex = 33
        Me.CB_SoftwareBackups.Text = "remove software-backups (_SIZE_kB)"
        '
        'TB_Info
        '
        Me.TB_Info.Location = New System.Drawing.Point(29, 9)
        Me.TB_Info.Name = "TB_Info"
        Me.TB_Info.ReadOnly = True
        Me.TB_Info.Size = New System.Drawing.Size(274, 23)
        Me.TB_Info.TabIndex = 34
        '
        'CB_Temp
        '
        Me.CB_Temp.Location = New System.Drawing.Point(29, 116)
        Me.CB_Temp.Name = "CB_Temp"
        Me.CB_Temp.Size = New System.Drawing.Size(297, 20)
        Me.CB_Temp.TabIndex = 36
        Me.CB_Temp.Text = "remove temporary files and logfiles (_SIZE_kB)"
        '
        'CB_MetadataUnavailable
        '
        Me.CB_MetadataUnavailable.Location = New System.Drawing.Point(29, 166)
        Me.CB_MetadataUnavailable.Name = "CB_MetadataUnavailable"
        Me.CB_MetadataUnavailable.Size = New System.Drawing.Size(274, 20)
        Me.CB_MetadataUnavailable.TabIndex = 37
        Me.CB_MetadataUnavailable.Text = "remove bookmarks and cursorpositions of _COUNT_ unavailable files"
        '
        'CB_MetadataAll
        '
        Me.CB_MetadataAll.Location = New System.Drawing.Point(29, 142)
        Me.CB_MetadataAll.Name = "CB_MetadataAll"
        Me.CB_MetadataAll.Size = New System.Drawing.Size(274, 20)
        Me.CB_MetadataAll.TabIndex = 38
        Me.CB_MetadataAll.Text = "remove all bookmarks and cursorpositions"
        '
        'Cleanup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(343, 251)
        Me.Controls.Add(Me.CB_MetadataAll)
        Me.Controls.Add(Me.CB_MetadataUnavailable)
        Me.Controls.Add(Me.CB_Temp)
        Me.Controls.Add(Me.TB_Info)
        Me.Controls.Add(Me.CB_SoftwareBackups)
        Me.Controls.Add(Me.CB_OsBackups)
        Me.Controls.Add(Me.BT_CleanupNow)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "Cleanup"
        Me.Text = "Cleanup"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CB_OsBackups As System.Windows.Forms.CheckBox
    Friend WithEvents CB_SoftwareBackups As System.Windows.Forms.CheckBox
    Friend WithEvents TB_Info As System.Windows.Forms.TextBox
    Friend WithEvents CB_Temp As System.Windows.Forms.CheckBox
    Friend WithEvents CB_MetadataUnavailable As System.Windows.Forms.CheckBox
    Friend WithEvents CB_MetadataAll As System.Windows.Forms.CheckBox
End Class
