''' <summary>
''' Makes a new FTP account (Show()) or edits one (Show(fp) on the account's folder); OK keeps it in
''' the accounts file.
''' </summary>
Public Class FtpProperties

    ''' <summary>
    ''' Reports OK with the account's saved name, or Cancel with an empty name.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal itemname As String)

    Private Class FtpProperties_Strings
        Public MsgNameMissing As String = "name is missing!"
        Public MsgServerMissing As String = "server is missing!"
    End Class
    Private str As New FtpProperties_Strings

    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' Nothing while creating an account. When editing, it is the existing object, which OK changes
    ''' in place.
    ''' </summary>
    Private Account As nt.Tools.FTP.clsAccount

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.LocalizeStrings(str, "FileManager.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
        TB_Password.PasswordChar = nt.Strings.General.PasswordCharacter(0)
    End Sub

    Public Overloads Sub Show()
        ' A blank account only fills the fields; Account stays Nothing, so OK adds a new one.
        Show(New nt.Tools.FTP.clsAccount, Nothing)
    End Sub

    Public Overloads Sub Show(ByVal fp As nt.FormReader.clsFileListBox.clsFileProps)
        ' The same account is both the source of the fields and the object OK edits.
        Show(fp.vi.account, fp.vi.account)
    End Sub

    Private Overloads Sub Show(ByVal a As nt.Tools.FTP.clsAccount, ByVal existing As nt.Tools.FTP.clsAccount)
        Account = existing
        TB_Name.Text = a.Name : TB_Host.Text = a.Host : TB_Port.Text = a.Port.ToString : TB_User.Text = a.User
        TB_Password.Text = a.Password : TB_Folder.Text = a.Folder : CB_Dropbox.Checked = a.Dropbox
        FormReader.SetInitialFocus(TB_Name)
        MyBase.Show()
    End Sub

    ''' <summary>A Dropbox account needs no server.</summary>
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        If TB_Name.Text.Trim = "" Then
            nt.StandardDialogs.MsgBox.ShowMessage(str.MsgNameMissing, nt.StandardDialogs.MsgBox.enMessageType.error)
            TB_Name.Focus()
            Exit Sub
        End If
        If TB_Host.Text.Trim = "" AndAlso Not CB_Dropbox.Checked Then
            nt.StandardDialogs.MsgBox.ShowMessage(str.MsgServerMissing, nt.StandardDialogs.MsgBox.enMessageType.error)
            TB_Host.Focus()
            Exit Sub
        End If
        ' Editing reuses the existing object, so the new values go straight into it.
        Dim a As nt.Tools.FTP.clsAccount = If(Account, New nt.Tools.FTP.clsAccount)
        ' Val reads the leading number: "2121x" gives 2121, while "" or "abc" gives 0. The
        ' password is not trimmed, so its spaces stay.
        a.Name = TB_Name.Text.Trim : a.Host = TB_Host.Text.Trim : a.Port = CInt(Val(TB_Port.Text)) : a.User = TB_User.Text.Trim
        a.Password = TB_Password.Text : a.Folder = TB_Folder.Text.Trim : a.Dropbox = CB_Dropbox.Checked
        ' A zero or negative port falls back to 21; for example, an empty port box gives 0 and so
        ' 21.
        If a.Port <= 0 Then a.Port = 21
        ' An edited account was changed in place, so it only needs saving; a new one is added.
        If Account Is Nothing Then nt.Tools.FTP.AddAccount(a) Else nt.Tools.FTP.SaveAccounts()
        Hide()
        RaiseEvent done(DialogResult.OK, a.Name)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, "")
    End Sub

End Class
