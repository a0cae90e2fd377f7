''' <summary>
''' Reads a form for the braille line. Every form creates one FormReader: it keeps the form's
''' controls in tab order, shows the focused control (or the selected menu item) by the templates
''' of ControlsSettings, and routes device keys and PC keys to the active form. The data side
''' (localization, user data, hints) is in FormReader.Data.vb, the menu side in FormReader.Menu.vb.
''' </summary>
Partial Public Class FormReader

    ''' <summary>
    ''' Tells a called dialog which keyboard issued the request; DeviceKey passes BrailleKeyboard
    ''' when it opens the help for a control.
    ''' </summary>
    Public Enum enIssuingKeyboard
        unknown
        BrailleKeyboard
        PS2Keyboard
    End Enum

    ''' <summary>
    ''' The reason ShowActiveControl is called. Here only FormGotFocus changes the output, by
    ''' putting the form's title first when ShowTitle is set.
    ''' </summary>
    Public Enum enPresentationType
        FormGotFocus
        ControlGotFocus
        ContentChanged
    End Enum

    ''' <summary>
    ''' Raised first for each device key with the focused control's reader, or Nothing while the
    ''' menu is open. A handler that sets Consumed stops all further handling; ON_EndOfKeyProcessing
    ''' still follows.
    ''' </summary>
    Public Event ON_DeviceKey(ByVal c As clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean)
    ''' <summary>
    ''' Raised first for each PC key with the focused control's reader, or Nothing while the menu is
    ''' open. A handler that sets e.Handled stops the routing in PS2Key.
    ''' </summary>
    Public Event ON_Key(ByVal c As clsControl, ByVal e As Keyboard.clsPS2Keys)
    ''' <summary>
    ''' Raised by Present before the template is filled. Handlers may replace content and label
    ''' through the ByRef arguments, and the replaced values are what the braille line shows.
    ''' </summary>
    Public Event ON_BrailleOut(ByVal c As clsControl, ByRef content As String, ByRef label As String)
    ''' <summary>
    ''' Raised at the end of every device key and PC key that DeviceKey or PS2Key route, whether or
    ''' not something consumed the key.
    ''' </summary>
    Public Event ON_EndOfKeyProcessing()
    Public Event ON_MenuOpened()
    Public Event ON_MenuClosed(ByVal manually As Boolean)
    Public Event ON_MenuItemChanged(ByVal mi As MenuItem)

    ''' <summary>The form this reader presents.</summary>
    Public pF As Form
    Private ShowTitle As Boolean
    ''' <summary>
    ''' Readers in the order Register found them, which is tab order within each container. Labels
    ''' are kept here for SetLabels but never take the focus. Dialog_Next and Dialog_Prev walk this
    ''' order.
    ''' </summary>
    Private ctrls As New List(Of clsControl)
    ''' <summary>
    ''' The reader of the focused control. Control_GotFocus, Focus, SetInitialFocus and FocusWanted
    ''' set it. ActiveControl drops it once the control can no longer take the focus.
    ''' </summary>
    Private current As clsControl
    ''' <summary>The control SetInitialFocus chose; it gets the focus once the form is shown.</summary>
    Private wanted As clsControl
    ''' <summary>
    ''' Set through SetDefaultButton and SetCancelButton, independent of the form's own AcceptButton
    ''' and CancelButton. While one is Nothing, its command is not taken by this reader.
    ''' </summary>
    Private DefButton, CancelButton As Button

    ''' <summary>Visible forms in the order they became active; the last one is the active form.</summary>
    Private Shared Stack As New List(Of FormReader)
    ''' <summary>
    ''' One braille output shared by all readers, so whichever reader calls Show last owns the line.
    ''' EditKey reads its window start and ContentStart to map routing keys back to the text.
    ''' </summary>
    Private Shared Out As New clsOut
    ''' <summary>Set once PC keys arrive from the device driver, so form key events are not sent twice.</summary>
    Private Shared KeysFromDriver As Boolean = False
    ''' <summary>
    ''' True only while FormKey passes a key to Keyboard.SendKeystroke. If PS2KeyInfo is reached in
    ''' that time, the key came from the form, so it must not set KeysFromDriver.
    ''' </summary>
    Private Shared InFormKey As Boolean = False

    ''' <summary>
    ''' ShowTitle puts the form's title before the control when the form gets the focus.
    ''' </summary>
    Public Sub New(ByVal form As Form, ByVal ShowTitle As Boolean)
        pF = form
        Me.ShowTitle = ShowTitle
        ' Register must fill ctrls first, because SetLabels walks that list to find labels.
        Register(form)
        SetLabels()
        InitMenu()
        ' With KeyPreview the form sees KeyDown and KeyUp before the focused control, so FormKey
        ' can suppress keys the control must not get.
        form.KeyPreview = True
        AddHandler form.KeyDown, AddressOf pF_KeyDown
        AddHandler form.KeyUp, AddressOf pF_KeyUp
        AddHandler form.Activated, AddressOf pF_Activated
        AddHandler form.VisibleChanged, AddressOf pF_VisibleChanged
        AddHandler form.Disposed, AddressOf pF_Disposed
    End Sub

    ''' <summary>
    ''' Forgets every reader, so no form is active until one is shown or activated again. It also
    ''' starts a new shared braille output.
    ''' </summary>
    Friend Shared Sub Init()
        Stack.Clear()
        Out = New clsOut
    End Sub

#Region "controls"
    ''' <summary>Base of every control FormReader reads. Derived readers override the Friend members.</summary>
    Public Class clsControl
        ''' <summary>
        ''' The wrapped WinForms control. AddControl and Find use it as the identity of a reader.
        ''' </summary>
        Public C As Control
        ''' <summary>
        ''' Starts with only the control's name. SetLabels later fills its texts and accelerator.
        ''' When AddControl replaces a reader, the new reader takes this object over.
        ''' </summary>
        Public LocData As New clsLocData
        Friend FR As FormReader

        Public Sub New(ByVal fr As FormReader, ByVal c As Control)
            Me.FR = fr
            Me.C = c
            LocData.Name = c.Name
        End Sub

        ''' <summary>
        ''' Besides the control's own state, every ancestor up to the first Form must be visible and
        ''' enabled. A button inside a disabled panel therefore returns False even though its own
        ''' Enabled is True.
        ''' </summary>
        Friend Overridable Function CanFocus() As Boolean
            If TypeOf C Is Label OrElse Not C.Visible OrElse Not C.Enabled Then Return False
            Dim p As Control = C.Parent
            While p IsNot Nothing AndAlso Not TypeOf p Is Form
                If Not p.Visible OrElse Not p.Enabled Then Return False
                p = p.Parent
            End While
            Return True
        End Function

        ''' <summary>
        ''' CheckBox and RadioButton derive from ButtonBase, so they are tested before it. A
        ''' writable text box, and any other control, falls through to the text box template.
        ''' </summary>
        Friend Overridable Function Settings() As ControlsSettings.Presentation
            If TypeOf C Is CheckBox OrElse TypeOf C Is RadioButton Then Return ControlsSettings.CB_Settings
            If TypeOf C Is ListBox Then Return ControlsSettings.LB_Settings
            If TypeOf C Is ButtonBase Then Return ControlsSettings.BT_Settings
            If TypeOf C Is TextBoxBase AndAlso CType(C, TextBoxBase).ReadOnly Then Return ControlsSettings.TBReadonly_Settings
            Return ControlsSettings.TB_Settings
        End Function

        ''' <summary>The text shown for the content; cursor gets the caret index in it, or -1.</summary>
        Friend Overridable Function Content(ByRef cursor As Integer) As String
            cursor = -1
            If TypeOf C Is ListBox Then
                Dim lb As ListBox = CType(C, ListBox)
                ' A list without a selection shows empty content.
                If lb.SelectedIndex < 0 Then Return ""
                Return lb.GetItemText(lb.SelectedItem)
            ElseIf TypeOf C Is TextBoxBase Then
                Dim tb As TextBoxBase = CType(C, TextBoxBase)
                cursor = tb.SelectionStart
                ' A password box shows one mask character per character typed, so length and caret
                ' position stay right while the text stays hidden. For example, "abc" with mask
                ' '*' gives "***".
                If TypeOf C Is System.Windows.Forms.TextBox AndAlso CType(C, System.Windows.Forms.TextBox).PasswordChar <> Nothing Then
                    Return New String(CType(C, System.Windows.Forms.TextBox).PasswordChar, tb.TextLength)
                End If
                Return tb.Text
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Only check boxes and radio buttons have a status. The empty string of other controls
        ''' vanishes in FillTemplate's blank folding.
        ''' </summary>
        Friend Overridable Function Status() As String
            If TypeOf C Is CheckBox Then
                If CType(C, CheckBox).Checked Then Return Strings.CheckboxControl.Brl_checked
                Return Strings.CheckboxControl.Brl_unchecked
            ElseIf TypeOf C Is RadioButton Then
                If CType(C, RadioButton).Checked Then Return Strings.CheckboxControl.Brl_checked
                Return Strings.CheckboxControl.Brl_unchecked
            End If
            Return ""
        End Function

        ''' <summary>Shows the control on the braille line. Derived readers with an own view override it.</summary>
        Friend Overridable Sub Present(ByVal title As String)
            ControlsSettings.init()
            Dim cursor As Integer
            Dim content As String = Me.Content(cursor)
            Dim label As String = LocData.braille
            ' The label may be changed by the handler, so it is read back from here on. The
            ' accelerator text is taken after this call.
            FR.RaiseBrailleOut(Me, content, label)
            Dim acc As String = LocData.AccelText()
            Dim index As String = "", count As String = ""
            If TypeOf C Is ListBox Then
                index = (CType(C, ListBox).SelectedIndex + 1).ToString
                count = CType(C, ListBox).Items.Count.ToString
            End If
            ' The placeholder itself is passed as the content, so it stays in the result after
            ' FillTemplate folds blanks and trims. Its position can then be found, and the real
            ' content, spaces intact, is put in afterwards.
            Dim pre As String = FillTemplate(Settings(), label, acc, Status(), "", "", index, count, "_CONTENT_", False, Details())
            ' The text box templates hold no content; the text follows them.
            If TypeOf C Is TextBoxBase AndAlso Not pre.Contains("_CONTENT_") Then pre = (pre & " _CONTENT_").TrimStart()
            Dim cpos As Integer = pre.IndexOf("_CONTENT_")
            If cpos < 0 Then
                ' The template has no content, the cursor stays hidden.
                FR.Show(title & pre, -1)
            Else
                ' Worked example: title "Dialog " (7 characters), pre "Name _CONTENT_" (cpos 5),
                ' content "Bob" with caret 2. This gives "Dialog Name Bob" with cursor 7+5+2=14 on
                ' the 'b', and content starting at 12.
                Dim s As String = title & pre.Replace("_CONTENT_", content)
                ' contentStart is passed on so that routing keys can later be mapped from braille
                ' cells to text positions by EditKey.
                FR.Show(s, If(cursor < 0, -1, title.Length + cpos + cursor), title.Length + cpos)
            End If
        End Sub

        ''' <summary>Size, date, path and element type of the item shown, for the file list's templates; Nothing: none.</summary>
        Friend Overridable Function Details() As String()
            ' Nothing makes FillTemplate replace the detail placeholders with empty text.
            Return Nothing
        End Function

        ''' <summary>Control keys: list moves, check box toggle, button press, text input.</summary>
        Friend Overridable Sub DeviceKey(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            ' Starts as consumed. Each branch that cannot use the key sets it back to False, so
            ' the key goes on to the scroll and dialog keys in FormReader.DeviceKey.
            consumed = True
            With Keyboard.Commands
                If TypeOf C Is ListBox Then
                    Dim lb As ListBox = CType(C, ListBox)
                    Dim n As Integer = lb.Items.Count, i As Integer = lb.SelectedIndex
                    Dim cyclic As Boolean = TypeOf C Is Controls.ListBox AndAlso CType(C, Controls.ListBox).Cyclic
                    If n = 0 Then
                        ' In an empty list, previous and next are still consumed, so they do not
                        ' move to another control, but nothing changes. Other keys stay
                        ' unconsumed.
                        consumed = ie.IsCommand(.List_Prev) OrElse ie.IsCommand(.List_Next)
                    ElseIf ie.IsCommand(.List_Prev) Then
                        ' At the first item, only a cyclic list of the program's own ListBox wraps
                        ' to the last; other lists stay put. With no selection (i=-1), previous
                        ' selects the last item only in a cyclic list, and next selects item 0.
                        If i > 0 Then lb.SelectedIndex = i - 1 Else If cyclic Then lb.SelectedIndex = n - 1
                    ElseIf ie.IsCommand(.List_Next) Then
                        If i < n - 1 Then lb.SelectedIndex = i + 1 Else If cyclic Then lb.SelectedIndex = 0
                    ElseIf ie.IsCommand(.List_First) Then
                        lb.SelectedIndex = 0
                    ElseIf ie.IsCommand(.List_Last) Then
                        lb.SelectedIndex = n - 1
                    Else
                        consumed = False
                    End If
                ElseIf TypeOf C Is CheckBox AndAlso ie.IsCommand(.CheckBox_Toggle) Then
                    ' Checked is also true for the indeterminate state, so a toggle from there
                    ' goes to unchecked.
                    CType(C, CheckBox).CheckState = If(CType(C, CheckBox).Checked, CheckState.Unchecked, CheckState.Checked)
                ElseIf TypeOf C Is RadioButton AndAlso ie.IsCommand(.CheckBox_Toggle) Then
                    ' Like a click, the toggle command only selects a radio button; it never
                    ' clears one.
                    CType(C, RadioButton).Checked = True
                ElseIf TypeOf C Is Button AndAlso ie.IsCommand(.Button_Activate) Then
                    CType(C, Button).PerformClick()
                    ' Returns before the presentation at the end. What the click changes is shown
                    ' by the focus and change handlers.
                    Return
                ElseIf TypeOf C Is TextBoxBase Then
                    consumed = EditKey(CType(C, TextBoxBase), ie)
                Else
                    consumed = False
                End If
            End With
            If consumed Then FR.ShowActiveControl(enPresentationType.ContentChanged, True, False, False)
        End Sub

        ''' <summary>
        ''' Returns whether the key was used. Caret moves and routing keys work in read-only boxes
        ''' too, because the ReadOnly test comes after them; editing keys do not.
        ''' </summary>
        Private Function EditKey(ByVal tb As TextBoxBase, ByVal ie As Keyboard.clsDeviceKeys) As Boolean
            Dim p As Integer = tb.SelectionStart
            With Keyboard.Commands
                If ie.IsCommand(.Char_Prev) Then
                    ' The caret moves as a zero-length selection, so any selected text is
                    ' deselected.
                    If p > 0 Then tb.Select(p - 1, 0)
                ElseIf ie.IsCommand(.Char_Next) Then
                    If p < tb.TextLength Then tb.Select(p + 1, 0)
                ElseIf ie.IsCommand(.TextBox_BeginningOfText) Then
                    tb.Select(0, 0)
                ElseIf ie.IsCommand(.TextBox_EndOfText) Then
                    tb.Select(tb.TextLength, 0)
                ElseIf ie.device_keys And NT_keys.CR_all Then
                    ' A routing key puts the caret on the character under it.
                    Dim pos As Integer = Out.StartPos(0) + ie.cr_pos(0) - Out.ContentStart
                    If pos < 0 OrElse pos > tb.TextLength Then Return False
                    tb.Select(pos, 0)
                ElseIf tb.ReadOnly Then
                    Return False
                ElseIf ie.IsCommand(.BackSpace) OrElse (Keyboard.settings.B7_IsBackspace AndAlso ie.IsCommand(.BackSpace_B7)) Then
                    ' With no selection, the character before the caret is selected and then
                    ' deleted. A selection is deleted as it is. At position 0 with no selection,
                    ' nothing changes.
                    If tb.SelectionLength = 0 AndAlso p > 0 Then tb.Select(p - 1, 1)
                    tb.SelectedText = ""
                ElseIf ie.IsCommand(.Del_CharCurrent) OrElse ie.IsCommand(.Del_MarkedBlock) Then
                    ' Deletes the selection, or the character after the caret when none is
                    ' selected. At the end of the text, nothing changes.
                    If tb.SelectionLength = 0 AndAlso p < tb.TextLength Then tb.Select(p, 1)
                    tb.SelectedText = ""
                ElseIf ie.finger_keys_only() Then
                    If TypeOf tb Is Controls.TextBox Then
                        tb.SelectedText = CType(tb, Controls.TextBox).checkBrailleOptions(ie.brl_char)
                    Else
                        tb.SelectedText = ie.brl_char
                    End If
                ElseIf ie.DeviceKeyString = "B0" Then
                    ' The right thumb key alone is the space; the left one stays the default button.
                    tb.SelectedText = " "
                Else
                    Return False
                End If
            End With
            Return True
        End Function

        ''' <summary>PC keys the control handles itself; editing keys go on to the control.</summary>
        Friend Overridable Sub PS2Key(ByVal e As Keyboard.clsPS2Keys)
            ' Text boxes get every key no handler took, make and break codes alike. Other controls
            ' get only list moves and the button Space, and only on the make code.
            If TypeOf C Is TextBoxBase Then
                If Not e.Handled Then e.ForwardToWinControl = True
                Return
            End If
            If Not e.IsMakeCode Then Return
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End
                    If TypeOf C Is ListBox Then e.ForwardToWinControl = True : e.Handled = True
                Case Keys.Space
                    If TypeOf C Is ButtonBase Then e.ForwardToWinControl = True : e.Handled = True
            End Select
            ' The view is redrawn through BeginInvoke, so the control has handled the forwarded
            ' key and the new selection or state is what gets shown.
            If e.Handled Then FR.pF.BeginInvoke(New MethodInvoker(AddressOf FR.PresentLater))
        End Sub

        ''' <summary>
        ''' Hook for readers whose view depends on the computer braille master switch. The base
        ''' reader does nothing.
        ''' </summary>
        Public Overridable Sub MasterSwitchComputerBrailleChanged()
        End Sub
    End Class

    ''' <summary>Reader of the program's own text box.</summary>
    Public Class clsTextBoxControl
        Inherits clsControl
        ''' <summary>While set, assigning the same text keeps the box's braille code.</summary>
        Public brailleCultureResetBlocked As Boolean = False

        ''' <summary>
        ''' Links the box back to its reader, so the box can reach its braille presentation.
        ''' </summary>
        Public Sub New(ByVal fr As FormReader, ByVal c As Controls.TextBox)
            MyBase.New(fr, c)
            c.formReaderTextBox = Me
        End Sub

        ''' <summary>Review_BrlCode opens the braille code popup where the box allows code changes.</summary>
        Friend Overrides Sub DeviceKey(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            Dim tb As Controls.TextBox = CType(C, Controls.TextBox)
            If tb.AllowBrailleCodeChanges AndAlso ie.IsCommand(Keyboard.Commands.Review_BrlCode) Then
                consumed = True
                BrailleCodePopUp.ShowPopUp(tb)
            Else
                MyBase.DeviceKey(ie, consumed)
            End If
        End Sub

        Friend Overrides Function Content(ByRef cursor As Integer) As String
            Dim s As String = MyBase.Content(cursor)
            ' A password box keeps the mask from the base class. Other text is converted by the
            ' box for display, and any exception falls back to the plain text.
            If CType(C, System.Windows.Forms.TextBox).PasswordChar <> Nothing Then Return s
            Try
                Return CType(C, Controls.TextBox).TextForBrlDisplay(s)
            Catch ex As Exception
                Return s
            End Try
        End Function

        Public Function CanScrollRight(ByVal BrlDev As Braille.clsBrlOutDev) As Boolean
            ' Without a device, the internal one is used. The result is true while the window's
            ' end lies before the text's end: for example, start 40 with 40 cells and 100
            ' characters gives 80 < 100, so True.
            If BrlDev Is Nothing Then BrlDev = Braille.BrlDev_intern
            Return Out.StartPos(BrlDev.BrlDevNum) + BrlDev.CellCnt < Out.simple_text.Length
        End Function

        Public Overrides Sub MasterSwitchComputerBrailleChanged()
            ' The box updates its own view first, then the braille line is drawn again.
            CType(C, Controls.TextBox).MasterSwitchComputerBrailleChanged()
            FR.ShowActiveControl(enPresentationType.ContentChanged, True, False, False)
        End Sub
    End Class

    ''' <summary>
    ''' Sorts each container's children by TabIndex. A container that is not read itself is
    ''' descended into, so its children take its place in the order: a panel with TabIndex 2 puts
    ''' its controls after those of index 1 and before those of index 3. Controls of other types
    ''' without children are left out.
    ''' </summary>
    Private Sub Register(ByVal parent As Control)
        Dim kids As New List(Of Control)
        For Each c As Control In parent.Controls
            kids.Add(c)
        Next
        kids.Sort(Function(a, b) a.TabIndex.CompareTo(b.TabIndex))
        For Each c As Control In kids
            ' The program's own text box is tested first so that it gets the reader with braille
            ' code support.
            If TypeOf c Is Controls.TextBox Then
                AddControl(New clsTextBoxControl(Me, CType(c, Controls.TextBox)))
            ElseIf TypeOf c Is TextBoxBase OrElse TypeOf c Is ListBox OrElse TypeOf c Is ButtonBase OrElse TypeOf c Is Label Then
                AddControl(New clsControl(Me, c))
            ElseIf c.HasChildren Then
                Register(c)
            End If
        Next
    End Sub

    ''' <summary>Adds a reader, or replaces the one of the same control (readers of the editor and the file list use this).</summary>
    Friend Sub AddControl(ByVal cc As clsControl)
        For i As Integer = 0 To ctrls.Count - 1
            If ctrls(i).C Is cc.C Then
                If current Is ctrls(i) Then current = cc
                cc.LocData = ctrls(i).LocData
                ctrls(i) = cc
                Return
            End If
        Next
        ctrls.Add(cc)
        AddHandler cc.C.GotFocus, AddressOf Control_GotFocus
        If TypeOf cc.C Is TextBoxBase Then AddHandler cc.C.TextChanged, AddressOf Control_Changed
        If TypeOf cc.C Is ListBox Then AddHandler CType(cc.C, ListBox).SelectedIndexChanged, AddressOf Control_Changed
        If TypeOf cc.C Is CheckBox Then AddHandler CType(cc.C, CheckBox).CheckedChanged, AddressOf Control_Changed
    End Sub

    ''' <summary>
    ''' Buttons and check boxes are labelled by their text; other controls by their label, named
    ''' L_ and the rest of the control's name (L_Input for TB_Input), else the label just before
    ''' them in tab order.
    ''' </summary>
    Private Sub SetLabels()
        Dim lastLabel As String = ""
        For Each cc As clsControl In ctrls
            If TypeOf cc.C Is Label Then
                lastLabel = cc.C.Text
            ElseIf TypeOf cc.C Is ButtonBase Then
                SetLabel(cc.LocData, cc.C.Text)
            Else
                Dim l As clsControl = Nothing
                Dim n As String = cc.C.Name
                ' The name is split at its first underscore, so "TB_First_Name" looks for the
                ' label "L_First_Name". Only registered labels are found.
                If n.Contains("_") Then l = ctrls.Find(Function(x) TypeOf x.C Is Label AndAlso x.C.Name = "L_" & n.Substring(n.IndexOf("_") + 1))
                SetLabel(cc.LocData, If(l Is Nothing, lastLabel, l.C.Text))
                ' A preceding label serves only the next control that is not a button. Buttons in
                ' between neither use it nor clear it.
                lastLabel = ""
            End If
        Next
    End Sub

    Private Shared Sub SetLabel(ByVal ld As clsLocData, ByVal text As String)
        Dim i As Integer = text.IndexOf("&")
        ' The accelerator is the character after the first '&': "&Save" gives 'S' and the text
        ' "Save". A '&' at the end gives no accelerator.
        If i >= 0 AndAlso i < text.Length - 1 Then ld.AccChar = text(i + 1) Else ld.AccChar = Nothing
        ld.braille = text.Replace("&", "").Trim()
        ' Speech and braille start with the same text.
        ld.speech = ld.braille
    End Sub

    ''' <summary>
    ''' Linear search over the readers. It returns Nothing for a control that was never registered.
    ''' </summary>
    Private Function Find(ByVal c As Control) As clsControl
        For Each cc As clsControl In ctrls
            If cc.C Is c Then Return cc
        Next
        Return Nothing
    End Function

    Public Function LocalisationData(ByVal c As Control) As clsLocData
        Dim cc As clsControl = Find(c)
        If cc Is Nothing Then Return Nothing
        Return cc.LocData
    End Function

    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim cc As clsControl = Find(CType(sender, Control))
        ' Ignores unregistered controls and the control already current. While a wanted control is
        ' pending, every other control is ignored too, so the focus WinForms gives the first
        ' control on showing does not replace the chosen one.
        If cc Is Nothing OrElse cc Is current OrElse (wanted IsNot Nothing AndAlso cc IsNot wanted) Then Return
        current = cc
        ' current is updated even on a background form or with the menu open. Only the active form
        ' with a closed menu presents it.
        If Active AndAlso Not MenuOpened Then ShowActiveControl(enPresentationType.ControlGotFocus, True, True, False)
    End Sub

    Private Sub Control_Changed(ByVal sender As Object, ByVal e As EventArgs)
        ' Only a change in the focused control, on the active form with a closed menu, redraws the
        ' line.
        If Active AndAlso Not MenuOpened AndAlso current IsNot Nothing AndAlso current.C Is sender Then ShowActiveControl(enPresentationType.ContentChanged, True, False, False)
    End Sub

    ''' <summary>The reader of the focused control, or Nothing.</summary>
    Public ReadOnly Property ActiveControl() As clsControl
        Get
            ' The getter has side effects. It drops a current control that cannot take the focus,
            ' then tries WinForms' focused control, then the first focusable reader in order. It
            ' returns Nothing when no control can take the focus.
            If current IsNot Nothing AndAlso Not current.CanFocus() Then current = Nothing
            If current Is Nothing Then
                Dim fc As clsControl = Find(pF.ActiveControl)
                If fc IsNot Nothing AndAlso fc.CanFocus() Then current = fc Else current = NextControl(Nothing, True)
            End If
            Return current
        End Get
    End Property

    ''' <summary>
    ''' Walks ctrls cyclically. A from that is not in the list, including Nothing, starts before the
    ''' first going forward or after the last going back.
    ''' </summary>
    Private Function NextControl(ByVal from As clsControl, ByVal forward As Boolean) As clsControl
        Dim n As Integer = ctrls.Count
        If n = 0 Then Return Nothing
        Dim i As Integer = ctrls.IndexOf(from)
        If i < 0 Then i = If(forward, -1, n)
        For k As Integer = 1 To n
            ' Adding n keeps the index non-negative going back: from 0 with n=4 gives (0-1+4) mod
            ' 4 = 3. Forward from 3 gives 0. The n steps end on from itself, so it is returned
            ' when it is the only focusable reader.
            i = (i + If(forward, 1, -1) + n) Mod n
            If ctrls(i).CanFocus() Then Return ctrls(i)
        Next
        Return Nothing
    End Function

    Private Sub Focus(ByVal cc As clsControl)
        If cc Is Nothing Then Return
        ' Set before Focus so Control_GotFocus sees cc as current and returns without presenting.
        ' Set again afterwards so cc stays current whatever the focus events did. The presentation
        ' below then runs once.
        current = cc
        cc.C.Focus()
        current = cc
        ShowActiveControl(enPresentationType.ControlGotFocus, True, True, False)
    End Sub

    ''' <summary>
    ''' A hidden control cannot take the focus, so for a hidden form the choice is kept in wanted.
    ''' pF_VisibleChanged later schedules FocusWanted.
    ''' </summary>
    Public Sub SetInitialFocus(ByVal c As Control)
        Dim cc As clsControl = Find(c)
        If cc Is Nothing Then Return
        current = cc
        If pF.Visible Then
            c.Focus()
            current = cc
            If Active Then ShowActiveControl(enPresentationType.ControlGotFocus, True, True, False)
        Else
            wanted = cc
        End If
    End Sub

    Public Sub SetDefaultButton(ByVal b As Button)
        DefButton = b
    End Sub

    Public Sub SetCancelButton(ByVal b As Button)
        CancelButton = b
    End Sub
#End Region

#Region "active form"
    Public Shared ReadOnly Property ActiveForm() As FormReader
        Get
            ' Walks from the top and skips entries that are hidden or disposed. Returns Nothing
            ' when none is left.
            For i As Integer = Stack.Count - 1 To 0 Step -1
                If Stack(i).pF.Visible AndAlso Not Stack(i).pF.IsDisposed Then Return Stack(i)
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Active() As Boolean
        Get
            Return ActiveForm Is Me
        End Get
    End Property

    ''' <summary>A form shown already is only brought to the front by its app; its reader becomes the active one here.</summary>
    Friend Shared Sub MakeActive(ByVal form As Form)
        ' Forms without a reader are ignored.
        Dim r As FormReader = Stack.Find(Function(f) f.pF Is form)
        If r IsNot Nothing Then r.MakeActive()
    End Sub

    Friend Sub MakeActive()
        ' A form already on top is left alone, so repeated Activated events do not redraw the
        ' line.
        If Stack.Count > 0 AndAlso Stack(Stack.Count - 1) Is Me Then Return
        Stack.Remove(Me)
        Stack.Add(Me)
        ShowActiveControl(enPresentationType.FormGotFocus, True, True, False)
        ' BeginInvoke needs a window handle, so without one the Activated event is not raised.
        If pF.IsHandleCreated Then pF.BeginInvoke(New MethodInvoker(AddressOf RaiseActivated))
    End Sub

    ''' <summary>
    ''' Without a window manager (as under Xvfb) WinForms activates no form; the form FormReader
    ''' made active then gets its Activated event from here.
    ''' </summary>
    Private Sub RaiseActivated()
        ' Checked again when the call runs, because another form may have become active in the
        ' meantime. The raised Activated comes back to pF_Activated, and MakeActive returns at
        ' once since this form is already on top.
        If Active AndAlso Form.ActiveForm IsNot pF Then
            GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(pF, New Object() {EventArgs.Empty})
        End If
    End Sub

    Private Sub pF_Activated(ByVal sender As Object, ByVal e As EventArgs)
        MakeActive()
    End Sub

    Private Sub pF_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        If pF.Visible Then
            MakeActive()
            ' Posted, so it runs after WinForms has given the focus to the first control on
            ' showing.
            If wanted IsNot Nothing Then pF.BeginInvoke(New MethodInvoker(AddressOf FocusWanted))
        Else
            ' Only when the hidden form was on top does the next form present itself and get
            ' Activated. Hiding a form in the background leaves the braille line alone.
            Dim was As Boolean = Stack.Count > 0 AndAlso Stack(Stack.Count - 1) Is Me
            Stack.Remove(Me)
            Dim f As FormReader = ActiveForm
            If was AndAlso f IsNot Nothing Then
                f.ShowActiveControl(enPresentationType.FormGotFocus, True, True, False)
                If f.pF.IsHandleCreated Then f.pF.BeginInvoke(New MethodInvoker(AddressOf f.RaiseActivated))
            End If
        End If
    End Sub

    ''' <summary>Once shown, WinForms has focused its first control; the wanted one gets the focus now.</summary>
    Private Sub FocusWanted()
        Dim cc As clsControl = wanted
        ' Cleared first so Control_GotFocus no longer rejects other controls, and the choice is
        ' applied only once.
        wanted = Nothing
        If cc Is Nothing OrElse Not cc.CanFocus() Then Return
        cc.C.Focus()
        current = cc
        ' FormGotFocus puts the title first. Control_GotFocus does not present here, since current
        ' usually is cc already from SetInitialFocus.
        If Active Then ShowActiveControl(enPresentationType.FormGotFocus, True, True, False)
    End Sub

    Private Sub pF_Disposed(ByVal sender As Object, ByVal e As EventArgs)
        ' A disposed form just leaves the stack; nothing is presented.
        Stack.Remove(Me)
    End Sub

    ''' <summary>
    ''' Called while no form of the program is active: brings the last visible form back, or the
    ''' main menu.
    ''' </summary>
    Public Shared Sub CheckForegroundWindow()
        ' Any visible form would already be ActiveForm, so the form found below is hidden. Show
        ' makes it visible, which goes through pF_VisibleChanged to MakeActive.
        If ActiveForm IsNot Nothing Then Return
        For i As Integer = Stack.Count - 1 To 0 Step -1
            If Not Stack(i).pF.IsDisposed Then Stack(i).pF.Show() : Return
        Next
        If Globals.ProntoMenu IsNot Nothing Then Globals.ProntoMenu.ShowMe()
    End Sub
#End Region

#Region "presentation"
    ''' <summary>The braille view of forms: text with an edit cursor where the control has one.</summary>
    Private Class clsOut
        Inherits Braille.clsBrlOutIfc
        ''' <summary>
        ''' Position on the line where the control's content begins; Show sets it.
        ''' </summary>
        Friend ContentStart As Integer
        Public Overrides Function GetDots(ByVal BrlDev As Braille.clsBrlOutDev, ByRef NewCursorPos As Integer, ByRef NewCursorMode As Braille.clsBrlOutDev.enCursorMode, ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()
            Dim d As Byte() = MyBase.GetDots(BrlDev, NewCursorPos, NewCursorMode, MarkerStart, MarkerLength)
            If cursor_visible Then
                ' Turns the cursor from a text index into a cell of the current window: brl_cursor
                ' 50 with a window starting at 40 gives cell 10.
                NewCursorPos = brl_cursor - StartPos(BrlDev.BrlDevNum)
                NewCursorMode = Braille.clsBrlOutDev.enCursorMode.edit
            End If
            Return d
        End Function
    End Class

    ''' <summary>Puts text on the braille line; cursor is the index of the edit cursor, or -1.</summary>
    Friend Sub Show(ByVal text As String, ByVal cursor As Integer, Optional ByVal contentStart As Integer = 0)
        Out.simple_text = text
        Out.cursor_visible = cursor >= 0
        Out.markers_visible = False
        Out.ContentStart = contentStart
        If cursor >= 0 Then
            Out.brl_cursor = cursor
            Out.LastCmd = Braille.clsBrlOutIfc.enLastCmd.NavigateChar
        Else
            Out.ResetCursor()
        End If
        ' While an unobtrusive message is shown, the text is stored but not sent to the display.
        If UnobtrusiveMessage.IsActive() Then Return
        Out.updateBrl()
    End Sub

    ''' <summary>
    ''' VB lets only the declaring class raise an event, so the nested control readers raise
    ''' ON_BrailleOut through this method.
    ''' </summary>
    Friend Sub RaiseBrailleOut(ByVal c As clsControl, ByRef content As String, ByRef label As String)
        RaiseEvent ON_BrailleOut(c, content, label)
    End Sub

    ''' <summary>
    ''' Target of BeginInvoke calls, so the view is drawn after the key in the queue has been
    ''' processed.
    ''' </summary>
    Private Sub PresentLater()
        ShowActiveControl(enPresentationType.ContentChanged, True, False, False)
    End Sub

    ''' <summary>
    ''' Fills a ControlsSettings template: the placeholders _LABEL_ etc. are replaced (details: _SIZE_,
    ''' _DATE_, _PATH_, _ELEMENTTYPE_), and content is put where _CONTENT_ stands. Items that stay empty leave no double blanks.
    ''' </summary>
    Friend Shared Function FillTemplate(ByVal p As ControlsSettings.Presentation, ByVal label As String, ByVal acc As String, ByVal status As String, ByVal shortcut As String, ByVal menuname As String, ByVal index As String, ByVal count As String, ByVal content As String, Optional ByVal brief As Boolean = False, Optional ByVal details As String() = Nothing) As String
        If details Is Nothing Then details = New String() {"", "", "", ""}
        ControlsSettings.init()
        Dim t As String
        ' The short template is used only when brief is asked and a short form exists.
        If brief AndAlso p.current.Braille_Short <> "" Then t = p.current.Braille_Short_Template Else t = p.current.Braille_Template
        t = t.Replace("_LABEL_", label).Replace("_ACCELERATOR_", acc).Replace("_STATUS_", status).Replace("_SHORTCUT_", shortcut)
        ' The code indicator is always removed here.
        t = t.Replace("_MENUNAME_", menuname).Replace("_ELEMENTINDEX_", index).Replace("_ELEMENTCOUNT_", count).Replace("_CODEINDICATOR_", "")
        t = t.Replace("_SIZE_", details(0)).Replace("_DATE_", details(1)).Replace("_PATH_", details(2)).Replace("_ELEMENTTYPE_", details(3))
        t = t.Replace("_CONTENT_", content)
        ' One Replace pass turns three blanks into two, so it repeats until none are doubled. For
        ' example, "_LABEL_ _STATUS_ _CONTENT_" with an empty status gives "Name  x", which
        ' becomes "Name x".
        While t.Contains("  ")
            t = t.Replace("  ", " ")
        End While
        Return t.Trim()
    End Function

    ''' <summary>
    ''' Shows the selected menu item while the menu is open, otherwise the focused control. For a
    ''' form that gets the focus the title goes first when the reader was made with ShowTitle.
    ''' </summary>
    Public Sub ShowActiveControl(ByVal type As enPresentationType, ByVal ShowBraille As Boolean, ByVal Speak As Boolean, ByVal Brief As Boolean)
        ' With the menu open the selected item is shown instead of any control.
        If Not ShowBraille Then Return
        If MenuOpened Then
            PresentMenuItem()
            Return
        End If
        Dim cc As clsControl = ActiveControl
        Dim title As String = ""
        ' The title keeps a trailing blank before the control's text. Without a control, that
        ' blank is trimmed away.
        If type = enPresentationType.FormGotFocus AndAlso ShowTitle AndAlso pF.Text <> "" Then title = pF.Text & " "
        If cc Is Nothing Then
            Show(title.Trim(), -1)
        Else
            cc.Present(title)
        End If
    End Sub

    ''' <summary>Shows the focused control or menu item again.</summary>
    Public Sub GotInfo()
        ' Only the active form redraws, so a background form cannot overwrite the line.
        If Active Then ShowActiveControl(enPresentationType.ControlGotFocus, True, True, False)
    End Sub

    ''' <summary>Shows the active form again, e.g. after wake-up or the end of braille-display mode.</summary>
    Public Shared Sub GotInfo_Shared(ByVal ShowBraille As Boolean, ByVal Speak As Boolean, ByVal Brief As Boolean)
        Dim f As FormReader = ActiveForm
        If f IsNot Nothing Then f.ShowActiveControl(enPresentationType.FormGotFocus, ShowBraille, Speak, Brief)
    End Sub
#End Region

#Region "keys"
    ''' <summary>Device keys that reach no global handler go to the active form.</summary>
    Public Shared Sub ProntoKeyInfo(ByVal ie As Keyboard.clsDeviceKeys)
        ' With no active form the key is dropped.
        Dim f As FormReader = ActiveForm
        If f IsNot Nothing Then f.DeviceKey(ie)
    End Sub

    Public Shared Sub PS2KeyInfo(ByVal e As Keyboard.clsPS2Keys)
        ' The first key that arrives outside FormKey sets KeysFromDriver for good. From then on
        ' FormKey ignores the form's key events.
        If Not InFormKey Then KeysFromDriver = True
        Dim f As FormReader = ActiveForm
        If f IsNot Nothing Then f.PS2Key(e)
    End Sub

    ''' <summary>
    ''' Order: the form's handler, the menu while open, the control, the scroll keys, then the
    ''' dialog keys (next/previous control, default and cancel button, help, menu).
    ''' </summary>
    Private Sub DeviceKey(ByVal ie As Keyboard.clsDeviceKeys)
        Dim consumed As Boolean = False
        Dim cc As clsControl = Nothing
        ' While the menu is open, handlers get Nothing as the control, and the key goes to the
        ' menu only.
        If Not MenuOpened Then cc = ActiveControl
        RaiseEvent ON_DeviceKey(cc, ie, consumed)
        If Not consumed Then
            With Keyboard.Commands
                If MenuOpened Then
                    MenuKey(ie, Nothing)
                Else
                    If cc IsNot Nothing Then cc.DeviceKey(ie, consumed)
                    ' An empty branch: a key the control consumed skips all later tests.
                    If consumed Then
                    ElseIf ie.IsCommand(.Scoll_Left) Then
                        ' At the edge of the text the window cannot move, and an error beep is
                        ' given instead.
                        If Out.JumpWindowLeft(Braille.BrlDev_intern) Then Out.updateBrl() Else Audio.beep(Audio.enBeep.err, False)
                    ElseIf ie.IsCommand(.Scoll_Right) Then
                        If Out.JumpWindowRight(Braille.BrlDev_intern, Not Out.cursor_visible) Then Out.updateBrl() Else Audio.beep(Audio.enBeep.err, False)
                    ElseIf ie.IsCommand(.Dialog_Next) Then
                        Focus(NextControl(ActiveControl, True))
                    ElseIf ie.IsCommand(.Dialog_Prev) Then
                        Focus(NextControl(ActiveControl, False))
                    ElseIf ie.IsCommand(.Button_ActivateDefaultButton) AndAlso DefButton IsNot Nothing AndAlso DefButton.Enabled Then
                        DefButton.PerformClick()
                    ElseIf ie.IsCommand(.Button_ActivateCancelButton) AndAlso CancelButton IsNot Nothing AndAlso CancelButton.Enabled Then
                        CancelButton.PerformClick()
                    ElseIf ie.IsCommand(.Help) AndAlso cc IsNot Nothing Then
                        StandardDialogs.MsgBox.ShowHelp(cc.LocData, Nothing, enIssuingKeyboard.BrailleKeyboard)
                    ElseIf ie.IsCommand(.Menu_Open) AndAlso pF.Menu IsNot Nothing Then
                        OpenMenu()
                    Else
                        ' Keys left over are tried as menu shortcuts.
                        MenuShortcut(ie)
                    End If
                End If
            End With
        End If
        RaiseEvent ON_EndOfKeyProcessing()
    End Sub

    Private Sub PS2Key(ByVal e As Keyboard.clsPS2Keys)
        Dim cc As clsControl = Nothing
        If Not MenuOpened Then cc = ActiveControl
        RaiseEvent ON_Key(cc, e)
        If Not e.Handled Then
            With Keyboard.Commands
                If MenuOpened Then
                    ' With the menu open every PC key is taken; only make codes drive the menu.
                    e.Handled = True
                    If e.IsMakeCode Then MenuKey(Nothing, e)
                ElseIf e.KeyCode = Keys.Tab OrElse ((e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not (cc IsNot Nothing AndAlso (TypeOf cc.C Is ListBox OrElse (TypeOf cc.C Is TextBoxBase AndAlso CType(cc.C, TextBoxBase).Multiline)))) Then
                    e.Handled = True
                    If e.IsMakeCode Then Focus(NextControl(cc, Not e.IsCommand(.Dialog_Prev)))
                ElseIf e.IsCommand(.Button_ActivateDefaultButton) AndAlso Not (cc IsNot Nothing AndAlso TypeOf cc.C Is Button) AndAlso DefButton IsNot Nothing Then
                    e.Handled = True
                    If e.IsMakeCode AndAlso DefButton.Enabled Then DefButton.PerformClick()
                ElseIf e.IsCommand(.Button_ActivateCancelButton) AndAlso CancelButton IsNot Nothing Then
                    e.Handled = True
                    If e.IsMakeCode AndAlso CancelButton.Enabled Then CancelButton.PerformClick()
                ElseIf e.IsCommand(.Button_Activate) AndAlso cc IsNot Nothing AndAlso TypeOf cc.C Is Button Then
                    e.Handled = True
                    If e.IsMakeCode Then CType(cc.C, Button).PerformClick()
                ElseIf e.IsCommand(.CheckBox_Toggle) AndAlso cc IsNot Nothing AndAlso TypeOf cc.C Is CheckBox Then
                    e.Handled = True
                    If e.IsMakeCode Then CType(cc.C, CheckBox).CheckState = If(CType(cc.C, CheckBox).Checked, CheckState.Unchecked, CheckState.Checked)
                ElseIf cc IsNot Nothing Then
                    ' Everything else is left to the control's reader, which may forward it to the
                    ' WinForms control.
                    cc.PS2Key(e)
                End If
            End With
        End If
        RaiseEvent ON_EndOfKeyProcessing()
    End Sub

    ''' <summary>
    ''' Passes a PC key only to the ON_Key handlers with the focused control, without the rest of
    ''' the routing.
    ''' </summary>
    Friend Sub RaiseEvent_ON_PS2Key(ByVal sender As Object, ByVal e As Keyboard.clsPS2Keys)
        RaiseEvent ON_Key(ActiveControl, e)
    End Sub

    ''' <summary>
    ''' Without the device driver, PC keys come from the form's key events and take the same way
    ''' as the driver's keys; the control gets them only when a handler forwards them.
    ''' </summary>
    Private Sub pF_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        FormKey(True, e)
    End Sub

    Private Sub pF_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        FormKey(False, e)
    End Sub

    Private Sub FormKey(ByVal make As Boolean, ByVal e As KeyEventArgs)
        ' Once the device driver delivers PC keys, the form's events are ignored, so each key is
        ' routed once.
        If KeysFromDriver Then Return
        Dim ch As Char = Nothing
        Dim k As Keys = e.KeyCode
        ' Letters are lowercase, and uppercase only with Shift alone: Shift+C gives 'C',
        ' Ctrl+Shift+C gives 'c'. Digits count only without Shift. Other keys get no character.
        If k >= Keys.A AndAlso k <= Keys.Z Then
            ' Keys.A to Keys.Z are consecutive codes, so the offset from Keys.A gives the letter.
            ch = ChrW(AscW("a"c) + k - Keys.A)
            If e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then ch = Char.ToUpper(ch)
        ElseIf k >= Keys.D0 AndAlso k <= Keys.D9 AndAlso Not e.Shift Then
            ch = ChrW(AscW("0"c) + k - Keys.D0)
        ElseIf k = Keys.Space Then
            ch = " "c
        End If
        ' The Windows key flags are set only on make codes.
        Dim ps As New Keyboard.clsPS2Keys(make, e.KeyData, ch, make AndAlso k = Keys.LWin, make AndAlso k = Keys.RWin, False)
        InFormKey = True
        Try
            Keyboard.SendKeystroke(ps)
        Finally
            ' Reset in Finally so an exception in the handlers cannot leave later driver keys
            ' taken for form keys.
            InFormKey = False
        End Try
        ' Unless a handler forwarded the key, it is suppressed and the control never sees it. A
        ' forwarded make code redraws after the control has handled it.
        If Not ps.ForwardToWinControl Then
            e.Handled = True
            e.SuppressKeyPress = True
        ElseIf make Then
            pF.BeginInvoke(New MethodInvoker(AddressOf PresentLater))
        End If
    End Sub
#End Region

End Class
