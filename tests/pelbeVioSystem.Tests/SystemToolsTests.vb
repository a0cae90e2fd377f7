''' <summary>
''' The three tools of the System menu, run through the forms that pelbeVioSystem.Loader.load creates.
''' The device paths (\Flashdisk, \Temp, the root) are those of the program (MONO_IOMAP maps them).
''' </summary>
Public Class SystemToolsTests

    ''' <summary>
    ''' Runs once, before the first test of the class. The order matters: the braille tables are
    ''' copied into the scratch folder, then NT_DEVICE_DIR is set, then Config and Braille are
    ''' initialised, and only then does Loader.load build the forms and the System menu that every
    ''' test reaches.
    ''' </summary>
    Shared Sub New()
        ' The program's folder (Pathes.Local, which an update replaces) is a scratch folder here,
        ' holding the braille tables the busy messages need.
        Dim local As String = Path.Combine(Path.GetTempPath(), "pelbeVioSystem.Tests", "VarioUltra")
        Directory.CreateDirectory(Path.Combine(local, "Braille"))
        ' The tables are taken from a Braille folder beside the test binaries. Copying with
        ' overwrite lets a second run reuse the same scratch folder.
        For Each f As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Braille"))
            File.Copy(f, Path.Combine(local, "Braille", Path.GetFileName(f)), True)
        Next
        ' Set before Config and Braille are initialised, so that their init reads this folder.
        Environment.SetEnvironmentVariable("NT_DEVICE_DIR", local)
        ' init is looked up with the shared Flags and an empty parameter list, so a non-public or
        ' static parameterless init is found too. Config is initialised before Braille.
        For Each typeName As String In New String() {"nt.Config", "nt.Braille"}
            GetType(nt.AppManager).Assembly.GetType(typeName).GetMethod("init", Flags, Nothing, Type.EmptyTypes, Nothing).Invoke(Nothing, Nothing)
        Next
        pelbeVioSystem.Loader.load()
    End Sub

    ''' <summary>
    ''' Covers public and non-public members, both instance and static, so Member can reach private
    ''' form fields and static class state alike.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>Reads a field or property, or calls a method, of an object or (given a Type) of a class.</summary>
    Private Shared Function Member(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' Given a Type, static members of that class are read with a Nothing target. As a result,
        ' members of the Type object itself can never be reached this way.
        Dim t As Type = If(TypeOf obj Is Type, CType(obj, Type), obj.GetType())
        Dim target As Object = If(TypeOf obj Is Type, Nothing, obj)
        ' Lookup order is property, then field, then method, and args reach only a method. For
        ' example, Member(upd, "TB_Status") returns a field's value when no property of that name
        ' exists.
        Dim p As PropertyInfo = t.GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        Dim f As FieldInfo = t.GetField(name, Flags)
        If f IsNot Nothing Then Return f.GetValue(target)
        Return t.GetMethod(name, Flags).Invoke(target, args)
    End Function

    ''' <summary>Clicks an item of the System submenu that the part added to the main menu.</summary>
    Private Shared Sub MenuClick(ByVal text As String)
        ' Each entry is expected to hold its menu item in a member called "mi". The first one
        ' whose text is "System" is the submenu; First throws if it is absent.
        Dim entries As IEnumerable = CType(Member(GetType(nt.AppManager), "MenuEntries"), IEnumerable)
        Dim system As MenuItem = entries.Cast(Of Object).Select(Function(e) CType(Member(e, "mi"), MenuItem)).First(Function(mi) mi.Text = "System")
        system.MenuItems.Cast(Of MenuItem).First(Function(mi) mi.Text = text).PerformClick()
    End Sub

    ''' <summary>A click on a check box, as the user gives it.</summary>
    Private Shared Sub Click(ByVal c As Control)
        ' A CheckBox has no PerformClick, so its protected OnClick is invoked instead. This runs
        ' the box's own click handling, which toggles it and raises Click.
        GetType(Control).GetMethod("OnClick", Flags).Invoke(c, New Object() {EventArgs.Empty})
    End Sub

    Private Shared Function Text(ByVal name As String) As String
        ' Reads a named text from the static str of clsUpdate, so assertions compare against the
        ' form's own status strings rather than literals.
        Return CStr(Member(Member(GetType(clsUpdate), "str"), name))
    End Function

    Private Shared Sub MakeUpdateZip(ByVal zip As String, ByVal crc As String)
        ' The folder is created first, so a zip can be written onto a Flashdisk or Stick folder
        ' that does not exist yet. This matters to the stick test's cleanup.
        Directory.CreateDirectory(Path.GetDirectoryName(zip))
        If File.Exists(zip) Then File.Delete(zip)
        Using z As ZipArchive = ZipFile.Open(zip, ZipArchiveMode.Create)
            ' An entry with one element becomes an empty folder entry; a second element is written
            ' as its content. The crc32 line names new.txt with its path and the crc the caller
            ' expects.
            For Each entry As String() In New String()() {
                    New String() {"Update/"}, New String() {"Update/APPS_UPGRADE/"}, New String() {"Update/APPS_UPGRADE/VarioUltra/"},
                    New String() {"Update/description.xml", "<description><name>Test update</name><text>new files</text></description>"},
                    New String() {"Update/crc32", "APPS_UPGRADE\VarioUltra\new.txt " & crc},
                    New String() {"Update/APPS_UPGRADE/VarioUltra/new.txt", "123456789"}}
                Dim e As ZipArchiveEntry = z.CreateEntry(entry(0))
                If entry.Length > 1 Then
                    Using w As New StreamWriter(e.Open())
                        w.Write(entry(1))
                    End Using
                End If
            Next
        End Using
    End Sub

    ''' <summary>Lists the zip in the update form, opens it and runs the preparation; returns the update form.</summary>
    Private Shared Function OpenAndPrepare(ByVal zip As String) As clsUpdate
        Dim su As Object = Member(GetType(SystemTools), "TheUpdate")
        MenuClick("Update software")
        Dim lb As ListBox = CType(Member(su, "LB_UpdateFiles"), ListBox)
        ' The list shows each zip with "st " for the stick and "fd " otherwise, followed by the
        ' name without its first 13 characters. For example, vario_update_test_good.zip becomes
        ' "fd test_good".
        Dim prefix As String = If(zip.StartsWith(nt.Strings.Pathes.Stick), "st ", "fd ")
        lb.SelectedIndex = lb.Items.Cast(Of Object).ToList.FindIndex(Function(i) i.ToString = prefix & Path.GetFileNameWithoutExtension(zip).Substring(13))
        Assert.True(lb.SelectedIndex >= 0)
        CType(Member(su, "BT_Open"), Button).PerformClick()
        ' After BT_Open, the update form is read from SystemUpdate's static frmUpdate, not from
        ' the selector form.
        Dim upd As clsUpdate = CType(Member(GetType(SystemUpdate), "frmUpdate"), clsUpdate)
        Assert.Contains("Test update", CType(Member(upd, "TB_Description"), TextBox).Text)
        CType(Member(upd, "BT_Prepare"), Button).PerformClick()
        Return upd
    End Function

    <Fact>
    Public Sub UpdateZipIsFoundCheckedAndInstalledKeepingTheOldFolder()
        Dim zip As String = nt.Strings.Pathes.Flashdisk & "\vario_update_test_good.zip"
        Dim local As String = nt.Strings.Pathes.Local
        ' CBF43926 is the crc the update computes for the content "123456789", as the wrong-crc
        ' test's log line shows. Passing it here makes the check succeed.
        MakeUpdateZip(zip, "CBF43926")
        Try
            Dim upd As clsUpdate = OpenAndPrepare(zip)
            Assert.Equal(Text("status_readyForInstall"), CType(Member(upd, "TB_Status"), TextBox).Text)
            CType(Member(upd, "BT_UpdateNow"), Button).PerformClick()

            ' After installing, the zip's VarioUltra folder has become the program folder, so
            ' new.txt sits directly in Local.
            Assert.Equal("123456789", File.ReadAllText(local & "\new.txt"))
            ' The old program folder is kept exactly once, as a sibling named Local's folder name
            ' followed by "_" … "_old".
            Assert.Single(Directory.GetDirectories(Path.GetDirectoryName(Path.GetFullPath(local)), Path.GetFileName(local) & "_*_old"))
            Assert.Equal("RestartOS", myTools.LastRequest)
            ' The user folder was carried over (retain settings is ticked by default), log included.
            Assert.Contains("crc ok (CBF43926)", File.ReadAllText(nt.Strings.Pathes.User & "\Updatelog.txt"))
        Finally
            File.Delete(zip)
            ' Puts the set-aside folder back, so later tests again find the scratch program folder
            ' with its braille tables.
            RestoreProgramFolder()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateZipOnAStickIsListedBesideTheFlashdiskOneAndPrepared()
        Dim fd As String = nt.Strings.Pathes.Flashdisk & "\vario_update_test_fd.zip"
        Dim st As String = nt.Strings.Pathes.Stick & "\vario_update_test_st.zip"
        ' Read before MakeUpdateZip creates the Stick folder, so the Finally only removes a folder
        ' this test made. Delete is not recursive, so it works only once both zips are gone.
        Dim madeStick As Boolean = Not Directory.Exists(nt.Strings.Pathes.Stick)
        MakeUpdateZip(fd, "CBF43926")
        MakeUpdateZip(st, "CBF43926")
        Try
            Dim upd As clsUpdate = OpenAndPrepare(st)
            Dim lb As ListBox = CType(Member(Member(GetType(SystemTools), "TheUpdate"), "LB_UpdateFiles"), ListBox)
            Assert.Contains("fd test_fd", lb.Items.Cast(Of Object).Select(Function(i) i.ToString))
            Assert.Equal(Text("status_readyForInstall"), CType(Member(upd, "TB_Status"), TextBox).Text)
        Finally
            File.Delete(fd)
            File.Delete(st)
            If madeStick Then Directory.Delete(nt.Strings.Pathes.Stick)
        End Try
    End Sub

    <Fact>
    Public Sub PendingUpdateIsInstalledWhenLoadingFinishes()
        ' A folder already unpacked under EmbeddedUpdate stands for an update left pending. Its
        ' VarioUltra content should become the program folder.
        Dim embedded As String = nt.Strings.Pathes.Local & "\EmbeddedUpdate\APPS_UPGRADE\VarioUltra"
        Directory.CreateDirectory(embedded)
        File.WriteAllText(embedded & "\new.txt", "pending")
        Try
            ' Raising the load-finished event is what triggers installing the pending update.
            nt.AppManager.RaiseEvent_OnLoadFinished()
            Assert.Equal("pending", File.ReadAllText(nt.Strings.Pathes.Local & "\new.txt"))
            ' After the install, no UpdateOnStart folder may be left under \Temp\UPDATE.
            Assert.False(Directory.Exists("\Temp\UPDATE\UpdateOnStart"))
        Finally
            RestoreProgramFolder()
        End Try
    End Sub

    <Fact>
    Public Sub FactoryResetRestartsTheProgramInPlaceWithTheDefaults()
        ' The program as the README starts it, from the test's folder; its menu items show without
        ' the "MI" prefix by a user setting, which the reset removes.
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' The child program runs with NT_DEVICE_DIR set to the test folder, so its User folder and
        ' settings live there, not in the scratch folder.
        Directory.CreateDirectory(Path.Combine(dir, "User"))
        File.WriteAllText(Path.Combine(dir, "User", "controls.xml"), "<configuration><MenuItem><Braille>_LABEL_</Braille></MenuItem></configuration>")
        Dim psi As New Diagnostics.ProcessStartInfo("mono", "Notetaker.exe") With {.WorkingDirectory = dir, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8}
        psi.EnvironmentVariables("NT_DEVICE_DIR") = dir
        ' The table is read as UTF-16 and indexed by braille cell. For example, U+2801 reads
        ' table(1).
        Dim table As String = File.ReadAllText(Path.Combine(dir, "Braille", "europa.b2u"), System.Text.Encoding.Unicode)
        ' Lines arrive on the output-reading thread and are taken by the key routine on the test
        ' thread.
        Dim lines As New Concurrent.BlockingCollection(Of String)
        Dim program As Diagnostics.Process = Diagnostics.Process.Start(psi)
        Try
            AddHandler program.OutputDataReceived, Sub(s, e)
                                                       ' Only lines starting with "braille: " are kept. The
                                                       ' 9-character prefix is cut off, and each cell is
                                                       ' turned into its table character by subtracting
                                                       ' &H2800, the start of the Unicode braille block.
                                                       If e.Data IsNot Nothing AndAlso e.Data.StartsWith("braille: ") Then lines.Add(New String(e.Data.Substring(9).Select(Function(c) table(AscW(c) - &H2800)).ToArray()))
                                                   End Sub
            ' Reading starts after the handler is attached, so no braille line is missed.
            program.BeginOutputReadLine()
            ' Sends the chord (Nothing: none) and reads the braille line until it shows the text; with
            ' times > 1 the chord is sent again after each line that does not.
            Dim key = Sub(chord As String, shown As String, times As Integer)
                          ' One 30-second deadline covers every repeat of this call. Each wait for
                          ' a line may also take up to 30000 ms.
                          Dim line As String = "", until As Date = Date.Now.AddSeconds(30)
                          For i As Integer = 1 To times
                              If chord IsNot Nothing Then program.StandardInput.WriteLine(chord)
                              ' With times = 1, this loop discards lines until one starts with the
                              ' expected text. With times > 1, it takes one line per chord and
                              ' then sends the chord again.
                              Do
                                  Assert.True(Date.Now < until AndAlso lines.TryTake(line, 30000), "not shown after " & chord & ": " & shown)
                              Loop Until line.StartsWith(shown) OrElse times > 1
                              ' Returns as soon as a line matches; the loop ends once the chord
                              ' has been sent times times.
                              If line.StartsWith(shown) Then Return
                          Next
                          ' Reached only when all repeats are used up; it fails, showing the last
                          ' line read.
                          Assert.StartsWith(shown, line)
                      End Sub
            ' No chord is sent here: the check is only that the program started and shows "Editor"
            ' without the MI prefix, because of the controls.xml setting.
            key(Nothing, "Editor", 1)
            ' W3 is sent up to 12 times until the System entry is shown.
            key("W3", "System", 12)
            key("W5", "Update software", 1)
            ' Up to 4 W3 chords lead from Update software to Reset to defaults.
            key("W3", "Reset to defaults", 4)
            key("W5", "CHK( ) reset user-settings", 1)
            ' After W4 the line must show the user-settings box ticked ("CHK(c)" in place of "CHK(
            ' )").
            key("W4", "CHK(c) reset user-settings", 1)
            key("W3", "CB reset and restart", 6)
            ' After the reset, "MI Editor" shows, because the user setting that hid the prefix was
            ' removed.
            key("W5", "MI Editor", 1)
            key("W3", "MI", 1)
            ' One program runs: the one started, afresh, with no second one beside it.
            Assert.False(program.HasExited)
            ' No process in /proc has the started program as its parent, so the restart did not
            ' spawn a second program.
            Assert.DoesNotContain(program.Id.ToString, Directory.GetDirectories("/proc").Select(Function(p) ParentOf(p)))
        Finally
            program.Kill()
        End Try
    End Sub

    ''' <summary>The parent's id of a process (/proc/<id>), "" for other folders and processes gone.</summary>
    Private Shared Function ParentOf(ByVal proc As String) As String
        Try
            ' The text is split after the last ")" so that a process name containing spaces or ")"
            ' is skipped. For example, "12 (mono) S 7 …" leaves " S 7 …", whose third
            ' space-separated part is "7".
            Return File.ReadAllText(proc & "/stat").Split(")"c).Last().Split(" "c)(2)
        Catch ex As Exception
            ' Folders such as /proc/self that lack a readable stat, and processes that exit
            ' meanwhile, yield "".
            Return ""
        End Try
    End Function

    ''' <summary>Puts the program folder that an update set aside back in place.</summary>
    Private Shared Sub RestoreProgramFolder()
        Dim local As String = nt.Strings.Pathes.Local
        ' With no "_old" sibling, nothing changes. Each backup found replaces the current program
        ' folder.
        For Each backup As String In Directory.GetDirectories(Path.GetDirectoryName(Path.GetFullPath(local)), Path.GetFileName(local) & "_*_old")
            If Directory.Exists(local) Then Directory.Delete(local, True)
            Directory.Move(backup, local)
        Next
    End Sub

    <Fact>
    Public Sub UpdateWithWrongCrcIsRefused()
        Dim zip As String = nt.Strings.Pathes.Flashdisk & "\vario_update_test_bad.zip"
        MakeUpdateZip(zip, "DEADBEEF")
        Try
            Dim upd As clsUpdate = OpenAndPrepare(zip)
            Assert.Equal(Text("status_preparationFailed"), CType(Member(upd, "TB_Status"), TextBox).Text)
            Assert.False(CType(Member(upd, "BT_UpdateNow"), Button).Enabled)
            Assert.Contains("crc-error: calculated=CBF43926, expected=DEADBEEF", File.ReadAllText(nt.Strings.Pathes.User & "\Updatelog.txt"))
        Finally
            File.Delete(zip)
        End Try
    End Sub

    <Fact>
    Public Sub CleanupListsOldBackupsAndTempAndRemovesTheTickedOnes()
        ' The root file ends in .old, so it counts as an OS backup. Its 3000 characters give the
        ' info box a size to show in kB.
        File.WriteAllText("\nk_test.old", New String("x"c, 3000))
        Directory.CreateDirectory("\Temp\cleanuptest")
        Try
            Dim cl As Object = Member(GetType(SystemTools), "TheCleanup")
            MenuClick("Cleanup memory")
            Assert.Contains("kB", CType(Member(cl, "TB_Info"), TextBox).Text)
            Assert.True(CType(Member(cl, "CB_Temp"), CheckBox).Enabled)
            ' Temp is left alone here: other parts' tests may be using it at the same time.
            Assert.True(CType(Member(cl, "CB_OsBackups"), CheckBox).Enabled)
            ' Only the OS-backups box is ticked, so the cleanup removes that group alone.
            Click(CType(Member(cl, "CB_OsBackups"), CheckBox))
            CType(Member(cl, "BT_CleanupNow"), Button).PerformClick()

            Assert.False(File.Exists("\nk_test.old"))
            ' Temp was not ticked, so the folder created there must survive.
            Assert.True(Directory.Exists("\Temp\cleanuptest"))
        Finally
            File.Delete("\nk_test.old")
            Directory.Delete("\Temp\cleanuptest")
        End Try
    End Sub

    <Fact>
    Public Sub CleanupRemovesTheProgramFolderThatAnUpdateSetAside()
        Dim zip As String = nt.Strings.Pathes.Flashdisk & "\vario_update_test_backup.zip"
        MakeUpdateZip(zip, "CBF43926")
        Try
            CType(Member(OpenAndPrepare(zip), "BT_UpdateNow"), Button).PerformClick()
            ' The update just installed leaves a "_old" folder, so the software-backups box is
            ' enabled and is ticked here.
            Dim backups As CheckBox = CleanupTicking("CB_SoftwareBackups")
            Dim local As String = Path.GetFullPath(nt.Strings.Pathes.Local)
            Assert.Empty(Directory.GetDirectories(Path.GetDirectoryName(local), Path.GetFileName(local) & "_*_old"))
            MenuClick("Cleanup memory")
            ' Reopening the form re-scans; with no backup left, the box is disabled.
            Assert.False(backups.Enabled)
        Finally
            File.Delete(zip)
            RestoreProgramFolder()
        End Try
    End Sub

    <Fact>
    Public Sub CleanupRemovesTheMetadataOfADeletedFileAfterARestart()
        Dim f As String = Path.Combine(Path.GetTempPath(), "pelbeVioSystem.Tests", "gone.txt")
        File.WriteAllText(f, "abc")
        ' Stores a cursor position for a file that still exists, so there is an entry to remove
        ' later.
        nt.Tools.FileMetaData.SetData(New nt.Tools.FileMetaData.clsObjData(f) With {.cursor = 2})
        ' The entry reaches FileMetaData.xml only when its timer runs.
        Pump()
        File.Delete(f)
        ' Reloading from the user file makes the entry for the deleted file unavailable, which
        ' enables the metadata box.
        Restart()
        CleanupTicking("CB_MetadataUnavailable")
        Pump()
        Restart()
        ' After the second write and reload, the entry is gone from the file itself, not just from
        ' memory.
        Assert.Null(nt.Tools.FileMetaData.GetData(f))
    End Sub

    ''' <summary>Opens Cleanup memory, ticks the box (which must be enabled) and cleans up; returns the box.</summary>
    Private Shared Function CleanupTicking(ByVal box As String) As CheckBox
        Dim cl As Object = Member(GetType(SystemTools), "TheCleanup")
        ' The box is taken before the menu click, and the same object is returned. A caller can
        ' therefore check it after a later reopen, as the backup test does.
        Dim cb As CheckBox = CType(Member(cl, box), CheckBox)
        MenuClick("Cleanup memory")
        Assert.True(cb.Enabled)
        Click(cb)
        CType(Member(cl, "BT_CleanupNow"), Button).PerformClick()
        Return cb
    End Function

    ''' <summary>Lets the timers run: FileMetaData.xml is written on one.</summary>
    Private Shared Sub Pump()
        ' About 20 rounds of message processing with 10 ms pauses, at least 200 ms in all, so that
        ' pending timer ticks run.
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>A restart as FileMetaData sees it: its entries are read from the user file again.</summary>
    Private Shared Sub Restart()
        Dim store As Type = GetType(nt.Tools.FileMetaData)
        ' Clears the in-memory entries; the next access reads them from the user file.
        CType(Member(store, "Data"), Collections.IList).Clear()
        ' Resets the first static field whose name contains "isInitialized", whatever its exact
        ' name.
        store.GetFields(Flags).First(Function(x) x.Name.Contains("isInitialized")).SetValue(Nothing, False)
    End Sub

    <Fact>
    Public Sub FactoryResetDeletesTheChosenGroupAndRestarts()
        Dim user As String = nt.Strings.Pathes.User
        Directory.CreateDirectory(user)
        File.WriteAllText(user & "\bt.xml", "<bt/>")
        File.WriteAllText(user & "\resettest.xml", "<settings/>")
        Try
            Dim fr As Object = Member(GetType(SystemTools), "TheReset")
            MenuClick("Reset to defaults")
            Assert.True(CType(Member(fr, "CB_BTPairings"), CheckBox).Enabled)
            ' Only the Bluetooth-pairings group is ticked, so only bt.xml should go.
            Click(CType(Member(fr, "CB_BTPairings"), CheckBox))
            CType(Member(fr, "BT_ResetNow"), Button).PerformClick()

            Assert.False(File.Exists(user & "\bt.xml"))
            ' resettest.xml is outside the ticked group, so it must survive, and the reset then
            ' asks for a program restart.
            Assert.True(File.Exists(user & "\resettest.xml"))
            Assert.Equal("RestartNT", myTools.LastRequest)
        Finally
            File.Delete(user & "\resettest.xml")
        End Try
    End Sub

End Class
