' Lets the user pick which groups of files in the user directory to delete, then restarts the
' application if anything was removed. Each file name is sorted into one group by looking it up in
' three comma-delimited name lists, and any name not listed counts as a settings file. ShowMe
' recounts the files, enables a checkbox only for groups that have files, and unchecks everything.
' DoReset then deletes the files whose group is checked.
Imports nt
Public Class FactoryReset
    Inherits System.Windows.Forms.Form


    Private WithEvents FormReader As FormReader
#Region "members"
    Private btFiles As String = ",bt.xml,bdm_map.xml,bdm_keysim.xml,"
    Private dictFiles As String = ",bks2txt.dic,bks2txt_wortteile.dic,txt2bks.dic,"
    Private metaFiles As String = ",filemetadata.xml,"
#End Region
#Region "new"
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

    Public Sub MyNew()
        'initialize the formreader and localize
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("SystemTools.xml", Nothing)
            'set cancel button
            .SetCancelButton(BT_Cancel)
        End With

    End Sub
#End Region
#Region "public functions"
    ''' <summary>
    ''' Runs on every opening, so earlier choices never carry over and the counts match the
    ''' directory as it is now.
    ''' </summary>
    Friend Sub ShowMe()
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
        FillControls()
        UpdateVisibility()
        FormReader.SetInitialFocus(CB_DefaultSettings)
    End Sub

#End Region
#Region "private functions"
    Private Sub FillControls()
        Dim cntBT As Integer
        Dim cntDict As Integer
        Dim cntSett As Integer
        Dim cntMeta As Integer
        'count files and enable/disable checkboxess
        countFiles(cntBT, cntDict, cntSett, cntMeta)
        CB_BTPairings.Enabled = cntBT > 0
        CB_Dictionary.Enabled = cntDict > 0
        CB_FileMetaData.Enabled = cntMeta > 0
        'set all checkboxes to unchecked
        CB_DefaultSettings.Checked = False
        CB_BTPairings.Checked = False
        CB_Dictionary.Checked = False
        CB_FileMetaData.Checked = False
    End Sub

    Private Sub UpdateVisibility()
        ' Reset is possible only while at least one group is checked, and every checkbox change
        ' calls this again through CB_CheckStateChanged.
        BT_ResetNow.Enabled = CB_DefaultSettings.Checked Or _
            CB_Dictionary.Checked Or _
            CB_BTPairings.Checked Or _
            CB_FileMetaData.Checked
    End Sub

    Private Sub countFiles(ByRef cntBtFiles As Integer, ByRef cntDictFiles As Integer, ByRef cntSettFiles As Integer, ByRef cntMetaFiles As Integer)
        Dim dir As New IO.DirectoryInfo(nt.Strings.Pathes.User)
        Dim fileStr As String

        cntBtFiles = 0
        cntDictFiles = 0
        cntSettFiles = 0
        cntMetaFiles = 0

        For Each file As IO.FileInfo In dir.GetFiles
            ' Wrapping the lowercased name in commas makes the lookup match whole names only.
            ' "BT.xml" becomes ",bt.xml," and is found in btFiles, while "xbt.xml" gives
            ' ",xbt.xml,", which is in no list and counts as a settings file.
            fileStr = "," & file.Name.ToLower & ","

            ' ElseIf puts each file in exactly one group, and the checks run in the same order as
            ' in DoReset, so counting and deleting agree on a file's group.
            If btFiles.IndexOf(fileStr) >= 0 Then
                cntBtFiles += 1
            ElseIf dictFiles.IndexOf(fileStr) >= 0 Then
                cntDictFiles += 1
            ElseIf metaFiles.IndexOf(fileStr) >= 0 Then
                cntMetaFiles += 1
            Else
                cntSettFiles += 1
            End If
        Next
    End Sub

    Private Sub DoReset()
        Dim dir As New IO.DirectoryInfo(nt.Strings.Pathes.User)
        Dim deleted As Integer
        Dim delete As Boolean
        Dim fileStr As String

        deleted = 0
        For Each file As IO.FileInfo In dir.GetFiles
            fileStr = "," & file.Name.ToLower & ","
            delete = False

            'set delete
            If btFiles.IndexOf(fileStr) >= 0 Then
                delete = CB_BTPairings.Checked

            ElseIf dictFiles.IndexOf(fileStr) >= 0 Then
                delete = CB_Dictionary.Checked

            ElseIf metaFiles.IndexOf(fileStr) >= 0 Then
                'metafiles is before settfiles
                delete = CB_FileMetaData.Checked
            Else
                delete = CB_DefaultSettings.Checked
            End If

            'delete if necessary
            If delete Then
                Try
                    ' Clearing the attributes first lets read-only files be deleted, and a file
                    ' that still fails is left in place and not counted.
                    file.Attributes = IO.FileAttributes.Normal
                    file.Delete()
                    deleted += 1
                Catch ex As Exception
                End Try
            End If
        Next

        'restart if necessary
        If deleted > 0 Then
            ' Restarts only when at least one file was actually deleted, after showing a busy
            ' message, writing a log line and waiting five seconds.
            Braille.Busy.start(clsUpdate.str.busymsg_restartNT)
            clsUpdate.writeLogfile("Restart NT to load new USER-components!", False)
            System.Threading.Thread.Sleep(5000)
            myTools.RestartNT()
        End If
    End Sub
#End Region
#Region "dialog-files"
    Private Sub BT_ResetNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_ResetNow.Click
        ' DoReset may already restart the application before the form hides.
        DoReset()
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub CB_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_DefaultSettings.CheckStateChanged, _
        CB_BTPairings.CheckStateChanged, _
        CB_Dictionary.CheckStateChanged, _
        CB_FileMetaData.CheckStateChanged
        UpdateVisibility()
    End Sub
#End Region

End Class
