''' <summary>
''' Combines flags set elsewhere into one state, which doSuspend requires to be free before it
''' suspends.
''' </summary>
Friend Class busy

    Public Shared ProntoInputTimer As Boolean = False
    Public Shared AudioForeground As enBusyStatus = enBusyStatus.free
    Public Shared AudioBackground As enBusyStatus = enBusyStatus.free
    Public Shared AudioSystem As enBusyStatus = enBusyStatus.free 'Für Initial-Message
    ''' <summary>
    ''' Starts busy, so suspend is refused until other code sets it free.
    ''' </summary>
    Public Shared NotetakerLoading As enBusyStatus = enBusyStatus.busy

    Friend Shared DeviceKeys As NT_keys = NT_keys.None

    Friend Shared Function status() As enBusyStatus
        Dim st As enBusyStatus = enBusyStatus.free
        ' System audio in any non-free state, or foreground audio marked busy, gives busy. The
        ' input timer, other non-free audio, a held device key other than the listed exceptions,
        ' or notetaker loading gives pending.
        If AudioSystem <> enBusyStatus.free Or AudioForeground = enBusyStatus.busy Then
            st = enBusyStatus.busy
        ElseIf ProntoInputTimer Or
            AudioForeground <> enBusyStatus.free Or
            AudioBackground <> enBusyStatus.free Or
            DeviceKeys <> NT_keys.None And DeviceKeys <> NT_keys.FNd And DeviceKeys <> CType(40960, NT_keys) Or
            NotetakerLoading <> enBusyStatus.free Then

            st = enBusyStatus.pending
        End If
        Return st
    End Function
    ''' <summary>
    ''' Builds the log line that doSuspend writes when it refuses, naming the non-free audio,
    ''' loading and key states.
    ''' </summary>
    Friend Shared Function status_msg() As String
        Dim st As String = "busy-status: "
        If AudioSystem <> enBusyStatus.free Then
            st &= "AudioSystem=" & AudioSystem.ToString & " "
        End If
        If AudioForeground <> enBusyStatus.free Then
            st &= "AudioForeground=" & AudioForeground.ToString & " "
        End If
        If AudioBackground <> enBusyStatus.free Then
            st &= "AudioBackground=" & AudioBackground.ToString & " "
        End If
        If NotetakerLoading <> enBusyStatus.free Then
            st &= "Notetaker loading"
        End If
        If DeviceKeys <> NT_keys.None AndAlso DeviceKeys <> NT_keys.FNd Then
            st = st & "DeviceKeys=" & DeviceKeys.ToString
        End If
        Return st
    End Function
End Class
