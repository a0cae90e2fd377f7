' Implements a file manager window over one list box that shows local folders, zip contents and
' FTP or Dropbox accounts, and offers open, delete, cut/copy/paste, rename, properties, search,
' bookmarks, filter/sort settings and zip/unzip. Menu handlers call Do* routines, which take the
' marked items, or the selected item when nothing is marked, and either act at once or open a
' dialog whose done-callback finishes the work. Pasting runs one item at a time: CutCopyList is
' consumed from the front, each item moves to PasteList, and CheckForPendingCommands drives the
' next step while PendingCommand is paste, pausing whenever an overwrite or password question is
' open. Zip jobs run through oZip, whose events fill ZipProgress for the progress dialog. Dialog
' forms are created lazily, with their done handlers attached once.
Imports nt
Imports nt.FormReader
Imports nt.FormReader.clsFileListBox
Imports nt.StandardDialogs
Imports nt.Tools

''' <summary>
''' Form whose designer part supplies FileList and the MI_ menu items; all state lives in instance
''' fields except the shared string table str.
''' </summary>
Public Class FileManager

    ''' <summary>
    ''' MyNew must run after InitializeComponent, because it localizes controls and wraps FileList,
    ''' which exist only once the designer code has built them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist f黵 den Windows Form-Designer erforderlich.
        InitializeComponent()

        'F黦en Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu
        MyNew()
    End Sub

    ''' <summary>
    ''' Default English texts for every message shown here; LocalizeStrings in MyNew overwrites
    ''' these public fields from FileManager.xml, so renaming a field loses its translation.
    ''' Placeholders such as _X_, _FILENAME_ or _FTP_ACCOUNT_ are filled by callers with
    ''' String.Replace and must stay spelled exactly as those calls expect.
    ''' </summary>
    Friend Class FileManager_Strings
        ''' <summary>
        ''' Used by find_copyname: _X_ becomes a single space for the first copy and " (n) " for
        ''' later ones, so the default text gives "copy of name", then "copy (2) of name".
        ''' </summary>
        Public copy_X_of As String = "copy_X_of"

        Public MsgBoxAskOverwriteFile As String = "overwrite file _FILENAME_ ?"
        Public MsgBoxAskOverwriteProtectedFile As String = "overwrite protected file _FILENAME_ ?"
        Public MsgBoxAskOverwriteFolder As String = "Folder _FOLDERNAME_ already exists. Files with same name will be overwritten. Overwrite?"
        ''' <summary>
        ''' Filled by DoDelete with the counts from GetDeleteList; _BYTES_ sums file lengths only,
        ''' and folders add nothing.
        ''' </summary>
        Public MsgBoxAskDelete As String = "delete? _FILES_ files in _DIRS_ dirs, _BYTES_ bytes"
        Public MsgBoxAskDeleteReadonly As String = "delete all? _FILES_ files, _DIRS_ dirs, _BYTES_ bytes, _READONLY_ items readonly"

        ''' <summary>
        ''' Shown after Mark all with the count it returns, and by the marked-objects menu with
        ''' folders plus files.
        ''' </summary>
        Public MsgXObjectsMarked As String = "_X_ objects marked"
        Public MsgCouldntDelete As String = "Could't delete all because of hidden/internal files"
        Public MsgCannotCopyFolderIntoItself As String = "Cannot copy folder into itself."
        Public MsgItemsPreparedForCutting As String = "_X_ items prepared for cutting"
        Public MsgItemsPreparedForCopying As String = "_X_ items prepared for copying"
        Public MsgItemsPasted As String = "_X_ items pasted"
        Public MsgInvalidDirName As String = "invalid directoryname"
        Public MsgInvalidFileName As String = "invalid filename"
        Public MsgFileAlreadyExists As String = "file already exists"
        Public MsgInvalidAttributes As String = "invalid attributes"

        Public AvailableMemory As String = "available memory _X_ kilobyte"
        Public Sp_Filemanager As String = "Filemanager"

        ''' <summary>
        ''' Shown when Zip.Busy blocks the zip and unzip menus and when a suspend request is denied.
        ''' </summary>
        Public Msg_ZipIsBusy As String = "Zip- function is busy. Try again after completion of current zip-process!"
        Public Msg_ZipError As String = "Zip-error. File not found."
        Public Msg_ZipCorrupt As String = "Zip-error. File is corrupt or of unknown format."
        Public Msg_ZipErrorMemory As String = "Zip-error. Not enough memory."
        Public Msg_ZipStarted As String = "started..."
        Public Msg_ZipFinished As String = "Finished in _X_ seconds."
        Public Msg_ZipProgress As String = "_X_ of _Y_ done."

        Public Msg_FTPAskDeleteAccount As String = "really want to delete the FTP-account _FTP_ACCOUNT_?"

        Public Msg_FTPCannotCopy As String = "FTP doesn't support copying"
        Public Msg_FTPCannotUploadZipItem As String = "Cannot upload zip-item to FTP!"
    End Class
    ''' <summary>
    ''' Shared, so all FileManager instances read one table; each MyNew replaces it with a freshly
    ''' localized instance.
    ''' </summary>
    Friend Shared str As FileManager_Strings

#Region " FileList- interface "
    ''' <summary>
    ''' Wrapper that InitFileListBox builds around FileList; the form reads the current path,
    ''' filter, sorting and FTP operations through it instead of filling FileList itself.
    ''' </summary>
    Private WithEvents FL_ifc As clsFileListBox 'need WithEvents here for filelist_gotfocus()
