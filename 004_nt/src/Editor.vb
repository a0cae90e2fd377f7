' Implements a multi-document text and Braille editor form: each open document is a clsFParam
' holding its own rich edit control, and HistoryList keeps them in most-recently-used order with
' entry 0 as the foreground file that the TB and FParam properties read. Menu clicks and device
' keys call Do* methods that act on that foreground file. Dialogs are created lazily and answer
' through *_done callbacks, so most actions finish asynchronously in those callbacks. On a suspend
' request, modified files are saved to a backup folder. The nested API class lets other modules
' open, watch and close editor files through FileParameters handles linked to clsFParam.Cookie,
' and through shared events.
Imports System.IO
Imports Konst
Imports Braille.BrailleServices
Imports nt.Keyboard.clsDeviceKeys
Imports nt.XMLforms
Imports nt.Strings
Imports nt.Strings.Pathes

Partial Public Class Editor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read by the nested API class. InsertMenuItem, GetForegroundFile and NewFile return False or
    ''' Nothing while it is Nothing.
    ''' </summary>
    Friend Shared MyInstance As Editor = Nothing

    ''' <summary>
    ''' InitializeComponent must run before MyNew, because MyNew binds TB_Editor and reads menu
    ''' items that the designer code creates.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'Dieser Aufruf ist fuer den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent() Aufruf hinzu
        MyNew()
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses further down attach to whichever instance is
    ''' assigned in MyNew.
    ''' </summary>
    Private WithEvents FormReader As FormReader
    Private WithEvents AppManager As AppManager


    ''' <summary>
    ''' Created on the first DoBRFSettings call and reused after that.
    ''' </summary>
    Dim frmBRFsettings As BRF

    ''' <summary>
    ''' Static keeps a single dialog per editor. The done handler is attached only when the instance
    ''' is created, so its callback fires once per close and not once for each time this accessor is
    ''' called.
    ''' </summary>
    Private Function frmFileOpen() As FileOpen
        Static o As FileOpen

        If o Is Nothing Then
            o = New FileOpen
            AddHandler o.done, AddressOf frmFileOpen_done
        End If

        Return o
    End Function

    ''' <summary>
    ''' Same lazy pattern; the result comes back in frmFileSaveOrNew_done for both New and Save As.
    ''' </summary>
    Private Function frmFileSaveOrNew() As FileSaveOrNew
        Static o As FileSaveOrNew

        If o Is Nothing Then
            o = New FileSaveOrNew
            AddHandler o.done, AddressOf frmFileSaveOrNew_done
        End If

        Return o
    End Function

    ''' <summary>
    ''' Same lazy pattern; the chosen list index comes back in frmFileList_done.
    ''' </summary>
    Private Function frmFileList() As FileList
        Static o As FileList

        If o Is Nothing Then
            o = New FileList
            AddHandler o.done, AddressOf frmFileList_done
        End If

        Return o
    End Function

    ''' <summary>
    ''' Same lazy pattern; frmSearchReplace_done decides between a plain find and opening the
    ''' replace dialog.
    ''' </summary>
    Private Function frmSearchReplace() As SearchReplace
        Static o As SearchReplace

        If o Is Nothing Then
            o = New SearchReplace
            AddHandler o.done, AddressOf frmSearchReplace_done
        End If

        Return o
    End Function

    Private Function frmReplace() As Replace
        Static o As Replace

        If o Is Nothing Then
            o = New Replace
            AddHandler o.done, AddressOf frmReplace_done
        End If

        Return o
    End Function

    Private Function frmSettBrl() As BrailleSettings
        Static o As BrailleSettings

        If o Is Nothing Then
            o = New BrailleSettings
            AddHandler o.done, AddressOf frmSettBrl_done
        End If

        Return o
    End Function
    Private Function frmSettGrade2() As Grade2Settings
        Static o As Grade2Settings

        If o Is Nothing Then
            o = New Grade2Settings
            AddHandler o.done, AddressOf frmSettGrade2_done
        End If

        Return o
    End Function
    ''' <summary>
    ''' Same lazy pattern; the translated word comes back in frmGrade2Input_done.
    ''' </summary>
    Private Function frmGrade2Input() As Grade2Input
        Static o As Grade2Input

        If o Is Nothing Then
            o = New Grade2Input
            AddHandler o.done, AddressOf frmGrade2Input_done
        End If

        Return o
    End Function

    ''' <summary>
    ''' Created in MyNew; its done event is handled by DlgPosition_done, which moves the cursor.
    ''' </summary>
    Private WithEvents DlgPosition As Position

    ''' <summary>
    ''' Shared so the API class and other code can reach them. The input-mode handlers call
    ''' settings.save after every change.
    ''' </summary>
    Friend Shared settings As EditorSettings
    Friend Shared str As Editor_Strings
    ''' <summary>
    ''' Kept between searches so Search Again can repeat the last criteria. It stays Nothing until
    ''' the first search or replace.
    ''' </summary>
    Private DlgSearchData As clsDlgSearchData
    ''' <summary>
    ''' FormReader's view of the rich edit control. HistoryRefresh and HistoryInsert point its RTB
    ''' at the current foreground box, so key handling always acts on the visible file.
    ''' </summary>
    Private WithEvents RTBifc As FormReader.clsRichTextBoxIfc
    ''' <summary>
    ''' Entry 0 is the foreground file. The list is empty only until initialize creates a default
    ''' file, and HistoryRemove adds a new default when the last file closes, so TB and FParam stay
    ''' valid after Load.
    ''' </summary>
    Private HistoryList As List(Of clsFParam)

    ''' <summary>
    ''' Carries the unit and direction of a pending delete request from the question box to its
    ''' asynchronous answer.
    ''' </summary>
    Private Class clsRTB_AskIfDeleteData
        Public unit As enTextUnit
        Public dir As clsRichEdit_SR.enDir
        Public Sub New(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir)
            Me.unit = unit
            Me.dir = dir
        End Sub
    End Class
    ''' <summary>
    ''' Holds the pending clsRTB_AskIfDeleteData. Each new request overwrites it, and
    ''' frmMBAskIfDelete_done reads it.
    ''' </summary>
    Private RTB_AskIfDelete_Cookie As Object
    ''' <summary>
    ''' True while the suspend-error question is on screen. Tempfile_SaveOnSuspend refuses every
    ''' suspend until MsgBoxDone clears it.
    ''' </summary>
    Private Flag_MsgBoxPending As Boolean = False
    ''' <summary>
    ''' Keeps the Save As dialog data while the overwrite question is open, so MB_OverwriteFile_done
    ''' can repeat the save with overwriting allowed.
    ''' </summary>
    Private SaveAsData As clsDlgSaveOrNew_data

    ''' <summary>
    ''' Bundles the open_file arguments through the password input box, so that
    ''' OpenFileNeedsPassword can repeat the open with the typed password.
    ''' </summary>
    Private Class clsOpenFileParams
        Public fname As String
        Public readOnlyFlag As Boolean
        Public speakFlag As Boolean
        Public password As String
        Public Sub New(ByVal name As String, ByVal read_only As Boolean, ByVal speak As Boolean, ByVal pass As String)
            Me.fname = name
            Me.readOnlyFlag = read_only
            Me.speakFlag = speak
            Me.password = pass
        End Sub
    End Class

    ''' <summary>
    ''' Order matters: FormReader must exist before strings are localized, and HistoryList must
    ''' exist before UpdateInputModeVisibility reads its Count at the end. That check finds the list
    ''' empty here, so the input-mode menu starts enabled.
    ''' </summary>
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        HistoryList = New List(Of clsFParam)
        str = New Editor_Strings
        FormReader.LocalizeStrings(str, "Editor.xml", "")

        settings = New EditorSettings
        nt.FormReader.ReadUserData(settings, "Editor.xml", "")
        BRF.init()

        ' Mirrors every update of the Braille output into Tb_BrailleMonitor.
        AddHandler Braille.BrlDev_intern.NewData, AddressOf BrlMonitor

        AppManager = New AppManager(Me)
        ' Registers the editor in the application manager's main menu section. Clicking the entry
        ' raises On_MenuItemClick, which calls ShowMe.
        AppManager.AddMenuItem("Editor t+B9B7B8", nt.AppManager.MenuSection.main, 0)

        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            RTBifc = .InitRichTextBox(TB_Editor)
        End With

        ' Created once and reused by every DoShowPosition call.
        DlgPosition = New Position

        RichEdit.Init_IPC()

        UpdateInputModeVisibility()
    End Sub

    ''' <summary>
    ''' All one-time startup work is done in initialize, which guards itself against repeated calls.
    ''' </summary>
    Private Sub clsAppEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        initialize()

    End Sub


    Private Sub initialize()
        ' Static flag so the translator loading and default-file creation run only on the first
        ' call.
        Static Activated As Boolean = False

        If Activated Then
            Exit Sub
        End If

        Activated = True

        ' The progress sound plays only while the Grade 2 translators load, and is stopped right
        ' after.
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        nt.clsGrade2Translator.init()
        Audio.BusyBeep_Stop(False)

        ' Enables the Grade 2 menus only when translators exist. Reading contracted needs
        ' contraction and typing contracted needs decontraction, so a setting whose direction is
        ' unavailable is forced off. This is the same pairing DoChangeReadContracted and
        ' DoChangeTypeContracted check.
        If nt.clsGrade2Translator.AvailableTranslators.Count > 0 Then
            MI_Grade2.Enabled = True
            ProntoMenu.MI_BrlCursorGrade2.Enabled = True
            MI_Grade2Contract.Enabled = nt.clsGrade2Translator.CanContract()
            MI_Grade2Decontract.Enabled = nt.clsGrade2Translator.CanDecontract()

            If Not nt.clsGrade2Translator.CanContract() Then EditorSettings.ReadContracted = False
            If Not nt.clsGrade2Translator.CanDecontract() Then EditorSettings.TypeContracted = False
        Else
            MI_Grade2.Enabled = False
            ProntoMenu.MI_BrlCursorGrade2.Enabled = False

            EditorSettings.ReadContracted = False
            EditorSettings.TypeContracted = False
        End If

        ' The memory query is offered only when RichEdit does not run in the same process.
        MI_Memory.Enabled = Not RichEdit.SameProcess

        ' Creates the first entry of HistoryList. From here on TB and FParam can be read.
        createDefaultFile()
    End Sub

    Private Sub ShowMe()
        If Not Visible Then Show()
        BringToFront()
    End Sub

    ''' <summary>
    ''' Selects either the marked range or the single cell at the cursor. Example with a text of
    ''' length 10: mstart 8 and mlength 5 give e = 13, which is clipped to 10, so 2 cells are
    ''' selected. mlength 0 with curpos 9 selects 1 cell. curpos 10 fails the range check, so the
    ''' selection is left unchanged.
    ''' </summary>
    Private Sub BrlMonitor(ByVal txt As String, ByVal curpos As Int32, ByVal mstart As Int32, ByVal mlength As Int32)
        Tb_BrailleMonitor.Text = txt

        Dim s, e As Int32
        If mlength > 0 Then
            s = mstart
            e = mstart + mlength
        Else
            s = curpos
            e = curpos + 1
        End If

        If s >= 0 AndAlso s < txt.Length Then
            Tb_BrailleMonitor.SelectionStart = s
            If e > txt.Length Then
                e = txt.Length
            End If
            Tb_BrailleMonitor.SelectionLength = e - s
        End If
    End Sub

