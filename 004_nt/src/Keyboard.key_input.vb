' Turns device key events and PC keyboard events into application commands. NoteTakerKeys raises
' intermediate and released events, which go through add. add counts repeated presses and briefly
' holds back presses of function keys alone, so a quick second press can replace them. Events then
' reach send_new_iedata2 or send_new_PS2data2, which offer them to a fixed chain of handlers
' (menu, speech, autoscroll, status box, hint message, applications, then the active form),
' stopping at the first that consumes them. Synthetic keystrokes from SendKeystroke wait in a
' shared queue drained by a 10 ms timer. Real events queue behind them whenever that queue is not
' empty, so their order is kept.
Partial Public Class Keyboard
    '-----------------------------------------------------------------------------------------------------------------------------
    '   key_input
    '-----------------------------------------------------------------------------------------------------------------------------

    Private Class key_input
        Friend Shared WithEvents device_keys As NoteTakerKeys
        Private Shared last_sender As Object
        Private Shared lastkey As clsDeviceKeys
        ''' <summary>
        ''' Holds a function-key-only event for keytime_long, so that a repeat press can supersede
        ''' it before delivery.
        ''' </summary>
        Private Shared WithEvents Retain_timer As System.Windows.Forms.Timer
        Private Shared WithEvents KeystrokeTimer As System.Windows.Forms.Timer
        Private Shared retained_Skey As clsDeviceKeys = Nothing
        Friend Shared KeyboardLocked As Boolean = False
        Private Shared WaitingKeystrokes As New ArrayList
        ''' <summary>
        ''' Set when S1 is used with F1 to F8 to choose a profile, so the S1 events that follow do
        ''' not also act as a plain S1 press.
        ''' </summary>
        Private Shared Flag_Suppress_S1_Key As Boolean = False

        Public Shared Sub init()
            lastkey = Nothing
            device_keys = New NoteTakerKeys
            device_keys.init()
            Retain_timer = New System.Windows.Forms.Timer
            Retain_timer.Interval = Keyboard.settings.keytime_long + 1
            Retain_timer.Enabled = False
            KeystrokeTimer = New System.Windows.Forms.Timer
            KeystrokeTimer.Interval = 10
            KeystrokeTimer.Enabled = False
            ' External braille keyboards feed the same add path as the built-in keys.
            AddHandler clsExtBrlKeys.On_ExternalKeys, AddressOf ext_keys_keysReleased
        End Sub

        ''' <summary>
        ''' Keeps the timers and queues but clears the repeat history and the key state held in
        ''' NoteTakerKeys.
        ''' </summary>
        Public Shared Sub init_after_suspend()
            lastkey = Nothing
            device_keys.init()
        End Sub

        Public Shared Sub add(ByVal ie As clsDeviceKeys)
            If lastkey IsNot Nothing Then
                If ie.is_similar(lastkey) Then
                    ' The same chord starting within keytime_long of the previous one counts as a
                    ' repeat. Example with the default 450 ms: presses starting at 1000 and 1300
                    ' give multi 0 and 1, while a third at 1900 starts again at 0.
                    If ie.start_time - lastkey.start_time <= Keyboard.settings.keytime_long Then
                        ie.multi = lastkey.multi + 1
                    Else
                        ie.multi = 0
                    End If
                Else
                    ie.multi = 0
                End If
            Else
                ie.multi = 0
            End If
            lastkey = ie

            ' Every new event restarts the hold period.
            Retain_timer.Interval = Keyboard.settings.keytime_long
            Retain_timer.Enabled = False
            If retained_Skey IsNot Nothing Then
                ' A repeat while a function-key event is held replaces it, so a double press of S1
                ' delivers only the second event, with multi 1, once the timer expires.
                If ie.multi > 0 Then
                    retained_Skey = ie
                    Retain_timer.Enabled = True
                    Exit Sub
                End If
                ' A different event first flushes the held one, which keeps the original order.
                send_new_iedata(retained_Skey)
                retained_Skey = Nothing
            End If

            If ie.system_keys_only() Then
                retained_Skey = ie
                Retain_timer.Enabled = True
            Else
                send_new_iedata(ie)
            End If
        End Sub

        Private Shared Sub Retain_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Retain_timer.Tick
            ' With no active form the timer stays enabled, and delivery is retried on the next
            ' tick.
            If FormReader.ActiveForm Is Nothing Then Exit Sub
            Retain_timer.Enabled = False
            If retained_Skey IsNot Nothing Then
                send_new_iedata(retained_Skey)
                retained_Skey = Nothing
            End If
        End Sub

        Friend Shared Sub SendKeystroke(ByVal ie_data As clsDeviceKeys)
            ' Synthetic device keystrokes are always queued, even when the queue is empty, so they
            ' are delivered from the timer and not inside the caller.
            WaitingKeystrokes.Add(ie_data)
            KeystrokeTimer.Enabled = True
        End Sub

        Friend Shared Sub SendKeystroke(ByVal e As clsPS2Keys)
            If WaitingKeystrokes.Count = 0 Then
                send_new_PS2data(e)
            Else
                WaitingKeystrokes.Add(e)
                KeystrokeTimer.Enabled = True
            End If
        End Sub

        Private Shared Sub send_new_iedata(ByVal ie_data As clsDeviceKeys)
            If WaitingKeystrokes.Count = 0 Then
                send_new_iedata2(ie_data)
            Else
                WaitingKeystrokes.Add(ie_data)
                KeystrokeTimer.Enabled = True
            End If
        End Sub

        Friend Shared Sub send_new_PS2data(ByVal e As clsPS2Keys)
            ' The static queue prevents nesting: a key raised while a handler is still running is
            ' appended and handled by the outer loop after the current key finishes.
            Static queue As ArrayList = New ArrayList
            queue.Add(e)
            If queue.Count >= 2 Then Exit Sub
            While queue.Count > 0
                Dim ps2 As clsPS2Keys = CType(queue(0), clsPS2Keys)
                ' Handled is cleared so that an earlier run cannot mark the event as done.
                ps2.Handled = False
                send_new_PS2data2(ps2)
                queue.RemoveAt(0)
            End While
        End Sub

        Private Shared Sub ON_KeystrokeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeystrokeTimer.Tick
            If WaitingKeystrokes.Count > 0 Then
                Dim item As Object = WaitingKeystrokes(0)
                WaitingKeystrokes.RemoveAt(0)
                If TypeOf item Is clsDeviceKeys Then
                    send_new_iedata2(CType(item, clsDeviceKeys))
                ElseIf TypeOf item Is clsPS2Keys Then
                    send_new_PS2data2(CType(item, clsPS2Keys))
                End If
            End If
            ' One queued item is delivered per tick, and the timer stops once the queue is empty.
            If WaitingKeystrokes.Count <= 0 Then KeystrokeTimer.Enabled = False
        End Sub

        Friend Shared Sub send_new_iedata2(ByVal ie_data As clsDeviceKeys)
            Dim consumed As Boolean = False

            ' While the profile flag is set, lone S1 events are swallowed; the first final
            ' (non-intermediate) one also clears the flag.
            If ie_data.device_keys = NT_keys.FNa And Flag_Suppress_S1_Key Then
                If Not ie_data.IsIntermed() Then Flag_Suppress_S1_Key = False
                Exit Sub
            End If

            Power.ResetCounter()

            If Config.UI_Style = Config.enUI_Style.conversational Then
                ' In conversational style a lone dot 7 or dot 8 gets L added, so it can match
                ' command patterns for Backspace or Return.
                If Keyboard.settings.B7_IsBackspace AndAlso ie_data.device_keys = NT_keys.dot7 Then
                    ie_data.device_keys = ie_data.device_keys Or NT_keys.L
                ElseIf Keyboard.settings.B8_IsCarriageReturn AndAlso ie_data.device_keys = NT_keys.dot8 Then
                    ie_data.device_keys = ie_data.device_keys Or NT_keys.L
                End If
            End If

            Globals.ProntoMenu.GFunctions(ie_data, consumed)
            If consumed Then Exit Sub

            ' Normal-priority speech stops on any key before the abort command is checked, so that
            ' command only needs to be swallowed.
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)

            If ie_data.IsCommand(Keyboard.Commands.AbortSpeechOutput) Then
                consumed = True
                Exit Sub
            End If

            Globals.ProntoMenu.GFunctions2(ie_data, consumed)
            If consumed Then Exit Sub

            Autoscroll.CheckKeystroke(ie_data, consumed)
            If consumed Then Exit Sub

            ' The status box receives global keys only when it is the active form, which is
            ' checked by type name.
            If FormReader.ActiveForm IsNot Nothing AndAlso FormReader.ActiveForm.pF.GetType.Name = "StatusBox" Then
                CType(FormReader.ActiveForm.pF, StandardDialogs.StatusBox).ON_GlobalKeys(ie_data, consumed)
            End If
            If consumed Then Exit Sub

            If FormReader.UnobtrusiveMessage.IsActive() Then FormReader.UnobtrusiveMessage.ProntoKeyInfo(ie_data, consumed)
            If consumed Then Exit Sub

            AppManager.OfferGlobalKeys(ie_data, consumed)
            If consumed Then Exit Sub

            FormReader.ProntoKeyInfo(ie_data)
        End Sub

        Friend Shared Sub send_new_PS2data2(ByVal e As clsPS2Keys)
            Power.ResetCounter()
            If e.IsMakeCode Then Audio.Manager.kill(Audio.enPriority.NORMAL, False)

            If e.IsCommand(Keyboard.Commands.AbortSpeechOutput) Then
                e.Handled = True
                Exit Sub
            End If

            'S1 + F1..F8 selects a profile
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F8 AndAlso (device_keys.keys_pressed And Not NT_keys.Phantom) = NT_keys.FNa Then
                If e.IsMakeCode Then
                    Flag_Suppress_S1_Key = True
                Else
                    Globals.ProntoMenu.Profiles().UseProfile(CInt(e.KeyCode) - Keys.F1 + 1)
                End If
                e.Handled = True
                Exit Sub
            End If

            ' A remote screen-reader form sees the key before any of the local handling below.
            If FormReader.ActiveForm IsNot Nothing AndAlso FormReader.ActiveForm.pF.GetType.Name = "frmRemoteSR" Then
                FormReader.ActiveForm.RaiseEvent_ON_PS2Key(Nothing, e)
            End If
            If e.Handled Then
                e.ForwardToWinControl = False
                Exit Sub
            End If

            Static winKeyCombined As Boolean = False
            ' A Windows key pressed and released alone runs the long-S3 function on release. Any
            ' key pressed while it was held sets winKeyCombined and cancels that. The Windows key
            ' itself is always marked handled.
            If e.KeyCode = Keys.LWin Or e.KeyCode = Keys.RWin Then
                If Not e.LWin And Not e.RWin Then
                    If Not winKeyCombined Then Globals.ProntoMenu.S3_long_functionality()
                    winKeyCombined = False
                End If
                e.Handled = True
                Exit Sub
            End If
            If e.LWin Or e.RWin Then winKeyCombined = True

            If e.KeyCode = Keys.CapsLock OrElse e.KeyCode = Keys.Capital Then
                e.Handled = True
                If e.IsMakeCode Then
                    ' Caps Lock toggles the shared status on press only and is always marked
                    ' handled.
                    clsPS2Keys._CapsLockStatus = Not clsPS2Keys._CapsLockStatus
                    If Keyboard.settings.CapsLockBeep Then
                        If clsPS2Keys._CapsLockStatus Then
                            Audio.beep(Audio.enBeep.CapslockOn, True)
                        Else
                            Audio.beep(Audio.enBeep.CapslockOff, True)
                        End If
                    End If
                End If
                Exit Sub
            End If

            ' While Caps Lock is on, pressing a key outside the modifier and navigation keys
            ' listed below gives a warning beep.
            If e.IsMakeCode AndAlso Keyboard.settings.CapsLockBeep AndAlso clsPS2Keys.CapsLockStatus Then
                Select Case e.KeyCode
                    Case Keys.Shift, Keys.ShiftKey, Keys.Control, Keys.ControlKey, Keys.Menu
                    Case Keys.Apps, Keys.Delete, Keys.Back, Keys.Escape
                    Case Keys.Enter, Keys.Tab, Keys.Space
                    Case Keys.Right, Keys.Left, Keys.Up, Keys.Down
                    Case Else
                        Audio.beep(Audio.enBeep.CapslockOnWarning, False)
                End Select
            End If

            If FormReader.ActiveForm IsNot Nothing AndAlso FormReader.ActiveForm.pF.GetType.Name = "StatusBox" Then
                CType(FormReader.ActiveForm.pF, StandardDialogs.StatusBox).ON_GlobalPS2Keys(e)
            End If
            If e.Handled Then Exit Sub

            If FormReader.UnobtrusiveMessage.IsActive() Then FormReader.UnobtrusiveMessage.PS2KeyInfo(e)
            If e.Handled Then Exit Sub

            AppManager.OfferGlobalPS2Keys(e)
            ' Windows-key combinations are marked handled here, so they never reach the active
            ' form.
            If e.LWin Or e.RWin Then e.Handled = True
            If e.Handled Then Exit Sub

            FormReader.PS2KeyInfo(e)
        End Sub

        Private Shared Sub dev_keys_intermediate(ByVal ie As clsDeviceKeys) Handles device_keys.intermediate
            ie.sender = last_sender
            add(ie)
        End Sub

        Private Shared Sub dev_keys_keysReleased(ByVal ie As clsDeviceKeys) Handles device_keys.keysReleased
            ' Releases that arrive with no active form are discarded, not queued.
            If FormReader.ActiveForm Is Nothing Then Exit Sub
            ie.sender = FormReader.ActiveForm
            add(ie)
        End Sub

        Public Shared Sub ext_keys_keysReleased(ByVal ie As clsDeviceKeys)
            add(ie)
        End Sub
    End Class
End Class
