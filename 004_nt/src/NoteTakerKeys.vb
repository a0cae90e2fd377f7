Option Explicit On
Option Strict Off


''' <summary>Generate a single Key-Event of externally connected devices.</summary>
Class NoteTakerKeys
    ''' <summary>Connected keys at the moment</summary>
    ''' <remarks>It is not guaranteed, that a Key will never be assigned 2x.
    ''' So if your algorithm depends on that, check for it.</remarks>
    Friend keys_pressed As NT_keys = NT_keys.None
    ''' <summary>Released keys so far, but could not be sent yet.</summary>
    Private keys_released As NT_keys = NT_keys.None

    ''' <summary>Timer to generate intermediate events, if key(s) has been pressed for a minimum time.</summary>
    Private WithEvents timer1 As New Windows.Forms.Timer()
    ''' <summary>Flag, if an intermediate has been sent, in which case the end-event must be generated</summary>
    Private intermed_sent As Boolean
    ''' <summary>Timestamp of the first key pressed</summary>
    Private start_time As Int64

    Public Sub New()
        init()
    End Sub

    ''' <summary>Resets the object to its initial state</summary>
    Public Sub init()
        keys_pressed = nt.NT_keys.None
        keys_released = nt.NT_keys.None
        update_keys_act()
        timer1.Enabled = False
        intermed_sent = False
    End Sub

    ''' <summary>Occurs after a defined period of time, if at least on key is
    ''' pressed.</summary>
    ''' <param name="ie">Currently pressed keys, timestamp of the first key pressed and minimum time the event has lasted</param>
    Public Event intermediate(ByVal ie As Keyboard.clsDeviceKeys)

    ''' <summary>Occurs, if all keys have been released after being pressed.</summary>
    ''' <param name="ie">Keys that have been pressed, timestamp of the first key pressed and time the event has lasted</param>
    Public Event keysReleased(ByVal ie As Keyboard.clsDeviceKeys)

    ''' <summary>A Phantom-Key hes changed it's state</summary>
    Public Sub OnPhantomKeyChange(ByVal phantom As Int32, ByVal TimeStamp As Int64)
        ' Any phantom value above zero counts as a press; zero or below counts as its release.
        If phantom > 0 Then
            ' TestFirstKey must run before the key is added to keys_pressed, because it treats an
            ' empty keys_pressed as the start of a new chord.
            TestFirstKey(TimeStamp, False)
            keys_pressed = keys_pressed Or NT_keys.Phantom
        Else
            keys_released = keys_released Or (keys_pressed And NT_keys.Phantom)
            TestAllReleased(TimeStamp)
        End If
        update_keys_act()
    End Sub

    ''' <summary>One ore more braille- or sensor keys have changed</summary>
    Public Sub OnBrailleKeyChange(ByVal brl As Int32, ByVal pos As Int32, ByVal TimeStamp As Int64)
        ' brl and pos each carry the full current state of their group. A nonzero value only adds
        ' keys, so a key let go while others are held stays in the chord and is still reported on
        ' release.
        If brl <> 0 Or pos <> 0 Then
            TestFirstKey(TimeStamp, False)
        End If

        ' Zero means every braille key is up. Only keys that were actually pressed are marked
        ' released.
        If brl = 0 Then
            keys_released = keys_released Or (keys_pressed And NT_keys.AllBraille)
        Else
            keys_pressed = keys_pressed Or NT_conv_brl(brl)
        End If

        If pos = 0 Then
            ' Marks as released whichever pressed keys fall in this mask. Only what lies inside it
            ' can count as let go when pos drops to zero.
            keys_released = keys_released Or (keys_pressed And CType(&H2003FFFF00000000L, NT_keys))
        Else
            keys_pressed = keys_pressed Or NT_conv_pos(pos)
        End If

        ' The release event is checked only when both groups read zero.
        If brl = 0 And pos = 0 Then
            TestAllReleased(TimeStamp)
        End If
        update_keys_act()
    End Sub

    ''' <summary>Ore more System- or Function-Keys have changed</summary>
    Public Sub OnSysKeyChange(ByVal sys As Int32, ByVal TimeStamp As Int64)
        Dim slow As Boolean = False
        Dim b As NT_keys = NT_conv_sys(sys)

        ' A zero or unmapped sys value releases the pressed keys inside &H7C00.
        If b = NT_keys.None Then
            keys_released = keys_released Or (keys_pressed And CType(&H7C00L, NT_keys))
            TestAllReleased(TimeStamp)
        Else
            ' The longer hold time applies only if FNd starts the chord, since TestFirstKey
            ' ignores slow for later keys.
            If b = NT_keys.FNd Then
                slow = True
            End If
            TestFirstKey(TimeStamp, slow)
            keys_pressed = keys_pressed Or NT_conv_sys(sys)
        End If

        update_keys_act()
    End Sub

    ''' <summary>Joystick-Keys have changed</summary>
    Public Sub OnJoyKeyChange(ByVal j As Int32, ByVal TimeStamp As Int64)
        If j = 0 Then
            keys_released = keys_released Or (keys_pressed And NT_keys.joy_all)
            TestAllReleased(TimeStamp)
        Else
            TestFirstKey(TimeStamp, False)
            keys_pressed = keys_pressed Or NT_conv_joy(j)
        End If

        update_keys_act()
    End Sub

    '/* ----------------------------------------------------- test timeouts ------- */

    ''' <summary>Gets called on first key press.</summary>
    ''' <param name="TimeStamp">TimeStamp of the key pressed</param>
    ''' <param name="slow">True: Keytime_verylong, False Keytime_long</param>
    Private Sub TestFirstKey(ByVal TimeStamp As Int64, ByVal slow As Boolean)
        Dim first As Boolean

        ' Only the first key of a chord fixes start_time and restarts the timer. Keys added later
        ' do not extend the hold time.
        first = (keys_pressed = 0)

        If first Then
            start_time = TimeStamp
            timer1.Enabled = False
            If slow = True Then
                timer1.Interval = Keyboard.settings.keytime_verylong
            Else
                timer1.Interval = Keyboard.settings.keytime_long
            End If
            timer1.Enabled = True

            intermed_sent = False
        End If
    End Sub

    ''' <summary>Gets called, when all keys has been released</summary>
    ''' <param name="TimeStamp">TimeStamp of last key released</param>
    Private Sub TestAllReleased(ByVal TimeStamp As Int64)
        Dim end_event As Boolean

        ' This compares the two masks as numbers, not as sets. The end event fires once the
        ' released value reaches the pressed value.
        end_event = (keys_released >= keys_pressed)

        If end_event Then
            timer1.Enabled = False
            ' After an intermediate event has been sent, the release raises no second event and
            ' only resets the state.
            If intermed_sent = False Then
                Dim ie As New Keyboard.clsDeviceKeys()
                With ie
                    ' Bit &H8000 is never reported. A chord made only of that bit raises nothing.
                    .device_keys = keys_pressed And Not CType(&H8000L, NT_keys)
                    .PositionKeyEx = PositionKeyEx
                    .start_time = start_time
                    .duration = TimeStamp - start_time
                    .sender = Nothing
                End With

                If ie.device_keys <> nt.NT_keys.None Then
                    RaiseEvent keysReleased(ie)
                End If
            End If
            ' Every completed chord resets all state, so the next press starts fresh.
            init()
        End If
    End Sub

    ''' <summary>Timer gives the event for a minimum time</summary>
    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        ' Exits while the timer is still enabled, so the tick repeats every interval until a form
        ' is active.
        If FormReader.ActiveForm Is Nothing Then Exit Sub

        timer1.Enabled = False
        test_and_throw_input_event(stat_enum.intermed)
    End Sub

    ''' <summary>Sends keys down or intermediate event</summary>
    ''' <param name="stat">Type of event to send</param>
    Private Sub test_and_throw_input_event(ByVal stat As stat_enum)
        Dim keys As NT_keys

        If stat = stat_enum.up Then Exit Sub

        ' &H8000 is stripped here as well, matching the release event.
        keys = keys_pressed And Not CType(&H8000L, NT_keys)

        If keys = nt.NT_keys.None Then Exit Sub

        'only function keys, only joystick keys or the record key alone throw the event
        If ((keys And Not CType(&H3C00L, NT_keys)) <> NT_keys.None) AndAlso _
           ((keys And Not CType(&H1F000000L, NT_keys)) <> NT_keys.None) AndAlso _
           ((keys And Not CType(&H4000L, NT_keys)) <> NT_keys.None) Then Exit Sub

        'throw the event ...
        Dim ie As New Keyboard.clsDeviceKeys()

        With ie
            .device_keys = keys
            .start_time = start_time
            ' Reports a duration just past the hold threshold rather than a measured time.
            .duration = timer1.Interval + 1
            .sender = Nothing
            .IsIntermediate = True
        End With

        If ie.device_keys <> nt.NT_keys.None Then
            RaiseEvent intermediate(ie)
            ' Rec held alone still lets the release event fire later. Any other chord sends only
            ' this intermediate event.
            If keys <> NT_keys.Rec Then
                intermed_sent = True
            End If
        End If
    End Sub

    Private Sub update_keys_act()
        ' The keys still held: pressed minus released. It is published to busy after every change.
        keys_actual = keys_pressed And Not keys_released
        busy.DeviceKeys = keys_actual
    End Sub

    Dim keys_actual As NT_keys

    'Com-Protocol -> internal code
    Private Function NT_conv_brl(ByVal b As Int32) As NT_keys
        Dim nt_b As NT_keys = nt.NT_keys.None

        ' Bits 0-7 map to dot1-dot8, bits 8-13 to D1-D6, bit 14 to L and bit 15 to R. For example,
        ' 257 gives dot1 and D1.
        If (b And 1) Then nt_b = nt_b Or nt.NT_keys.dot1
        If (b And 2) Then nt_b = nt_b Or nt.NT_keys.dot2
        If (b And 4) Then nt_b = nt_b Or nt.NT_keys.dot3
        If (b And 8) Then nt_b = nt_b Or nt.NT_keys.dot4
        If (b And 16) Then nt_b = nt_b Or nt.NT_keys.dot5
        If (b And 32) Then nt_b = nt_b Or nt.NT_keys.dot6
        If (b And 64) Then nt_b = nt_b Or nt.NT_keys.dot7
        If (b And 128) Then nt_b = nt_b Or nt.NT_keys.dot8
        If (b And 256) Then nt_b = nt_b Or nt.NT_keys.D1
        If (b And 512) Then nt_b = nt_b Or nt.NT_keys.D2
        If (b And 1024) Then nt_b = nt_b Or nt.NT_keys.D3
        If (b And 2048) Then nt_b = nt_b Or nt.NT_keys.D4
        If (b And 4096) Then nt_b = nt_b Or nt.NT_keys.D5
        If (b And 8192) Then nt_b = nt_b Or nt.NT_keys.D6
        If (b And 16384) Then nt_b = nt_b Or nt.NT_keys.L
        If (b And 32768) Then nt_b = nt_b Or nt.NT_keys.R

        NT_conv_brl = nt_b
    End Function

    'Converts Sensor-Value from Native Notetaker to ntkeys
    Dim PositionKeyEx As Integer

    Private Function NT_conv_pos(ByVal s As Int32) As NT_keys
        Dim nt_s As NT_keys = NT_keys.None

        ' Sensor values 1..18 map to CR_0..CR_17. Any other nonzero value becomes CR_Extended, and
        ' its raw value is kept in PositionKeyEx and copied into the release event.
        Select Case s
            Case 1
                nt_s = nt_s Or NT_keys.CR_0
            Case 2
                nt_s = nt_s Or NT_keys.CR_1
            Case 3
                nt_s = nt_s Or NT_keys.CR_2
            Case 4
                nt_s = nt_s Or NT_keys.CR_3
            Case 5
                nt_s = nt_s Or NT_keys.CR_4
            Case 6
                nt_s = nt_s Or NT_keys.CR_5
            Case 7
                nt_s = nt_s Or NT_keys.CR_6
            Case 8
                nt_s = nt_s Or NT_keys.CR_7
            Case 9
                nt_s = nt_s Or NT_keys.CR_8
            Case 10
                nt_s = nt_s Or NT_keys.CR_9
            Case 11
                nt_s = nt_s Or NT_keys.CR_10
            Case 12
                nt_s = nt_s Or NT_keys.CR_11
            Case 13
                nt_s = nt_s Or NT_keys.CR_12
            Case 14
                nt_s = nt_s Or NT_keys.CR_13
            Case 15
                nt_s = nt_s Or NT_keys.CR_14
            Case 16
                nt_s = nt_s Or NT_keys.CR_15
            Case 17
                nt_s = nt_s Or NT_keys.CR_16
            Case 18
                nt_s = nt_s Or NT_keys.CR_17
            Case Else
                PositionKeyEx = s
                nt_s = nt_s Or NT_keys.CR_Extended
        End Select

        Return nt_s
    End Function

    Private Function NT_conv_sys(ByVal s As Int32) As NT_keys
        Dim nt_s As NT_keys = nt.NT_keys.None

        ' Bits 0-4 map to FNa, FNb, FNc, FNd and Rec. Higher bits are ignored.
        If (s And 1) Then nt_s = nt_s Or nt.NT_keys.FNa
        If (s And 2) Then nt_s = nt_s Or nt.NT_keys.FNb
        If (s And 4) Then nt_s = nt_s Or nt.NT_keys.FNc
        If (s And 8) Then nt_s = nt_s Or nt.NT_keys.FNd
        If (s And 16) Then nt_s = nt_s Or nt.NT_keys.Rec

        Return nt_s
    End Function

    Private Function NT_conv_joy(ByVal j As Int32) As NT_keys
        Dim nt_j As NT_keys = nt.NT_keys.None

        If (j And 1) Then nt_j = nt_j Or nt.NT_keys.joy_up
        If (j And 2) Then nt_j = nt_j Or nt.NT_keys.joy_left
        If (j And 4) Then nt_j = nt_j Or nt.NT_keys.joy_down
        If (j And 8) Then nt_j = nt_j Or nt.NT_keys.joy_right
        If (j And 16) Then nt_j = nt_j Or nt.NT_keys.joy_push

        Return nt_j
    End Function

End Class
