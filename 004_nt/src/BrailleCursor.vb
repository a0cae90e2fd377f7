''' <summary>
''' Edits the cursor of one mode (reading, editing or grade-2 input) in Braille.BrailleSettings.
''' </summary>
Friend Class BrailleCursor

    ''' <summary>
    ''' The designer creates the controls first, because MyNew hands them to FormReader for
    ''' localizing and for the default and cancel buttons.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    ''' <summary>
    ''' FormReader localizes the form from MainMenu.xml and handles its buttons and its first focus.
    ''' </summary>
    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Show sets this and BT_OK_Click reads it, so the values go back into the same mode's settings
    ''' that filled the controls.
    ''' </summary>
    Private mode As Braille.clsBrlOutDev.enCursorMode

    ''' <summary>
    ''' These fields hold the English defaults for the three window titles. LocalizeStrings in MyNew
    ''' replaces them from MainMenu.xml.
    ''' </summary>
    Friend Class BrailleCursor_Strings
        Public Title_read As String = "cursor for reading"
        Public Title_edit As String = "cursor for editing"
        Public Title_input_grade2 As String = "cursor for grade2-input"
    End Class
    Private str As New BrailleCursor_Strings

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>
    ''' Controls are refilled from the settings of the given mode on every Show.
    ''' </summary>
    Friend Overloads Sub Show(ByVal mode As Braille.clsBrlOutDev.enCursorMode)
        Me.mode = mode
        Dim dots As Integer, inverted, blinking As Boolean, interval As Integer
        ' Any mode other than edit and input_grade2 takes the Case Else branch, which uses the
        ' reading cursor's title and settings.
        Select Case mode
            Case Braille.clsBrlOutDev.enCursorMode.edit
                Text = str.Title_edit
                dots = Braille.BrailleSettings.EditCursor_Dots : inverted = Braille.BrailleSettings.EditCursor_Inverted
                blinking = Braille.BrailleSettings.EditCursor_Blinking : interval = Braille.BrailleSettings.EditCursor_Interval
            Case Braille.clsBrlOutDev.enCursorMode.input_grade2
                Text = str.Title_input_grade2
                dots = Braille.BrailleSettings.Grade2Cursor_Dots : inverted = Braille.BrailleSettings.Grade2Cursor_Inverted
                blinking = Braille.BrailleSettings.Grade2Cursor_Blinking : interval = Braille.BrailleSettings.Grade2Cursor_Interval
            Case Else
                Text = str.Title_read
                dots = Braille.BrailleSettings.ReadCursor_Dots : inverted = Braille.BrailleSettings.ReadCursor_Inverted
                blinking = Braille.BrailleSettings.ReadCursor_Blinking : interval = Braille.BrailleSettings.ReadCursor_Interval
        End Select
        ' The stored dots value is cast to a byte, written as a dot string by Braille.Tables and
        ' trimmed for the text box. BT_OK_Click reads it back with dotstring_to_dots.
        TB_Dots.Text = Braille.Tables.dots_to_dotstring(CByte(dots)).Trim
        CB_Inverted.Checked = inverted
        CB_Blinking.Checked = blinking
        TB_Interval.Text = interval.ToString
        MyBase.Show()
        ' The first focus is set after MyBase.Show, once the form is visible.
        FormReader.SetInitialFocus(TB_Dots)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' The blink interval must lie from 100 to 5000 ms; otherwise nothing is stored.
        Dim interval As Integer = Strings.read_int(TB_Interval.Text)
        ' For example, 99 or 5001 is refused, while 100 and 5000 pass. The message fills its _MIN_
        ' and _MAX_ tokens by plain string replacement.
        If interval < 100 Or interval > 5000 Then
            TB_Interval.Focus()
            StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", "100").Replace("_MAX_", "5000"), StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        ' The dots text is converted only after the interval has passed its check. A refused
        ' interval therefore leaves all of the mode's settings unchanged.
        Dim dots As Integer = Braille.Tables.dotstring_to_dots(TB_Dots.Text)
        Dim inverted As Boolean = CB_Inverted.Checked, blinking As Boolean = CB_Blinking.Checked
        ' This select has the same shape as the one in Show and uses the mode stored there, so
        ' each dialog writes only the settings it was opened for.
        Select Case mode
            Case Braille.clsBrlOutDev.enCursorMode.edit
                Braille.BrailleSettings.EditCursor_Dots = dots : Braille.BrailleSettings.EditCursor_Inverted = inverted
                Braille.BrailleSettings.EditCursor_Blinking = blinking : Braille.BrailleSettings.EditCursor_Interval = interval
            Case Braille.clsBrlOutDev.enCursorMode.input_grade2
                Braille.BrailleSettings.Grade2Cursor_Dots = dots : Braille.BrailleSettings.Grade2Cursor_Inverted = inverted
                Braille.BrailleSettings.Grade2Cursor_Blinking = blinking : Braille.BrailleSettings.Grade2Cursor_Interval = interval
            Case Else
                Braille.BrailleSettings.ReadCursor_Dots = dots : Braille.BrailleSettings.ReadCursor_Inverted = inverted
                Braille.BrailleSettings.ReadCursor_Blinking = blinking : Braille.BrailleSettings.ReadCursor_Interval = interval
        End Select
        ' All four values of the chosen mode are set before the user data is saved once.
        Braille.SaveUserData()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Cancel only hides the form, so the settings keep their old values and the next Show
        ' fills the controls again.
        Hide()
    End Sub
End Class
