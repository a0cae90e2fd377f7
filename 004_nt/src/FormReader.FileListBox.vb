Partial Public Class FormReader

    ''' <summary>Makes LB a file list: it shows the folder actualpath and steps through folders, zip files and FTP accounts.</summary>
    Public Function InitFileListBox(ByVal LB As System.Windows.Forms.ListBox) As clsFileListBox
        ' AddControl registers the new reader with this FormReader. Nothing here fills the list,
        ' so the caller sets actualpath, filter and sorting on the returned object and then calls
        ' refresh.
        Dim flb As New clsFileListBox(Me, LB)
        AddControl(flb)
        Return flb
    End Function

    ''' <summary>
    ''' The file list a form drives. Local folders are read from disk; a .zip file is entered like a
    ''' folder (zip items); FTP accounts show as virtual folders in the root. As the form's reader it
    ''' takes the Tree_ commands: Tree_ActivateItem opens (File_Activated) or steps in, Tree_MoveToParent
    ''' steps out; the braille line shows the item by the FileListBox templates.
    ''' </summary>
    Public Class clsFileListBox
        Inherits clsControl

        ''' <summary>
        ''' marked acts on the selected item only, all on every item in the list.
        ''' </summary>
        Public Enum enItemGroup
            marked
            all
        End Enum

        ''' <summary>
        ''' FileListChanged comes from the folder watcher while RefreshOnFilelistChange is False;
        ''' Inserted is False only for deletions, so creations and renames give True. ContentChanged
        ''' follows every refresh and Redraw. File_Activated is raised only for local files; setting
        ''' consumed to True keeps step_in from running.
        ''' </summary>
        Public Event FileListChanged(ByVal Path As String, ByVal Inserted As Boolean)
        Public Event ContentChanged()
        Public Event File_Activated(ByVal fp As clsFileProps, ByRef consumed As Boolean)

        ''' <summary>
        ''' ReadItems reads these settings each time, so a change shows at the next refresh.
        ''' </summary>
        Public FileFilter As New FilterSettings
        Public FileSorting As New FileSortSettings
        Public RefreshOnFilelistChange As Boolean = False

        Private WithEvents LB As System.Windows.Forms.ListBox
        Private WithEvents Watcher As IO.FileSystemWatcher
        ''' <summary>
        ''' The local folder, always ending with the separator; it starts at the root. Inside a zip
        ''' it holds the folder of the zip file, and in FTP mode it keeps the local folder the
        ''' accounts were entered from.
        ''' </summary>
        Private _path As String = IO.Path.DirectorySeparatorChar
        ''' <summary>
        ''' A non-empty ZipFile means the list shows the inside of that zip. ZipFolder is the inner
        ''' folder in "/" notation, empty at the zip's top; e.g. the path "\a\b.zip\x\y\" gives
        ''' ZipFile "\a\b.zip" and ZipFolder "x/y/".
        ''' </summary>
        Private ZipFile As String = "", ZipFolder As String = ""
        ''' <summary>
        ''' A set Account means FTP mode, which ReadItems prefers over ZipFile. VirtualPath is "" at
        ''' the account's root, otherwise a folder path ending with "/".
        ''' </summary>
        Private Account As Tools.FTP.clsAccount = Nothing, VirtualPath As String = ""
        ''' <summary>
        ''' An empty BookmarkPath means that no bookmark is set.
        ''' </summary>
        Private BookmarkPath As String = "", BookmarkName As String = ""

        Public Sub New(ByVal fr As FormReader, ByVal LB As System.Windows.Forms.ListBox)
            MyBase.New(fr, LB)
            Me.LB = LB
        End Sub