#Region "Auf Focus reagieren"

    ''' <summary>
    ''' Returns early while no file exists yet, because TB would otherwise read an empty list.
    ''' </summary>
    Private Sub AppEdit_GotFocus()
        If HistoryList.Count < 1 Then Exit Sub
        Me.TB.ShowText()
        Me.TB_Editor.Focus()
    End Sub

    Private Sub AppEdit_LostFocus()
    End Sub

    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Editor.GotFocus
        AppEdit_GotFocus()
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Editor.LostFocus
        AppEdit_LostFocus()
    End Sub

#End Region

#Region "Menüund Tastenbelegung"

    ''' <summary>
    ''' Focus given to the form goes on to TB_Editor, whose GotFocus handler shows the current text.
    ''' </summary>
    Private Sub clsAppEdit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Me.TB_Editor.Focus()
    End Sub

    Private Sub MenuFileNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileNew.Click
        DoFileNew()
    End Sub

    Private Sub MenuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileOpen.Click
        DoFileOpen()
    End Sub

    ''' <summary>
    ''' A file owned by an API client (Cookie set) is offered to the client's Menu_FileClose_Click
    ''' handlers first. The normal close runs only if none of them set handled. An exception from
    ''' the cast or from a handler is caught, and in that case the file stays open.
    ''' </summary>
    Private Sub MenuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileClose.Click

        If FParam.Cookie Is Nothing Then
            DoFileClose()
        Else
            Try
                Dim Fpar As API.FileParameters = CType(FParam.Cookie, API.FileParameters)
                Dim handled As Boolean = False
                API.RaiseEvent_MI_FileClose_Click(Fpar, handled)

                If Not handled Then DoFileClose()

            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Files marked forceSaveAs (see ChangeFileType) and file types that cannot be written back
    ''' both go through the Save As dialog. Every other file is saved in place under its current
    ''' name.
    ''' </summary>
    Private Sub MenuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileSave.Click
        Dim SaveAs As Boolean = False

        If FParam.forceSaveAs Then
            SaveAs = True
        ElseIf FParam.filetype.isReadOnly Then
            StandardDialogs.MsgBox.ShowHint(str.MustSaveAsOtherType, StandardDialogs.MsgBox.enHintType.warning)
            SaveAs = True
        End If

        If SaveAs Then
            DoFileSaveAs()
        Else
            DoSaveFile()
            Me.Focus()
        End If
    End Sub

    Private Sub MenuFileSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileSaveAs.Click
        DoFileSaveAs()
    End Sub

    Private Sub MI_ProtectText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ProtectText.Click
        DoProtectText()
    End Sub

    Private Sub MI_UnprotectText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_UnprotectText.Click
        DoUnprotectText()
    End Sub

    Private Sub MenuFileLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_PreviousFile.Click
        HistoryBack()
    End Sub

    Private Sub MenuFileList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_LoadedFiles.Click
        DoShowFileList()
    End Sub

    Private Sub MenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Cut.Click
        DoCut()
    End Sub

    Private Sub MenuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Copy.Click
        DoCopy()
    End Sub

    Private Sub MenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Paste.Click
        DoPaste()
    End Sub

    Private Sub MenuEditDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_DeleteText.Click
        DoEditDelete()
    End Sub

    Private Sub MenuEditMarkChar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkChar.Click
        DoMarkChar()
    End Sub

    Private Sub MenuEditMarkAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkAll.Click
        DoMarkAll()
    End Sub

    Private Sub MenuSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Search.Click
        DoSearch()
    End Sub

    Private Sub MenuSearchAgain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SearchAgain.Click
        DoSearchAgain()
    End Sub

    Private Sub MenuReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Replace.Click
        DoReplace()
    End Sub

    Private Sub MI_SetBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SetBookmark.Click
        DoSetBookmark()
    End Sub

    Private Sub MI_JumpBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_JumpBookmark.Click
        DoJumpBookmark()
    End Sub


    Private Sub MenuInsertCR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertNewLine.Click
        DoInsertCR()
    End Sub

    Private Sub MenuInsertPar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertParagraph.Click
        DoInsertPar()
    End Sub

    Private Sub MenuInsertFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertNewPage.Click
        DoInsertFF()
    End Sub

    Private Sub MenuInsertDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertDate.Click
        DoInsertDate()
    End Sub

    Private Sub MenuInsertTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InsertTime.Click
        DoInsertTime()
    End Sub

    Private Sub MI_SentenceLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SentenceLeft.Click
        TB.sentence_left()
    End Sub

    Private Sub MI_SentenceRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SentenceRight.Click
        TB.sentence_right()
    End Sub

    ''' <summary>
    ''' GetMarker returns a negative start when nothing is marked; in that case an error beep and a
    ''' hint are given instead of a jump.
    ''' </summary>
    Private Sub MI_MarkedText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkedText.Click
        Dim StartPar, EndPar As Int32
        TB.GetMarker(StartPar, EndPar)
        If StartPar >= 0 Then
            TB.JumpToPosition(StartPar)
        Else
            Audio.beep(Audio.enBeep.err, False)
            StandardDialogs.MsgBox.ShowHint(Strings.RichtextboxControl.Sp_NothingMarked, StandardDialogs.MsgBox.enHintType.dispensable)
        End If
    End Sub


    Private Sub MenuExtrasBraille_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Braille.Click
        DoExtrasBraille()
    End Sub

    Private Sub MenuGrade2Sett_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Grade2Settings.Click
        DoGrade2Settings()
    End Sub

    Private Sub MenuGrade2Contract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Grade2Contract.Click
        DoGrade2Contract()
    End Sub

    Private Sub MenuGrade2Decontract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Grade2Decontract.Click
        DoGrade2Decontract()
    End Sub

    ''' <summary>
    ''' The menu is refreshed after toggling because UpdateMenuVisibility decides which Grade 2
    ''' items are enabled.
    ''' </summary>
    Private Sub MI_Grade2_ToggleTypeContracted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Grade2_ToggleTypeContracted.Click
        DoChangeTypeContracted()
        UpdateMenuVisibility()
    End Sub

    Private Sub MI_Grade2_ToggleReadContracted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Grade2_ToggleReadContracted.Click
        DoChangeReadContracted()
        UpdateMenuVisibility()
    End Sub


    Private Sub MI_BrfSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrfSettings.Click
        DoBRFSettings()
    End Sub

    Private Sub MenuExtrasPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Position.Click
        DoShowPosition(False)
    End Sub

    ''' <summary>
    ''' Each input-mode handler sets the mode, disables its own menu item through
    ''' UpdateInputModeVisibility, saves the settings and confirms the change to the user.
    ''' </summary>
    Private Sub MI_InputModeInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InputModeInsert.Click
        EditorSettings.InputMode = EditorSettings.InputModeType.insert
        UpdateInputModeVisibility()
        settings.save()
        StandardDialogs.MsgBox.ShowMessage(str.Msg_InputMode_Insert, StandardDialogs.MsgBox.enMessageType.hint)
    End Sub

    Private Sub MI_InputModeOverwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InputModeOverwrite.Click
        EditorSettings.InputMode = EditorSettings.InputModeType.oversrite
        UpdateInputModeVisibility()
        settings.save()
        StandardDialogs.MsgBox.ShowMessage(str.Msg_InputMode_Overwrite, StandardDialogs.MsgBox.enMessageType.hint)
    End Sub

    Private Sub MI_InputModeAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InputModeAppend.Click
        EditorSettings.InputMode = EditorSettings.InputModeType.append
        UpdateInputModeVisibility()
        settings.save()
        StandardDialogs.MsgBox.ShowMessage(str.Msg_InputMode_Append, StandardDialogs.MsgBox.enMessageType.hint)
    End Sub

    Private Sub MI_Memory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
        DoShowMemory()
    End Sub

