Namespace Tools
''' <summary>
''' Zip and unzip (DotNetZip engine, which also reads and writes password-protected archives).
''' An instance works in the background and reports through its events on the calling thread;
''' the Shared members browse archives and unzip single items at once.
''' </summary>
Public Class Zip

    ''' <summary>
    ''' The error codes start at 1, so 0 is free to mean success; UnzipItem and ExtractEntry return
    ''' 0 on success, and their callers test for errors with "err &lt;&gt; 0".
    ''' </summary>
    Public Enum PZipError
        FileNotFound = 1
        OutOfMemory
        CreateFile
        insufficientPassword
        Corrupt
    End Enum
    Public Enum PZipOperation
        zip
        unzip
    End Enum
    ''' <summary>
    ''' In DoUnzip an existing file stops the job under ask. Under ask_yes it is overwritten once
    ''' and the mode then falls back to ask. Under always it is overwritten, and under never the
    ''' entry is skipped.
    ''' </summary>
    Public Enum PZipOverwrite
        ask
        ask_yes
        always
        never
    End Enum

    Public Event OnStart(ByVal Operation As PZipOperation)
    Public Event OnProgress(ByVal Filename As String, ByVal FileNumber As Integer, ByVal TotalNumberOfFiles As Integer, ByVal Operation As PZipOperation)
    Public Event OnEnd(ByVal Operation As PZipOperation, ByVal ElapsedTime As Double)
    Public Event OnError(ByVal ErrorDFZ As PZipError, ByVal Source As String)
    Public Event OnCorrupt(ByVal source As String)
    Public Event OnNotEnoughSpace(ByVal FreeSpace As Long, ByVal RequiredSpace As Long)
    ''' <summary>
    ''' Together with OnExistingFile, this carries what a caller needs to call Unzip again. Source
    ''' is the archive and Dest the target folder, in the reverse order of Unzip's parameters. index
    ''' is the 0-based entry that stopped the job, so passing it back retries that entry.
    ''' </summary>
    Public Event OnWrongPassword(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal overwrite As PZipOverwrite)
    Public Event OnExistingFile(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal Password As String)

    ''' <summary>One entry of an archive as the file list shows it; folders are implied by paths.</summary>
    Public Class ZipArchive_Item
        Public ZipFile As String, FullName As String, Name As String, IsFile As Boolean, Size As Long, [Date] As Date
        ''' <summary>
        ''' The position in UnzipItem's list of matching entries. It is set before each entry is
        ''' extracted, so after a failure it points at the failed entry. It is reset to 0 only when
        ''' every entry has been handled.
        ''' </summary>
        Public UnzipFolder_LastIndex As Integer = 0
        Public UnzipFolder_LastFile As String = ""
    End Class

    ''' <summary>
    ''' Counts running UnzipItem calls and background jobs; it is changed only through Interlocked.
    ''' </summary>
    Private Shared _busy As Integer = 0
    ''' <summary>
    ''' Archives opened for browsing stay open here until Flush_CachedItems, keyed by the
    ''' lower-cased path. ZipArchive_GetItems and UnzipItem share them.
    ''' </summary>
    Private Shared Cache As New Dictionary(Of String, Ionic.Zip.ZipFile)
    ''' <summary>
    ''' Taken on each Run call; Raise posts events to this context.
    ''' </summary>
    Private Context As System.Threading.SynchronizationContext

    Public Shared Function Busy() As Boolean
        Return _busy > 0
    End Function

    ''' <summary>Closes the archives kept open for browsing.</summary>
    Public Shared Sub Flush_CachedItems()
        SyncLock Cache
            For Each z As Ionic.Zip.ZipFile In Cache.Values
                z.Dispose()
            Next
            Cache.Clear()
        End SyncLock
    End Sub

    Private Shared Function OpenCached(ByVal zipfile As String) As Ionic.Zip.ZipFile
        SyncLock Cache
            Dim z As Ionic.Zip.ZipFile = Nothing
            ' Because the key is lower-cased, paths that differ only in case share one open
            ' archive. Later calls see the archive as it was first read until the cache is
            ' flushed.
            If Not Cache.TryGetValue(zipfile.ToLower, z) Then
                z = Ionic.Zip.ZipFile.Read(zipfile)
                Cache(zipfile.ToLower) = z
            End If
            Return z
        End SyncLock
    End Function

    ''' <summary>Files and folders directly inside folder ("" is the archive's top).</summary>
    Public Shared Function ZipArchive_GetItems(ByVal zipfile As String, ByVal folder As String) As ArrayList
        Dim items As New ArrayList, seen As New List(Of String)
        ' Normalises the folder, e.g. "Docs\Sub\" becomes "Docs/Sub/"; an empty folder stays ""
        ' and matches every entry.
        folder = folder.Replace("\", "/").Trim("/"c)
        If folder <> "" Then folder &= "/"
        For Each e As Ionic.Zip.ZipEntry In OpenCached(zipfile).Entries
            Dim n As String = e.FileName.Replace("\", "/")
            ' Skips entries outside the folder, and the folder's own directory entry, whose name
            ' equals folder.
            If Not n.StartsWith(folder, StringComparison.OrdinalIgnoreCase) OrElse n.Length = folder.Length Then Continue For
            ' Example with folder "a/": entry "a/b/c.txt" gives rest "b/c.txt" and i = 1, which
            ' becomes a folder item "b" with FullName "a/b/". Entry "a/d.txt" gives i < 0, which
            ' becomes a file item "d.txt".
            Dim rest As String = n.Substring(folder.Length), i As Integer = rest.IndexOf("/"c)
            Dim it As New ZipArchive_Item
            it.ZipFile = zipfile : it.IsFile = i < 0 : it.Date = e.LastModified
            If i < 0 Then
                it.Name = rest : it.FullName = n : it.Size = e.UncompressedSize
            Else
                it.Name = rest.Substring(0, i) : it.FullName = folder & it.Name & "/"
            End If
            ' Many entries below one subfolder yield a single folder item. Names are compared
            ' without case, so the first item with a name wins.
            If seen.Contains(it.Name.ToLower) Then Continue For
            seen.Add(it.Name.ToLower) : items.Add(it)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Unzips a file item to the file dest, or a folder item's content into the folder dest,
    ''' going on from UnzipFolder_LastIndex. Returns 0 or a PZipError.
    ''' </summary>
    Public Shared Function UnzipItem(ByVal item As ZipArchive_Item, ByVal dest As String, ByVal password As String, ByVal overwrite As Boolean) As Integer
        Threading.Interlocked.Increment(_busy)
        Try
            If Not IO.File.Exists(item.ZipFile) Then Return PZipError.FileNotFound
            Dim entries As New List(Of Ionic.Zip.ZipEntry)
            For Each e As Ionic.Zip.ZipEntry In OpenCached(item.ZipFile).Entries
                ' A file item matches its exact entry name. A folder item matches every file whose
                ' name begins with its FullName. Directory entries are left out because
                ' ExtractEntry creates folders as needed.
                If Not e.IsDirectory AndAlso If(item.IsFile, e.FileName = item.FullName, e.FileName.StartsWith(item.FullName)) Then entries.Add(e)
            Next
            If entries.Count = 0 Then Return PZipError.FileNotFound
            ' Starts at UnzipFolder_LastIndex, so calling again after a wrong password continues
            ' at the entry that failed.
            For i As Integer = item.UnzipFolder_LastIndex To entries.Count - 1
                Dim target As String = dest
                ' The part of the entry path below the folder is placed under dest. Example:
                ' FullName "a/b/" and entry "a/b/x/y.txt" give dest\x\y.txt.
                If Not item.IsFile Then target = IO.Path.Combine(dest, entries(i).FileName.Substring(item.FullName.Length).Replace("/", IO.Path.DirectorySeparatorChar))
                item.UnzipFolder_LastIndex = i : item.UnzipFolder_LastFile = target
                ' Without overwrite, an existing file is skipped without an error.
                If IO.File.Exists(target) AndAlso Not overwrite Then Continue For
                Dim err As PZipError = ExtractEntry(entries(i), target, password)
                If err <> 0 Then Return err
            Next
            item.UnzipFolder_LastIndex = 0
            Return 0
        Catch ex As Exception
            ' Any other failure, such as an unreadable archive, is reported as Corrupt.
            Return PZipError.Corrupt
        Finally
            Threading.Interlocked.Decrement(_busy)
        End Try
    End Function

    Private Shared Function ExtractEntry(ByVal e As Ionic.Zip.ZipEntry, ByVal target As String, ByVal password As String) As PZipError
        Try
            ' Creates missing parent folders; FileMode.Create truncates a file that already
            ' exists.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
            Using fs As New IO.FileStream(target, IO.FileMode.Create)
                If e.UsesEncryption Then e.ExtractWithPassword(fs, password) Else e.Extract(fs)
            End Using
            ' The extracted file gets the entry's modification time, not the time of extraction.
            IO.File.SetLastWriteTime(target, e.LastModified)
            Return 0
        Catch ex As Ionic.Zip.BadPasswordException
            ' Removes the partly written file; a failure to delete it is ignored.
            Try
                IO.File.Delete(target)
            Catch
            End Try
            Return PZipError.insufficientPassword
        Catch ex As IO.IOException
            Return PZipError.CreateFile
        Catch ex As UnauthorizedAccessException
            Return PZipError.CreateFile
        End Try
    End Function

#Region " background jobs "
    Public Sub ZipDir(ByVal source As String, ByVal dest As String, ByVal password As String)
        ' Returns at once; results arrive only through the events.
        Run(Sub() DoZip(source, dest, password, True))
    End Sub

    Public Sub ZipFile(ByVal source As String, ByVal dest As String, ByVal password As String)
        Run(Sub() DoZip(source, dest, password, False))
    End Sub

    ''' <summary>
    ''' Unzips zipfile into dest from entry index on (below 0: from the start). An existing file asks
    ''' through OnExistingFile (overwrite ask), a wrong or missing password through OnWrongPassword;
    ''' both stop the job, which the caller resumes with the same index.
    ''' </summary>
    Public Sub Unzip(ByVal zipfile As String, ByVal dest As String, ByVal password As String, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal overwrite As PZipOverwrite)
        ' TotalNumber is not passed on; DoUnzip counts the entries itself.
        Run(Sub() DoUnzip(zipfile, dest, password, index, overwrite))
    End Sub

    Private Sub Run(ByVal job As Threading.ThreadStart)
        ' On a thread without a context this is Nothing, and Raise then runs the handlers on the
        ' worker thread.
        Context = Threading.SynchronizationContext.Current
        ' Incremented before the thread starts, so Busy is already true when the call returns.
        Threading.Interlocked.Increment(_busy)
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              job()
                                          Finally
                                              Threading.Interlocked.Decrement(_busy)
                                          End Try
                                      End Sub)
        ' A background thread does not keep the process alive on exit.
        t.IsBackground = True
        t.Start()
    End Sub

    ''' <summary>Raises an event on the thread that created this object.</summary>
    Private Sub Raise(ByVal ev As Action)
        ' Post does not wait, so the job goes on while the handler is still queued.
        If Context Is Nothing Then ev() Else Context.Post(Sub(o) ev(), Nothing)
    End Sub

    Private Sub DoZip(ByVal source As String, ByVal dest As String, ByVal password As String, ByVal isDir As Boolean)
        Dim sw As Stopwatch = Stopwatch.StartNew
        ' OnStart comes before the existence check, so a missing source still produces OnStart
        ' followed by OnError.
        Raise(Sub() RaiseEvent OnStart(PZipOperation.zip))
        Try
            If Not If(isDir, IO.Directory.Exists(source), IO.File.Exists(source)) Then
                Raise(Sub() RaiseEvent OnError(PZipError.FileNotFound, source))
                Return
            End If
            Using z As New Ionic.Zip.ZipFile
                If password <> "" Then z.Password = password
                ' A folder goes into the archive under its own name; trimming the trailing
                ' separator keeps GetFileName from returning "", e.g. "C:\Notes\" becomes "Notes".
                ' A single file goes to the archive's root.
                If isDir Then z.AddDirectory(source, IO.Path.GetFileName(source.TrimEnd(IO.Path.DirectorySeparatorChar, "\"c))) Else z.AddFile(source, "")
                AddHandler z.SaveProgress, Sub(s, e)
                                               If e.EventType = Ionic.Zip.ZipProgressEventType.Saving_BeforeWriteEntry Then
                                                   ' The values are copied now because the posted
                                                   ' handler runs later. EntriesSaved + 1 gives a
                                                   ' 1-based number.
                                                   Dim n As String = e.CurrentEntry.FileName, i As Integer = e.EntriesSaved + 1, t As Integer = e.EntriesTotal
                                                   Raise(Sub() RaiseEvent OnProgress(n, i, t, PZipOperation.zip))
                                               End If
                                           End Sub
                z.Save(dest)
            End Using
            ' The elapsed time is rounded to a tenth of a second.
            Raise(Sub() RaiseEvent OnEnd(PZipOperation.zip, Math.Round(sw.Elapsed.TotalSeconds, 1)))
        Catch ex As Exception
            ' Any failure while adding or saving is reported as CreateFile on dest.
            Raise(Sub() RaiseEvent OnError(PZipError.CreateFile, dest))
        End Try
    End Sub

    Private Sub DoUnzip(ByVal zipfile As String, ByVal dest As String, ByVal password As String, ByVal index As Integer, ByVal overwrite As PZipOverwrite)
        Dim sw As Stopwatch = Stopwatch.StartNew
        If Not IO.File.Exists(zipfile) Then
            Raise(Sub() RaiseEvent OnError(PZipError.FileNotFound, zipfile))
            Return
        End If
        Try
            Using z As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(zipfile)
                Dim entries As New List(Of Ionic.Zip.ZipEntry), total As Integer, need As Long
                For Each e As Ionic.Zip.ZipEntry In z.Entries
                    ' need is the uncompressed size of all files, even when the job resumes past
                    ' index 0.
                    If Not e.IsDirectory Then entries.Add(e) : need += e.UncompressedSize
                Next
                total = entries.Count
                ' Only a fresh start, with index below 0, raises OnStart and checks the free
                ' space; a resumed job skips both.
                If index < 0 Then
                    index = 0
                    Raise(Sub() RaiseEvent OnStart(PZipOperation.unzip))
                    ' The appended separator makes GetParent yield dest itself, e.g. "D:\out"
                    ' becomes "D:\out\" and then "D:\out". Equal sizes already count as not
                    ' enough.
                    Dim free As Long = Memory.GetFreeDiskSpace(IO.Directory.GetParent(dest.TrimEnd("\"c, "/"c) & "\").FullName)
                    If need >= free Then
                        Raise(Sub() RaiseEvent OnNotEnoughSpace(free, need))
                        Return
                    End If
                End If
                For i As Integer = index To total - 1
                    ' ii is a fixed copy of the loop counter for the posted lambdas; progress is
                    ' reported 1-based.
                    Dim e As Ionic.Zip.ZipEntry = entries(i), n As String = e.FileName, ii As Integer = i
                    Dim target As String = IO.Path.Combine(dest, n.Replace("/", IO.Path.DirectorySeparatorChar))
                    Raise(Sub() RaiseEvent OnProgress(n, ii + 1, total, PZipOperation.unzip))
                    ' Under always and ask_yes, execution falls through and the existing file is
                    ' overwritten.
                    If IO.File.Exists(target) Then
                        If overwrite = PZipOverwrite.never Then Continue For
                        If overwrite = PZipOverwrite.ask Then
                            Raise(Sub() RaiseEvent OnExistingFile(dest, zipfile, n, PZipOperation.unzip, total, ii, password))
                            Return
                        End If
                    End If
                    ' ask_yes covers only the first entry handled after a resume, whether or not
                    ' that file existed.
                    If overwrite = PZipOverwrite.ask_yes Then overwrite = PZipOverwrite.ask
                    ' A result of 0 continues the loop. Other exceptions from ExtractEntry reach
                    ' the outer Catch and are reported as OnCorrupt.
                    Select Case ExtractEntry(e, target, password)
                        Case PZipError.insufficientPassword
                            ' Copies the mode so the posted lambda sees a fixed value.
                            Dim ov As PZipOverwrite = overwrite
                            Raise(Sub() RaiseEvent OnWrongPassword(dest, zipfile, n, PZipOperation.unzip, total, ii, ov))
                            Return
                        Case PZipError.CreateFile
                            Raise(Sub() RaiseEvent OnError(PZipError.CreateFile, target))
                            Return
                    End Select
                Next
            End Using
            ' Reached only when the loop finishes; jobs stopped by an event return before this.
            Raise(Sub() RaiseEvent OnEnd(PZipOperation.unzip, Math.Round(sw.Elapsed.TotalSeconds, 1)))
        Catch ex As Exception
            Raise(Sub() RaiseEvent OnCorrupt(zipfile))
        End Try
    End Sub
#End Region

End Class
End Namespace
