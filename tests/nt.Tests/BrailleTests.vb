Imports System.Reflection

''' <summary>
''' The braille line and braille-display mode, driven through the device's keys (VarioUltraInputEx.Input),
''' the settings the screens write and the screens themselves; the line is read from the stand-in's display.
''' </summary>
Public Class BrailleTests

    ''' <summary>
    ''' Runs once for the class; NT_BT_DEVICES points at a temporary file listing one device named
    ''' "phone", which the Bluetooth tests below find by that name after discovery.
    ''' </summary>
    Shared Sub New()
        MenuProgram.Start()
        nt.BrailleDisplayMode.init()
        Dim btFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(btFile, "phone 00:11:22:33:44:55" & vbLf)
        Environment.SetEnvironmentVariable("NT_BT_DEVICES", btFile)
    End Sub

    ''' <summary>The dots on the stand-in's line (its last shown line).</summary>
    Private Shared Function Cells() As Integer()
        ' Reads the private field "shown" of the VarioLib.Braille object by reflection, so
        ' renaming that field breaks every test that reads the line.
        Dim brl As VarioLib.Braille = nt.Braille.BrlDev_intern.GetProntolibBrl()
        Dim shown As String = CStr(GetType(VarioLib.Braille).GetField("shown", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(brl))
        ' Each character is a Unicode braille pattern, so subtracting U+2800 leaves the dot bits:
        ' dots 1 to 6 give values up to 63, and dot 7 or 8 raises a cell above 63.
        Return shown.Select(Function(c) AscW(c) - &H2800).ToArray()
    End Function

    Private Shared Function LineText() As String
        ' Maps each cell back to a character through the device's dots_to_char table and
        ' lowercases the result, so tests can match words without regard to capitals.
        Return String.Concat(Cells.Select(Function(d) nt.Braille.Tables.dots_to_char(CByte(d)))).ToLowerInvariant()
    End Function

    ''' <summary>Ends a message still on the line as any key does, so that the next view shows.</summary>
    Private Shared Sub EndMessage()
        Dim consumed As Boolean
        ' An empty clsDeviceKeys counts as a key press for the unobtrusive message; the consumed
        ' flag it sets is ignored.
        nt.FormReader.UnobtrusiveMessage.ProntoKeyInfo(New nt.Keyboard.clsDeviceKeys, consumed)
    End Sub

    <Fact>
    Public Sub PresentationSettingsChangeTheLine()
        ' 100 characters repeating "Abcdefghij", so text position p shows the letter (p mod 10) of
        ' that pattern; for example, position 50 shows "a" and 56 shows "g".
        Dim v As New nt.Braille.clsBrlOutIfc With {.simple_text = String.Concat(Enumerable.Repeat("Abcdefghij", 10))}
        ' Each call resets the view to start 0 with the cursor at 50 and renders it as after a
        ' character move, so the first cell's letter shows where the jumping or tracking rule put
        ' the start.
        Dim firstCell = Function(jumping As Boolean) As Char
                            nt.Braille.BrailleSettings.JumpingMode = jumping
                            v.StartPos(0) = 0
                            v.brl_cursor = 50
                            v.LastCmd = nt.Braille.clsBrlOutIfc.enLastCmd.NavigateChar
                            v.updateBrl()
                            Return LineText()(0)
                        End Function
        UI(Sub()
               nt.Braille.BrailleSettings.LeftMargin = 5
               nt.Braille.BrailleSettings.RightMargin = 5
               Try
                   Assert.Equal("a"c, firstCell(True))   ' jumps: the cursor lands 15 cells right of the left margin
                   Assert.Equal("g"c, firstCell(False))  ' tracks: the cursor stays at the right margin
                   ' Before SixDotsOnly, at least one cell must use dot 7 or 8; afterwards no cell
                   ' may.
                   Assert.True(Cells.Any(Function(d) d > 63))
                   nt.Braille.BrailleSettings.SixDotsOnly = True
                   nt.Braille.BrailleSettings.DotPressurePercent = 100
                   ' Rendering again is needed so the new settings reach the line; the pressure is
                   ' then read back from the VarioLib device object.
                   v.updateBrl()
                   Assert.True(Cells.All(Function(d) d <= 63))
                   Assert.Equal(100, nt.Braille.BrlDev_intern.GetProntolibBrl().DotPressurePercent)
               Finally
                   ' The settings are shared by the whole run, so they are set back even when an
                   ' assertion fails, so that tests after this one see these values.
                   nt.Braille.BrailleSettings.LeftMargin = 0
                   nt.Braille.BrailleSettings.RightMargin = 0
                   nt.Braille.BrailleSettings.JumpingMode = True
                   nt.Braille.BrailleSettings.SixDotsOnly = False
                   nt.Braille.BrailleSettings.DotPressurePercent = 50
               End Try
           End Sub)
    End Sub

    <Fact>
    Public Sub EditCursorShowsWithItsDots()
        ' Sets the cursor dots, opens the BraillePresentation form, waits 600 ms so that it draws,
        ' takes a snapshot of the line, then cancels the form.
        Dim shown = Function(dots As Integer) As Integer()
                        nt.Braille.BrailleSettings.EditCursor_Dots = dots
                        Dim f As New nt.BraillePresentation
                        f.Show()
                        Pump(600)
                        Dim c As Integer() = Cells()
                        f.BT_Cancel.PerformClick()
                        Return c
                    End Function
        UI(Sub()
               EndMessage()
               ' With blinking off, both snapshots show the cursor in the same phase; a blinking
               ' cursor could be dark in one of them.
               nt.Braille.BrailleSettings.EditCursor_Blinking = False
               Try
                   ' A value of 0 shows no cursor, and 3 sets bits 1 and 2 (dots 1 and 2), so
                   ' exactly one cell may differ, and it must be the plain cell ORed with 3; for
                   ' example, a plain 4 would become 7.
                   Dim plain As Integer() = shown(0), withCursor As Integer() = shown(3)
                   Dim diff As Integer() = Enumerable.Range(0, plain.Length).Where(Function(i) plain(i) <> withCursor(i)).ToArray()
                   Assert.Single(diff)
                   Assert.Equal(plain(diff(0)) Or 3, withCursor(diff(0)))
               Finally
                   ' Restores 192 (bits 64 and 128 in the same bit order as the Or 3 check) for
                   ' the tests after this one.
                   nt.Braille.BrailleSettings.EditCursor_Dots = 192
               End Try
           End Sub)
    End Sub

    <Fact>
    Public Sub MissingB2UTableIsComputedFromTheU2BTable()
        ' Deletes calculated.b2u so that the test sees it made again when init gets a b2u name
        ' that does not exist and must derive the table from europa.u2b.
        IO.File.Delete("calculated.b2u")
        nt.Braille.Tables.init("europa.u2b", "missing.b2u", True)
        Try
            ' A round trip of "a" through char_to_dots and dots_to_char shows that the derived
            ' table inverts the u2b table, at least for this letter.
            Assert.Equal("a"c, nt.Braille.Tables.dots_to_char(nt.Braille.Tables.char_to_dots("a"c)))
            Assert.Equal(514, New IO.FileInfo("calculated.b2u").Length)
        Finally
            ' Tables is shared by the other tests, so the normal pair is loaded again even after a
            ' failure.
            nt.Braille.Tables.init("europa.u2b", "europa.b2u", True)
        End Try
    End Sub

    <Fact>
    Public Sub SettingTheEmulationModeShowsBusyUntilTheNextView()
        UI(Sub()
               EndMessage()
               nt.BrailleDisplayMode.settings.DeviceEmulationMode = If(VarioLib.BrailleDisplayMode.EmulationMode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.BrailleDis_340, 2, 1)
               nt.BrailleDisplayMode.SetDeviceEmulationMode()
               ' While the busy state runs, the first cell must show one of two dot patterns and
               ' the line must contain "setting".
               Assert.True(nt.Braille.Busy.running)
               Assert.Contains(New Integer() {27, 228}, Function(p) p = Cells(0))
               Assert.Contains("setting", LineText())
               Dim v As New nt.Braille.clsBrlOutIfc With {.simple_text = "menu"}
               ' Rendering any new view must end the busy state, and "menu" then replaces the
               ' message.
               v.updateBrl()
               Assert.False(nt.Braille.Busy.running)
               Assert.StartsWith("menu", LineText())
           End Sub)
    End Sub

    <Fact>
    Public Sub ModeSwitchStartsTheChannelAndAnnouncesConnections()
        ' BDM_MAP.XML maps channel BT2 to an address that BT.XML trusts under the name "laptop";
        ' the final "mode on" needs both to announce "laptop".
        Dim user As String = nt.Strings.Pathes.User & "\"
        IO.File.WriteAllText(user & "BDM_MAP.XML", "<BDM><BDM_DEVICE_MAP><BT2>00:AA</BT2></BDM_DEVICE_MAP></BDM>")
        IO.File.WriteAllText(user & "BT.XML", "<BT><TRUSTED_DEVICES><BTD addr=""00:AA"" name=""laptop""/></TRUSTED_DEVICES></BT>")
        UI(Sub()
               ' Messages on connect are switched on so that LineText can see them, and Bluetooth
               ' starts off, so "mode on" must start the channel itself; the BT_STATE_UP check
               ' after connecting confirms this.
               nt.BrailleDisplayMode.settings.MsgOnDeviceConnected = True
               VarioLib.Bluetooth.Off()
               VarioLib.VarioUltraInputEx.Input("mode on")
               Try
                   Assert.True(VarioLib.BrailleDisplayMode.Running)
                   ' The strings are commands of the device's input simulation: connecting BT2 as
                   ' "tablet" must announce the name and bring Bluetooth up, and disconnecting
                   ' must say "tablet disconnected".
                   VarioLib.VarioUltraInputEx.Input("connect BT2 tablet")
                   Assert.Contains("tablet", LineText())
                   Assert.Equal(VarioLib.Bluetooth.BT_STATE.BT_STATE_UP, VarioLib.Bluetooth.State)
                   VarioLib.VarioUltraInputEx.Input("disconnect BT2")
                   Assert.Contains("tablet disconnected", LineText())
                   VarioLib.VarioUltraInputEx.Input("mode off")
                   Assert.False(VarioLib.BrailleDisplayMode.Running)
                   VarioLib.VarioUltraInputEx.Input("mode on")   ' BT2 again, now mapped but not connected
                   Assert.Contains("laptop", LineText())
               Finally
                   ' "mode off" and EndMessage run even when an assertion fails, so the next test
                   ' finds the mode stopped and the line free.
                   VarioLib.VarioUltraInputEx.Input("mode off")
                   EndMessage()
               End Try
           End Sub)
    End Sub

    <Fact>
    Public Sub CustomShortcutsSendTheClipboardAndStop()
        UI(Sub()
               ' Switching Bluetooth on, discovering devices and pairing "phone" from the
               ' NT_BT_DEVICES file gives BT1 a paired device to connect to.
               VarioLib.Bluetooth.On()
               VarioLib.Bluetooth.DiscoverDevices()
               VarioLib.Bluetooth.Devices.Values.First(Function(d) d.Name = "phone").Pair("0000")
               VarioLib.VarioUltraInputEx.Input("mode on")
               VarioLib.VarioUltraInputEx.Input("connect BT1 phone")
               Try
                   ' The shortcuts send the clipboard, so it gets text first; each start shortcut
                   ' is followed by its stop shortcut, and IsSimulationRunning on the matching
                   ' instance shows which sender is active.
                   Windows.Forms.Clipboard.SetText("Hello world")
                   VarioLib.VarioUltraInputEx.Input("B78")    ' braille chords
                   Assert.True(VarioLib.KeySim.Instance.IsSimulationRunning)
                   VarioLib.VarioUltraInputEx.Input("B128")   ' stop
                   Assert.False(VarioLib.KeySim.Instance.IsSimulationRunning)
                   VarioLib.VarioUltraInputEx.Input("B68")    ' HID reports
                   Assert.True(VarioLib.HidSimulation.Instance.IsSimulationRunning)
                   VarioLib.VarioUltraInputEx.Input("B138")   ' stop
                   Assert.False(VarioLib.HidSimulation.Instance.IsSimulationRunning)
               Finally
                   ' Runs even on failure, so the mode is off and BT1 is free for later tests.
                   VarioLib.VarioUltraInputEx.Input("mode off")
                   VarioLib.VarioUltraInputEx.Input("disconnect BT1")
                   EndMessage()
               End Try
           End Sub)
    End Sub

    <Fact>
    Public Sub BrailleDisplayModeFormSavesAndAppliesTheEmulation()
        UI(Sub()
               VarioLib.Bluetooth.On()
               VarioLib.Bluetooth.DiscoverDevices()
               VarioLib.Bluetooth.Devices.Values.First(Function(d) d.Name = "phone").Pair("0000")
               Dim f As New nt.frmBrailleDisplayMode
               f.Show()
               ' With the first paired device selected, BT_KeySimProps opens a BDMkeySim editor,
               ' found as the visible one among the open forms, which must name the phone.
               f.LB_PairedDevices.SelectedIndex = 0
               f.BT_KeySimProps.PerformClick()
               Dim editor As nt.BDMkeySim = Windows.Forms.Application.OpenForms.OfType(Of nt.BDMkeySim)().First(Function(k) k.Visible)
               Assert.Contains("phone", editor.L_Device.Text)
               editor.BT_Cancel.PerformClick()
               ' i is 1 unless the current emulation is BrailleDis_240_FM, in which case it is 2;
               ' the check after OK relies on the list index being equal to the enum value.
               Dim i As Integer = If(VarioLib.BrailleDisplayMode.EmulationMode = VarioLib.BrailleDisplayMode.DeviceEmulationMode.BrailleDis_240_FM, 1, 2)
               f.LB_DeviceEmulation.SelectedIndex = i
               f.CB_VibrateOnDeviceConnected.Checked = False
               f.BT_OK.PerformClick()
               Assert.Equal(CType(i, VarioLib.BrailleDisplayMode.DeviceEmulationMode), VarioLib.BrailleDisplayMode.EmulationMode)
               ' OK must also write the settings file; VibrateOnDeviceConnected is then set back
               ' to True in memory for the tests that follow.
               Dim xml As String = IO.File.ReadAllText(nt.Strings.Pathes.User & "\" & nt.BrailleDisplayMode.XmlFile)
               Assert.Contains("<VibrateOnDeviceConnected>false", xml)
               nt.BrailleDisplayMode.settings.VibrateOnDeviceConnected = True
           End Sub)
    End Sub
End Class
