<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's parts as Loader.LoadPronto does, up to the main menu, once per test run.
''' The tests run one after the other on one thread, which owns the program's forms and timers and
''' lets them run (Pump). The device folder gets the program's braille tables and localize files.
''' </summary>
Friend Module MenuProgram
    ''' <summary>
    ''' started is set only after every init call has run, so a failure midway leaves it False and
    ''' the next call tries again.
    ''' </summary>
    Private started As Boolean = False

    Friend Sub Start()
        ' The lock on the module's type makes a concurrent first call wait, so only one caller
        ' runs the start-up.
        SyncLock GetType(MenuProgram)
            If started Then Return
            Dim here As String = AppDomain.CurrentDomain.BaseDirectory
            ' bin is four levels above the test output folder. Each of the three folders is copied
            ' only if it exists there and is not yet in the output folder, so a copy from an
            ' earlier run is kept as it is.
            Dim bin As String = IO.Path.GetFullPath(IO.Path.Combine(here, "../../../../bin"))
            For Each d As String In New String() {"Braille", "Localize", "KeySim"}
                If IO.Directory.Exists(IO.Path.Combine(bin, d)) AndAlso Not IO.Directory.Exists(IO.Path.Combine(here, d)) Then
                    Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(IO.Path.Combine(bin, d), IO.Path.Combine(here, d))
                End If
            Next
            ' The error file is set up first, and the main menu form is created only after all the
            ' parts below have started.
            nt.Globals.err_file = New nt.clsErrorFile("errorlog.txt")
            nt.Config.init()
            nt.clsXMLCfgFile.init_defaults()
            nt.Braille.init()
            nt.Strings.init()
            nt.DateTime.init()
            nt.Globals.init()
            nt.BrailleCoding.BrailleServices.init()
            nt.Audio.init()
            nt.FormReader.Init()
            nt.Keyboard.init()
            nt.Power.init()
            nt.Globals.ProntoMenu = New nt.ProntoMainMenu()
            started = True
        End SyncLock
    End Sub

    ''' <summary>Runs a step of a test once the program has started.</summary>
    Friend Sub UI(ByVal a As Action)
        ' Start is called on every step, so the helper works from a class whose shared constructor
        ' has not run. After the first start, Start returns at once.
        Start()
        a()
    End Sub

    ''' <summary>Lets the program's timers and messages run for ms milliseconds.</summary>
    Friend Sub Pump(ByVal ms As Integer)
        ' The loop runs until a wall-clock deadline, calling DoEvents so that queued messages and
        ' timers run, with a 10 ms sleep between calls. A zero or negative ms returns without
        ' processing anything.
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        While Date.Now < until
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub
End Module

''' <summary>One test per screen of the main menu: change a value, OK, the program and the user XML hold it.</summary>
Public Class MenuTests

    Shared Sub New()
        MenuProgram.Start()
    End Sub

    Private Shared Function UserXml(ByVal file As String) As String
        ' The file is read fresh from the user folder on each call, so assertions see what was
        ' last written.
        Return IO.File.ReadAllText(nt.Strings.Pathes.User & "\" & file)
    End Function

    <Fact>
    Public Sub SettingsItemsOpenTheirScreens()
        UI(Sub()
               Dim m As nt.ProntoMainMenu = nt.Globals.ProntoMenu
               ' Each menu item is mapped to the type name of the form it must open. PerformClick
               ' runs the item's handler directly on this thread.
               Dim items As New Dictionary(Of Windows.Forms.MenuItem, String) From {
                   {m.MI_BrlCursorRead, "BrailleCursor"}, {m.MI_BrlDefaultCodes, "DefaultBrailleCodes"},
                   {m.MI_BrlStandardTables, "BrailleTables"}, {m.MI_Accelerators, "Accelerators"},
                   {m.MI_Button, "ControlsPresentation"}, {m.MI_DateTime, "ClockSettings"},
                   {m.MI_AutoSuspend, "AutoSuspendSettings"}, {m.MI_Memory, "RAM"}, {m.MI_DebugAlarms, "frmAlarmDebugWindow"}}
               For Each kv As KeyValuePair(Of Windows.Forms.MenuItem, String) In items
                   kv.Key.PerformClick()
                   ' The form is matched by type name and visibility, so a hidden instance of the
                   ' same type does not count.
                   Dim shown As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().FirstOrDefault(Function(f) f.GetType.Name = kv.Value AndAlso f.Visible)
                   Assert.True(shown IsNot Nothing, kv.Value)
                   ' Each form is hidden, not closed, before the next item is clicked.
                   shown.Hide()
               Next
           End Sub)
    End Sub

    <Fact>
    Public Sub BrailleCursorOkStoresTheEditCursor()
        UI(Sub()
               Dim f As New nt.BrailleCursor
               f.Show(nt.Braille.clsBrlOutDev.enCursorMode.edit)
               ' The expected 67 is 1 + 2 + 64, the sum of bits 0, 1 and 6 for dots 1, 2 and 7.
               ' The interval is checked through the user XML rather than the setting.
               f.TB_Dots.Text = "1 2 7"
               f.TB_Interval.Text = "700"
               f.BT_OK.PerformClick()
               ' Visible being False after OK shows that the entries were accepted and the form
               ' hid itself.
               Assert.False(f.Visible)
           End Sub)
        Assert.Equal(67, nt.Braille.BrailleSettings.EditCursor_Dots)
        Assert.Contains("<EditCursor_Interval>700</EditCursor_Interval>", UserXml("Pronto.xml"))
    End Sub

    <Fact>
    Public Sub BrailleCursorRejectsAnIntervalOutOfRange()
        Dim before As Integer = nt.Braille.BrailleSettings.ReadCursor_Interval
        UI(Sub()
               Dim f As New nt.BrailleCursor
               f.Show(nt.Braille.clsBrlOutDev.enCursorMode.read)
               ' 50 lies outside what the form accepts, so OK must leave the form open and the
               ' shared ReadCursor_Interval unchanged.
               f.TB_Interval.Text = "50"
               f.BT_OK.PerformClick()
               Assert.True(f.Visible)
               ' The form is closed here because the rejected OK left it open.
               f.Close()
           End Sub)
        Assert.Equal(before, nt.Braille.BrailleSettings.ReadCursor_Interval)
    End Sub

    <Fact>
    Public Sub DefaultBrailleCodesSavesItsFlags()
        ' The wanted value is the opposite of the current one, so the test passes only if OK
        ' changes it.
        Dim wanted As Boolean = Not nt.DefaultBrailleCodes.settings.G0Warning
        UI(Sub()
               Dim f As New nt.DefaultBrailleCodes
               f.Show()
               f.CB_G0Warning.Checked = wanted
               f.BT_OK.PerformClick()
           End Sub)
        Assert.Equal(wanted, nt.DefaultBrailleCodes.settings.G0Warning)
        ' A newly created settings object must already hold the value, so construction has to read
        ' the saved state.
        Assert.Equal(wanted, New nt.DefaultBrailleCodes.DefaultBrailleCodes_Settings().G0Warning)
    End Sub

    <Fact>
    Public Sub BrailleTablesSwitchesTheTextToBrailleTable()
        Dim dir As String = nt.Strings.Pathes.Braille
        Dim old As String = nt.Braille.BrailleSettings.BrailleTableU2B
        ' Copying the table in use under a new name gives a second valid table to switch to,
        ' without touching the one in use.
        IO.File.Copy(dir & "\" & old, dir & "\menutest.u2b", True)
        Try
            UI(Sub()
                   Dim f As New nt.BrailleTables
                   f.Show(False)
                   ' Selecting by a string works only if the list items are the file names.
                   f.LB_U2B.SelectedItem = "menutest.u2b"
                   f.BT_OK.PerformClick()
               End Sub)
            Assert.Equal("menutest.u2b", nt.Braille.BrailleSettings.BrailleTableU2B)
            Assert.Contains("<BrailleTableU2B>menutest.u2b</BrailleTableU2B>", UserXml("Pronto.xml"))
        Finally
            ' Restoring sets the old name, saves it and reloads the tables before the copy is
            ' deleted.
            UI(Sub()
                   nt.Braille.BrailleSettings.BrailleTableU2B = old
                   nt.Braille.SaveUserData()
                   nt.Braille.UpdateTables(True)
               End Sub)
            IO.File.Delete(dir & "\menutest.u2b")
        End Try
    End Sub

    <Fact>
    Public Sub AcceleratorsSavesWhetherTheyAreSpoken()
        UI(Sub()
               Dim f As New nt.Accelerators
               f.Show()
               f.CB_Speak.Checked = False
               f.BT_OK.PerformClick()
           End Sub)
        ' A fresh Accelerators_Settings must report SpeakAccelerators as False after OK.
        Assert.False(New nt.Accelerators.Accelerators_Settings().SpeakAccelerators)
    End Sub

    <Fact>
    Public Sub AcceleratorsLeaveTheBrailleLineWhenNotShown()
        Dim shown As New List(Of String)
        ' The same steps run with ShowInBraille off, then on, and every line text from both runs
        ' goes into one list.
        For Each show As Boolean In {False, True}
            shown.AddRange(Lines(Sub()
                                     Dim a As New nt.Accelerators
                                     a.Show()
                                     a.CB_ShowInBraille.Checked = show
                                     a.BT_OK.PerformClick()
                                     Dim f As New Windows.Forms.Form With {.Menu = New Windows.Forms.MainMenu}
                                     f.Menu.MenuItems.Add("&menu").MenuItems.Add("&item")
                                     f.Controls.Add(New Windows.Forms.Button With {.Text = "&go"})
                                     Dim fr As New nt.FormReader(f, False)
                                     f.Show()
                                     ' S3 opens the form's menu, so both the focused button and
                                     ' the menu item get written to the line.
                                     Keys("S3")
                                     f.Close()
                                 End Sub))
        Next
        ' Only lines ending in go or item are compared, in order. In the first run the prefixes
        ' are CB and MI. In the second run the accelerator letters g and i follow the prefixes.
        Assert.Equal({"CB go", "MI item", "CBg go", "MIi item"}, shown.Select(Function(t) t.Trim()).Where(Function(t) t.EndsWith(" go") OrElse t.EndsWith(" item")))
    End Sub

    Private Shared Function Item(ByVal f As nt.ControlsPresentation, ByVal i As Integer) As nt.StandardDialogs.SelectAndSortItems.PresentationItem
        ' The entry is cast to PresentationItem so its Selected and Text can be read. i must be a
        ' valid index.
        Return CType(f.LB_Braille.Items(i), nt.StandardDialogs.SelectAndSortItems.PresentationItem)
    End Function

    <Fact>
    Public Sub ControlsPresentationHidesAndMovesItems()
        Dim sett As nt.ControlsSettings.Presentation = Nothing
        UI(Sub()
               nt.ControlsSettings.init()
               sett = nt.ControlsSettings.CB_Settings
               Dim f As New nt.ControlsPresentation
               f.Show(sett)
               ' Only _STATUS_ (the mandatory item) stays shown, and it moves to the top.
               For i As Integer = 0 To f.LB_Braille.Items.Count - 1
                   f.LB_Braille.SelectedIndex = i
                   ' Toggle is pressed only where the entry's shown state differs from the wanted
                   ' one, so each entry ends up shown exactly when its text starts with _STATUS_.
                   If Item(f, i).Selected <> Item(f, i).Text.StartsWith("_STATUS_") Then f.BT_Toggle.PerformClick()
               Next
               ' First throws if no entry starts with _STATUS_, which fails the test.
               Dim s As Integer = Enumerable.Range(0, f.LB_Braille.Items.Count).First(Function(i) Item(f, i).Text.StartsWith("_STATUS_"))
               f.LB_Braille.SelectedIndex = s
               ' s presses of Up move the entry from index s to index 0, one place per press. For
               ' s = 3 it moves 3, 2, 1, 0.
               For i As Integer = 1 To s
                   f.BT_Up.PerformClick()
               Next
               f.BT_OK.PerformClick()
           End Sub)
        Assert.StartsWith("_STATUS_", sett.current.Braille)
        Assert.Equal("_STATUS_ ", sett.current.Braille_Template)
        ' The saved controls.xml must hold the Braille entry beginning with the text given here.
        Assert.Contains("<Braille>_STATUS_ |u", UserXml("controls.xml"))
    End Sub

    <Fact>
    Public Sub ControlsPresentationKeepsTheMandatoryItem()
        Dim sett As nt.ControlsSettings.Presentation = Nothing, before As String = Nothing
        UI(Sub()
               nt.ControlsSettings.init()
               ' BT_Settings is used here, and every _LABEL_ entry in it is toggled.
               sett = nt.ControlsSettings.BT_Settings
               before = sett.current.Braille
               Dim f As New nt.ControlsPresentation
               f.Show(sett)
               For i As Integer = 0 To f.LB_Braille.Items.Count - 1
                   f.LB_Braille.SelectedIndex = i
                   If Item(f, i).Text.StartsWith("_LABEL_") Then f.BT_Toggle.PerformClick()
               Next
               f.BT_OK.PerformClick()
               ' With every _LABEL_ entry toggled, OK must be refused. The form stays open and the
               ' setting keeps its Braille text.
               Assert.True(f.Visible)
               f.Close()
           End Sub)
        Assert.Equal(before, sett.current.Braille)
    End Sub

    <Fact>
    Public Sub ClockSettingsSetsTheClockAndThePatterns()
        ' today comes from the program's clock. The next day is then set as the date, so the
        ' change is visible.
        Dim today As Date = nt.DateTime.GetLocalTime().Date
        Try
            UI(Sub()
                   Dim f As New nt.ClockSettings
                   f.Show()
                   f.TB_TimePattern.Text = "H.mm"
                   ' A time typed with a colon must read back under the new H.mm pattern, so 7:05
                   ' comes back as 7.05.
                   f.TB_Time.Text = "7:05"
                   f.TB_Date.Text = nt.DateTime.Date2Str(today.AddDays(1))
                   f.BT_OK.PerformClick()
               End Sub)
            Assert.Equal(today.AddDays(1), nt.DateTime.GetLocalTime().Date)
            Assert.Equal("7.05", nt.DateTime.Time2HMStr(nt.DateTime.GetLocalTime()))
            Assert.Contains("<ShortTimePattern>H.mm</ShortTimePattern>", UserXml("Pronto.xml"))
        Finally
            ' The program's clock is set back to machine time whether or not the assertions pass.
            VarioLib.Clock.LocalTime = Date.Now
        End Try
    End Sub

    <Fact>
    Public Sub AutoSuspendSettingsStoresTheMinutes()
        UI(Sub()
               Dim f As New nt.AutoSuspendSettings
               f.Show()
               f.CB_AutoPowerOff.Checked = True
               f.TB_Minutes.Text = "25"
               f.BT_OK.PerformClick()
           End Sub)
        ' 25 must reach both the shared power setting and the saved XML.
        Assert.Equal(25, nt.Power.PowerSettings.AutoPowerOffMinutes)
        Assert.Contains("<AutoPowerOffMinutes>25</AutoPowerOffMinutes>", UserXml("Pronto.xml"))
    End Sub

    <Fact>
    Public Sub VersionsShowsWhatTheLoaderGathered()
        ' The file is written to the current directory in the system default encoding, and
        ' Versions must show the version text it holds.
        IO.File.WriteAllText("VersionInfo.txt", "Notetaker.exe Version=9.8.7.6" & vbNewLine, System.Text.Encoding.Default)
        Dim text As String = Nothing
        UI(Sub()
               Dim f As New nt.Versions
               f.Show()
               text = f.TB_Versions.Text
               f.BT_OK.PerformClick()
           End Sub)
        Assert.Contains("9.8.7.6", text)
    End Sub

    <Fact>
    Public Sub RamShowsTheMemoryInUse()
        Dim text As String = Nothing
        UI(Sub()
               Dim f As New nt.RAM
               f.Show()
               text = f.TB_Memory.Text
               f.BT_OK.PerformClick()
           End Sub)
        Assert.Contains("working set", text)
    End Sub

    <Fact>
    Public Sub AlarmDebugWindowShowsADueAlarm()
        Dim text As String = Nothing
        UI(Sub()
               ' An empty callback is enough, because the alarm only has to exist while the window
               ' is built.
               Dim cb As nt.AlarmManager.AlarmCallback = Sub(items)
                                                         End Sub
               ' BeginUpdate and EndUpdate enclose setting and clearing the alarm. The window
               ' reads the list in between, and ClearAlarms removes the test's alarm before the
               ' update ends.
               nt.AlarmManager.BeginUpdate()
               ' The alarm is due one minute ago, so the window must list it as due, which shows
               ' as True in its text.
               nt.AlarmManager.SetAlarm(nt.DateTime.GetLocalTime().AddMinutes(-1), cb, Nothing)
               Dim f As New nt.frmAlarmDebugWindow
               f.Show()
               text = f.TB_Alarms.Text
               nt.AlarmManager.ClearAlarms(cb)
               nt.AlarmManager.EndUpdate()
               f.BT_OK.PerformClick()
           End Sub)
        Assert.Contains("True", text)
    End Sub

    <Fact>
    Public Sub BDMkeySimWritesTheDeviceProperties()
        Dim btFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(btFile, "phone 00:11:22:33:44:55" & vbLf)
        ' A temporary file listing one device named phone is given through NT_BT_DEVICES, and
        ' discovery is then expected to find a device by that name.
        Environment.SetEnvironmentVariable("NT_BT_DEVICES", btFile)
        Dim dev As New nt.BrailleDisplayMode.BTDeviceProps
        UI(Sub()
               VarioLib.Bluetooth.On()
               VarioLib.Bluetooth.DiscoverDevices()
               ' First throws if discovery found no device named phone.
               dev.BTdev = VarioLib.Bluetooth.Devices.Values.First(Function(d) d.Name = "phone")
               Dim f As New nt.BDMkeySim
               f.Show(New List(Of nt.BrailleDisplayMode.BTDeviceProps) From {dev}, 0)
               f.TB_BrlSimDelay.Text = "120"
               f.BT_OK.PerformClick()
           End Sub)
        ' A second props object for the same device reads the XML afresh, so a BrlSimDelay of 120
        ' shows the value was saved.
        Dim again As New nt.BrailleDisplayMode.BTDeviceProps
        again.BTdev = dev.BTdev
        again.readXML()
        Assert.Equal(120, again.BrlSimDelay)
    End Sub

    ''' <summary>Runs a step with the braille line's texts gathered; messages left open are hidden after it.</summary>
    Private Shared Function Lines(ByVal a As Action) As List(Of String)
        Dim l As New List(Of String)
        ' The handler is held as a named delegate so the same instance can be removed in Finally.
        ' Texts are added untrimmed, in arrival order.
        Dim h As nt.Braille.clsBrlOutDev.NewDataEventHandler = Sub(txt, c, ms, ml) l.Add(txt)
        UI(Sub()
               ' What an earlier test left on the line is ended first, as a key ends it.
               For Each d As Windows.Forms.Form In Windows.Forms.Application.OpenForms.OfType(Of nt.StandardDialogs.MsgBox)().ToList()
                   d.Hide()
               Next
               Dim consumed As Boolean
               nt.FormReader.UnobtrusiveMessage.ProntoKeyInfo(New nt.Keyboard.clsDeviceKeys, consumed)
               AddHandler nt.Braille.BrlDev_intern.NewData, h
               Try
                   a()
               Finally
                   ' Removing the handler in Finally keeps later tests' output out of this list
                   ' even when a step throws.
                   RemoveHandler nt.Braille.BrlDev_intern.NewData, h
                   For Each d As Windows.Forms.Form In Windows.Forms.Application.OpenForms.OfType(Of nt.StandardDialogs.MsgBox)().ToList()
                       d.Hide()
                   Next
               End Try
           End Sub)
        Return l
    End Function

    Private Shared Function MenuMember(ByVal name As String) As Object
        ' Reads a non-public instance property of the main menu by name. An unknown name makes
        ' GetProperty return Nothing, and the call then throws.
        Return GetType(nt.ProntoMainMenu).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(nt.Globals.ProntoMenu, Nothing)
    End Function

    <Fact>
    Public Sub AHelpItemOffersItsFileAndAboutShowsTheVersions()
        Dim offered As String = Nothing
        UI(Sub()
               Dim help As Windows.Forms.MenuItem = nt.Globals.ProntoMenu.MenuHelp
               ' The first help entry without sub-items is used as the leaf to click.
               Dim leaf As Windows.Forms.MenuItem = help.MenuItems.Cast(Of Windows.Forms.MenuItem)().First(Function(i) i.MenuItems.Count = 0)
               IO.Directory.CreateDirectory(nt.Strings.Pathes.Help)
               IO.File.WriteAllText(nt.Strings.Pathes.Help & "\menutest.txt", "help")
               ' The leaf's link is pointed at the help file written just above, through the main
               ' menu's own FormReader.
               CType(MenuMember("FormReader"), nt.FormReader).Item(leaf).link = "menutest.txt"
               Dim am As New nt.AppManager(New Windows.Forms.Form)
               ' The handler claims only the test file, by setting c, and records its full path.
               AddHandler am.On_FileOffered, Sub(f As String, m As ArrayList, ByRef c As Boolean)
                                                 c = f.EndsWith("menutest.txt")
                                                 If c Then offered = f
                                             End Sub
               leaf.PerformClick()
               ' The last help item is clicked as About and must show a visible Versions form.
               help.MenuItems(help.MenuItems.Count - 1).PerformClick()
               Dim about As nt.Versions = Windows.Forms.Application.OpenForms.OfType(Of nt.Versions)().FirstOrDefault(Function(f) f.Visible)
               Assert.NotNull(about)
               about.Hide()
           End Sub)
        Assert.Equal(nt.Strings.Pathes.Help & "\menutest.txt", offered)
    End Sub

    ''' <summary>Types the chords on the device stand-in, quickly one after the other, and lets the program act.</summary>
    Private Shared Sub Keys(ByVal ParamArray typed() As String)
        For Each k As String In typed
            Assert.True(VarioLib.VarioUltraInputEx.Input(k))
            Pump(100)
        Next
        ' 100 ms between chords keeps them in quick succession. A final 900 ms lets the program
        ' finish acting on them.
        Pump(900)
    End Sub

    <Fact>
    Public Sub GlobalKeysOfTheMenuAct()
        ' Volume and the long time pattern flag are saved first and restored in Finally. The short
        ' pattern is forced so the time on the line matches Time2HMStr.
        Dim volume As Integer = nt.Audio.Mixer.MasterVolume, opened As Boolean = False, longTime As Boolean = nt.DateTime.Settings.S4_UseLongTimePattern
        nt.DateTime.Settings.S4_UseLongTimePattern = False
        Dim f As New Windows.Forms.Form With {.Menu = New Windows.Forms.MainMenu}
        f.Menu.MenuItems.Add("menu").MenuItems.Add("item")
        Dim l As List(Of String) = Lines(Sub()
                                             Dim fr As New nt.FormReader(f, False)
                                             f.Show()
                                             Keys("S3")
                                             opened = fr.MenuOpened
                                             ' The time, date and charge are searched for among
                                             ' all gathered lines, so the assertions do not rely
                                             ' on the order of these keys' output.
                                             Keys("S4")
                                             Keys("S4", "S4")
                                             Keys("S3", "S3")
                                             nt.Globals.ProntoMenu.Profiles()
                                             If nt.Editor.settings Is Nothing Then nt.Editor.settings = New nt.EditorSettings ' as the program's editor has
                                             ' The test first notes whether Editor.xml already has
                                             ' an EditorSettings file path. That way the section
                                             ' the profile load may add can be removed if it was
                                             ' not there before.
                                             Dim edSaved As Boolean = nt.clsXMLCfgFile.GetUserXmlFile("Editor.xml").GetConfigInfoStr("EditorSettings", "FilePath", Nothing) IsNot Nothing
                                             ' Profile 1 is named menutest, saved and reloaded, so
                                             ' that B1S1 loads it and the line reports it by that
                                             ' name.
                                             nt.IOProfiles.IOProfileSettings.List(0) = New nt.IOProfiles.IOProfileSettings(1) With {.Name = "menutest"}
                                             nt.IOProfiles.IOProfileSettings.Save()
                                             nt.IOProfiles.IOProfileSettings.Load()
                                             Keys("B1S1")
                                             ' The profile saved the editor's settings; the editor tests start from what was there.
                                             If Not edSaved Then nt.FormReader.RemoveUserDataSection("Editor.xml", "EditorSettings")
                                             ' The first profile is replaced by a fresh one and
                                             ' saved before B7S4 is typed.
                                             nt.IOProfiles.IOProfileSettings.List(0) = New nt.IOProfiles.IOProfileSettings(1, True)
                                             nt.IOProfiles.IOProfileSettings.Save()
                                             Keys("B7S4")
                                             f.Close()
                                         End Sub)
        Dim now As Date = VarioLib.Clock.LocalTime
        Try
            Assert.True(opened)
            ' The time is matched for this minute or the one before, since the minute may turn
            ' over between the line and now.
            Assert.Contains(l, Function(s) s.Contains(nt.DateTime.Time2HMStr(now)) OrElse s.Contains(nt.DateTime.Time2HMStr(now.AddMinutes(-1))))
            Assert.Contains(l, Function(s) s.Contains(nt.DateTime.Date2Str(now)))
            Assert.Contains(l, Function(s) s.Contains(nt.Power.Charge().ToString & "% accu"))
            Assert.Contains(l, Function(s) s.Contains("Profile menutest has been loaded"))
            ' Master volume must be 10 after the keys. The previous volume is restored and saved
            ' in Finally.
            Assert.Equal(10, nt.Audio.Mixer.MasterVolume)
        Finally
            nt.DateTime.Settings.S4_UseLongTimePattern = longTime
            UI(Sub()
                   nt.Audio.Mixer.MasterVolume = volume
                   nt.Audio.SaveSettings()
               End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub S23AndS3LongBringBackTheMenuAndItsItemTheApp()
        ' The test app is a plain form with a menu item in the Apps section. Clicking the item
        ' brings the form to the front.
        Dim app As New Windows.Forms.Form, item As New Windows.Forms.MenuItem("menutest app")
        Dim active As New List(Of Windows.Forms.Form)
        Dim l As List(Of String) = Lines(Sub()
                                             Dim fr As New nt.FormReader(app, False)
                                             Dim am As New nt.AppManager(app)
                                             am.AddMenuItem(item, nt.AppManager.MenuSection.Apps, 0)
                                             AddHandler am.On_MenuItemClick, Sub(mi) app.BringToFront()
                                             nt.Globals.ProntoMenu.Show()
                                             app.Show()
                                             ' The active form is recorded after each step. S23
                                             ' must give the main menu, the item the app, and a
                                             ' long S3 the main menu again.
                                             For Each k As String In {"S23", "item", "S3 1000"}
                                                 ' item is not a key: it clicks the menu item
                                                 ' directly and pumps for 300 ms.
                                                 If k = "item" Then item.PerformClick() : Pump(300) Else Keys(k)
                                                 active.Add(nt.FormReader.ActiveForm.pF)
                                             Next
                                         End Sub)
        UI(Sub()
               app.Close()   ' after the lines are read: what shows then is another test's
               nt.Globals.ProntoMenu.Hide()
           End Sub)
        Assert.Equal(New Windows.Forms.Form() {nt.Globals.ProntoMenu, app, nt.Globals.ProntoMenu}, active)
        ' The last line gathered must start with MI, the menu item prefix also seen in the
        ' accelerator test.
        Assert.StartsWith("MI", l.Last())
    End Sub

    <Fact>
    Public Sub BatteryWarningAndAWriteProtectedCardReachTheUser()
        Dim l As List(Of String) = Lines(Sub()
                                             Try
                                                 ' Each battery level is held for 1100 ms after its
                                                 ' keys so a warning has time to appear. Only the 4
                                                 ' percent level off mains must warn; 2 percent on
                                                 ' mains must not.
                                                 Keys("mains off", "battery 20") : Pump(1100)
                                                 Keys("battery 4") : Pump(1100)
                                                 Keys("mains on", "battery 2") : Pump(1100)  ' no warning on mains
                                             Finally
                                                 ' Mains and a full battery are set back in Finally,
                                                 ' whatever the steps above did.
                                                 Keys("mains on", "battery 100")
                                             End Try
                                             ' /proc takes no new file, as a write-protected card.
                                             nt.Globals.version_Image = VarioLib.DeviceInfo.OSVersion
                                             ' RaiseMediaChanged is not public, so it is called by
                                             ' reflection on the main menu's AppManager with the
                                             ' /proc path and True.
                                             GetType(nt.AppManager).GetMethod("RaiseMediaChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MenuMember("AppManager"), New Object() {"/proc", True})
                                         End Sub)
        ' The expected warning is the localized template with _X_ replaced by the level, for
        ' example 4.
        Assert.Contains(l, Function(s) s.Contains(nt.Power.Power_Strings.accu_warn_X_percent_brl.Replace("_X_", "4")))
        Assert.DoesNotContain(l, Function(s) s.Contains(nt.Power.Power_Strings.accu_warn_X_percent_brl.Replace("_X_", "2")))
        Assert.Contains(l, Function(s) s.Contains(nt.Strings.General.Msg_StorageMediaIsWriteprotected))
    End Sub
End Class
