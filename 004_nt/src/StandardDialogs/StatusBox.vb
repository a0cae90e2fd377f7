' Shows one shared, non-modal status window while a caller's work runs, driven by timers rather
' than by blocking. Each Show or ShowInterruptable call queues a request in a shared list. Only
' the head request is live: DoExit removes it, reports the result through its callback and starts
' the next one. The main timer first waits, then calls the work delegate, then polls the
' done-check until it reports true. A second timer can hold back the message for a quiet period,
' and a third briefly freezes the message while braille is scrolled; Cancel is offered only when
' an interrupt delegate is given.
Option Explicit On 
Option Strict On

Namespace StandardDialogs
Public Class StatusBox
	Inherits System.Windows.Forms.Form


#Region "public stuff"

#Region "frontend functions"

	''''''' endless Showinterruptable
	' shows the StatusBox, calls the fnDoWork(cookie) and remains there until fnIsWorkDone() says yes.
	' if the user presses cancel (if fnInterruptWork <> null) it calls the fnInterruptWork() function
	Public Delegate Sub fnDoWork(ByVal cookie As Object)
	Public Delegate Function fnStatusBox_WorkDone() As Boolean
	Public Delegate Sub fnInterruptWork()
	Public Delegate Sub fnStatusBoxDone(ByVal DlgResult As Windows.Forms.DialogResult)
	''' <summary>
	''' Builds the request and appends it to the queue. Without fn_IsWorkDone, the box closes with
	''' Cancel one poll after the work starts.
	''' </summary>
	Public Shared Sub ShowInterruptable(ByVal BrlMsg As String, ByVal SpeechMsg As String, _
	ByVal fnDoWork As fnDoWork, ByVal DoWorkCookie As Object, ByVal fnInterruptWork As fnInterruptWork, _
	Optional ByVal fn_IsWorkDone As fnStatusBox_WorkDone = Nothing, _
	Optional ByVal callback_fn As fnStatusBoxDone = Nothing, _
	Optional ByVal wait_time As Integer = 500, Optional ByVal quiet_time As Integer = 0, Optional ByVal polling_interval As Integer = 500)

		If (SB_Object Is Nothing) Then SB_Object = New StatusBox
		Dim data As New clsStatusBoxData
		With data
			.BrlMsg = BrlMsg
			.SpeechMsg = SpeechMsg
			.fnDoWork = fnDoWork
			.fnInterruptWork = fnInterruptWork
			.fnIsWorkDone = fn_IsWorkDone
			.callback_fn = callback_fn
			.wait_time = wait_time
			.quiet_time = quiet_time
			.DoWorkCookie = DoWorkCookie
			.PollingInterval = polling_interval
		End With

		SB_DataList.Add(data)
		' init runs only when this is the sole entry; otherwise the request waits until DoExit
		' finishes the earlier ones, and the running request is not replaced.
		If SB_DataList.Count = 1 Then SB_Object.init(data)

	End Sub


	''' <summary>
	''' Same as ShowInterruptable with no interrupt delegate, so the Cancel button is hidden and
	''' cancel keys do nothing.
	''' </summary>
	Public Shared Overloads Sub Show(ByVal BrlMsg As String, ByVal SpeechMsg As String, _
	ByVal fnDoWork As fnDoWork, ByVal DoWorkCookie As Object, _
	Optional ByVal fn_IsWorkDone As fnStatusBox_WorkDone = Nothing, _
	Optional ByVal callback_fn As fnStatusBoxDone = Nothing, _
	Optional ByVal wait_time As Integer = 500, Optional ByVal quiet_time As Integer = 0, Optional ByVal polling_interval As Integer = 500)

		ShowInterruptable(BrlMsg, SpeechMsg, fnDoWork, DoWorkCookie, Nothing, fn_IsWorkDone, callback_fn, wait_time, quiet_time, polling_interval)

	End Sub

	''' <summary>
	''' Replaces the live request's message. It is ignored when no box exists, while content is
	''' frozen by braille scrolling, or when nothing changes; an empty SpeechMsg keeps the current
	''' speech text, so only BrlMsg is compared then.
	''' </summary>
	Public Shared Sub SetNewMessage(ByVal BrlMsg As String, Optional ByVal SpeechMsg As String = "")

		If SB_Object Is Nothing Then Exit Sub
		With SB_Object
			If .FreezeContent Then Exit Sub
			If .MyData.BrlMsg = BrlMsg _
			And (SpeechMsg = "" Or SpeechMsg = .MyData.SpeechMsg) _
			Then Exit Sub
			.MyData.BrlMsg = BrlMsg
			If SpeechMsg <> "" And SpeechMsg <> .MyData.SpeechMsg Then
				.MyData.SpeechMsg = SpeechMsg
				.MyData.SpeakNow = True
			End If
			' Calling the quiet timer's handler directly ends any quiet period at once and puts
			' the new text in the box.
			.Timer_quiet_Tick(Nothing, Nothing)
		End With

	End Sub

#End Region

#End Region


#Region "private declarations"

	''' <summary>
	''' preoccupied is held only inside DoExit, between removing the finished request and starting
	''' the queued next one; IsFree treats only free as idle.
	''' </summary>
	Private Enum enStatus
		free
		wait_before_starting_DoWork
		regular_testing_IsWorkDone
		preoccupied
	End Enum

	''' <summary>
	''' Per-request settings; the times are used as timer intervals in milliseconds.
	''' </summary>
	Private Class clsStatusBoxData
		Public BrlMsg As String
		Public SpeechMsg As String
		Public fnDoWork As fnDoWork
		Public fnInterruptWork As fnInterruptWork
		Public fnIsWorkDone As fnStatusBox_WorkDone = Nothing
		Public callback_fn As fnStatusBoxDone = Nothing
		Public wait_time As Integer = 500
		Public quiet_time As Integer = 0
		Public DoWorkCookie As Object = Nothing
		Public PollingInterval As Integer = 500
		Public SpeakNow As Boolean = False
	End Class
	''' <summary>
	''' Queue of pending requests; index 0 is the one the form is currently running.
	''' </summary>
	Shared SB_DataList As New ArrayList

	''' <summary>
	''' The one form instance, created on first use and reused by all later requests.
	''' </summary>
	Shared SB_Object As StatusBox
	WithEvents FormReader As FormReader

	Dim MyData As clsStatusBoxData
	''' <summary>
	''' BeQuiet blanks the message until quiet_time passes; FirstTime lets the first wait tick pass
	''' without starting work; FreezeContent makes SetNewMessage ignore updates.
	''' </summary>
	Dim Status As enStatus, BeQuiet As Boolean, FirstTime As Boolean, FreezeContent As Boolean

	Friend Shared Function IsFree() As Boolean

		If (SB_Object Is Nothing) OrElse (SB_Object.Status = enStatus.free) Then
			Return True
		Else
			Return False
		End If

	End Function
