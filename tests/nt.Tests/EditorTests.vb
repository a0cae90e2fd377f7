Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' What the editor does, driven through its menu items, dialogs and the keys of its text.
''' </summary>
Public Class EditorTests
    ''' <summary>
    ''' A single editor serves every test, made in the shared constructor, and its loaded documents
    ''' carry over, so most tests open a file of their own before acting.
    ''' </summary>
    Private Shared ReadOnly ed As nt.Editor
    ''' <summary>
    ''' Emptied and made again at class start, so files from earlier runs cannot affect the checks.
    ''' </summary>
    Private Shared ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "EditorTests")

    Shared Sub New()
        nt.Config.init()
        If nt.Braille.BrlDev_intern Is Nothing Then nt.Braille.init() ' one braille line for the whole run, as in the program
        nt.BrailleCoding.BrailleServices.init()
        nt.Keyboard.settings = New nt.Keyboard.KeyboardSettings
        nt.Keyboard.Commands = New nt.Keyboard.clsCommands
        If nt.Globals.ProntoMenu Is Nothing Then nt.Globals.ProntoMenu = New nt.ProntoMainMenu
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        nt.EditorSettings.Translator = "UEB grade 2"
        ' MyInstance is set so that code reaching the editor through it finds this instance.
        ed = New nt.Editor
        nt.Editor.MyInstance = ed
        ' The editor's first load (shown from the main menu in the program): translators and the default document.
        GetType(nt.Editor).GetMethod("initialize", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ed, Nothing)
        ' After the editor has read its saved settings, which other tests of the run may have written.
        nt.EditorSettings.FilePath_SuspendBackup = Path.Combine(dir, "backup") & "/"
    End Sub

    Private Shared Function TB() As nt.clsRichEdit_SR
        ' TB is a non-public property read by reflection on each call, so it follows whichever
        ' document is in front after an Open or a close.
        Return DirectCast(GetType(nt.Editor).GetProperty("TB", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ed, Nothing), nt.clsRichEdit_SR)
    End Function

    Private Shared Function Text() As String
        ' Reads the whole text; line breaks come back as a single vbCr, as the expected strings of
        ' the tests show.
        Return TB.RichTextBox.GetText(0, TB.length)
    End Function

    Private Shared Function Dlg(Of T As Form)() As T
        ' Takes the first visible open form of type T; First throws when there is none, so a
        ' dialog that failed to appear fails the test right there.
        Return Application.OpenForms.OfType(Of T)().First(Function(f) f.Visible)
    End Function

    Private Shared Sub Answer(ByVal yes As Boolean)
        Dim m As nt.StandardDialogs.MsgBox = Dlg(Of nt.StandardDialogs.MsgBox)()
        If yes Then m.BtYes.PerformClick() Else m.BtNO.PerformClick()
    End Sub

    ''' <summary>
    ''' Opens a file the way the program hands files to applications: the offer must be consumed,
    ''' and the file must end up in front.
    ''' </summary>
    Private Shared Sub Open(ByVal file As String)
        Dim consumed As Boolean = False
        nt.AppManager.OfferFile(file, Nothing, consumed)
        Assert.True(consumed)
        Assert.Equal(file, Front)
    End Sub

    ''' <summary>The front file's name with the device's backslashes as the host's slashes.</summary>
    Private Shared Function Front() As String
        Return ed.TB_Editor.Text.Replace("\", "/")
    End Function

    ''' <summary>
    ''' Sends each character through putKey with no device keys and Keys.None, as typed input at the
    ''' cursor.
    ''' </summary>
    Private Shared Sub Type(ByVal s As String)
        For Each c As Char In s
            TB.putKey(New nt.Keyboard.clsDeviceKeys, Keys.None, c)
        Next
    End Sub

    ''' <summary>
    ''' Sends a combination of the device's keys with no character, as pressed together on the
    ''' braille keyboard.
    ''' </summary>
    Private Shared Sub Chord(ByVal keys As nt.NT_keys)
        Dim ie As New nt.Keyboard.clsDeviceKeys
        ie.device_keys = keys
        TB.putKey(ie, Windows.Forms.Keys.None, Nothing)
    End Sub

    ''' <summary>
    ''' Sends one Windows key, with any modifiers ORed in.
    ''' </summary>
    Private Shared Sub Key(ByVal k As Keys)
        TB.putKey(New nt.Keyboard.clsDeviceKeys, k, Nothing)
    End Sub

    <Fact>
    Public Sub FileNewCreatesAnEmptyUtf16FileAndOpensIt()
        ed.MI_FileNew.PerformClick()
        Dim d As nt.FileSaveOrNew = Dlg(Of nt.FileSaveOrNew)()
        d.TB_Path.Text = dir
        d.TB_Name.Text = "new"
        ' Index 2 picks Unicode text, so the new file must hold only the byte order mark FF FE of
        ' UTF-16 little-endian, and it must open in front.
        d.LB_Type.SelectedIndex = 2 ' Unicode text
        d.BT_OK.PerformClick()
        Dim f As String = Path.Combine(dir, "new.txt")
        Assert.Equal(New Byte() {&HFF, &HFE}, File.ReadAllBytes(f))
        Assert.Equal(f, Front)
    End Sub

    <Fact>
    Public Sub TypedTextIsSavedAsRtfAndReadBack()
        Dim f As String = Path.Combine(dir, "a.rtf")
        ' A minimal RTF with two paragraphs; the editor must show \par as a vbCr.
        File.WriteAllText(f, "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Hello\par World}")
        Open(f)
        Assert.Equal("Hello" & vbCr & "World", Text)
        ' Ctrl+End puts the cursor at the end, so "!" follows "World".
        Key(Keys.Control Or Keys.End)
        Type("!")
        ed.MI_FileSave.PerformClick()
        Dim params As String = ""
        ' A separate RichEdit reads the saved file as RTF, which shows that the save wrote RTF;
        ' original_state True shows that the document counts as unchanged after saving.
        Dim r As New nt.RichEdit(Nothing, 0, 0, 10, 10)
        r.Read_File(f, New nt.clsEditorFileType(nt.enEditorFileType.RTF), False, params)
        Assert.Equal("Hello" & vbCr & "World!", r.GetText(0, r.TextLength))
        Assert.True(TB.original_state)
    End Sub

    <Fact>
    Public Sub BigEndianTextKeepsItsEncodingOnSave()
        Dim f As String = Path.Combine(dir, "be.txt")
        ' UTF-16 big-endian with its byte order mark; Down moves the cursor to the start of the
        ' second line, so "x" goes before "cd".
        File.WriteAllText(f, "ab" & vbCrLf & "cd", System.Text.Encoding.BigEndianUnicode)
        Open(f)
        Key(Keys.Down)
        Type("x")
        ed.MI_FileSave.PerformClick()
        ' The first four bytes must be the big-endian mark FE FF and then "a" with its high byte
        ' first.
        Assert.Equal(New Byte() {&HFE, &HFF, 0, AscW("a"c)}, File.ReadAllBytes(f).Take(4).ToArray())
        Assert.Equal("ab" & vbCrLf & "xcd", File.ReadAllText(f))
    End Sub

    <Fact>
    Public Sub BrfFileIsWrittenInLinesAndPagesWithPageNumbers()
        Dim f As String = Path.Combine(dir, "b.brf")
        File.WriteAllText(f, "")
        Open(f)
        ' Twenty five-cell groups joined by spaces give 119 characters with no line break, so any
        ' line structure in the saved file comes from the save.
        Type(String.Join(" ", Enumerable.Repeat("⠁⠃⠉⠙⠑", 20)))
        ed.MI_FileSave.PerformClick()
        Dim lines() As String = File.ReadAllText(f).Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim p As nt.BrailleCoding.BRFparameters = nt.BrailleCoding.BrailleServices.DefaultBRFparameters
        Assert.True(lines.Take(3).All(Function(l) l.Length <= p.lineWidth AndAlso l.Length > 0))
        ' Line index pageLength - 1 is the last line of the first page and must hold the page
        ' number "#a".
        Assert.Equal("#a", lines(p.pageLength - 1).Trim())
    End Sub

    <Fact>
    Public Sub WordFileOpensWithItsParagraphsAsLines()
        ' The name holds an apostrophe and a space, so opening must handle both in a path; the
        ' file is a zip holding only word/document.xml with two paragraphs.
        Dim f As String = Path.Combine(dir, "it's a.docx")
        Using z As New Compression.ZipArchive(File.Create(f), Compression.ZipArchiveMode.Create), w As New StreamWriter(z.CreateEntry("word/document.xml").Open())
            w.Write("<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body><w:p><w:r><w:t>One</w:t></w:r></w:p><w:p><w:r><w:t>Two</w:t></w:r></w:p></w:body></w:document>")
        End Using
        Open(f)
        ' Each paragraph must open as a line ending in vbCr, the last one included.
        Assert.Equal("One" & vbCr & "Two" & vbCr, Text)
    End Sub

    <Fact>
    Public Sub SaveAsOntoAnExistingFileAsksBeforeOverwriting()
        Dim f As String = Path.Combine(dir, "exists.txt")
        File.WriteAllText(f, "old")
        ' Save As applies to whatever document is in front; the file must stay "old" until the
        ' overwrite question is answered Yes.
        ed.MI_FileSaveAs.PerformClick()
        Dim d As nt.FileSaveOrNew = Dlg(Of nt.FileSaveOrNew)()
        d.TB_Path.Text = dir
        d.TB_Name.Text = "exists.txt"
        d.LB_Type.SelectedIndex = 1 ' ANSI text
        d.BT_OK.PerformClick()
        Assert.Equal("old", File.ReadAllText(f))
        Answer(True)
        ' After Yes, the file holds the editor's text with vbCr widened to CRLF, in code page 1252
        ' as index 1 (ANSI text) implies.
        Assert.Equal(Text.Replace(vbCr, vbCrLf), File.ReadAllText(f, System.Text.Encoding.GetEncoding(1252)))
    End Sub

    <Fact>
    Public Sub ClosingAChangedFileAsksToSaveIt()
        Dim f As String = Path.Combine(dir, "close.txt")
        File.WriteAllText(f, "one")
        Open(f)
        ' Typing at the start of a fresh document gives "xone"; Yes to the save question saves
        ' before closing, and another document then comes to the front.
        Type("x")
        ed.MI_FileClose.PerformClick()
        Answer(True)
        Assert.Equal("xone", File.ReadAllText(f))
        Assert.NotEqual(f, Front)
        Dim keep As String = Path.Combine(dir, "keep.txt"), other As String = Path.Combine(dir, "other.txt")
        File.WriteAllText(keep, "") : File.WriteAllText(other, "")
        ' keep and other are both switched to the RTF type though named .txt; closing the changed
        ' "other" asks to save, and Yes leads through Save As before the close.
        Open(keep) : ed.ChangeFileType(New nt.clsEditorFileType(nt.enEditorFileType.RTF))   ' as after decontracting a braille file
        Open(other) : ed.ChangeFileType(New nt.clsEditorFileType(nt.enEditorFileType.RTF)) : Type("y")
        ed.MI_FileClose.PerformClick()
        Answer(True)
        Dlg(Of nt.FileSaveOrNew)().BT_OK.PerformClick()            ' Save As, then the close
        ' keep now shows under the name keep.rtf, and its Save still opens Save As, which is
        ' cancelled.
        Assert.Equal(Path.Combine(dir, "keep.rtf"), Front)
        ed.MI_FileSave.PerformClick()
        Dlg(Of nt.FileSaveOrNew)().BT_Cancel.PerformClick()        ' keep.rtf still goes through Save As
    End Sub

    <Fact>
    Public Sub TypingInsertsOverwritesAndMovesByWords()
        Dim f As String = Path.Combine(dir, "type.txt")
        File.WriteAllText(f, "")
        Open(f)
        Type("one three")
        ' Ctrl+Left from the end moves to the start of "three", so "two " is inserted before it,
        ' leaving the cursor and the bookmark at 8.
        Key(Keys.Control Or Keys.Left)
        Type("two ")
        Assert.Equal("one two three", Text)
        ed.MI_SetBookmark.PerformClick()
        ed.MI_InputModeOverwrite.PerformClick()
        Key(Keys.Home)
        ' Overwriting from Home turns "on" into "ON", and Backspace in insert mode then removes
        ' "N", one character before the bookmark, so the bookmark moves from 8 to 7.
        Type("ON")
        ed.MI_InputModeInsert.PerformClick()
        Key(Keys.Back)
        Assert.Equal("Oe two three", Text)
        ed.MI_JumpBookmark.PerformClick()
        Assert.Equal(7, TB.cursor)                  ' still on "three": overwriting keeps the length
    End Sub

    <Fact>
    Public Sub MarkAllCopyAndPasteDoublesTheText()
        Dim f As String = Path.Combine(dir, "copy.txt")
        File.WriteAllText(f, "abc")
        Open(f)
        ' Mark all and copy, then paste at the end, gives "abcabc"; mark all and cut then empties
        ' the text.
        ed.MI_MarkAll.PerformClick()
        ed.MI_Copy.PerformClick()
        Key(Keys.Control Or Keys.End)
        ed.MI_Paste.PerformClick()
        Assert.Equal("abcabc", Text)
        ed.MI_MarkAll.PerformClick()
        ed.MI_Cut.PerformClick()
        Assert.Equal("", Text)
    End Sub

    <Fact>
    Public Sub FindMovesToTheNextMatchAndReplaceAllChangesEveryOne()
        Dim f As String = Path.Combine(dir, "find.txt")
        File.WriteAllText(f, "cat dog cat")
        Open(f)
        ed.MI_Search.PerformClick()
        Dim s As nt.SearchReplace = Dlg(Of nt.SearchReplace)()
        s.TB_SearchFor.Text = "cat"
        s.BT_OK.PerformClick()
        ' 8 is the start of the second "cat".
        Assert.Equal(8, TB.cursor)
        ' Ctrl+Home makes replacing start at the top; only ReplaceWith is set, so the dialog must
        ' keep "cat" from the search, and BT_All changes both matches.
        Key(Keys.Control Or Keys.Home)
        ed.MI_Replace.PerformClick()
        s = Dlg(Of nt.SearchReplace)()
        s.TB_ReplaceWith.Text = "cow"
        s.BT_OK.PerformClick()
        Dlg(Of nt.Replace)().BT_All.PerformClick()
        Assert.Equal("cow dog cow", Text)
    End Sub

    <Fact>
    Public Sub PositionJumpsToPageLineAndColumn()
        Dim f As String = Path.Combine(dir, "pos.txt")
        File.WriteAllText(f, "a" & vbCrLf & "b" & ChrW(12) & "c" & vbCrLf & "defg")
        Open(f)
        ed.MI_Position.PerformClick()
        Dim p As nt.Position = Dlg(Of nt.Position)()
        p.TB_Page.Text = "2"
        p.TB_Line.Text = "2"
        p.TB_Column.Text = "3"
        p.BT_OK.PerformClick()
        Assert.Equal(8, TB.cursor)
    End Sub

    <Fact>
    Public Sub CursorAndBookmarkAreKeptPerFile()
        Dim f As String = Path.Combine(dir, "meta.txt")
        File.WriteAllText(f, "abcdef")
        nt.Tools.FileMetaData.DeleteFile(f)         ' what an earlier run kept for it
        Open(f)
        ' Two Rights give cursor 2, where the bookmark is set, and one more gives 3 before the
        ' close stores both.
        Key(Keys.Right) : Key(Keys.Right)
        ed.MI_SetBookmark.PerformClick()
        Key(Keys.Right)
        ed.MI_FileClose.PerformClick()
        Pump(200)                                   ' FileMetaData.xml is written on a timer
        Dim store As Type = GetType(nt.Tools.FileMetaData)   ' a restart: the store reads the file again
        ' Clearing Data and the isInitialized flag by reflection makes the store read the file
        ' from disk again, so the restored cursor 3 and bookmark 2 must come from the saved file.
        CType(store.GetField("Data", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IList).Clear()
        store.GetFields(BindingFlags.NonPublic Or BindingFlags.Static).First(Function(x) x.FieldType Is GetType(Boolean) AndAlso x.Name.Contains("isInitialized")).SetValue(Nothing, False)
        Open(f)
        Assert.Equal(3, TB.cursor)
        Key(Keys.Home)
        ed.MI_JumpBookmark.PerformClick()
        Assert.Equal(2, TB.cursor)
    End Sub

    <Fact>
    Public Sub JumpToBookmarkShowsTheBookmarkedPlaceAtOnce()
        Dim f As String = Path.Combine(dir, "jump.txt")
        File.WriteAllText(f, String.Join(" ", Enumerable.Range(1, 30).Select(Function(i) "word" & i)))
        Open(f)
        ' Ctrl+Home then Ctrl+Right puts the cursor at 6, the start of "word2", where the bookmark
        ' is set; Ctrl+End and ShowText then move the view to the end of the text.
        Key(Keys.Control Or Keys.Home) : Key(Keys.Control Or Keys.Right)
        ed.MI_SetBookmark.PerformClick()
        Key(Keys.Control Or Keys.End)
        TB.ShowText()                                              ' as the editor's key path does after a key
        ed.MI_JumpBookmark.PerformClick()
        ' Without another ShowText, the monitor must already show the start of the text with its
        ' selection at the bookmark's 6.
        Assert.StartsWith("word1 word2", ed.Tb_BrailleMonitor.Text)
        Assert.Equal(6, ed.Tb_BrailleMonitor.SelectionStart)      ' the cursor
    End Sub

    <Fact>
    Public Sub DeletingASentenceAsksFirst()
        Dim f As String = Path.Combine(dir, "del.txt")
        File.WriteAllText(f, "One. Two. Three.")
        Open(f)
        ' Ctrl+Right puts the cursor in the second sentence, which the chord targets.
        Key(Keys.Control Or Keys.Right)
        Chord(nt.NT_keys.L Or nt.NT_keys.dot3 Or nt.NT_keys.dot6 Or nt.NT_keys.dot7) ' B9367: delete this sentence
        Assert.Equal("One. Two. Three.", Text)
        ' The text is unchanged until Yes, after which "Two. " is gone.
        Answer(True)
        Assert.Equal("One. Three.", Text)
    End Sub

    <Fact>
    Public Sub ProtectedTextTakesNoInput()
        Dim f As String = Path.Combine(dir, "prot.txt")
        File.WriteAllText(f, "abc")
        Open(f)
        ' "x" typed while the text is protected is dropped, and "y" typed after unprotecting goes
        ' in at the cursor, giving "yabc".
        ed.MI_ProtectText.PerformClick()
        Type("x")
        ed.MI_UnprotectText.PerformClick()
        Type("y")
        Assert.Equal("yabc", Text)
    End Sub

    <Fact>
    Public Sub PreviousFileAndTheFileListSwitchDocuments()
        Dim a As String = Path.Combine(dir, "first.txt"), b As String = Path.Combine(dir, "second.txt")
        File.WriteAllText(a, "a") : File.WriteAllText(b, "b")
        ' Opening first and then second makes second the front; the previous-file command must
        ' bring first back, and choosing entry 1 in the file list must bring second back.
        Open(a) : Open(b)
        ed.MI_PreviousFile.PerformClick()
        Assert.Equal(a, Front)
        ed.MI_LoadedFiles.PerformClick()
        Dim l As nt.FileList = Dlg(Of nt.FileList)()
        l.LB_Files.SelectedIndex = 1
        l.BT_OK.PerformClick()
        Assert.Equal(b, Front)
    End Sub

    <Fact>
    Public Sub ChangedDocumentsAreBackedUpOnSuspend()
        Dim f As String = Path.Combine(dir, "sleep.txt")
        File.WriteAllText(f, "zz")
        Open(f)
        Type("a")
        Dim denied As Boolean = False
        ' The changed document must not make the suspend request fail, and dir/backup must hold
        ' exactly one backup ending in "_sleep.txt" with the changed text "azz".
        nt.AppManager.SendRequestSuspendEvent(denied)
        Assert.False(denied)
        Dim backup As String = Directory.GetFiles(Path.Combine(dir, "backup"), "*_sleep.txt").Single()
        Assert.Equal("azz", File.ReadAllText(backup))
    End Sub

    <Fact>
    Public Sub ContractingAndDecontractingAFileGiveTheTextBack()
        Dim f As String = Path.Combine(dir, "g2.txt")
        File.WriteAllText(f, "The house and the child.")
        Open(f)
        ' Each translation shows a message that needs OK; contracting must change the text, and
        ' decontracting must give the same sentence back.
        ed.MI_Grade2Contract.PerformClick()
        Dlg(Of nt.StandardDialogs.MsgBox)().BtOK.PerformClick()
        Assert.NotEqual("The house and the child.", Text)
        ed.MI_Grade2Decontract.PerformClick()
        Dlg(Of nt.StandardDialogs.MsgBox)().BtOK.PerformClick()
        Assert.Equal("The house and the child.", Text)
    End Sub
    <Fact>
    Public Sub ContractedTextIsShownAndTypedInLiblouisDots()
        Dim f As String = Path.Combine(dir, "dots.txt")
        File.WriteAllText(f, ",k is p{}1 & p l x4 ")   ' liblouis' en-ueb-g2.ctb for "Knowledge is power, and people like it."
        nt.EditorSettings.ReadContracted = False : nt.EditorSettings.TypeContracted = False   ' the line and the keys take the file's own cells
        Open(f)
        ' Ctrl+End puts the four chords after the trailing space, so the decontracted text ends in
        ' " power,".
        Key(Keys.Control Or Keys.End)
        For Each k As nt.NT_keys In {nt.NT_keys.dot1 Or nt.NT_keys.dot2 Or nt.NT_keys.dot3 Or nt.NT_keys.dot4, nt.NT_keys.dot2 Or nt.NT_keys.dot4 Or nt.NT_keys.dot6, nt.NT_keys.dot1 Or nt.NT_keys.dot2 Or nt.NT_keys.dot4 Or nt.NT_keys.dot5 Or nt.NT_keys.dot6, nt.NT_keys.dot2}
            Chord(k)                                                        ' p ow er , on the braille keys
        Next
        TB.ShowText()
        ' The line comes from the private "shown" field of VarioLib.Braille, as in BrailleTests.
        Dim line As Object = GetType(VarioLib.Braille).GetField("shown", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(nt.Braille.BrlDev_intern.GetProntolibBrl())
        Assert.StartsWith("⠠⠅⠀⠊⠎⠀⠏⠪⠻⠂⠀⠯⠀⠏⠀⠇⠀⠭⠲⠀⠏⠪⠻⠂", CStr(line), StringComparison.Ordinal)   ' liblouis' dots for it (dotsIO)
        ed.MI_Grade2Decontract.PerformClick()
        Dlg(Of nt.StandardDialogs.MsgBox)().BtOK.PerformClick()
        Assert.Equal("Knowledge is power, and people like it. power,", Text)
    End Sub

    <Fact>
    Public Sub InsertDateAndTimeWriteTheClockAtTheCursor()
        Dim f As String = Path.Combine(dir, "date.txt")
        File.WriteAllText(f, "x")
        Open(f)
        ' Date and then time are inserted at the start, each followed by a space, so the text
        ' reads date, space, time, space, "x".
        ed.MI_InsertDate.PerformClick()
        ed.MI_InsertTime.PerformClick()
        Dim now As Date = nt.DateTime.GetLocalTime
        Assert.Equal(nt.DateTime.Date2Str(now) & " " & nt.DateTime.Time2HMStr(now) & " x", Text)
    End Sub

    <Fact>
    Public Sub ReadingContractedShowsGrade2OnTheBrailleMonitor()
        Dim f As String = Path.Combine(dir, "read.txt")
        File.WriteAllText(f, "The house and the child.")
        Open(f)
        ' The settings dialog selects the UEB grade 2 translator and reading in grade 2, and
        ' ShowText then shows the contracted words on the monitor.
        ed.MI_Grade2Settings.PerformClick()
        Dim g As nt.Grade2Settings = Dlg(Of nt.Grade2Settings)()
        g.LB_Translator.SelectedItem = g.LB_Translator.Items.Cast(Of Object).First(Function(t) t.ToString = "UEB grade 2")
        g.CB_ReadInGrade2.Checked = True
        g.BT_OK.PerformClick()
        TB.ShowText()
        ' ReadContracted is switched off before the asserts, so the tests after this one read
        ' uncontracted even if an assertion here fails.
        nt.EditorSettings.ReadContracted = False
        Assert.Contains("h|se & ! *4", ed.Tb_BrailleMonitor.Text)   ' liblouis' grade 2 in the device's braille table
        ed.MI_Grade2Contract.PerformClick()                            ' the words just shown are written as liblouis' text
        Dlg(Of nt.StandardDialogs.MsgBox)().BtOK.PerformClick()
        Assert.Equal(",! h|se & ! *4", Text)
    End Sub
    <Fact>
    Public Sub TypingContractedPutsThePrintWordInTheText()
        Dim f As String = Path.Combine(dir, "typed.txt")
        File.WriteAllText(f, "")
        Open(f)
        ed.MI_Grade2Settings.PerformClick()
        Dim g As nt.Grade2Settings = Dlg(Of nt.Grade2Settings)()
        g.LB_Translator.SelectedItem = g.LB_Translator.Items.Cast(Of Object).First(Function(t) t.ToString = "UEB grade 2")
        g.CB_TypeInGrade2.Checked = True
        g.BT_OK.PerformClick()
        ' With typing in grade 2 on, the first cell opens Grade2Input; the rest of the word is
        ' added in its box, and OK puts the print word "house" into the text.
        Type("⠓")
        Dim w As nt.Grade2Input = Dlg(Of nt.Grade2Input)()   ' the word is typed on in the dialog
        w.TB_Word.Text &= "⠳⠎⠑"
        w.BT_OK.PerformClick()
        ' The space and the next cell go in the same way, and OK on the new dialog adds "and";
        ' TypeContracted goes back off before the assert.
        Type(" ⠯")
        Dlg(Of nt.Grade2Input)().BT_OK.PerformClick()
        nt.EditorSettings.TypeContracted = False
        Assert.Equal("house and", Text)
    End Sub

    <Fact>
    Public Sub CellsTypedInTheGrade2WordDialogFollowTheWord()
        Dim f As String = Path.Combine(dir, "typed2.txt")
        File.WriteAllText(f, "")
        Open(f)
        nt.EditorSettings.TypeContracted = True
        For Each k As nt.NT_keys In {nt.NT_keys.dot1 Or nt.NT_keys.dot6, nt.NT_keys.dot1, nt.NT_keys.dot2 Or nt.NT_keys.dot4, nt.NT_keys.dot1 Or nt.NT_keys.dot3 Or nt.NT_keys.dot4 Or nt.NT_keys.dot5}
            Dim ie As New nt.Keyboard.clsDeviceKeys With {.device_keys = k}, consumed As Boolean
            nt.FormReader.UnobtrusiveMessage.ProntoKeyInfo(ie, consumed)   ' as the keyboard passes keys on: a hint ends,
            nt.FormReader.ProntoKeyInfo(ie)                                 ' then the form in front gets ch, then a, i, n
            Assert.Contains("*", ed.Tb_BrailleMonitor.Text)                  ' the line keeps the dialog's word (ch)
        Next
        ' OK puts the print of the whole typed word, "chain", into the text, and the monitor
        ' follows it; TypeContracted goes back off for later tests.
        Dlg(Of nt.Grade2Input)().BT_OK.PerformClick()
        nt.EditorSettings.TypeContracted = False
        Assert.Equal("chain", Text)
        Assert.StartsWith("chain", ed.Tb_BrailleMonitor.Text)
    End Sub
End Class
