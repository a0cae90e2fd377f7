''' <summary>
''' Automatic power-off: on/off, minutes of inactivity, warning beep (Power.PowerSettings).
''' </summary>
Friend Class AutoSuspendSettings

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    ''' <summary>
    ''' Creates the FormReader for this form, passing True, and localizes the controls from
    ''' MainMenu.xml. BT_OK is set as the default button and BT_Cancel as the cancel button.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' Reloads the three values from Power.PowerSettings on every call, so edits left by a
    ''' cancelled visit are discarded. The minutes box follows the checkbox from the start. Focus is
    ''' set only after the form is shown.
    ''' </summary>
    Friend Overloads Sub Show()
        CB_AutoPowerOff.Checked = Power.PowerSettings.AutoPowerOffEnabled
        TB_Minutes.Text = Power.PowerSettings.AutoPowerOffMinutes.ToString
        CB_Beep.Checked = Power.PowerSettings.AutoPowerOffBeep
        TB_Minutes.Enabled = CB_AutoPowerOff.Checked
        MyBase.Show()
        FormReader.SetInitialFocus(CB_AutoPowerOff)
    End Sub

    Private Sub CB_AutoPowerOff_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_AutoPowerOff.CheckStateChanged
        TB_Minutes.Enabled = CB_AutoPowerOff.Checked
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim minutes As Integer = Strings.read_int(TB_Minutes.Text)
        ' The 1–120 range is enforced only while auto power-off is checked. For example, "0" with
        ' the box checked shows the error, focuses TB_Minutes and keeps the dialog open with
        ' nothing saved.
        If CB_AutoPowerOff.Checked AndAlso (minutes < 1 Or minutes > 120) Then
            TB_Minutes.Focus()
            StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", "1").Replace("_MAX_", "120"), StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        Power.PowerSettings.AutoPowerOffEnabled = CB_AutoPowerOff.Checked
        ' When auto power-off is disabled, the stored minutes stay untouched whatever the text box
        ' holds.
        If CB_AutoPowerOff.Checked Then Power.PowerSettings.AutoPowerOffMinutes = minutes
        Power.PowerSettings.AutoPowerOffBeep = CB_Beep.Checked
        Power.SaveSettings()
        ' The new time counts from now.
        Power.ResetCounter()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