#End Region


	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		MyNew()

	End Sub

	Private Sub MyNew()

		FormReader = New FormReader(Me, False)

		Status = enStatus.free
		Btcancel.Text = Strings.Buttons.Cancel

	End Sub

	''' <summary>
	''' Resets the form for request d and starts its timers. A wait_time of zero or less becomes 1
	''' ms, because the timer must still tick to start the work.
	''' </summary>
	Private Sub init(ByVal d As clsStatusBoxData)

		Timer.Enabled = False
		FirstTime = True
		BeQuiet = (d.quiet_time > 0)
		FreezeContent = False
		MyData = d

		If Not BeQuiet Then
			TbMessage.Text = d.BrlMsg
		Else
			TbMessage.Text = ""
		End If

		Btcancel.Text = Strings.Buttons.Cancel
		If MyData.fnInterruptWork Is Nothing Then
			Btcancel.Enabled = False
			Btcancel.Visible = False
		Else
			Btcancel.Enabled = True
			Btcancel.Visible = True
		End If

		Me.Focus()
		TbMessage.Focus()
		Me.Show()
		Status = enStatus.wait_before_starting_DoWork
		If d.wait_time > 0 Then
			Timer.Interval = d.wait_time
		Else
			Timer.Interval = 1
		End If
		Timer.Enabled = True

		If BeQuiet Then
			Timer_quiet.Interval = d.quiet_time
			Timer_quiet.Enabled = True
		Else
			Timer_quiet.Enabled = False
		End If

	End Sub

	''' <summary>
	''' Ends the head request. Status is set before the callback and read again after it: if the
	''' callback queues a new request on an empty list, ShowInterruptable already inits it, Status
	''' is no longer free, and the form is not hidden. Exceptions from the callback are swallowed,
	''' so the queue still advances.
	''' </summary>
	Private Sub DoExit(ByVal result As Windows.Forms.DialogResult)

		Timer.Enabled = False
		Timer_quiet.Enabled = False
		Timer_freezeContent.Enabled = False
		SB_DataList.RemoveAt(0)

		If SB_DataList.Count > 0 Then
			Status = enStatus.preoccupied
		Else
			Status = enStatus.free
		End If

		If Not MyData.callback_fn Is Nothing Then
			Try : MyData.callback_fn(result) : Catch ex As Exception : End Try
		End If

		If Status = enStatus.free Then
			Try : Me.Hide() : Catch ex As Exception : End Try
		ElseIf Status = enStatus.preoccupied Then
			init(CType(SB_DataList(0), clsStatusBoxData))
		End If

	End Sub

	''' <summary>
	''' The timer is stopped on entry and re-enabled only where another tick is wanted, so each
	''' state decides whether and when the next tick happens.
	''' </summary>
	Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick

		Timer.Enabled = False
		Power.ResetCounter()

		Select Case Status
			Case enStatus.wait_before_starting_DoWork
				' Example: wait 500, quiet 0 and polling 500 give a tick at 500 ms that only
				' clears FirstTime, and the work starts at 1000 ms. With quiet 1000 above wait
				' 500, the work starts on the first tick at 500 ms.
				If FirstTime AndAlso MyData.quiet_time <= MyData.wait_time Then
					FirstTime = False
				Else
					If Not MyData.fnDoWork Is Nothing Then MyData.fnDoWork(MyData.DoWorkCookie)
					Status = enStatus.regular_testing_IsWorkDone
				End If
				Timer.Interval = MyData.PollingInterval : Timer.Enabled = True

			Case enStatus.regular_testing_IsWorkDone
				If Not MyData.fnIsWorkDone Is Nothing Then
					If MyData.fnIsWorkDone() Then
						DoExit(Windows.Forms.DialogResult.OK)
					Else
						' The interval stays at PollingInterval, set when the work started.
						Timer.Enabled = True
					End If
				Else
					DoExit(Windows.Forms.DialogResult.Cancel)
				End If

		End Select

	End Sub

	Private Sub Timer_quiet_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_quiet.Tick

		Timer_quiet.Enabled = False
		BeQuiet = False
		TbMessage.Text = MyData.BrlMsg
		If FormReader.Active AndAlso TbMessage.Focused Then
			Me.Focus()
			TbMessage.Focus()
		End If

	End Sub

	''' <summary>
	''' FreezeContent ends one timer interval after the last scroll key.
	''' </summary>
	Private Sub Timer_freezeContentTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_freezeContent.Tick

		Timer_freezeContent.Enabled = False
		FreezeContent = False

	End Sub

	''' <summary>
	''' Before the work starts, Cancel closes without calling fnDoWork. After it starts, the
	''' interrupt is called; if a done-check exists, the box stays open until that check reports
	''' true and then closes with OK.
	''' </summary>
	Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click

		If Not MyData.fnInterruptWork Is Nothing Then
			Select Case Status
				Case enStatus.wait_before_starting_DoWork
					DoExit(Windows.Forms.DialogResult.Cancel)
				Case enStatus.regular_testing_IsWorkDone
					MyData.fnInterruptWork()
					If MyData.fnIsWorkDone Is Nothing Then
						DoExit(Windows.Forms.DialogResult.Cancel)
					End If
			End Select
		End If

	End Sub

	Private Sub TbMessage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TbMessage.GotFocus

		TbMessage.SelectAll()

	End Sub

