' Surveys and cleans up disk space in four groups: OS backup files, old program-folder copies,
' temp folders plus log files, and file metadata. ShowMe drives the survey. FillControls runs each
' checkOrDelete helper with delete False to get counts and byte sizes through ByRef arguments,
' enables only non-empty checkboxes and writes sizes into their braille and speech texts. The same
' helpers run with delete True from cleanupNow for the ticked boxes. The shared str object must be
' built and localized in MyNew before FillControls or cleanupNow read its messages.
Option Explicit On

Imports System.IO
Imports nt

Public Class Cleanup
    ''' <summary>
    ''' Holds the busy and info texts; LocalizeStrings fills it in MyNew, and both the survey and
    ''' the cleanup read from it.
    ''' </summary>
    Private Shared str As Cleanup_Strings

    Private WithEvents FormReader As nt.FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Runs after InitializeComponent because FormReader is handed BT_Cancel, which must
        ' already exist.
        MyNew()

    End Sub

    Public Sub MyNew()
        str = New Cleanup_Strings

        FormReader = New nt.FormReader(Me, True)
        With FormReader
            .LocalizeStrings(str, "SystemTools.xml", "")
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Friend Sub ShowMe()
        If Me.Visible = False Then
            Me.Show()
        End If
        Me.BringToFront()
        ' The disk is scanned again on every showing, so the counts reflect files removed or added
        ' since the last time; UpdateVisibility must follow because it reads the enabled and
        ' checked states FillControls sets.
        FillControls()
        UpdateVisibility()
        FormReader.SetInitialFocus(TB_Info)
    End Sub

    Private Sub FillControls()
        Dim cntOsBackups As Integer
        Dim cntSoftwareBackups As Integer
        Dim cntTempLog As Integer
        Dim cntMetadata As Integer
        Dim sizeOsBackups As Long
        Dim sizeSoftwareBackups As Long
        Dim sizeTempLog As Long
        Dim locData As nt.FormReader.clsLocData

        Braille.Busy.start(str.busymsg_collectingData)
        checkOrDeleteOSBackups(False, cntOsBackups, sizeOsBackups)
        checkOrDeleteVUBackups(False, cntSoftwareBackups, sizeSoftwareBackups)
        checkOrDeleteTempAndLog(False, cntTempLog, sizeTempLog)
        Tools.FileMetaData.Cleanup(False, cntMetadata)

        ' The controls are localized here, before the _SIZE_ and _COUNT_ placeholders in their
        ' loaded texts are replaced below.
        FormReader.LocalizeControls("SystemTools.xml", Nothing)
        CB_OsBackups.Enabled = (cntOsBackups > 0)
        CB_SoftwareBackups.Enabled = (cntSoftwareBackups > 0)
        CB_Temp.Enabled = (cntTempLog > 0)
        CB_MetadataAll.Enabled = (cntMetadata > 0)
        ' Both metadata boxes depend on the one count from the check-mode Cleanup call.
        CB_MetadataUnavailable.Enabled = (cntMetadata > 0)

        If cntOsBackups > 0 Then 'update size in checkboxes
            locData = FormReader.LocalisationData(CB_OsBackups)
            ' Sizes are shown in kB by integer division, so 5,000 bytes gives 4 and anything under
            ' 1,024 bytes gives 0.
            locData.braille = locData.braille.Replace("_SIZE_", (sizeOsBackups \ 1024).ToString)
            locData.speech = locData.speech.Replace("_SIZE_", (sizeOsBackups \ 1024).ToString)
        End If
        If cntSoftwareBackups > 0 Then 'update size in checkboxes
            locData = FormReader.LocalisationData(CB_SoftwareBackups)
            locData.braille = locData.braille.Replace("_SIZE_", (sizeSoftwareBackups \ 1024).ToString)
            locData.speech = locData.speech.Replace("_SIZE_", (sizeSoftwareBackups \ 1024).ToString)
        End If
        If cntTempLog > 0 Then 'update size in checkboxes
            locData = FormReader.LocalisationData(CB_Temp)
            locData.braille = locData.braille.Replace("_SIZE_", (sizeTempLog \ 1024).ToString)
            locData.speech = locData.speech.Replace("_SIZE_", (sizeTempLog \ 1024).ToString)
        End If
        If cntMetadata > 0 Then 'update count in checkbox
            locData = FormReader.LocalisationData(CB_MetadataUnavailable)
            locData.braille = locData.braille.Replace("_COUNT_", cntMetadata.ToString)
            locData.speech = locData.speech.Replace("_COUNT_", cntMetadata.ToString)
        End If

        ' File sizes take priority in the info line; the metadata count is shown only when no
        ' files or folders were found. Two backups of 3,072 and 1,024 bytes give "potentially
        ' unneeded files: 4kB".
        If (cntOsBackups + cntSoftwareBackups + cntTempLog) > 0 Then 'update info
            TB_Info.Text = str.info_unneededFiles_SIZE_.Replace("_SIZE_", ((sizeOsBackups + sizeSoftwareBackups + sizeTempLog) \ 1024).ToString)
        Else
            If cntMetadata > 0 Then
                TB_Info.Text = str.info_metadataOf_COUNT_unavailableFiles.Replace("_COUNT_", cntMetadata.ToString)
            Else
                TB_Info.Text = str.info_nothingToCleanup
            End If
        End If

        ' Every box starts unticked, so UpdateVisibility leaves BT_CleanupNow disabled until the
        ' user picks something.
        CB_OsBackups.Checked = False
        CB_SoftwareBackups.Checked = False
        CB_Temp.Checked = False
        CB_MetadataAll.Checked = False
        CB_MetadataUnavailable.Checked = False
        Braille.Busy.stop()
    End Sub

    Private Sub UpdateVisibility()
        ' Clearing all metadata includes the unavailable entries, so the narrower box is disabled
        ' while the broader one is ticked; cleanupNow also prefers CleanupAll through ElseIf.
        CB_MetadataUnavailable.Enabled = CB_MetadataAll.Enabled And Not CB_MetadataAll.Checked

        ' Cleanup can only start with at least one box ticked.
        BT_CleanupNow.Enabled = CB_OsBackups.Checked Or CB_SoftwareBackups.Checked Or CB_Temp.Checked Or CB_MetadataAll.Checked Or CB_MetadataUnavailable.Checked
    End Sub

    Private Sub cleanupNow()
        Dim deletedCnt As Integer
        Dim sizeFreed As Long

        Braille.Busy.start(str.busymsg_cleaningUp)
        If CB_OsBackups.Checked Then
            checkOrDeleteOSBackups(True, deletedCnt, sizeFreed)
        End If
        If CB_SoftwareBackups.Checked Then
            checkOrDeleteVUBackups(True, deletedCnt, sizeFreed)
        End If
        If CB_Temp.Checked Then
            checkOrDeleteTempAndLog(True, deletedCnt, sizeFreed)
        End If
        If CB_MetadataAll.Checked Then
            Tools.FileMetaData.CleanupAll()
        ElseIf CB_MetadataUnavailable.Checked Then
            Tools.FileMetaData.Cleanup(True, deletedCnt)
        End If
        Braille.Busy.stop()
        Me.Hide()
    End Sub

    Private Sub checkOrDeleteOSBackups(ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        ' GetFiles searches the root folder only, not its subfolders, for nk_*.old files.
        checkOrDeleteFiles("\", "nk_*.old", delete, cnt, size)
    End Sub

    Private Sub checkOrDeleteVUBackups(ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        ' The update sets the program folder aside beside itself as <folder>_<time stamp>_old; on the
        ' device that is \VarioUltra_*_old at the root.
        checkOrDeleteFolders(Path.GetDirectoryName(nt.Strings.Pathes.Local), Path.GetFileName(nt.Strings.Pathes.Local) & "_*_old", delete, cnt, size)
    End Sub

    Private Sub checkOrDeleteTempAndLog(ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        Dim deletedCnt As Integer
        Dim sizeFreed As Long

        ' Only subfolders of \Temp match here, each counted as one item; files lying directly in
        ' \Temp are not included.
        checkOrDeleteFolders("\Temp", "*", delete, cnt, size)
        checkOrDeleteFileList("errorlog.txt," & nt.Strings.Pathes.User & "\Syslog.txt," & nt.Strings.Pathes.User & "\Updatelog.txt", delete, deletedCnt, sizeFreed)
        ' checkOrDeleteFileList resets its own outputs to zero, so it gets separate locals that
        ' are added here; passing cnt and size directly would wipe the folder totals.
        cnt += deletedCnt
        size += sizeFreed
    End Sub

    Private Sub checkOrDeleteFileList(ByVal fileList As String, ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        Dim f As System.IO.FileInfo
        Dim singleFile As String

        ' A file is counted before deletion is attempted, so in delete mode the count includes
        ' files whose deletion failed.
        cnt = 0
        size = 0

        For Each singleFile In fileList.Split(CChar(","))
            f = New System.IO.FileInfo(singleFile)
            If f.Exists Then
                cnt += 1
                size += f.Length
                If delete Then
                    Try
                        ' Attributes are reset first so that read-only files can be deleted.
                        f.Attributes = FileAttributes.Normal
                        f.Delete()
                    Catch ex As Exception
                        'File either has been deleted or is not accessible
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports how many files match searchPattern in path and their total length, and deletes them
    ''' when delete is True; outputs start at zero on each call.
    ''' </summary>
    Private Sub checkOrDeleteFiles(ByVal path As String, ByVal searchPattern As String, ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        Dim di As DirectoryInfo = New DirectoryInfo(path)
        Dim fi As FileInfo

        ' A failed delete is swallowed so one locked file does not stop the rest of the loop.
        cnt = 0
        size = 0
        For Each fi In di.GetFiles(searchPattern)
            cnt += 1
            size += fi.Length
            If delete Then
                Try
                    fi.Attributes = FileAttributes.Normal
                    fi.Delete()
                Catch ex As Exception
                    'File either does not exist or is not accessible
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts matching subfolders and, in check mode only, sums their sizes; in delete mode size
    ''' stays 0 because nothing is measured.
    ''' </summary>
    Private Sub checkOrDeleteFolders(ByVal path As String, ByVal searchPattern As String, ByVal delete As Boolean, ByRef cnt As Integer, ByRef size As Long)
        Dim di As DirectoryInfo = New DirectoryInfo(path)
        Dim di2 As DirectoryInfo
        Dim cnt2 As Integer
        Dim size2 As Long
        Dim cnt3 As Integer

        cnt = 0
        size = 0
        For Each di2 In di.GetDirectories(searchPattern)
            cnt += 1
            If delete Then
                Try
                    ' Exceptions are swallowed so one locked folder does not stop the remaining
                    ' folders from being deleted.
                    clsUpdate.deleteDir(di2.FullName)
                Catch ex As Exception
                    'Folder either does not exist or is not accessible
                End Try
            Else
                'calculate size
                Tools.Memory.GetDirSize(di2, size2, cnt3, cnt2, False)
                ' Each folder's size is added on its own, so the total covers all matching
                ' folders.
                size += size2
            End If
        Next
    End Sub

    Private Sub BT_CleanupNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_CleanupNow.Click
        cleanupNow()
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' One handler serves all five boxes, so the button state and the metadata box lock stay
    ''' current after any tick.
    ''' </summary>
    Private Sub CB_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_OsBackups.CheckStateChanged, CB_SoftwareBackups.CheckStateChanged, CB_Temp.CheckStateChanged, CB_MetadataAll.CheckStateChanged, CB_MetadataUnavailable.CheckStateChanged
        UpdateVisibility()
    End Sub

    ''' <summary>
    ''' Default English texts, replaced by LocalizeStrings; names containing _SIZE_ or _COUNT_ mark
    ''' texts whose placeholder FillControls replaces with a number.
    ''' </summary>
    Friend Class Cleanup_Strings
        Public busymsg_collectingData As String = "collecting data..."
        Public busymsg_cleaningUp As String = "cleaning up..."
        Public info_unneededFiles_SIZE_ As String = "potentially unneeded files: _SIZE_kB"
        Public info_metadataOf_COUNT_unavailableFiles As String = "No unneeded files found. Metadata of _COUNT_ unavailable files."
        Public info_nothingToCleanup As String = "Nothing to cleanup!"
    End Class
End Class