#End Region

    ''' <summary>
    ''' The whole input-mode submenu is disabled while the foreground box is in Grade 2 text input.
    ''' The item for the current mode is disabled so that only the other modes can be picked; for
    ''' example, with insert active, Overwrite and Append stay enabled.
    ''' </summary>
    Private Sub UpdateInputModeVisibility()
        If HistoryList.Count > 0 AndAlso Not HistoryList(0).textbox Is Nothing Then
            MI_InputMode.Enabled = Not TB.isGrade2TextInput
        Else
            MI_InputMode.Enabled = True
        End If
        MI_InputModeInsert.Enabled = EditorSettings.InputMode <> EditorSettings.InputModeType.insert
        MI_InputModeOverwrite.Enabled = EditorSettings.InputMode <> EditorSettings.InputModeType.oversrite
        MI_InputModeAppend.Enabled = EditorSettings.InputMode <> EditorSettings.InputModeType.append
    End Sub

#Region "History. List of open files"

    ''' <summary>
    ''' Always entry 0 of HistoryList. Reading it while the list is empty throws, which is why code
    ''' that can run before initialize checks Count first.
    ''' </summary>
    Private ReadOnly Property TB() As clsRichEdit_SR
        Get
            Return HistoryList(0).textbox
        End Get
    End Property

    Private ReadOnly Property FParam() As clsFParam
        Get
            Return HistoryList(0)
        End Get
    End Property

    ''' <summary>
    ''' Shows the foreground file's name in TB_Editor, points RTBifc at its box, brings that box to
    ''' the front and updates the menus. The API event fires only when the foreground entry actually
    ''' changed.
    ''' </summary>
    Private Sub HistoryRefresh(Optional ByVal SpkFileName As Boolean = True)
        TB_Editor.Text = FParam.fullname
        RTBifc.RTB = TB
        TB.ShowText()
        TB.BringToFront()
        UpdateMenuVisibility()
        API.RaiseEvent_ForegroundFileChanged()
    End Sub

    ''' <summary>
    ''' Swaps the first two entries. For example, [A,B,C] becomes [B,A,C], and a second call brings
    ''' back A. With a single file it only refreshes.
    ''' </summary>
    Private Sub HistoryBack()
        If HistoryList.Count >= 2 Then
            Dim par As clsFParam = HistoryList(1)
            HistoryList.RemoveAt(1)
            HistoryList.Insert(0, par)
        End If
        HistoryRefresh()
    End Sub

    ''' <summary>
    ''' Compares names without regard to case. Changing the list inside For Each works only because
    ''' Return leaves the loop straight away; continuing the loop would raise an exception.
    ''' </summary>
    Private Function HistoryJump(ByVal fname As String) As Boolean
        For Each par As clsFParam In HistoryList
            If par.fullname.ToLower = fname.ToLower Then
                HistoryList.Remove(par)
                HistoryList.Insert(0, par)
                HistoryRefresh()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same as the name overload, but matches by object identity. The API uses it to bring its own
    ''' file to the front.
    ''' </summary>
    Private Function HistoryJump(ByVal fpar As clsFParam) As Boolean
        For Each par As clsFParam In HistoryList
            If par Is fpar Then
                HistoryList.Remove(par)
                HistoryList.Insert(0, par)
                HistoryRefresh()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Order matters. The backup file is deleted and the entry removed, a default file is created
    ''' if the list became empty, and the new foreground is refreshed before On_FileClosed fires.
    ''' The cookie link is cut on both sides so the handle reports closed. The rich text box is
    ''' disposed last. A file that is not in the list is ignored.
    ''' </summary>
    Private Sub HistoryRemove(ByVal FPar As clsFParam, Optional ByVal speak As Boolean = True)
        If HistoryList.Contains(FPar) Then
            Tempfile_DeleteOnClose(FPar)
            HistoryList.Remove(FPar)
            If HistoryList.Count = 0 Then createDefaultFile()

            HistoryRefresh(speak)

            If Not FPar.Cookie Is Nothing Then
                Dim cookieP As API.FileParameters = CType(FPar.Cookie, API.FileParameters)
                FPar.Cookie = Nothing
                cookieP.Fparams = Nothing
                API.RaiseEvent_FileClosed(cookieP)
            End If

            FPar.textbox.RichTextBox.Dispose()
            FPar.textbox.RichTextBox = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Does not refresh the display; callers follow up with HistoryRefresh. Position 0 makes the
    ''' inserted file the foreground file.
    ''' </summary>
    Private Sub HistoryInsert(ByVal fp As clsFParam, Optional ByVal Position As Int32 = 0)
        HistoryList.Insert(Position, fp)
        RTBifc.RTB = TB

        API.RaiseEvent_ForegroundFileChanged()
    End Sub


    ''' <summary>
    ''' Picks the question for the unit; any other unit leaves the text empty. The request is stored
    ''' in the cookie, and DoItImmediate is set False so the control deletes nothing now. The
    ''' deletion happens in frmMBAskIfDelete_done only after Yes.
    ''' </summary>
    Private Sub RTBifc_RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean) Handles RTBifc.RTB_AskIfDelete
        Dim dlgtxt As String = ""

        Select Case unit
            Case enTextUnit.sentence
                dlgtxt = str.MBDeleteSentence
            Case enTextUnit.line
                dlgtxt = str.MBDeleteLine
            Case enTextUnit.paragraph
                dlgtxt = str.MBDeleteParagraph
            Case enTextUnit.page
                dlgtxt = str.MBDeletePage
            Case enTextUnit.block
                dlgtxt = str.MBDeleteBlock
        End Select

        RTB_AskIfDelete_Cookie = New clsRTB_AskIfDeleteData(unit, dir)
        StandardDialogs.MsgBox.Show(dlgtxt, StandardDialogs.MsgBox.enButtons.YesNoCancel, _
                                    StandardDialogs.MsgBox.enDefaultBt.BtYes, _
                                    New StandardDialogs.MsgBox.MsgBoxDone(AddressOf frmMBAskIfDelete_done))
        DoItImmediate = False
    End Sub

    ''' <summary>
    ''' The dialog returns the original word and offset, so the callback can replace exactly that
    ''' span.
    ''' </summary>
    Private Sub RTBifc_Grade2InputWord(ByVal txt As String, ByVal ptxt As Int32, ByVal cur As Int32, ByVal NewTxt As String) Handles RTBifc.Grade2InputWord
        frmGrade2Input.Show(txt, ptxt, cur, NewTxt)
    End Sub
    ''' <summary>
    ''' Replaces the old word at its original offset and puts the cursor right after the new text.
    ''' Example: old_ptxt 10, old_txt of length 3 and new_txt "abcd" replace characters 10 to 12 and
    ''' leave the cursor at 14.
    ''' </summary>
    Private Sub frmGrade2Input_done(ByVal result As System.Windows.Forms.DialogResult, ByVal old_txt As String, ByVal old_ptxt As Int32, ByVal old_cursor As Int32, ByVal new_txt As String)
        TB.replace(old_ptxt, old_txt.Length, new_txt)
        TB.cursor = old_ptxt + new_txt.Length
        TB.ShowText()
    End Sub

#End Region

