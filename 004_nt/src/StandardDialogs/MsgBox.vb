' Displays one shared, non-modal message form for every braille and speech message and question in
' the program, and reports the chosen answer through a MsgBoxDone callback. The shared Show,
' ShowVolatile, ShowHelp and ShowMessage entry points create the form lazily and pass everything
' to init, which sets up buttons, callback and timeout and shows the form. Buttons, device and
' PS/2 keys, deactivation and the timer all end a request through DoExit or the Deactivate
' handler. A request that replaces one still open moves that caller's callback into OldCallbacks,
' and each such callback then receives Abort. Message requests that arrive while a message is open
' wait in WaitingMessages and are shown one by one after each exit.
Imports System.Threading

Imports VarioLib
Imports nt.FormReader
Imports VgtWrapper
Imports IXGWrapper
Imports nt.PingPong
Imports nt.Warning
Imports nt.IntegerSettings
Imports nt.Controls


Namespace StandardDialogs
Public Partial Class MsgBox

#Region " Fields "
    ''' <summary>
    ''' The single form instance that every shared entry point reuses; InitObject creates it on
    ''' first use.
    ''' </summary>
    Private Shared MsgBoxObject As MsgBox
#End Region
#Region " Fields "
    ''' <summary>
    ''' Holds the braille and speech texts of a message queued in WaitingMessages until the box is
    ''' free.
    ''' </summary>
    Private Class Message
        Public BrlMessage As String
        Public SpMessage As String

        Public Sub New(ByVal BrlMessage As String, ByVal SpMessage As String)
            Me.BrlMessage = BrlMessage
            Me.SpMessage = SpMessage
        End Sub
    End Class

    ''' <summary>
    ''' Receives the button result, or Abort when the request was replaced by another one or the
    ''' form was deactivated.
    ''' </summary>
    Public Delegate Sub MsgBoxDone(ByVal DlgResult As System.Windows.Forms.DialogResult)
#End Region

#Region " Constants "
    ''' <summary>
    ''' True from init until DoExit or deactivation ends the request; init uses it to decide whether
    ''' an open caller's callback must be displaced.
    ''' </summary>
    Private Shared IsOccupied As Boolean
    ''' <summary>
    ''' FIFO of displaced callbacks, drained by DoOldCallbacks, which calls each with Abort; it is
    ''' created in MyNew, so it exists once the form does.
    ''' </summary>
    Private Shared OldCallbacks As ArrayList
    ''' <summary>
    ''' True while the open request was started with IsMessage set; such requests close on the exit
    ''' command and make further message requests queue.
    ''' </summary>
    Private Shared IsOccupiedByMessage As Boolean = False
    ''' <summary>
    ''' Message requests that arrived while a message was open; DoExit shows the first entry when
    ''' nothing else took the box.
    ''' </summary>
    Private Shared WaitingMessages As New ArrayList

    Public Enum enMessageType
        SKey
        reply
        hint
        warning
        [error]
    End Enum

    Public Enum enHintType
        dispensable
        hint
        warning
        alarm
    End Enum

#End Region

