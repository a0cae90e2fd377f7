' Lets one hand enter an eight-dot chord in two halves. The first chord sets the left-half bits
' (B1, B2, B3, B7, B9). The second chord, pressed after a full release, sets the matching
' right-half bits (B4, B5, B6, B8, B0). KeyboardOneHand.settings decides, through InKeys, which
' physical key stands for which pair. When the second chord is released, or the first one if it
' included a placeholder key, the combined bits go back through pronto_keys_OnBrailleKeys. A timer
' drops a half-entered chord with a beep, and macro keys can stand for a whole first half.
Partial Class Keyboard
    Private Class OneHand
        Private Enum KeyCodes As Integer
            B1 = 1 << 0
            B2 = 1 << 1
            B3 = 1 << 2
            B4 = 1 << 3
            B5 = 1 << 4
            B6 = 1 << 5
            B7 = 1 << 6
            B8 = 1 << 7
            B9 = 1 << 8
            B0 = 1 << 9
            B_all = 1023
        End Enum
       
        ''' <summary>
        ''' 0 while the first half is being entered; 1 once it has been released and the second half
        ''' is expected.
        ''' </summary>
        Private Shared status As Integer = 0
        Private Shared LeftKeys As Integer = 0
        Private Shared RightKeys As Integer = 0
        Private Shared LeftPlaceh As Boolean = False
        Private Shared RightPlaceh As Boolean = False
        ''' <summary>
        ''' Raw bits of the macro keys pressed in the first half, resolved by ConvertMacro on
        ''' release.
        ''' </summary>
        Private Shared MacroKeys As Integer = 0

        Private Shared WithEvents timer As New System.Windows.Forms.Timer

        Private Shared Sub Reset()
            status = 0
            LeftKeys = 0
            RightKeys = 0
            LeftPlaceh = False
            RightPlaceh = False
            MacroKeys = 0
        End Sub


        Friend Shared Function OnBrailleKeys(ByRef Keys As Integer, ByVal TimeStamp As Long, ByVal SysKeys As Integer) As Boolean
            Static lastKeys As Integer = 0

            ' While a system key is held and nothing has been entered yet, the chord is left alone
            ' and passes through unchanged.
            If Not SysKeys = 0 And status = 0 And LeftKeys = 0 And Not LeftPlaceh Then Return Nothing

            Static reentrance_flag As Boolean = False
            ' The combined chord sent below re-enters this function, and the flag lets it through
            ' without processing.
            If reentrance_flag Then Return False

            Dim thisKeys As Integer = Keys And (1 << 10) - 1
            ' Clearing the low ten bits in the caller's Keys is what hides the raw keys. Every
            ' return value is False, so pronto_keys_OnBrailleKeys goes on with only the remaining
            ' bits.
            Keys = Keys And Not ((1 << 10) - 1)
            thisKeys = thisKeys And Not InKeys(KeyboardOneHand.KeyFunctions.ignore)

            ' All keys released. Example with B1 set to B14: pressing and releasing B1 sets
            ' LeftKeys to 1, status to 1 and starts the timer. Pressing and releasing B1 again
            ' sets RightKeys to 8, and 1 Or 8 is sent as one chord.
            If thisKeys = 0 And lastKeys <> 0 Then
                If MacroKeys Then
                    LeftKeys = ConvertMacro(MacroKeys)
                    ' An unknown macro beeps, and LeftKeys stays 0.
                    If LeftKeys = 0 Then Audio.beep(Audio.enBeep.CapsLock, True)
                    RightKeys = 0
                    status = 1
                End If
                If status = 1 OrElse (LeftKeys <> 0 And LeftPlaceh) Then
                    reentrance_flag = True
                    ' Sent with a timestamp 100 earlier than the release that triggered it.
                    pronto_keys_OnBrailleKeys(LeftKeys Or RightKeys Or Keys, TimeStamp - 100)    'After the last button has lifted => send keys
                    reentrance_flag = False
                    Reset()
                Else
                    status = 1
                    ' If the second half does not begin within settings.timeout, timer_Tick
                    ' discards the entry.
                    timer.Interval = KeyboardOneHand.settings.timeout
                    timer.Enabled = True
                End If
            ElseIf thisKeys Then

                ' Any press stops the timeout.
                timer.Enabled = False
                If status = 0 Then
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B14) Then LeftKeys = LeftKeys Or 1
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B25) Then LeftKeys = LeftKeys Or 2
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B36) Then LeftKeys = LeftKeys Or 4
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B78) Then LeftKeys = LeftKeys Or 64
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B90) Then LeftKeys = LeftKeys Or 256
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.empty) Then LeftPlaceh = True
                    ' Macro keys accumulate as raw bits, so several macro keys held together form
                    ' one macro code.
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.macro) Then MacroKeys = MacroKeys Or thisKeys
                Else
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B14) Then RightKeys = RightKeys Or 8
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B25) Then RightKeys = RightKeys Or 16
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B36) Then RightKeys = RightKeys Or 32
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B78) Then RightKeys = RightKeys Or 128
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.B90) Then RightKeys = RightKeys Or 512
                    If thisKeys And InKeys(KeyboardOneHand.KeyFunctions.empty) Then RightPlaceh = True
                End If
            End If
            lastKeys = thisKeys
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the mask of physical keys whose setting equals the given function; bit n-1
        ''' stands for key Bn, and B0 is bit 9.
        ''' </summary>
        Private Shared Function InKeys(ByVal keyfunction As KeyboardOneHand.KeyFunctions) As Integer
            Dim keys As Integer = 0
            If KeyboardOneHand.settings.B1 = keyfunction Then keys = keys Or 1
            If KeyboardOneHand.settings.B2 = keyfunction Then keys = keys Or 2
            If KeyboardOneHand.settings.B3 = keyfunction Then keys = keys Or 4
            If KeyboardOneHand.settings.B4 = keyfunction Then keys = keys Or 8
            If KeyboardOneHand.settings.B5 = keyfunction Then keys = keys Or 16
            If KeyboardOneHand.settings.B6 = keyfunction Then keys = keys Or 32
            If KeyboardOneHand.settings.B7 = keyfunction Then keys = keys Or 64
            If KeyboardOneHand.settings.B8 = keyfunction Then keys = keys Or 128
            If KeyboardOneHand.settings.B9 = keyfunction Then keys = keys Or 256
            If KeyboardOneHand.settings.B0 = keyfunction Then keys = keys Or 512
            Return keys
        End Function

        Private Shared Function ConvertMacro(ByVal macrokeys As Integer) As Integer
            ' Only keys assigned to the macro function count; the first pair with an exact match
            ' supplies the first-half bits.
            macrokeys = macrokeys And InKeys(KeyboardOneHand.KeyFunctions.macro)
            Dim list As List(Of Integer) = GetMacros()
            For i As Integer = 0 To list.Count - 2 Step 2
                If list(i) = macrokeys Then Return list(i + 1)
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Parses settings.macros, a comma list of "in=out" entries, into a flat list of in, out
        ''' pairs; entries without '=' or with no digit on either side are skipped.
        ''' </summary>
        Private Shared Function GetMacros() As List(Of Integer)
            GetMacros = New List(Of Integer)
            Dim kin, kout As Integer
            For Each macro As String In KeyboardOneHand.settings.macros.Split(",")
                ReadMacro(macro, kin, kout)
                If kin <> 0 And kout <> 0 Then
                    GetMacros.Add(kin)
                    GetMacros.Add(kout)
                End If
            Next
        End Function
        Private Shared Sub ReadMacro(ByVal str As String, ByRef kin As Integer, ByRef kout As Integer)
            kin = 0
            kout = 0
            Dim index As Integer = str.IndexOf("=")
            If index >= 0 Then
                Dim s1, s2 As String
                s1 = str.Substring(0, index)
                s2 = str.Substring(index + 1)
                ReadMacroItem(s1, kin)
                ReadMacroItem(s2, kout)
            End If
        End Sub
        ''' <summary>
        ''' Each digit present sets one bit, from 1 = 1 up to 9 = 256, with 0 = 512; order and
        ''' repeats do not matter. Example: "12=145" gives in 3 and out 25.
        ''' </summary>
        Private Shared Sub ReadMacroItem(ByVal s As String, ByRef val As Integer)
            val = 0
            If s.IndexOf("1") >= 0 Then val = val + 1
            If s.IndexOf("2") >= 0 Then val = val + 2
            If s.IndexOf("3") >= 0 Then val = val + 4
            If s.IndexOf("4") >= 0 Then val = val + 8
            If s.IndexOf("5") >= 0 Then val = val + 16
            If s.IndexOf("6") >= 0 Then val = val + 32
            If s.IndexOf("7") >= 0 Then val = val + 64
            If s.IndexOf("8") >= 0 Then val = val + 128
            If s.IndexOf("9") >= 0 Then val = val + 256
            If s.IndexOf("0") >= 0 Then val = val + 512
        End Sub

        Private Shared Sub timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer.Tick
            ' On timeout the partial chord is dropped with a beep.
            timer.Enabled = False
            Reset()
            Audio.beep(Audio.enBeep.CapsLock, True)
        End Sub
    End Class
End Class
