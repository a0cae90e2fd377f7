Partial Friend Class Signals
    Inherits System.Windows.Forms.Form
    Friend WithEvents TB_MasterVolume As nt.Controls.TextBox
    Friend WithEvents L_MasterVolume As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents CB_MasterVibration As System.Windows.Forms.CheckBox
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        TB_MasterVolume = New nt.Controls.TextBox
        L_MasterVolume = New System.Windows.Forms.Label
        BT_OK = New System.Windows.Forms.Button
        BT_Cancel = New System.Windows.Forms.Button
        CB_MasterVibration = New System.Windows.Forms.CheckBox
        SuspendLayout()
        '
        'TB_MasterVolume
        '
        TB_MasterVolume.Location = New System.Drawing.Point(120, 20)
        TB_MasterVolume.Name = "TB_MasterVolume"
        TB_MasterVolume.NumericEntry = True
        TB_MasterVolume.Size = New System.Drawing.Size(32, 20)
        TB_MasterVolume.TabIndex = 4
        '
        'L_MasterVolume
        '
        L_MasterVolume.Location = New System.Drawing.Point(20, 20)
        L_MasterVolume.Name = "L_MasterVolume"
        L_MasterVolume.Size = New System.Drawing.Size(100, 20)
        L_MasterVolume.Text = "volume"
        '
        'BT_OK
        '
        BT_OK.Location = New System.Drawing.Point(25, 100)
        BT_OK.Name = "BT_OK"
        BT_OK.Size = New System.Drawing.Size(72, 20)
        BT_OK.TabIndex = 3
        BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        BT_Cancel.Location = New System.Drawing.Point(130, 100)
        BT_Cancel.Name = "BT_Cancel"
        BT_Cancel.Size = New System.Drawing.Size(72, 20)
        BT_Cancel.TabIndex = 2
        BT_Cancel.Text = "cancel"
        '
        'CB_MasterVibration
        '
        CB_MasterVibration.Location = New System.Drawing.Point(25, 58)
        CB_MasterVibration.Name = "CB_MasterVibration"
        CB_MasterVibration.Size = New System.Drawing.Size(100, 20)
        CB_MasterVibration.TabIndex = 6
        CB_MasterVibration.Text = "Vibration"
        '
        'Signals
        '
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        ClientSize = New System.Drawing.Size(274, 200)
        Controls.Add(CB_MasterVibration)
        Controls.Add(BT_Cancel)
        Controls.Add(BT_OK)
        Controls.Add(TB_MasterVolume)
        Controls.Add(L_MasterVolume)
        Name = "Signals"
        Text = "Signals"
        ResumeLayout(False)

    End Sub
End Class
