''' <summary>Keys typed on the device stand-in, through the program's key chain to the focused text box.</summary>
Public Class KeyboardTests

    ''' <summary>
    ''' This class also starts the program. Start is guarded, so it does not matter which class runs
    ''' first.
    ''' </summary>
    Shared Sub New()
        MenuProgram.Start()
    End Sub

    ''' <summary>Types the lines on the stand-in into the cursor dialog's dots box and returns its text.</summary>
    Private Shared Function Typed(ByVal ParamArray lines() As String) As String
        ' The cursor dialog serves only as a form with a focused text box that receives the typed
        ' characters.
        Dim f As nt.BrailleCursor = Nothing
        UI(Sub()
               f = New nt.BrailleCursor
               f.Show(nt.Braille.clsBrlOutDev.enCursorMode.read)
           End Sub)
        ' 300 ms lets the dialog show and take focus before the box is emptied and typing starts.
        Pump(300)
        UI(Sub() f.TB_Dots.Text = "")
        For Each l As String In lines
            ' Each line is one input for the device and must be accepted by Input. The 600 ms
            ' after each lets the key chain deliver it before the next input.
            UI(Sub() Assert.True(VarioLib.VarioUltraInputEx.Input(l)))
            Pump(600)
        Next
        Dim text As String = Nothing
        UI(Sub()
               ' The text is read before Close, while the box still exists. The dialog is closed
               ' whatever was typed.
               text = f.TB_Dots.Text
               f.Close()
           End Sub)
        Return text
    End Function

    <Fact>
    Public Sub ChordReachesTheFocusedControlAsItsCharacter()
        Assert.Equal("e", Typed("B15"))
    End Sub

    <Fact>
    Public Sub OneHandChordInTwoStrokesGivesTheSameCharacter()
        ' OneHandMode is set on the shared settings and reset in Finally, so a failing assertion
        ' does not leave later tests in one-hand mode.
        nt.Keyboard.settings.OneHandMode = True
        Try
            ' Two separate inputs, 600 ms apart, must combine into the same e that the single
            ' chord gives in the test above.
            Assert.Equal("e", Typed("B1", "B2"))
        Finally
            nt.Keyboard.settings.OneHandMode = False
        End Try
    End Sub

    <Fact>
    Public Sub OneHandMacroExpands()
        nt.Keyboard.settings.OneHandMode = True
        ' With B0 set to the macro function and macros set to 0=1234, pressing B0 alone must type
        ' p.
        nt.KeyboardOneHand.settings.B0 = nt.KeyboardOneHand.KeyFunctions.macro
        nt.KeyboardOneHand.settings.macros = "0=1234"
        Try
            Assert.Equal("p", Typed("B0"))
        Finally
            ' All three one-hand values are set back: mode off, B0 empty and no macros.
            nt.Keyboard.settings.OneHandMode = False
            nt.KeyboardOneHand.settings.B0 = nt.KeyboardOneHand.KeyFunctions.empty
            nt.KeyboardOneHand.settings.macros = ""
        End Try
    End Sub

    <Fact>
    Public Sub KeyboardOneHandSavesTheKeyFunctions()
        UI(Sub()
               Dim f As New nt.KeyboardOneHand
               f.Show()
               ' SelectedIndex is set from the enum value, so the list order has to match
               ' KeyFunctions for the saved value to equal ignore.
               f.LB_B7.SelectedIndex = nt.KeyboardOneHand.KeyFunctions.ignore
               f.TB_Timeout.Text = "2500"
               f.BT_OK.PerformClick()
           End Sub)
        ' After OK, a fresh OneHand_Settings read from the KeyboardOneHand section of Pronto.xml
        ' must hold the values that were entered.
        Dim saved As New nt.KeyboardOneHand.OneHand_Settings
        nt.FormReader.ReadUserData(saved, "Pronto.xml", "KeyboardOneHand")
        ' The live B7 function is set to B78 after the read. The assertions check only the copy
        ' read from the file.
        nt.KeyboardOneHand.settings.B7 = nt.KeyboardOneHand.KeyFunctions.B78
        Assert.Equal(nt.KeyboardOneHand.KeyFunctions.ignore, saved.B7)
        ' The timeout typed as the string 2500 must come back as the integer 2500.
        Assert.Equal(2500, saved.timeout)
    End Sub

    <Fact>
    Public Sub OneHandTimeoutDropsTheFirstStroke()
        nt.Keyboard.settings.OneHandMode = True
        Dim before As Integer = nt.KeyboardOneHand.settings.timeout
        ' 300 ms is shorter than the 600 ms Typed waits after each input, so no two strokes fall
        ' within one timeout.
        nt.KeyboardOneHand.settings.timeout = 300
        Try
            Assert.Equal("", Typed("B1", "B2"))  ' each stroke times out (with its beep) before the next
        Finally
            nt.Keyboard.settings.OneHandMode = False
            nt.KeyboardOneHand.settings.timeout = before
        End Try
    End Sub

    <Fact>
    Public Sub KeyboardSettingsAreSavedAndUsedAfterARestart()
        ' The mapping file is placed in a KeyMapping folder below the localize path, where the
        ' settings form finds it and lists it by its first line.
        Dim dir As String = nt.Strings.Pathes.Localize(-1) & "\KeyMapping"
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllLines(dir & "\swap.km", {"thumbs swapped", "t:rl", "t", "d1:7"})   ' the last two are no rules
        Try
            UI(Sub()
                   Dim f As New nt.KeyboardSettings
                   f.Show()
                   ' The swap file must already be the selected entry when the form opens.
                   Assert.Equal("thumbs swapped", f.LB_KeyMapping.SelectedItem.ToString)
                   f.CB_SpeedInput.Checked = False
                   f.CB_B7_IsBackspace.Checked = False
                   f.CB_B8_IsCarriageReturn.Checked = False
                   f.BT_OK.PerformClick()
               End Sub)
            ' a restart reads them as Keyboard.init does
            VarioLib.KeyMapping.ThumbKeyMapping = VarioLib.KeyMapping.ThumbKeyMap.LeftRight
            ' The thumb mapping is forced back to LeftRight and the settings are replaced by
            ' defaults. The values checked below can then only come from Pronto.xml and the
            ' mapping file.
            nt.Keyboard.settings = New nt.Keyboard.KeyboardSettings
            nt.FormReader.ReadUserData(nt.Keyboard.settings, "Pronto.xml", "")
            ' init is given the saved mapping name and must switch the thumbs to RightLeft.
            nt.Keyboard.KeyMapping.init(nt.Keyboard.settings.KeyMapping)
            Assert.False(nt.Keyboard.settings.SpeedInput Or nt.Keyboard.settings.B7_IsBackspace Or nt.Keyboard.settings.B8_IsCarriageReturn)
            Assert.Equal(VarioLib.KeyMapping.ThumbKeyMap.RightLeft, VarioLib.KeyMapping.ThumbKeyMapping)
            ' One D1 input must reach the form as exactly one short D1 press, so the lines in the
            ' file that are not rules leave D1 alone.
            Assert.Equal(1, Received(nt.NT_keys.D1, Sub()
                                                        Assert.True(VarioLib.VarioUltraInputEx.Input("D1"))
                                                        Pump(400)
                                                    End Sub))
        Finally
            ' Finally removes the file and writes default keyboard settings to Pronto.xml, so
            ' later tests start from defaults whatever this test left.
            IO.File.Delete(dir & "\swap.km")
            VarioLib.KeyMapping.ThumbKeyMapping = VarioLib.KeyMapping.ThumbKeyMap.LeftRight
            nt.Keyboard.settings = New nt.Keyboard.KeyboardSettings
            nt.FormReader.WriteUserData(nt.Keyboard.settings, "Pronto.xml", "")
        End Try
    End Sub

    ''' <summary>Runs act with a form open and counts the short presses of k that the chain hands the form.</summary>
    Private Shared Function Received(ByVal k As nt.NT_keys, ByVal act As Action) As Integer
        ' n counts only events whose key bits equal k exactly and that are not long presses. Other
        ' keys, chords that contain k and long presses are not counted.
        Dim n As Integer = 0
        Dim f As New Windows.Forms.Form
        Dim fr As New nt.FormReader(f, False)
        AddHandler fr.ON_DeviceKey, Sub(c As nt.FormReader.clsControl, ie As nt.Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
                                        If ie.device_keys = k AndAlso Not ie.IsPressedLong Then n += 1
                                    End Sub
        f.Show()
        Try
            act()
        Finally
            f.Close()
        End Try
        Return n
    End Function

    Private Shared Function TimeStamp() As Long
        ' Masking with Integer.MaxValue clears the sign bit, so the stamp stays non-negative after
        ' TickCount wraps into negative values. For example, TickCount -5 becomes 2147483643.
        Return Environment.TickCount And Integer.MaxValue
    End Function

    <Fact>
    Public Sub AutoscrollRunsWhenSet()
        nt.Keyboard.settings.Autoscroll = True
        nt.Keyboard.settings.AutoscrollInterval = 500
        Try
            Dim n As Integer = Received(nt.NT_keys.D5, Sub()
                                                          Assert.True(VarioLib.VarioUltraInputEx.Input("D5 1000"))  ' long press: start
                                                          Pump(1900)
                                                          Assert.True(VarioLib.VarioUltraInputEx.Input("D5 1000"))  ' and stop
                                                          Pump(700)
                                                      End Sub)
            ' About 1900 ms of running at a 500 ms interval gives roughly three or four intervals.
            ' The range of 2 to 4 allows for timing on either side.
            Assert.InRange(n, 2, 4)
        Finally
            ' The settings are replaced wholesale with defaults rather than reset field by field.
            nt.Keyboard.settings = New nt.Keyboard.KeyboardSettings
        End Try
    End Sub

    <Fact>
    Public Sub JoystickRepeatsWhileHeldWhenSet()
        nt.Keyboard.settings.AutoRepeat = True
        nt.Keyboard.settings.AutoRepeatDelay = 300
        Try
            ' The joystick is held for 1100 ms with a 300 ms repeat delay, so at least three
            ' joy_down presses must reach the form. The 300 ms after the release lets the last one
            ' arrive.
            Dim n As Integer = Received(nt.NT_keys.joy_down, Sub()
                                                                nt.Keyboard.pronto_keys_OnJoystick(4, TimeStamp())
                                                                Pump(1100)
                                                                nt.Keyboard.pronto_keys_OnJoystick(0, TimeStamp())
                                                                Pump(300)
                                                            End Sub)
            Assert.True(n >= 3, n.ToString)
        Finally
            nt.Keyboard.settings = New nt.Keyboard.KeyboardSettings
        End Try
    End Sub

    ''' <summary>
    ''' This is the same reflection call as PcKey in FormReaderTests, but aimed at the given form
    ''' rather than the active one.
    ''' </summary>
    Private Shared Sub PcKey(ByVal f As Windows.Forms.Form, ByVal k As Windows.Forms.Keys)
        For Each ev As String In {"OnKeyDown", "OnKeyUp"}
            GetType(Windows.Forms.Control).GetMethod(ev, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New Windows.Forms.KeyEventArgs(k)})
        Next
    End Sub

    <Fact>
    Public Sub PcKeysTakeTheSameChain()
        Dim f As New Windows.Forms.Form
        Dim fr As New nt.FormReader(f, False)
        ' G0Warning is captured, and profile 1 is then given the opposite value, so loading that
        ' profile shows up in the shared setting.
        Dim g0 As Boolean = nt.DefaultBrailleCodes.settings.G0Warning
        nt.Globals.ProntoMenu.Profiles()
        If nt.Editor.settings Is Nothing Then nt.Editor.settings = New nt.EditorSettings  ' as the started program has
        nt.IOProfiles.IOProfileSettings.List(0) = New nt.IOProfiles.IOProfileSettings(1) With {.G0Warning = Not g0}
        f.Show()
        Try
            nt.Keyboard.pronto_keys_OnInputChanged(1, TimeStamp())  ' S1 held on the device (a key is down, then which), F1 on the PC: profile 1
            nt.Keyboard.pronto_keys_OnSysKey(1, TimeStamp())
            Pump(200)
            Try
                PcKey(f, Windows.Forms.Keys.F1)
            Finally
                ' The release runs in Finally, in the reverse order of the presses, so a failing
                ' F1 does not leave the system key held for later tests.
                nt.Keyboard.pronto_keys_OnSysKey(0, TimeStamp())
                nt.Keyboard.pronto_keys_OnInputChanged(0, TimeStamp())
                Pump(200)
            End Try
            Assert.Equal(Not g0, nt.DefaultBrailleCodes.settings.G0Warning)

            ' The menu is hidden first, so that Visible after the key press can only come from the
            ' Win key.
            nt.Globals.ProntoMenu.Hide()
            PcKey(f, Windows.Forms.Keys.LWin)  ' the Win key alone: the menu
            Assert.True(nt.Globals.ProntoMenu.Visible)
        Finally
            nt.Globals.ProntoMenu.Hide()
            f.Close()
            ' G0Warning is written back and saved, and the profiles are reloaded, which undoes the
            ' replaced first profile entry.
            nt.DefaultBrailleCodes.settings.G0Warning = g0
            nt.DefaultBrailleCodes.settings.save()
            nt.IOProfiles.IOProfileSettings.Load()
        End Try
    End Sub

    <Fact>
    Public Sub CtrlShiftVOpensAboutAndShiftVStaysACapital()
        Dim f As New Windows.Forms.Form
        Dim fr As New nt.FormReader(f, False), typed As String = ""
        ' Only key-down events add their character, so each press counts once.
        AddHandler fr.ON_Key, Sub(c As nt.FormReader.clsControl, e As nt.Keyboard.clsPS2Keys) If e.IsMakeCode Then typed &= e.Character
        f.Show()
        Try
            ' Shift+V must reach the form as a capital V, while Ctrl+Shift+V opens the versions
            ' form and adds no character. typed equal to V checks both.
            PcKey(f, Windows.Forms.Keys.V Or Windows.Forms.Keys.Shift)
            PcKey(f, Windows.Forms.Keys.V Or Windows.Forms.Keys.Shift Or Windows.Forms.Keys.Control)
            ' The about form is found among the open forms by type and visibility, then hidden for
            ' the tests that follow.
            Dim about As nt.Versions = Windows.Forms.Application.OpenForms.OfType(Of nt.Versions)().FirstOrDefault(Function(v) v.Visible)
            Assert.NotNull(about)
            about.Hide()
            Assert.Equal("V", typed)
        Finally
            f.Close()
        End Try
    End Sub
End Class