#Region "File list, open, close, saveas, etc..."

    ''' <summary>
    ''' The chosen file arrives in frmFileOpen_done.
    ''' </summary>
    Private Sub DoFileOpen()
        frmFileOpen.Show(True)
    End Sub

    ''' <summary>
    ''' A modified file first asks whether to save, and the answer is handled in MBFileClose_done.
    ''' An unmodified file stores its metadata, which DoSetBookmark also writes, and is then removed
    ''' without speaking.
    ''' </summary>
    Private Sub DoFileClose()
        If TB.original_state = False Then
            StandardDialogs.MsgBox.Show(str.MBSaveBeforeClose, _
                StandardDialogs.MsgBox.enButtons.YesNoCancel, StandardDialogs.MsgBox.enDefaultBt.BtYes, _
                New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MBFileClose_done))
            Exit Sub
        End If
        TB.save_metadata(FParam.fullname)
        HistoryRemove(FParam, False)
    End Sub

    Private Sub DoFileNew()
        FileSaveOrNew(True, False)
    End Sub
    Private Sub DoFileSaveAs()
        FileSaveOrNew(False, False)
    End Sub
    ''' <summary>
    ''' closeAfterSaveAs tells frmFileSaveOrNew_done whether to close the file once the save
    ''' succeeds.
    ''' </summary>
    Private Sub FileSaveOrNew(ByVal TypeNewFile As Boolean, ByVal Closing As Boolean)
        FParam.closeAfterSaveAs = Closing
        frmFileSaveOrNew.Show(GetSaveOrNewData(TypeNewFile))
    End Sub
    ''' <summary>
    ''' Saving under the file's own name, so overwriting is allowed and the existence check in
    ''' SaveFile is skipped.
    ''' </summary>
    Private Sub DoSaveFile()
        SaveFile(GetSaveOrNewData(False), True)
    End Sub

    ''' <summary>
    ''' For a new file, fills in the default folder, name, preferred type and content language.
    ''' Otherwise splits the current name into folder and file name and decides how the extension is
    ''' carried, so that create_valid_filename later rebuilds a name that fits the chosen type.
    ''' </summary>
    Private Function GetSaveOrNewData(ByVal TypeNewFile As Boolean) As clsDlgSaveOrNew_data
        Dim FSdata As clsDlgSaveOrNew_data
        If TypeNewFile Then
            FSdata = New clsDlgSaveOrNew_data
            FSdata.init(EditorSettings.FilePath, str.DefaultFilename, _
                EditorSettings.FavFileType, nt.BrailleCoding.BrailleServices.ContentLCID)
        Else
            FSdata = New clsDlgSaveOrNew_data

            With FSdata
                Dim ext As String

                .path = parent_path(FParam.fullname) + "\"
                ' Files created through the API may have a name with no usable folder. Their path
                ' then becomes the configured default folder.
                If Not FParam.Cookie Is Nothing AndAlso .path = "\" Then
                    .path = EditorSettings.FilePath
                End If
                .fname = filename(FParam.fullname)

                .filetype = FParam.filetype

                ' BrailleSettings
                .brfSettings = FParam.BRFsettings

                ext = get_ext(.fname)
                ' Office document and presentation types lose their extension here, so the saved
                ' name gets the extension of the type chosen in the dialog.
                If .filetype = enEditorFileType.Doc OrElse .filetype = enEditorFileType.Docx OrElse _
                    .filetype = enEditorFileType.ppt OrElse .filetype = enEditorFileType.pptx OrElse _
                    .filetype = enEditorFileType.pps OrElse .filetype = enEditorFileType.ppsx Then

                    .ext_info = ""
                    .fname = remove_ext(.fname)

                ' RTF and BRF keep their old extension in ext_info. SaveFile appends it again, and
                ' create_valid_filename then swaps it for the type's own extension.
                ElseIf .filetype = enEditorFileType.RTF OrElse _
                    .filetype = enEditorFileType.BRF Then
                    .ext_info = "." + ext
                    .fname = remove_ext(.fname)

                Else
                    .ext_info = ""
                End If
            End With

        End If

        FSdata.TypeNewFile = TypeNewFile

        Return FSdata
    End Function

    ''' <summary>
    ''' Passes the live HistoryList; the dialog answers with an index into it.
    ''' </summary>
    Private Sub DoShowFileList()
        frmFileList.Show(HistoryList, True)
    End Sub

    ''' <summary>
    ''' Only sets the box's read-only flag. The protect and unprotect menu items are re-enabled to
    ''' match by UpdateMenuVisibility.
    ''' </summary>
    Private Sub DoProtectText()
        TB.ReadOnlyFlag = True
        StandardDialogs.MsgBox.ShowHint(str.SpFileProtected, StandardDialogs.MsgBox.enHintType.hint)
        TB.ShowText()
        UpdateMenuVisibility()
    End Sub

    Private Sub DoUnprotectText()
        TB.ReadOnlyFlag = False
        StandardDialogs.MsgBox.ShowHint(str.SpFileUnprotected, StandardDialogs.MsgBox.enHintType.hint)
        TB.ShowText()
        UpdateMenuVisibility()
    End Sub

    ''' <summary>
    ''' ForbidChanges (set by API files) disables both protect items. Otherwise exactly one of
    ''' protect and unprotect is enabled, depending on ReadOnlyFlag. Save and Close follow the Hide*
    ''' flags of the file. Braille files can only be decontracted, and in the conversational UI
    ''' style plain files can only be contracted.
    ''' </summary>
    Private Sub UpdateMenuVisibility()
        If FParam.ForbidChanges Then
            MI_ProtectText.Enabled = False
            MI_UnprotectText.Enabled = False
        Else
            If TB.ReadOnlyFlag Then
                MI_ProtectText.Enabled = False
                MI_UnprotectText.Enabled = True
            Else
                MI_ProtectText.Enabled = True
                MI_UnprotectText.Enabled = False
            End If
        End If

        MI_FileSave.Enabled = Not FParam.HideSaveFunction
        MI_FileClose.Enabled = Not FParam.HideCloseFunction

        If TB.IsBrailleFile Then
            MI_Grade2Decontract.Enabled = True
            MI_Grade2Contract.Enabled = False
            MI_Grade2_ToggleReadContracted.Enabled = False
            MI_Grade2_ToggleTypeContracted.Enabled = False
        Else
            If Config.UI_Style = Config.enUI_Style.conversational Then
                MI_Grade2Decontract.Enabled = False
                MI_Grade2Contract.Enabled = True
            Else
                MI_Grade2Decontract.Enabled = True
                MI_Grade2Contract.Enabled = True
            End If

            MI_Grade2_ToggleReadContracted.Enabled = False
            MI_Grade2_ToggleTypeContracted.Enabled = False

        End If

        UpdateInputModeVisibility()
    End Sub

    ' Create an empty file of given type
    Private Function CreateNewFile(ByVal data As clsDlgSaveOrNew_data) As Boolean
        ' Returns True when the dialog should be shown again: an invalid name, a file that already
        ' exists, or a removable medium that is not present. When creation itself throws, a
        ' warning is shown and False is returned.
        Dim err_found As Boolean = False
        Dim fullname As String

        Dim isRTF As Boolean = data.filetype.IsRTF()
        Dim isUni As Boolean = data.filetype.IsUnicode()
        Dim writer As FileStream
        ' The name is completed with the extension of the chosen type by create_valid_filename.
        fullname = data.path + create_valid_filename(data.fname, New clsEditorFileType(data.filetype))

        Dim file As FileInfo = Nothing

        Try
            file = New FileInfo(fullname) ' should fail for incorrect path
        Catch ex As Exception
            StandardDialogs.MsgBox.ShowHint(str.FileCreateError, StandardDialogs.MsgBox.enHintType.warning)
            Return True
        End Try

        Dim Medium As String = ""

        If file.Exists Then
            StandardDialogs.MsgBox.ShowHint(str.FileAlreadyExists, StandardDialogs.MsgBox.enHintType.warning)
            err_found = True

        ElseIf Pathes.IsRemovableStorageMedium(fullname, Medium) AndAlso Not Directory.Exists(Medium) Then

            ' Message: ramdisk file cannot be created if storage medium is not installed by user
            Dim msg As String = General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", Medium.Trim("\"c))
            StandardDialogs.MsgBox.ShowHint(msg, StandardDialogs.MsgBox.enHintType.warning)
            err_found = True
        Else
            Try
                If Not Directory.Exists(data.path) Then
                    Directory.CreateDirectory(data.path)
                End If

                writer = file.Create
                file.Refresh() ' mono keeps the state from before Create, and setting attributes would fail
                file.Attributes = IO.FileAttributes.Normal

                ' RTF and UTF-8 files stay empty. Other Unicode files get a UTF-16 byte order
                ' mark: FE FF for big-endian, FF FE for little-endian.
                If Not isRTF And isUni And Not data.filetype.IsUTF8 Then
                    If data.filetype.IsUnicodeBigEndian Then
                        writer.WriteByte(CByte(254))
                        writer.WriteByte(255)
                    Else
                        writer.WriteByte(CByte(255))
                        writer.WriteByte(254)
                    End If
                End If

                writer.Close()
                StandardDialogs.MsgBox.ShowHint(str.FileCreated, StandardDialogs.MsgBox.enHintType.dispensable)

                ' Opens the new empty file as the foreground entry, writable and with speech.
                open_file(fullname, False, True, "")

                ' When the type taken from the new file's name is ANSI but UTF-8 was chosen, the
                ' chosen type replaces it so later saves write UTF-8.
                If data.filetype.IsUTF8 And FParam.filetype.IsANSI Then
                    FParam.filetype = data.filetype
                End If

            Catch
                StandardDialogs.MsgBox.ShowHint(str.FileCreateError, StandardDialogs.MsgBox.enHintType.warning)
            End Try

            ' Runs on success and after a creation error alike, so the current text is always
            ' shown again.
            TB.ShowText()
        End If

        Return err_found
    End Function

    ''' <summary>
    ''' Return codes: 0 saved, 1 the file exists and overwriting was not allowed, 2 the save failed,
    ''' 3 the removable medium is missing. frmFileSaveOrNew_done turns 1 into the overwrite question
    ''' and shows the dialog again for 2 and 3.
    ''' </summary>
    Private Function SaveFile(ByVal data As clsDlgSaveOrNew_data, ByVal OverwriteExistingFile As Boolean) As Int32
        Dim err As Int32 = 0
        Dim save_name As String = create_valid_filename(data.fname + data.ext_info, _
            New clsEditorFileType(data.filetype))

        Dim full_name As String
        Dim ret As Int32

        ' make sure, that path exists:
        Dim medium As String = ""
        If Pathes.IsRemovableStorageMedium(data.path, medium) AndAlso Not Directory.Exists(medium) Then

            ' Message: ramdisk file cannot be saved if storage medium is not installed by user
            Dim msg As String = General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", medium.Trim("\"c))
            StandardDialogs.MsgBox.ShowHint(msg, StandardDialogs.MsgBox.enHintType.warning)
            Return 3

        Else
            ' A missing folder on a removable-medium path is redirected below Pathes.Temp before
            ' it is created.
            If Not Directory.Exists(data.path) Then

                Dim p As String = data.path
                If Pathes.IsRemovableStorageMedium(p, Nothing) Then
                    data.path = Pathes.Temp + data.path
                End If
            End If

            ' A folder that cannot be created is not reported here. The following save_file then
            ' fails and the save-error hint is shown.
            If Not Directory.Exists(data.path) Then
                Try
                    Directory.CreateDirectory(data.path)
                Catch ex As Exception

                End Try
            End If

            full_name = data.path + save_name

            If OverwriteExistingFile = False Then
                If File.Exists(full_name) Then
                    Return 1 ' bitte Ueberschrieben abfragen
                End If
            End If

            ' The file's parameter string is saved along with the text, and open_file reads it
            ' back with ReadParameterString.
            Dim params As String = FParam.GetParameterString()
            ret = TB.save_file(full_name, data.filetype, data.brfSettings, False, params, False)

            ' On success the entry takes the new name and type, so a later plain Save writes to
            ' the same place.
            If ret = 0 Then
                FParam.fullname = full_name
                FParam.filetype = data.filetype

                TB_Editor.Text = full_name
                StandardDialogs.MsgBox.ShowHint(str.FileSaved, StandardDialogs.MsgBox.enHintType.hint)
                AppManager.Notify_FileSaved(FParam.fullname)
                err = 0
            Else
                StandardDialogs.MsgBox.ShowHint(str.FileSaveError, StandardDialogs.MsgBox.enHintType.warning)
                err = 2
            End If

            Return err
        End If
    End Function


    ''' <summary>
    ''' Picks the first name that does not exist yet. The unnumbered name is tried first, and
    ''' numbering then starts at 2: if both the plain name and the "(2)" name exist, "(3)" is used.
    ''' Only an edit window is created; nothing is written to disk.
    ''' </summary>
    Private Sub createDefaultFile()
        Dim ext As clsEditorFileType = EditorSettings.FavFileType
        Dim basename As String = str.DefaultFilePath + str.DefaultFilename
        Dim fullname As String = basename + ext.ext

        Dim i As Int32 = 1
        While System.IO.File.Exists(fullname)
            i += 1
            fullname = basename + " (" + i.ToString + ")" + ext.ext
        End While

        ' HistoryInsert has to come first, because TB and FParam then refer to the new entry.
        HistoryInsert(createEditWindow(fullname), 0)
        TB.IsBrailleFile = ext.IsBraille
        FParam.filetype = ext
        FParam.BRFsettings = New nt.BrailleCoding.BRFparameters

        HistoryRefresh(False)
    End Sub

#End Region