#End Region

    ''' <summary>
    ''' Order matters here: the paste lists must exist before any menu event, str must exist before
    ''' LocalizeStrings fills it, and FL_ifc must exist before LoadUserSettings reads its filter and
    ''' sorting objects.
    ''' </summary>
    Private Sub MyNew()
        lastcmdCOPY = True
        CutCopyList = New List(Of clsFileListBox.clsFileProps)
        PasteList = New List(Of clsFileListBox.clsFileProps)
        str = New FileManager_Strings

        'init Application Menu
        AppManager = New nt.AppManager(Me)
        ' Registers the "Files" entry in the application menu; its click arrives in
        ' AppManager_On_MenuItemClick, which refreshes and shows this form.
        AppManager.AddMenuItem("Files", nt.AppManager.MenuSection.Apps, 1001)

        'create formreader and add key handlers
        FormReader = New nt.FormReader(Me, False)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .LocalizeStrings(str, "FileManager.xml", "")
            FL_ifc = .InitFileListBox(FileList)
        End With

        'load user-specific filter- and sort-settings and initialize filebox
        LoadUserSettings()

        ' On an OS at or above the given version the list box refreshes itself on file list
        ' changes; otherwise FL_ifc_FileListChanged is hooked to refresh by hand, and it does so
        ' only while the list has focus.
        If Tools.Version.Compare_OS("2.0.0.25") >= 0 Then
            FL_ifc.RefreshOnFilelistChange = True
        Else
            FL_ifc.RefreshOnFilelistChange = False
            AddHandler FL_ifc.FileListChanged, AddressOf FL_ifc_FileListChanged
        End If

        ' Makes the filter include FTP account folders, which the code below treats as virtual
        ' root items.
        FL_ifc.FileFilter.ShowFTPFolders = True

        'make filemanager accessible for other apps
        AddHandler nt.Applications.FileManager.evShow, AddressOf API_Show

    End Sub

    ''' <summary>
    ''' Clearing API_IsSpawned here disables MI_Exit; API_Show sets the flag again after calling
    ''' ShowMe, so Exit is offered only when the form was opened through evShow.
    ''' </summary>
    Private Sub ShowMe()
        API_IsSpawned = False
        If Me.Visible = False Then Me.Show()
        BringToFront()
        UpdateMenuVisibility()
    End Sub

    ''' <summary>
    ''' Each time the form loses activation, Zip is asked to flush its cached items.
    ''' </summary>
    Private Sub FileManager_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Zip.Flush_CachedItems()
    End Sub

    ''' <summary>
    ''' Where the system does not give the list the focus back when a dialog closes (Mono without a
    ''' window manager), it takes it here, so its refresh runs and the menu follows the selected item.
    ''' </summary>
    Private Sub FileManager_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If FileList.Focus() Then UpdateMenuVisibility()
    End Sub

#Region "API"
    ''' <summary>
    ''' The setter also sets MI_Exit.Enabled, so the flag and the menu item always change together.
    ''' </summary>
    Private Property API_IsSpawned() As Boolean
        Get
            Return _IsSpawned
        End Get
        Set(ByVal value As Boolean)
            MI_Exit.Enabled = value
            _IsSpawned = value
        End Set
    End Property
    Private _IsSpawned As Boolean = False

    ''' <summary>
    ''' Path the list showed before API_Show navigated away; MI_Exit_Click puts it back before
    ''' hiding.
    ''' </summary>
    Private API_OldActualPath As String = ""
    ''' <summary>
    ''' An empty path only shows the form. Otherwise a trailing backslash is added because
    ''' actualpath is later joined directly with item names (PasteFile, PasteFolder): \Docs becomes
    ''' \Docs\.
    ''' </summary>
    Private Sub API_Show(ByVal path As String)
        ShowMe()
        API_IsSpawned = True
        API_OldActualPath = FL_ifc.actualpath
        If path <> "" Then
            If path.EndsWith("\") = False Then path = path + "\"
            FL_ifc.actualpath = path
            FL_ifc.refresh(False, False)
        End If
    End Sub
#End Region

#Region "Menu- Events"

    Private Sub MenuFileNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NewFolder.Click
        DoNewFolder()
    End Sub

    ''' <summary>
    ''' UpdateMenuVisibility sets this item disabled whenever it updates the menu.
    ''' </summary>
    Private Sub MI_NewFTP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NewFTP.Click
        frmFtpProps.Show()
    End Sub

    Private Sub MenuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileOpen.Click
        DoOpen()
    End Sub

    Private Sub MenuFileDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileDelete.Click
        DoDelete()
    End Sub

    ''' <summary>
    ''' Acts only on a selected virtual item whose account passes IsDropbox(True);
    ''' UpdateMenuVisibility sets this menu item disabled whenever it updates the menu.
    ''' </summary>
    Private Sub MI_ShareLink_Click(sender As Object, e As EventArgs) Handles MI_ShareLink.Click
        '1. check if Dropbox-Account is registered (otherwise its not possible to share a link
        Dim fp As clsFileListBox.clsFileProps = CType(FileList.SelectedItem, clsFileListBox.clsFileProps)
        If Not fp.isVirtualItem OrElse Not fp.vi.account.IsDropbox(True) Then
            Exit Sub
        End If

        FL_ifc.FTP_GetLink()
    End Sub

    Private Sub MenuFileRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileRename.Click
        EditProperties(True)
    End Sub

    Private Sub MenuFileProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileProperties.Click
        EditProperties(False)
    End Sub

    ''' <summary>
    ''' Only actualpath is reset before hiding; no refresh is called here.
    ''' </summary>
    Private Sub MI_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Exit.Click
        FL_ifc.actualpath = API_OldActualPath
        Hide()
    End Sub

    Private Sub MenuEditCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Cut.Click
        DoCut()
    End Sub

    Private Sub MenuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Copy.Click
        DoCopy()
    End Sub

    Private Sub MenuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Paste.Click
        DoPaste()
    End Sub

    Private Sub MenuEditMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Mark.Click
        DoMark()
    End Sub

    Private Sub MenuEditMarkAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkAll.Click
        DoMarkAll()
    End Sub

    Private Sub MenuEditInvertMarking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_InvertMarking.Click
        DoInvertMarking()
    End Sub

    ''' <summary>
    ''' The search dialog gets the live filter object; frmSearch_done navigates to the chosen hit.
    ''' </summary>
    Private Sub MI_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Find.Click
        frmSearch.Show(FL_ifc.FileFilter)
    End Sub

    Private Sub MI_SetBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SetBookmark.Click
        FL_ifc.SetBookmark()
    End Sub

    Private Sub MI_JumpBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_JumpBookmark.Click
        FL_ifc.JumpBookmark()
    End Sub

    Private Sub MI_ToggleBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ToggleBookmark.Click
        FL_ifc.ToggleBookmark()
    End Sub

    ''' <summary>
    ''' Only one zip job may run at a time; the dialog gets the selected item, and frmZip_done
    ''' starts the job with the chosen name and password.
    ''' </summary>
    Private Sub MI_Zip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Zip.Click
        If Zip.Busy Then
            StandardDialogs.MsgBox.ShowMessage(str.Msg_ZipIsBusy, StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If

        Dim fp As clsFileListBox.clsFileProps = CType(FileList.SelectedItem, clsFileListBox.clsFileProps)
        frmZip.Show(fp)
    End Sub

    Private Sub MI_Unzip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Unzip.Click
        If Zip.Busy Then
            StandardDialogs.MsgBox.ShowMessage(str.Msg_ZipIsBusy, StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If

        ' Unzip works on a local file path; UpdateMenuVisibility enables this item only for
        ' non-virtual, non-zip-item files with a .zip extension.
        Dim fp As clsFileListBox.clsFileProps = CType(FileList.SelectedItem, clsFileListBox.clsFileProps)
        frmUnzip.Show(fp.fi.FullName)
    End Sub

    ''' <summary>
    ''' frmFilter_done saves the settings when they changed and then refreshes the view.
    ''' </summary>
    Private Sub MI_FileFiler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileFiler.Click
        frmFilter.Show(FL_ifc.FileFilter, True)
    End Sub

    Private Sub MI_Sorting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Sorting.Click
        frmSorting.Show(FL_ifc.FileSorting)
    End Sub

    ''' <summary>
    ''' Needs focus and a selection; UpdateMenuVisibility enables this item only when the selected
    ''' item is virtual.
    ''' </summary>
    Private Sub MI_Refresh_Click(sender As Object, e As EventArgs) Handles MI_Refresh.Click
        If Not FileList.Focused Then Exit Sub
        If FileList.SelectedItem Is Nothing Then Exit Sub
        FL_ifc.refreshView()
    End Sub

    Private Sub MenuExMemory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
        DoMemory()
    End Sub

    Private Sub MI_MarkedObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkedObjects.Click
        DoMarkedObjects()
    End Sub

    ''' <summary>
    ''' Reopens the progress view of the running or last zip job; the dialog pulls its texts from
    ''' ZipProgressCallback.
    ''' </summary>
    Private Sub MI_ZipProgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ZipProgress.Click
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub
#End Region

    ''' <summary>
    ''' State of the paste loop: paste means CheckForPendingCommands will process the next item of
    ''' CutCopyList; none means no paste is running or it waits for a dialog answer.
    ''' </summary>
    Private PendingCommand As enPendingCommand = enPendingCommand.none
    Private Enum enPendingCommand
        none
        paste
    End Enum

#Region "filemanager- functions"

    ''' <summary>
    ''' Type-ahead search: starting after the selected row it wraps around the list and selects the
    ''' first item whose name begins with c, ignoring case. With five items, row 3 selected and c =
    ''' 'b', rows 4, 0, 1 and 2 are checked; reaching row 3 again ends the search with the selection
    ''' unchanged, so the current row is never matched.
    ''' </summary>
    Private Sub filelist_selectChar(ByVal c As Char)
        Dim start As Integer = FileList.SelectedIndex
        Dim last As Integer = FileList.Items.Count
        Dim fp As clsFileProps
        ' An empty list has nothing to search.
        If last < 1 Then Exit Sub
        Do
            start += 1
            If start >= last Then start = 0
            If start = FileList.SelectedIndex Then Exit Do
            fp = CType(FileList.Items.Item(start), clsFileProps)
            If Char.ToLower(fp.name(0)) = Char.ToLower(c) Then
                FileList.SelectedIndex = start
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' This runs directly after each pasted item and each overwrite answer, and also from
    ''' FormReader_ON_EndOfKeyProcessing. The last caller resumes a paste once another dialog
    ''' callback (the zip password) has set PendingCommand back to paste. The busy beep stops only
    ''' when no command is left pending.
    ''' </summary>
    Private Sub CheckForPendingCommands()
        If PendingCommand = enPendingCommand.paste Then
            PasteNextFileOrFolder()
        End If

        If Not PendingCommand = enPendingCommand.none Then Exit Sub

        Audio.BusyBeep_Stop(False)
    End Sub

    ''' <summary>
    ''' Filter and sorting settings are stored per user in FileManager.xml; SaveUserSettings writes
    ''' the same file and runs when the filter or sorting dialog reports a change.
    ''' </summary>
    Private Sub LoadUserSettings()
        Dim fl As clsFileListBox.FilterSettings = FL_ifc.FileFilter
        Dim fs As clsFileListBox.FileSortSettings = FL_ifc.FileSorting
        nt.FormReader.ReadUserData(fl, "FileManager.xml", "")
        fs.ReadUserData("FileManager.xml")
    End Sub
    Private Sub SaveUserSettings()
        Dim fl As clsFileListBox.FilterSettings = FL_ifc.FileFilter
        Dim fs As clsFileListBox.FileSortSettings = FL_ifc.FileSorting
        If Not fl Is Nothing Then nt.FormReader.WriteUserData(fl, "FileManager.xml", "")
        If Not fs Is Nothing Then fs.WriteUserData("FileManager.xml")
    End Sub

    ''' <summary>
    ''' Inside an FTP folder the dialog gets the virtual path and frmNewDir_done_FTP creates the
    ''' folder on OK; in a local folder frmNewDir_done only refreshes and selects the new entry.
    ''' </summary>
    Private Sub DoNewFolder()
        If FL_ifc.ParentFolder_IsVirtual Then
            frmNewDir.Show(FL_ifc.FTP_GetVirtualPath, True, AddressOf frmNewDir_done_FTP, True)
        Else
            frmNewDir.Show(FL_ifc.actualpath, True, AddressOf frmNewDir_done, False)
        End If
    End Sub

    ''' <summary>
    ''' DoActivate returns True when the selected file was taken by an application or has vanished;
    ''' in every other case, folders included, the list steps into the selection.
    ''' </summary>
    Private Sub DoOpen()
        If DoActivate() = True Then Exit Sub
        'else step into selected dir
        FL_ifc.step_in()
    End Sub

    ''' <summary>
    ''' renameOnly opens the same dialogs in rename mode; FTP account roots always go to the FTP
    ''' account dialog, rename included.
    ''' </summary>
    Private Sub EditProperties(ByVal renameOnly As Boolean)
        If FileList.SelectedItem Is Nothing Then Exit Sub
        Dim fp As clsFileListBox.clsFileProps = CType(FileList.SelectedItem, clsFileListBox.clsFileProps)

        If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
            frmFtpProps.Show(fp)
        Else
            Dim writeprotected As Boolean
            writeprotected = fp.IsProtected
            ' A protected item can still be opened in properties mode with writeprotected passed
            ' along; only a pure rename is refused.
            If writeprotected And renameOnly = True Then
                MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)
                Exit Sub
            End If

            If fp.isFolder Then
                frmDProperties.Show(fp, FL_ifc, renameOnly, True, writeprotected)
            Else
                frmFProperties.init(fp, FL_ifc, renameOnly, True, writeprotected)
                frmFProperties.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Kept in a field because the delete question is answered in a callback: DoDelete fills it,
    ''' and frmAskDeleteReadonly_done and frmAskDelete_done read it later.
    ''' </summary>
    Private DeleteList As New ArrayList
    ''' <summary>
    ''' The current folder must pass the write test first. Then the list is built and one of four
    ''' paths taken: FTP account question, read-only question, direct FTP delete, or plain delete
    ''' question.
    ''' </summary>
    Private Sub DoDelete()
        If IsWriteProtected(FL_ifc.actualpath) Then
            MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)
            Exit Sub
        End If

        Dim cntDirs As Integer
        Dim cntFiles As Integer
        Dim totalSize As Long
        DeleteList = GetDeleteList(totalSize, cntFiles, cntDirs)

        ' GetDeleteList never includes FTP account roots, so an empty list with such a root
        ' selected leads to the account question instead.
        If DeleteList.Count = 0 AndAlso Not FL_ifc.SelectedItem Is Nothing Then
            'try to delete an ftp-account?
            Dim fp As clsFileProps = FL_ifc.SelectedItem
            If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
                Dim msgtext As String = str.Msg_FTPAskDeleteAccount.Replace("_FTP_ACCOUNT_", fp.vi.accountName)
                MsgBox.Show(msgtext, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf frmAskDelFTP_done)
                Exit Sub
            End If
        End If

        ' Read-only items get the stronger question; its Yes first clears the read-only flags and
        ' then deletes.
        Dim cntReadonly As Integer = GetReadonlyCnt(DeleteList)
        If cntReadonly > 0 Then
            Dim msgtext As String = str.MsgBoxAskDeleteReadonly
            msgtext = msgtext.Replace("_FILES_", cntFiles.ToString).Replace("_DIRS_", cntDirs.ToString).Replace("_BYTES_", totalSize.ToString)
            msgtext = msgtext.Replace("_READONLY_", cntReadonly.ToString)
            MsgBox.Show(msgtext, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf frmAskDeleteReadonly_done)
        Else
            ' Virtual lists are handed to FTP deletion without any question.
            If IsVirtual(DeleteList) Then
                frmAskDelete_done(DialogResult.Yes)
            Else
                ' An empty list ends here with no message.
                If DeleteList.Count > 0 Then 'else restore marked items
                    Dim msgtext As String = str.MsgBoxAskDelete
                    msgtext = msgtext.Replace("_FILES_", cntFiles.ToString).Replace("_DIRS_", cntDirs.ToString).Replace("_BYTES_", totalSize.ToString)
                    MsgBox.Show(msgtext, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtYes, AddressOf frmAskDelete_done)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entries are told apart by runtime type name, matching the three kinds GetDeleteList adds:
    ''' clsFileProps for virtual items, FileInfo and DirectoryInfo for local ones. A clsFileProps
    ''' counts only when it is virtual and has the read-only bit.
    ''' </summary>
    Private Function GetReadonlyCnt(ByVal DeleteList As ArrayList) As Integer
        Dim fcnt As Integer = 0, dcnt As Integer = 0

        Dim o As Object
        For Each o In DeleteList
            Select Case o.GetType.Name

                Case "clsFileProps"
                    Dim fp As clsFileProps = CType(o, clsFileProps)
                    If fp.isVirtualItem AndAlso (fp.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        fcnt += 1
                    End If

                Case "FileInfo"
                    Dim fi As System.IO.FileInfo = CType(o, System.IO.FileInfo)
                    If (fi.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        fcnt += 1
                    End If

                Case "DirectoryInfo"
                    Dim di As System.IO.DirectoryInfo = CType(o, System.IO.DirectoryInfo)
                    If (di.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        dcnt += 1
                    End If

            End Select
        Next

        GetReadonlyCnt = fcnt + dcnt
    End Function

    ''' <summary>
    ''' Uses the marked items, or the selected item when nothing at all is marked; a marked but
    ''' undeletable item still counts as a marking, so the selection is then ignored. size, filecnt
    ''' and dircnt are reset first and returned ByRef for the question text.
    ''' </summary>
    Private Function GetDeleteList(ByRef size As Long, ByRef filecnt As Integer, ByRef dircnt As Integer) As ArrayList
        Dim dl As New ArrayList
        size = 0
        filecnt = 0
        dircnt = 0

        Dim fp As clsFileProps
        Dim FoundMarking As Boolean = False
        For Each fp In FileList.Items
            If fp.isMarked Then FoundMarking = True

            If fp.isMarked AndAlso fp.isDeletable Then
                'collect all files that need to be deleted
                If fp.isVirtualItem Then
                    If Not fp.vi.IsRoot Then
                        dl.Add(fp)
                        If fp.isFolder Then
                            dircnt += 1
                        Else
                            filecnt += 1
                            size += fp.vi.Size
                        End If
                    End If
                Else
                    ' Local folders are expanded depth first and the folder itself is added after
                    ' its contents, so DelFilesInList removes children before the non-recursive
                    ' DirectoryInfo.Delete reaches the parent.
                    If fp.isFolder Then
                        GetDeleteListRecursive(fp.di, dl, size, filecnt, dircnt)
                        dl.Add(fp.di)
                        dircnt += 1
                    Else
                        dl.Add(fp.fi)
                        size += CType(fp.fi.Length, Long)
                        filecnt += 1
                    End If
                End If
            End If
        Next

        ' Same rules as above for the single selected item; the range check rejects an index
        ' outside the current item list.
        If Not FoundMarking AndAlso FileList.SelectedIndex >= 0 _
        AndAlso FileList.SelectedIndex < FileList.Items.Count Then

            'nothing marked -> just get selected item
            fp = CType(FileList.SelectedItem, clsFileProps)

            If fp.isDeletable Then
                If fp.isVirtualItem Then
                    If Not fp.vi.IsRoot Then
                        dl.Add(fp)
                        If fp.isFolder Then
                            dircnt += 1
                        Else
                            filecnt += 1
                            size += fp.vi.Size
                        End If
                    End If

                Else
                    If fp.isFolder Then
                        GetDeleteListRecursive(fp.di, dl, size, filecnt, dircnt)
                        dl.Add(fp.di)
                        dircnt += 1
                    Else
                        dl.Add(fp.fi)
                        size += CType(fp.fi.Length, Long)
                        filecnt += 1
                    End If
                End If
            End If
        End If

        GetDeleteList = dl

    End Function
    ''' <summary>
    ''' Walks dir through the list's filter, so entries the filter does not show are left out; their
    ''' parent then stays non-empty and its delete fails, which DelFilesInList reports as False.
    ''' Example: folder A holding an empty subfolder B and a 10-byte file f adds B, then f, and
    ''' GetDeleteList adds A last: two dirs, one file, 10 bytes.
    ''' </summary>
    Private Sub GetDeleteListRecursive(ByVal dir As System.IO.DirectoryInfo, ByVal dl As ArrayList, ByRef size As Long, ByRef filecnt As Integer, ByRef dircnt As Integer)
        Dim di As System.IO.DirectoryInfo
        Dim dirs() As System.IO.DirectoryInfo = dir.GetDirectories
        For Each di In dirs
            If FL_ifc.FileFilter.ShowThis(di) Then
                dircnt += 1
                GetDeleteListRecursive(di, dl, size, filecnt, dircnt)
                dl.Add(di)
            End If
        Next

        Dim fi As System.IO.FileInfo
        Dim files() As System.IO.FileInfo = dir.GetFiles
        For Each fi In files
            If FL_ifc.FileFilter.ShowThis(fi) Then
                filecnt += 1
                size += CType(fi.Length, Long)
                dl.Add(fi)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes in list order and keeps going after a failure; any exception sets the result to
    ''' False. clsFileProps entries fall through the Select and are left alone. The busy beep runs
    ''' for the whole loop.
    ''' </summary>
    Private Function DelFilesInList(ByVal DeleteList As ArrayList) As Boolean
        Dim success As Boolean = True

        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        For Each o As Object In DeleteList
            Select Case o.GetType.Name

                Case "FileInfo"
                    Try
                        Dim fi As System.IO.FileInfo = CType(o, System.IO.FileInfo)
                        ' The name is taken before Delete so the metadata record of the removed
                        ' file can still be deleted by path.
                        Dim Fullname = fi.FullName
                        fi.Delete()
                        FileMetaData.DeleteFile(Fullname)
                    Catch ex As Exception
                        success = False
                    End Try

                Case "DirectoryInfo"
                    Try
                        Dim di As System.IO.DirectoryInfo = CType(o, System.IO.DirectoryInfo)
                        di.Delete()
                    Catch ex As Exception
                        success = False
                    End Try
            End Select
        Next
        Audio.BusyBeep_Stop(False)

        DelFilesInList = success
    End Function

    ''' <summary>
    ''' Clears only the read-only bit and keeps all other attributes; clsFileProps entries are
    ''' ignored.
    ''' </summary>
    Private Sub DeleteReadonlyAttributes(ByVal Deletelist As ArrayList)
        Dim o As Object
        For Each o In Deletelist
            Select Case o.GetType.Name

                Case "FileInfo"
                    Dim fi As System.IO.FileInfo = CType(o, System.IO.FileInfo)
                    If (fi.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        fi.Attributes = fi.Attributes And Not IO.FileAttributes.ReadOnly
                    End If

                Case "DirectoryInfo"
                    Dim di As System.IO.DirectoryInfo = CType(o, System.IO.DirectoryInfo)
                    If (di.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        di.Attributes = di.Attributes And Not IO.FileAttributes.ReadOnly
                    End If

            End Select
        Next
    End Sub

    Private Sub DoMark()
        FL_ifc.toggle_marking(clsFileListBox.enItemGroup.marked)
    End Sub

    ''' <summary>
    ''' set_marking returns how many items it marked, and that count is shown as a hint.
    ''' </summary>
    Private Sub DoMarkAll()
        Dim cnt As Integer
        cnt = FL_ifc.set_marking(clsFileListBox.enItemGroup.all, True)
        MsgBox.ShowHint(str.MsgXObjectsMarked.Replace("_X_", cnt.ToString), MsgBox.enHintType.hint)
    End Sub

    Private Sub DoInvertMarking()
        FL_ifc.toggle_marking(clsFileListBox.enItemGroup.all)
    End Sub

    ''' <summary>
    ''' The write test runs on the current folder, from which cut items will later be removed.
    ''' fill_CutCopyList(False) keeps only deletable items, and lastcmdCOPY is cleared so the
    ''' following paste moves instead of copies.
    ''' </summary>
    Private Sub DoCut()
        If IsWriteProtected(FL_ifc.actualpath) Then
            MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)
            Exit Sub
        End If

        fill_CutCopyList(False)
        lastcmdCOPY = False
        Dim msgtxt As String = str.MsgItemsPreparedForCutting.Replace("_X_", CutCopyList.Count.ToString)
        MsgBox.ShowHint(msgtxt, MsgBox.enHintType.hint)
    End Sub

    ''' <summary>
    ''' Copy also takes undeletable items; the hint reports how many were collected, which may be
    ''' zero.
    ''' </summary>
    Private Sub DoCopy()
        fill_CutCopyList(True)
        lastcmdCOPY = True
        Dim msgtxt As String = str.MsgItemsPreparedForCopying.Replace("_X_", CutCopyList.Count.ToString)
        MsgBox.ShowHint(msgtxt, MsgBox.enHintType.hint)
    End Sub

    ''' <summary>
    ''' The checks run in this order: Dropbox-to-Dropbox copy, any FTP side, write-protected target,
    ''' folder into itself, then the local paste.
    ''' </summary>
    Private Sub DoPaste()
        ' Virtual items whose account is no longer connected are dropped before any decision, so
        ' they are neither pasted nor kept.
        CutCopyList_RemoveUnavailableItems()

        If FL_ifc.IsDropboxCopy(CutCopyList) Then
            FL_ifc.FTP_DropboxCopy(CutCopyList)

        ElseIf FL_ifc.ParentFolder_IsVirtual OrElse IsVirtual(CutCopyList) Then
            DoPaste_FTP()

        ElseIf IsWriteProtected(FL_ifc.actualpath) Then
            MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)

        ElseIf CutCopyList_IsPathInsideFolder(FL_ifc.actualpath) Then
            MsgBox.ShowMessage(str.MsgCannotCopyFolderIntoItself, MsgBox.enMessageType.hint)

        Else
            ' paste() resets the run state and sets PendingCommand to paste, and
            ' CheckForPendingCommands then pastes one item after the other. Each item's routine
            ' calls CheckForPendingCommands again, so without dialogs the whole list is pasted in
            ' one nested call chain; an overwrite or password question breaks the chain and its
            ' callback resumes it.
            Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
            ' Forgets a password from an earlier paste, so each paste asks again for encrypted zip
            ' items.
            ZipPasswordSync = ""
            paste()
            CheckForPendingCommands()
        End If
    End Sub

    ''' <summary>
    ''' A virtual source with a virtual target is refused, a virtual target gets an upload unless a
    ''' zip item is included, and a local target is write-tested before the download.
    ''' </summary>
    Private Sub DoPaste_FTP()
        If FL_ifc.ParentFolder_IsVirtual AndAlso IsVirtual(CutCopyList) Then
            MsgBox.ShowMessage(str.Msg_FTPCannotCopy, MsgBox.enMessageType.hint)

        ElseIf FL_ifc.ParentFolder_IsVirtual Then
            If IsZipItem(CutCopyList) Then
                MsgBox.ShowMessage(str.Msg_FTPCannotUploadZipItem, MsgBox.enMessageType.hint)
            Else
                FL_ifc.FTP_upload(CutCopyList)
            End If

        ElseIf IsWriteProtected(FL_ifc.actualpath) Then
            MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)

        Else
            FL_ifc.FTP_Download(CutCopyList)
        End If

    End Sub

    ''' <summary>
    ''' Probes by really writing: it picks the first free name WriteProtectionTest_n.tmp in Path,
    ''' counting n from 1, writes a short text, deletes the file and reports False; any exception on
    ''' the way means True. Path must end with a separator because it is joined directly: \Docs\
    ''' gives \Docs\WriteProtectionTest_1.tmp, or _2 if that exists.
    ''' </summary>
    Private Function IsWriteProtected(ByVal Path As String) As Boolean
        Dim retval As Integer = 0
        Dim tmpFile As String = ""

        ' For the root separator alone the prefix becomes empty, so the probe name has no folder
        ' part.
        If Path = CStr(System.IO.Path.DirectorySeparatorChar) Then Path = ""
        Dim tmpFile0 As String = Path + "WriteProtectionTest_"
        Try
            Do
                retval += 1
                tmpFile = tmpFile0 + retval.ToString + ".tmp"
            Loop Until System.IO.File.Exists(tmpFile) = False

            Dim fs As New System.IO.FileStream(tmpFile, IO.FileMode.Append)
            Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Unicode)
            sw.Write("WriteProtectionTest".ToCharArray)
            sw.Close()
            fs.Close()
            System.IO.File.Delete(tmpFile)
            Return False
        Catch ex As Exception
            'this expected to fail
        End Try

        Return True
    End Function

    ''' <summary>
    ''' True as soon as one item is virtual; an empty list gives False.
    ''' </summary>
    Private Function IsVirtual(ByVal itemlist As List(Of clsFileProps)) As Boolean
        Dim retval As Boolean = False
        For Each fp As clsFileProps In itemlist
            If fp.isVirtualItem Then
                retval = True
                Exit For
            End If
        Next
        Return retval
    End Function

    ''' <summary>
    ''' True as soon as one item comes from a zip archive; an empty list gives False.
    ''' </summary>
    Private Function IsZipItem(itemlist As List(Of clsFileProps)) As Boolean
        Dim retval As Boolean = False
        For Each fp As clsFileProps In itemlist
            If fp.isZipItem Then
                retval = True
                Exit For
            End If
        Next
        Return retval
    End Function

    ''' <summary>
    ''' Only a selected item with a FileInfo that is not a folder is offered; OfferFile gets the
    ''' file, the marked files and q ByRef, and q comes back True when an application took it. A
    ''' file that has disappeared causes a refresh and True, so DoOpen does not step in.
    ''' </summary>
    Private Function DoActivate() As Boolean
        Dim q As Boolean = False
        If FileList.SelectedIndex >= 0 AndAlso FileList.SelectedIndex < FileList.Items.Count Then

            Dim fp As clsFileProps = CType(FileList.SelectedItem, clsFileProps)
            If Not fp.isFolder AndAlso Not fp.fi Is Nothing Then
                If IO.File.Exists(fp.fi.FullName) Then
                    nt.AppManager.OfferFile(fp.fi.FullName, GetMarkedFiles, q)
                Else
                    FL_ifc.refresh(True, False)
                    Return True
                End If
            End If
        End If
        Return q
    End Function

    ''' <summary>
    ''' Full paths of the marked non-folder items in list order, handed to AppManager.OfferFile
    ''' together with the activated file.
    ''' </summary>
    Private Function GetMarkedFiles() As ArrayList
        Dim ar As New ArrayList

        For Each fp As clsFileProps In FileList.Items
            If fp.isMarked Then
                If Not fp.isFolder Then ar.Add(fp.fi.FullName)
            End If
        Next
        GetMarkedFiles = ar
    End Function

    ''' <summary>
    ''' Items still to be pasted, taken from the front one at a time. When a copy run completes it
    ''' is replaced by PasteList, so the same items can be pasted again; after a cut it ends empty.
    ''' </summary>
    Private CutCopyList As List(Of clsFileProps)
    ''' <summary>
    ''' Items taken from CutCopyList in the current run; on an error the last one goes back to the
    ''' front of CutCopyList.
    ''' </summary>
    Private PasteList As List(Of clsFileProps)
    ''' <summary>
    ''' True when the last Cut/Copy was Copy; it decides between CopyTo and MoveTo and whether zip
    ''' items are unpacked at all.
    ''' </summary>
    Private lastcmdCOPY As Boolean
    ''' <summary>
    ''' Answers from the OK (overwrite all) button within the current run; paste() clears all three.
    ''' Protected files need both overwrite_all_files and overwrite_protected_files.
    ''' </summary>
    Private overwrite_all_files As Boolean
    Private overwrite_protected_files As Boolean
    Private overwrite_all_folders As Boolean
    ''' <summary>
    ''' Target path and item of the open overwrite question; frmAskOverwrite_done finishes that item
    ''' with them.
    ''' </summary>
    Private lastFullname As String
    Private lastFp As clsFileProps
    ''' <summary>
    ''' Collects the marked items, or the selected one when nothing is marked; a cut drops
    ''' undeletable marked items. Clearing PasteList too means a new Cut or Copy forgets what the
    ''' previous run pasted.
    ''' </summary>
    Private Sub fill_CutCopyList(ByVal isCopy As Boolean)
        CutCopyList.Clear()
        PasteList.Clear()

        Dim fp As clsFileProps
        Dim FoundMarking As Boolean = False
        For Each fp In FileList.Items
            If fp.isMarked Then FoundMarking = True
            If fp.isMarked AndAlso (isCopy Or fp.isDeletable) Then
                If fp.isVirtualItem AndAlso fp.vi.IsRoot Then Continue For 'FTP-Accounts cannot be cut/copied
                CutCopyList.Add(fp)
            End If
        Next

        If Not FoundMarking AndAlso FileList.SelectedIndex >= 0 AndAlso FileList.SelectedIndex < FileList.Items.Count Then
            'nothing marked -> just get selected item
            fp = CType(FileList.SelectedItem, clsFileProps)
            If fp.isVirtualItem AndAlso fp.vi.IsRoot Then Exit Sub 'FTP-Accounts cannot be cut/copied
            CutCopyList.Add(fp)
        End If
    End Sub

    ''' <summary>
    ''' Starts a run: clears the overwrite-all answers, the count and PasteList, and rewinds zip
    ''' items so folder extraction starts from the first entry. It pastes nothing itself; the caller
    ''' follows with CheckForPendingCommands.
    ''' </summary>
    Private Sub paste()
        overwrite_all_files = False
        overwrite_protected_files = False
        overwrite_all_folders = False
        PendingCommand = enPendingCommand.paste
        PasteList.Clear()
        PasteCount = 0
        CutCopyList_ResetZipItems()
    End Sub

    ''' <summary>
    ''' PasteFolder treats UnzipFolder_LastIndex above 0 as a resumed extraction and skips the
    ''' overwrite question, so every run must start it at 0.
    ''' </summary>
    Private Sub CutCopyList_ResetZipItems()
        For Each fp As clsFileProps In CutCopyList
            If fp.isZipItem Then
                fp.zi.UnzipFolder_LastIndex = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prefix test of the folder path plus a separator against the target path, which ends with a
    ''' separator. Pasting folder \X\A into \X\A\ or \X\A\Sub\ is refused, while pasting it into \X\
    ''' or \X\AB\ is allowed. Virtual items and files are not checked.
    ''' </summary>
    Private Function CutCopyList_IsPathInsideFolder(ByVal path As String) As Boolean
        For Each fp As clsFileProps In CutCopyList
            If fp.isVirtualItem Or (Not fp.isFolder) Then Continue For
            If path.StartsWith(fp.di.FullName.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Keeps local and zip items and keeps virtual items only when their account reports connected;
    ''' the count that IsConnected returns is not used. The field gets a new list instead of being
    ''' edited in place.
    ''' </summary>
    Private Sub CutCopyList_RemoveUnavailableItems()
        Dim newlist As New List(Of clsFileProps)
        For Each fp As clsFileProps In CutCopyList
            Dim cando As Boolean = True

            Dim connectioncount As Integer = 0
            If fp.isVirtualItem AndAlso Not fp.vi.account.IsConnected(connectioncount) Then cando = False

            If cando Then newlist.Add(fp)
        Next
        CutCopyList = newlist
    End Sub

    ''' <summary>
    ''' Copies dir1's tree into dir2: subfolders first, created when missing with a best-effort copy
    ''' of attributes, then files. An existing target file is replaced only when overwrite is True
    ''' and kept otherwise; a file that fails is skipped silently and the copy goes on. Paths are
    ''' joined with a backslash.
    ''' </summary>
    Private Sub DirCopyRecursive(ByVal dir1 As IO.DirectoryInfo, ByVal dir2 As IO.DirectoryInfo, ByVal overwrite As Boolean)
        Dim di, di2 As IO.DirectoryInfo
        For Each di In dir1.GetDirectories
            di2 = New System.IO.DirectoryInfo(dir2.FullName & "\" & di.Name)
            If Not di2.Exists Then
                di2.Create()
                Try
                    di2.Attributes = di.Attributes
                Catch ex As Exception

                End Try
            End If
            DirCopyRecursive(di, di2, overwrite)
        Next

        Dim fi As System.IO.FileInfo
        Dim Targetname As String
        For Each fi In dir1.GetFiles
            Targetname = dir2.FullName & "\" & fi.Name
            If IO.File.Exists(Targetname) Then
                ' Deleting the target and its metadata first lets CopyTo run without an overwrite
                ' flag; the metadata is then copied from the source.
                If overwrite Then
                    Try
                        IO.File.Delete(Targetname)
                        FileMetaData.DeleteFile(Targetname)
                        Dim Sourcename = fi.FullName
                        fi.CopyTo(Targetname)
                        FileMetaData.CopyFile(Sourcename, Targetname)
                    Catch ex As Exception

                    End Try
                End If
            Else
                Try
                    Dim Sourcename = fi.FullName
                    fi.CopyTo(Targetname)
                    FileMetaData.CopyFile(Sourcename, Targetname)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same walk as DirCopyRecursive but moving; after all subfolders are processed, the source
    ''' subfolders are deleted, last one first. Delete is non-recursive, so a subfolder still
    ''' holding a file that was not moved (target existed without overwrite, or the move failed)
    ''' stays, and the error is swallowed. Files directly in dir1 are moved last, and PasteFolder2
    ''' then deletes dir1 itself.
    ''' </summary>
    Private Sub DirMoveRecursive(ByVal dir1 As IO.DirectoryInfo, ByVal dir2 As IO.DirectoryInfo, ByVal overwrite As Boolean)
        Dim di, di2 As IO.DirectoryInfo
        Dim dirs() As IO.DirectoryInfo = dir1.GetDirectories
        For Each di In dirs
            di2 = New System.IO.DirectoryInfo(dir2.FullName & "\" & di.Name)
            If Not di2.Exists Then
                di2.Create()
                di2 = New System.IO.DirectoryInfo(dir2.FullName & "\" & di.Name)
                Try
                    di2.Attributes = di.Attributes
                Catch ex As Exception

                End Try
            End If
            DirMoveRecursive(di, di2, overwrite)
        Next

        For i As Integer = dirs.Length - 1 To 0 Step -1
            Try
                dirs(i).Delete()
            Catch ex As Exception

            End Try
        Next

        Dim fi As System.IO.FileInfo
        Dim Targetname As String
        For Each fi In dir1.GetFiles
            Targetname = dir2.FullName & "\" & fi.Name
            If IO.File.Exists(Targetname) Then
                If overwrite Then
                    Try
                        IO.File.Delete(Targetname)
                        FileMetaData.DeleteFile(Targetname)
                        Dim Sourcename = fi.FullName
                        fi.MoveTo(Targetname)
                        FileMetaData.MoveFile(Sourcename, Targetname)
                    Catch ex As Exception
                    End Try
                End If
            Else
                Try
                    Dim Sourcename = fi.FullName
                    fi.MoveTo(Targetname)
                    FileMetaData.MoveFile(Sourcename, Targetname)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Items pasted successfully in the current run, shown in the final hint; failed items are not
    ''' counted.
    ''' </summary>
    Private PasteCount As Integer = 0
    ''' <summary>
    ''' One step of the paste loop. An empty CutCopyList ends the run: PendingCommand returns to
    ''' none, a copy run keeps its items for the next paste, and the view is refreshed and the count
    ''' shown. Otherwise the first item moves to PasteList before pasting, so PasteFile2 or
    ''' PasteFolder2 can undo that move on error.
    ''' </summary>
    Private Sub PasteNextFileOrFolder()
        If CutCopyList.Count < 1 Then
            'end of current paste-process
            PendingCommand = enPendingCommand.none
            If lastcmdCOPY = True Then
                CutCopyList = PasteList
                PasteList = New List(Of clsFileProps)
            End If
            FL_ifc.refresh(False, False)
            Audio.BusyBeep_Stop(False)

            Dim msgtxt As String = str.MsgItemsPasted.Replace("_X_", PasteCount.ToString)
            MsgBox.ShowHint(msgtxt, MsgBox.enHintType.hint)
            Exit Sub
        End If

        Dim fp As clsFileProps = CutCopyList.Item(0)
        CutCopyList.RemoveAt(0)
        PasteList.Add(fp)

        If fp.isFolder Then
            PasteFolder(fp)
        Else
            PasteFile(fp)
        End If
    End Sub

    ''' <summary>
    ''' Target is the current folder plus the item name. Pasting a local file onto itself gets a
    ''' copy name when copying; when moving it clears CutCopyList and returns without calling
    ''' CheckForPendingCommands, so the run ends at the next call, which finds the list empty.
    ''' </summary>
    Private Sub PasteFile(ByVal fp As clsFileProps)
        Dim fullname As String = FL_ifc.actualpath + fp.name
        If fp.isZipItem = False AndAlso fp.isVirtualItem = False Then
            If fullname = fp.fi.FullName Then
                If lastcmdCOPY Then
                    fullname = find_copyname(FL_ifc.actualpath, fp.name, False)
                Else
                    CutCopyList.Clear()
                    Exit Sub
                End If
            End If
        End If

        ' Existing target: unprotected with overwrite-all is replaced silently; unprotected
        ' otherwise asks; protected with both overwrite-all flags is unprotected and replaced;
        ' protected otherwise asks with the protected-file text. Failures in a silent replace are
        ' swallowed and the run goes on.
        If System.IO.File.Exists(fullname) Then
            Dim writeprotected As Boolean = IsProtected(fullname)
            If writeprotected = False And overwrite_all_files = True Then
                'file already exists, overwrite it
                Try
                    System.IO.File.Delete(fullname)
                    FileMetaData.DeleteFile(fullname)
                    PasteFile2(fp, fullname)
                Catch ex As Exception
                    'sorry, this file cannot be overwritten
                End Try
                CheckForPendingCommands()
            ElseIf writeprotected = False Then
                'file already exists, ask user !
                lastFullname = fullname
                lastFp = fp
                ' The beep stops and the paste waits (PendingCommand none) while the question is
                ' shown; frmAskOverwrite_done restarts the beep unless the answer is Cancel.
                Audio.BusyBeep_Stop(False)
                PendingCommand = enPendingCommand.none
                MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", fullname), MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf frmAskOverwrite_done)
            ElseIf overwrite_all_files = True And overwrite_protected_files = True Then
                Try
                    ClearProtection(fullname)
                    System.IO.File.Delete(fullname)
                    FileMetaData.DeleteFile(fullname)
                    PasteFile2(fp, fullname)
                Catch ex As Exception
                    'sorry, this file cannot be copied
                End Try
                CheckForPendingCommands()
            Else
                'file already exists and is write protected, ask user !
                lastFullname = fullname
                lastFp = fp
                Audio.BusyBeep_Stop(False)
                PendingCommand = enPendingCommand.none
                MsgBox.Show(str.MsgBoxAskOverwriteProtectedFile.Replace("_FILENAME_", fullname), MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf frmAskOverwrite_done)
            End If

        Else
            PasteFile2(fp, fullname)
            CheckForPendingCommands()
        End If
    End Sub
    ''' <summary>
    ''' True when the file exists and has the read-only bit; for a missing file the function ends
    ''' without Return and so gives the Boolean default False.
    ''' </summary>
    Private Function IsProtected(ByVal fullname As String) As Boolean
        If System.IO.File.Exists(fullname) Then
            Dim fi As New System.IO.FileInfo(fullname)
            Return Not (fi.Attributes And IO.FileAttributes.ReadOnly) = 0
        End If
    End Function
    ''' <summary>
    ''' Removes only the read-only bit; a failure is ignored here and shows up when the following
    ''' delete of the file fails.
    ''' </summary>
    Private Sub ClearProtection(ByVal fullname As String)
        If System.IO.File.Exists(fullname) Then
            Dim fi As New IO.FileInfo(fullname)
            Try
                fi.Attributes = fi.Attributes And Not IO.FileAttributes.ReadOnly
            Catch ex As Exception
                'not our problem
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Looks for the first free name among "copy of name", "copy (2) of name", "copy (3) of name"
    ''' and so on in path, checking folders or files according to isFolder. With path \Docs\, name
    ''' a.txt and both \Docs\copy of a.txt and \Docs\copy (2) of a.txt present, it returns
    ''' \Docs\copy (3) of a.txt.
    ''' </summary>
    Private Function find_copyname(ByVal path As String, ByVal name As String, ByVal isFolder As Boolean) As String
        Dim i As Integer = 1
        Dim fullname As String = path + str.copy_X_of.Replace("_X_", " ") + " " + name

        If isFolder Then
            Do While System.IO.Directory.Exists(fullname)
                i += 1
                fullname = path + str.copy_X_of.Replace("_X_", " (" + i.ToString + ") ") + " " + name
            Loop
        Else
            Do While System.IO.File.Exists(fullname)
                i += 1
                fullname = path + str.copy_X_of.Replace("_X_", " (" + i.ToString + ") ") + " " + name
            Loop
        End If

        find_copyname = fullname
    End Function
    ''' <summary>
    ''' Writes nothing when fullname already exists, so callers delete an existing target first. Zip
    ''' items are unpacked only when copying, using ZipPasswordSync; local files are copied or moved
    ''' with their metadata after a free-space check. On error the PasteList entry is undone, the
    ''' item returns to the front of CutCopyList, the beep stops and PendingCommand becomes none,
    ''' which halts the run.
    ''' </summary>
    Private Sub PasteFile2(ByVal fp As clsFileProps, ByVal fullname As String)
        Dim errStatus As Boolean = False

        If System.IO.File.Exists(fullname) = False Then
            'file doesnt exist -> paste now

            If fp.isZipItem Then
                If lastcmdCOPY = True Then
                    Try
                        'unzip file
                        Dim Errors As Integer = Zip.UnzipItem(fp.zi, fullname, ZipPasswordSync, True)
                        Select Case Errors
                            Case 0
                                'OK
                            Case Else
                                errStatus = True
                                Select Case Errors
                                    ' A missing source counts as an error but shows no message.
                                    Case CInt(Tools.Zip.PZipError.FileNotFound) 'source not found -> skip
                                    Case CInt(Tools.Zip.PZipError.OutOfMemory), _
                                    CInt(Tools.Zip.PZipError.CreateFile)
                                        MsgBox.ShowMessage(str.Msg_ZipErrorMemory, MsgBox.enMessageType.error)
                                    ' Wrong or missing password: the partly written target is
                                    ' removed and the password dialog opens with cookie Nothing;
                                    ' its callback stores the password in ZipPasswordSync and
                                    ' re-arms the paste, retrying this item, which is first in
                                    ' CutCopyList again.
                                    Case CInt(Tools.Zip.PZipError.insufficientPassword)
                                        If System.IO.File.Exists(fullname) Then
                                            Try
                                                System.IO.File.Delete(fullname)
                                            Catch ex As Exception

                                            End Try
                                        End If
                                        frmPassword.Show(IO.Path.GetFileName(fp.zi.Name), Nothing)
                                    Case Else
                                        MsgBox.ShowMessage(str.Msg_ZipError, MsgBox.enMessageType.error)
                                End Select
                        End Select
                    Catch ex As Exception
                        errStatus = True
                    End Try
                End If
            Else
                'check if enough memory
                If fp.fi.Length + 4096 >= Memory.GetFreeDiskSpace(IO.Path.GetDirectoryName(fullname)) Then
                    errStatus = True
                    MsgBox.ShowMessage(nt.Strings.General.Msg_OutOfMemory, MsgBox.enMessageType.error)
                End If

                'copy/move file
                If errStatus = False Then
                    Try
                        If lastcmdCOPY = True Then
                            Dim Sourcename = fp.fi.FullName
                            fp.fi.CopyTo(fullname)
                            FileMetaData.CopyFile(Sourcename, fullname)
                        Else
                            Dim Sourcename = fp.fi.FullName
                            fp.fi.MoveTo(fullname)
                            FileMetaData.MoveFile(Sourcename, fullname)
                        End If
                    Catch ex As Exception
                        errStatus = True
                    End Try
                End If
            End If

            'remember pasted files for next copy/cut
            If errStatus Then
                PasteList.RemoveAt(PasteList.Count - 1)
                CutCopyList.Insert(0, fp)
                Audio.BusyBeep_Stop(False)
                PendingCommand = enPendingCommand.none
                Exit Sub
            Else
                PasteCount += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Like PasteFile for folders; zip folders skip the same-path test. An existing target is
    ''' merged without asking when overwrite-all-folders was chosen or a zip extraction is being
    ''' resumed; otherwise the overwrite question opens and frmAskOverwrite_done merges on Yes or
    ''' OK.
    ''' </summary>
    Private Sub PasteFolder(ByVal fp As clsFileProps)
        Dim fullname As String = FL_ifc.actualpath + fp.name
        If Not fp.isZipItem AndAlso fullname = fp.di.FullName Then
            If lastcmdCOPY Then
                fullname = find_copyname(FL_ifc.actualpath, fp.name, True)
            Else
                CutCopyList.Clear()
                Exit Sub
            End If
        End If

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(fullname)

        If di.Exists Then
            'folder already exists
            If overwrite_all_folders = True OrElse (fp.isZipItem AndAlso fp.zi.UnzipFolder_LastIndex > 0) Then
                PasteFolder2(fp, di, True)
                CheckForPendingCommands()
            Else
                'ask user to overwrite files/folders with same name within directory
                lastFullname = fullname
                lastFp = fp
                Audio.BusyBeep_Stop(False)
                PendingCommand = enPendingCommand.none
                MsgBox.Show(str.MsgBoxAskOverwriteFolder.Replace("_FOLDERNAME_", fullname), MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf frmAskOverwrite_done)
            End If

        Else
            'folder doesnt exist -> create it
            PasteFolder2(fp, di, True)
            CheckForPendingCommands()
        End If
    End Sub
    ''' <summary>
    ''' Zip folders are extracted into di_target with overwr as their overwrite mode. For local
    ''' folders the target is created with the source attributes, the whole source size is checked
    ''' against free space, and the tree is copied or moved; after a move the emptied source folder
    ''' is deleted. Exceptions from the copy or move are swallowed and the item still counts as
    ''' pasted.
    ''' </summary>
    Private Sub PasteFolder2(ByVal fp As clsFileProps, ByVal di_target As IO.DirectoryInfo, ByVal overwr As Boolean)
        Dim errStatus As Boolean = False

        If fp.isZipItem Then
            If lastcmdCOPY = True Then
                Try
                    'unzip file
                    Dim Errors As Integer = Zip.UnzipItem(fp.zi, di_target.FullName, ZipPasswordSync, overwr)
                    Select Case Errors
                        Case 0
                            'OK
                        Case Else
                            errStatus = True
                            Select Case Errors
                                Case CInt(Tools.Zip.PZipError.FileNotFound) 'source not found -> skip
                                Case CInt(Tools.Zip.PZipError.OutOfMemory), _
                                CInt(Tools.Zip.PZipError.CreateFile)
                                    MsgBox.ShowMessage(str.Msg_ZipErrorMemory, MsgBox.enMessageType.error)
                                Case CInt(Tools.Zip.PZipError.insufficientPassword)
                                    ' For a folder the partly written file is the one recorded in
                                    ' UnzipFolder_LastFile; it is removed before the password
                                    ' dialog opens.
                                    If System.IO.File.Exists(fp.zi.UnzipFolder_LastFile) Then
                                        Try
                                            System.IO.File.Delete(fp.zi.UnzipFolder_LastFile)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                    frmPassword.Show(IO.Path.GetFileName(fp.zi.UnzipFolder_LastFile), Nothing)

                                Case Else
                                    MsgBox.ShowMessage(str.Msg_ZipError, MsgBox.enMessageType.error)
                            End Select
                    End Select
                Catch ex As Exception
                    errStatus = True
                End Try
            End If
        Else
            If Not di_target.Exists Then
                Try
                    di_target.Create()
                Catch ex As Exception
                    MsgBox.ShowMessage(nt.Strings.General.Msg_OutOfMemory, MsgBox.enMessageType.error)
                    errStatus = True
                End Try
                If Not errStatus Then
                    Try
                        di_target.Attributes = fp.di.Attributes
                    Catch ex As Exception

                    End Try
                End If
            End If

            'check available disk space
            If Not errStatus Then
                ' Compares the full source tree size with free space, without the spare margin
                ' used for files; the check also runs for a move.
                If Memory.GetDirSize(fp.di, False) >= _
                    Memory.GetFreeDiskSpace(di_target.FullName) Then
                    errStatus = True
                    MsgBox.ShowMessage(nt.Strings.General.Msg_OutOfMemory, MsgBox.enMessageType.error)
                End If
            End If

            If Not errStatus Then
                Try
                    If lastcmdCOPY = True Then
                        DirCopyRecursive(fp.di, di_target, overwr)
                    Else
                        DirMoveRecursive(fp.di, di_target, overwr)
                        fp.di.Delete()
                    End If
                Catch ex As Exception
                    'cannot copy folder
                End Try
            End If

        End If

        ' Same undo as in PasteFile2: the item returns to the front of CutCopyList and the run
        ' halts.
        If errStatus Then
            PasteList.RemoveAt(PasteList.Count - 1)
            CutCopyList.Insert(0, fp)
            PendingCommand = enPendingCommand.none
            Audio.BusyBeep_Stop(False)
        Else
            PasteCount += 1
        End If
    End Sub

    ''' <summary>
    ''' FreeRamInKb is converted with CInt, so the value must fit an Integer.
    ''' </summary>
    Private Sub DoMemory()
        Dim freemem As Integer = CInt(Memory.FreeRamInKb)
        Dim msg As String = str.AvailableMemory.Replace("_X_", freemem.ToString)
        MsgBox.Show(msg, MsgBox.enButtons.Ok, , Nothing)
    End Sub

    ''' <summary>
    ''' GetMarkingsCount returns folders and files separately; the message shows their sum.
    ''' </summary>
    Private Sub DoMarkedObjects()
        Dim marked_folder, marked_files As Integer
        FL_ifc.GetMarkingsCount(marked_folder, marked_files)
        Dim msg As String = str.MsgXObjectsMarked.Replace("_X_", (marked_folder + marked_files).ToString)
        MsgBox.Show(msg, MsgBox.enButtons.Ok, , Nothing)
    End Sub

    Private Sub frmDProperties_done()
        'refresh filemanager
        FL_ifc.refresh(True, False)
    End Sub

    Private Sub frmFProperties_done()
        'refresh filemanager
        FL_ifc.refresh(True, False)
    End Sub

    ''' <summary>
    ''' Runs whatever the dialog result; SelectItem gets only the last path part, the name of the
    ''' new folder.
    ''' </summary>
    Private Sub frmNewDir_done(ByVal result As System.Windows.Forms.DialogResult, ByVal NewDirFullname As String)
        BringToFront()
        FL_ifc.refresh(False, False) 'dont waste time by reading filesystem
        FL_ifc.SelectItem(IO.Path.GetFileName(NewDirFullname))
    End Sub

    ''' <summary>
    ''' Only OK creates the folder, using the full virtual path returned by the dialog.
    ''' </summary>
    Private Sub frmNewDir_done_FTP(ByVal result As System.Windows.Forms.DialogResult, ByVal NewDirFullname As String)
        BringToFront()
        If result = Windows.Forms.DialogResult.OK Then FL_ifc.FTP_NewFolder(NewDirFullname)
    End Sub

    ''' <summary>
    ''' Reselects the account by the name the FTP dialog returns, after refreshing the view.
    ''' </summary>
    Private Sub frmFtpProps_done_FTP(ByVal result As System.Windows.Forms.DialogResult, ByVal itemname As String)
        BringToFront()
        FL_ifc.refresh(False, False)
        FL_ifc.SelectItem(itemname)
    End Sub

    ''' <summary>
    ''' Yes overwrites this item, and OK overwrites it plus all further items of the same kind. No
    ''' skips it. Cancel empties CutCopyList, so the CheckForPendingCommands at the end ends the
    ''' paste with the count so far; otherwise it goes on with the next item.
    ''' </summary>
    Private Sub frmAskOverwrite_done(ByVal result As System.Windows.Forms.DialogResult)
        Dim ovr As Boolean = False
        Dim cont As Boolean = True

        BringToFront()
        ' Re-arms the run that PasteFile or PasteFolder paused by setting PendingCommand to none.
        PendingCommand = enPendingCommand.paste
        Select Case result
            Case Windows.Forms.DialogResult.Yes
                ovr = True
            Case Windows.Forms.DialogResult.OK
                'yes and remember !
                ovr = True
                If lastFp.isFolder Then
                    overwrite_all_folders = True
                Else
                    overwrite_all_files = True
                    ' OK on a protected file also allows later protected files, which PasteFile
                    ' then replaces without asking.
                    If IsProtected(lastFullname) Then overwrite_protected_files = True
                End If
            Case Windows.Forms.DialogResult.No
                ovr = False
            Case Windows.Forms.DialogResult.Cancel
                CutCopyList.Clear()
                cont = False
        End Select

        If cont Then Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)

        ' For files the existing target is deleted first because PasteFile2 writes nothing when
        ' the target exists; a failed delete skips the item.
        If ovr Then
            If lastFp.isFolder Then
                Dim di As New System.IO.DirectoryInfo(lastFullname)
                PasteFolder2(lastFp, di, True)
            Else
                If IsProtected(lastFullname) Then ClearProtection(lastFullname)
                Try
                    System.IO.File.Delete(lastFullname)
                    PasteFile2(lastFp, lastFullname)
                Catch ex As Exception

                End Try
            End If
        End If
        CheckForPendingCommands()
    End Sub

    ''' <summary>
    ''' Every answer goes on to frmAskDelete_done, which deletes only on Yes.
    ''' </summary>
    Private Sub frmAskDeleteReadonly_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.Yes Then
            'remove readonly attributes
            DeleteReadonlyAttributes(DeleteList)
        End If
        frmAskDelete_done(result) 'then delete files
    End Sub

    ''' <summary>
    ''' Only Yes acts. Virtual lists are cast back to clsFileProps and sent to FTP deletion; local
    ''' lists are deleted, the view is refreshed and a failure is reported with a message whose
    ''' callback only brings the form to the front.
    ''' </summary>
    Private Sub frmAskDelete_done(ByVal result As System.Windows.Forms.DialogResult)
        BringToFront()

        Select Case result
            Case Windows.Forms.DialogResult.Yes
                'delete all files in deletelist
                If IsVirtual(DeleteList) Then
                    Dim ftplist As New List(Of clsFileProps)
                    For Each o As Object In DeleteList
                        ftplist.Add(CType(o, clsFileProps))
                    Next
                    FL_ifc.FTP_delete(ftplist)

                Else
                    Dim success As Boolean = DelFilesInList(DeleteList)
                    FL_ifc.refresh(True, False)
                    If success = False Then
                        MsgBox.Show(str.MsgCouldntDelete, MsgBox.enButtons.Ok, , AddressOf frmDelErr_done)
                    End If
                End If

            Case Windows.Forms.DialogResult.No
            Case Windows.Forms.DialogResult.Cancel
            Case Windows.Forms.DialogResult.Abort
            Case Windows.Forms.DialogResult.Retry
            Case Windows.Forms.DialogResult.Ignore
        End Select
    End Sub

    ''' <summary>
    ''' Uses the selection at the time of the answer and checks again that it is an FTP account root
    ''' before removing the account.
    ''' </summary>
    Private Sub frmAskDelFTP_done(ByVal result As System.Windows.Forms.DialogResult)
        BringToFront()
        If result = Windows.Forms.DialogResult.Yes AndAlso Not FL_ifc.SelectedItem Is Nothing Then
            Dim fp As clsFileProps = FL_ifc.SelectedItem
            If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
                Tools.FTP.RemoveAccount(fp.vi.account)
                FL_ifc.refresh(True, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides from the first entry only: True when it is a virtual clsFileProps; an empty list is
    ''' not virtual.
    ''' </summary>
    Private Function IsVirtual(ByVal DeleteList As ArrayList) As Boolean
        If DeleteList.Count <= 0 Then Return False

        Dim o As Object = DeleteList.Item(0)
        If o.GetType.Name = "clsFileProps" AndAlso CType(o, clsFileProps).isVirtualItem Then
            Return True
        End If

        Return False
    End Function

    Private Sub frmDelErr_done(ByVal result As System.Windows.Forms.DialogResult)
        BringToFront()
    End Sub

    ''' <summary>
    ''' ValuesChanged is True only when the dialog changed the filter, and only then are the
    ''' settings written to FileManager.xml.
    ''' </summary>
    Private Sub frmFilter_done(ByVal ValuesChanged As Boolean)
        If ValuesChanged Then SaveUserSettings()
        BringToFront()
        FL_ifc.refresh(False, False) 'dont waste time by reading filesystem
    End Sub

    ''' <summary>
    ''' String entries in the result cannot be navigated to and are ignored. The hit's folder
    ''' becomes the current path, with a backslash added unless it is empty or already has one, and
    ''' the first list item with the hit's name is selected.
    ''' </summary>
    Private Sub frmSearch_done(ByVal result As DialogResult, ByVal item As Search.clsMyItem)
        If result = Windows.Forms.DialogResult.OK Then
            If item Is Nothing Then Exit Sub
            If item.IsString Then Exit Sub

            Dim path As String = item.GetPath
            Dim name As String = item.GetName

            If Not (path = "" OrElse path.EndsWith("\")) Then path = path + "\"
            FL_ifc.actualpath = path
            FL_ifc.refresh(False, False)

            For Each item0 As clsFileProps In FileList.Items
                If item0.name = name Then
                    Try
                        FileList.SelectedItem = item0
                    Catch ex As Exception

                    End Try
                    Exit For
                End If
            Next

        End If
    End Sub
    Private Sub frmSorting_done(ByVal ValuesChanged As Boolean)
        If ValuesChanged Then SaveUserSettings()
        BringToFront()
        FL_ifc.refresh(False, False) 'dont waste time by reading filesystem
    End Sub

    ''' <summary>
    ''' Click on the "Files" entry registered in MyNew: the list is refreshed before the form is
    ''' shown.
    ''' </summary>
    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        FL_ifc.refresh(True, False)
        ShowMe()
    End Sub

    ''' <summary>
    ''' Suspending is denied while a zip job is busy, with the busy message shown.
    ''' </summary>
    Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
        'consider other apps like background prozesses, if application is needed
        If Zip.Busy Then
            deny = True
            MsgBox.ShowMessage(str.Msg_ZipIsBusy, MsgBox.enMessageType.error)
        End If
    End Sub

    ''' <summary>
    ''' Called after each processed key, so a paste that a dialog callback re-armed moves on without
    ''' further user action.
    ''' </summary>
    Private Sub FormReader_ON_EndOfKeyProcessing() Handles FormReader.ON_EndOfKeyProcessing
        CheckForPendingCommands()
    End Sub

    ''' <summary>
    ''' Acts only on Delete in FileList, and only on the make code; the break code of Delete is
    ''' still marked handled, and every other key is passed on unhandled.
    ''' </summary>
    Private Sub FormReader_ON_Key(ByVal C As nt.FormReader.clsControl, ByVal e As nt.Keyboard.clsPS2Keys) Handles FormReader.ON_Key
        If e.Handled Then Exit Sub

        If C.C Is FileList Then
            e.Handled = True
            Select Case e.KeyData
                Case Keys.Delete
                    If e.IsMakeCode Then DoDelete()
                Case Else
                    e.Handled = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Set by the zip end and out-of-space events when the list is not focused; the next GotFocus
    ''' refreshes once and clears it.
    ''' </summary>
    Private FileList_RefreshOnGotFocus As Boolean = False
    Private Sub FileList_GotFocus(sender As Object, e As EventArgs) Handles FileList.GotFocus
        If FileList_RefreshOnGotFocus Then
            FL_ifc.refresh(True, False)
            FileList_RefreshOnGotFocus = False
        End If
    End Sub

    Private Sub FileList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FileList.SelectedIndexChanged
        UpdateMenuVisibility()
    End Sub

    ''' <summary>
    ''' Recomputes every menu item's Enabled state from the selected item, only while the list has
    ''' focus. Here writeprotected means the root folder with internal files hidden; it blocks new
    ''' folder, delete, rename, cut and paste.
    ''' </summary>
    Private Sub UpdateMenuVisibility()
        If Not FileList.Focused Then Exit Sub
        'set menu visibility
        Dim noCurrent As Boolean = (FileList.SelectedItem Is Nothing)
        Dim fp As clsFileProps = Nothing
        If Not noCurrent Then fp = CType(FileList.SelectedItem, clsFileProps)

        Dim isFtpAccount As Boolean = False
        If Not noCurrent AndAlso fp.isVirtualItem AndAlso fp.vi.IsRoot Then isFtpAccount = True

        Dim writeprotected As Boolean = False
        If FL_ifc.actualpath = "\" AndAlso Not FL_ifc.FileFilter.ShowInternalFiles Then writeprotected = True

        MI_NewFolder.Enabled = Not ((Not noCurrent AndAlso fp.isZipItem) OrElse writeprotected)
        MI_NewFTP.Enabled = False 'dont implement new ftp folder
        MI_FileOpen.Enabled = Not noCurrent AndAlso (Not fp.isZipItem) AndAlso (Not fp.isVirtualItem OrElse fp.vi.IsFolder)
        MI_FileDelete.Enabled = Not (noCurrent OrElse Not fp.isDeletable OrElse writeprotected)

        MI_ShareLink.Enabled = False 'dont implement share link
        MI_FileRename.Enabled = Not (noCurrent OrElse fp.IsProtected OrElse (isFtpAccount AndAlso fp.vi.account.IsDropbox(False)) OrElse writeprotected)
        MI_FileProperties.Enabled = Not noCurrent

        MI_Cut.Enabled = Not (noCurrent OrElse fp.isZipItem OrElse fp.isVirtualItem OrElse Not fp.isDeletable OrElse writeprotected)
        MI_Copy.Enabled = Not (noCurrent OrElse isFtpAccount)
        MI_Paste.Enabled = Not (writeprotected OrElse (Not noCurrent AndAlso fp.isZipItem))

        MI_Mark.Enabled = Not (noCurrent OrElse isFtpAccount)
        MI_MarkAll.Enabled = Not (noCurrent OrElse isFtpAccount)
        MI_InvertMarking.Enabled = Not noCurrent
        MI_Find.Enabled = noCurrent OrElse (Not fp.isZipItem AndAlso (Not fp.isVirtualItem OrElse isFtpAccount))
        MI_SetBookmark.Enabled = True
        MI_JumpBookmark.Enabled = True
        MI_ToggleBookmark.Enabled = True

        ' Zip and Unzip exclude each other by extension, compared in lower case: "Photos.ZIP"
        ' disables Zip and, for a local file, enables Unzip; a folder can be zipped but never
        ' unzipped.
        MI_Zip.Enabled = Not (noCurrent OrElse fp.isZipItem OrElse (IO.Path.GetExtension(fp.name).ToLower = ".zip") OrElse fp.isVirtualItem)
        MI_Unzip.Enabled = Not (noCurrent OrElse fp.isZipItem OrElse fp.isVirtualItem OrElse fp.isFolder OrElse (IO.Path.GetExtension(fp.name).ToLower <> ".zip"))
        MI_Refresh.Enabled = Not (noCurrent OrElse Not fp.isVirtualItem)
    End Sub

    Private Sub FL_ifc_ContentChanged() Handles FL_ifc.ContentChanged
        UpdateMenuVisibility()
    End Sub

    ''' <summary>
    ''' Offers the activated file together with the marked files; consumed goes back to FL_ifc
    ''' through ByRef.
    ''' </summary>
    Private Sub FL_ifc_File_Activated(fp As clsFileProps, ByRef consumed As Boolean) Handles FL_ifc.File_Activated
        nt.AppManager.OfferFile(fp.fi.FullName, GetMarkedFiles, consumed)
    End Sub

    ''' <summary>
    ''' Hooked only on older OS versions in MyNew; Path and Inserted are not used, and changes are
    ''' ignored while the list is not focused.
    ''' </summary>
    Private Sub FL_ifc_FileListChanged(Path As String, Inserted As Boolean)
        If Not FileList.Focused Then Exit Sub
        FL_ifc.refresh(True, False)
    End Sub

#End Region

#Region "zip"
    ''' <summary>
    ''' The zip engine; its events below keep ZipProgress current and drive the overwrite and
    ''' password questions.
    ''' </summary>
    Private WithEvents oZip As New Tools.Zip
    ''' <summary>
    ''' One shared record for the zip overwrite question and the unzip existing-file question; each
    ''' callback reads it, so a new question replaces the data of an older one.
    ''' </summary>
    Private AskOverwriteAsyncDlgData As New ZipDlgData
    ''' <summary>
    ''' Password for zip items during paste; DoPaste clears it and frmPassword_done sets it.
    ''' </summary>
    Private ZipPasswordSync As String = ""

#Region "zip events"
    Private Sub oZip_OnStart(ByVal Operation As Tools.Zip.PZipOperation) Handles oZip.OnStart

    End Sub

    ''' <summary>
    ''' Progress events without a total or without a file name are ignored, so the view keeps the
    ''' last valid entry.
    ''' </summary>
    Private Sub oZip_OnProgress(ByVal Filename As String, ByVal FileNumber As Integer, ByVal TotalNumberOfFiles As Integer, ByVal Operation As Tools.Zip.PZipOperation) Handles oZip.OnProgress
        If TotalNumberOfFiles <= 0 Then Exit Sub 'no zip size
        If IO.Path.GetFileName(Filename) = "" Then Exit Sub 'no filename
        ZipProgress.State = ZipProgressData.enState.running
        ZipProgress.CurrentFilename = Filename
        ZipProgress.CurrentFileNumber = FileNumber
        ZipProgress.TotalFileCnt = TotalNumberOfFiles
        ZipProgress.Operation = Operation
    End Sub

    ''' <summary>
    ''' Ends a job: the state becomes free, so the callback shows the elapsed time; the list is
    ''' refreshed now if focused, otherwise on its next focus.
    ''' </summary>
    Private Sub oZip_OnEnd(ByVal Operation As Tools.Zip.PZipOperation, ByVal ElapsedTime As Double) Handles oZip.OnEnd
        ZipProgress.State = ZipProgressData.enState.free
        ZipProgress.TotalTime = ElapsedTime
        If FileList.Focused Then FL_ifc.refresh(True, False) Else FileList_RefreshOnGotFocus = True
        frmProgress.ShowEnd()
    End Sub

    ''' <summary>
    ''' Frees the state so a new job can be shown, reports the error and hides the progress view.
    ''' </summary>
    Private Sub oZip_OnError(ByVal ErrorDFZ As Tools.Zip.PZipError, ByVal Source As String) Handles oZip.OnError
        ZipProgress.State = ZipProgressData.enState.free
        MsgBox.ShowMessage(str.Msg_ZipError, MsgBox.enMessageType.error)
        frmProgress.Hide()
    End Sub

    Private Sub oZip_OnCorrupt(ByVal source As String) Handles oZip.OnCorrupt
        ZipProgress.State = ZipProgressData.enState.free
        MsgBox.ShowMessage(str.Msg_ZipCorrupt, MsgBox.enMessageType.error)
        frmProgress.Hide()
    End Sub

    Private Sub oZip_OnNotEnoughSpace(ByVal FreeSpace As Long, ByVal RequiredSpace As Long) Handles oZip.OnNotEnoughSpace
        ZipProgress.State = ZipProgressData.enState.free
        If FileList.Focused Then FL_ifc.refresh(True, False) Else FileList_RefreshOnGotFocus = True
        MsgBox.ShowMessage(str.Msg_ZipErrorMemory, MsgBox.enMessageType.error)
        frmProgress.Hide()
    End Sub

    ''' <summary>
    ''' Packs the position of the interrupted unzip into a new ZipDlgData and passes it as the
    ''' password dialog's cookie; frmPassword_done recognizes it by type name and resumes with
    ''' ResumeUnzip.
    ''' </summary>
    Private Sub oZip_OnWrongPassword(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As Tools.Zip.PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal overwrite As Tools.Zip.PZipOverwrite) Handles oZip.OnWrongPassword
        Dim ZipData As New ZipDlgData
        ZipData.Destination = Dest
        ZipData.Zipfile = Source
        ZipData.CurrentFile = FileName
        ZipData.operation = operation
        ZipData.TotalNumber = TotalNumber
        ZipData.CurrentIndex = index
        ZipData.overwrite = overwrite
        frmPassword.Show(FileName, ZipData)
    End Sub

    ''' <summary>
    ''' Stores where the unzip stopped in the shared record and asks; AskOverwriteUnzipAsync_done
    ''' resumes with the chosen overwrite mode.
    ''' </summary>
    Private Sub oZip_OnExistingFile(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As Tools.Zip.PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal Password As String) Handles oZip.OnExistingFile
        With AskOverwriteAsyncDlgData
            .Destination = Dest
            .Zipfile = Source
            .CurrentFile = FileName
            .operation = operation
            .TotalNumber = TotalNumber
            .CurrentIndex = index
            .password = Password
        End With
        MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", FileName), MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf AskOverwriteUnzipAsync_done)
    End Sub

#End Region

    Private ZipProgress As New ZipProgressData
    ''' <summary>
    ''' State goes to initiated when a job starts, running with each progress event, and free on
    ''' end, error, corrupt archive, space shortage or cancel.
    ''' </summary>
    Private Class ZipProgressData
        Public Enum enState
            initiated
            running
            free
        End Enum

        Public State As enState = enState.free
        Public ZipFilename As String = ""
        Public Operation As Tools.Zip.PZipOperation
        Public CurrentFilename As String = ""
        Public CurrentFileNumber As Integer = 0
        Public TotalFileCnt As Integer = 0
        Public TotalTime As Double = 0
    End Class
    ''' <summary>
    ''' Fills the three ByRef texts the progress dialog shows; the archive name is always returned,
    ''' and the other two depend on the state.
    ''' </summary>
    Private Sub ZipProgressCallback(ByRef Zipfile As String, ByRef CurrentFile As String, ByRef Progress As String)
        Zipfile = ZipProgress.ZipFilename
        Select Case ZipProgress.State

            Case ZipProgressData.enState.free
                CurrentFile = ""
                Progress = str.Msg_ZipFinished.Replace("_X_", ZipProgress.TotalTime.ToString)

            Case ZipProgressData.enState.initiated
                CurrentFile = ""
                Progress = str.Msg_ZipStarted

            Case ZipProgressData.enState.running
                CurrentFile = IO.Path.GetFileName(ZipProgress.CurrentFilename)
                ' CurrentFileNumber is the file in work, so one less is reported as done: file 3
                ' of 10 gives "2 of 10 done."; values below 1 are shown as 0.
                Dim A As Integer = ZipProgress.CurrentFileNumber - 1
                If A < 0 Then A = 0
                Progress = str.Msg_ZipProgress.Replace("_X_", A.ToString).Replace("_Y_", ZipProgress.TotalFileCnt.ToString)

        End Select
    End Sub
    ''' <summary>
    ''' The state is set before the job starts, so the progress view first shows the started text;
    ''' folders go to ZipDir and files to ZipFile.
    ''' </summary>
    Private Sub StartZip(ByVal fpSource As clsFileProps, ByVal Destination As String, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        ZipProgress.ZipFilename = Destination
        If fpSource.isFolder Then
            oZip.ZipDir(fpSource.di.FullName, Destination, Password)
        Else
            oZip.ZipFile(fpSource.fi.FullName, Destination, Password)
        End If
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub
    Private Sub StartUnzip(ByVal Zipfile As String, ByVal Destination As String, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        ZipProgress.ZipFilename = Zipfile
        oZip.Unzip(Zipfile, Destination, Password, 0, -1, Tools.Zip.PZipOverwrite.ask) 'fetch all files
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub

    ''' <summary>
    ''' Continues from the position stored in pd; ZipFilename is kept from the start of the job.
    ''' </summary>
    Private Sub ResumeUnzip(ByVal pd As ZipDlgData, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        oZip.Unzip(pd.Zipfile, pd.Destination, Password, pd.TotalNumber, pd.CurrentIndex, pd.overwrite)
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub

    ''' <summary>
    ''' The write test needs a trailing separator, so one is added except for the root; StartUnzip
    ''' gets the name as chosen. Cancel only refreshes the view.
    ''' </summary>
    Private Sub frmUnzip_done(ByVal Zipfile As String, ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String)
        If result = DialogResult.OK Then
            Dim p2 As String = fullname
            If p2 <> CStr(IO.Path.DirectorySeparatorChar) Then p2 = p2 + CStr(IO.Path.DirectorySeparatorChar)
            If IsWriteProtected(p2) Then
                'write protection test
                MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)
            Else
                StartUnzip(Zipfile, fullname, "")
            End If
        Else
            'unzip dlg canceled
            FL_ifc.refresh(True, False)
        End If
    End Sub

    ''' <summary>
    ''' A cookie of Nothing comes from the paste path (PasteFile2, PasteFolder2), a ZipDlgData
    ''' cookie from oZip_OnWrongPassword during a plain unzip job.
    ''' </summary>
    Private Sub frmPassword_done(ByVal result As System.Windows.Forms.DialogResult, ByVal Password As String, ByVal cookie As Object)

        If cookie Is Nothing Then
            'continue "normal" paste
            Select Case result
                Case DialogResult.OK
                    PendingCommand = enPendingCommand.paste
                    ZipPasswordSync = Password
                Case DialogResult.Ignore 'skip file
                    'put first file from cutcopylist at the end of pastelist -> next will be processed
                    PasteList.Add(CutCopyList(0))
                    CutCopyList.RemoveAt(0)
                    ZipPasswordSync = Password
                    PendingCommand = enPendingCommand.paste
                ' Cancel appends the items of PasteList to CutCopyList and stops the run.
                Case DialogResult.Cancel 'skip all
                    CutCopyList.AddRange(PasteList)
                    PendingCommand = enPendingCommand.none
            End Select

        ElseIf cookie.GetType.Name = "ZipDlgData" Then
            Dim pd As ZipDlgData = CType(cookie, ZipDlgData)
            Select Case result
                Case DialogResult.OK
                    ResumeUnzip(pd, Password)
                Case DialogResult.Ignore 'skip file
                    'continue with next file
                    pd.CurrentIndex += 1
                    ResumeUnzip(pd, Password)
                Case Else
                    Zip_Cancel()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The name always gets a .zip extension: \Docs\backup becomes \Docs\backup.zip and report.txt
    ''' becomes report.zip. Its folder plus a separator is write-tested, so \Docs\backup.zip tests
    ''' \Docs\.
    ''' </summary>
    Private Sub frmZip_done(ByVal result As DialogResult, ByVal fullname As String, ByVal Password As String)
        If result = Windows.Forms.DialogResult.OK Then
            'zip
            fullname = IO.Path.ChangeExtension(fullname, ".zip")
            Dim p2 As String = IO.Path.GetDirectoryName(fullname)
            If p2 <> CStr(IO.Path.DirectorySeparatorChar) Then p2 = p2 + CStr(IO.Path.DirectorySeparatorChar)

            If IsWriteProtected(p2) Then
                'write protection test
                MsgBox.ShowMessage(nt.Strings.General.Msg_StorageMediaIsWriteprotected, MsgBox.enMessageType.hint)
            ElseIf IO.File.Exists(fullname) Then
                'ask user to overwrite file
                With AskOverwriteAsyncDlgData
                    .Zipfile = fullname
                    .password = Password
                End With
                ' OK/Cancel with Cancel as default; name and password wait in the shared record
                ' for AskOverwriteZipAsync_done.
                MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", fullname), MsgBox.enButtons.OkCancel, MsgBox.enDefaultBt.BtCancel, AddressOf AskOverwriteZipAsync_done)
            Else
                ' Zips the item selected at this moment, read again from the list.
                Dim fp As clsFileProps = CType(FileList.SelectedItem, clsFileProps)
                StartZip(fp, fullname, Password)
            End If

        Else 'cancel
            FL_ifc.refresh(True, False)
        End If
    End Sub

    ''' <summary>
    ''' Only OK starts the job, again with the item selected when the answer arrives.
    ''' </summary>
    Private Sub AskOverwriteZipAsync_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.OK Then
            With AskOverwriteAsyncDlgData
                Dim fp As clsFileProps = CType(FileList.SelectedItem, clsFileProps)
                StartZip(fp, .Zipfile, .password)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Yes maps to ask_yes, OK to always and No to never; Cancel stops the job, and any other
    ''' answer resumes only an unzip operation.
    ''' </summary>
    Private Sub AskOverwriteUnzipAsync_done(ByVal result As System.Windows.Forms.DialogResult)
        With AskOverwriteAsyncDlgData
            Select Case result
                Case Windows.Forms.DialogResult.Yes
                    .overwrite = Tools.Zip.PZipOverwrite.ask_yes
                Case Windows.Forms.DialogResult.OK
                    .overwrite = Tools.Zip.PZipOverwrite.always
                Case Windows.Forms.DialogResult.No
                    .overwrite = Tools.Zip.PZipOverwrite.never
            End Select


            If result = Windows.Forms.DialogResult.Cancel Then
                Zip_Cancel()
            ElseIf .operation = Tools.Zip.PZipOperation.unzip Then 'resume unzip
                oZip.Unzip(.Zipfile, .Destination, .password, .TotalNumber, .CurrentIndex, .overwrite)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Frees the progress state, refreshes the list and hides the progress view.
    ''' </summary>
    Private Sub Zip_Cancel()
        ZipProgress.State = ZipProgressData.enState.free
        FL_ifc.refresh(True, False)
        frmProgress.Hide()
    End Sub

    ''' <summary>
    ''' Position and settings of an interrupted zip operation, handed back to Unzip when resuming;
    ''' overwrite starts as ask.
    ''' </summary>
    Private Class ZipDlgData
        Public Destination As String
        Public Zipfile As String
        Public CurrentFile As String
        Public CurrentIndex As Integer
        Public operation As Tools.Zip.PZipOperation
        Public TotalNumber As Integer
        Public overwrite As Tools.Zip.PZipOverwrite = Tools.Zip.PZipOverwrite.ask
        Public password As String = ""
    End Class
#End Region

#Region "required "
    ''' <summary>
    ''' Each dialog below is created on first use and its done event hooked once, so later Show
    ''' calls reuse the instance and its handler.
    ''' </summary>
    Private m_frmDProperties As DirProperties
    Private ReadOnly Property frmDProperties() As DirProperties
        Get
            If m_frmDProperties Is Nothing Then
                m_frmDProperties = New DirProperties
                AddHandler m_frmDProperties.done, AddressOf frmDProperties_done
            End If
            Return m_frmDProperties
        End Get
    End Property

    Private m_frmFProperties As FileProperties
    Private ReadOnly Property frmFProperties() As FileProperties
        Get
            If m_frmFProperties Is Nothing Then
                m_frmFProperties = New FileProperties
                AddHandler m_frmFProperties.done, AddressOf frmFProperties_done
            End If
            Return m_frmFProperties
        End Get
    End Property

    ''' <summary>
    ''' No done handler here: DoNewFolder passes the callback with each Show.
    ''' </summary>
    Private m_frmNewDir As nt.NewDirectory
    Private ReadOnly Property frmNewDir() As nt.NewDirectory
        Get
            If m_frmNewDir Is Nothing Then
                m_frmNewDir = New nt.NewDirectory
            End If
            Return m_frmNewDir
        End Get
    End Property

    Private m_frmFilter As FileFilter
    Private ReadOnly Property frmFilter() As FileFilter
        Get
            If m_frmFilter Is Nothing Then
                m_frmFilter = New FileFilter
                AddHandler m_frmFilter.done, AddressOf frmFilter_done
            End If
            Return m_frmFilter
        End Get
    End Property

    Private m_frmSorting As Sorting
    Private ReadOnly Property frmSorting() As Sorting
        Get
            If m_frmSorting Is Nothing Then
                m_frmSorting = New Sorting
                AddHandler m_frmSorting.done, AddressOf frmSorting_done
            End If
            Return m_frmSorting
        End Get
    End Property

    ''' <summary>
    ''' No handler either; callers pass ZipProgressCallback to Show.
    ''' </summary>
    Private m_frmProgress As Progress
    Private ReadOnly Property frmProgress() As Progress
        Get
            If m_frmProgress Is Nothing Then
                m_frmProgress = New Progress
            End If
            Return m_frmProgress
        End Get
    End Property

    Private m_frmZip As ZipDlg
    Private ReadOnly Property frmZip() As ZipDlg
        Get
            If m_frmZip Is Nothing Then
                m_frmZip = New ZipDlg
                AddHandler m_frmZip.done, AddressOf frmZip_done
            End If
            Return m_frmZip
        End Get
    End Property

    Private m_frmUnzip As [Unzip]
    Private ReadOnly Property frmUnzip() As [Unzip]
        Get
            If m_frmUnzip Is Nothing Then
                m_frmUnzip = New [Unzip]
                AddHandler m_frmUnzip.done, AddressOf frmUnzip_done
            End If
            Return m_frmUnzip
        End Get
    End Property

    Private m_frmPassword As PasswordDlg
    Private ReadOnly Property frmPassword() As PasswordDlg
        Get
            If m_frmPassword Is Nothing Then
                m_frmPassword = New PasswordDlg
                AddHandler m_frmPassword.done, AddressOf frmPassword_done
            End If
            Return m_frmPassword
        End Get
    End Property

    Private m_frmSearch As Search
    Private ReadOnly Property frmSearch() As Search
        Get
            If m_frmSearch Is Nothing Then
                m_frmSearch = New Search
                AddHandler m_frmSearch.done, AddressOf frmSearch_done
            End If
            Return m_frmSearch
        End Get
    End Property

    Private m_frmFtpProps As FtpProperties
    Private ReadOnly Property frmFtpProps() As FtpProperties
        Get
            If m_frmFtpProps Is Nothing Then
                m_frmFtpProps = New FtpProperties
                AddHandler m_frmFtpProps.done, AddressOf frmFtpProps_done_FTP
            End If
            Return m_frmFtpProps
        End Get
    End Property

#End Region

    ''' <summary>
    ''' WithEvents so ON_Key and ON_EndOfKeyProcessing reach the handlers above; it is created in
    ''' MyNew.
    ''' </summary>
    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' WithEvents so menu clicks and suspend requests reach AppManager_On_MenuItemClick and
    ''' AppManager_On_RequestSuspend.
    ''' </summary>
    Private WithEvents AppManager As nt.AppManager

End Class
