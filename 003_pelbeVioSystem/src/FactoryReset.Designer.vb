<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FactoryReset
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
        Me.BT_ResetNow = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_BTPairings = New System.Windows.Forms.CheckBox
        Me.CB_DefaultSettings = New System.Windows.Forms.CheckBox
        Me.CB_Dictionary = New System.Windows.Forms.CheckBox
        Me.CB_FileMetaData = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_ResetNow
        '
        Me.BT_ResetNow.Location = New System.Drawing.Point(21, 137)
        Me.BT_ResetNow.Name = "BT_ResetNow"
        Me.BT_ResetNow.Size = New System.Drawing.Size(274, 20)
        Me.BT_ResetNow.TabIndex = 28
        Me.BT_ResetNow.Text = "reset and restart the device now"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(125, 159)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 29
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_BTPairings
        '
        Me.CB_BTPairings.Location = New System.Drawing.Point(21, 61)
        Me.CB_BTPairings.Name = "CB_BTPairings"
        Me.CB_BTPairings.Size = New System.Drawing.Size(274, 20)
        Me.CB_BTPairings.TabIndex = 35
        Me.CB_BTPairings.Text = "remove all Blutooth-pairings"
        '
        'CB_DefaultSettings
        '
        Me.CB_DefaultSettings.Location = New System.Drawing.Point(21, 35)
        Me.CB_DefaultSettings.Name = "CB_DefaultSettings"
        Me.CB_DefaultSettings.Size = New System.Drawing.Size(274, 20)
        Me.CB_DefaultSettings.TabIndex = 34
        Me.CB_DefaultSettings.Text = "reset user-settings to defaults"
        '
        'CB_Dictionary
        '
        Me.CB_Dictionary.Location = New System.Drawing.Point(21, 87)
        Me.CB_Dictionary.Name = "CB_Dictionary"
        Me.CB_Dictionary.Size = New System.Drawing.Size(274, 20)
        Me.CB_Dictionary.TabIndex = 36
        Me.CB_Dictionary.Text = "reset grade2-dictionary"
        '
        'CB_FileMetaData
        '
        Me.CB_FileMetaData.Location = New System.Drawing.Point(21, 111)
        Me.CB_FileMetaData.Name = "CB_FileMetaData"
        Me.CB_FileMetaData.Size = New System.Drawing.Size(274, 20)
        Me.CB_FileMetaData.TabIndex = 37
        Me.CB_FileMetaData.Text = "reset bookmarks and cursorpositions"
        '
        'FactoryReset
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(332, 202)
        Me.Controls.Add(Me.CB_FileMetaData)
        Me.Controls.Add(Me.CB_Dictionary)
        Me.Controls.Add(Me.CB_BTPairings)
        Me.Controls.Add(Me.CB_DefaultSettings)
        Me.Controls.Add(Me.BT_ResetNow)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "FactoryReset"
        Me.Text = "FactoryReset"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BT_ResetNow As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_BTPairings As System.Windows.Forms.CheckBox
    Friend WithEvents CB_DefaultSettings As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Dictionary As System.Windows.Forms.CheckBox
    Friend WithEvents CB_FileMetaData As System.Windows.Forms.CheckBox
End Class