#Region " Interface provided by MsgBox "
    ''' <summary>
    ''' Hints skip this form entirely and go to UnobtrusiveMessage.
    ''' </summary>
    Public Shared Sub ShowHint(ByVal Message As String, ByVal msgType As enHintType)
        nt.FormReader.UnobtrusiveMessage.Show(Message, msgType, 0, Nothing, False)
    End Sub

    Public Shared Sub ShowMessage(ByVal BrlMessage As String, ByVal SpeechMessage As String, ByVal MessageType As enMessageType)
        ' Only warning gets special routing: with the device mode switch set it goes to the
        ' braille display, and every other case becomes a volatile box that closes itself after
        ' 10000 ms.
        If VarioLib.DeviceButtons.ModeSwitch AndAlso MessageType = enMessageType.warning Then
            'use BrailleDisplay as messager
            BrailleDisplayMode.ShowMessage(BrlMessage, enHintType.warning, 0, False)
        Else
            'use MsgBox as messager
            MsgBox.ShowVolatile(BrlMessage, SpeechMessage, 10000, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same text for braille and speech.
    ''' </summary>
    Public Shared Sub ShowMessage(ByVal Message As String, ByVal MessageType As enMessageType)
        ShowMessage(Message, Message, MessageType)
    End Sub

    ''' <summary>
    ''' The timeout comes from MessageSettings; with HideAfterTimeout off it becomes 0, and init
    ''' starts no timer, so the message stays until the user closes it. Example: Timeout 5000 with
    ''' HideAfterTimeout on closes as Cancel after 5000 ms.
    ''' </summary>
    Private Shared Sub InitMessage(ByVal BrlMsg As String, ByVal SpeechMsg As String)
        Dim tout As Integer
        tout = MessageSettings.settings.Timeout
        If Not MessageSettings.settings.HideAfterTimeout Then
            tout = 0
        End If
        MsgBoxObject.init(BrlMsg, SpeechMsg, enButtons.OK, enDefaultBt.BtOK, Nothing, tout, False, True)
    End Sub

    ''' <summary>
    ''' A volatile box has only OK and closes as Cancel when timeout_ms runs out; a timeout of 0 or
    ''' less starts no timer.
    ''' </summary>
    Public Shared Sub ShowVolatile(ByVal BrlMsg As String, Optional ByVal SpeechMsg As String = Nothing, Optional ByVal timeout_ms As Integer = 10000, Optional ByVal callback_fn As MsgBoxDone = Nothing)
        InitObject()
        MsgBoxObject.init(BrlMsg, SpeechMsg, enButtons.OK, enDefaultBt.BtOK, callback_fn, timeout_ms, False, False)
    End Sub

    ''' <summary>
    ''' Nothing passed for the Integer timeout becomes 0 in VB, so these dialogs never time out.
    ''' </summary>
    Public Overloads Shared Sub Show(ByVal msg As String, ByVal SpeechMsg As String, ByVal buttons As enButtons, Optional ByVal defaultbutton As enDefaultBt = enDefaultBt.no, Optional ByVal callback_fn As MsgBoxDone = Nothing)

        InitObject()

        MsgBoxObject.init(msg, SpeechMsg, buttons, defaultbutton, callback_fn, Nothing, False, False)

    End Sub

    ''' <summary>
    ''' Speech text equals the braille text.
    ''' </summary>
    Public Overloads Shared Sub Show(ByVal msg As String, ByVal buttons As enButtons, Optional ByVal defaultbutton As enDefaultBt = enDefaultBt.no, Optional ByVal callback_fn As MsgBoxDone = Nothing)


        InitObject()

        MsgBoxObject.init(msg, msg, buttons, defaultbutton, callback_fn, Nothing, False, False)

    End Sub

    Friend Shared Sub ShowHelp(ByVal ld As FormReader.clsLocData, ByVal callback As MsgBoxDone, Optional ByVal issuingKeyboard As FormReader.enIssuingKeyboard = nt.FormReader.enIssuingKeyboard.unknown)
        Dim msg, speech As String
        InitObject()
        msg = ""
        speech = ""
        msg = ld.GetHelp(False, issuingKeyboard)
        speech = ld.GetHelp(True, issuingKeyboard)
        ' Fallback order: help text, then the AutoSpeech text for both outputs, then the general
        ' no-help message.
        If msg = "" AndAlso ld.AutoSpeech <> "" Then
            msg = ld.AutoSpeech
            speech = ld.AutoSpeech
        End If
        If msg = "" Then
            msg = Strings.General.Msg_NoHelpAvailable
            speech = msg
        End If
        ' IsHelp True lets the Help command answer Yes when Config.EditLocalize is set.
        MsgBoxObject.init(msg, speech, enButtons.OK, enDefaultBt.BtOK, callback, Nothing, True, False)
    End Sub
#End Region

#Region " constructor and destructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because it sets texts on the designer-created buttons.
        MyNew()

    End Sub

#End Region
    Private FirstTime As Boolean

    ''' <summary>
    ''' Losing activation cancels the timer, frees the box and aborts the open caller without hiding
    ''' the form.
    ''' </summary>
    Private Sub MsgBox_Deactivate(ByVal sender As Object, ByVal e As EventArgs)
        StopTimeout()
        If IsOccupied Then
            IsOccupied = False
            IsOccupiedByMessage = False
            If Not MyCallBackFn Is Nothing Then
                OldCallbacks.Add(MyCallBackFn)
                MyCallBackFn = Nothing
            End If
        End If
        ' Also runs callbacks displaced earlier, so a deactivated caller receives Abort right
        ' away.
        DoOldCallbacks()
    End Sub

#Region " Construction and Destruction "

    Private Shared Sub InitObject()
        If MsgBoxObject Is Nothing Then
            MsgBoxObject = New MsgBox
        End If
    End Sub

    ''' <summary>
    ''' The FormReader wraps this form and raises the key and braille events handled below.
    ''' </summary>
    Private Sub MyNew()
        Me.FormReader = New FormReader(Me, False)

        Me.BtYes.Text = nt.Strings.Buttons.Yes
        Me.BtNO.Text = nt.Strings.Buttons.No
        Me.Btcancel.Text = nt.Strings.Buttons.Cancel
        ' Assigns shared state from the instance constructor, so a second instance would reset it.
        OldCallbacks = New ArrayList
        MyCallBackFn = Nothing
        IsOccupied = False
        AddHandler Me.Deactivate, AddressOf Me.MsgBox_Deactivate
    End Sub

    Private SpeechMsg As String

    ''' <summary>
    ''' Sets up and shows one request. Message requests that arrive while a message is open are
    ''' queued and return at once without touching the form.
    ''' </summary>
    Private Sub init(ByVal BrlMsg As String, ByVal SpeechMsg As String, ByVal buttons As enButtons, ByVal defaultbutton As enDefaultBt, ByVal callback_fn As MsgBoxDone, ByVal timeout_ms As Integer, ByVal IsHelp As Boolean, ByVal IsMessage As Boolean)
        If IsOccupiedByMessage And IsMessage Then
            WaitingMessages.Add(New Message(BrlMsg, SpeechMsg))
            Return
        End If
        StopTimeout()
        ' Replacing an open request keeps its callback for DoOldCallbacks. Example: Show with
        ' callback A, then Show with callback B before an answer; A receives Abort and B receives
        ' the later answer.
        If IsOccupied And Not MyCallBackFn Is Nothing Then
            OldCallbacks.Add(MyCallBackFn)
        End If
        Me.TbMessage.ShowWholeWords = Braille.BrailleSettings.WholeWordsOnMessages
        IsOccupiedByMessage = IsMessage
        IsOccupied = True
        MyCallBackFn = callback_fn
        Me.IsHelpBox = IsHelp

        Me.TbMessage.Text = BrlMsg
        Me.DefaultButton = defaultbutton
        ' Without separate speech text, the braille text is spoken.
        If SpeechMsg Is Nothing Then
            Me.SpeechMsg = Me.TbMessage.Text
        Else
            Me.SpeechMsg = SpeechMsg
        End If
        Me.FirstTime = True


        ' OK text is reset each time because YesAllNoCancel relabels the same button.
        Me.BtOK.Text = Strings.Buttons.OK
        Select Case buttons
            Case enButtons.OK
                Me.BtYes.Visible = False
                Me.BtOK.Visible = True
                Me.BtNO.Visible = False
                Me.Btcancel.Visible = False
            Case enButtons.YesNo
                Me.BtYes.Visible = True
                Me.BtOK.Visible = False
                Me.BtNO.Visible = True
                Me.Btcancel.Visible = False
            Case enButtons.YesNoCancel
                Me.BtYes.Visible = True
                Me.BtOK.Visible = False
                Me.BtNO.Visible = True
                Me.Btcancel.Visible = True
            ' The OK button doubles as the Yes-to-all button here, so clicking it reports OK.
            Case enButtons.YesAllNoCancel
                Me.BtYes.Visible = True
                Me.BtOK.Visible = True
                Me.BtNO.Visible = True
                Me.Btcancel.Visible = True
                Me.BtOK.Text = Strings.Buttons.YesAll
            Case enButtons.OKCancel
                Me.BtYes.Visible = False
                Me.BtOK.Visible = True
                Me.BtNO.Visible = False
                Me.Btcancel.Visible = True
        End Select
        ' Values of 0 or less leave the timer off, so the box waits for the user.
        If timeout_ms > 0 Then
            StartTimeOut(timeout_ms)
        End If

        Me.Focus()
        Me.FormReader.SetInitialFocus(Me.TbMessage)
        Me.Show()
        ' Displaced callbacks run only after the new request owns the box; a callback that opens
        ' another request displaces this one in turn.
        DoOldCallbacks()
    End Sub

    ''' <summary>
    ''' Ends the open request: the state is cleared before the callback, so the callback can open a
    ''' new request on the same form.
    ''' </summary>
    Private Sub DoExit(ByVal result As System.Windows.Forms.DialogResult)
        StopTimeout()
        IsOccupied = False
        IsOccupiedByMessage = False
        If Not MyCallBackFn Is Nothing Then
            ' remember callback
            Dim fn As MsgBoxDone = MyCallBackFn
            ' call callback with resulted MsgBox result
            MyCallBackFn = Nothing
            ' Exceptions from the caller's callback are discarded so queued callbacks, waiting
            ' messages and hiding still run.
            Try
                fn(result)
            Catch ex As Exception

            End Try
        End If
        ' Consider whether the callback functions ShowDialog again
        DoOldCallbacks()

        ' A waiting message is shown only if no callback took the box again.
        If Not IsOccupied Then
            If WaitingMessages.Count > 0 Then
                Dim msg As Message = WaitingMessages.Item(0)
                WaitingMessages.RemoveAt(0)
                InitMessage(msg.BrlMessage, msg.SpMessage)
            End If
        End If

        ' Hiding is skipped whenever a callback or a waiting message has reused the form.
        If Not IsOccupied Then
            ' Don't hide if a dialog has been shown
            Try
                Me.Hide()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loops until the list is empty, so callbacks added while it runs are also handled.
    ''' </summary>
    Private Sub DoOldCallbacks()
        ' other callbacks
        While OldCallbacks.Count > 0
            ' Nothing entries are dropped without a call.
            If Not OldCallbacks.Item(0) Is Nothing Then
                Dim fn As nt.StandardDialogs.MsgBox.MsgBoxDone = OldCallbacks.Item(0)
                OldCallbacks.RemoveAt(0)
                fn(System.Windows.Forms.DialogResult.Abort)
            Else
                ' This should never happen
                OldCallbacks.RemoveAt(0)
            End If
        End While
    End Sub


#End Region
#Region " Timeout "

    ''' <summary>
    ''' Disabling first restarts the count for the new interval in milliseconds.
    ''' </summary>
    Private Sub StartTimeOut(ByVal maxtime As Integer)

        If Me.TimeOut.Enabled Then
            Me.TimeOut.Enabled = False
        End If
        Me.TimeOut.Interval = maxtime
        Me.TimeOut.Enabled = True

    End Sub

    Private Sub StopTimeout()

        Me.TimeOut.Enabled = False

    End Sub
