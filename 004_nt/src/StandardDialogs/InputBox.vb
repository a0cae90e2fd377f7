' Shows one shared, non-modal text-entry form and reports the answer through a callback instead of
' a return value. Show creates the form on first use and reuses it afterwards. init loads the
' label, preset text and masking, then shows the form. Either button hides the form and calls back
' with the stored cookie.
Namespace StandardDialogs
Public Class InputBox

    ''' <summary>
    ''' input is the box text on OK and an empty string on Cancel; the cookie passed by reference is
    ''' the stored field, not the caller's variable.
    ''' </summary>
    Public Delegate Sub InputBoxDone(ByVal DlgResult As Windows.Forms.DialogResult, ByVal input As String, ByRef cookie As Object)
    Private MyCallBackFn As InputBoxDone
    Private MyCookie As Object

    ''' <summary>
    ''' Created lazily and never cleared, so a second Show before an answer replaces the pending
    ''' callback and cookie.
    ''' </summary>
    Private Shared InputBoxObject As InputBox = Nothing
    Private WithEvents FormReader As FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        MyNew()
    End Sub
    Private Sub MyNew()

        '' Form auf lesbarkeit prüfen:
        ''-------------------------------
        FormReader = New FormReader(Me, False)

        ''Form lokalisieren:
        '' ---------------
        FormReader.LocalizeControls("MainMenu.xml", Nothing)

        ''einstellung der controls einer form im Array für rundlaufverhalten
        ''----------------------
        FormReader.SetDefaultButton(BtOK)
        FormReader.SetCancelButton(Btcancel)

        MyCallBackFn = Nothing
    End Sub
    Public Shared Overloads Sub Show(ByVal label As String, ByVal preset As String, ByVal IsPassword As Boolean, ByVal callback_fn As InputBoxDone, Optional ByRef cookie As Object = Nothing)
        If InputBoxObject Is Nothing Then InputBoxObject = New InputBox
        InputBoxObject.init(label, preset, IsPassword, callback_fn, cookie)
    End Sub
    Private Sub init(ByVal label As String, ByVal preset As String, ByVal IsPassword As Boolean, ByVal callback_fn As InputBoxDone, ByVal cookie As Object)
        MyCallBackFn = callback_fn
        MyCookie = cookie
        L_Input.Text = label
        TB_Input.formReaderTextBox.LocData.braille = label
        If IsPassword Then
            ' Masks with the first character of the localized password string.
            TB_Input.PasswordChar = Strings.General.PasswordCharacter(0)
        Else
            ' Nothing converts to the zero character, which turns masking off.
            TB_Input.PasswordChar = Nothing
        End If
        TB_Input.Text = preset

        FormReader.SetInitialFocus(TB_Input)

        ''anzeigen:
        Me.Show()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        ' Hiding before the callback means a callback that calls Show again leaves the new request
        ' visible.
        Me.Hide()
        MyCallBackFn(Windows.Forms.DialogResult.Cancel, "", MyCookie)
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Me.Hide()
        MyCallBackFn(Windows.Forms.DialogResult.OK, TB_Input.Text, MyCookie)
    End Sub

End Class
End Namespace
