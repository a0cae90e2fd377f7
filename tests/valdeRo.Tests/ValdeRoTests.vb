''' <summary>
''' What the alarm clock and the file manager do, run through the forms valdeRo.Loader.load
''' creates. Folders are made under the system's temp folder; the FTP test talks to the vsftpd
''' server that FtpServer starts on this machine (host from the setting VALDERO_FTP_HOST).
''' </summary>
Public Class ValdeRoTests

    ''' <summary>
    ''' Holds the last text sent to the braille display, trimmed. BrailleOut overwrites it on each
    ''' NewData event, so assertions see only the most recent output. It is shared by all tests.
    ''' </summary>
    Private Shared Line As String = ""
    ''' <summary>
    ''' Both forms are filled once by the static constructor and reused by every test. Selection,
    ''' marks, the copy list and open dialogs left by one test are still there in the next.
    ''' </summary>
    Private Shared ReadOnly Alarms As valdeRo.Alarms, FM As valdeRo.FileManager

    ''' <summary>
    ''' Runs the nt init methods in the listed order, hooks the braille output, places a sound file
    ''' and only then loads the forms. The order matters: the main menu must exist before the editor
    ''' instance is made, and test.wav must be in the beep folder before an alarm edit picks a
    ''' sound.
    ''' </summary>
    Shared Sub New()
        ' Each entry is "Type:Method". The part before the colon is looked up as "nt." plus that
        ' name in the nt assembly, and Member calls the parameterless method after the colon. For
        ' example, "Config:init" calls nt.Config.init(). "FormReader:Init" is found because Member
        ' compares method names without regard to case.
        For Each t As String In {"Config:init", "clsXMLCfgFile:init_defaults", "Braille:init", "Strings:init", "DateTime:init", "Globals:init", "BrailleCoding.BrailleServices:init", "Audio:init", "FormReader:Init", "Keyboard:init", "Power:init"}
            Member(GetType(nt.FormReader).Assembly.GetType("nt." & t.Split(":"c)(0)), t.Split(":"c)(1))   ' as Loader.LoadPronto does
        Next
        ' CreateInstance is called with True so that a non-public constructor may be used. The new
        ' menu is stored in the static field Globals.ProntoMenu.
        GetType(nt.FormReader).Assembly.GetType("nt.Globals").GetField("ProntoMenu", Flags).SetValue(Nothing, Activator.CreateInstance(GetType(nt.FormReader).Assembly.GetType("nt.ProntoMainMenu"), True))
        GetType(nt.Editor).GetField("MyInstance", Flags).SetValue(Nothing, Activator.CreateInstance(GetType(nt.Editor), True))   ' the editor needs the main menu first
        ' BrlDev_intern is read as a static member of nt.Braille, and its NewData event is fetched
        ' with Flags, so a non-public event is found too.
        Dim dev As Object = Member(GetType(nt.Braille), "BrlDev_intern"), ev As EventInfo = dev.GetType.GetEvent("NewData", Flags)
        ' CreateDelegate binds the static BrailleOut to the event's own delegate type. This works
        ' only while BrailleOut's four parameters match that type's signature.
        ev.AddEventHandler(dev, [Delegate].CreateDelegate(ev.EventHandlerType, GetType(ValdeRoTests).GetMethod("BrailleOut", Flags)))
        ' The beep folder gets a small zero-filled test.wav. The first alarm test picks it in the
        ' open dialog, and the other alarm tests point SoundFile at it.
        Directory.CreateDirectory(nt.Strings.Pathes.Beep)
        File.WriteAllBytes(nt.Strings.Pathes.Beep & "\test.wav", New Byte(43) {})
        ' Loader.load creates the forms. They are read back right away from Loader's AlarmsForm
        ' and FileManagerForm members.
        valdeRo.Loader.load()
        Alarms = CType(Member(GetType(valdeRo.Loader), "AlarmsForm"), valdeRo.Alarms)
        FM = CType(Member(GetType(valdeRo.Loader), "FileManagerForm"), valdeRo.FileManager)
    End Sub

    ''' <summary>
    ''' The parameters must match the NewData delegate. Only txt is kept; the cursor and mark values
    ''' are ignored.
    ''' </summary>
    Private Shared Sub BrailleOut(ByVal txt As String, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
        Line = txt.Trim()
    End Sub

    ''' <summary>
    ''' One lookup with these flags reaches private and public, instance and shared members alike.
    ''' Member and the other helpers rely on it.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>Reads a field or property, or calls a method, of an object or (given a Type) of a class.</summary>
    Private Shared Function Member(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' When obj is a Type, its members are looked up on that type and used with no target
        ' (shared members). Otherwise they are looked up on obj's runtime type and used on obj.
        Dim t As Type = If(TypeOf obj Is Type, CType(obj, Type), obj.GetType())
        Dim target As Object = If(TypeOf obj Is Type, Nothing, obj)
        ' A property is tried first, then a field, then a method. A property or field with the
        ' name wins even when args are given. Methods match on a name compared without case and on
        ' the argument count only, and the first match is taken. With no match, First throws
        ' InvalidOperationException; for example, Member(FM, "DoOpen") needs a parameterless
        ' DoOpen.
        Dim p As PropertyInfo = t.GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        Dim f As FieldInfo = t.GetField(name, Flags)
        If f IsNot Nothing Then Return f.GetValue(target)
        Return t.GetMethods(Flags).First(Function(m) String.Compare(m.Name, name, True) = 0 AndAlso m.GetParameters.Length = args.Length).Invoke(target, args)
    End Function

    Private Shared Function Ctl(ByVal f As Object, ByVal name As String) As Control
        ' Reads a form's control field by name, such as "TB_Name", and casts it to Control.
        Return CType(Member(f, name), Control)
    End Function

    ''' <summary>Answers the open message box as the user would.</summary>
    Private Shared Sub Answer(ByVal result As DialogResult)
        ' Takes the static MsgBoxObject and calls its DoExit with the result, which closes the box
        ' as a button press would. If MsgBoxObject is Nothing, Member's obj.GetType throws a
        ' NullReferenceException.
        Member(Member(GetType(nt.StandardDialogs.MsgBox), "MsgBoxObject"), "DoExit", result)
    End Sub

    ''' <summary>The text of the open message box.</summary>
    Private Shared Function Message() As String
        Dim mb As Form = CType(Member(GetType(nt.StandardDialogs.MsgBox), "MsgBoxObject"), Form)
        ' Gives "" when there is no box object or the box is hidden. Callers can poll it, and they
        ' can assert it is empty once every question is answered.
        Return If(mb IsNot Nothing AndAlso mb.Visible, Ctl(mb, "TbMessage").Text, "")
    End Function

    Private Shared Function NewFolder() As String
        ' The name is "valdero_" plus the first 8 hex digits of a new GUID, so each call gives a
        ' fresh, empty folder under the temp path.
        Dim p As String = Path.Combine(Path.GetTempPath, "valdero_" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(p)
        Return p
    End Function

    Private Shared ReadOnly Property FL As nt.FormReader.clsFileListBox
        Get
            ' Read again from FL_ifc on each access, so it always returns the file manager's
            ' current list object.
            Return CType(Member(FM, "FL_ifc"), nt.FormReader.clsFileListBox)
        End Get
    End Property

    Private Shared Sub Browse(ByVal folder As String, Optional ByVal select_ As String = "")
        ' Setting actualpath alone does not change the list; the refresh after it loads the
        ' folder.
        FL.actualpath = folder
        FL.refresh(True, True)
        ' When a name is given, SelectItem must find it, so a missing item fails the test here
        ' rather than later.
        If select_ <> "" Then Assert.True(FL.SelectItem(select_))
    End Sub

    Private Shared Function Names() As String()
        ' Returns the name field of every ListBox item in the order the list shows them.
        ' Assertions on array order below therefore test the list's sorting, with folders such as
        ' "inner" ahead of files.
        Return CType(Ctl(FM, "FileList"), ListBox).Items.Cast(Of nt.FormReader.clsFileListBox.clsFileProps).Select(Function(i) i.name).ToArray
    End Function

    ''' <summary>Zip events come through the caller's context, as on the program's UI thread; WaitZip pumps them.</summary>
    Private Shared Sub OnUiContext()
        ' Zip callbacks posted to this context queue on the current thread's message loop. They
        ' run only while WaitZip or another DoEvents loop pumps messages.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
    End Sub

    Private Shared Sub WaitZip()
        ' Pumps messages every 50 ms until Zip.Busy is False and ZipProgress.State reads 2, or
        ' until 20 seconds pass. A timeout returns quietly, and the assertion after the call fails
        ' instead.
        Dim t As Date = Date.Now.AddSeconds(20)
        Do
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop While (nt.Tools.Zip.Busy OrElse CInt(Member(Member(FM, "ZipProgress"), "State")) <> 2) AndAlso Date.Now < t
        ' One last pump delivers callbacks posted during the final sleep.
        Application.DoEvents()
    End Sub

    ' ---------------------------------------------------------------- alarms

    Private Shared Function Edit(ByVal index As Integer) As valdeRo.AlarmEdit
        ' ShowEditWindow opens the edit for that alarm slot, an index into AlarmData. The form it
        ' made is then read from FormAlarmEdit.
        Member(Alarms, "ShowEditWindow", index)
        Return CType(Member(Alarms, "FormAlarmEdit"), valdeRo.AlarmEdit)
    End Function

    <Fact>
    Public Sub AnAlarmIsEditedSavedAndReadAgain()
        ' The time is two minutes after the device's local time. The weekday box checked below is
        ' therefore the day of that time.
        Dim at As Date = nt.DateTime.GetLocalTime.AddMinutes(2)
        ' The volume is set directly on slot 0 before editing, to show that saving through the
        ' edit form leaves it alone.
        CType(Member(Alarms, "AlarmData"), valdeRo.clsAlarmData())(0).SoundVolume = 5
        Dim ed As valdeRo.AlarmEdit = Edit(0)
        Ctl(ed, "TB_Name").Text = "Wake up"
        Ctl(ed, "TB_Time").Text = nt.DateTime.Time2HMStr(at)
        ' The box name uses the first two letters of the English DayOfWeek name; Wednesday gives
        ' "CB_We". DayOfWeek.ToString does not depend on the culture.
        CType(Ctl(ed, "CB_" & at.DayOfWeek.ToString.Substring(0, 2)), CheckBox).Checked = True
        CType(Ctl(ed, "CB_Active"), CheckBox).Checked = True
        CType(Ctl(ed, "CB_SoundOn"), CheckBox).Checked = True
        ' The handler is called with a Nothing sender. It opens the file dialog the edit keeps in
        ' OpenFile.
        Member(ed, "BT_SoundFile_Click", Nothing, EventArgs.Empty)     ' pick it in the beep folder
        Dim pick As nt.StandardDialogs.OpenFileDlg = CType(Member(ed, "OpenFile"), nt.StandardDialogs.OpenFileDlg)
        Dim list As ListBox = pick.FileList
        ' If test.wav is absent, FindIndex gives -1, which clears the selection, and the EndsWith
        ' assertion then fails.
        list.SelectedIndex = list.Items.Cast(Of Object).ToList.FindIndex(Function(i) i.ToString = "test.wav")
        Member(pick, "BT_Shown2_Click", Nothing, EventArgs.Empty)
        Assert.EndsWith("test.wav", Ctl(ed, "TB_SoundFile").Text)
        CType(Ctl(ed, "CB_Vibration"), CheckBox).Checked = True
        ' OK saves the alarms to Timers.xml under the user path; the assertion reads the raw file.
        Member(ed, "BtOK_Click", Nothing, EventArgs.Empty)
        Assert.Contains("Wake up", File.ReadAllText(nt.Strings.Pathes.User & "\Timers.xml"))
        ' The values are checked on a fresh Alarms instance, not on the shared form, so they must
        ' come from what was saved.
        Dim again As New valdeRo.Alarms   ' as after a restart
        Dim a As valdeRo.clsAlarmData = CType(Member(again, "AlarmData"), valdeRo.clsAlarmData())(0)
        Assert.Equal("Wake up", a.Name)
        ' Both times are compared as hour-minute strings, so dropped seconds do not count.
        Assert.Equal(nt.DateTime.Time2HMStr(at), nt.DateTime.Time2HMStr(CDate(Member(a, "mytime"))))
        Assert.True(a.Active AndAlso a.SoundOn AndAlso a.VibrationOn)
        Assert.Equal(5, a.SoundVolume)                          ' the edit has no volume field and keeps it
        again.Dispose()
    End Sub

    <Fact>
    Public Sub TheEditRefusesWrongFieldsWithItsMessage()
        ' Slot 1 is used, so the alarm saved in slot 0 by the other test is left as it is.
        Dim ed As valdeRo.AlarmEdit = Edit(1)
        Dim day As CheckBox = CType(Ctl(ed, "CB_Mo"), CheckBox)
        Ctl(ed, "TB_Name").Text = "" : Ctl(ed, "TB_Time").Text = "07:00" : day.Checked = True
        Ctl(ed, "TB_SoundFile").Text = nt.Strings.Pathes.Beep & "\test.wav"
        ' With the name empty, saving shows a message box and leaves MB_type at 1. Answer closes
        ' the box before the next check.
        Member(ed, "DoSaveAndExit")
        Assert.Equal(1, CInt(Member(ed, "MB_type")))
        Assert.Contains("name is missing", Message)
        Answer(DialogResult.OK)
        Ctl(ed, "TB_Name").Text = "x" : Ctl(ed, "TB_Time").Text = "25:99"
        ' read_lines is read after each change, and each value pairs with the field set wrong just
        ' before it. A time of 25:99 gives 2, no weekday gives 3, and a .txt sound file with sound
        ' on gives 4. It drops to 0 once sound is off and the file is empty.
        Assert.Equal(2, CInt(Member(ed, "read_lines")))
        ' All seven weekday boxes are cleared, so no day is chosen.
        Ctl(ed, "TB_Time").Text = "07:00" : For Each d As String In {"Su", "Mo", "Tu", "We", "Th", "Fr", "Sa"} : CType(Ctl(ed, "CB_" & d), CheckBox).Checked = False : Next
        Assert.Equal(3, CInt(Member(ed, "read_lines")))
        day.Checked = True : Ctl(ed, "TB_SoundFile").Text = nt.Strings.Pathes.Beep & "\test.txt"
        Dim sound As CheckBox = CType(Ctl(ed, "CB_SoundOn"), CheckBox)
        sound.Checked = True
        Assert.Equal(4, CInt(Member(ed, "read_lines")))
        sound.Checked = False : Ctl(ed, "TB_SoundFile").Text = ""     ' no sound: no file is needed
        Assert.Equal(0, CInt(Member(ed, "read_lines")))
        ' Cancel closes the edit without saving, so slot 1 keeps its earlier data.
        Member(ed, "BtCancel_Click", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub TheAlarmRingsAndRepeatsUntilOK()
        ' Slot 2 is prepared in memory only, without the edit form or Timers.xml.
        Dim a As valdeRo.clsAlarmData = CType(Member(Alarms, "AlarmData"), valdeRo.clsAlarmData())(2)
        a.Name = "Tea" : a.Active = True : a.SoundOn = True : a.SoundFile = nt.Strings.Pathes.Beep & "\test.wav" : a.VibrationOn = True
        ' Member can only read members, so the field is written directly through reflection.
        a.GetType.GetField("ReminderPending", Flags).SetValue(a, 1)
        Member(Alarms, "set_alarmtimes", nt.DateTime.GetLocalTime.AddSeconds(-31))   ' due now
        ' PollAlarms(True) must report an alarm. Its text reaches the braille display and so lands
        ' in Line.
        Assert.True(nt.AlarmManager.PollAlarms(True))
        ' The ring text is the name, a space and the alarm's time as an hour-minute string.
        Assert.Contains("Tea " & nt.DateTime.Time2HMStr(CDate(Member(a, "mytime"))), Line)
        Dim deny As Boolean = False
        ' While the alarm message is open, a suspend request must be refused.
        ' SendRequestSuspendEvent sets deny through its ByRef argument.
        nt.AppManager.SendRequestSuspendEvent(deny)
        Assert.True(deny)
        ' Ending the message with Cancel counts as no answer, so the alarm must stay pending.
        Member(GetType(nt.FormReader.UnobtrusiveMessage), "EndMessage", DialogResult.Cancel, True)  ' no answer
        Assert.True(CInt(Member(a, "ReminderPending")) > 0)
        ' The repeat must be queued in AlarmManager with the alarm itself as cookie, at exactly 30
        ' seconds after LastAlarmedTime.
        Dim rings As Date = CDate(Member(Alarms, "LastAlarmedTime")).AddSeconds(30)
        Assert.Contains(CType(Member(GetType(nt.AlarmManager), "Alarms"), List(Of nt.AlarmManager.clsAlarmItem)), Function(i) i.cookie Is a AndAlso i.time = rings)
        ' Answering OK clears the pending count to 0.
        Member(Alarms, "OnMsgBox_done", DialogResult.OK)
        Assert.Equal(0, CInt(Member(a, "ReminderPending")))
        ' The alarm is switched off and its times are worked out again, so slot 2 cannot ring in
        ' later tests.
        a.Active = False
        Member(Alarms, "set_alarmtimes", nt.DateTime.GetLocalTime)
    End Sub

    ' ---------------------------------------------------------------- file manager

    <Fact>
    Public Sub FoldersAreBrowsedMadeRenamedAndDeleted()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\sub")
        File.WriteAllText(root & "\sub\a.txt", "a")
        ' Selecting the folder "sub" makes the next DoOpen step into it instead of offering it to
        ' an app.
        Browse(root, "sub")
        Member(FM, "DoOpen")
        Assert.Equal({"a.txt"}, Names())
        FL.SelectItem("a.txt")
        Member(FM, "DoOpen")     ' offered to the apps: the editor opens it
        ' The editor shows the full file path with backslashes turned into slashes.
        Assert.Equal((root & "\sub\a.txt").Replace("\", "/"), Ctl(Member(GetType(nt.Editor), "MyInstance"), "TB_Editor").Text)
        ' Stepping out returns to root and selects the folder just left.
        FL.step_out()
        Assert.Equal("sub", FL.SelectedItem.name)
        Member(FM, "DoNewFolder")
        ' DoNewFolder leaves its dialog in frmNewDir. OK creates the folder and selects it in the
        ' list.
        Dim nd As nt.NewDirectory = CType(Member(FM, "frmNewDir"), nt.NewDirectory)
        Ctl(nd, "TB_Name").Text = "new"
        Member(nd, "BT_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal("new", FL.SelectedItem.name)
        ' With True, EditProperties opens DirProperties for the selected folder. OK renames the
        ' folder on disk.
        Member(FM, "EditProperties", True)
        Dim dp As valdeRo.DirProperties = CType(Member(FM, "frmDProperties"), valdeRo.DirProperties)
        Ctl(dp, "TB_Name").Text = "renamed"
        Member(dp, "BT_OK_Click", Nothing, EventArgs.Empty)
        Assert.True(Directory.Exists(root & "\renamed"))
        FL.SelectItem("renamed")
        ' a.txt is made read-only, so deleting "sub" must also remove a read-only file inside it.
        File.SetAttributes(root & "\sub\a.txt", FileAttributes.ReadOnly)
        FL.SelectItem("sub")
        ' A real folder is deleted only after a question. Yes removes it together with its
        ' contents.
        Member(FM, "DoDelete")
        Assert.Contains("delete", Message)
        Answer(DialogResult.Yes)
        Assert.False(Directory.Exists(root & "\sub"))
    End Sub

    ''' <summary>Chords on the device's keys, as the stand-in takes them from standard input.</summary>
    Private Shared Sub Press(ParamArray chords() As String)
        For Each c As String In chords
            ' Input must accept each chord. Then 300 ms of pumping lets the key handling finish
            ' before the next chord.
            Assert.True(VarioLib.VarioUltraInputEx.Input(c))
            Dim t As Date = Date.Now.AddMilliseconds(300)
            Do While Date.Now < t
                Application.DoEvents() : Threading.Thread.Sleep(10)
            Loop
        Next
    End Sub

    <Fact>
    Public Sub TheFileListIsWalkedAndMarkedByKeys()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\a")
        File.WriteAllText(root & "\a\x.txt", "x") : File.WriteAllText(root & "\b.txt", "bb") : File.WriteAllText(root & "\c.txt", "")
        ' The form is hidden first, so Show(root) opens it again at root.
        FM.Hide()
        nt.Applications.FileManager.Show(root)
        Press("W3")                                       ' Tree_Next
        ' The braille line for the current item starts with "LI", the name and its size. b.txt
        ' holds two bytes, giving "2B".
        Assert.StartsWith("LI b.txt 2B ", Line)
        Dim shiftDown As New KeyEventArgs(Keys.Down Or Keys.Shift)   ' Tree_MarkNext, a PC key
        ' OnKeyDown is protected on Control, so it is called through reflection with the form as
        ' target.
        GetType(Control).GetMethod("OnKeyDown", Flags).Invoke(FM, {shiftDown})
        Assert.Equal("c.txt", FL.SelectedItem.name)
        ' Skip(1) leaves out the folder "a". Marked items show a leading "*", and both b.txt and
        ' c.txt are marked.
        Assert.Equal({"*b.txt", "*c.txt"}, CType(Ctl(FM, "FileList"), ListBox).Items.Cast(Of Object).Skip(1).Select(Function(i) i.ToString).ToArray)
        Press("W1", "W1", "W5")                           ' Tree_ActivateItem steps into a folder
        Assert.Equal({"x.txt"}, Names())
        Press("W2")                                       ' Tree_MoveToParent
        Assert.Equal("a", FL.SelectedItem.name)
        FM.Hide()
    End Sub

    <Fact>
    Public Sub MarkedFilesAreCopiedWithCopyOfNamesAndMetadata()
        Dim src As String = NewFolder(), dst As String = NewFolder()
        File.WriteAllText(src & "\a.txt", "a") : File.WriteAllText(src & "\b.txt", "b") : File.WriteAllText(src & "\c.txt", "c")
        ' Metadata with cursor 7 is stored for a.txt to check that it follows the copy.
        Dim md As New nt.Tools.FileMetaData.clsObjData(Path.Combine(src, "a.txt"))
        md.cursor = 7
        nt.Tools.FileMetaData.SetData(md)
        Browse(src, "a.txt")
        ' Everything is marked, then c.txt is unmarked, so only a.txt and b.txt are on the copy
        ' list.
        Member(FM, "DoMarkAll")
        FL.SelectItem("c.txt")
        Member(FM, "DoMark")             ' unmarks c.txt
        Member(FM, "DoCopy")
        Browse(dst)
        Member(FM, "DoPaste")
        Assert.Equal({"a.txt", "b.txt"}, Names())
        ' The copy's metadata is read by its new path and must still hold cursor 7.
        Assert.Equal(7, nt.Tools.FileMetaData.GetData(Path.Combine(dst, "a.txt")).cursor)
        Browse(src, "a.txt")
        Member(FM, "DoPaste")            ' into the same folder: copies
        Assert.Contains("copy", String.Join(",", Names()))
        ' Three originals plus two copies make five items.
        Assert.Equal(5, Names.Length)
    End Sub

    <Fact>
    Public Sub FilterSortingAndBookmarksAreKept()
        Dim root As String = NewFolder()
        File.WriteAllText(root & "\b.txt", "bb") : File.WriteAllText(root & "\a.doc", "a")
        Browse(root, "b.txt")
        ' The bookmark holds b.txt. JumpBookmark from the temp folder must come back and select
        ' it.
        FL.SetBookmark()
        Browse(Path.GetTempPath)
        FL.JumpBookmark()
        Assert.Equal("b.txt", FL.SelectedItem.name)
        Member(FM, "MI_FileFiler_Click", Nothing, EventArgs.Empty)
        Dim ff As valdeRo.FileFilter = CType(Member(FM, "frmFilter"), valdeRo.FileFilter)
        Ctl(ff, "TB_Pattern").Text = "*.txt"
        ' The pattern *.txt hides a.doc.
        Member(ff, "BT_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"b.txt"}, Names())
        Member(FM, "MI_Sorting_Click", Nothing, EventArgs.Empty)
        Dim so As valdeRo.Sorting = CType(Member(FM, "frmSorting"), valdeRo.Sorting)
        CType(Ctl(so, "CB_Descending"), CheckBox).Checked = True
        Member(so, "BT_OK_Click", Nothing, EventArgs.Empty)
        ' After the sorting dialog's OK, FileManager.xml must hold the filter pattern, so settings
        ' are written there.
        Dim xml As String = File.ReadAllText(nt.Strings.Pathes.User & "\FileManager.xml")
        Assert.Contains("*.txt", xml)
        ' The filter and the sort order are reset and saved, so later tests on the shared form see
        ' every file in ascending order.
        FL.FileFilter.FileSearchPattern = "*" : FL.FileSorting.Descending = False
        Member(FM, "SaveUserSettings")
        ' find: a file on the storage media
        Dim media As String = nt.Strings.Pathes.Flashdisk & "\valdero_find"
        Directory.CreateDirectory(media)
        ' The file name carries root's unique folder name, so the search can match only this file.
        File.WriteAllText(media & "\needle_" & Path.GetFileName(root) & ".txt", "")
        Member(FM, "MI_Find_Click", Nothing, EventArgs.Empty)
        Dim se As valdeRo.Search = CType(Member(FM, "frmSearch"), valdeRo.Search)
        Ctl(se, "TB_Search").Text = "needle_" & Path.GetFileName(root)
        ' BT_OK_Click is called twice; after the second call the found file must be the selected
        ' item.
        Member(se, "BT_OK_Click", Nothing, EventArgs.Empty)
        Member(se, "BT_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal("needle_" & Path.GetFileName(root) & ".txt", FL.SelectedItem.name)
        ' The folder on the storage media is removed again.
        Directory.Delete(media, True)
    End Sub

    <Fact>
    Public Sub AFolderIsZippedWithAPasswordAndUnzippedAgain()
        ' Zip callbacks need the UI context on this thread, so it is set before any zipping.
        OnUiContext()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\docs")
        File.WriteAllText(root & "\docs\a.txt", "secret")
        Browse(root, "docs")
        Member(FM, "MI_Zip_Click", Nothing, EventArgs.Empty)
        Dim zd As valdeRo.ZipDlg = CType(Member(FM, "frmZip"), valdeRo.ZipDlg)
        Ctl(zd, "TB_Password").Text = "pw"
        ' OK zips the selected folder into docs.zip beside it. WaitZip waits until the job is
        ' done.
        Member(zd, "BT_OK_Click", Nothing, EventArgs.Empty)
        WaitZip()
        Assert.True(File.Exists(root & "\docs.zip"))
        ' The folder is deleted, so the unzip must create it again from the archive.
        Directory.Delete(root & "\docs", True)
        Browse(root, "docs.zip")
        Member(FM, "MI_Unzip_Click", Nothing, EventArgs.Empty)
        ' The archive has a password, so the unzip must open the password dialog.
        Member(CType(Member(FM, "frmUnzip"), valdeRo.Unzip), "BT_OK_Click", Nothing, EventArgs.Empty)
        Dim pd As valdeRo.PasswordDlg = CType(Member(FM, "frmPassword"), valdeRo.PasswordDlg)
        Dim t As Date = Date.Now.AddSeconds(20)
        ' The dialog shows up asynchronously, so messages are pumped for up to 20 seconds while
        ' waiting.
        Do While Not pd.Visible AndAlso Date.Now < t
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop
        Assert.True(pd.Visible)
        Ctl(pd, "TB_Password").Text = "pw"
        Member(pd, "BT_OK_Click", Nothing, EventArgs.Empty)
        WaitZip()
        Assert.Equal("secret", File.ReadAllText(root & "\docs\a.txt"))
    End Sub

    <Fact>
    Public Sub UnzipAsksBeforeOverwritingAFile()
        OnUiContext()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\docs")
        File.WriteAllText(root & "\docs\a.txt", "zipped")
        Browse(root, "docs")
        Member(FM, "MI_Zip_Click", Nothing, EventArgs.Empty)
        ' This archive is made without a password, so the unzip goes straight to the overwrite
        ' question.
        Member(CType(Member(FM, "frmZip"), valdeRo.ZipDlg), "BT_OK_Click", Nothing, EventArgs.Empty)
        WaitZip()
        ' The file changes after zipping, so each unzip meets an existing file.
        File.WriteAllText(root & "\docs\a.txt", "changed")
        ' No must keep "changed"; the later Yes must restore "zipped".
        For Each ans As DialogResult In {DialogResult.No, DialogResult.Yes}
            Browse(root, "docs.zip")
            Member(FM, "MI_Unzip_Click", Nothing, EventArgs.Empty)
            Member(CType(Member(FM, "frmUnzip"), valdeRo.Unzip), "BT_OK_Click", Nothing, EventArgs.Empty)
            Dim t As Date = Date.Now.AddSeconds(20)
            ' Waits up to 20 seconds for a message that names a.txt. The assertion then checks
            ' that it asks about overwriting.
            Do Until Message.Contains("a.txt") OrElse Date.Now > t
                Application.DoEvents() : Threading.Thread.Sleep(50)
            Loop
            Assert.Contains("overwrite", Message)
            Answer(ans)
            WaitZip()
            Assert.Equal(If(ans = DialogResult.No, "changed", "zipped"), File.ReadAllText(root & "\docs\a.txt"))
        Next
    End Sub

    <Fact>
    Public Sub AnFtpFolderIsListedAndWorked()
        ' The server starts once per process, however many times this is called.
        FtpServer.Start()
        ' The random name is used both as the account name and as the remote folder's name.
        Dim local As String = NewFolder(), remote As String = "t" & Guid.NewGuid.ToString("N").Substring(0, 6)
        File.WriteAllText(local & "\up.txt", "up")
        ' Folder "pub" is the writable folder FtpServer sets up.
        Dim acc As New nt.Tools.FTP.clsAccount With {.Name = remote, .Host = FtpServer.Host, .Port = FtpServer.Port, .Folder = "pub"}
        nt.Tools.FTP.AddAccount(acc)
        ' Accounts appear as items in the list's root "\". Stepping into one enters its remote
        ' folder.
        Browse("\", remote)
        FL.step_in()
        Assert.True(FL.ParentFolder_IsVirtual)
        Member(FM, "DoNewFolder")
        Dim nd As nt.NewDirectory = CType(Member(FM, "frmNewDir"), nt.NewDirectory)
        Ctl(nd, "TB_Name").Text = remote
        Member(nd, "BT_OK_Click", Nothing, EventArgs.Empty)
        FL.SelectItem(remote)
        FL.step_in()
        Browse(local, "up.txt")
        Member(FM, "DoCopy")
        ' After browsing locally, the way back into the remote folder is walked again step by
        ' step.
        Browse("\", remote) : FL.step_in() : FL.SelectItem(remote) : FL.step_in()
        Member(FM, "DoPaste")            ' upload
        Assert.Equal({"up.txt"}, Names())
        FL.SelectItem("up.txt")
        Member(FM, "DoCopy")
        File.Delete(local & "\up.txt")
        Browse(local)
        Member(FM, "DoPaste")            ' download
        ' The download recreates up.txt, which was deleted locally before the paste.
        Assert.Equal("up", File.ReadAllText(local & "\up.txt"))
        Browse("\", remote) : FL.step_in() : FL.SelectItem(remote)
        Member(FM, "DoDelete")           ' virtual items go without a question
        Assert.DoesNotContain(remote, Names())
        ' The account is removed, so later lists at "\" do not show it.
        nt.Tools.FTP.RemoveAccount(acc)
    End Sub

    <Fact>
    Public Sub AnotherPartOpensTheFileManagerAtAPath()
        Dim root As String = NewFolder()
        File.WriteAllText(root & "\x.txt", "")
        ' Show with a path, as another part of the program would call it, must make the form
        ' visible and list that folder.
        nt.Applications.FileManager.Show(root)
        Assert.True(FM.Visible)
        Assert.Equal({"x.txt"}, Names())
        FM.Hide()
    End Sub

    ' ---------------------------------------------------------------- file manager: paste, bookmark toggle, focus after a dialog

    <Fact>
    Public Sub APasteAsksOnceForEachExistingItemAndStaysInItsFolder()
        Dim src As String = NewFolder(), dst As String = NewFolder()
        ' dst already holds "inner" and a.txt, so the paste asks exactly twice.
        Directory.CreateDirectory(src & "\inner") : Directory.CreateDirectory(dst & "\inner")
        File.WriteAllText(src & "\inner\i.txt", "i") : File.WriteAllText(src & "\a.txt", "new") : File.WriteAllText(src & "\b.txt", "b") : File.WriteAllText(dst & "\a.txt", "old")
        Browse(src, "a.txt")
        Member(FM, "DoMarkAll") : Member(FM, "DoCopy")
        FM.Hide()
        nt.Applications.FileManager.Show(dst)
        Press("B912368")                                  ' Edit > paste (v+B9B8)
        ' The questions come in list order, "inner" first. Each Yes overwrites that item.
        For Each name As String In {"inner", "a.txt"}
            Assert.Contains(name, Message)
            Answer(DialogResult.Yes)
        Next
        ' No third question comes, since b.txt is new in dst.
        Assert.Equal("", Message)
        Assert.Equal("i", File.ReadAllText(dst & "\inner\i.txt"))
        Assert.Equal("new", File.ReadAllText(dst & "\a.txt"))
        ' After the paste the list must still show dst, with all three items.
        Assert.Equal({"inner", "a.txt", "b.txt"}, Names())
        Dim root As String = NewFolder()
        ' d is copied into d2, whose name starts like d's. The paste must still create d inside
        ' d2.
        Directory.CreateDirectory(root & "\d") : Directory.CreateDirectory(root & "\d2")   ' d2's name begins with d's
        Browse(root, "d") : Member(FM, "DoCopy")
        Browse(root & "\d2") : Member(FM, "DoPaste")
        Assert.Equal({"d"}, Names())
        FM.Hide()
    End Sub

    <Fact>
    Public Sub ToggleBookmarkGoesToTheBookmarkAndBack()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\deep\er")
        File.WriteAllText(root & "\deep\er\needle7.txt", "") : File.WriteAllText(root & "\a.doc", "")
        Browse(root & "\deep\er", "needle7.txt")
        Member(FM, "MI_SetBookmark_Click", Nothing, EventArgs.Empty)
        Browse(root, "a.doc")
        ' Each toggle swaps between the bookmark and the place it left: needle7.txt, then a.doc,
        ' then needle7.txt again.
        For Each name As String In {"needle7.txt", "a.doc", "needle7.txt"}
            Member(FM, "MI_ToggleBookmark_Click", Nothing, EventArgs.Empty)
            Assert.Equal(name, FL.SelectedItem.name)
        Next
    End Sub

    <Fact>
    Public Sub AfterADialogTheListHasTheFocusAndTheMenuFollowsIt()
        Dim root As String = NewFolder()
        Directory.CreateDirectory(root & "\docs")
        ' An empty file named docs.zip comes after the folder "docs". Once the folder is deleted,
        ' the selection lands on it, and the unzip menu item must then be enabled.
        File.WriteAllText(root & "\docs.zip", "")
        FM.Hide()
        nt.Applications.FileManager.Show(root)
        Press("B91458")                                   ' File > delete (d+B9B8), on docs
        Answer(DialogResult.Yes)
        ' Pumping once more lets the focus return to the list after the message box closes.
        Application.DoEvents()
        Assert.True(Ctl(FM, "FileList").Focused)
        Assert.True(CType(Member(FM, "MI_Unzip"), MenuItem).Enabled)
        FM.Hide()
    End Sub

End Class

''' <summary>
''' The FTP server of the tests: Debian's vsftpd on this machine, anonymous, with a writable folder pub.
''' </summary>
Public Class FtpServer
    ''' <summary>
    ''' The host comes from VALDERO_FTP_HOST and defaults to localhost.
    ''' </summary>
    Public Shared ReadOnly Host As String = If(Environment.GetEnvironmentVariable("VALDERO_FTP_HOST"), "localhost")
    ''' <summary>
    ''' The port is written into the config as listen_port, and the test account uses it.
    ''' </summary>
    Public Const Port As Integer = 2121
    ''' <summary>
    ''' Once set, Start returns at once, so the daemon is launched only once per process.
    ''' </summary>
    Private Shared Started As Boolean = False

    Public Shared Sub Start()
        If Started Then Exit Sub
        Dim root As String = Path.Combine(Path.GetTempPath, "valdero_ftp")
        ' pub is owned by the ftp user and stays writable for anonymous uploads. Its parent, root,
        ' is set to 555, so the anonymous root itself cannot be written.
        Directory.CreateDirectory(root & "/pub")
        ' The secure_chroot_dir named in the config must exist before vsftpd starts.
        Directory.CreateDirectory("/var/run/vsftpd/empty")
        Process.Start("chown", "ftp " & root & "/pub").WaitForExit()
        Process.Start("chmod", "555 " & root).WaitForExit()
        Dim conf As String = root & ".conf"
        ' The config allows anonymous access only, with no password. It permits uploads, folder
        ' creation, and renaming and deleting for anonymous users, with passive ports 30000 to
        ' 30100. With background=YES the process forks and exits, so WaitForExit returns.
        File.WriteAllLines(conf, {"listen=YES", "listen_port=" & Port, "anonymous_enable=YES", "local_enable=NO", "write_enable=YES",
            "anon_upload_enable=YES", "anon_mkdir_write_enable=YES", "anon_other_write_enable=YES", "anon_world_readable_only=NO",
            "anon_root=" & root, "no_anon_password=YES", "pasv_enable=YES", "pasv_min_port=30000", "pasv_max_port=30100",
            "secure_chroot_dir=/var/run/vsftpd/empty", "background=YES", "seccomp_sandbox=NO", "anon_umask=022"})
        Process.Start("/usr/sbin/vsftpd", conf).WaitForExit()
        ' A half-second pause gives the daemon time to start listening before the first
        ' connection.
        Threading.Thread.Sleep(500)
        Started = True
    End Sub
End Class
