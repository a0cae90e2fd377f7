''' <summary>
''' Asks the password of a protected zip item: OK tries it, skip (Ignore) passes the file over,
''' cancel stops.
''' </summary>
Public Class PasswordDlg

    ''' <summary>
    ''' The cookie from Show comes back unchanged so the caller can match the answer to its request.
    ''' The typed text is sent with every result, Skip and Cancel included.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal Password As String, ByVal cookie As Object)

    Private WithEvents FormReader As nt.FormReader
    Private Cookie As Object

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
        TB_Password.PasswordChar = nt.Strings.General.PasswordCharacter(0)
    End Sub

    Public Overloads Sub Show(ByVal filename As String, ByVal cookie As Object)
        Me.Cookie = cookie
        L_File.Text = filename
        ' Cleared on each Show, so one file's password is never offered for the next.
        TB_Password.Text = ""
        FormReader.SetInitialFocus(TB_Password)
        MyBase.Show()
    End Sub

    ''' <summary>
    ''' All three buttons end here: the dialog hides first, then done reports the result.
    ''' </summary>
    Private Sub Answer(ByVal result As DialogResult)
        Hide()
        RaiseEvent done(result, TB_Password.Text, Cookie)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Answer(DialogResult.OK)
    End Sub

    Private Sub BT_Skip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Skip.Click
        Answer(DialogResult.Ignore)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Answer(DialogResult.Cancel)
    End Sub

End Class