#Region "keyboard events"

#Region "serial keyboard events"
	''' <summary>
	''' consumed starts True, so keys not passed on below are swallowed while the box is up; with no
	''' interrupt delegate, only the scroll commands get through.
	''' </summary>
	Friend Sub ON_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)

		consumed = True
		With Keyboard.Commands

			If ie.IsCommand(.Scoll_Left) OrElse ie.IsCommand(.Scoll_Right) Then
				FreezeContent = True
				' Disabling and then enabling the timer restarts the freeze countdown on every
				' scroll.
				Timer_freezeContent.Enabled = False
				Timer_freezeContent.Enabled = True
				consumed = False

			ElseIf Not MyData.fnInterruptWork Is Nothing Then
				If ie.IsCommand(.Button_Activate) Then
					' Activate acts only on the focused Cancel button; it does nothing while the
					' message box has focus.
					If Btcancel.Focused Then BtCancel_Click(Nothing, Nothing)
				ElseIf ie.IsCommand(.Button_ActivateCancelButton) Then
					BtCancel_Click(Nothing, Nothing)
				ElseIf ie.IsCommand(.Dialog_Next) OrElse ie.IsCommand(.Dialog_Prev) Then
					' Next and Prev pass on, so focus can move between the message and Cancel.
					consumed = False
				End If
			End If
		End With

	End Sub
#End Region

#Region "ps/2 keyboard events"
	''' <summary>
	''' Only key-down make codes are acted on, and every other key event stays handled. Tab passes
	''' on only when Cancel exists, and the arrow keys always pass on.
	''' </summary>
	Friend Sub ON_GlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)

		e.Handled = True
		Dim CancelButtonEnabled As Boolean = (Not MyData.fnInterruptWork Is Nothing)

		If e.IsMakeCode Then
			Select Case e.KeyData
				Case Windows.Forms.Keys.Enter
					If Btcancel.Focused And CancelButtonEnabled Then
						BtCancel_Click(Nothing, Nothing)
					End If

				Case Windows.Forms.Keys.Escape
					If CancelButtonEnabled Then
						BtCancel_Click(Nothing, Nothing)
					End If

				Case Windows.Forms.Keys.Tab, Windows.Forms.Keys.Shift Or Windows.Forms.Keys.Tab
					If CancelButtonEnabled Then e.Handled = False

				Case Windows.Forms.Keys.Left, Windows.Forms.Keys.Right
					e.Handled = False

				Case Else
			End Select
		End If

	End Sub
#End Region

#End Region

	''' <summary>
	''' The message box goes to braille without a label, and as empty text during the quiet period.
	''' </summary>
	Private Sub FormReader_ON_BrailleOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String) Handles FormReader.ON_BrailleOut

		If C.C Is TbMessage Then
			label = ""
			If BeQuiet Then content = ""
		End If

	End Sub

End Class

End Namespace
