''' <summary>
''' Asks for the name of a new folder in path. A local folder is made here; for an FTP folder
''' (isFtp) only the name is handed back, and the caller makes it.
''' </summary>
Public Class NewDirectory

    ''' <summary>
    ''' Called once the form is hidden: OK comes with the full path of the new folder, and Cancel
    ''' comes with an empty string.
    ''' </summary>
    Public Delegate Sub NewDirectoryDone(ByVal result As DialogResult, ByVal NewDirFullname As String)

    Private Class NewDirectory_Strings
        Public Msg_InvalidName As String = "invalid folder name!"
        Public Msg_FolderExists As String = "folder already exists!"
    End Class
    Private str As New NewDirectory_Strings

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Show sets these and the button handlers read them, so Show must run before either button is
    ''' pressed.
    ''' </summary>
    Private MyPath As String, MyCallback As NewDirectoryDone, MyIsFtp As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>path ends with "\"; ShowPath puts it above the name.</summary>
    Public Overloads Sub Show(ByVal path As String, ByVal ShowPath As Boolean, ByVal callback As NewDirectoryDone, ByVal isFtp As Boolean)
        MyPath = path : MyCallback = callback : MyIsFtp = isFtp
        ' The label is cleared when ShowPath is False, so a path from an earlier Show on the same
        ' form does not stay visible.
        L_Path.Text = If(ShowPath, path, "")
        TB_Name.Text = ""
        FormReader.SetInitialFocus(TB_Name)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim name As String = TB_Name.Text.Trim
        ' The path and name are simply joined, so path needs its trailing "\": "C:\Data\" &
        ' "Notes" gives "C:\Data\Notes".
        Dim fullname As String = MyPath & name
        ' Empty names and characters that cannot appear in a file name are refused, and so is "\",
        ' so the new folder can only be made directly in path.
        If name = "" OrElse name.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 OrElse name.IndexOf("\"c) >= 0 Then
            StandardDialogs.MsgBox.ShowMessage(str.Msg_InvalidName, StandardDialogs.MsgBox.enMessageType.error)
            TB_Name.Focus()
            Exit Sub
        End If
        ' For FTP there is no local check and no folder is made here; fullname goes back to the
        ' caller unchanged.
        If Not MyIsFtp Then
            ' An existing file with the same name also blocks the folder, because both would share
            ' the same path.
            If IO.Directory.Exists(fullname) OrElse IO.File.Exists(fullname) Then
                StandardDialogs.MsgBox.ShowMessage(str.Msg_FolderExists, StandardDialogs.MsgBox.enMessageType.error)
                TB_Name.Focus()
                Exit Sub
            End If
            Try
                IO.Directory.CreateDirectory(fullname)
            Catch ex As Exception
                StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_StorageMediaIsWriteprotected, StandardDialogs.MsgBox.enMessageType.error)
                Exit Sub
            End Try
        End If
        Hide()
        MyCallback(DialogResult.OK, fullname)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        MyCallback(DialogResult.Cancel, "")
    End Sub

End Class
