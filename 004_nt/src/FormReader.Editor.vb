Partial Public Class FormReader

    ''' <summary>Makes TB the editor's text control: its keys go to the document in front.</summary>
    Friend Function InitRichTextBox(ByVal TB As Control) As clsRichTextBoxIfc
        Dim ifc As New clsRichTextBoxIfc(Me, TB)
        AddControl(ifc)
        Return ifc
    End Function

    ''' <summary>
    ''' Reader of the editor's text control, linked to the document in front (RTB). Device chords
    ''' and PC keys go to clsRichEdit_SR.putKey, the braille line shows the document, and the
    ''' document's delete question and grade-2 word input are passed on as events.
    ''' </summary>
    Friend Class clsRichTextBoxIfc
        Inherits clsControl
        Private WithEvents _RTB As clsRichEdit_SR

        Public Event RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean)
        Public Event Grade2InputWord(ByVal txt As String, ByVal ptxt As Int32, ByVal cur As Int32, ByVal NewTxt As String)

        Friend Sub New(ByVal fr As FormReader, ByVal tb As Control)
            MyBase.New(fr, tb)
        End Sub

        Public Property RTB() As clsRichEdit_SR
            Get
                Return _RTB
            End Get
            Set(ByVal value As clsRichEdit_SR)
                _RTB = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True when the key was a text command or character; the braille line is redrawn.
        ''' </summary>
        Friend Function putKey(ByVal ie As Keyboard.clsDeviceKeys, ByVal keydata As Keys, ByVal ch As Char) As Boolean
            If _RTB Is Nothing Then Return False
            If ie Is Nothing Then ie = New Keyboard.clsDeviceKeys
            Dim ret As Boolean = _RTB.putKey(ie, keydata, ch)
            ' A key can open a dialog (grade-2 word, delete question), which keeps the line.
            If FR.Active Then _RTB.ShowText()
            Return ret
        End Function

        Friend Overrides Sub DeviceKey(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
            consumed = putKey(ie, 0, Nothing)
        End Sub

        Friend Overrides Sub PS2Key(ByVal e As Keyboard.clsPS2Keys)
            If e.IsMakeCode Then e.Handled = putKey(Nothing, e.KeyData, e.Character)
        End Sub

        Friend Overrides Sub Present(ByVal title As String)
            If _RTB Is Nothing Then MyBase.Present(title) Else _RTB.ShowText()
        End Sub

        Private Sub _RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean) Handles _RTB.AskIfDelete
            RaiseEvent RTB_AskIfDelete(unit, dir, DoItImmediate)
        End Sub

        Private Sub _RTB_Grade2InputWord(ByVal txt As String, ByVal ptxt As Int32, ByVal cur As Int32, ByVal NewTxt As String) Handles _RTB.Grade2InputWord
            RaiseEvent Grade2InputWord(txt, ptxt, cur, NewTxt)
        End Sub
    End Class

End Class
