''' <summary>
''' Dialog that asks the name and password for a new zip file; it does not create the archive. Show
''' proposes a name taken from the selected folder or file. OK raises done with the trimmed name and
''' the untrimmed password. Cancel raises done with empty strings.
''' </summary>
Public Class ZipDlg

    Public Event done(ByVal result As DialogResult, ByVal fullname As String, ByVal Password As String)

    Private WithEvents FormReader As nt.FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
        TB_Password.PasswordChar = nt.Strings.General.PasswordCharacter(0)
    End Sub

    ''' <summary>Offers the item's name with .zip beside it; an empty password makes an open zip file.</summary>
    Public Overloads Sub Show(ByVal fp As nt.FormReader.clsFileListBox.clsFileProps)
        Dim source As String = If(fp.isFolder, fp.di.FullName, fp.fi.FullName)
        ' ChangeExtension replaces any extension: "\Disk\notes.txt" gives "\Disk\notes.zip". A
        ' folder named "\Disk\v1.2" becomes "\Disk\v1.zip".
        TB_Name.Text = IO.Path.ChangeExtension(source, ".zip")
        TB_Password.Text = ""
        FormReader.SetInitialFocus(TB_Name)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        ' The password keeps its spaces; an empty one asks for an open zip file.
        RaiseEvent done(DialogResult.OK, TB_Name.Text.Trim, TB_Password.Text)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, "", "")
    End Sub

End Class