#Region " items "
        ''' <summary>An FTP account (IsRoot) or an entry in one of its folders.</summary>
        Public Class clsVirtualItem
            Public account As Tools.FTP.clsAccount, IsRoot, IsFolder As Boolean, accountName As String, Size As Long, Path As String
        End Class

        ''' <summary>One entry of the list: a local file or folder (fi/di), a zip item (zi) or a virtual item (vi).</summary>
        Public Class clsFileProps
            Public name As String, fi As IO.FileInfo, di As IO.DirectoryInfo
            Public isFolder, isMarked, isDeletable, isVirtualItem, isZipItem, IsProtected As Boolean
            Public Attributes As IO.FileAttributes
            Public vi As clsVirtualItem, zi As Tools.Zip.ZipArchive_Item
            Friend Size As Long, [Date] As Date

            ''' <summary>
            ''' This is both the text the ListBox shows and the braille content: a marked folder
            ''' "Music" appears as "*Music\".
            ''' </summary>
            Public Overrides Function ToString() As String
                Return If(isMarked, "*", "") & name & If(isFolder, "\", "")
            End Function
        End Class

        ''' <summary>What the list shows: FileSearchPattern ("*.wav,*.mp3") for files; internal items only with ShowInternalFiles.</summary>
        Public Class FilterSettings
            ''' <summary>
            ''' Patterns are separated by commas or semicolons; an empty entry matches every name,
            ''' so "*.wav," lets all files through.
            ''' </summary>
            Public FileSearchPattern As String = "*"
            Public ShowInternalFiles As Boolean = False
            ''' <summary>
            ''' Adds the FTP accounts as folders, but only when the root is shown.
            ''' </summary>
            Public ShowFTPFolders As Boolean = False

            ''' <summary>Hidden or system items, and in the root everything but the storage media, are internal.</summary>
            Private Function IsInternal(ByVal fsi As IO.FileSystemInfo) As Boolean
                ' Hidden or system items are internal wherever they are.
                If (fsi.Attributes And (IO.FileAttributes.Hidden Or IO.FileAttributes.System)) <> 0 Then Return True
                Dim parent As String = IO.Path.GetDirectoryName(fsi.FullName)
                ' A Nothing parent means fsi is a root; a parent whose own parent is Nothing means
                ' fsi lies directly in the root. E.g. "\Flashdisk" has parent "\", so only the
                ' listed media names count as visible there.
                If parent Is Nothing OrElse IO.Path.GetDirectoryName(parent) Is Nothing Then
                    For Each m As String In New String() {Strings.Pathes.Flashdisk, Strings.Pathes.StorageCard, Strings.Pathes.Harddisk, Strings.Pathes.DiskOnChip, Strings.Pathes.Stick}
                        If String.Compare(fsi.Name, m.TrimStart("\"c), True) = 0 Then Return False
                    Next
                    Return True
                End If
                ' Deeper items are internal only by their attributes.
                Return False
            End Function

            Public Function ShowThis(ByVal di As IO.DirectoryInfo) As Boolean
                Return ShowInternalFiles OrElse Not IsInternal(di)
            End Function

            ''' <summary>
            ''' Files must pass both the internal test and the pattern; folders are never matched
            ''' against the pattern.
            ''' </summary>
            Public Function ShowThis(ByVal fi As IO.FileInfo) As Boolean
                If Not ShowInternalFiles AndAlso IsInternal(fi) Then Return False
                Return MatchesPattern(fi.Name)
            End Function

            Friend Function MatchesPattern(ByVal name As String) As Boolean
                For Each p As String In FileSearchPattern.Split(","c, ";"c)
                    ' Both sides are lowered, so the VB Like match ignores case: "*.mp3" matches
                    ' "Song.MP3".
                    If p.Trim = "" OrElse name.ToLower Like p.Trim.ToLower Then Return True
                Next
                Return False
            End Function
        End Class

        ''' <summary>Order of the list: folders first, then by SortBy (0 name, 1 extension, 2 size, 3 date).</summary>
        Public Class FileSortSettings
            ''' <summary>
            ''' Any SortBy other than 1 to 3 leaves c at 0, so the list falls back to sorting by
            ''' name.
            ''' </summary>
            Public SortBy As Integer = 0
            Public Descending As Boolean = False

            ''' <summary>
            ''' Both methods use the section "FileSorting" of the given user XML file; reading
            ''' overwrites only the fields that have an entry.
            ''' </summary>
            Public Sub ReadUserData(ByVal xml As String)
                FormReader.ReadUserData(Me, xml, "FileSorting")
            End Sub

            Public Sub WriteUserData(ByVal xml As String)
                FormReader.WriteUserData(Me, xml, "FileSorting")
            End Sub

            Friend Function Compare(ByVal a As clsFileProps, ByVal b As clsFileProps) As Integer
                ' This returns before the negation below, so folders stay ahead of files even when
                ' Descending is set.
                If a.isFolder <> b.isFolder Then Return If(a.isFolder, -1, 1)
                Dim c As Integer
                Select Case SortBy
                    Case 1 : c = String.Compare(IO.Path.GetExtension(a.name), IO.Path.GetExtension(b.name), True)
                    Case 2 : c = a.Size.CompareTo(b.Size)
                    Case 3 : c = a.Date.CompareTo(b.Date)
                End Select
                ' Equal keys fall back to the name, ignoring case; Descending reverses the whole
                ' result, tie-break included.
                If c = 0 Then c = String.Compare(a.name, b.name, True)
                Return If(Descending, -c, c)
            End Function
        End Class
#End Region

#Region " path and reading "
        ''' <summary>The local folder shown (ending with the separator, to which "\" turns); inside a zip file the zip's path plus its inner folder.</summary>
        Public Property actualpath() As String
            Get
                ' Inside a zip the path is rebuilt from its parts: ZipFile "\a\b.zip" with
                ' ZipFolder "x/" gives "\a\b.zip\x\". In FTP mode the getter still returns the
                ' local _path.
                If ZipFile <> "" Then Return ZipFile & IO.Path.DirectorySeparatorChar & ZipFolder.Replace("/"c, IO.Path.DirectorySeparatorChar)
                Return _path
            End Get
            Set(ByVal value As String)
                Dim sep As Char = IO.Path.DirectorySeparatorChar
                ' Every assignment leaves FTP and zip mode first; the zip state is then derived
                ' again from the value.
                value = value.Replace("\"c, sep)
                If Not value.EndsWith(sep) Then value &= sep
                Account = Nothing : VirtualPath = "" : ZipFile = "" : ZipFolder = ""
                ' Only the first ".zip" followed by a separator counts, and only when text
                ' precedes it and a file of that name exists. A folder named "x.zip" is therefore
                ' treated as an ordinary folder.
                Dim i As Integer = value.ToLower.IndexOf(".zip" & sep)
                ' i + 4 ends after ".zip"; the inner folder starts at i + 5, past the separator.
                If i > 0 AndAlso IO.File.Exists(value.Substring(0, i + 4)) Then
                    ZipFile = value.Substring(0, i + 4) : ZipFolder = value.Substring(i + 5).Replace(sep, "/"c)
                    _path = IO.Path.GetDirectoryName(ZipFile) & sep
                Else
                    _path = value
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedItem() As clsFileProps
            Get
                ' Nothing when no item is selected; refresh adds only clsFileProps to the list.
                Return CType(LB.SelectedItem, clsFileProps)
            End Get
        End Property

        Public ReadOnly Property ParentFolder_IsVirtual() As Boolean
            Get
                Return Account IsNot Nothing
            End Get
        End Property

        ''' <summary>The FTP folder shown, as "account:\folder\".</summary>
        Public ReadOnly Property FTP_GetVirtualPath() As String
            Get
                ' Needs Account to be set. E.g. account "Home" with VirtualPath "docs/img/" gives
                ' "Home:\docs\img\".
                Return Account.Name & ":\" & VirtualPath.Replace("/", "\")
            End Get
        End Property

        ''' <summary>
        ''' The source is chosen in the order FTP, zip, local. Folders from FTP and zip are never
        ''' filtered, and zip items come back read-only, protected and not deletable.
        ''' </summary>
        Private Function ReadItems() As List(Of clsFileProps)
            Dim l As New List(Of clsFileProps)
            If Account IsNot Nothing Then
                For Each e As Tools.FTP.clsEntry In Tools.FTP.List(Account, VirtualPath)
                    If Not e.IsFolder AndAlso Not FileFilter.MatchesPattern(e.Name) Then Continue For
                    ' The path of a folder ends with "/", e.g. "docs/" plus "img" gives
                    ' "docs/img/".
                    l.Add(VirtualProps(Account, e.Name, e.IsFolder, e.Size, VirtualPath & e.Name & If(e.IsFolder, "/", "")))
                Next
            ElseIf ZipFile <> "" Then
                For Each z As Tools.Zip.ZipArchive_Item In Tools.Zip.ZipArchive_GetItems(ZipFile, ZipFolder)
                    If z.IsFile AndAlso Not FileFilter.MatchesPattern(z.Name) Then Continue For
                    l.Add(New clsFileProps With {.name = z.Name, .zi = z, .isZipItem = True, .isFolder = Not z.IsFile, .Size = z.Size, .Date = z.Date, .Attributes = IO.FileAttributes.ReadOnly, .IsProtected = True})
                Next
            Else
                ' Errors from reading the folder, such as a missing or denied folder, reach
                ' refresh, which reports them.
                Dim dir As New IO.DirectoryInfo(_path)
                For Each d As IO.DirectoryInfo In dir.GetDirectories
                    If FileFilter.ShowThis(d) Then l.Add(LocalProps(d))
                Next
                For Each f As IO.FileInfo In dir.GetFiles
                    If FileFilter.ShowThis(f) Then l.Add(LocalProps(f))
                Next
                ' Accounts appear only in the root, with the path "", so they are their own IsRoot
                ' items.
                If FileFilter.ShowFTPFolders AndAlso IO.Path.GetDirectoryName(dir.FullName) Is Nothing Then
                    For Each a As Tools.FTP.clsAccount In Tools.FTP.Accounts
                        l.Add(VirtualProps(a, a.Name, True, 0, ""))
                    Next
                End If
            End If
            ' Sorting the combined list puts accounts among the folders, ahead of the files.
            l.Sort(AddressOf FileSorting.Compare)
            Return l
        End Function

        Private Shared Function LocalProps(ByVal fsi As IO.FileSystemInfo) As clsFileProps
            ' Local items are always deletable; folders keep Size 0, so size sorting puts no
            ' weight on them.
            Dim fp As New clsFileProps With {.name = fsi.Name, .Attributes = fsi.Attributes, .Date = fsi.LastWriteTime, .isDeletable = True}
            fp.IsProtected = (fsi.Attributes And IO.FileAttributes.ReadOnly) <> 0
            If TypeOf fsi Is IO.DirectoryInfo Then
                fp.di = CType(fsi, IO.DirectoryInfo) : fp.isFolder = True
            Else
                fp.fi = CType(fsi, IO.FileInfo) : fp.Size = fp.fi.Length
            End If
            Return fp
        End Function

        Private Shared Function VirtualProps(ByVal a As Tools.FTP.clsAccount, ByVal name As String, ByVal isFolder As Boolean, ByVal size As Long, ByVal path As String) As clsFileProps
            ' IsRoot marks the account entry itself. Date stays unset, so Details shows no date
            ' for FTP items.
            Dim vi As New clsVirtualItem With {.account = a, .IsRoot = path = "", .IsFolder = isFolder, .accountName = a.Name, .Size = size, .Path = path}
            Return New clsFileProps With {.name = name, .vi = vi, .isVirtualItem = True, .isFolder = isFolder, .isDeletable = True, .Size = size}
        End Function

        ''' <summary>
        ''' Shows the folder again: reread also asks an FTP server anew (a local folder is always read).
        ''' The selected item stays selected unless SelectFirst. Markings survive on items still there.
        ''' </summary>
        Public Sub refresh(ByVal reread As Boolean, ByVal SelectFirst As Boolean)
            ' The selection and the markings are saved by name before Items.Clear drops them. A
            ' marked name is matched case-sensitively, but the selection is restored ignoring
            ' case.
            Dim sel As String = If(SelectedItem Is Nothing OrElse SelectFirst, "", SelectedItem.name)
            Dim marked As New List(Of String)
            For Each fp As clsFileProps In LB.Items
                If fp.isMarked Then marked.Add(fp.name)
            Next
            Dim items As List(Of clsFileProps)
            Try
                ' A local folder that has vanished falls back to the root.
                If Account Is Nothing AndAlso ZipFile = "" AndAlso Not IO.Directory.Exists(_path) Then actualpath = "\"
                items = ReadItems()
            Catch ex As Exception
                StandardDialogs.MsgBox.ShowMessage(ex.Message, StandardDialogs.MsgBox.enMessageType.error)
                items = New List(Of clsFileProps)
            End Try
            LB.BeginUpdate()
            LB.Items.Clear()
            For Each fp As clsFileProps In items
                fp.isMarked = marked.Contains(fp.name)
                LB.Items.Add(fp)
            Next
            LB.EndUpdate()
            ' An empty sel matches no usual name, so the first item gets selected.
            If Not SelectItem(sel) AndAlso LB.Items.Count > 0 Then LB.SelectedIndex = 0
            ' Runs after every refresh, so the watcher follows the folder shown.
            WatchFolder()
            RaiseEvent ContentChanged()
        End Sub

        Public Sub refreshView()
            refresh(True, False)
        End Sub

        ''' <summary>
        ''' Compares ignoring case and takes the first match; with no match the selection stays as
        ''' it was.
        ''' </summary>
        Public Function SelectItem(ByVal name As String) As Boolean
            For Each fp As clsFileProps In LB.Items
                If String.Compare(fp.name, name, True) = 0 Then
                    LB.SelectedItem = fp
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Only local folders are watched; in zip or FTP mode the events are switched off. Any
        ''' error, such as a vanished path, is swallowed, which only stops the watching.
        ''' </summary>
        Private Sub WatchFolder()
            Try
                If Account Is Nothing AndAlso ZipFile = "" Then
                    If Watcher Is Nothing Then Watcher = New IO.FileSystemWatcher
                    If Watcher.Path <> _path Then Watcher.Path = _path
                    Watcher.EnableRaisingEvents = True
                ElseIf Watcher IsNot Nothing Then
                    Watcher.EnableRaisingEvents = False
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub Watcher_Changed(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs) Handles Watcher.Created, Watcher.Deleted, Watcher.Renamed
            ' Watcher events arrive on another thread and are passed to the list's thread with
            ' BeginInvoke, which needs a window handle; before one exists the change is dropped.
            If Not LB.IsHandleCreated Then Exit Sub
            LB.BeginInvoke(New Action(Sub()
                                          If RefreshOnFilelistChange Then refresh(True, False) Else RaiseEvent FileListChanged(e.FullPath, e.ChangeType <> IO.WatcherChangeTypes.Deleted)
                                      End Sub))
        End Sub
#End Region

#Region " stepping "
        ''' <summary>Enters the selected folder, zip file, zip folder, account or FTP folder.</summary>
        Public Sub step_in()
            ' Each branch only changes the position state; refresh then reads the new place and
            ' selects its first item. A file that is neither a folder nor a zip returns without
            ' refreshing.
            Dim fp As clsFileProps = SelectedItem
            If fp Is Nothing Then Exit Sub
            If fp.isVirtualItem Then
                If Not fp.isFolder Then Exit Sub
                Account = fp.vi.account : VirtualPath = fp.vi.Path
            ElseIf fp.isZipItem Then
                If Not fp.isFolder Then Exit Sub
                ZipFolder = fp.zi.FullName
            ElseIf fp.isFolder Then
                actualpath = fp.di.FullName
            ElseIf fp.name.ToLower.EndsWith(".zip") Then
                ' The setter adds the separator and finds the ".zip" in the path, which turns this
                ' file into zip mode.
                actualpath = fp.fi.FullName
            Else
                Exit Sub
            End If
            refresh(True, True)
        End Sub

        ''' <summary>Goes to the parent folder and selects the one just left.</summary>
        Public Sub step_out()
            ' left is the name of the place being left, to be selected again once the parent is
            ' shown.
            Dim left As String
            If Account IsNot Nothing Then
                If VirtualPath = "" Then
                    ' Leaving an account's root returns to the local _path, where the accounts are
                    ' listed.
                    left = Account.Name : Account = Nothing
                Else
                    Dim p As String = VirtualPath.TrimEnd("/"c)
                    ' E.g. VirtualPath "docs/img/" gives p "docs/img", left "img" and VirtualPath
                    ' "docs/"; from "docs/", LastIndexOf gives -1, so VirtualPath becomes "".
                    left = p.Substring(p.LastIndexOf("/"c) + 1) : VirtualPath = p.Substring(0, p.Length - left.Length)
                End If
            ElseIf ZipFile <> "" Then
                If ZipFolder = "" Then
                    ' _path already holds the zip's folder, so clearing ZipFile is enough, and the
                    ' zip file gets selected.
                    left = IO.Path.GetFileName(ZipFile) : ZipFile = ""
                Else
                    Dim p As String = ZipFolder.TrimEnd("/"c)
                    left = p.Substring(p.LastIndexOf("/"c) + 1) : ZipFolder = p.Substring(0, p.Length - left.Length)
                End If
            Else
                Dim parent As IO.DirectoryInfo = New IO.DirectoryInfo(_path).Parent
                ' At a root there is no parent, and nothing changes.
                If parent Is Nothing Then Exit Sub
                left = New IO.DirectoryInfo(_path).Name
                actualpath = parent.FullName
            End If
            ' refresh selects the first item; SelectItem then moves to the place just left, if it
            ' is found.
            refresh(True, True)
            SelectItem(left)
        End Sub

        Private Sub LB_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles LB.DoubleClick
            Activate()
        End Sub

        ''' <summary>
        ''' Only local files (fi set) are offered to the form. Zip items, FTP items and folders go
        ''' straight to step_in, as does a local file the form did not consume, which enters it if
        ''' it is a .zip file.
        ''' </summary>
        Private Sub Activate()
            Dim fp As clsFileProps = SelectedItem
            If fp Is Nothing Then Exit Sub
            Dim consumed As Boolean = False
            If fp.fi IsNot Nothing Then RaiseEvent File_Activated(fp, consumed)
            If Not consumed Then step_in()
        End Sub
#End Region

#Region " reader "
        Friend Overrides Function Settings() As ControlsSettings.Presentation
            ' The braille template depends on the selected item; with no selection the file
            ' settings are used.
            If SelectedItem IsNot Nothing AndAlso SelectedItem.isFolder Then Return ControlsSettings.FLB_Folder_Settings
            Return ControlsSettings.FLB_File_Settings
        End Function

        Friend Overrides Function Content(ByRef cursor As Integer) As String
            ' -1 puts no cursor on the braille line.
            cursor = -1
            If SelectedItem Is Nothing Then Return Strings.FilelistboxControl.Brl_NoFile
            Return SelectedItem.ToString
        End Function

        ''' <summary>Size (files only), date, the folder shown and the element type (local, zip, ftp, dropbox).</summary>
        Friend Overrides Function Details() As String()
            Dim fp As clsFileProps = SelectedItem
            If fp Is Nothing Then Return MyBase.Details()
            Dim size As String = ""
            If Not fp.isFolder Then
                Dim units As String() = {Strings.FilelistboxControl.Brl_byte, Strings.FilelistboxControl.Brl_Kilobyte, Strings.FilelistboxControl.Brl_Megabyte, Strings.FilelistboxControl.Brl_Gigabyte}
                Dim u As Integer = 0, v As Double = fp.Size
                ' E.g. 1536000 bytes: divided twice to 1.46, u = 2, shown as "1.5" with the
                ' megabyte unit. Bytes show without decimals, and gigabytes are the largest unit.
                While v >= 1024 AndAlso u < 3
                    v /= 1024 : u += 1
                End While
                size = Math.Round(v, If(u = 0, 0, 1)).ToString(Config.CultureInfo) & units(u)
            End If
            Dim types As String() = Strings.FilelistboxControl.BrlElementType_LocalZipFtpDropbox.Split(","c)
            ' 0 stands for local, 1 zip, 2 FTP and 3 a Dropbox account; the names come from one
            ' comma-separated string, and an index beyond it gives "".
            Dim type As Integer = If(fp.isZipItem, 1, If(fp.isVirtualItem, If(fp.vi.account.Dropbox, 3, 2), 0))
            ' A default Date, as virtual items have, gives an empty date. In FTP mode the folder
            ' is shown as "account:\folder\".
            Return New String() {size, If(fp.Date = Nothing, "", DateTime.Date2Str(fp.Date)), If(Account Is Nothing, actualpath, FTP_GetVirtualPath), If(type < types.Length, types(type), "")}
        End Function

        Friend Overrides Sub DeviceKey(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            ' Device chords and PC keys both go through TreeCommand, each with its own IsCommand;
            ' PC keys count only on make codes.
            consumed = TreeCommand(AddressOf ie.IsCommand)
        End Sub

        Friend Overrides Sub PS2Key(ByVal e As Keyboard.clsPS2Keys)
            If e.IsMakeCode Then e.Handled = TreeCommand(AddressOf e.IsCommand)
        End Sub

        ''' <summary>Runs the Tree_ command of Keyboard.Commands that IsCommand matches; False for other keys.</summary>
        Private Function TreeCommand(ByVal IsCommand As Func(Of String, Boolean)) As Boolean
            ' The count and index are taken before the command changes them.
            Dim n As Integer = LB.Items.Count, i As Integer = LB.SelectedIndex
            With Keyboard.Commands
                If IsCommand(.Tree_Prev) Then
                    If i > 0 Then LB.SelectedIndex = i - 1
                ElseIf IsCommand(.Tree_Next) Then
                    If i < n - 1 Then LB.SelectedIndex = i + 1
                ElseIf IsCommand(.Tree_First) Then
                    If n > 0 Then LB.SelectedIndex = 0
                ElseIf IsCommand(.Tree_Last) Then
                    ' An empty list sets -1, which clears the selection.
                    LB.SelectedIndex = n - 1
                ElseIf IsCommand(.Tree_MoveToParent) Then
                    step_out()
                ElseIf IsCommand(.Tree_OpenChild) Then
                    step_in()
                ElseIf IsCommand(.Tree_ActivateItem) Then
                    Activate()
                ElseIf IsCommand(.Tree_ToggleMarkingOfItem) Then
                    toggle_marking(enItemGroup.marked)
                ElseIf IsCommand(.Tree_ClearMarkings) Then
                    set_marking(enItemGroup.all, False)
                ElseIf IsCommand(.Tree_MarkPrev) OrElse IsCommand(.Tree_MarkNext) OrElse IsCommand(.Tree_MarkToFirst) OrElse IsCommand(.Tree_MarkToLast) Then
                    ' With nothing selected the key is still consumed, but no marking or redraw
                    ' happens.
                    If i < 0 Then Return True
                    ' j is the target of the range, which is marked inclusive on both ends and
                    ' becomes selected: with i = 5, MarkToFirst marks items 0 to 5 and selects 0.
                    ' These commands only set marks, never clear them.
                    Dim j As Integer = If(IsCommand(.Tree_MarkPrev), Math.Max(i - 1, 0), If(IsCommand(.Tree_MarkNext), Math.Min(i + 1, n - 1), If(IsCommand(.Tree_MarkToFirst), 0, n - 1)))
                    For k As Integer = Math.Min(i, j) To Math.Max(i, j)
                        CType(LB.Items(k), clsFileProps).isMarked = True
                    Next
                    Redraw()
                    LB.SelectedIndex = j
                Else
                    Return False
                End If
            End With
            ' Every Tree_ command consumes its key, even when the selection is already at the
            ' edge.
            If FR.Active Then FR.ShowActiveControl(enPresentationType.ContentChanged, True, False, False)
            Return True
        End Function
#End Region

#Region " marking and bookmarks "
        ''' <summary>marked: toggles the selected item; all: inverts every item.</summary>
        Public Sub toggle_marking(ByVal group As enItemGroup)
            If group = enItemGroup.all Then
                For Each fp As clsFileProps In LB.Items
                    fp.isMarked = Not fp.isMarked
                Next
            ElseIf SelectedItem IsNot Nothing Then
                SelectedItem.isMarked = Not SelectedItem.isMarked
            End If
            Redraw()
        End Sub

        ''' <summary>Sets the mark of the selected item (marked) or of every item (all); returns the count of marked items.</summary>
        Public Function set_marking(ByVal group As enItemGroup, ByVal value As Boolean) As Integer
            For Each fp As clsFileProps In LB.Items
                ' For marked only the selected item changes; the count returned covers all marked
                ' items, folders and files.
                If group = enItemGroup.all OrElse fp Is SelectedItem Then fp.isMarked = value
            Next
            Redraw()
            Dim folders, files As Integer
            GetMarkingsCount(folders, files)
            Return folders + files
        End Function

        Public Sub GetMarkingsCount(ByRef folders As Integer, ByRef files As Integer)
            folders = 0 : files = 0
            For Each fp As clsFileProps In LB.Items
                ' The Else belongs to the inner If, so only marked items are counted.
                If fp.isMarked Then If fp.isFolder Then folders += 1 Else files += 1
            Next
        End Sub

        Private Sub Redraw()
            Dim i As Integer = LB.SelectedIndex
            For j As Integer = 0 To LB.Items.Count - 1
                ' Assigning each item to itself makes the ListBox take its ToString again, so a
                ' changed "*" mark shows; this can move the selection, which is why it is
                ' restored.
                LB.Items(j) = LB.Items(j)
            Next
            LB.SelectedIndex = i
            RaiseEvent ContentChanged()
        End Sub

        Public Sub SetBookmark()
            ' In FTP mode actualpath gives the local folder, so a bookmark always leads to a local
            ' or zip place.
            BookmarkPath = actualpath
            BookmarkName = If(SelectedItem Is Nothing, "", SelectedItem.name)
        End Sub

        Public Sub JumpBookmark()
            If BookmarkPath = "" Then Exit Sub
            ' The setter leaves FTP and zip mode and finds a zip in the path again.
            actualpath = BookmarkPath
            refresh(True, True)
            SelectItem(BookmarkName)
        End Sub

        ''' <summary>Jumps to the bookmark and leaves the bookmark where the list was.</summary>
        Public Sub ToggleBookmark()
            ' With no bookmark the first call only sets it. With the bookmark at A and the list at
            ' B, it jumps to A and leaves the bookmark at B, so the next call returns.
            Dim p As String = BookmarkPath, n As String = BookmarkName
            SetBookmark()
            If p = "" Then Exit Sub
            Dim hereP As String = BookmarkPath, hereN As String = BookmarkName
            BookmarkPath = p : BookmarkName = n
            JumpBookmark()
            BookmarkPath = hereP : BookmarkName = hereN
        End Sub
#End Region

#Region " FTP "
        ''' <summary>
        ''' The busy sound runs during the job and stops even on failure; errors are shown, and the
        ''' list is always read again afterwards.
        ''' </summary>
        Private Sub FtpDo(ByVal job As Action)
            Try
                Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
                job()
            Catch ex As Exception
                StandardDialogs.MsgBox.ShowMessage(ex.Message, StandardDialogs.MsgBox.enMessageType.error)
            Finally
                Audio.BusyBeep_Stop(False)
            End Try
            refresh(True, False)
        End Sub

        ''' <summary>True when every item is in the Dropbox account shown now.</summary>
        Public Function IsDropboxCopy(ByVal items As List(Of clsFileProps)) As Boolean
            ' An empty list, or an account that is not Dropbox, gives False.
            If Account Is Nothing OrElse Not Account.Dropbox OrElse items.Count = 0 Then Return False
            For Each fp As clsFileProps In items
                If Not fp.isVirtualItem OrElse fp.vi.account IsNot Account Then Return False
            Next
            Return True
        End Function

        Public Sub FTP_DropboxCopy(ByVal items As List(Of clsFileProps))
            FtpDo(Sub()
                      For Each fp As clsFileProps In items
                          ' Each item is copied into the folder shown, keeping its name.
                          Global.Dropbox.Client.Copy(Account.Folder, fp.vi.Path, VirtualPath & fp.name)
                      Next
                  End Sub)
        End Sub

        Public Sub FTP_GetLink()
            Dim fp As clsFileProps = SelectedItem
            ' Uses the selected item, which must be an FTP item.
            StandardDialogs.MsgBox.Show(Global.Dropbox.Client.GetLink(fp.vi.account.Folder, fp.vi.Path), StandardDialogs.MsgBox.enButtons.OK)
        End Sub

        ''' <summary>Uploads local files and folders into the FTP folder shown.</summary>
        Public Sub FTP_upload(ByVal items As List(Of clsFileProps))
            FtpDo(Sub()
                      For Each fp As clsFileProps In items
                          ' Files go straight to VirtualPath plus their name; folders are uploaded
                          ' with all their contents.
                          If fp.isFolder Then UploadDir(fp.di, VirtualPath & fp.name) Else Tools.FTP.Upload(Account, fp.fi.FullName, VirtualPath & fp.name)
                      Next
                  End Sub)
        End Sub

        Private Sub UploadDir(ByVal di As IO.DirectoryInfo, ByVal path As String)
            ' The remote folder is made first, then its files are uploaded, then each subfolder
            ' the same way, depth first.
            Tools.FTP.MakeDir(Account, path)
            For Each f As IO.FileInfo In di.GetFiles
                Tools.FTP.Upload(Account, f.FullName, path & "/" & f.Name)
            Next
            For Each d As IO.DirectoryInfo In di.GetDirectories
                UploadDir(d, path & "/" & d.Name)
            Next
        End Sub

        ''' <summary>Downloads FTP files and folders into the local folder actualpath.</summary>
        Public Sub FTP_Download(ByVal items As List(Of clsFileProps))
            FtpDo(Sub()
                      For Each fp As clsFileProps In items
                          ' The target is _path, the local folder kept while FTP mode is shown.
                          DownloadItem(fp.vi.account, fp.vi.Path, fp.isFolder, _path & fp.name)
                      Next
                  End Sub)
        End Sub

        Private Sub DownloadItem(ByVal a As Tools.FTP.clsAccount, ByVal path As String, ByVal isFolder As Boolean, ByVal local As String)
            ' A file is downloaded directly; a folder is created locally, then its listing is
            ' walked with the same rule, joining the remote names with "/".
            If Not isFolder Then Tools.FTP.Download(a, path, local) : Exit Sub
            IO.Directory.CreateDirectory(local)
            For Each e As Tools.FTP.clsEntry In Tools.FTP.List(a, path)
                DownloadItem(a, path.TrimEnd("/"c) & "/" & e.Name, e.IsFolder, IO.Path.Combine(local, e.Name))
            Next
        End Sub

        Public Sub FTP_delete(ByVal items As List(Of clsFileProps))
            FtpDo(Sub()
                      For Each fp As clsFileProps In items
                          ' The trailing "/" of folder paths is removed before deleting.
                          Tools.FTP.Delete(fp.vi.account, fp.vi.Path.TrimEnd("/"c), fp.isFolder)
                      Next
                  End Sub)
        End Sub

        ''' <summary>fullname: FTP_GetVirtualPath plus the new folder's name.</summary>
        Public Sub FTP_NewFolder(ByVal fullname As String)
            ' Only the last part of fullname is used: "Home:\docs\New\" makes "New" under
            ' VirtualPath. FtpDo refreshes before the new folder gets selected.
            FtpDo(Sub() Tools.FTP.MakeDir(Account, VirtualPath & IO.Path.GetFileName(fullname.TrimEnd("\"c))))
            SelectItem(IO.Path.GetFileName(fullname.TrimEnd("\"c)))
        End Sub
#End Region

    End Class

End Class