#Region "Obsolete create_, open_and save_file()"

    ''' <summary>
    ''' Does nothing when the type is unchanged. Otherwise it swaps the extension, marks the entry
    ''' forceSaveAs so the next Save opens the Save As dialog, and refreshes the display.
    ''' </summary>
    Friend Sub ChangeFileType(ByVal newType As clsEditorFileType)
        If newType <> FParam.filetype Then
            TB.IsBrailleFile = newType.IsBraille
            FParam.fullname = remove_ext(FParam.fullname) & newType.ext
            FParam.filetype = newType
            FParam.forceSaveAs = True
            HistoryRefresh(False)
        End If
    End Sub

    ''' <summary>
    ''' The new rich edit is placed 20 units below TB_Editor and is 100 high. Its file type is a
    ''' default that callers replace with the real one.
    ''' </summary>
    Private Function createEditWindow(ByVal fullname As String) As clsFParam

        Dim rich As New clsRichEdit_SR( _
            Me, TB_Editor.Left, TB_Editor.Top + 20, TB_Editor.Width, 100)

        Dim fpar As New clsFParam(rich)

        With fpar
            .fullname = fullname
            .filetype = New clsEditorFileType
        End With

        Return fpar
    End Function

    ''' <summary>
    ''' RTF and BRF targets always get their own extension. For other types, an RTF or BRF extension
    ''' in the name is replaced, any other extension is kept, and a missing one is added. An empty
    ''' name becomes the default name. Examples: "a.txt" saved as RTF gives "a" plus the RTF
    ''' extension, and "a.log" saved as text stays "a.log".
    ''' </summary>
    Private Function create_valid_filename(ByVal fname As String, ByVal type As clsEditorFileType) As String
        Dim name As String = remove_ext(fname)
        If name.Length = 0 Then name = str.DefaultFilename

        If type = enEditorFileType.RTF OrElse type = enEditorFileType.BRF Then
            Return name + type.ext
        Else

            Dim ext As String = get_ext(fname)
            Dim t As enEditorFileType = clsEditorFileType.typeFromFilename(fname)
            If t = enEditorFileType.RTF OrElse t = enEditorFileType.BRF Then
                Return name + type.ext

            ElseIf ext <> "" Then

                Return name + "." + ext

            Else
                Return name + type.ext
            End If
        End If
    End Function

    Private Sub open_file(ByVal fname As String, ByVal ReadOnlyFlag As Boolean, _
            Optional ByVal Speak As Boolean = True, Optional ByVal password As String = "")
        ' oeffnet eine Datei und erstellt das Fenster

        Dim brlSettings As New BrailleCoding.BRFparameters
        Dim errcode As Int32

        ' A file that is already open is only brought to the front; it is not read a second time.
        If HistoryJump(fname) Then Exit Sub

        If Not IO.File.Exists(fname) Then
            StandardDialogs.MsgBox.ShowHint(str.SpFileNotFound, StandardDialogs.MsgBox.enHintType.warning)
            Exit Sub
        End If

        ' The file type is taken from the file name alone.
        Dim type As New clsEditorFileType(clsEditorFileType.typeFromFilename(fname))

        Dim file As clsFParam
        Dim metadata As String = ""
        file = createEditWindow(fname)
        file.textbox.IsBrailleFile = type.IsBraille

        ' Wichtig: text-windows nur nach dem Einfuegen in die FileList anzeigen

        errcode = file.textbox.read_file(fname, type, brlSettings, False, metadata, password)

        ' Codes: 0 opened; 2 out of memory; 6 a password is needed; 5 and 7 get their own
        ' messages; every other code is reported as not found. Each failure disposes the rich text
        ' box that was created for the attempt.
        Select Case errcode
            Case 0
                ' The entry is inserted before FParam is written, because FParam reads entry 0.
                HistoryInsert(file, 0)
                FParam.fullname = fname
                FParam.filetype = type
                ' The stored parameter string is used only when the reader did not already supply
                ' metadata itself.
                If Not file.textbox.gotMetadata Then FParam.ReadParameterString(metadata)
                FParam.BRFsettings = brlSettings
                TB.ReadOnlyFlag = ReadOnlyFlag
                TB.IsBrailleFile = type.IsBraille
                HistoryRefresh(Speak)

            Case 2 ' kein Speicher
                file.textbox.RichTextBox.Dispose()
                StandardDialogs.MsgBox.Show(Strings.General.Msg_OutOfMemory, _
                StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)

            Case 6 ' Vor dem Oeffnen verschluesselter Dateien muss das Passwort abgefragt werden
                file.textbox.RichTextBox.Dispose()

                ' The retry in OpenFileNeedsPassword passes the newly typed password, not the one
                ' stored here.
                Dim c As New clsOpenFileParams(fname, ReadOnlyFlag, Speak, password)

                StandardDialogs.InputBox.Show( _
                    str.SpFileNeedsPassword, "", True, _
                    AddressOf OpenFileNeedsPassword, c)

            Case Else
                file.textbox.RichTextBox.Dispose()

                ' Other error: msgbox "Fehler:", "cannot open file!"

                Dim ErrMsg As String = str.SpFileNotFound
                If errcode = 5 Then
                    ErrMsg = str.SpCantOpenDocFile
                ElseIf errcode = 7 Then
                    ErrMsg = str.SpCantExtractTextOf_FILE_.Replace("_FILE_", fname)
                End If

                StandardDialogs.MsgBox.ShowHint(ErrMsg, StandardDialogs.MsgBox.enHintType.warning)
        End Select

    End Sub

#End Region

