' Describes one device key event: the chord of braille, display, joystick, function and routing
' keys held together, with its start time, duration and repeat count. It also turns that chord
' into the forms other code needs. key_input.add sets multi from earlier events. Command matching
' goes through DeviceKeyString, which IsCommand compares with the patterns in clsCommands.
' brl_dots, brl_char and unicode_brl_char turn the dot keys into braille characters, while cr_cnt,
' cr_pos, Positionkeys and PDkeys read the routing keys. Set6DotInput and key_input may rewrite
' device_keys in place; the cached key string follows because it is keyed on device_keys.
Partial Public Class Keyboard
    '-----------------------------------------------------------------------------------------------------------------------------
    '   clsDeviceKeys
    '-----------------------------------------------------------------------------------------------------------------------------

    Public Class clsDeviceKeys
        ''' <summary>
        ''' Origin of the event; PDkeys checks its type name to find the braille output device.
        ''' </summary>
        Friend sender As Object
        Friend start_time, duration As Long
        ''' <summary>
        ''' Number of earlier identical chords in the current burst, so 0 for a single press; count
        ''' adds one.
        ''' </summary>
        Friend multi As Integer
        Friend device_keys As NT_keys = NT_keys.None
        ''' <summary>
        ''' One-based routing position used when CR_Extended is set; cr_pos returns it minus one.
        ''' </summary>
        Friend PositionKeyEx As Integer = 0
        Friend IsIntermediate As Boolean = False

        Public Function IsPressedLong() As Boolean
            ' Strictly greater than the threshold, so with the default of 450 ms a press of
            ' exactly 450 ms counts as short.
            Return duration > settings.keytime_long
        End Function

        Public Function IsPressedVeryLong() As Boolean
            Return duration > settings.keytime_verylong
        End Function

        Public Function count() As Integer
            Return multi + 1
        End Function

        Public Function DeviceKeyString() As String
            ' Static locals in an instance method keep one cache per object, keyed on device_keys,
            ' so the string is rebuilt only after the keys change. A key set with none of the bits
            ' tested below gives an empty string.
            Static DKstring As String = ""
            Static lastdkeys As NT_keys = NT_keys.None
            If device_keys = lastdkeys Then Return DKstring

            Dim dk As NT_keys = device_keys
            Dim sb As New System.Text.StringBuilder

            ' Groups come out in the fixed order B, D, W, S, R, P, with the digits inside each
            ' group also in a fixed order. Example: L with dots 1 and 2 gives "B912"; display keys
            ' 1 and 3 with one routing key give "D13P1".
            If dk And NT_keys.braille Then
                sb.Append("B")
                If dk And NT_keys.L Then sb.Append("9")
                If dk And NT_keys.R Then sb.Append("0")
                If dk And NT_keys.dot1 Then sb.Append("1")
                If dk And NT_keys.dot2 Then sb.Append("2")
                If dk And NT_keys.dot3 Then sb.Append("3")
                If dk And NT_keys.dot4 Then sb.Append("4")
                If dk And NT_keys.dot5 Then sb.Append("5")
                If dk And NT_keys.dot6 Then sb.Append("6")
                If dk And NT_keys.dot7 Then sb.Append("7")
                If dk And NT_keys.dot8 Then sb.Append("8")
            End If
            If dk And NT_keys.D_all Then
                sb.Append("D")
                If dk And NT_keys.D1 Then sb.Append("1")
                If dk And NT_keys.D2 Then sb.Append("2")
                If dk And NT_keys.D3 Then sb.Append("3")
                If dk And NT_keys.D4 Then sb.Append("4")
                If dk And NT_keys.D5 Then sb.Append("5")
                If dk And NT_keys.D6 Then sb.Append("6")
            End If
            If dk And NT_keys.joy_all Then
                sb.Append("W")
                If dk And NT_keys.joy_up Then sb.Append("1")
                If dk And NT_keys.joy_left Then sb.Append("2")
                If dk And NT_keys.joy_down Then sb.Append("3")
                If dk And NT_keys.joy_right Then sb.Append("4")
                If dk And NT_keys.joy_push Then sb.Append("5")
            End If
            If dk And NT_keys.FN Then
                sb.Append("S")
                If dk And NT_keys.FNa Then sb.Append("1")
                If dk And NT_keys.FNb Then sb.Append("2")
                If dk And NT_keys.FNc Then sb.Append("3")
                If dk And NT_keys.FNd Then sb.Append("4")
            End If
            If dk And NT_keys.Rec Then sb.Append("R")
            If dk And NT_keys.CR_all Then
                sb.Append("P")
                ' Only the number of routing keys goes into the string, not their positions.
                sb.Append(Me.cr_cnt().ToString)
            End If
            lastdkeys = dk
            DKstring = sb.ToString
            Return DKstring
        End Function

        Public Function IsIntermed() As Boolean
            Return IsIntermediate
        End Function

        Public Function brl_dots() As Byte
            ' Reorders the eight low key bits into Unicode braille order, where bit n is dot n+1.
            ' Example: device bits &H10 and &H01 become &H01 and &H08, which is dots 1 and 4.
            Dim brl As Byte = device_keys And &HFFUI
            Dim result As Byte = 0
            If brl And &H1UI Then result = result Or CByte(&H8UI)
            If brl And &H2UI Then result = result Or CByte(&H10UI)
            If brl And &H4UI Then result = result Or CByte(&H20UI)
            If brl And &H8UI Then result = result Or CByte(&H80UI)
            If brl And &H10UI Then result = result Or CByte(&H1UI)
            If brl And &H20UI Then result = result Or CByte(&H2UI)
            If brl And &H40UI Then result = result Or CByte(&H4UI)
            If brl And &H80UI Then result = result Or CByte(&H40UI)
            Return result
        End Function

        ''' <summary>
        ''' Display keys D1 to D6 become Joy1 to Joy6; joystick, function and routing keys have no
        ''' counterpart here and are dropped.
        ''' </summary>
        Public Function BDM_keys() As VarioLib.BrailleDisplayMode.BrailleKeys
            Dim result As VarioLib.BrailleDisplayMode.BrailleKeys = 0
            If device_keys And NT_keys.dot1 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot1
            If device_keys And NT_keys.dot2 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot2
            If device_keys And NT_keys.dot3 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot3
            If device_keys And NT_keys.dot4 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot4
            If device_keys And NT_keys.dot5 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot5
            If device_keys And NT_keys.dot6 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot6
            If device_keys And NT_keys.dot7 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot7
            If device_keys And NT_keys.dot8 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Dot8
            If device_keys And NT_keys.L Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.PanLeft
            If device_keys And NT_keys.R Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.PanRight
            If device_keys And NT_keys.D1 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy1
            If device_keys And NT_keys.D2 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy2
            If device_keys And NT_keys.D3 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy3
            If device_keys And NT_keys.D4 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy4
            If device_keys And NT_keys.D5 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy5
            If device_keys And NT_keys.D6 Then result = result Or VarioLib.BrailleDisplayMode.BrailleKeys.Joy6
            Return result
        End Function

        Public Function brl_char() As Char
            Return Braille.Tables.dots_to_char(Me.brl_dots)
        End Function

        Public Function unicode_brl_char() As Char
            Dim _dots As Byte = Me.brl_dots()
            ' No dots gives a plain space instead of the empty braille cell U+2800.
            If _dots = 0 Then Return " "c
            ' Without 8-dot input the mask keeps dots 1 to 6 only.
            If BRF.BRFSettings.Allow8Dots = False Then _dots = _dots And &H3FUI
            Return ChrW(_dots + &H2800US)
        End Function

        Public Function IsCommand(ByVal ShortcutDefinition As String) As Boolean
            Dim k1 As String = Me.DeviceKeyString
            Dim k2 As String
            If Config.UI_Style = Config.enUI_Style.conversational Then
                ' B90 is replaced before B9 so that a chord with both extra keys collapses to "Bs"
                ' rather than "Bs0"; for example, "B9013" becomes "Bs13". In conversational style,
                ' B0 alone also becomes Bs.
                k2 = k1.Replace("B90", "Bs").Replace("B9", "Bs").Replace("B0", "Bs")
            Else
                k2 = k1.Replace("B90", "Bs").Replace("B9", "Bs")
            End If

            Dim c As String
            ' Each pattern is trimmed, so spaces after the commas are allowed; matching is
            ' otherwise exact and case-sensitive.
            For Each c In ShortcutDefinition.Split(",")
                c = c.Trim()
                If c = k1 OrElse c = k2 Then Return True
            Next
            Return False
        End Function

        '-----------------------------------------------------------------------------------------------------------------------------
        'Erstellt ein clsPDkeys-Objekt für den Pronto-Dispatcher
        Friend Class clsPDkeys
            Public BrlDev As Braille.clsBrlOutDev = Nothing
            Public Plist As New ArrayList
        End Class

        Friend Function PDkeys() As clsPDkeys
            Dim r As New clsPDkeys
            ' The runtime type name is compared as text; any other sender, or none, falls back to
            ' the internal device.
            If sender IsNot Nothing AndAlso sender.GetType.Name = "clsBrlOutDev" Then
                r.BrlDev = CType(sender, Braille.clsBrlOutDev)
            Else
                r.BrlDev = Braille.BrlDev_intern
            End If
            Dim i As Integer = 0
            Dim len As Integer = Me.cr_cnt()
            While i < len
                r.Plist.Add(Me.cr_pos(i))
                i += 1
            End While
            Return r
        End Function

        Public Function Positionkeys() As Integer()
            Dim i As Integer = 0
            Dim len As Integer = Me.cr_cnt()
            ' With no routing keys len is 0, so pos(-1) yields an empty array.
            Dim pos(len - 1) As Integer
            While i < len
                pos(i) = Me.cr_pos(i)
                i += 1
            End While
            Return pos
        End Function

        Friend Function brl_keys_only() As Boolean
            ' Each of these tests needs at least one key and no key outside its group.
            Return Not (device_keys = NT_keys.None) And ((device_keys And NT_keys.braille) = device_keys)
        End Function

        Friend Function finger_keys_only() As Boolean
            Return Not (device_keys = NT_keys.None) And ((device_keys And NT_keys.fingers) = device_keys)
        End Function

        Friend Function system_keys_only() As Boolean
            Return Not (device_keys = NT_keys.None) And ((device_keys And NT_keys.FN) = device_keys)
        End Function

        Friend Sub Set6DotInput()

            ' In conversational style, dot 7 or dot 8 without either extra key gets L added, which
            ' turns the chord into a command chord. In screen-reader style, a chord of dots only
            ' loses dots 7 and 8. A lone dot 7 or a lone dot 8 is kept when it is set to act as
            ' Backspace or Return. Dots 7 and 8 pressed together become an empty chord.
            If Config.UI_Style = Config.enUI_Style.conversational AndAlso _
                (device_keys And NT_keys.LR) = 0 AndAlso _
                (device_keys And (NT_keys.dot7 Or NT_keys.dot8)) <> 0 Then
                device_keys = device_keys Or NT_keys.L
            ElseIf (Config.UI_Style = Config.enUI_Style.screenreader) AndAlso (device_keys And Not (NT_keys.dots1to6 Or NT_keys.dot7 Or NT_keys.dot8)) = 0 Then
                If device_keys = NT_keys.dot7 AndAlso Keyboard.settings.B7_IsBackspace Then Exit Sub
                If device_keys = NT_keys.dot8 AndAlso Keyboard.settings.B8_IsCarriageReturn Then Exit Sub
                device_keys = device_keys And NT_keys.dots1to6
            End If
        End Sub


        Friend Function cr_cnt() As Integer
            Dim r As Integer = 0
            ' Walks the 16 routing-key bits from CR_0 to CR_15 by doubling the mask.
            Dim k As NT_keys = NT_keys.CR_0
            Do
                If k And device_keys Then
                    r += 1
                End If
                k = CType(&H2UI * k, NT_keys)
            Loop While k <= NT_keys.CR_15
            Return r
        End Function

        ''' <summary>
        ''' Returns the zero-based position of the num-th pressed routing key, or -1 when fewer are
        ''' pressed. When CR_Extended is set, any match returns PositionKeyEx - 1 instead of the bit
        ''' index.
        ''' </summary>
        Friend Function cr_pos(ByVal num As Integer) As Integer
            Dim nr As Integer = 0
            Dim k As NT_keys = NT_keys.CR_0
            Dim i As Integer = 0
            Do
                If k And device_keys Then
                    If nr = num Then
                        If device_keys And NT_keys.CR_Extended Then
                            Return PositionKeyEx - 1
                        End If
                        Return i
                    End If
                    nr += 1
                End If
                k = CType(&H2UI * k, NT_keys)
                i += 1
            Loop While k <= NT_keys.CR_15
            Return -1
        End Function

        Friend Function command_char() As String
            ' A braille-only chord that includes L yields its braille character; any other chord
            ' yields an empty string.
            If brl_keys_only() = True AndAlso (device_keys And NT_keys.L) Then Return brl_char.ToString
            Return ""
        End Function

        Friend Function is_similar(ByRef ie2 As clsDeviceKeys) As Boolean
            ' Compares the key sets only; key_input.add adds the timing check that decides whether
            ' an event is a repeat.
            If ie2.device_keys = device_keys Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Class
