''' <summary>
''' Lets the user choose the braille code of a text box: the list of all codes, "always" to keep
''' the choice and "correct" to reinterpret the content in the chosen code. FormReader opens it
''' with the command Review_BrlCode on a text box that allows braille code changes.
''' </summary>
Public Class BrailleCodePopUp

    ''' <summary>What a control offers the popup (nt.Controls.TextBox implements it).</summary>
    Public Interface controlInterface
        Sub SetupBrailleCodePopup(ByVal lb As Controls.ListBox, ByVal cbAlways As CheckBox, ByVal btnCorrect As Button)
        Sub SetSelectedBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean)
        Sub CorrectBrailleCode(ByVal brailleCode As Object, ByVal permanent As Boolean)
        Sub SetFocus()
    End Interface

    Private WithEvents FormReader As FormReader
    Private Shared MyInstance As BrailleCodePopUp = Nothing
    Private ctl As controlInterface

    Public Sub New()
        InitializeComponent()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Friend Shared Sub ShowPopUp(ByVal c As controlInterface)
        If MyInstance Is Nothing Then MyInstance = New BrailleCodePopUp
        MyInstance.ctl = c
        c.SetupBrailleCodePopup(MyInstance.LB_Codes, MyInstance.CB_Always, MyInstance.BT_Correct)
        MyInstance.FormReader.SetInitialFocus(MyInstance.LB_Codes)
        MyInstance.Show()
    End Sub

    Private Sub Done()
        Hide()
        ctl.SetFocus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
        ctl.SetSelectedBrailleCode(LB_Codes.SelectedItem, CB_Always.Checked)
        Done()
    End Sub

    Private Sub BT_Correct_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Correct.Click
        ctl.CorrectBrailleCode(LB_Codes.SelectedItem, CB_Always.Checked)
        Done()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
        Done()
    End Sub
End Class