#Region "Search, edit text, history jump, extras..."

    Private Sub DoCut()
        TB.cut()
        TB.ShowText()
    End Sub
    Private Sub DoCopy()
        TB.copy()
        TB.ShowText()
    End Sub
    Private Sub DoPaste()
        TB.paste()
        TB.ShowText()
    End Sub
    Private Sub DoEditDelete()
        TB.delete()
        TB.ShowText()
    End Sub
    Private Sub DoMarkChar()
        TB.mark_char()
        TB.ShowText()
    End Sub
    Private Sub DoMarkAll()
        TB.mark_all()
        TB.ShowText()
    End Sub

    Private Sub DoSearch()
        DoSearchOrReplace(False)
    End Sub
    Private Sub DoReplace()
        DoSearchOrReplace(True)
    End Sub
    ''' <summary>
    ''' The same data object is reused, so earlier search terms stay filled in. The target box and
    ''' translator are set again on each call because the foreground file may have changed since the
    ''' last search.
    ''' </summary>
    Private Sub DoSearchOrReplace(ByVal replace As Boolean)
        If DlgSearchData Is Nothing Then DlgSearchData = New clsDlgSearchData
        DlgSearchData.Replace = replace
        DlgSearchData.RichEd = TB.RichTextBox
        DlgSearchData.BrlTrans = TB.BrlTranslator
        frmSearchReplace.Show(DlgSearchData)
    End Sub
    ''' <summary>
    ''' Search Again only repeats a plain search. After a replace, or before any search, a hint is
    ''' shown instead.
    ''' </summary>
    Private Sub DoSearchAgain()
        If DlgSearchData Is Nothing OrElse _
            DlgSearchData.Replace Then
            StandardDialogs.MsgBox.ShowHint(str.SearchAgainError, StandardDialogs.MsgBox.enHintType.hint)
            Exit Sub
        End If
        TB.find(DlgSearchData)
        TB.ShowText()
    End Sub
    ''' <summary>
    ''' The bookmark is written to the file's metadata straight away, so it survives without saving
    ''' the text.
    ''' </summary>
    Private Sub DoSetBookmark()
        TB.SetBookmark()
        TB.save_metadata(FParam.fullname)
    End Sub
    Private Sub DoJumpBookmark()
        If TB.JumpToBookmark Then
            TB.ShowText()
            Exit Sub
        End If
        StandardDialogs.MsgBox.ShowHint(str.Sp_NoValidBookmark, StandardDialogs.MsgBox.enHintType.hint)
    End Sub

    Private Sub DoInsertCR()
        TB.insert_line_feed()
        TB.ShowText()
    End Sub
    Private Sub DoInsertPar()
        TB.insert_paragraph_separator()
        TB.ShowText()
    End Sub
    Private Sub DoInsertFF()
        TB.insert_page_separator()
        TB.ShowText()
    End Sub

    ''' <summary>
    ''' Inserts the time with a trailing space and moves the cursor past it. Append mode is passed
    ''' on to insert.
    ''' </summary>
    Private Sub DoInsertTime()

        Dim a As String = DateTime.Time2HMStr(DateTime.GetLocalTime) + " "
        TB.insert(a, EditorSettings.InputMode = EditorSettings.InputModeType.append)
        TB.cursor += a.Length
        TB.ShowText()
    End Sub

    Private Sub DoInsertDate()
        Dim a As String = DateTime.Date2Str(DateTime.GetLocalTime) + " "
        TB.insert(a, EditorSettings.InputMode = EditorSettings.InputModeType.append)
        TB.cursor += a.Length
        TB.ShowText()
    End Sub

    Private Sub DoExtrasBraille()
        frmSettBrl.Show()
    End Sub
    Private Sub DoGrade2Settings(Optional ByVal callback As Grade2Settings.fnCallback = Nothing)
        frmSettGrade2.Show(callback)
    End Sub
    ''' <summary>
    ''' Runs only after the user confirms; the work is done in MBGrade2Contract_done.
    ''' </summary>
    Private Sub DoGrade2Contract()
        StandardDialogs.MsgBox.Show(str.MBContractFile, _
            StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, _
            New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MBGrade2Contract_done))
    End Sub
    Private Sub DoGrade2Decontract()
        StandardDialogs.MsgBox.Show(str.MBDecontractFile, _
            StandardDialogs.MsgBox.enButtons.OKCancel, StandardDialogs.MsgBox.enDefaultBt.BtOK, _
            New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MBGrade2Decontract_done))
    End Sub
    ''' <summary>
    ''' Typing contracted is allowed only while the translator can decontract, the same pairing
    ''' initialize enforces. Otherwise there is just an error beep.
    ''' </summary>
    Private Sub DoChangeTypeContracted()
        If nt.clsGrade2Translator.CanDecontract Then
            If EditorSettings.TypeContracted Then
                EditorSettings.TypeContracted = False
                StandardDialogs.MsgBox.ShowHint(str.SpTypeUncontracted, StandardDialogs.MsgBox.enHintType.hint)
            Else
                EditorSettings.TypeContracted = True
                StandardDialogs.MsgBox.ShowHint(str.SpTypeContracted, StandardDialogs.MsgBox.enHintType.hint)
            End If
            TB.ShowText()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
    End Sub
    Private Sub DoChangeReadContracted()
        If nt.clsGrade2Translator.CanContract Then
            If EditorSettings.ReadContracted Then
                EditorSettings.ReadContracted = False
                StandardDialogs.MsgBox.ShowHint(str.SpReadUncontracted, StandardDialogs.MsgBox.enHintType.hint)
            Else
                EditorSettings.ReadContracted = True
                StandardDialogs.MsgBox.ShowHint(str.SpReadContracted, StandardDialogs.MsgBox.enHintType.hint)
            End If
            TB.ShowText()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
    End Sub
    Private Sub DoBRFSettings()
        If frmBRFsettings Is Nothing Then frmBRFsettings = New BRF
        frmBRFsettings.Show()
    End Sub

    ''' <summary>
    ''' Percent uses integer division of cursor by length. Example: cursor 250 of 1000 gives 25, and
    ''' an empty text gives 0. With SpeechOnly set, the method returns before the dialog is shown.
    ''' </summary>
    Private Sub DoShowPosition(ByVal SpeechOnly As Boolean)
        Dim slong As Boolean = True
        If Not slong Then Exit Sub


        Dim pProz, pCur As Int32

        If TB.length <= 0 Then
            pProz = 0
        Else
            pProz = 100 * TB.cursor \ TB.length
        End If
        pCur = TB.cursor
        Dim ptxt As String = str.MBSpCurpos.Replace("_PERCENT_", pProz.ToString).Replace("_POSITION_", pCur.ToString)

        If SpeechOnly Then
            Exit Sub
        End If

        Dim data As New Position.PositionData


        data.percent = pProz
        data.pos = pCur
        ' GetPositionDetails fills page, line and column through its ByRef arguments.
        TB.RichTextBox.GetPositionDetails(data.pos, data.page, data.line, data.column)

        DlgPosition.Show(data)
    End Sub

    Private Sub DoShowMemory()
        Dim kb As Int32 = TB.RichTextBox.GetFreeRamKB
        Dim msg As String = Strings.General.Msg_AvailableMemory.Replace("_X_", kb.ToString)
        StandardDialogs.MsgBox.Show(msg, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
    End Sub

    ''' <summary>
    ''' While the earlier question is still open, suspend is refused. Otherwise every file that
    ''' needs it gets a fresh backup: the old backup is deleted first, and the new one has a
    ''' timestamped name. If any backup fails, suspend is refused and the user is asked whether to
    ''' continue.
    ''' </summary>
    Private Sub Tempfile_SaveOnSuspend(ByRef DenySuspend As Boolean)
        ' save all files to temp dir

        If Flag_MsgBoxPending Then
            DenySuspend = True
            Exit Sub
        End If

        Dim ErrCount As Int32 = 0

        For Each fp As clsFParam In HistoryList
            If Tempfile_NeedSaving(fp) Then

                If fp.TempFileName <> "" Then
                    Try
                        File.Delete(fp.TempFileName)
                    Catch ex As Exception

                    End Try
                    fp.TempFileName = ""
                End If

                fp.TempFileName = GetTempFileName(fp)

                If Not Directory.Exists(IO.Path.GetDirectoryName(fp.TempFileName)) Then
                    Try
                        Directory.CreateDirectory(IO.Path.GetDirectoryName(fp.TempFileName))

                    Catch ex As Exception

                    End Try
                End If

                Dim errcode As Int32 = _
                fp.textbox.save_file(fp.TempFileName, fp.filetype, fp.BRFsettings, False, fp.GetParameterString(), True)

                ' A nonzero save code converts to True and counts as a failure.
                If errcode Then ErrCount += 1
            End If
        Next

        If ErrCount > 0 Then
            Dim msg As String = str.MBSleepWithoutSaving.Replace("_PATH_", EditorSettings.FilePath_SuspendBackup)
            Flag_MsgBoxPending = True
            DenySuspend = True
            StandardDialogs.MsgBox.Show(msg, StandardDialogs.MsgBox.enButtons.YesNo, _
                                        StandardDialogs.MsgBox.enDefaultBt.BtYes, _
                                        New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MsgBoxDone))
        End If
    End Sub

    ''' <summary>
    ''' Any answer other than Yes calls SwitchOn(False). The flag is cleared in every case, so the
    ''' next suspend request is tried again.
    ''' </summary>
    Private Sub MsgBoxDone(ByVal result As DialogResult)
        If result <> Windows.Forms.DialogResult.Yes Then
            AppManager.SwitchOn(False)
        End If

        Flag_MsgBoxPending = False
    End Sub

    Private Sub Tempfile_DeleteOnClose(ByVal fp As clsFParam)
        If fp.TempFileName <> "" Then
            Try
                File.Delete(fp.TempFileName)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Skips files that are not marked opened, files unchanged since they were loaded, and files
    ''' unchanged since their last backup.
    ''' </summary>
    Private Function Tempfile_NeedSaving(ByVal fp As clsFParam) As Boolean
        If fp.opened = False Or fp.textbox.original_state = True Then
            Return False
        End If

        If fp.textbox.RichTextBox.orig_state_tempfile Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The name is the backup folder, then the date and time as yyyyMMdd_HHmmss_, then a counter
    ''' with an underscore if needed, then the file's own name. The first try has no counter; after
    ''' that 1_, 2_ and so on are inserted until no file of that name exists.
    ''' </summary>
    Private Function GetTempFileName(ByVal fp As clsFParam) As String
        Dim fullname As String
        Dim t As System.DateTime
        Dim i As Int32

        i = 0
        t = DateTime.GetLocalTime()

        Do
            fullname = EditorSettings.FilePath_SuspendBackup & _
               t.Year.ToString("0000") & t.Month.ToString("00") & _
            t.Day.ToString("00") & "_" & _
            t.Hour.ToString("00") & t.Minute.ToString("00") & _
            t.Second.ToString("00") & "_"

            If i > 0 Then
                fullname = fullname & i.ToString & "_"
            End If

            fullname = fullname & System.IO.Path.GetFileName(fp.fullname)
            i += 1
        Loop While File.Exists(fullname)

        Return fullname
    End Function

    ''' <summary>
    ''' Takes the cursor's page, and the page count from the position details at the end of the
    ''' text. The print dialog then pulls the text through Print_GetText.
    ''' </summary>
    Private Sub print()
        Dim column, page As Int32
        Dim hasmarker As Boolean

        hasmarker = TB.HasMarkedText()

        If FParam.filetype = enEditorFileType.BRF Then

        End If

        Dim lineIdx_cursor As Int32

        TB.RichTextBox.GetPositionDetails(TB.cursor, page, lineIdx_cursor, column)

        Dim cpLast As Int32 = TB.length
        Dim NbOfPages As Int32

        TB.RichTextBox.GetPositionDetails(cpLast, NbOfPages, lineIdx_cursor, column)

        StandardDialogs.PrintText.Show(hasmarker, NbOfPages, page, AddressOf Print_GetText)
    End Sub

    ''' <summary>
    ''' Page -1 means the marked text, and the two values from GetMarker are used as start and
    ''' count. Otherwise the range runs from the start of the page to the start of the next page. In
    ''' clipboard mode the whole range is copied and "" is returned.
    ''' </summary>
    Private Function Print_GetText(ByVal page As Integer, ByVal block As Integer, _
        ByVal blocksize As Integer, ByRef UseClipboard As Boolean, ByRef position As Integer) As String

        Dim pa, ma As Int32

        If page = -1 Then ' Marked text
            TB.GetMarker(ma, pa)
        Else
            ma = TB.RichTextBox.GetPosition(page, 1, 1)
            pa = TB.RichTextBox.GetPosition(page + 1, 1, 1) - ma
        End If


        If UseClipboard Then
            position = ma
            TB.RichTextBox.CopyToClipboard(ma, ma + pa)
            Return ""
        Else
            ' Returns block number block of size blocksize. Example: a range starting at 1000 with
            ' 2500 characters and blocksize 1000 gives, for block 2, start 3000 and 500
            ' characters. Block 3 gives "", which marks the end.
            ma += block * blocksize
            pa -= block * blocksize
            If pa > blocksize Then pa = blocksize

            position = ma

            If pa > 0 Then
                Return TB.RichTextBox.GetText(ma, pa)
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Only Yes opens the file; every other result is ignored.
    ''' </summary>
    Private Sub frmFileOpen_done(ByVal result As System.Windows.Forms.DialogResult, _
        ByVal openReadonly As Boolean, ByVal fullname As String)
        Select Case result
            Case Windows.Forms.DialogResult.Yes
                open_file(fullname, openReadonly)
        End Select
    End Sub

#Region "File list menu functions"

    ''' <summary>
    ''' Yes saves first. Read-only types, files marked forceSaveAs and paths on a missing removable
    ''' medium go through Save As with close-after. All other files are saved in place and closed
    ''' only if the save succeeds. No closes without saving. Any other answer keeps the file open.
    ''' </summary>
    Private Sub MBFileClose_done(ByVal result As System.Windows.Forms.DialogResult)
        Select Case result
            Case Windows.Forms.DialogResult.Yes


                If FParam.filetype.isReadOnly Then
                    StandardDialogs.MsgBox.ShowHint(str.MustSaveAsOtherType, StandardDialogs.MsgBox.enHintType.warning)
                    FileSaveOrNew(False, True)
                ElseIf FParam.forceSaveAs Then
                    FileSaveOrNew(False, True)
                Else
                    Dim path, name As String
                    path = parent_path(FParam.fullname)
                    name = filename(FParam.fullname)

                    Dim medium As String = ""

                    If Pathes.IsRemovableStorageMedium(path, medium) AndAlso Not Directory.Exists(medium) Then

                        ' Message: ramdisk file cannot be saved if storage medium is not installed by user
                        Dim msg As String = General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", medium.Trim("\"c))
                        StandardDialogs.MsgBox.ShowMessage(msg, StandardDialogs.MsgBox.enMessageType.warning)

                        ' Alternative: Let user choose another filename and path!
                        FileSaveOrNew(False, True)
                    Else
                        ' Uses the same Temp redirection and silent folder creation as SaveFile.
                        If Not Directory.Exists(path) Then

                            Dim p As String = path
                            If Pathes.IsRemovableStorageMedium(p, Nothing) Then
                                path = Pathes.Temp & path
                            End If
                        End If

                        If Not Directory.Exists(path) Then
                            Try
                                Directory.CreateDirectory(path)
                            Catch ex As Exception

                            End Try
                        End If

                        ' The separator is added back between the folder and the file name, as
                        ' GetSaveOrNewData does.
                        Dim full As String = path & "\" & name
                        Dim params As String = FParam.GetParameterString()
                        Dim err As Int32 = TB.save_file(full, FParam.filetype, FParam.BRFsettings, False, params, False)

                        If err = 0 Then
                            AppManager.Notify_FileSaved(full)
                            HistoryRemove(FParam)
                        Else
                            StandardDialogs.MsgBox.ShowHint(str.FileSaveError, StandardDialogs.MsgBox.enHintType.warning)
                            TB.ShowText()
                        End If
                    End If
                End If

            Case Windows.Forms.DialogResult.No
                HistoryRemove(FParam)

            Case Else
                TB.ShowText()
        End Select
    End Sub

    ''' <summary>
    ''' Index 0 is already the foreground file, so only a higher index moves a file forward. Zero or
    ''' below just shows the text again.
    ''' </summary>
    Private Sub frmFileList_done(ByVal ListIndex As Integer)
        If ListIndex > 0 Then
            HistoryJump(HistoryList(ListIndex))
        Else
            TB.ShowText()
        End If
    End Sub


