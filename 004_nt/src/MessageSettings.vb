''' <summary>
''' Edits message options: whether hints are shown, whether messages hide after a timeout, and that
''' timeout in milliseconds. The settings come from Pronto.xml and the strings from MainMenu.xml;
''' both objects are shared, built once and used by every instance. Show fills the controls and then
''' matches the timeout box's enabled state to its check box. OK runs readControls. On a bad timeout
''' it shows an error and keeps the form open; otherwise it writes the settings and hides the form.
''' </summary>
Class MessageSettings

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

#Region "FormReader"
    Dim WithEvents FormReader As FormReader
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)

        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Friend Overloads Sub Show()
        MyBase.Show()
        ' fillControls must run first so that the enabled state follows the loaded
        ' HideAfterTimeout value.
        fillControls()
        UpdateControlsVisibility()
        CB_Hints.Focus()
    End Sub
#End Region

#Region "Local Settings"
    Friend Shared settings As New Message_Settings("Pronto.xml")
    Friend Shared str As New MessageSettings_Strings("MainMenu.xml")
    Friend Class Message_Settings
        Public ShowHints As Boolean = True
        Public HideAfterTimeout As Boolean = True
        Public Timeout As Integer = 5000
        Public Sub New(ByVal xmlfile As String)
            FormReader.ReadUserData(Me, xmlfile, "")
        End Sub
    End Class
    Friend Class MessageSettings_Strings
        Public BrlPrefixHint As String = "h "
        Public BrlPrefixAlarm As String = ""
        Public BrlPrefixWarning As String = "w "
        Public Msg_InvalidTimeoutValue As String = "Invalid timeout-value. Use integer values from 1000 to 10000."
        Public Sub New(ByVal xmlfile As String)
            FormReader.LocalizeStrings_Shared(Me, xmlfile, "MessageSettings_Strings", Nothing)
        End Sub
    End Class
#End Region

#Region "Eventhandler"
    Private Sub fillControls()
        CB_Hints.Checked = settings.ShowHints
        CB_timeout.Checked = settings.HideAfterTimeout
        TB_Timeout.Text = settings.Timeout.ToString
    End Sub
    ''' <summary>
    ''' Returns 0 when the values were accepted and stored, or 1 when the timeout is out of range.
    ''' On 1 no setting changes, so the check box edits are discarded too.
    ''' </summary>
    Private Function readControls() As Integer
        Dim result As Integer = 0

        Dim newTimeout As Integer = settings.Timeout
        ' With the timeout switched off, the text is neither parsed nor checked and the old
        ' Timeout is kept: 5000 stays even if the box holds other text.
        If CB_timeout.Checked Then
            newTimeout = Strings.read_int(TB_Timeout.Text)
            ' Both bounds are inclusive: 1000 and 10000 pass, while 999 or 10001 give 1.
            If newTimeout < 1000 Or newTimeout > 10000 Then
                result = 1
            End If
        End If
        If result = 0 Then
            settings.Timeout = newTimeout
            settings.ShowHints = CB_Hints.Checked
            settings.HideAfterTimeout = CB_timeout.Checked
        End If
        Return result
    End Function

    Private Sub UpdateControlsVisibility()
        TB_Timeout.Enabled = CB_timeout.Checked
    End Sub
#End Region

#Region "Event handler"

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Select Case readControls()
            Case 1
                TB_Timeout.Focus()
                StandardDialogs.MsgBox.ShowMessage(str.Msg_InvalidTimeoutValue, StandardDialogs.MsgBox.enMessageType.error)
            Case Else
                FormReader.WriteUserData(settings, "Pronto.xml", "")
                Hide()
        End Select
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

    ''' <summary>
    ''' Keeps the text box enabled only while hiding after a timeout is checked.
    ''' </summary>
    Private Sub CB_timeout_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_timeout.CheckStateChanged
        UpdateControlsVisibility()
    End Sub
#End Region
End Class