#End Region
#Region " Form-Event-Handler "


    ''' <summary>
    ''' Selects which of the four buttons init makes visible.
    ''' </summary>
    Public Enum enButtons
        OK
        YesNo
        YesNoCancel
        YesAllNoCancel
        OKCancel
    End Enum

    ''' <summary>
    ''' Button taken by the activate-default command; no disables it.
    ''' </summary>
    Public Enum enDefaultBt
        no
        BtYes
        BtOK
        BtNo
        BtCancel
    End Enum

    Private Sub BtYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtYes.Click

        DoExit(System.Windows.Forms.DialogResult.Yes)

    End Sub

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtOK.Click

        DoExit(System.Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub BtNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtNO.Click

        DoExit(System.Windows.Forms.DialogResult.No)

    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btcancel.Click

        DoExit(System.Windows.Forms.DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' Selecting the whole text when it gets focus.
    ''' </summary>
    Private Sub TbMessage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TbMessage.GotFocus
        Me.TbMessage.SelectAll()
    End Sub

    ''' <summary>
    ''' A default button that is hidden does nothing. Example: YesNo with default BtOK leaves the
    ''' command without effect.
    ''' </summary>
    Private Sub DoDefaultButtonClick()
        Select Case Me.DefaultButton
            Case enDefaultBt.BtYes
                If Me.BtYes.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.Yes)
                End If

            Case enDefaultBt.BtOK
                If Me.BtOK.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.OK)
                End If

            Case enDefaultBt.BtNo
                If Me.BtNO.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.No)
                End If

            Case enDefaultBt.BtCancel
                If Me.Btcancel.Visible Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                End If

            Case enDefaultBt.no
        End Select
    End Sub

    ''' <summary>
    ''' Sets Consumed to report whether this form handled the device key.
    ''' </summary>
    Protected Sub FormReader_ON_DeviceKey(ByVal c As clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
        Dim key As String
        key = ie.DeviceKeyString
        ' For an open message, when the text box cannot scroll further right on that braille
        ' device, this key closes the box with OK.
        If IsOccupiedByMessage AndAlso ie.IsCommand(Keyboard.Commands.Scoll_Right) AndAlso ie.IsCommand(Keyboard.Commands.MsgBox_Exit) AndAlso c.C Is Me.TbMessage Then
            Dim t As clsTextBoxControl = CType(Me.FormReader.ActiveControl, clsTextBoxControl)
            If Not t.CanScrollRight(ie.PDkeys.BrlDev) Then
                Consumed = True
                DoExit(System.Windows.Forms.DialogResult.OK)
                Return
            End If
        End If

        ' The exit command closes a message with OK unless the key also counts as navigation.
        If IsOccupiedByMessage AndAlso Not ie.IsCommand(Keyboard.Commands.MsgBox_Navigate) AndAlso ie.IsCommand(Keyboard.Commands.MsgBox_Exit) Then
            Consumed = True
            DoExit(System.Windows.Forms.DialogResult.OK)
            Return
        End If

        ' Any device key string that contains D or W stops the timer, so the box stays until the
        ' user answers.
        If key.IndexOfAny("DW".ToCharArray) >= 0 Then
            ' When the user is not stupid, always react immediately
            StopTimeout()
        End If

        ' On the message text box keys are consumed by default, and any command not handled here
        ' is released again.
        If c.C Is Me.TbMessage Then
            Consumed = True

            With Keyboard.Commands

                If ie.IsCommand(.Button_ActivateDefaultButton) Then
                    ' [left hand, space] or [right hand, space]

                    Me.DoDefaultButtonClick()

                ElseIf ie.IsCommand(.Button_ActivateCancelButton) Then
                    DoExit(System.Windows.Forms.DialogResult.Cancel)

                ElseIf ie.IsCommand(.Help) Then
                    ' Help returns Yes only in a help box with Config.EditLocalize set; otherwise
                    ' the key passes on.
                    If Me.IsHelpBox AndAlso Config.EditLocalize Then
                        DoExit(System.Windows.Forms.DialogResult.Yes)
                    Else
                        Consumed = False
                    End If
                ElseIf key = "P1" Then
                    ' escape Key
                    DoExit(System.Windows.Forms.DialogResult.Cancel)
                Else

                    Consumed = False

                End If
            End With
        Else
            ' On the buttons only the cancel command is taken.
            Consumed = True
            If ie.IsCommand(Keyboard.Commands.Button_ActivateCancelButton) Then
                DoExit(System.Windows.Forms.DialogResult.Cancel)
            Else
                Consumed = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' PS/2 counterpart of the device key handler, marking e.Handled instead of Consumed.
    ''' </summary>
    Private Sub FormReader_ON_Key(ByVal C As clsControl, ByVal e As Keyboard.clsPS2Keys) Handles FormReader.ON_Key

        ' Keys already handled elsewhere are ignored.
        If e.Handled Then
            Return
        End If

        ' intercept space in while the help (or informer?) is active
        If IsOccupiedByMessage AndAlso Not e.IsCommand(Keyboard.Commands.MsgBox_Navigate) AndAlso e.IsCommand(Keyboard.Commands.MsgBox_Exit) Then
            ' Both events of the key are swallowed, but only the make event closes the box.
            e.Handled = True
            If Not e.IsMakeCode Then
                Return
            End If
            DoExit(System.Windows.Forms.DialogResult.OK)
            Return
        End If

        e.Handled = True
        With Keyboard.Commands
            ' The default command is handled only on the text box and acts on the make event.
            If e.IsCommand(.Button_ActivateDefaultButton) Then
                ' [left hand, space] or [right hand, space]
                If C.C Is Me.TbMessage Then
                    If Not e.IsMakeCode Then
                        Return
                    End If
                    DoDefaultButtonClick()
                Else : e.Handled = False : End If

            ElseIf e.IsCommand(.Button_ActivateCancelButton) Then
                ' Cancel acts only on the event where IsMakeCode is False.
                If e.IsMakeCode Then
                    Return
                End If
                DoExit(System.Windows.Forms.DialogResult.Cancel)

            ElseIf (e.IsCommand(.Help)) Then
                If C.C Is Me.TbMessage AndAlso IsHelpBox AndAlso Config.EditLocalize Then
                    DoExit(System.Windows.Forms.DialogResult.Yes)
                Else : e.Handled = False : End If
            Else
                e.Handled = False
            End If
        End With
    End Sub


    ''' <summary>
    ''' Clears the A output of the message text box, leaving S unchanged.
    ''' </summary>
    Private Sub FormReader_ON_BrailleOut(ByVal C As clsControl, ByRef S As String, ByRef A As String) Handles FormReader.ON_BrailleOut
        If C.C Is Me.TbMessage Then
            A = ""
        End If
    End Sub
    Private Sub TimeOut_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeOut.Tick

        ' While first speech is pending, the timer keeps running every 500 ms instead of closing;
        ' once the flag clears, the next tick exits as Cancel.
        If FirstSpeechMessagePending Then
            TimeOut.Interval = 500
        Else
            DoExit(System.Windows.Forms.DialogResult.Cancel)
        End If

    End Sub

#End Region

    Private DefaultButton As enDefaultBt

    ''' <summary>
    ''' Callback of the open request; set to Nothing before it is called so it runs only once.
    ''' </summary>
    Private MyCallBackFn As MsgBoxDone 'the method to be called

    Protected WithEvents FormReader As FormReader
    Private IsHelpBox As Boolean = False
    ''' <summary>
    ''' Checked by TimeOut_Tick to delay closing.
    ''' </summary>
    Private FirstSpeechMessagePending As Boolean = False

End Class
End Namespace