#End Region

    ''' <summary>
    ''' ShowMeAgain tells the dialog whether to stay open. For New it follows the result of
    ''' CreateNewFile. For Save As a successful save clears forceSaveAs and performs any pending
    ''' close, an existing file starts the overwrite question, and errors 2 and 3 keep the dialog
    ''' open.
    ''' </summary>
    Private Sub frmFileSaveOrNew_done(ByVal data As clsDlgSaveOrNew_data, ByRef ShowMeAgain As Boolean)
        ShowMeAgain = False
        Dim save_ret As Int32 = 0

        If data.result <> Windows.Forms.DialogResult.OK Then
            TB.ShowText()
            Exit Sub
        End If

        If data.TypeNewFile Then
            ShowMeAgain = CreateNewFile(data)
            Exit Sub
        End If

        save_ret = SaveFile(data, False)

        If save_ret = 0 Then
            FParam.forceSaveAs = False
            If FParam.closeAfterSaveAs Then
                DoFileClose()
            Else
                TB.ShowText()
            End If

        ElseIf save_ret = 1 Then
            SaveAsData = data
            StandardDialogs.MsgBox.Show(str.MBOverwriteFile, StandardDialogs.MsgBox.enButtons.YesNo, _
                StandardDialogs.MsgBox.enDefaultBt.no, _
                New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MB_OverwriteFile_done))
            ShowMeAgain = False

        ElseIf save_ret = 3 Then ' Medium not available: select new file
            ShowMeAgain = True
        Else
            ShowMeAgain = True

        End If
    End Sub

    ''' <summary>
    ''' Only Yes repeats the save, with overwriting allowed; the text is shown again in every case.
    ''' </summary>
    Private Sub MB_OverwriteFile_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.Yes Then SaveFile(SaveAsData, True)
        TB.ShowText()
    End Sub

    ''' <summary>
    ''' Only Yes continues. Replace opens the replace dialog starting at the current cursor; a plain
    ''' search runs find right away.
    ''' </summary>
    Private Sub frmSearchReplace_done(ByVal data As clsDlgSearchData)
        If data.result <> Windows.Forms.DialogResult.Yes Then
            TB.ShowText()
            Exit Sub
        End If
        If data.Replace Then
            frmReplace.Show(data, TB.cursor)
        Else
            TB.find(data)
            TB.ShowText()
        End If
    End Sub
    ''' <summary>
    ''' A negative LastFoundPos leaves the cursor where it is.
    ''' </summary>
    Private Sub frmReplace_done(ByVal result As System.Windows.Forms.DialogResult, ByVal LastFoundPos As Integer)
        If LastFoundPos >= 0 Then TB.cursor = LastFoundPos

        If result = Windows.Forms.DialogResult.OK Then
            StandardDialogs.MsgBox.ShowHint(str.ReplaceFinished, StandardDialogs.MsgBox.enHintType.hint)
        End If

        TB.ShowText()
    End Sub
    ''' <summary>
    ''' The deletion uses the unit and direction stored when the question was asked.
    ''' </summary>
    Private Sub frmMBAskIfDelete_done(ByVal result As System.Windows.Forms.DialogResult)
        If result <> Windows.Forms.DialogResult.Yes Then
            TB.ShowText()
        Else
            Dim data As clsRTB_AskIfDeleteData = DirectCast(RTB_AskIfDelete_Cookie, clsRTB_AskIfDeleteData)
            TB.DeleteUnit(data.unit, data.dir)
        End If
    End Sub
    Private Sub frmSettBrl_done(ByVal result As System.Windows.Forms.DialogResult)
        Select Case result
            Case Windows.Forms.DialogResult.OK

            Case Windows.Forms.DialogResult.Cancel

        End Select
    End Sub


    ''' <summary>
    ''' Enables the contract items from the translator first; UpdateMenuVisibility then restricts
    ''' them for the foreground file.
    ''' </summary>
    Private Sub frmSettGrade2_done(ByVal result As System.Windows.Forms.DialogResult)
        Select Case result
            Case Windows.Forms.DialogResult.OK

                MI_Grade2Contract.Enabled = nt.clsGrade2Translator.CanContract
                MI_Grade2Decontract.Enabled = nt.clsGrade2Translator.CanDecontract
                UpdateMenuVisibility()
            Case Windows.Forms.DialogResult.Cancel

        End Select
    End Sub
    ''' <summary>
    ''' Codes from Grade2ConvertFile: 0 converted, 1 file is read-only, 2 error beep.
    ''' </summary>
    Private Sub MBGrade2Contract_done(ByVal result_obj As Windows.Forms.DialogResult)

        Dim err As Int32 = 0

        Select Case result_obj
            Case Windows.Forms.DialogResult.OK
                Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
                err = TB.Grade2ConvertFile(False)
                Audio.BusyBeep_Stop(False)

                Select Case err
                    Case 0
                        StandardDialogs.MsgBox.ShowHint(str.FileContracted, StandardDialogs.MsgBox.enHintType.hint)
                    Case 1
                        StandardDialogs.MsgBox.ShowHint(str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.warning)
                    Case 2
                        Audio.beep(Audio.enBeep.err, False)
                End Select
            Case Windows.Forms.DialogResult.Cancel

        End Select
    End Sub
    ''' <summary>
    ''' After decontracting a Braille file, the file becomes RTF through ChangeFileType, which also
    ''' forces Save As for the next save.
    ''' </summary>
    Private Sub MBGrade2Decontract_done(ByVal result_obj As Windows.Forms.DialogResult)
        Dim err As Int32 = 0

        Select Case result_obj
            Case Windows.Forms.DialogResult.OK

                Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
                err = TB.Grade2ConvertFile(True)
                Audio.BusyBeep_Stop(False)

                Select Case err
                    Case 0
                        If TB.IsBrailleFile Then
                            ChangeFileType(CType(enEditorFileType.RTF, clsEditorFileType))
                            UpdateMenuVisibility()
                        End If
                        StandardDialogs.MsgBox.ShowHint(str.FileDecontracted, StandardDialogs.MsgBox.enHintType.hint)
                    Case 1
                        StandardDialogs.MsgBox.ShowHint(str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.warning)
                    Case 2
                        Audio.beep(Audio.enBeep.err, False)
                End Select

            Case Windows.Forms.DialogResult.Cancel

        End Select
    End Sub

    Private Sub MBShowPosition_done(ByVal result_obj As Windows.Forms.DialogResult)
    End Sub

#End Region

    ''' <summary>
    ''' Percent maps to a character offset plus one. Example: 50 percent of 1000 gives 501; of 333
    ''' it gives 167.5, which CInt rounds to 168. The none case keeps the current cursor.
    ''' </summary>
    Private Sub DlgPosition_done(ByVal ChangedPar As Position.enChangedPar, ByVal data As Position.PositionData) Handles DlgPosition.done
        Dim newPos As Int32 = TB.cursor
        Select Case ChangedPar
            Case Position.enChangedPar.none
            Case Position.enChangedPar.position
                newPos = data.pos

            Case Position.enChangedPar.percent
                newPos = CInt(data.percent * (TB.length / 100) + 1)

            Case Position.enChangedPar.PageLineColumn
                newPos = TB.RichTextBox.GetPosition(data.page, data.line, data.column)
        End Select

        TB.JumpToPosition(newPos)
    End Sub

    ''' <summary>
    ''' Cancel ends the attempt. Otherwise open_file runs again with the typed password; if it
    ''' reports code 6 again, the prompt comes back through the same path.
    ''' </summary>
    Private Sub OpenFileNeedsPassword(ByVal ret As Windows.Forms.DialogResult, ByVal input As String, ByRef cookie As Object)
        If ret <> Windows.Forms.DialogResult.OK Then Exit Sub

        If cookie Is Nothing OrElse Not TypeOf (cookie) Is clsOpenFileParams Then Exit Sub

        Dim p As clsOpenFileParams = DirectCast(cookie, clsOpenFileParams)
        open_file(p.fname, p.readOnlyFlag, p.speakFlag, input)

    End Sub

#Region "Manager-Events"

    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        ShowMe()
    End Sub

    ''' <summary>
    ''' The list is wrapped in commas so only whole entries match: if it were "txt,rtf", then
    ''' ",rtf," matches, while a partial extension such as "tx" does not.
    ''' </summary>
    Private Sub AppManager_On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As System.Collections.ArrayList, ByRef consumed As Boolean) Handles AppManager.On_FileOffered
        Dim ext As String = get_ext(SelectedFile).ToLower
        Dim supported_ext As String = "," & clsEditorFileType.AllowedExtensions & ","
        If supported_ext.IndexOf("," & ext & ",") < 0 Then Exit Sub
        consumed = True

        Me.Visible = True
        Me.BringToFront()

        open_file(SelectedFile, False)
    End Sub

    ''' <summary>
    ''' A long press of S1 is consumed here: the device is switched on, the editor is shown, and an
    ''' open menu is asked to report its state.
    ''' </summary>
    Private Sub AppManager_On_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        If ie.DeviceKeyString = "S1" AndAlso ie.IsPressedLong() Then

            consumed = True
            AppManager.SwitchOn(False)
            ShowMe()
            If FormReader.MenuOpened Then FormReader.GotInfo()
        End If
    End Sub

    Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
        Tempfile_SaveOnSuspend(deny)
    End Sub

#End Region

