''' <summary>
''' Settings of one-hand mode (Keyboard.OneHand): the function of each braille key, the time
''' allowed between the two strokes of a chord, and the macros ("in=out" pairs, comma list).
''' </summary>
Friend Class KeyboardOneHand

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    ''' <summary>
    ''' B14 gives dot 1 in the first stroke and dot 4 in the second, and so on; empty is a
    ''' placeholder that ends a chord in one stroke; macro keys select a macro; ignore drops the key.
    ''' The list index in the form is the value.
    ''' </summary>
    Friend Enum KeyFunctions
        ignore
        B14
        B25
        B36
        B78
        B90
        empty
        macro
    End Enum

    Friend Shared settings As New OneHand_Settings
    Friend Class OneHand_Settings
        Public B1 As KeyFunctions = KeyFunctions.B14
        Public B2 As KeyFunctions = KeyFunctions.B25
        Public B3 As KeyFunctions = KeyFunctions.B36
        Public B4 As KeyFunctions = KeyFunctions.B14
        Public B5 As KeyFunctions = KeyFunctions.B25
        Public B6 As KeyFunctions = KeyFunctions.B36
        Public B7 As KeyFunctions = KeyFunctions.B78
        Public B8 As KeyFunctions = KeyFunctions.B78
        Public B9 As KeyFunctions = KeyFunctions.B90
        Public B0 As KeyFunctions = KeyFunctions.empty
        Public timeout As Integer = 3000
        Public macros As String = ""
    End Class
    Private Const Section As String = "KeyboardOneHand"

    ''' <summary>Reads the user settings; Keyboard.init calls it when one-hand mode is enabled.</summary>
    Friend Shared Sub init()
        FormReader.ReadUserData(settings, "Pronto.xml", Section)
    End Sub

    Private WithEvents FormReader As FormReader
    Private Class KeyboardOneHand_Strings
        Public KeyFunctionNames As String = "ignore,dots 1 and 4,dots 2 and 5,dots 3 and 6,dots 7 and 8,keys 9 and 0,one stroke,macro"
    End Class
    Private str As New KeyboardOneHand_Strings

    Private Function Lists() As ListBox()
        Return New ListBox() {LB_B1, LB_B2, LB_B3, LB_B4, LB_B5, LB_B6, LB_B7, LB_B8, LB_B9, LB_B0}
    End Function

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.LocalizeStrings(str, "MainMenu.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
        For Each lb As ListBox In Lists()
            For Each s As String In str.KeyFunctionNames.Split(","c)
                lb.Items.Add(s.Trim)
            Next
        Next
    End Sub

    Friend Overloads Sub Show()
        Dim keys() As KeyFunctions
        With settings
            keys = New KeyFunctions() {.B1, .B2, .B3, .B4, .B5, .B6, .B7, .B8, .B9, .B0}
        End With
        For i As Integer = 0 To 9
            Lists()(i).SelectedIndex = CInt(keys(i))
        Next
        TB_Timeout.Text = settings.timeout.ToString
        TB_Macros.Text = settings.macros
        MyBase.Show()
        FormReader.SetInitialFocus(LB_B1)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim timeout As Integer = Strings.read_int(TB_Timeout.Text)
        If timeout < 500 Or timeout > 10000 Then
            TB_Timeout.Focus()
            StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_.Replace("_MIN_", "500").Replace("_MAX_", "10000"), StandardDialogs.MsgBox.enMessageType.error)
            Exit Sub
        End If
        Dim k() As ListBox = Lists()
        With settings
            .B1 = CType(k(0).SelectedIndex, KeyFunctions) : .B2 = CType(k(1).SelectedIndex, KeyFunctions)
            .B3 = CType(k(2).SelectedIndex, KeyFunctions) : .B4 = CType(k(3).SelectedIndex, KeyFunctions)
            .B5 = CType(k(4).SelectedIndex, KeyFunctions) : .B6 = CType(k(5).SelectedIndex, KeyFunctions)
            .B7 = CType(k(6).SelectedIndex, KeyFunctions) : .B8 = CType(k(7).SelectedIndex, KeyFunctions)
            .B9 = CType(k(8).SelectedIndex, KeyFunctions) : .B0 = CType(k(9).SelectedIndex, KeyFunctions)
            .timeout = timeout
            .macros = TB_Macros.Text.Trim
        End With
        FormReader.WriteUserData(settings, "Pronto.xml", Section)
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
