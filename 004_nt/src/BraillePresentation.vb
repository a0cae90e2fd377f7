''' <summary>
''' A dialog for editing braille display settings: left and right margins, cursor tracking (jumping)
''' mode, whole-word messages and, on calibrated hardware, dot strength. The constructor calls MyNew
''' after designer setup, which fills the dot strength list, builds the localized strings and binds
''' the FormReader to the OK and Cancel buttons. Show copies the current Braille.BrailleSettings
''' values into the controls each time the form appears. BT_OK_Click validates the margins, writes
''' the values back, saves user data and hides the form, while Cancel only hides it.
''' </summary>
Friend Class BraillePresentation
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.MyNew()
    End Sub

#Region " Form code "
    Private WithEvents FormReader As FormReader

    Friend Class BraillePresentation_Strings
        Public TrackingModeJump As String = "Jump"
        Public TrackingModeDrag As String = "Drag"
        Public MsgLeftMarginOutOfRange As String = "Left margin must be in the range 0 to 100. Currently set to _VALUE_."
        Public MsgRightMarginOutOfRange As String = "Right margin must be in the range 0 to 100. Currently set to _VALUE_."
    End Class
    ''' <summary>
    ''' Shared, so each new form instance replaces it; Show and BT_OK_Click must read the same
    ''' object for the tracking-mode text comparison to match.
    ''' </summary>
    Friend Shared strings As BraillePresentation_Strings


    Private Sub MyNew()
        ' The order of these items matters: indexes 0, 1 and 2 are what Show and BT_OK_Click map
        ' to and from DotPressurePercent.
        LB_DotStrength.Items.Add("low")
        LB_DotStrength.Items.Add("medium")
        LB_DotStrength.Items.Add("high")


        strings = New BraillePresentation_Strings
        Me.FormReader = New FormReader(Me, True)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            ' Localization may overwrite the default English fields; the margin messages only show
            ' the value if the translated text keeps the _VALUE_ placeholder.
            .LocalizeStrings(strings, "MainMenu.xml", "")
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    'displays the Form
    Friend Overloads Sub Show()
        MyBase.Show()
        ' Conversational style picks tracking from the list, other styles from the checkbox;
        ' BT_OK_Click repeats this same check to decide which control to read.
        If Config.UI_Style = Config.enUI_Style.conversational Then
            CB_Jumping.Enabled = False
            LB_CursorTrack.Enabled = True
        Else
            CB_Jumping.Enabled = True
            LB_CursorTrack.Enabled = False
        End If
        TB_LeftMargin.Text = Braille.BrailleSettings.LeftMargin.ToString
        TB_RightMargin.Text = Braille.BrailleSettings.RightMargin.ToString
        CB_Jumping.Checked = Braille.BrailleSettings.JumpingMode
        CB_WholeWordsOnMessages.Checked = Braille.BrailleSettings.WholeWordsOnMessages
        ' Clearing first avoids duplicate items when the form is shown again.
        LB_CursorTrack.Items.Clear()
        LB_CursorTrack.Items.Add(strings.TrackingModeJump)
        LB_CursorTrack.Items.Add(strings.TrackingModeDrag)
        If Braille.BrailleSettings.JumpingMode = True Then
            LB_CursorTrack.SelectedIndex = 0
        Else
            LB_CursorTrack.SelectedIndex = 1
        End If

        If Braille.BrlDev_intern.MyBrl.brl.IsCalibrated Then
            LB_DotStrength.Enabled = True
            Dim i_dotstrength As Integer

            i_dotstrength = Braille.BrailleSettings.DotPressurePercent
            Try
                ' Below 25 maps to low, 25 to 74 to medium, 75 and above to high. For example, 30
                ' shows medium, and saving then stores 50.
                If i_dotstrength < 25 Then
                    LB_DotStrength.SelectedIndex = 0
                ElseIf i_dotstrength < 75 Then
                    LB_DotStrength.SelectedIndex = 1
                Else
                    LB_DotStrength.SelectedIndex = 2
                End If
            Catch ex As Exception

            End Try
        Else
            LB_DotStrength.Enabled = False
        End If

        Me.FormReader.SetInitialFocus(TB_LeftMargin)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim leftmargin As Integer
        Dim rightmargin As Integer
        ' Each margin must lie in 0 to 100 inclusive. On failure the method exits before any
        ' setting changes, so a bad right margin also leaves the left margin unsaved.
        leftmargin = nt.Strings.read_int(Me.TB_LeftMargin.Text)
        If (leftmargin < 0 OrElse leftmargin > 100) Then
            Me.TB_LeftMargin.Focus()
            nt.StandardDialogs.MsgBox.ShowMessage(strings.MsgLeftMarginOutOfRange.Replace("_VALUE_", leftmargin.ToString), StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        rightmargin = nt.Strings.read_int(Me.TB_RightMargin.Text)
        If (rightmargin < 0 OrElse rightmargin > 100) Then
            Me.TB_RightMargin.Focus()
            nt.StandardDialogs.MsgBox.ShowMessage(strings.MsgRightMarginOutOfRange.Replace("_VALUE_", rightmargin.ToString), StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        Braille.BrailleSettings.LeftMargin = leftmargin
        Braille.BrailleSettings.RightMargin = rightmargin
        If Config.UI_Style = Config.enUI_Style.conversational Then
            ' This compares text and matches only because Show filled the list from these same
            ' string fields.
            If Me.LB_CursorTrack.SelectedItem.ToString = strings.TrackingModeJump Then
                Braille.BrailleSettings.JumpingMode = True
            Else
                Braille.BrailleSettings.JumpingMode = False
            End If
        Else
            Braille.BrailleSettings.JumpingMode = Me.CB_Jumping.Checked()
            Braille.BrailleSettings.WholeWordsOnMessages = Me.CB_WholeWordsOnMessages.Checked()
        End If

        ' Show enabled this list only for a calibrated device, so dot pressure is left untouched
        ' otherwise.
        If LB_DotStrength.Enabled = True Then
            Dim i_dotstrength As Integer

            i_dotstrength = 0
            If Me.LB_DotStrength.SelectedIndex >= 2 Then 'HIGH
                i_dotstrength = 100
            ElseIf Me.LB_DotStrength.SelectedIndex >= 1 Then 'MID
                i_dotstrength = 50
            Else
                i_dotstrength = 0
            End If
            Braille.BrailleSettings.DotPressurePercent = i_dotstrength
        End If
        ' Persisted only after every field has been assigned.
        Braille.SaveUserData()
        Me.Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

#End Region

End Class
