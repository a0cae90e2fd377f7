' A settings dialog for keyboard input, covering echo modes, autorepeat, autoscroll, debounce
' time, layout and key mapping. MyNew runs once and localizes the form, fills the echo and layout
' lists and creates the one-hand dialog. Each Show calls FillControls, which copies current values
' from Keyboard.settings, ProntoInputEx and VarioUltraInputEx into the controls. OK runs
' ReadControls, which checks the four numeric boxes in order and stops at the first bad one. Only
' if all pass does it write every value back and hand Keyboard.settings to
' FormReader.WriteUserData for "Pronto.xml"; Cancel just hides the form.
Imports nt.ProntoLib2
Imports nt.Structs
Imports VarioLib
Imports nt.Controls
Friend Class KeyboardSettings

#Region "constructor/sub new"
    Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' MyNew must come after InitializeComponent because it fills and enables controls that the
        ' designer code creates.
        MyNew()
    End Sub
#End Region

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Holds default list texts that LocalizeStrings may replace; it must be localized before the
    ''' echo lists are bound.
    ''' </summary>
    Private str As KeyboardSettings_Strings
    ''' <summary>
    ''' Created once in MyNew, so every click of BT_OneHandSettings shows the same instance.
    ''' </summary>
    Private frmKbdOneHand As KeyboardOneHand

    Private Sub MyNew()
        str = New KeyboardSettings_Strings

        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")

        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)

        ' The list position is what ReadControls stores in KeyboardEcho and DeleteEcho, so the
        ' word order in these strings fixes the meaning of the stored numbers.
        LB_KeyboardEcho.DataSource = Strings.ConvertToWordList(str.KeyboardEcho)
        LB_DeleteEcho.DataSource = Strings.ConvertToWordList(str.DeleteEcho)

        '-- fill list of keyboard layouts--
        LB_KeyboardLayout.Items.Clear()
        ' Layout objects are added rather than names; FillControls matches on Name and
        ' ReadControls casts SelectedItem back to KeyboardLayout.
        For Each KeyboardLayout As ProntoInputEx.KeyboardLayout In ProntoLib2.ProntoInputEx.KeyboardLayouts
            LB_KeyboardLayout.Items.Add(KeyboardLayout)
        Next

        frmKbdOneHand = New KeyboardOneHand()

        ' When the config flag is off, CB_OneHand stays disabled for the form's lifetime because
        ' nothing else re-enables it.
        CB_OneHand.Enabled = Config.OneHandMode_Enable
        BT_OneHandSettings.Enabled = Config.OneHandMode_Enable

    End Sub
    ''' <summary>
    ''' The base form is shown first and then refilled from the live settings, so edits left behind
    ''' by an earlier Cancel are discarded on each Show.
    ''' </summary>
    Public Overloads Sub Show()
        MyBase.Show()
        FillControls()

        ' Without a QWERTY keyboard, the QWERTY mode, caps-lock beep and layout controls are
        ' disabled and focus starts on the B7 checkbox instead.
        If Config.DeviceHasQwertKeyboard() = True Then
            CB_UseQwertInBrlmode.Enabled = True
            FormReader.SetInitialFocus(CB_UseQwertInBrlmode)
        Else
            CB_UseQwertInBrlmode.Enabled = False
            FormReader.SetInitialFocus(CB_B7_IsBackspace)
            CB_CapsLockBeep.Enabled = False
            LB_KeyboardLayout.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' All three checkbox handlers route to SetVisibility so dependent controls follow the checkbox
    ''' state.
    ''' </summary>
    Private Sub CB_Autorepeat_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Autorepeat.CheckStateChanged
        SetVisibility()
    End Sub
    Private Sub CB_OneHand_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_OneHand.CheckStateChanged
        SetVisibility()
    End Sub
    Private Sub CB_Autoscroll_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Autoscroll.CheckStateChanged
        SetVisibility()
    End Sub
    Private Sub BT_OneHandSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OneHandSettings.Click
        frmKbdOneHand.Show()
    End Sub
    ''' <summary>
    ''' When validation fails, the form stays open with focus on the offending box and nothing is
    ''' written.
    ''' </summary>
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        If ReadControls() = True Then
            FormReader.WriteUserData(Keyboard.settings, "Pronto.xml", "")
            Me.Hide()
        End If
    End Sub
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
    Private Sub FillControls()
        '-- default to current settings --
        CB_UseQwertInBrlmode.Checked = Keyboard.QwertKbd_inBrlMode
        CB_B7_IsBackspace.Checked = Keyboard.settings.B7_IsBackspace
        CB_B8_IsCarriageReturn.Checked = Keyboard.settings.B8_IsCarriageReturn
        CB_SpeedInput.Checked = Keyboard.settings.SpeedInput
        CB_OneHand.Checked = Keyboard.settings.OneHandMode
        CB_CapsLockBeep.Checked = Keyboard.settings.CapsLockBeep
        ' The stored number is used directly as the list position, which mirrors how ReadControls
        ' saves SelectedIndex.
        LB_KeyboardEcho.SelectedIndex = Keyboard.settings.KeyboardEcho
        LB_DeleteEcho.SelectedIndex = Keyboard.settings.DeleteEcho
        CB_Autorepeat.Checked = Keyboard.settings.AutoRepeat
        ' Delay and rate are read from the live ProntoInputEx values, not from Keyboard.settings,
        ' although ReadControls writes both.
        TB_AutoRepeatInitialDelay.Text = ProntoInputEx.KeyboardAutorepeatInitialDelay.ToString
        TB_AutoRepeatRate.Text = ProntoInputEx.KeyboardAutorepeatRate.ToString
        CB_Autoscroll.Checked = Keyboard.settings.Autoscroll
        TB_AutoScrollInterval.Text = Keyboard.settings.AutoscrollInterval.ToString
        ' Debounce time lives only in VarioUltraInputEx and has no field in Keyboard.settings
        ' here.
        TB_DebounceTime.Text = VarioUltraInputEx.KeysDebounceTime.ToString

        '-- select the default keyboard layout --
        Try
            ' The match ignores case. If no name matches, the earlier selection stays, and any
            ' exception (for example a Nothing Layout) is swallowed.
            For Each KeyboardLayout As ProntoInputEx.KeyboardLayout In LB_KeyboardLayout.Items
                If KeyboardLayout.Name.ToLower = Keyboard.settings.Layout.ToLower Then
                    LB_KeyboardLayout.SelectedItem = KeyboardLayout
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try

        ' This has to run before SetVisibility, which enables LB_KeyMapping based on how many
        ' items it holds.
        Keyboard.KeyMapping.FillKeymappingList(LB_KeyMapping, Keyboard.settings.KeyMapping)

        SetVisibility()
    End Sub

    Private Function ReadControls() As Boolean
        If True Then
            Dim AutoRepeatInitialDelay As Integer
            ' UInt32 matches Convert.ToUInt32 below, so a negative entry fails conversion and
            ' takes the error path.
            Dim DebounceTime As UInt32
            Dim AutoRepeatRate As Integer
            Dim AutoScrollInterval As Integer
            ' The flag is never reset, but every block returns as soon as it is set, so it is only
            ' true inside the failing check.
            Dim bValueOutOfRange As Boolean = False

            '-- check initial delay --
            Try
                ' Empty or non-numeric text throws here. The catch puts the saved delay back into
                ' the box and leaves the variable at 0, so "abc" yields the 250 to 1000 error and
                ' returns False.
                AutoRepeatInitialDelay = Convert.ToInt32(TB_AutoRepeatInitialDelay.Text)
            Catch ex As Exception
                bValueOutOfRange = True
                TB_AutoRepeatInitialDelay.Text = Keyboard.settings.AutoRepeatDelay.ToString
            End Try
            ' Bounds are inclusive: 250 and 1000 pass, while 249 or 1001 are rejected.
            If AutoRepeatInitialDelay < 250 Or AutoRepeatInitialDelay > 1000 Then bValueOutOfRange = True
            If bValueOutOfRange = True Then
                Call TB_AutoRepeatInitialDelay.Focus()

                ' The placeholders are filled with the same bounds as the check above, so a range
                ' change must be made in both places.
                Dim Message As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
                Message = Message.Replace("_MIN_", "250")
                Message = Message.Replace("_MAX_", "1000")
                StandardDialogs.MsgBox.ShowMessage(Message, StandardDialogs.MsgBox.enMessageType.error)

                Return False
            End If

            '-- check rate --
            Try
                AutoRepeatRate = Convert.ToInt32(TB_AutoRepeatRate.Text)
            Catch ex As Exception
                bValueOutOfRange = True
                TB_AutoRepeatRate.Text = Keyboard.settings.AutoRepeatRate.ToString
            End Try
            ' Inclusive range 2 to 4, so 1 or 5 is rejected.
            If AutoRepeatRate < 2 Or AutoRepeatRate > 4 Then bValueOutOfRange = True
            If bValueOutOfRange = True Then
                Call TB_AutoRepeatRate.Focus()

                Dim Message As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
                Message = Message.Replace("_MIN_", "2")
                Message = Message.Replace("_MAX_", "4")
                StandardDialogs.MsgBox.ShowMessage(Message, StandardDialogs.MsgBox.enMessageType.error)

                Return False
            End If

            '-- check auto-scrolling interval --
            Try
                AutoScrollInterval = Convert.ToInt32(TB_AutoScrollInterval.Text)
            Catch ex As Exception
                bValueOutOfRange = True
                TB_AutoScrollInterval.Text = Keyboard.settings.AutoscrollInterval.ToString
            End Try
            ' Inclusive range 500 to 10000.
            If AutoScrollInterval < 500 Or AutoScrollInterval > 10000 Then bValueOutOfRange = True
            If bValueOutOfRange = True Then
                Call TB_AutoScrollInterval.Focus()

                Dim Message As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
                Message = Message.Replace("_MIN_", "500")
                Message = Message.Replace("_MAX_", "10000")
                StandardDialogs.MsgBox.ShowMessage(Message, StandardDialogs.MsgBox.enMessageType.error)

                Return False
            End If

            '-- check debounce time --
            Try
                DebounceTime = Convert.ToUInt32(TB_DebounceTime.Text)
            Catch ex As Exception
                bValueOutOfRange = True
                ' On a parse error the box is reset from the live debounce value, because no saved
                ' copy exists in Keyboard.settings.
                TB_DebounceTime.Text = VarioUltraInputEx.KeysDebounceTime.ToString
            End Try
            ' Inclusive range 10 to 100.
            If DebounceTime < 10 Or DebounceTime > 100 Then bValueOutOfRange = True
            If bValueOutOfRange = True Then
                Call TB_DebounceTime.Focus()

                Dim Message As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
                Message = Message.Replace("_MIN_", "10")
                Message = Message.Replace("_MAX_", "100")
                StandardDialogs.MsgBox.ShowMessage(Message, StandardDialogs.MsgBox.enMessageType.error)

                Return False
            End If

            '-- now apply settings --
            Keyboard.QwertKbd_inBrlMode = CB_UseQwertInBrlmode.Checked
            Keyboard.settings.B7_IsBackspace = CB_B7_IsBackspace.Checked
            Keyboard.settings.B8_IsCarriageReturn = CB_B8_IsCarriageReturn.Checked
            Keyboard.settings.SpeedInput = CB_SpeedInput.Checked
            Keyboard.settings.OneHandMode = CB_OneHand.Checked
            Keyboard.settings.CapsLockBeep = CB_CapsLockBeep.Checked
            ' SelectedIndex is -1 when nothing is selected, and the old echo value is then kept.
            If Me.LB_KeyboardEcho.SelectedIndex >= 0 Then
                Keyboard.settings.KeyboardEcho = Me.LB_KeyboardEcho.SelectedIndex
            End If
            If Me.LB_DeleteEcho.SelectedIndex >= 0 Then
                Keyboard.settings.DeleteEcho = Me.LB_DeleteEcho.SelectedIndex
            End If

            Keyboard.settings.AutoRepeat = CB_Autorepeat.Checked
            ' Delay and rate go both to ProntoInputEx, which takes effect now, and to
            ' Keyboard.settings, which WriteUserData receives afterwards.
            ProntoInputEx.KeyboardAutorepeatInitialDelay = AutoRepeatInitialDelay
            Keyboard.settings.AutoRepeatDelay = AutoRepeatInitialDelay
            ProntoInputEx.KeyboardAutorepeatRate = AutoRepeatRate
            Keyboard.settings.AutoRepeatRate = AutoRepeatRate

            Keyboard.settings.Autoscroll = CB_Autoscroll.Checked
            Keyboard.settings.AutoscrollInterval = AutoScrollInterval

            ' Debounce time is set only on VarioUltraInputEx and is not part of the settings
            ' object passed to WriteUserData.
            VarioUltraInputEx.KeysDebounceTime = DebounceTime

            ' The layout name is stored first and then passed to SetKeyboardLayout, so the saved
            ' and active layouts match.
            If LB_KeyboardLayout.SelectedIndex >= 0 Then
                Keyboard.settings.Layout = CType(LB_KeyboardLayout.SelectedItem, ProntoInputEx.KeyboardLayout).Name
                Keyboard.SetKeyboardLayout(Keyboard.settings.Layout)
            End If

            ' The mapping is saved by its filename and activated through SetKeyMap on the selected
            ' object.
            If Me.LB_KeyMapping.SelectedIndex >= 0 Then
                Dim KM As Keyboard.KeyMapping = CType(Me.LB_KeyMapping.SelectedItem, Keyboard.KeyMapping)
                Keyboard.settings.KeyMapping = KM.filename
                KM.SetKeyMap()
            End If

            Return True
        End If
    End Function

    ''' <summary>
    ''' Called on every relevant checkbox change and at the end of FillControls, so enabled states
    ''' always reflect the current checks.
    ''' </summary>
    Private Sub SetVisibility()
        Dim enable As Boolean

        enable = Me.CB_Autorepeat.Checked
        Me.TB_AutoRepeatInitialDelay.Enabled = enable
        Me.TB_AutoRepeatRate.Enabled = enable

        ' This combines the Config-based enabled state set in MyNew with the checkbox whenever
        ' controls are refilled or the checkbox changes.
        Me.BT_OneHandSettings.Enabled = Me.CB_OneHand.Checked AndAlso Config.OneHandMode_Enable

        ' With one entry or none there is nothing to choose, so the list is enabled only when it
        ' holds at least two items.
        Me.LB_KeyMapping.Enabled = (Me.LB_KeyMapping.Items.Count > 1)

        Me.TB_AutoScrollInterval.Enabled = Me.CB_Autoscroll.Checked
    End Sub

    ''' <summary>
    ''' Each comma-separated default gives one list entry, and its position is the numeric value
    ''' stored in the settings.
    ''' </summary>
    Private Class KeyboardSettings_Strings
        Public KeyboardEcho As String = "off,word,character,character or word"
        Public DeleteEcho As String = "deleted character or word,next deleted character or word, actual character or word"
    End Class

End Class
