' Receives raw input callbacks from the device libraries (braille keys, display keys, joystick,
' system keys, touch sensor, phantom and PC keyboard) and turns them into key events for the rest
' of the program. Device callbacks update the shared fields BrailleKeys, SensorValue, Direction,
' SysKeys and Phantom, and AddToList queues a snapshot of all of them. timer1 drains these
' snapshots in order into NoteTakerKeys in key_input, which builds clsDeviceKeys events. PC
' keyboard callbacks become clsPS2Keys and go straight to key_input. init must run first, because
' it loads the settings every other part reads, builds the command and shifted-key tables,
' registers the handlers and applies the key mapping.
Imports System.Threading
Imports VarioLib
Imports System.Collections
Imports System.Runtime.InteropServices



Partial Public Class Keyboard
    'wird als erstes abgefeuert
    Public Shared Event On_PS2Key_Preprocess(ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)
    'wird als letztes abgefeuert
    Public Shared Event On_PS2Key_Postprocess(ByVal ProntoKeyData As clsPS2Keys, ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)

#Region "Initialisation"
    ''' <summary>
    ''' Defaults, replaced in init by the values stored in Pronto.xml.
    ''' </summary>
    Friend Class KeyboardSettings
        ''' <summary>
        ''' Milliseconds. clsDeviceKeys compares press durations against these, and key_input also
        ''' uses keytime_long as the gap allowed between repeated presses.
        ''' </summary>
        Public keytime_long As Integer = 450
        Public keytime_verylong As Integer = 1000
        ''' <summary>
        ''' 2 makes pronto_keys_OnBrailleKeys reorder the finger keys with ToMode2; 1 leaves them as
        ''' they are.
        ''' </summary>
        Public BrlKbdMode As Integer = 1 'PIKeys.PRONTO_KBMODE_COMPOSITE

        Public B7_IsBackspace As Boolean = True
        Public B8_IsCarriageReturn As Boolean = True

        Public SpeedInput As Boolean = True 'SCI
        Public OneHandMode As Boolean = False 'SCI
        Public CapsLockBeep As Boolean = True

        Public KeyboardEcho As Integer = 3
        Public DeleteEcho As Integer = 0

        Public AutoRepeat As Boolean = False
        Public AutoRepeatDelay As Integer = 1000
        ''' <summary>
        ''' Joystick repeats per second after the initial delay; 0 disables joystick auto-repeat.
        ''' </summary>
        Public AutoRepeatRate As Integer = 4

        Public Layout As String = Config.KeyboardLayout

        Public Autoscroll As Boolean = False
        ''' <summary>
        ''' Milliseconds between autoscroll steps; SpeedUp keeps it at 500 or more, and SlowDown at
        ''' 10000 or less.
        ''' </summary>
        Public AutoscrollInterval As Integer = 2000

        ''' <summary>
        ''' Path of the .km file that KeyMapping.init applies at the end of init.
        ''' </summary>
        Public KeyMapping As String = ""

        Public Sub New()
            ' This runs before the stored settings are read, so stored values can still override
            ' these conversational defaults.
            If Config.UI_Style = Config.enUI_Style.conversational Then
                B7_IsBackspace = True
                B8_IsCarriageReturn = True
                SpeedInput = False
            End If
        End Sub
    End Class

    Friend Shared settings As KeyboardSettings


    ''' <summary>
    ''' Queue of clsLstData snapshots, filled by AddToList and drained by timer1_Tick.
    ''' </summary>
    Private Shared lst As ArrayList

    ''' <summary>
    ''' Snapshot of every input state field at the moment of one callback. evtType tells the drain
    ''' which field changed: 0 braille, display or sensor; 1 joystick; 2 system keys; 4 phantom.
    ''' </summary>
    Private Class clsLstData
        Public TimeStamp As Long
        Public evtType As Integer
        Public BK As Integer
        Public SV As Integer
        Public Dir As Integer
        Public SK As Integer
        Public Phantom As Integer

        Public Sub New(ByVal evtType As Integer, ByVal BrailleKeys As Integer, ByVal SensorValue As Integer, ByVal Direction As Integer, ByVal SysKeys As Integer, ByVal Phantom As Integer, ByVal TimeStamp As Long)
            Dim tmp As Date = New Date
            With Me
                .evtType = evtType
                .BK = BrailleKeys
                .SV = SensorValue
                .Dir = Direction
                .SK = SysKeys
                .Phantom = Phantom
                .TimeStamp = TimeStamp
            End With
        End Sub
    End Class

    Shared WithEvents timer1 As System.Windows.Forms.Timer
    Shared WithEvents AR_Joystic_Timer As System.Windows.Forms.Timer
    Shared AR_Joystic_Direction As Integer
    Shared AR_Joystic_Timestamp As Long

    ''' <summary>
    ''' BrailleKeys holds finger keys in bits 0 to 7, display keys in bits 8 to 13 and the two extra
    ''' braille keys in bits 14 and 15; each callback clears only its own bits.
    ''' </summary>
    Shared BrailleKeys, SensorValue, Direction, SysKeys As Integer
    Private Shared MyShiftedKeys As ArrayList

    Friend Shared Sub init()

        settings = New KeyboardSettings
        ' Settings are read first because every following step and key_input.init depend on them.
        FormReader.ReadUserData(settings, "Pronto.xml", "")
        If Not Config.OneHandMode_Enable Then settings.OneHandMode = False Else KeyboardOneHand.init()

        SetKeyboardLayout(settings.Layout)

        For Each kl As ProntoLib2.ProntoInputEx.KeyboardLayout In ProntoLib2.ProntoInputEx.KeyboardLayouts
            If kl.Name.ToLower = settings.Layout.ToLower Then
                ProntoLib2.ProntoInputEx.KeyboardLayouts.CurrentLayout = kl
                Exit For
            End If
        Next


        Init_MyShiftedKeys()
        key_input.init()
        AddHandler VarioUltraInputEx.OnBrailleKeys, AddressOf pronto_keys_OnBrailleKeys
        AddHandler VarioUltraInputEx.OnDisplayKeys, AddressOf pronto_keys_OnDisplayKeys
        AddHandler VarioUltraInputEx.OnJoystick, AddressOf pronto_keys_OnJoystick
        AddHandler VarioUltraInputEx.OnKey, AddressOf pronto_keys_OnSysKey
        AddHandler VarioUltraInputEx.OnSensor, AddressOf pronto_keys_OnSensor
        AddHandler VarioUltraInputEx.OnPotentiometer, AddressOf OnPotentiometer

        AddHandler ProntoLib2.ProntoInputEx.OnKeyboard, AddressOf pronto_keys_OnKeyboard
        AddHandler ProntoLib2.ProntoInputEx.OnPICError, AddressOf pronto_OnPicError
        AddHandler ProntoLib2.ProntoInputEx.OnFnKey, AddressOf pronto_keys_OnFnKey
        AddHandler VarioUltraInputEx.OnModeSwitch, AddressOf varioUltra_keys_OnModeSwitch
        AddHandler VarioUltraInputEx.OnLockSwitch, AddressOf varioUltra_keys_OnLockSwitch
        AddHandler VarioLib.BrailleDisplayMode.Started, AddressOf varioUltra_BrailleDisplayMode_Started
        AddHandler VarioLib.BrailleDisplayMode.Stopped, AddressOf varioUltra_BrailleDisplayMode_Stopped


        AddHandler VarioUltraInputEx.OnInputChanged, AddressOf pronto_keys_OnInputChanged

        lst = New ArrayList

        timer1 = New System.Windows.Forms.Timer
        timer1.Interval = 50
        timer1.Enabled = True

        ' Setting the property also switches the PC keyboard to mode 0.
        QwertKbd_inBrlMode = False

        ProntoLib2.ProntoInputEx.KeyboardAutorepeatInitialDelay = settings.AutoRepeatDelay
        ProntoLib2.ProntoInputEx.KeyboardAutorepeatRate = settings.AutoRepeatRate

        AR_Joystic_Timer = New System.Windows.Forms.Timer
        AR_Joystic_Timer.Enabled = False

        InitAbstractionTables()
        varioUltra_InitModeSwitch()
        ' Applied last, once the settings are loaded; an unnamed or missing file leaves the device
        ' mapping unchanged.
        KeyMapping.init(settings.KeyMapping)
    End Sub


    ''' <summary>
    ''' Matches layout names case-insensitively; returns False and keeps the current layout when no
    ''' name matches.
    ''' </summary>
    Friend Shared Function SetKeyboardLayout(ByVal name As String) As Boolean
        For Each kl As ProntoLib2.ProntoInputEx.KeyboardLayout In ProntoLib2.ProntoInputEx.KeyboardLayouts
            If kl.Name.ToLower = name.ToLower Then
                ProntoLib2.ProntoInputEx.KeyboardLayouts.CurrentLayout = kl
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Forgets held keys and repeat history, so a lock or mode switch cannot leave keys stuck.
    ''' </summary>
    Friend Shared Sub ClearDeviceKeys()
        key_input.init_after_suspend()
    End Sub

    Friend Shared Sub init_after_suspend()
        key_input.init_after_suspend()
        varioUltra_InitModeSwitch()

    End Sub

    Friend Shared Function IsLocked() As Boolean
        Return (key_input.KeyboardLocked)
    End Function

#End Region

#Region "Pelvenix-specific"
    Friend Shared Sub SendKeystroke(ByVal ie_data As clsDeviceKeys)
        key_input.SendKeystroke(ie_data)
    End Sub

    Friend Shared Sub SendKeystroke(ByVal e As clsPS2Keys)
        key_input.SendKeystroke(e)
    End Sub


#End Region

    '--------------------------------------------------------------------------------------------------------------------------------------------------------
    ' Events
    '--------------------------------------------------------------------------------------------------------------------------------------------------------

#Region "PROCEED VARIO-EVENTS"
    Private Shared Sub varioUltra_keys_OnLockSwitch(ByVal key As Boolean, ByVal TimeStamp As Long)
        ClearDeviceKeys()
        Power.ResetCounter()
    End Sub

    Private Shared Sub varioUltra_keys_OnModeSwitch(ByVal ModeBrailleDisplay As Boolean, ByVal TimeStamp As Long)
        ClearDeviceKeys()
        Power.ResetCounter()
        debugsci.write("OnModeSwitch(" & ModeBrailleDisplay.ToString & ")")

        Dim bd_in_bdm As Boolean = False

        If ModeBrailleDisplay Then

        Else

        End If
    End Sub

    Private Shared Sub varioUltra_BrailleDisplayMode_Started(ByVal channel As VarioLib.BrailleDisplayMode.Channels, ByVal deviceName As String)
        debugsci.write("BrailleDisplayMode started: device " & deviceName)
    End Sub

    Private Shared Sub varioUltra_BrailleDisplayMode_Stopped()
        debugsci.write("BrailleDisplayMode stopped")
        FormReader.GotInfo_Shared(True, False, False)
    End Sub

    Private Shared Sub varioUltra_InitModeSwitch()

    End Sub

    ''' <summary>
    ''' KeyCnt is the number of keys held. Only the changes from none to some, and back to none, are
    ''' queued, as Phantom 1 and 0.
    ''' </summary>
    Friend Shared Sub pronto_keys_OnInputChanged(ByVal KeyCnt As Integer, ByVal timeStamp As Long)

        Static ea As Integer = 0
        If ea = 0 And KeyCnt > 0 Then
            Phantom = 1
            AddToList(4, timeStamp)
        ElseIf ea > 0 And KeyCnt = 0 Then
            Phantom = 0
            AddToList(4, timeStamp)
        End If
        ea = KeyCnt
    End Sub

#End Region

#Region "KEYBOARD EVENTS"

    Shared Phantom As Integer = 0

    Friend Shared Sub pronto_keys_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)

        ' In one-hand mode, OneHand clears the key bits it takes over in Keys, and processing
        ' continues with whatever remains.
        If settings.OneHandMode AndAlso OneHand.OnBrailleKeys(Keys, TimeStamp, SysKeys) Then Exit Sub

        Static ej As Integer = 0
        Static el As Integer = 0
        Static en As Integer = 0 'last braille keys (fingers and dots)

        Dim f, d As Integer

        ' Reports with bit 16 set update the second group (el), and all others the finger group
        ' (ej). The two are ORed, so a report for one group keeps the last state of the other.
        ' pronto_keys_OnSysKey uses this path to inject its bits 8 and 9.
        If (Keys And 65536) Then
            'get dots
            el = Keys And &HFFFF
        Else
            'get fingers
            ej = Keys
        End If


        Keys = ej Or el

        ' An unchanged combined state is not queued again.
        If Keys = en Then Return
        en = Keys

        'Behandlung Fingertasten
        f = Keys And &HFF
        Select Case settings.BrlKbdMode
            Case 1 'PIKeys.PRONTO_KBMODE_COMPOSITE
            Case 2 'PIKeys.PRONTO_KBMODE_NT20COMPAT
                ToMode2(f)
        End Select

        'Behandlung Brailletasten10
        d = (Keys And (&H3 << 8)) << 6
        ' Bits 8 and 9 of the combined keys have been moved to bits 14 and 15; for example, Keys =
        ' &H301 gives f = &H01 and d = &HC000. &HC0FF clears exactly the bits this handler owns
        ' and leaves display-key bits 8 to 13 as they are.
        BrailleKeys = BrailleKeys And Not &HC0FF
        BrailleKeys = BrailleKeys Or f Or d
        AddToList(0, TimeStamp)
    End Sub

    ''' <summary>
    ''' Moves each finger bit to a new position, one to one, so a chord keeps its number of keys;
    ''' for example, &amp;H03 becomes &amp;H41.
    ''' </summary>
    Private Shared Sub ToMode2(ByRef fingers As Integer)
        Dim a = 0
        'indexfinger links
        If (fingers And &H1) Then a = a Or &H40
        If (fingers And &H2) Then a = a Or &H1

        If (fingers And &H4) Then a = a Or &H2
        If (fingers And &H8) Then a = a Or &H80

        If (fingers And &H10) Then a = a Or &H8
        If (fingers And &H20) Then a = a Or &H10

        If (fingers And &H40) Then a = a Or &H4
        If (fingers And &H80) Then a = a Or &H20

        fingers = a

    End Sub


    ''' <summary>
    ''' Display keys are multiplied by 256 into bits 8 to 13 of BrailleKeys, replacing the previous
    ''' display state; Keys = 5 gives &amp;H500.
    ''' </summary>
    Private Shared Sub pronto_keys_OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)

        Dim d As Integer

        'Behandlung Displaytasten
        d = Keys * 256
        BrailleKeys = BrailleKeys And Not &H3F00
        BrailleKeys = BrailleKeys Or d
        AddToList(0, TimeStamp)
    End Sub

    Friend Shared Sub pronto_keys_OnJoystick(ByVal Dir As Integer, ByVal TimeStamp As Long)

        ' Only the low five direction bits are kept; 0 means released and stops auto-repeat.
        Dir = Dir And &H1F
        Direction = Dir
        AddToList(1, TimeStamp)
        If Dir = 0 Then
            AR_Joystic_Timer.Enabled = False
        End If

        ' Auto-repeat starts on each non-zero direction with the initial delay, and the tick then
        ' switches to the repeat rate.
        If (settings.AutoRepeat And Not Dir = 0 And Not settings.AutoRepeatRate = 0) Then
            AR_Joystic_Direction = Dir
            AR_Joystic_Timestamp = TimeStamp
            With AR_Joystic_Timer
                .Interval = settings.AutoRepeatDelay
                .Enabled = True
            End With
        End If


    End Sub

    ''' <summary>
    ''' Each tick fakes a release and a new press of the held direction, so NoteTakerKeys sees
    ''' separate presses. Timestamps advance by the interval just elapsed, and the press is stamped
    ''' 1 later than the release so the two stay ordered. Example with delay 1000 and rate 4: the
    ''' first tick comes after 1000 ms, and later ones every 1000 \ 4 = 250 ms.
    ''' </summary>
    Private Shared Sub AR_Joystic_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AR_Joystic_Timer.Tick
        Try

            AR_Joystic_Timestamp = AR_Joystic_Timestamp + AR_Joystic_Timer.Interval
            AR_Joystic_Timer.Interval = 1000 \ settings.AutoRepeatRate

            Direction = 0
            ' Phantom is forced to 0 for the fake release and restored for the fake press.
            Dim x As Integer = Phantom
            Phantom = 0
            AddToList(4, AR_Joystic_Timestamp)
            AddToList(1, AR_Joystic_Timestamp)

            Direction = AR_Joystic_Direction
            Phantom = x
            AddToList(4, AR_Joystic_Timestamp + 1)
            AddToList(1, AR_Joystic_Timestamp + 1)

        Catch ex As Exception
        End Try
    End Sub


    Friend Shared Sub pronto_keys_OnSysKey(ByVal SystemKeys As Integer, ByVal TimeStamp As Long)

        Static bf As Integer = 0
        Static lastks As Integer = 0


        Dim x = 0
        ' System key &H20 becomes bit 256, and &H40 alone (after &H20 is removed) becomes bit 512,
        ' of a bit-16 report to pronto_keys_OnBrailleKeys, where they land in BrailleKeys bits 14
        ' and 15. Example: &H60 gives x = 768 and leaves SystemKeys 0, but &H41 passes on
        ' unchanged as system keys.
        If (SystemKeys And &H20) Then
            x = x Or 256
            SystemKeys = SystemKeys And (Not &H20)
        End If
        If (SystemKeys = &H40) Then
            x = x Or 512
            SystemKeys = SystemKeys And (Not &H40)
        End If
        ' bf remembers the last injected value, so only changes reach the braille handler.
        If x <> bf Then
            pronto_keys_OnBrailleKeys(x Or 65536, TimeStamp)
            bf = x
        End If

        If SystemKeys = lastks Then Return
        ' lastks is updated before the PIC-error check, so a value ignored there also counts as
        ' already seen afterwards.
        lastks = SystemKeys

        ' Changes stamped within 10 of the last PIC error are ignored.
        If (TimeStamp >= PicError_Timestamp AndAlso TimeStamp < PicError_Timestamp + 10) Then
            'ignored due to PIC error (waiting for timestamps to get synchronized)
            Exit Sub
        End If
        SysKeys = SystemKeys
        AddToList(2, TimeStamp)
    End Sub

    Private Shared PicError_Timestamp As Long = 0
    Private Shared Sub pronto_OnPicError(ByVal errorcode As Integer, ByVal timestamp As Long)

        ' A PIC error releases every system key and records its timestamp for the ignore window in
        ' pronto_keys_OnSysKey.
        PicError_Timestamp = timestamp
        SysKeys = 0
        AddToList(2, timestamp)

    End Sub


    Private Shared Sub pronto_keys_OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)

        ' The sensor value travels with braille snapshots (event type 0).
        SensorValue = Sensor
        AddToList(0, TimeStamp)
    End Sub

    Private Shared Sub OnPotentiometer(ByVal value As Integer)

        Audio.Mixer.MasterVolume = value

    End Sub

    Private Shared FnIsPressed As Boolean = False

    Friend Shared Ignore_OnKeyboard As Boolean = False
    ''' <summary>
    ''' Preprocess handlers may eat the key before anything else runs; Fn with a lowercase b is
    ''' eaten as well.
    ''' </summary>
    Private Shared Sub pronto_keys_OnKeyboard(ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)

        If Ignore_OnKeyboard Then Exit Sub
        RaiseEvent On_PS2Key_Preprocess(VirtualKey, KeyType, Character, EatKey)
        If EatKey Then Exit Sub

        If FnIsPressed And Character = "b" Then
            EatKey = True
            Exit Sub
        End If

        Static lShift As Boolean = False
        Static lCtrl As Boolean = False
        Static lAlt As Boolean = False

        Static Lwin As Boolean = False
        Static Rwin As Boolean = False


        Static CapsLockKey As Boolean = False

        Static lastVirtualKey As Integer = Keys.None
        Static lastKeyType As Integer = Keys.None
        Static lastTickCount As Integer = 0

        ' Bit 0 of KeyType clear means a key press; this flag, named capslock here, is passed on
        ' as IsMakeCode.
        Dim capslock As Boolean = (KeyType And 1) = 0
        Dim lastPS2Key As clsPS2Keys = Nothing
        Dim rawVirtualKey As Integer = VirtualKey

        ' The same press repeated within 100 ms is eaten as a duplicate; releases are never
        ' filtered here.
        If VirtualKey = lastVirtualKey AndAlso KeyType = lastKeyType AndAlso _
            capslock AndAlso (System.Environment.TickCount - lastTickCount) < 100 Then
            EatKey = True
            Exit Sub
        End If

        ' Only the left Shift, Ctrl and Alt keys are tracked, each flag following its own press
        ' and release; Num Lock shares the Caps Lock flag.
        Select Case CType(VirtualKey, System.Windows.Forms.Keys)
            Case Keys.LMenu : lAlt = capslock
            Case Keys.LControlKey : lCtrl = capslock
            Case Keys.LShiftKey : lShift = capslock

            Case Keys.LWin : Lwin = capslock
            Case Keys.RWin : Rwin = capslock

            Case Keys.CapsLock, Keys.NumLock : CapsLockKey = capslock

        End Select

        ' Held modifiers are added to the key data, so KeyEventArgs reports Shift, Control and
        ' Alt.
        If lCtrl Then VirtualKey = VirtualKey Or Keys.Control Or Keys.LControlKey

        If lShift Then VirtualKey = VirtualKey Or Keys.Shift Or Keys.LShiftKey
        If lAlt Then VirtualKey = VirtualKey Or Keys.Alt Or Keys.LMenu


        lastPS2Key = New clsPS2Keys(capslock, CType(VirtualKey, System.Windows.Forms.Keys), Character, Lwin, Rwin, CapsLockKey)

        Dim autorepeat As Boolean = settings.AutoRepeat
        ' Enter never auto-repeats, whatever the setting.
        If lastPS2Key.KeyCode = Keys.Enter Then autorepeat = False

        ' A dropped auto-repeat ends up eaten, because ForwardToWinControl stays False.
        If lastPS2Key.IsAutoRepeat And Not autorepeat Then
            lastPS2Key.ForwardToWinControl = False
        Else


            key_input.send_new_PS2data(lastPS2Key)
        End If

        ' Left Shift, Ctrl or Alt alone, and Alt combinations, are always eaten. Any other key
        ' reaches the system only when a handler has set ForwardToWinControl.
        If CType(VirtualKey, System.Windows.Forms.Keys) = (Keys.Shift Or Keys.LShiftKey) Then
            'shift release nicht weiterreichen
            EatKey = True
        ElseIf CType(VirtualKey, System.Windows.Forms.Keys) = (Keys.Control Or Keys.LControlKey) Then
            EatKey = True
        ElseIf CType(VirtualKey, System.Windows.Forms.Keys) = (Keys.Alt Or Keys.LMenu) Then
            EatKey = True
        ElseIf (CType(VirtualKey, System.Windows.Forms.Keys) And (Keys.Alt Or Keys.LMenu)) _
            And (Not CType(VirtualKey, System.Windows.Forms.Keys) = (Keys.Alt Or Keys.LMenu)) Then
            'alt+key keine Funktion;
            EatKey = True
        Else
            EatKey = Not lastPS2Key.ForwardToWinControl
        End If

        ' The key code without modifiers is stored, so the duplicate check compares raw keys.
        lastVirtualKey = rawVirtualKey
        lastKeyType = KeyType
        lastTickCount = System.Environment.TickCount
        RaiseEvent On_PS2Key_Postprocess(lastPS2Key, VirtualKey, KeyType, Character, EatKey)

    End Sub


    Private Shared Sub pronto_keys_OnFnKey(ByVal ScanCode As Integer, ByVal Flags As Integer, ByVal TimeStamp As Long)

        ' ScanCode 0 reports the Fn key itself, with Flags 1 for pressed and 0 for released.
        If ScanCode = 0 And Flags = 1 Then
            FnIsPressed = True
        ElseIf ScanCode = 0 And Flags = 0 Then
            FnIsPressed = False
        ElseIf ScanCode = &H32UI AndAlso (Flags And 1) = 1 Then
            ' Each press of this key toggles braille input on the PC keyboard and announces the
            ' new mode.
            QwertKbd_inBrlMode = Not QwertKbd_inBrlMode
            If QwertKbd_inBrlMode Then
                StandardDialogs.MsgBox.ShowHint(Strings.General.Msg_KeyboardBrailleMode, StandardDialogs.MsgBox.enHintType.hint)
            Else
                StandardDialogs.MsgBox.ShowHint(Strings.General.Msg_KeyboardQwertMode, StandardDialogs.MsgBox.enHintType.hint)
            End If
        End If

    End Sub

#End Region

    Private Shared Sub AddToList(ByVal evtType As Integer, ByVal TimeStamp As Long)
        ' Each snapshot copies every state field, so the drain replays the state exactly as it was
        ' at the callback.
        lst.Add(New clsLstData(evtType, BrailleKeys, SensorValue, Direction, SysKeys, Phantom, TimeStamp))
        timer1.Enabled = True
        ' busy.ProntoInputTimer stays True until timer1 has emptied the queue.
        busy.ProntoInputTimer = True
    End Sub


    Friend Shared Property QwertKbd_inBrlMode() As Boolean
        Get
            Return (_QwertKbd_inBrlMode)
        End Get
        Set(ByVal Value As Boolean)
            _QwertKbd_inBrlMode = Value
            If Value Then
                ' 2 puts the PC keyboard into braille input mode, and 0 returns it to normal.
                ProntoLib2.ProntoInputEx.KeyboardMode = 2 'pikeys.pronto_kbmode_ps2brl
            Else
                ProntoLib2.ProntoInputEx.KeyboardMode = 0
            End If
        End Set
    End Property
    Shared _QwertKbd_inBrlMode As Boolean = False


#Region "HANDLE DEVICE KEYS"

    Private Shared Sub timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timer1.Tick
        ' inTick stops a tick from running again while handlers inside it are still working;
        ' anzAlt is the queue length seen on the previous tick.
        Static inTick As Boolean = False
        Static anzAlt As Integer = 0

        If inTick Then Exit Sub
        inTick = True

        ' Without an active form the queue is not drained; its events are kept and delivered once
        ' a form is active. Meanwhile, if the newest event arrived since the last tick and is a
        ' release (braille keys and sensor both 0, joystick 0, or system keys 0), a
        ' foreground-window check may run.
        If FormReader.ActiveForm Is Nothing Then
            'old code
            Dim KBempty2 As Boolean = False
            If lst.Count > anzAlt Then
                Dim new_data = CType(lst(lst.Count - 1), clsLstData)
                Dim iBrailleKeys As Integer = 0
                If new_data.evtType = 0 AndAlso new_data.BK = 0 Then iBrailleKeys = 1
                If (iBrailleKeys And If(new_data.SV = 0, 1, 0)) Then KBempty2 = True
                If new_data.evtType = 1 AndAlso new_data.Dir = 0 Then KBempty2 = True
                If new_data.evtType = 2 AndAlso new_data.SK = 0 Then KBempty2 = True
            End If
            If KBempty2 AndAlso Config.CheckForegroundWindow Then FormReader.CheckForegroundWindow()
            anzAlt = lst.Count
            inTick = False
            Exit Sub
        End If

        ' The timer is paused while draining; AddToList re-enables it for events that arrive in
        ' the meantime.
        timer1.Enabled = False

        Dim dlist As clsLstData

        ' Snapshots are replayed in arrival order; type 3 is ignored.
        While lst.Count > 0

            dlist = CType(lst(0), clsLstData)

            Select Case dlist.evtType
                Case 0 'BrailleKeys
                    key_input.device_keys.OnBrailleKeyChange(dlist.BK, dlist.SV, dlist.TimeStamp)
                Case 1 'Joy
                    key_input.device_keys.OnJoyKeyChange(dlist.Dir, dlist.TimeStamp)
                Case 2 'SysKeys
                    key_input.device_keys.OnSysKeyChange(dlist.SK, dlist.TimeStamp)
                Case 3 'SensorKeys
                Case 4 'PhantomKeys
                    key_input.device_keys.OnPhantomKeyChange(dlist.Phantom, dlist.TimeStamp)
            End Select
            lst.RemoveAt(0)
        End While

        If lst.Count > 0 Then
            timer1.Enabled = True
        Else
            busy.ProntoInputTimer = False
        End If
        anzAlt = lst.Count
        inTick = False

    End Sub

#End Region

    ''' <summary>
    ''' Each entry pairs a shifted character with its base character for the configured layout; for
    ''' example, "!1" maps ! to 1. Layouts other than German, US and United Kingdom get an empty
    ''' table, so both conversions fail for them.
    ''' </summary>
    Private Shared Sub Init_MyShiftedKeys()
        MyShiftedKeys = New ArrayList
        With MyShiftedKeys
            ' Uses Config.KeyboardLayout, not the user's settings.Layout.
            Select Case Config.KeyboardLayout

                Case "German"
                    .Add("*+")
                    .Add("'#")
                    .Add("_-")
                    .Add(":.")
                    .Add(";,")
                    .Add("><")
                    .Add("°^")
                    .Add("!1")
                    .Add("""2")
                    .Add("§3")
                    .Add("$4")
                    .Add("%5")
                    .Add("&6")
                    .Add("/7")
                    .Add("(8")
                    .Add(")9")
                    .Add("=0")
                    .Add("?ß")

                Case "US", "United Kingdom"

                    .Add(":;")
                    .Add("""'")
                    .Add(">.")
                    .Add("<,")
                    .Add("?/")

                    .Add("{[")
                    .Add("}]")

                    .Add("!1")
                    .Add("@2")
                    .Add("#3")
                    .Add("$4")
                    .Add("%5")
                    .Add("^6")
                    .Add("&7")
                    .Add("*8")
                    .Add("(9")
                    .Add(")0")
                    .Add("_-")
                    .Add("+=")
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Looks up the base key for a shifted character; when none is found, returns False and hands
    ''' the input back unchanged.
    ''' </summary>
    Friend Shared Function ConvertToBaseKey(ByVal ShiftedKey As Char, ByRef BaseKey As Char) As Boolean

        For Each tmp As String In MyShiftedKeys
            If tmp.Chars(0) = ShiftedKey Then
                BaseKey = tmp.Chars(1)
                Return True
            End If
        Next
        BaseKey = ShiftedKey
        Return False
    End Function

    ''' <summary>
    ''' The reverse lookup; the first pair whose base character matches wins.
    ''' </summary>
    Friend Shared Function ConvertToShiftedKey(ByVal BaseKey As Char, ByRef ShiftedKey As Char) As Boolean

        For Each tmp As String In MyShiftedKeys
            If tmp.Chars(1) = BaseKey Then
                ShiftedKey = tmp.Chars(0)
                Return True
            End If
        Next
        ShiftedKey = BaseKey
        Return False
    End Function

#Region "KeyboardAbstraction localization"

    Public Shared Commands As clsCommands
    Private Shared KeyboardAbstraction_Filename As String = "KeyboardAbstraction.xml"

    Private Shared Sub InitAbstractionTables()
        Commands = New clsCommands

        ' Localized patterns are loaded unless the style is screen reader with no localized file
        ' and no localization editing, in which case the defaults stay.
        If (Config.UI_Style <> Config.enUI_Style.screenreader) _
            Or IO.File.Exists(Strings.Pathes.Localize(-1) & "\" & KeyboardAbstraction_Filename) Or Config.EditLocalize Then FormReader.LocalizeStrings_Shared(Commands, KeyboardAbstraction_Filename, "Commands", Nothing)

    End Sub

#End Region


#Region "Autoscroll"
    Friend Class Autoscroll

        Private Shared WithEvents Timer As New System.Windows.Forms.Timer
        Private Shared flag_IsMyOwnKeystroke As Boolean = False

        ''' <summary>
        ''' Acts only while autoscroll is enabled, and skips the keystrokes its own timer
        ''' synthesizes, which flag_IsMyOwnKeystroke marks.
        ''' </summary>
        Friend Shared Sub CheckKeystroke(ByVal ie_data As clsDeviceKeys, ByRef consumed As Boolean)
            If consumed Then Exit Sub
            If Not settings.Autoscroll Then Exit Sub
            If flag_IsMyOwnKeystroke Then Exit Sub
            If ie_data.IsCommand(Commands.Scoll_Right) Then
                ' A long press toggles autoscroll. While it runs, a double press speeds up and is
                ' consumed, and a triple press slows down but still scrolls; any press restarts
                ' the countdown. The left key mirrors this with the speeds swapped.
                If ie_data.IsPressedLong Then
                    StartStop()
                    consumed = True
                ElseIf Timer.Enabled Then
                    If ie_data.multi = 1 Then
                        SpeedUp()
                        consumed = True
                    ElseIf ie_data.multi = 2 Then
                        SlowDown()
                    End If
                    RestartTimer()
                End If
            ElseIf ie_data.IsCommand(Commands.Scoll_Left) Then
                If ie_data.IsPressedLong Then
                    StartStop()
                    consumed = True
                ElseIf Timer.Enabled Then
                    If ie_data.multi = 1 Then
                        SlowDown()
                        consumed = True
                    ElseIf ie_data.multi = 2 Then
                        SpeedUp()
                    End If
                    RestartTimer()
                End If
            End If
        End Sub

        Private Shared Sub StartStop()
            If Not Timer.Enabled Then
                ' Starts with the current interval; stopping keeps that interval for the next
                ' start.
                Timer.Interval = settings.AutoscrollInterval
                Timer.Enabled = True
            Else
                Timer.Enabled = False
            End If
        End Sub

        Private Shared Sub SpeedUp()
            ' Steps are larger at longer intervals, and the result never drops below 500 ms.
            ' Example: 2100 becomes 1900; 550 becomes 450 and is raised back to 500.
            If settings.AutoscrollInterval > 6000 Then
                settings.AutoscrollInterval -= 500
            ElseIf settings.AutoscrollInterval > 4000 Then
                settings.AutoscrollInterval -= 400
            ElseIf settings.AutoscrollInterval > 2000 Then
                settings.AutoscrollInterval -= 200
            ElseIf settings.AutoscrollInterval > 500 Then
                settings.AutoscrollInterval -= 100
            End If
            If settings.AutoscrollInterval < 500 Then settings.AutoscrollInterval = 500
        End Sub

        Private Shared Sub SlowDown()
            ' Mirrors SpeedUp, capped at 10000 ms; for example, 1950 becomes 2050.
            If settings.AutoscrollInterval < 2000 Then
                settings.AutoscrollInterval += 100
            ElseIf settings.AutoscrollInterval < 4000 Then
                settings.AutoscrollInterval += 200
            ElseIf settings.AutoscrollInterval < 6000 Then
                settings.AutoscrollInterval += 400
            ElseIf settings.AutoscrollInterval < 10000 Then
                settings.AutoscrollInterval += 500
            End If
            If settings.AutoscrollInterval > 10000 Then settings.AutoscrollInterval = 10000
        End Sub

        Private Shared Sub RestartTimer()
            Timer.Enabled = False
            Timer.Interval = Keyboard.settings.AutoscrollInterval
            Timer.Enabled = True
        End Sub

        ''' <summary>
        ''' Injects one scroll keystroke straight into send_new_iedata2, bypassing repeat counting
        ''' and the function-key hold. A duration of 100 stays below the default long-press
        ''' threshold of 450 ms.
        ''' </summary>
        Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
            Dim ie As New clsDeviceKeys
            With ie
                If Commands.Scoll_Right = "D2" Then
                    .device_keys = NT_keys.D2
                Else
                    .device_keys = NT_keys.D5
                End If
                .start_time = 0
                .duration = 100
                .sender = Nothing
                .IsIntermediate = False
            End With
            flag_IsMyOwnKeystroke = True
            key_input.send_new_iedata2(ie)
            flag_IsMyOwnKeystroke = False
        End Sub

    End Class
#End Region

End Class
