' Lists update packages named vario_update_*.zip, found on the flash disk and in every root folder
' whose name starts with "stick", and passes the chosen one to a shared clsUpdate form. The form
' also builds the System menu with its update, cleanup and reset items, and it creates the
' AppManager that SystemTools listens to, so constructing it wires up the whole tool. ShowMe
' rebuilds the package list each time the form is opened.
Imports nt

Public Class SystemUpdate
    Inherits System.Windows.Forms.Form



    Private WithEvents FormReader As FormReader

#Region "menu"

    Friend MI_System As MenuItem
    Friend MI_Update As System.Windows.Forms.MenuItem
    Friend MI_CleanupMemory As System.Windows.Forms.MenuItem
    Friend MI_ResetDevice As System.Windows.Forms.MenuItem


#End Region

#Region "members"
    ''' <summary>
    ''' Shared, created on the first Open, then reused for every later package.
    ''' </summary>
    Friend Shared frmUpdate As clsUpdate
    ''' <summary>
    ''' Holds the full path used for opening and a display label, and ToString returns the label so
    ''' the list box shows it.
    ''' </summary>
    Private Class clsFileData
        Public fullname As String
        Public shownName As String

        Public Sub New(ByVal fullname As String, ByVal shownname As String)
            Me.fullname = fullname
            Me.shownName = shownname
        End Sub

        Public Overrides Function ToString() As String
            Return shownName
        End Function

    End Class
#End Region

#Region "constructor"
    Public Sub New()
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        'App initializing
        MyNew()
    End Sub
#End Region

#Region "EventHandlers and WinAPI"
    Public Sub MyNew()
        'initialize our menu
        InitializeMenu()

        'initialize our own appmanager
        SystemTools.AppManager = _
            New AppManager(Me)
        SystemTools.AppManager.AddMenuItem(MI_System, _
            AppManager.MenuSection.mnuView, 99000)

        'localisation
        clsUpdate.str = New clsUpdate.Update_Strings
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("SystemTools.xml", Nothing)
            .LocalizeStrings(clsUpdate.str, "SystemTools.xml", "")
            'set default and cancel button
            .SetDefaultButton(BT_Open)
            .SetCancelButton(BT_Cancel)
        End With

    End Sub
#End Region

#Region "public functions"
    Friend Sub ShowMe()
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
        FillControls()
        FormReader.SetInitialFocus(LB_UpdateFiles)
    End Sub
#End Region

#Region "helpers"
    Private Sub InitializeMenu()
        Me.MI_System = New MenuItem
        Me.MI_Update = New System.Windows.Forms.MenuItem
        Me.MI_CleanupMemory = New System.Windows.Forms.MenuItem
        Me.MI_ResetDevice = New System.Windows.Forms.MenuItem

        Me.MI_System.Text = "System"
        Me.MI_Update.Text = "Update software"
        Me.MI_CleanupMemory.Text = "Cleanup memory"
        Me.MI_ResetDevice.Text = "Reset to defaults"

        MI_System.MenuItems.Add(Me.MI_Update)
        MI_System.MenuItems.Add(MI_CleanupMemory)
        MI_System.MenuItems.Add(MI_ResetDevice)
    End Sub
#End Region

    
    Private Sub FillControls()
        'delete all items
        LB_UpdateFiles.Items.Clear()

        'fill with available updates
        Dim dir As New IO.DirectoryInfo(nt.Strings.Pathes.Flashdisk)
        If dir.Exists Then
            Dim name As String
            Dim item As clsFileData
            For Each file As IO.FileInfo In dir.GetFiles("vario_update_*.zip")
                ' Substring(13) drops the 13-character prefix "vario_update_", so
                ' "vario_update_abc.zip" gives "abc", which is then shown after the flash-disk
                ' prefix.
                name = IO.Path.GetFileNameWithoutExtension(file.Name).Substring(13)
                name = clsUpdate.str.updateFilePrefix_flashdisk & name
                item = New clsFileData(file.FullName, name)
                LB_UpdateFiles.Items.Add(item)
            Next
        End If

        'search all sd-cards if they exist
        dir = New IO.DirectoryInfo("\")
        ' The device's file system ignores case, so \Stick, \Stick2 ... match "stick*"; here the
        ' names are compared without case.
        For Each subdir As IO.DirectoryInfo In dir.GetDirectories()
            If Not subdir.Name.ToLower.StartsWith("stick") Then Continue For
            ' Reassigning dir does not disturb the loop, which walks the array GetDirectories
            ' already returned for the root.
            dir = subdir
            Dim name As String
            Dim item As clsFileData
            For Each file As IO.FileInfo In dir.GetFiles("vario_update_*.zip")
                name = IO.Path.GetFileNameWithoutExtension(file.Name).Substring(13)
                name = clsUpdate.str.updateFilePrefix_stick & name
                item = New clsFileData(file.FullName, name)
                LB_UpdateFiles.Items.Add(item)
            Next
        Next

        'update buttons:
        update_visibility()
    End Sub

    ''' <summary>
    ''' Returns "" when the list is empty or nothing is selected, so callers test for "" rather than
    ''' Nothing.
    ''' </summary>
    Private Function selectedFile() As String
        With LB_UpdateFiles
            If .Items.Count < 1 Then Return ""
            If .SelectedIndex >= 0 Then
                Return CType(.Items(.SelectedIndex), clsFileData).fullname
            Else
                Return ""
            End If
        End With
    End Function

    Private Sub update_visibility()
        ' Open is enabled as soon as any package is listed, even with nothing selected, and in
        ' that case the click handler just hides the form.
        BT_Open.Enabled = LB_UpdateFiles.Items.Count >= 1
    End Sub

    Private Sub BT_Open_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Open.Click
        Dim file As String = selectedFile()
        If file = "" Then
            Me.Hide()
        ElseIf IO.File.Exists(file) Then
            'run selected file
            LB_UpdateFiles.Focus()
            If frmUpdate Is Nothing Then
                frmUpdate = New clsUpdate
            End If
            frmUpdate.Show(file)
        Else
            'file not exists
            Me.Hide()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
End Class
