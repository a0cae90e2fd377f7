''' <summary>Keys typed on the device stand-in, through the program's key chain to the focused text box.</summary>
Public Class KeyboardTests

    Shared Sub New()
        MenuProgram.Start()
    End Sub

    ''' <summary>Types the lines on the stand-in into the cursor dialog's dots box and returns its text.</summary>
    Private Shared Function Typed(ByVal ParamArray lines() As String) As String
        Dim f As nt.BrailleCursor = Nothing
        UI(Sub()
               f = New nt.BrailleCursor
               f.Show(nt.Braille.clsBrlOutDev.enCursorMode.read)
           End Sub)
        Pump(300)
        UI(Sub() f.TB_Dots.Text = "")
        For Each l As String In lines
            UI(Sub() Assert.True(VarioLib.VarioUltraInputEx.Input(l)))
            Pump(600)
        Next
        Dim text As String = Nothing
        UI(Sub()
               text = f.TB_Dots.Text
               f.Close()
           End Sub)
        Return text
    End Function

    <Fact>
    Public Sub ChordReachesTheFocusedControlAsItsCharacter()
        Assert.Equal("e", Typed("B15"))
    End Sub

    <Fact>
    Public Sub OneHandChordInTwoStrokesGivesTheSameCharacter()
        nt.Keyboard.settings.OneHandMode = True
        Try
            Assert.Equal("e", Typed("B1", "B2"))
        Finally
            nt.Keyboard.settings.OneHandMode = False
        End Try
    End Sub

    <Fact>
    Public Sub OneHandMacroExpands()
        nt.Keyboard.settings.OneHandMode = True
        nt.KeyboardOneHand.settings.B0 = nt.KeyboardOneHand.KeyFunctions.macro
        nt.KeyboardOneHand.settings.macros = "0=1234"
        Try
            Assert.Equal("p", Typed("B0"))
        Finally
            nt.Keyboard.settings.OneHandMode = False
            nt.KeyboardOneHand.settings.B0 = nt.KeyboardOneHand.KeyFunctions.empty
            nt.KeyboardOneHand.settings.macros = ""
        End Try
    End Sub

    <Fact>
    Public Sub KeyboardOneHandSavesTheKeyFunctions()
        UI(Sub()
               Dim f As New nt.KeyboardOneHand
               f.Show()
               f.LB_B7.SelectedIndex = nt.KeyboardOneHand.KeyFunctions.ignore
               f.TB_Timeout.Text = "2500"
               f.BT_OK.PerformClick()
           End Sub)
        Dim saved As New nt.KeyboardOneHand.OneHand_Settings
        nt.FormReader.ReadUserData(saved, "Pronto.xml", "KeyboardOneHand")
        nt.KeyboardOneHand.settings.B7 = nt.KeyboardOneHand.KeyFunctions.B78
        Assert.Equal(nt.KeyboardOneHand.KeyFunctions.ignore, saved.B7)
        Assert.Equal(2500, saved.timeout)
    End Sub
End Class
