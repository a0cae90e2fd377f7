Imports System.Windows.Forms

''' <summary>
''' Starts the program's parts as Loader.LoadPronto does, up to the main menu, once per test run;
''' the device folder gets the program's braille tables and localize files.
''' </summary>
Friend Module MenuProgram
    Private started As Boolean = False
    Friend Sub Start()
        SyncLock GetType(MenuProgram)
            If started Then Return
            Dim here As String = AppDomain.CurrentDomain.BaseDirectory
            Dim bin As String = IO.Path.GetFullPath(IO.Path.Combine(here, "../../../../bin"))
            For Each d As String In New String() {"Braille", "Localize", "KeySim"}
                If IO.Directory.Exists(IO.Path.Combine(bin, d)) AndAlso Not IO.Directory.Exists(IO.Path.Combine(here, d)) Then
                    Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(IO.Path.Combine(bin, d), IO.Path.Combine(here, d))
                End If
            Next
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
End Module

''' <summary>One test per settings screen of the main menu: change a value, OK, the program and the user XML hold it.</summary>
Public Class MenuTests

    Private Shared Function UserXml(ByVal file As String) As String
        Return IO.File.ReadAllText(nt.Strings.Pathes.User & "\" & file)
    End Function

    Shared Sub New()
        MenuProgram.Start()
    End Sub

    <Fact>
    Public Sub BrailleCursorOkStoresTheEditCursor()
        Dim f As New nt.BrailleCursor
        f.Show(nt.Braille.clsBrlOutDev.enCursorMode.edit)
        f.TB_Dots.Text = "1 2 7"
        f.TB_Interval.Text = "700"
        f.BT_OK.PerformClick()
        Assert.Equal(67, nt.Braille.BrailleSettings.EditCursor_Dots)
        Assert.Contains("<EditCursor_Interval>700</EditCursor_Interval>", UserXml("Pronto.xml"))
        Assert.False(f.Visible)
    End Sub

    <Fact>
    Public Sub BrailleCursorRejectsAnIntervalOutOfRange()
        Dim f As New nt.BrailleCursor
        f.Show(nt.Braille.clsBrlOutDev.enCursorMode.read)
        Dim before As Integer = nt.Braille.BrailleSettings.ReadCursor_Interval
        f.TB_Interval.Text = "50"
        f.BT_OK.PerformClick()
        Assert.Equal(before, nt.Braille.BrailleSettings.ReadCursor_Interval)
        Assert.True(f.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub DefaultBrailleCodesSavesItsFlags()
        Dim f As New nt.DefaultBrailleCodes
        f.Show()
        f.CB_G0Warning.Checked = Not nt.DefaultBrailleCodes.settings.G0Warning
        Dim wanted As Boolean = f.CB_G0Warning.Checked
        f.BT_OK.PerformClick()
        Assert.Equal(wanted, nt.DefaultBrailleCodes.settings.G0Warning)
        Dim again As New nt.DefaultBrailleCodes.DefaultBrailleCodes_Settings
        Assert.Equal(wanted, again.G0Warning)
    End Sub

    <Fact>
    Public Sub BrailleTablesSwitchesTheTextToBrailleTable()
        Dim dir As String = nt.Strings.Pathes.Braille
        Dim old As String = nt.Braille.BrailleSettings.BrailleTableU2B
        IO.File.Copy(dir & "\" & old, dir & "\menutest.u2b", True)
        Try
            Dim f As New nt.BrailleTables
            f.Show(False)
            f.LB_U2B.SelectedItem = "menutest.u2b"
            f.BT_OK.PerformClick()
            Assert.Equal("menutest.u2b", nt.Braille.BrailleSettings.BrailleTableU2B)
            Assert.Contains("<BrailleTableU2B>menutest.u2b</BrailleTableU2B>", UserXml("Pronto.xml"))
        Finally
            nt.Braille.BrailleSettings.BrailleTableU2B = old
            nt.Braille.SaveUserData()
            IO.File.Delete(dir & "\menutest.u2b")
        End Try
    End Sub

    <Fact>
    Public Sub AcceleratorsSavesWhetherTheyAreSpoken()
        Dim f As New nt.Accelerators
        f.Show()
        f.CB_Speak.Checked = False
        f.BT_OK.PerformClick()
        Dim again As New nt.Accelerators.Accelerators_Settings
        Assert.False(again.SpeakAccelerators)
    End Sub

    <Fact>
    Public Sub ControlsPresentationHidesAnItemOfTheTemplate()
        nt.ControlsSettings.init()
        Dim sett As nt.ControlsSettings.Presentation = nt.ControlsSettings.CB_Settings
        Dim f As New nt.ControlsPresentation
        f.Show(sett)
        ' Hide every item but _STATUS_, the mandatory one, and move it to the top.
        For i As Integer = 0 To f.LB_Braille.Items.Count - 1
            Dim it As nt.StandardDialogs.SelectAndSortItems.PresentationItem = CType(f.LB_Braille.Items(i), nt.StandardDialogs.SelectAndSortItems.PresentationItem)
            f.LB_Braille.SelectedIndex = i
            If it.Selected <> (it.Text.Trim = "_STATUS_") Then f.BT_Toggle.PerformClick()
        Next
        While Not CType(f.LB_Braille.Items(0), nt.StandardDialogs.SelectAndSortItems.PresentationItem).Text.StartsWith("_STATUS_")
            f.LB_Braille.SelectedIndex = f.LB_Braille.Items.Count - 1
            While f.LB_Braille.SelectedIndex > 0 AndAlso Not f.LB_Braille.SelectedItem.ToString.Contains(nt.ControlsSettings.PlaceholderNames._STATUS_)
                f.LB_Braille.SelectedIndex -= 1
            End While
            f.BT_Up.PerformClick()
        End While
        f.BT_OK.PerformClick()
        Assert.Equal("_STATUS_ ", sett.current.Braille_Template)
        Assert.Contains("_STATUS_", UserXml("controls.xml"))
    End Sub

    <Fact>
    Public Sub ControlsPresentationKeepsTheMandatoryItem()
        nt.ControlsSettings.init()
        Dim sett As nt.ControlsSettings.Presentation = nt.ControlsSettings.BT_Settings
        Dim before As String = sett.current.Braille
        Dim f As New nt.ControlsPresentation
        f.Show(sett)
        For i As Integer = 0 To f.LB_Braille.Items.Count - 1
            f.LB_Braille.SelectedIndex = i
            If CType(f.LB_Braille.SelectedItem, nt.StandardDialogs.SelectAndSortItems.PresentationItem).Text.Contains("_LABEL_") Then f.BT_Toggle.PerformClick()
        Next
        f.BT_OK.PerformClick()
        Assert.Equal(before, sett.current.Braille)
        Assert.True(f.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClockSettingsSetsTheClockAndThePatterns()
        Dim f As New nt.ClockSettings
        f.Show()
        f.TB_TimePattern.Text = "H.mm"
        f.TB_Time.Text = "7:05"
        f.TB_Date.Text = nt.DateTime.Date2Str(New Date(2031, 3, 4))
        f.BT_OK.PerformClick()
        Assert.Equal("H.mm", nt.DateTime.DateTimeSettings.ShortTimePattern)
        Assert.Equal(New Date(2031, 3, 4), nt.DateTime.GetLocalTime().Date)
        Assert.Equal("7.05", nt.DateTime.Time2HMStr(nt.DateTime.GetLocalTime()))
        Assert.Contains("<ShortTimePattern>H.mm</ShortTimePattern>", UserXml("Pronto.xml"))
    End Sub

    <Fact>
    Public Sub AutoSuspendSettingsStoresTheMinutes()
        Dim f As New nt.AutoSuspendSettings
        f.Show()
        f.CB_AutoPowerOff.Checked = True
        f.TB_Minutes.Text = "25"
        f.BT_OK.PerformClick()
        Assert.Equal(25, nt.Power.PowerSettings.AutoPowerOffMinutes)
        Assert.Contains("<AutoPowerOffMinutes>25</AutoPowerOffMinutes>", UserXml("Pronto.xml"))
    End Sub

    <Fact>
    Public Sub VersionsShowsWhatTheLoaderGathered()
        IO.File.WriteAllText("VersionInfo.txt", "Notetaker.exe Version=9.8.7.6" & vbNewLine, System.Text.Encoding.Default)
        Dim f As New nt.Versions
        f.Show()
        Assert.Contains("9.8.7.6", f.TB_Versions.Text)
        f.BT_OK.PerformClick()
    End Sub

    <Fact>
    Public Sub RamShowsTheMemoryInUse()
        Dim f As New nt.RAM
        f.Show()
        Assert.Contains("working set", f.TB_Memory.Text)
        f.BT_OK.PerformClick()
    End Sub

    <Fact>
    Public Sub AlarmDebugWindowShowsADueAlarm()
        Dim cb As nt.AlarmManager.AlarmCallback = Sub(items)
                                                  End Sub
        nt.AlarmManager.BeginUpdate()
        nt.AlarmManager.SetAlarm(nt.DateTime.GetLocalTime().AddMinutes(-1), cb, Nothing)
        Dim f As New nt.frmAlarmDebugWindow
        f.Show()
        Dim text As String = f.TB_Alarms.Text
        nt.AlarmManager.ClearAlarms(cb)
        nt.AlarmManager.EndUpdate()
        f.BT_OK.PerformClick()
        Assert.Contains("True", text)
    End Sub

    <Fact>
    Public Sub BDMkeySimWritesTheDeviceProperties()
        Dim dev As New nt.BrailleDisplayMode.BTDeviceProps
        Dim btFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(btFile, "phone 00:11:22:33:44:55" & vbLf)
        Environment.SetEnvironmentVariable("NT_BT_DEVICES", btFile)
        VarioLib.Bluetooth.On()
        VarioLib.Bluetooth.DiscoverDevices()
        dev.BTdev = VarioLib.Bluetooth.Devices.Values.First(Function(d) d.Name = "phone")
        Dim list As New List(Of nt.BrailleDisplayMode.BTDeviceProps)
        list.Add(dev)
        Dim f As New nt.BDMkeySim
        f.Show(list, 0)
        f.TB_BrlSimDelay.Text = "120"
        f.BT_OK.PerformClick()
        Dim again As New nt.BrailleDisplayMode.BTDeviceProps
        again.BTdev = dev.BTdev
        again.readXML()
        Assert.Equal(120, again.BrlSimDelay)
    End Sub
End Class
