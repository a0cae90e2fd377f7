Imports System.Windows.Forms

Public Class CoreTests

    <Fact>
    Public Sub MenuItemClickReachesOnlyItsOwner()
        ' Two managers on separate forms: only the one whose menu holds the item may hear the
        ' click.
        Dim owner As New nt.AppManager(New Form), other As New nt.AppManager(New Form)
        Dim mine As New MenuItem("System"), leaf As New MenuItem("Update")
        mine.MenuItems.Add(leaf)
        owner.AddMenuItem(mine, nt.AppManager.MenuSection.mnuView, 1)
        Dim got As MenuItem = Nothing, otherGot As Boolean = False
        AddHandler owner.On_MenuItemClick, Sub(mi) got = mi
        AddHandler other.On_MenuItemClick, Sub(mi) otherGot = True
        leaf.PerformClick()
        Assert.Same(leaf, got)
        Assert.False(otherGot)
    End Sub

    <Fact>
    Public Sub OfferedFileGoesToTheFirstTaker()
        ' older is made first and newer second, and only newer accepts ".core" files by setting c;
        ' consumed being True while older was never asked shows that newer is offered the file
        ' first and the offer stops at the first taker.
        Dim older As New nt.AppManager(New Form), newer As New nt.AppManager(New Form)
        Dim olderAsked As Boolean = False
        AddHandler older.On_FileOffered, Sub(f As String, m As ArrayList, ByRef c As Boolean) olderAsked = True
        AddHandler newer.On_FileOffered, Sub(f As String, m As ArrayList, ByRef c As Boolean) c = f.EndsWith(".core")
        Dim consumed As Boolean = False
        nt.AppManager.OfferFile("a.core", Nothing, consumed)
        Assert.True(consumed)
        Assert.False(olderAsked)
    End Sub

    <Fact>
    Public Sub SwitchOffAndOnReachTheApplications()
        Dim am As New nt.AppManager(New Form)
        Dim seen As String = ""
        AddHandler am.On_Switchoff, Sub() seen &= "off "
        AddHandler am.On_Switchon, Sub() seen &= "on"
        ' Each handler appends to seen, so "off on" shows that both events arrived, and in that
        ' order.
        nt.Power.SwitchOff(True, "")
        nt.Power.SwitchOn(True)
        Assert.Equal("off on", seen)
    End Sub

    <Fact>
    Public Sub LoadFinishedAndWakeUpReachTheirHandlers()
        Dim am As New nt.AppManager(New Form)
        Dim loaded As Boolean = False, woke As Boolean = False
        ' On_LoadFinished is shared, so the handler is kept in h and removed again; otherwise it
        ' would stay attached for the rest of the run.
        Dim h As nt.AppManager.On_LoadFinishedEventHandler = Sub() loaded = True
        AddHandler nt.AppManager.On_LoadFinished, h
        AddHandler am.On_WakeUp, Sub() woke = True
        nt.AppManager.RaiseEvent_OnLoadFinished()
        nt.AppManager.SendWakeupEvent()
        RemoveHandler nt.AppManager.On_LoadFinished, h
        Assert.True(loaded)
        Assert.True(woke)
    End Sub

    <Fact>
    Public Sub AnApplicationCanRefuseTheSuspend()
        Dim am As New nt.AppManager(New Form)
        Dim asked As Boolean = False
        ' The handler refuses through its ByRef argument; it is removed before the asserts, so
        ' later suspend requests, such as the editor's backup test that expects no refusal, are
        ' not refused.
        Dim h As nt.AppManager.On_RequestSuspendEventHandler = Sub(ByRef deny As Boolean)
                                                                    asked = True
                                                                    deny = True
                                                                End Sub
        AddHandler am.On_RequestSuspend, h
        Dim suspended As Boolean = nt.Suspend.doSuspend()
        RemoveHandler am.On_RequestSuspend, h
        Assert.False(suspended)
        Assert.True(asked)
    End Sub

    <Fact>
    Public Sub AlarmRingsThroughTheTimer()
        Dim rung As nt.AlarmManager.clsAlarmItem() = Nothing
        Dim cb As nt.AlarmManager.AlarmCallback = Sub(items) rung = items
        ' Sets an alarm 300 ms past the device's local time; the loop below pumps messages so that
        ' its timer can fire, for at most 5 seconds.
        nt.AlarmManager.SetAlarm(nt.DateTime.GetLocalTime().AddMilliseconds(300), cb, "wake")
        Dim until As Date = Date.Now.AddSeconds(5)
        While rung Is Nothing AndAlso Date.Now < until
            ' DoEvents lets the WinForms timer tick on this thread, and Sleep(20) keeps the loop
            ' from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.NotNull(rung)
        Assert.Equal("wake", rung(0).cookie)
        ' Once the alarm has rung, none may still be due.
        Assert.False(nt.AlarmManager.PollAlarms(False))
    End Sub

    <Fact>
    Public Sub ClearedAlarmsDoNotRing()
        Dim rung As Boolean = False
        Dim cb As nt.AlarmManager.AlarmCallback = Sub(items) rung = True
        ' Inside BeginUpdate and EndUpdate, an alarm already due (one minute in the past) is set
        ' and then cleared through its callback, so PollAlarms(True) finds nothing and the
        ' callback never runs.
        nt.AlarmManager.BeginUpdate()
        nt.AlarmManager.SetAlarm(nt.DateTime.GetLocalTime().AddMinutes(-1), cb, Nothing)
        nt.AlarmManager.ClearAlarms(cb)
        nt.AlarmManager.EndUpdate()
        Assert.False(nt.AlarmManager.PollAlarms(True))
        Assert.False(rung)
    End Sub

    <Fact>
    Public Sub Str2TimeReadsWhatTime2HMStrWrites()
        Dim ok As Boolean
        ' Round trip: 7:45 written by Time2HMStr must parse back as 7:45, while "25:99" has an
        ' hour and a minute out of range, so ok must be False.
        Dim t As Date = nt.DateTime.Str2Time(nt.DateTime.Time2HMStr(New Date(2020, 1, 1, 7, 45, 0)), ok)
        Assert.True(ok)
        Assert.Equal(New TimeSpan(7, 45, 0), t.TimeOfDay)
        nt.DateTime.Str2Time("25:99", ok)
        Assert.False(ok)
    End Sub

    <Fact>
    Public Sub DateTimeSettingsComeBackFromTheUserData()
        ' Sets the flag, writes Settings to Pronto.xml and clears the flag in memory, so only init
        ' reading the user data can bring True back.
        nt.DateTime.DateTimeSettings.S4_UseLongTimePattern = True
        nt.FormReader.WriteUserData(nt.DateTime.Settings, "Pronto.xml", "")
        nt.DateTime.DateTimeSettings.S4_UseLongTimePattern = False
        nt.DateTime.init()
        Assert.True(nt.DateTime.DateTimeSettings.S4_UseLongTimePattern)
    End Sub

    ''' <summary>
    ''' Logs each StartAud and PauseAud of its own clsAudioIfc under its name, so tests can check
    ''' the order of events across channels.
    ''' </summary>
    Private Class Channel
        Public ifc As New nt.Audio.clsAudioIfc
        Public log As New List(Of String)
        Public Sub New(ByVal name As String)
            AddHandler ifc.StartAud, Sub(n) log.Add(name & " start")
            AddHandler ifc.PauseAud, Sub(n) log.Add(name & " pause")
        End Sub
    End Class

    <Fact>
    Public Sub HigherPriorityPausesTheChannelThatPlays()
        ' A fresh manager, so that no request from an earlier test lingers.
        nt.Audio.Manager = New nt.clsAudioManager
        Dim music As New Channel("music"), speech As New Channel("speech")
        ' music asks at BACKGROUND and starts; speech asks at NORMAL, which pauses music;
        ' releasing speech starts music again, giving start, pause, start.
        Dim m As Integer = music.ifc.request(nt.Audio.enPriority.BACKGROUND, False, False)
        Dim s As Integer = speech.ifc.request(nt.Audio.enPriority.NORMAL, False, True)
        speech.ifc.released(s, True)
        Assert.Equal({"music start", "music pause", "music start"}, music.log.ToArray())
        Assert.Equal({"speech start"}, speech.log.ToArray())
        nt.Audio.Manager.kill(nt.Audio.enPriority.BACKGROUND, False)
        Assert.True(nt.Audio.Manager.SpeakVolumeChanges())
    End Sub

    <Fact>
    Public Sub APauseHoldsTheOutputThenHandsItOn()
        nt.Audio.Manager = New nt.clsAudioManager
        Dim done As New Threading.ManualResetEvent(False)
        Dim after As New Channel("after")
        Dim p As New nt.clsAudioPause
        ' A 50 ms pause holds the output: a NORMAL request made during it must not start at once,
        ' and must have started by the time the pause's callback has set done.
        p.pause(50, Sub(cookie) done.Set(), False, Nothing)
        after.ifc.request(nt.Audio.enPriority.NORMAL, False, True)
        Assert.Empty(after.log)
        Assert.True(done.WaitOne(3000))
        Assert.Equal({"after start"}, after.log.ToArray())
    End Sub

End Class
