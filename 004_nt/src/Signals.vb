Imports nt.StandardDialogs

Partial Friend Class Signals
    Private WithEvents FormReader As FormReader
    Private OldMasterVolume, OldMP3Volume As Integer

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' One form instance is kept and shown again on each call instead of building a new one.
    ''' </summary>
    Private Shared MyInstance As Signals = Nothing
    Shared Sub Show()
        If MyInstance Is Nothing Then
            MyInstance = New Signals
        End If
        MyInstance.init_and_show()
    End Sub

    '#####################################
    Private Sub init_and_show()
        ' Both volumes are saved so that Cancel can undo changes made live with the device keys.
        OldMasterVolume = Audio.Mixer.MasterVolume
        OldMP3Volume = Audio.Mixer.MP3Volume
        TB_MasterVolume.Text() = Audio.Mixer.MasterVolume.ToString
        CB_MasterVibration.Checked() = Audio.AudioSettings.VibrationEnabled
        TB_MasterVolume.Focus()
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim value As Integer = 0
        Dim ErrVolume As Boolean = False
        ' If parsing fails, value stays 0 and the box is refilled with the current volume, while
        ' ErrVolume still forces the error path.
        Try
            value = Convert.ToInt32(TB_MasterVolume.Text)
        Catch ex As Exception
            ErrVolume = True
            TB_MasterVolume.Text() = Audio.Mixer.MasterVolume.ToString
        End Try
        If value < 0 Or value > 100 Then ErrVolume = True

        If ErrVolume Then
            TB_MasterVolume.Focus()
            Dim MsgText As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            ' The range in the message is filled in from the same 0 to 100 limits that the check
            ' above uses.
            MsgText = MsgText.Replace("_MIN_", "0").Replace("_MAX_", "100")
            StandardDialogs.MsgBox.ShowMessage(MsgText, MsgBox.enMessageType.error)
        Else
            Audio.Mixer.MasterVolume = value
            Audio.AudioSettings.VibrationEnabled = CB_MasterVibration.Checked
            ' Only OK saves the settings; Cancel restores the saved volumes without saving.
            Audio.SaveSettings()
            Hide()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Audio.Mixer.MasterVolume = OldMasterVolume
        Audio.Mixer.MP3Volume = OldMP3Volume
        Hide()
    End Sub

    '#####################################
    Private Function DoUpDown(ByVal ie As Keyboard.clsDeviceKeys, ByVal TB As Controls.TextBox, ByRef value As Integer) As Boolean
        ' Returns True only for the two speaker-setting commands, stepping value by 10 without
        ' clamping, so 95 becomes 105.
        DoUpDown = True
        If ie.IsCommand(Keyboard.Commands.SpkSettingDown) Then
            value -= 10
        ElseIf ie.IsCommand(Keyboard.Commands.SpkSettingUp) Then
            value += 10
        Else
            DoUpDown = False
        End If
    End Function

    '#####################################
    Private Sub TB_update(ByVal TB As Controls.TextBox, ByVal value As Integer)
        TB.Text = value.ToString
        TB.SelectAll()
        FormReader.GotInfo()
    End Sub

    '#####################################
    Private Sub TB_Read(ByVal TB As Controls.TextBox, ByRef value As Integer)
        Try
            Dim result As Integer
            result = Convert.ToInt32(TB.Text)
            ' On a parse failure the exception is swallowed and value keeps its previous content.
            value = result
        Catch Ex As Exception
        End Try
    End Sub

    Private Sub FormReader_ON_DeviceKey(ByVal c As FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        If c.C Is TB_MasterVolume Then
            ' Because the property is passed ByRef, VB writes the changed value back to
            ' MasterVolume, so the volume changes at once; for example 50 with SpkSettingUp
            ' becomes 60 and the box shows "60".
            Consumed = DoUpDown(ie, TB_MasterVolume, Audio.Mixer.MasterVolume)
            If Consumed Then TB_update(TB_MasterVolume, Audio.Mixer.MasterVolume)
        End If
    End Sub
End Class