#Region "FormReader Events"

    ''' <summary>
    ''' Only these two key combinations are handled here; Consumed goes back to False for every
    ''' other key so it is passed on.
    ''' </summary>
    Private Sub FormReader_ON_DeviceKey(ByVal c As FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        Consumed = True
        Select Case ie.DeviceKeyString
            Case "B9123456"
                DoMarkAll()
            Case "B914"
                DoMarkChar()
            Case Else
                Consumed = False
        End Select
    End Sub

    Private Sub FormReader_ON_MenuOpened() Handles FormReader.ON_MenuOpened
    End Sub

    Private Sub FormReader_ON_MenuClosed(ByVal manually As Boolean) Handles FormReader.ON_MenuClosed
        If manually Then
        End If
    End Sub

#End Region

#Region "API exports"

    ''' <summary>
    ''' Lets other modules reach editor files. A FileParameters handle and its clsFParam point to
    ''' each other through Fparams and Cookie, and Cookie being set is how the editor recognizes
    ''' files owned by a client.
    ''' </summary>
    Public Class API

        Public Class FileParameters
            ''' <summary>
            ''' Becomes Nothing once the file is closed or released, and Status then reports closed.
            ''' </summary>
            Friend Fparams As clsFParam

            Public Function FullName() As String
                If Fparams Is Nothing Then Return ""
                Return Fparams.fullname
            End Function

            ''' <summary>
            ''' Saves the file to a temporary file in the working directory, in RTF or Unicode text,
            ''' and reads it back as UTF-16. Any read error returns "".
            ''' </summary>
            Public Function GetText(ByVal format As API.FileFormat) As String
                Dim target_file_type As clsEditorFileType
                If format = API.FileFormat.RTF Then
                    target_file_type = New clsEditorFileType(enEditorFileType.RTF)
                Else
                    target_file_type = New clsEditorFileType(enEditorFileType.UnicodeText)
                End If

                If System.IO.File.Exists(TempfileTXT) Then _
                    System.IO.File.Delete(TempfileTXT)

                Dim Err As Int32 = Fparams.textbox.save_file(TempfileTXT, target_file_type, Nothing, False, "", False)

                Dim text As String = ""

                Try
                    Dim FS As New FileStream(TempfileTXT, FileMode.Open)
                    Dim sr As New StreamReader(FS, System.Text.Encoding.Unicode)

                    text = sr.ReadToEnd
                    sr.Close()
                    FS.Close()

                    File.Delete(TempfileTXT)
                Catch ex As Exception

                End Try

                Return text
            End Function

            Enum enFileStatus
                foreground
                background
                closed
            End Enum
            ''' <summary>
            ''' Foreground means this handle's entry is entry 0 of the editor's HistoryList.
            ''' </summary>
            Public ReadOnly Property Status() As enFileStatus
                Get
                    If Fparams Is Nothing Then Return enFileStatus.closed
                    If Fparams Is MyInstance.FParam Then Return enFileStatus.foreground
                    Return enFileStatus.background
                End Get
            End Property

            ''' <summary>
            ''' A background file is first moved to the front with HistoryJump; a closed file
            ''' returns False.
            ''' </summary>
            Public Function Show() As Boolean
                Select Case Status
                    Case enFileStatus.closed
                        Return False
                    Case enFileStatus.foreground
                        MyInstance.Visible = True
                        MyInstance.BringToFront()
                        Return True
                    Case enFileStatus.background
                        MyInstance.HistoryJump(Fparams)

                        MyInstance.Visible = True
                        MyInstance.BringToFront()
                        Return True
                End Select
            End Function

            ''' <summary>
            ''' Creates the link in both directions, so HistoryRemove and FreeFile can later break
            ''' it from either side.
            ''' </summary>
            Friend Sub New(ByVal fp As clsFParam)
                Fparams = fp
                fp.Cookie = Me
            End Sub
        End Class

        Enum FileFormat
            RTF
            TXT
        End Enum
        ''' <summary>
        ''' Relative names, so these files are created in the current working directory.
        ''' </summary>
        Private Shared TempfileTXT As String = "__EditorTemp.txt"
        Private Shared TempfileRTF As String = "__EditorTemp.rtf"

        ''' <summary>
        ''' Set only during CreateFile's open_file call. The foreground event is therefore raised
        ''' once, from the later HistoryRefresh, when the handle already exists.
        ''' </summary>
        Private Shared IgnoreForegroundFileChange As Boolean = False

        ''' <summary>
        ''' Rejects Nothing, items that already have a parent, and items already in Extras. When
        ''' adding or localizing throws, the function ends with its default result of False.
        ''' </summary>
        Shared Function InsertMenuItem(ByVal menuitem As MenuItem, ByVal XMLfileName As String, ByVal Sectionname As String) As Boolean
            If MyInstance Is Nothing Then Return False
            If menuitem Is Nothing OrElse Not menuitem.Parent Is Nothing Then Return False
            If MyInstance.MI_Extras.MenuItems.Contains(menuitem) Then Return False
            Try
                MyInstance.MI_Extras.MenuItems.Add(menuitem)
                MyInstance.FormReader.LocalizeAdditionalMenu(menuitem, XMLfileName, Sectionname)
                Return True
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the foreground file has no client handle.
        ''' </summary>
        Shared Function GetForegroundFile() As FileParameters
            If MyInstance Is Nothing Then Return Nothing
            Return CType(MyInstance.FParam.Cookie, FileParameters)
        End Function


        ' Create a new file in temporary directory and open it as readonly file
        ' The user can change text but not save it!
        Shared Function NewFile(ByVal FullName As String, ByVal format As API.FileFormat, ByVal text As String, _
                                ByVal OpenReadonly As Boolean, ByVal ForbidChanges As Boolean) As FileParameters
            ' Writes the text as UTF-16 to a temporary file, opens it through CreateFile under the
            ' display name FullName, and deletes the temporary file once open_file has read it.
            If MyInstance Is Nothing Then Return Nothing

            Dim tmpFilename As String = ""
            Select Case format
                Case API.FileFormat.RTF
                    tmpFilename = TempfileRTF
                Case API.FileFormat.TXT
                    tmpFilename = TempfileTXT
            End Select

            Dim fs As New FileStream(tmpFilename, FileMode.Create)
            Dim sw As New StreamWriter(fs, System.Text.Encoding.Unicode)
            sw.Write(text.ToCharArray)
            sw.Close()
            fs.Close()

            Dim editor_file As FileParameters = CreateFile(tmpFilename, FullName, OpenReadonly, ForbidChanges)
            File.Delete(tmpFilename)
            Return editor_file
        End Function

        ''' <summary>
        ''' Saves the original as RTF to a temporary file and opens it as a new editable file. Lines
        ''' are then wrapped to MaxLineLength and prefixed with LineTag, Header is put in front, and
        ''' the cursor goes to the start.
        ''' </summary>
        Shared Function CreateAnswerFile(ByVal OrigFile As FileParameters, ByVal FullName As String, _
                                         ByVal Header As String, ByVal LineTag As String, ByVal MaxLineLength As Int32) As FileParameters
            If File.Exists(TempfileRTF) Then File.Delete(TempfileRTF)

            Dim Err As Int32 = OrigFile.Fparams.textbox.save_file(TempfileRTF, New clsEditorFileType(enEditorFileType.RTF), Nothing, False, "", False)


            Dim editor_file As FileParameters = CreateFile(TempfileRTF, FullName, OpenReadonly:=False, ForbidChanges:=False)
            File.Delete(TempfileRTF)

            Dim AnswerFile As clsRichEdit_SR = editor_file.Fparams.textbox

            Dim idx1, lineStart, idx2, len As Int32
            idx1 = 0
            If MaxLineLength > 0 Or LineTag <> "" Then
                Do While idx1 < AnswerFile.RichTextBox.TextLength
                    AnswerFile.RichTextBox.LineLimits(idx1, lineStart, idx2)
                    ' Length includes the line's last character, which is why 1 is added.
                    len = idx2 - lineStart + 1
                    If MaxLineLength > 0 AndAlso len > MaxLineLength Then
                        Dim text As String = AnswerFile.RichTextBox.GetText(lineStart, MaxLineLength)

                        ' Breaks right after the last word-break character within the limit.
                        ' Example: with limit 10 and the last break at index 5, a line break goes
                        ' in at index 6. With no break character, the line is cut hard at the
                        ' limit.
                        Err = text.LastIndexOfAny(word_break_chars.ToCharArray)
                        If Err < 0 Then Err = MaxLineLength Else Err += 1

                        AnswerFile.RichTextBox.Insert_Text(lineStart + Err, vbCr)
                        idx1 = lineStart + Err + 1
                    Else
                        idx1 = idx2 + 1
                    End If

                    ' Inserting the tag shifts the rest of the text, so idx1 is moved on by the
                    ' tag length.
                    AnswerFile.RichTextBox.Insert_Text(lineStart, LineTag)
                    idx1 += LineTag.Length
                Loop
            End If
            AnswerFile.RichTextBox.Insert_Text(0, Header)
            AnswerFile.cursor = 0
            Return editor_file
        End Function

        ''' <summary>
        ''' Attaches a handle to the current foreground file only when no client owns it yet;
        ''' otherwise returns Nothing. always=True raises the event even though the foreground entry
        ''' did not change.
        ''' </summary>
        Shared Function OccupyForegroundFile() As FileParameters
            If GetForegroundFile() Is Nothing Then
                Dim f As New FileParameters(MyInstance.FParam)
                RaiseEvent_ForegroundFileChanged(True)
                Return f
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Unlinks the handle but leaves the file open in the editor as an ordinary file.
        ''' </summary>
        Shared Function FreeFile(ByVal EditedFile As FileParameters) As Boolean
            If EditedFile.Status = FileParameters.enFileStatus.closed Then Return False

            EditedFile.Fparams.Cookie = Nothing
            EditedFile.Fparams = Nothing
            RaiseEvent_ForegroundFileChanged(True)
            Return True
        End Function

        ''' <summary>
        ''' Closes without asking to save. HistoryRemove raises On_FileClosed for this handle.
        ''' </summary>
        Shared Function CloseFile(ByVal EditedFile As FileParameters) As Boolean
            If EditedFile.Status = FileParameters.enFileStatus.closed Then Return False

            MyInstance.HistoryRemove(EditedFile.Fparams, False)
            Return True
        End Function


#Region "API Events"

        Public Delegate Sub On_ForegroundFileChangedEventHandler(ByVal File As FileParameters)
        Public Delegate Sub On_FileClosedEventHandler(ByVal File As FileParameters)

        Public Delegate Sub Menu_FileClose_ClickEventHandler(ByVal File As FileParameters, ByRef Handled As Boolean)

        Public Shared Event On_ForegroundFileChanged As On_ForegroundFileChangedEventHandler
        Public Shared Event On_FileClosed As On_FileClosedEventHandler
        Public Shared Event Menu_FileClose_Click As Menu_FileClose_ClickEventHandler

#End Region

#Region "Accessing events"

        ''' <summary>
        ''' The Static LastForeground suppresses repeat events for the same entry unless always is
        ''' set. The argument is Nothing when the new foreground file has no client handle.
        ''' </summary>
        Friend Shared Sub RaiseEvent_ForegroundFileChanged(Optional ByVal always As Boolean = False)
            If IgnoreForegroundFileChange Then Exit Sub
            Static LastForeground As clsFParam = Nothing
            Dim fp As clsFParam = MyInstance.FParam

            If fp Is LastForeground And Not always Then Exit Sub

            LastForeground = fp
            RaiseEvent On_ForegroundFileChanged(GetForegroundFile())
        End Sub

        Friend Shared Sub RaiseEvent_FileClosed(ByVal fp As FileParameters)
            RaiseEvent On_FileClosed(fp)
        End Sub

        ''' <summary>
        ''' Handled is passed ByRef, so any handler that sets it True stops the editor's own close.
        ''' </summary>
        Friend Shared Sub RaiseEvent_MI_FileClose_Click(ByVal fp As FileParameters, ByRef Handled As Boolean)
            RaiseEvent Menu_FileClose_Click(fp, Handled)
        End Sub

#End Region

#Region "Private functions"
        ' Create a new file with given name in
        ' and open it
        Private Shared Function CreateFile(ByVal Sourcefile As String, ByVal NewName As String, ByVal OpenReadonly As Boolean, ByVal ForbidChanges As Boolean) As FileParameters

            ' Shows the editor, opens the source file with foreground events suppressed, then
            ' renames the entry to NewName so the display name differs from the temporary source.
            ' It attaches the handle, applies ForbidChanges, hides Save while keeping Close, and
            ' refreshes; that refresh raises the foreground event for the new handle.
            MyInstance.Visible = True
            MyInstance.BringToFront()

            IgnoreForegroundFileChange = True
            MyInstance.open_file(Sourcefile, OpenReadonly, False, "")
            IgnoreForegroundFileChange = False

            MyInstance.FParam.fullname = NewName


            Dim file As New FileParameters(MyInstance.FParam)
            file.Fparams.ForbidChanges = ForbidChanges
            file.Fparams.HideSaveFunction = True
            file.Fparams.HideCloseFunction = False
            MyInstance.HistoryRefresh(True)

            Return file
        End Function

#End Region

    End Class

#End Region
End Class
