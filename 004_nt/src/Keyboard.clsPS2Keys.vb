' Wraps a PC keyboard event in a KeyEventArgs, adding what the device reports: press (make code)
' or release, the typed character, the Windows keys and Caps Lock. PS2KeyString renders the event
' in the quoted form used in clsCommands, and IsCommand compares it with a pattern list. A shared
' field remembers the last pressed key, so a repeated press without a release is flagged as
' auto-repeat. The shared Caps Lock status is toggled in key_input and inferred from typed
' characters by CheckCapslockStatus.
Imports System
Imports System.Text

Partial Public Class Keyboard
    '-----------------------------------------------------------------------------------------------------------------------------
    '   clsPS2Key
    '-----------------------------------------------------------------------------------------------------------------------------

    Public Class clsPS2Keys
        Inherits System.Windows.Forms.KeyEventArgs

        Public Shared ReadOnly Property CapsLockStatus() As Boolean
            Get
                Return (_CapsLockStatus)
            End Get
        End Property
        ''' <summary>
        ''' Written by key_input on Caps Lock presses and by CheckCapslockStatus; read through
        ''' CapsLockStatus.
        ''' </summary>
        Friend Shared _CapsLockStatus As Boolean = False

        Public ReadOnly IsMakeCode As Boolean
        Public ReadOnly Character As Char

        Public Function IsCharacter() As Boolean
            If Character = Nothing Then Return False
            ' Shift is allowed, so shifted letters and digits still count as characters; Ctrl,
            ' Alt, either Windows key or the CapsLock flag rule a character out.
            If Control OrElse Alt OrElse LWin OrElse RWin OrElse CapsLock Then Return False

            Select Case Me.KeyCode
                Case Keys.A To Keys.Z : Return True
            End Select
            If Character >= "0"c And Character <= "9"c Then Return True
            Return False
        End Function

        Public Function IsCommand(ByVal ShortcutDefinition As String) As Boolean

            Dim c1 As String = Me.PS2KeyString()
            Dim c As String
            For Each c In ShortcutDefinition.Split(",")
                If c.Trim() = c1 Then Return True
            Next
            Return False
        End Function

        Public Function PS2KeyString() As String
            Dim r As New StringBuilder
            Select Case MyBase.KeyCode
                Case Keys.Tab, Keys.Escape, Keys.Back, Keys.Delete, Keys.Down, Keys.Up, Keys.Left, Keys.Right, Keys.Space, Keys.Next, Keys.Prior, Keys.Enter, _
                    Keys.Home, Keys.End, Keys.Insert, Keys.F1, Keys.F2, Keys.F3, Keys.F4, Keys.F5, Keys.F6, Keys.F7, Keys.F8, _
                    Keys.F9, Keys.F10, Keys.F11, Keys.F12

                    r.Append("'")
                    ' Named keys are written as their lowercase enum name in quotes, with Enter
                    ' always spelled "return".
                    r.Append(If(KeyCode = Keys.Enter, "return", KeyCode.ToString.ToLower))
                    r.Append("'")
                Case Else
                    If Character <> Nothing Then
                        r.Append("'")
                        r.Append(Character)
                        r.Append("'")
                    Else
                        ' A key that is neither in the list above nor carries a character returns
                        ' this fixed text, without the modifier suffix.
                        Return "NoCharacter"
                    End If
            End Select

            ' Modifier letters are always appended in the order s, c, a, w, so Ctrl+Shift+Home
            ' gives "'home'sc".
            If Shift Then r.Append("s")
            If Control Then r.Append("c")
            If Alt Then r.Append("a")
            If LWin Or RWin Then r.Append("w")

            Return r.ToString

        End Function

        Friend ForwardToWinControl As Boolean = False
        Friend ReadOnly IsAutoRepeat As Boolean = False
        Public ReadOnly LWin, RWin, CapsLock As Boolean
        Private Shared LastKeydata As Keys = 0

        Friend Sub New(ByVal IsMakeCode As Boolean, ByVal keydata As Keys, ByVal character As Char, ByVal LWin As Boolean, ByVal RWin As Boolean, ByVal CapsLock As Boolean)
            MyBase.New(keydata)
            Me.IsMakeCode = IsMakeCode
            Me.Character = character
            Me.LWin = LWin
            Me.RWin = RWin
            Me.CapsLock = CapsLock
            If IsMakeCode Then
                ' A press with the same key data as the previous press, with no release in
                ' between, is auto-repeat; any release clears LastKeydata, so the next press
                ' counts as fresh.
                Me.IsAutoRepeat = (keydata = LastKeydata)
                LastKeydata = keydata
            Else
                LastKeydata = 0
            End If
            Me.Handled = False

        End Sub

        Friend Shared Sub CheckCapslockStatus(ByVal keyChar As Char, ByVal shift As Boolean)
            Dim status As Boolean = _CapsLockStatus
            ' Infers Caps Lock from a typed character: an uppercase letter without Shift, or a
            ' lowercase letter with Shift, means it is on. Symbols are judged the same way through
            ' the layout's shifted-key table, where a shifted symbol counts like an uppercase
            ' letter. Characters found in neither table leave the status unchanged.
            Select Case AscW(keyChar)
                Case Asc("A") To Asc("Z") : _CapsLockStatus = shift Xor True
                Case Asc("a") To Asc("z") : _CapsLockStatus = shift
                Case Else
                    Dim ch As Char
                    If ConvertToBaseKey(keyChar, ch) Then : _CapsLockStatus = shift Xor True
                    ElseIf ConvertToShiftedKey(keyChar, ch) Then : _CapsLockStatus = shift
                    Else : Exit Sub
                    End If

            End Select
            ' Warns only when the inferred status has just switched on and the Caps Lock beep
            ' setting is enabled.
            If _CapsLockStatus <> status AndAlso (_CapsLockStatus And Keyboard.settings.CapsLockBeep) Then Audio.beep(Audio.enBeep.CapslockOnWarning, True)
        End Sub

    End Class
End Class
