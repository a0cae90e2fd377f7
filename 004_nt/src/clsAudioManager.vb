''' <summary>
''' Hands the one audio output to the channels that request it (players report their end from
''' other threads, so every call takes the lock). The channel with the highest
''' priority plays; among equal priorities the oldest one. A channel that loses the output is
''' paused and gets it back later. Channels are driven through their Audio.clsAudioIfc.
''' </summary>
Public Class clsAudioManager

    Private Class clsChannel
        Public num As Integer
        Public ifc As Audio.clsAudioIfc
        Public pri As Audio.enPriority
        Public unerasable As Boolean
        Public SpeakVolumeChanges As Boolean
        Public cookie As Object
    End Class

    Private Channels As New List(Of clsChannel)
    Private Active As clsChannel = Nothing
    Private LastNum As Integer = 0
    Private Scheduling As Boolean = False

    ''' <summary>Returns the channel number (never 0). The channel may already be started on return.</summary>
    Public Function request(ByVal ifc As Audio.clsAudioIfc, ByVal priority As Audio.enPriority, ByVal unerasable As Boolean, _
                            ByVal SpeakVolumeChanges As Boolean, Optional ByVal cookie As Object = Nothing) As Integer
        SyncLock Channels
            Dim c As New clsChannel
            LastNum += 1
            c.num = LastNum : c.ifc = ifc : c.pri = priority : c.unerasable = unerasable
            c.SpeakVolumeChanges = SpeakVolumeChanges : c.cookie = cookie
            Channels.Add(c)
            schedule()
            Return c.num
        End SyncLock
    End Function

    ''' <summary>
    ''' complete: the channel is finished and leaves. Otherwise it only gave up the output (e.g. after
    ''' a pause or stop request while it was not playing) and waits for its turn.
    ''' </summary>
    Public Sub released(ByVal num As Integer, ByVal complete As Boolean)
        SyncLock Channels
            Dim c As clsChannel = Channels.Find(Function(x) x.num = num)
            If c Is Nothing Then Return
            If complete Then Channels.Remove(c)
            If c Is Active Then Active = Nothing
            schedule()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Ends every channel up to priority pri. Unerasable channels are kept unless alsoUnerasable is
    ''' set.
    ''' </summary>
    Public Sub kill(ByVal pri As Audio.enPriority, ByVal alsoUnerasable As Boolean)
        SyncLock Channels
            For Each c As clsChannel In Channels.FindAll(Function(x) x.pri <= pri AndAlso (alsoUnerasable OrElse Not x.unerasable))
                Channels.Remove(c)
                If c Is Active Then
                    Active = Nothing
                    c.ifc._stop(c.num)
                Else
                    c.ifc.note_del(c.num)
                End If
            Next
            schedule()
        End SyncLock
    End Sub

    Public Sub SetSpeakVolumeChanges(ByVal num As Integer, ByVal [on] As Boolean)
        SyncLock Channels
            Dim c As clsChannel = Channels.Find(Function(x) x.num = num)
            If c IsNot Nothing Then c.SpeakVolumeChanges = [on]
        End SyncLock
    End Sub

    ''' <summary>False while the playing channel wants no spoken volume changes (e.g. music).</summary>
    Public Function SpeakVolumeChanges() As Boolean
        SyncLock Channels
            Return Active Is Nothing OrElse Active.SpeakVolumeChanges
        End SyncLock
    End Function

    ''' <summary>The device may lose its volume in a suspend; it is set again and the queue goes on.</summary>
    Public Sub init_after_suspend()
        SyncLock Channels
            Audio.Mixer.init()
            schedule()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Gives the output to the best channel. Handlers may release channels while they are paused or
    ''' started, so the choice is made again until it holds.
    ''' </summary>
    Private Sub schedule()
        If Scheduling Then Return
        Scheduling = True
        Try
            Do
                Dim best As clsChannel = Nothing
                For Each c As clsChannel In Channels
                    If best Is Nothing OrElse c.pri > best.pri Then best = c
                Next
                If best Is Active Then Exit Do
                If Active IsNot Nothing Then
                    Dim old As clsChannel = Active
                    Active = Nothing
                    old.ifc.pause(old.num)
                Else
                    Active = best
                    best.ifc.start(best.num)
                End If
            Loop
        Finally
            Scheduling = False
        End Try
    End Sub
End Class

''' <summary>
''' A silent channel of the audio manager: it holds the output for a time, e.g. between two sounds.
''' Its end comes from a thread timer, like the end of a sound from the player.
''' </summary>
Public Class clsAudioPause
    Private WithEvents ifc As New Audio.clsAudioIfc
    Private Tmr As New Threading.Timer(AddressOf Tmr_Tick)
    Private Items As New List(Of clsItem)
    Private Running As clsItem = Nothing

    Private Class clsItem
        Public num, time As Integer
        Public finished As Audio.Callback
        Public cookie As Object
    End Class

    Public Sub pause(ByVal time As Integer, ByVal finished As Audio.Callback, ByVal unerasable As Boolean, ByVal cookie As Object)
        Dim it As New clsItem
        it.time = time : it.finished = finished : it.cookie = cookie
        SyncLock Items
            Items.Add(it)
        End SyncLock
        Dim n As Integer = ifc.request(Audio.enPriority.NORMAL, unerasable, True, it)
        SyncLock Items
            If it.num = 0 Then it.num = n
        End SyncLock
    End Sub

    ''' <summary>An item that starts during its own request has no number yet and takes this one.</summary>
    Private Function get_item(ByVal num As Integer) As clsItem
        Dim it As clsItem = Items.Find(Function(x) x.num = num)
        If it Is Nothing Then it = Items.Find(Function(x) x.num = 0)
        If it IsNot Nothing Then it.num = num
        Return it
    End Function

    Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
        SyncLock Items
            Running = get_item(num)
            If Running IsNot Nothing Then Tmr.Change(Math.Max(1, Running.time), Threading.Timeout.Infinite) : Return
        End SyncLock
        ifc.released(num, True)
    End Sub

    ''' <summary>An interrupted pause gives up the output and starts again from the beginning later.</summary>
    Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
        StopRunning(num, False)
        ifc.released(num, False)
    End Sub

    Private Sub ifc_StopAud(ByVal num As Integer) Handles ifc.StopAud
        StopRunning(num, True)
    End Sub

    Private Sub ifc_note_delete(ByVal num As Integer) Handles ifc.note_delete
        StopRunning(num, True)
    End Sub

    Private Sub StopRunning(ByVal num As Integer, ByVal remove As Boolean)
        SyncLock Items
            If Running IsNot Nothing AndAlso Running.num = num Then
                Tmr.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                Running = Nothing
            End If
            If remove Then Items.RemoveAll(Function(x) x.num = num)
        End SyncLock
    End Sub

    Private Sub Tmr_Tick(ByVal state As Object)
        Dim it As clsItem
        SyncLock Items
            it = Running
            If it Is Nothing Then Return
            Running = Nothing
            Items.Remove(it)
        End SyncLock
        ifc.released(it.num, True)
        If it.finished IsNot Nothing Then it.finished(it.cookie)
    End Sub
End Class

''' <summary>The signal sounds: each enBeep plays Beep\&lt;name&gt;.wav, e.g. Beep\timalarm.wav.</summary>
Public Class clsAudioBeep
    Private sp As New Audio.SoundPlayer(Audio.enPriority.NORMAL)

    Public Sub beep(ByVal typ As Audio.enBeep, ByVal unerasable As Boolean)
        play(Strings.Pathes.Beep & "\" & typ.ToString() & ".wav", unerasable)
    End Sub

    Public Sub play(ByVal file As String, ByVal unerasable As Boolean)
        sp.play(file, unerasable)
    End Sub
End Class
