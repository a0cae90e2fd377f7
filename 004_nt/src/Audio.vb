' Provides the program's shared audio front end: settings, volume mixing, bass and treble setup,
' beeps, pauses, a busy flag, and MP3, sound-file and external players. Each player owns a
' clsAudioIfc, which hands itself to the shared Manager when it asks for a channel number. Manager
' then calls back through that interface to start, pause, stop or set volume, and the player
' reports back with released. init must run first, because the pause, beep and player code reach
' Manager, the settings and the pa and bp helpers.
Imports System.Threading

Public Class Audio
    ''' <summary>
    ''' Created in init and used by every player; stays Nothing until init runs.
    ''' </summary>
    Friend Shared Manager As clsAudioManager
    ''' <summary>
    ''' Passed to FormReader to read and write Pronto.xml. The members are Shared, so code reads
    ''' them through AudioSettings instead of through this instance.
    ''' </summary>
    Friend Shared AudSett As AudioSettings
    Friend Class AudioSettings
        Public Shared VibrationEnabled As Boolean = True
        ''' <summary>
        ''' Read and written through this instance by FormReader along with the other settings.
        ''' </summary>
        Public Shared ReadingVoice_RateShiftContRead As Integer

        ''' <summary>
        ''' 0-100. 0=mute
        ''' </summary>
        Public Shared MasterVolume As Integer = 75
        ''' <summary>
        ''' 0-100. 0=mute
        ''' </summary>
        Public Shared MP3Volume As Integer = 50
        ''' <summary>
        ''' -10..+10 0=center
        ''' </summary>
        Public Shared MP3Balance As Integer = 0

        ''' <summary>
        ''' Kept in 0..3 by SetCodec_BassTreble, which multiplies it by 5 before passing it to the
        ''' codec.
        ''' </summary>
        Public Shared BassBoost As Integer = 0
        ''' <summary>
        ''' 0..3
        ''' </summary>
        Public Shared TrebleBoost As Integer = 0

    End Class
    ''' <summary>
    ''' Order matters: Manager must exist before anything asks for a channel, and settings must be
    ''' loaded before Mixer.init and the codec setup read them. SaveSettings at the end writes back
    ''' any values clamped on the way.
    ''' </summary>
    Friend Shared Sub init()
        Manager = New clsAudioManager()
        AudSett = New AudioSettings()
        FormReader.ReadUserData(AudSett, "Pronto.xml", "")

        ' Created after Manager because beep and pause pass their requests through these helpers.
        pa = New clsAudioPause()
        bp = New clsAudioBeep()

        ' Pushes the loaded master volume out to the device.
        Mixer.init()

        ' Clamps the stored bass and treble values in place, so the save that follows writes the
        ' corrected values.
        SetCodec_BassTreble()
        SaveSettings()
    End Sub
    Friend Shared Sub SaveSettings()
        FormReader.WriteUserData(AudSett, "Pronto.xml", "")
    End Sub

#Region "mixer"
    ''' <summary>
    ''' mixing audio devices
    ''' </summary>
    Public Class Mixer
        ''' <summary>
        ''' Raised only by the MP3Volume setter, and only when the clamped value differs from the
        ''' stored one.
        ''' </summary>
        Shared Event OnMP3VolumeChanged(ByVal volume As Integer)
        Public Shared Property MasterVolume() As Integer
            Get
                Return AudioSettings.MasterVolume
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > 100 Then value = 100
                If value <> AudioSettings.MasterVolume Then
                    AudioSettings.MasterVolume = value
                    If Config.DeviceHasVolumeControl = False Then
                        ProntoLib2.Utilities.MasterVolume = value
                    End If
                End If
            End Set
        End Property
        Public Shared Property MP3Volume() As Integer
            Get
                Return AudioSettings.MP3Volume
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > 100 Then value = 100
                If value <> AudioSettings.MP3Volume Then
                    AudioSettings.MP3Volume = value
                    RaiseEvent OnMP3VolumeChanged(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The setter ignores unchanged values, so setting 0 and then the stored value forces a
        ''' real write. For example, a stored 75 writes 0 and then 75. A stored 0 writes nothing,
        ''' because both assignments match the stored value.
        ''' </summary>
        Friend Shared Sub init()
            Dim hmv As Integer = Mixer.MasterVolume
            Mixer.MasterVolume = 0
            Mixer.MasterVolume = hmv
        End Sub

    End Class
#End Region

#Region "speech"
    ''' <summary>
    ''' Asks Manager to end audio at NORMAL priority.
    ''' </summary>
    Public Shared Sub ShutUp()
        Manager.kill(enPriority.NORMAL, False)
    End Sub

    ''' <summary>
    ''' Both settings are clamped to 0..3 before use. Bass is scaled by 5, so a setting of 2 gives
    ''' the codec 10. Treble is passed unscaled. The codec is always switched to SpeakerPhone mode
    ''' here.
    ''' </summary>
    Friend Shared Sub SetCodec_BassTreble()
        Limit(AudioSettings.BassBoost, 0, 3)
        Limit(AudioSettings.TrebleBoost, 0, 3)
        With Globals.Codec
            .Mode = ProntoLib2.Codec.CodecModes.SpeakerPhone
            .BassBoost = AudioSettings.BassBoost * 5
            .TrebleBoost = AudioSettings.TrebleBoost
        End With
    End Sub
    ''' <summary>
    ''' Takes the value ByRef, so passing a Shared settings field writes the clamped value back into
    ''' that field.
    ''' </summary>
    Private Shared Sub Limit(ByRef value As Integer, ByVal min As Integer, ByVal max As Integer)
        If value < min Then value = min
        If value > max Then value = max
    End Sub
#End Region

#Region "beep"
    Private Shared bp As clsAudioBeep
    ''' <summary>
    ''' Asks for a 100 ms pause first and then the beep, both with the same unerasable flag, so
    ''' Manager receives the pause request before the beep request.
    ''' </summary>
    Public Shared Sub beep(ByVal typ As enBeep, Optional ByVal unerasable As Boolean = False)
        pa.pause(100, Nothing, unerasable, Nothing)
        bp.beep(typ, unerasable)
    End Sub
    ''' <summary>
    ''' Passes the file straight to the beep helper; the name alone does not select wav or mp3
    ''' handling here.
    ''' </summary>
    Public Shared Sub play_wav_or_mp3(ByVal filepath As String, Optional ByVal unerasable As Boolean = False)
        bp.play(filepath, unerasable)
    End Sub
#End Region

#Region "Busy Beep"
    ''' <summary>
    ''' Shared state for the busy indicator. BusyBeep_running and BusyBeep_IsStartup decide which
    ''' stop call is allowed to clear it.
    ''' </summary>
    Shared BusyBeep_thr As Thread
    Shared BusyBeep_running As Boolean = False
    Shared BusyBeep_SoundFile As String = ""
    Shared WithEvents BusyBeepSP As New ProntoLib2.SoundPlayer
    Shared BusyBeep_IsStartup As Boolean = False

    ''' <summary>
    ''' Ignored while already running, so a second start cannot change the sound file or the startup
    ''' flag. A non-startup start also starts the Braille busy indicator. The file path is the beep
    ''' folder plus SoundFileName. The priority argument is not read in the shown code.
    ''' </summary>
    Public Shared Sub BusyBeep_Start(ByVal priority As System.Threading.ThreadPriority, Optional ByVal SoundFileName As String = "Progress.wav", Optional ByVal IsStartUp As Boolean = False)
        If Not BusyBeep_running Then
            If Not IsStartUp Then nt.Braille.Busy.start("")
            BusyBeep_SoundFile = Strings.Pathes.Beep & "\" & SoundFileName
            BusyBeep_running = True
            BusyBeep_IsStartup = IsStartUp
        End If
    End Sub
    ''' <summary>
    ''' A non-startup busy state is cleared by any stop call. A startup busy state is cleared only
    ''' by a stop with IsStartUp True. For example, after BusyBeep_Start(..., IsStartUp:=True),
    ''' BusyBeep_Stop() gives Not True OrElse False, which is False, so the state stays running.
    ''' </summary>
    Public Shared Sub BusyBeep_Stop(Optional ByVal IsStartUp As Boolean = False)
        If BusyBeep_running Then
            If Not BusyBeep_IsStartup OrElse IsStartUp Then
                If Not BusyBeep_IsStartup Then nt.Braille.Busy.stop()
                BusyBeep_running = False
            End If
        End If
    End Sub
    Friend Shared Function BusyBeep_IsRunning() As Boolean
        Return BusyBeep_running
    End Function

#End Region

#Region "clsPause"
    ''' <summary>
    ''' Created in init; both pause and beep send their requests through it.
    ''' </summary>
    Private Shared WithEvents pa As clsAudioPause
    ''' <summary>
    ''' Pauses an already started thread for the specified amount of milliseconds
    ''' </summary>
    ''' <param name="time">milliseconds</param>
    ''' <param name="CallbackCookie">return value of callback</param>
    Public Shared Sub pause(ByVal time As Integer, Optional ByVal finished As Callback = Nothing, Optional ByVal CallbackCookie As Object = Nothing)
        ' Ordinary pauses are always requested as erasable. The optional callback and cookie are
        ' handed on unchanged.
        pa.pause(time, finished, False, CallbackCookie)
    End Sub
    ''' <summary>
    ''' Used for sounds and pause
    ''' </summary>
    ''' <param name="cookie">return value</param>
    Public Delegate Sub Callback(ByVal cookie As Object)
#End Region

#Region "mp3"
    ''' <summary>
    ''' Queues MP3 files on the shared Manager. Each file gets a clsMP3Data entry, and Manager
    ''' decides when it starts, pauses or stops through ifc events. The actual playback is done by
    ''' the Mp3PlayerEx instance, and its state events are translated back into this class's events.
    ''' </summary>
    Public Class MP3Player
        Public Enum MP3Technology
            DIRECTSHOW
            XAUDIO
        End Enum
        Public Enum enMP3Status
            free
            playing
            paused
        End Enum
        Public Enum enMP3PlayerError
            CannotStartPlayback
        End Enum
        Public Class Info
            Public Bitrate As Integer
            Public Channels As Integer
            Public Duration As Integer
            Public Frequency As Integer
        End Class
        Friend Sub init()
        End Sub
        Public Event OnStatusChanged(ByVal status As enMP3Status)
        Public Event OnTimecode(ByVal ElapsedSeconds As Integer, ByVal TotalSeconds As Integer)
        Public Event OnInfoAvailable(ByVal Info As Info)
        Public Event OnPlayerError(ByVal err As enMP3PlayerError)

        ''' <summary>
        ''' Subscribes to the shared Mixer event on construction; this instance never removes the
        ''' handler.
        ''' </summary>
        Public Sub New(ByVal technology As MP3Technology, Optional ByVal priority As enPriority = enPriority.BACKGROUND)
            pri = priority
            AddHandler Mixer.OnMP3VolumeChanged, AddressOf Mixer_OnMP3VolumeChanged
        End Sub

        ''' <summary>
        ''' The entry is listed with num 0 before the request. If Manager raises StartAud before
        ''' request returns, get_data can still find the entry by claiming the first num-0 entry.
        ''' The returned number is then stored on the entry.
        ''' </summary>
        Public Sub play(ByVal fname As String, Optional ByVal unerasable As Boolean = False)
            Dim data As New clsMP3Data(fname, 0)
            dataList.Add(data)
            data.num = ifc.request(pri, unerasable, False, data)
        End Sub
        ''' <summary>
        ''' These go straight to the player and bypass Manager. A stop still ends up releasing the
        ''' channel through the eMP3Stop handler.
        ''' </summary>
        Public Sub [stop]()
            mp3.Stop()
        End Sub
        Public Sub pause()
            mp3.Pause()
        End Sub
        Public Sub [resume]()
            mp3.Resume()
        End Sub
        Public Sub seek(ByVal sec As Integer)
            mp3.SeekToTime(sec)
        End Sub
        Public Function status() As enMP3Status
            Return _status
        End Function
        ''' <summary>
        ''' Clamps to the player's reported range and saves the result to AudioSettings.MP3Balance
        ''' before applying it.
        ''' </summary>
        Public Property balance() As Integer
            Get
                Return mp3.Balance
            End Get
            Set(ByVal value As Integer)
                Dim r As VarioLib.Mp3PlayerEx.Range = mp3.BalanceRange
                If value > r.nMax Then value = r.nMax
                If value < r.nMin Then value = r.nMin
                AudioSettings.MP3Balance = value
                mp3.Balance = value
            End Set
        End Property
        Public Property volume() As Integer
            Get
                Return mp3.Volume
            End Get
            Set(ByVal value As Integer)
                Dim r As VarioLib.Mp3PlayerEx.Range = mp3.VolumeRange
                If value > r.nMax Then value = r.nMax
                If value < r.nMin Then value = r.nMin
                AudioSettings.MP3Volume = value
                mp3.Volume = value
            End Set
        End Property

        Public Property EqualizerEnabled As Boolean
            Get
                Return mp3.Eq
            End Get
            Set(value As Boolean)
                mp3.Eq = value
            End Set
        End Property
        Public Sub SetEqualizerBands(ByVal v As Integer())
            Me.mp3.SetEqBands(v)
        End Sub


#Region "private"
        Dim WithEvents ifc As New clsAudioIfc
        ''' <summary>
        ''' Entries waiting for or holding a channel, in request order.
        ''' </summary>
        Dim dataList As New ArrayList
        ''' <summary>
        ''' Channel number currently handed to the player; 0 means none.
        ''' </summary>
        Dim is_playing_num As Integer = 0
        Dim pri As enPriority
        Dim WithEvents mp3 As New VarioLib.Mp3PlayerEx
        Dim _status As enMP3Status

#Region "data"
        Private Class clsMP3Data
            Public num As Integer
            Public fname As String
            Public paused As Boolean
            Public Sub New(ByVal fname As String, ByVal num As Integer)
                Me.fname = fname
                Me.num = num
                Me.paused = False
            End Sub
        End Class
        ''' <summary>
        ''' An exact num match wins. Otherwise the first entry whose num is still 0, meaning its
        ''' request has not returned yet, is claimed and given num. Returns Nothing when neither
        ''' exists.
        ''' </summary>
        Private Function get_data(ByVal num As Integer) As clsMP3Data
            Dim data As clsMP3Data
            For Each data In dataList
                If data.num = num Then Return data
            Next
            For Each data In dataList
                If data.num = 0 Then
                    data.num = num : Return data
                End If
            Next
            Return Nothing
        End Function
#End Region

#Region "ifc"
        ''' <summary>
        ''' An unknown number is released as complete so Manager can drop it. Entries before the
        ''' started one are removed, so requests queued earlier and never started are discarded:
        ''' with [A, B, C] and C starting, only [C] remains. A paused entry resumes instead of
        ''' restarting the file.
        ''' </summary>
        Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
            Dim data As clsMP3Data = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            Dim i As Integer = dataList.IndexOf(data)
            dataList.RemoveRange(0, i)
            is_playing_num = data.num
            If data.paused Then
                mp3.Resume() : data.paused = False
            Else
                mp3.Play(data.fname)
            End If
        End Sub
        ''' <summary>
        ''' Only the entry that is currently playing is paused and marked. For any other entry,
        ''' released(num, False) tells Manager it was not playing, without marking it complete.
        ''' </summary>
        Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
            Dim data As clsMP3Data = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            If num = is_playing_num Then
                mp3.Pause()
                data.paused = True
            Else
                ifc.released(num, False)
            End If
        End Sub
        ''' <summary>
        ''' For the current entry, only the player is stopped here; the eMP3Stop handler then
        ''' removes the entry and releases the channel.
        ''' </summary>
        Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
            Dim data As clsMP3Data = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            If num = is_playing_num Then
                mp3.Stop()
            Else
                ifc.released(num, False)
            End If
        End Sub
        Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
        End Sub
#End Region

#Region "Mixer"
        Private Sub Mixer_OnMP3VolumeChanged(ByVal volume As Integer)
        End Sub
#End Region

#Region "Mp3"
        Private Sub mp3_OnPlayerError(ByVal err As VarioLib.Mp3PlayerEx.PlayerError) Handles mp3.OnPlayerError
            RaiseEvent OnPlayerError(err)
        End Sub
        ''' <summary>
        ''' Keeps _status, the entry list and Manager in step with the player's state changes.
        ''' </summary>
        Private Sub mp3_OnStateChanged(ByVal nState As VarioLib.Mp3PlayerEx.PlayerState) Handles mp3.OnStateChanged
            Dim data As clsMP3Data

            Select Case nState
                Case Is = VarioLib.Mp3PlayerEx.PlayerState.eMP3Play
                    _status = enMP3Status.playing
                    ' Playing is reported to Manager with SpeakVolumeChanges False for this
                    ' channel.
                    Manager.SetSpeakVolumeChanges(is_playing_num, False)
                    RaiseEvent OnStatusChanged(_status)


                Case Is = VarioLib.Mp3PlayerEx.PlayerState.eMP3Pause
                    If is_playing_num <> 0 Then
                        data = get_data(is_playing_num)
                        If Not data Is Nothing Then
                            data.paused = True
                            ' A pause is reported with SpeakVolumeChanges True, and the entry is
                            ' marked so the next StartAud resumes instead of restarting.
                            Manager.SetSpeakVolumeChanges(is_playing_num, True)
                        End If
                    End If
                    _status = enMP3Status.paused
                    RaiseEvent OnStatusChanged(_status)

                Case Is = VarioLib.Mp3PlayerEx.PlayerState.eMP3Stop
                    ' The number is copied first because is_playing_num is cleared before release.
                    ' Listeners see free before Manager is told the channel is complete. A stop
                    ' with no current channel only updates the status.
                    Dim n As Integer = is_playing_num
                    If n <> 0 Then
                        data = get_data(n)
                        If Not data Is Nothing Then
                            dataList.Remove(data)
                        End If
                        is_playing_num = 0
                        _status = enMP3Status.free
                        RaiseEvent OnStatusChanged(_status)
                        ifc.released(n, True)
                    Else
                        _status = enMP3Status.free
                        RaiseEvent OnStatusChanged(_status)
                    End If

            End Select
        End Sub
        ''' <summary>
        ''' Copies the player's info fields into the public Info type, so callers never see the
        ''' Mp3PlayerEx type.
        ''' </summary>
        Private Sub mp3_OnInfoAvailable(ByVal oInfo As VarioLib.Mp3PlayerEx.Info) Handles mp3.OnInfoAvailable
            Dim i As New Info
            i.Bitrate = oInfo.nBitrate
            i.Channels = oInfo.nChannels
            i.Duration = oInfo.nDuration
            i.Frequency = oInfo.nFrequency
            RaiseEvent OnInfoAvailable(i)
        End Sub
        Private Sub mp3_OnTimeCode(ByVal nSecs As Integer, ByVal nTime As Integer) Handles mp3.OnTimeCode
            RaiseEvent OnTimecode(nSecs, nTime)
        End Sub

#End Region
#End Region
    End Class
#End Region

#Region "SoundPlayer"
    ''' <summary>
    ''' Same queue-and-channel pattern as MP3Player, but driven by ProntoLib2.SoundPlayer events. It
    ''' adds a separate resume event, and playback completion ends the channel.
    ''' </summary>
    Public Class SoundPlayer
        Public Enum enSPStatus
            free
            playing
            paused
        End Enum
        Public Event OnStatusChanged(ByVal status As enSPStatus)
        Public Event OnTimecode(ByVal ElapsedSeconds As Integer, ByVal TotalSeconds As Integer)

        ''' <summary>
        ''' Unlike MP3Player, no Mixer handler is added, so Mixer volume changes do not reach this
        ''' player.
        ''' </summary>
        Public Sub New(Optional ByVal priority As enPriority = enPriority.BACKGROUND)
            pri = priority
        End Sub

        ''' <summary>
        ''' Adds the entry with num 0 before requesting, for the same reason as MP3Player.play, so a
        ''' StartAud raised during the request can claim it through get_data.
        ''' </summary>
        Public Sub play(ByVal fname As String, Optional ByVal unerasable As Boolean = False)
            Dim data As New clsSPData(fname, 0)
            dataList.Add(data)
            data.num = ifc.request(pri, unerasable, False, data)
        End Sub
        Public Sub [stop]()
            sp.Stop()
        End Sub
        Public Sub pause()
            sp.pause()
        End Sub
        Public Sub [resume]()
            sp.Resume()
        End Sub
        Public Function status() As enSPStatus
            Return _status
        End Function
        ''' <summary>
        ''' Clamps to 0..100 before passing it on; 150.5 becomes 100. Unlike MP3Player.volume,
        ''' nothing is written to AudioSettings.
        ''' </summary>
        Public Property volume() As Double
            Get
                Return sp.Volume
            End Get
            Set(ByVal value As Double)
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                sp.Volume = value
            End Set
        End Property


#Region "private"
        Private WithEvents ifc As New clsAudioIfc
        Private dataList As New ArrayList
        Private is_playing_num As Integer = 0
        Private pri As enPriority
        ''' <summary>
        ''' For intern Beeps
        ''' </summary>
        Private WithEvents sp As New ProntoLib2.SoundPlayer
        Private _status As enSPStatus

#Region "Data"
        Private Class clsSPData
            Public num As Integer
            Public fname As String
            Public paused As Boolean
            Public Sub New(ByVal fname As String, ByVal num As Integer)
                Me.fname = fname
                Me.num = num
                Me.paused = False
            End Sub
        End Class
        ''' <summary>
        ''' finds data including num; find first data with num = 0 and sets it
        ''' </summary>
        Private Function get_data(ByVal num As Integer) As clsSPData
            Dim data As clsSPData
            For Each data In dataList
                If data.num = num Then Return data
            Next
            For Each data In dataList
                If data.num = 0 Then
                    data.num = num : Return data
                End If
            Next
            Return Nothing
        End Function
#End Region

#Region "ifc"

        ''' <summary>
        ''' Entries queued before the started one are dropped. A paused entry resumes, and any other
        ''' entry plays its file from the start.
        ''' </summary>
        Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
            Dim data As clsSPData = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            Dim i As Integer = dataList.IndexOf(data)
            dataList.RemoveRange(0, i)
            is_playing_num = data.num
            If data.paused Then
                sp.Resume() : data.paused = False
            Else
                sp.Play(data.fname)
            End If
        End Sub

        ''' <summary>
        ''' Only the current entry is paused; any other number is handed back with released(num,
        ''' False).
        ''' </summary>
        Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
            Dim data As clsSPData = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            If num = is_playing_num Then
                sp.pause()
                data.paused = True
            Else
                ifc.released(num, False)
            End If

        End Sub

        ''' <summary>
        ''' Stopping the current entry relies on the completion or stop events of the underlying
        ''' player to release it; other numbers are released as not complete.
        ''' </summary>
        Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
            Dim data As clsSPData = get_data(num)
            If data Is Nothing Then
                ifc.released(num, True) : Return
            End If
            If num = is_playing_num Then
                sp.Stop()
            Else
                ifc.released(num, False)
            End If
        End Sub
        Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
        End Sub
#End Region

#Region "SoundPlayer"

        ''' <summary>
        ''' Start and resume both tell Manager that this channel's speak volume does not change.
        ''' </summary>
        Private Sub sp_OnPlayBegin() Handles sp.OnPlayBegin
            _status = enSPStatus.playing
            Manager.SetSpeakVolumeChanges(is_playing_num, False)
            RaiseEvent OnStatusChanged(_status)
        End Sub
        ''' <summary>
        ''' Marks the current entry paused and reports SpeakVolumeChanges True for its channel.
        ''' </summary>
        Private Sub sp_OnPaused() Handles sp.OnPaused
            If is_playing_num <> 0 Then
                Dim data As clsSPData = get_data(is_playing_num)
                If Not data Is Nothing Then
                    data.paused = True
                    Manager.SetSpeakVolumeChanges(is_playing_num, True)
                End If
            End If
            _status = enSPStatus.paused
            RaiseEvent OnStatusChanged(_status)
        End Sub

        Private Sub sp_OnResume() Handles sp.OnResume
            _status = enSPStatus.playing
            Manager.SetSpeakVolumeChanges(is_playing_num, False)
            RaiseEvent OnStatusChanged(_status)
        End Sub

        ''' <summary>
        ''' The number is copied, the entry removed and the state reset before releasing, so a new
        ''' StartAud raised during release finds a clean state.
        ''' </summary>
        Private Sub sp_OnPlayComplete() Handles sp.OnPlayComplete
            Dim n As Integer = is_playing_num
            If n <> 0 Then
                Dim data As clsSPData = get_data(n)
                If Not data Is Nothing Then
                    dataList.Remove(data)
                End If
                is_playing_num = 0
                _status = enSPStatus.free
                RaiseEvent OnStatusChanged(_status)
                ifc.released(n, True)
            Else
                _status = enSPStatus.free
                RaiseEvent OnStatusChanged(_status)
            End If
        End Sub

        Private Sub sp_OnPlayProgress(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer) Handles sp.OnPlaybackProgress
            RaiseEvent OnTimecode(ElapsedTime, MaxTime)
        End Sub
#End Region
#End Region
    End Class
#End Region

#Region "external"
    ''' <summary>
    ''' Lets code outside this class hold a Manager channel and hear Manager's start, pause, stop
    ''' and volume commands as plain events, with no file queue.
    ''' </summary>
    Public Class ExternalSound
        Public Event StartRequested()
        Public Event StopRequested()
        Public Event PauseRequested()
        Public Event SetVolumeRequested(ByVal vol As Integer)

        Public Sub New(Optional ByVal priority As enPriority = enPriority.BACKGROUND)
            pri = priority
        End Sub

        ''' <summary>
        ''' Requests an unerasable channel once; repeated calls while on do nothing. The returned
        ''' number is kept for TurnOff.
        ''' </summary>
        Public Sub TurnOn()
            If Not is_on Then
                is_on = True
                channel = ifc.request(pri, True, False, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Releases the held channel as complete only if it is on. The stored number is not reset
        ''' to 0.
        ''' </summary>
        Public Sub TurnOff()
            If is_on Then
                ifc.released(channel, True)
                is_on = False
            End If
        End Sub

#Region "private"
        WithEvents ifc As New clsAudioIfc
        Dim is_on As Boolean = False
        Dim pri As enPriority
        Dim channel As Integer = 0

#Region "ifc"
        ''' <summary>
        ''' The channel number is dropped; listeners only learn what was requested.
        ''' </summary>
        Private Sub ifc_StartAud(ByVal num As Integer) Handles ifc.StartAud
            RaiseEvent StartRequested()
        End Sub

        Private Sub ifc_PauseAud(ByVal num As Integer) Handles ifc.PauseAud
            RaiseEvent PauseRequested()
        End Sub

        Private Sub ifc_StopAudio(ByVal num As Integer) Handles ifc.StopAud
            RaiseEvent StopRequested()
        End Sub

        Private Sub ifc_SetVolume(ByVal num As Integer, ByVal vol As Integer) Handles ifc.SetVolume
            RaiseEvent SetVolumeRequested(vol)
        End Sub
#End Region
#End Region

    End Class
#End Region


#Region "audio interface"
    ''' <summary>
    ''' This class is used for a common interface for pause, set_vol, and audio
    ''' </summary>
    Public Class clsAudioIfc
        Public Event StartAud(ByVal num As Integer)
        Public Event PauseAud(ByVal num As Integer)
        Public Event StopAud(ByVal num As Integer)
        Public Event SetVolume(ByVal num As Integer, ByVal vol As Integer)
        Public Event note_delete(ByVal num As Integer)

        Public Function request(ByVal priority As enPriority, ByVal unerasable As Boolean, ByVal SpeakVolumeChanges As Boolean, _
                   Optional ByVal cookie As Object = Nothing) As Integer
            ' The cookie goes to Manager unchanged; the players pass their data entry here.
            Return Manager.request(Me, priority, unerasable, SpeakVolumeChanges, cookie)
        End Function
        ''' <summary>
        ''' complete True marks the channel finished; False is used when a pause or stop hit an
        ''' entry that was not playing.
        ''' </summary>
        Public Sub released(ByVal num As Integer, ByVal complete As Boolean)
            Manager.released(num, complete)
        End Sub

        ''' <summary>
        ''' Called by Manager and raised to whichever owner handles these events.
        ''' </summary>
        Friend Sub start(ByVal num As Integer)
            RaiseEvent StartAud(num)
        End Sub
        Friend Sub pause(ByVal num As Integer)
            RaiseEvent PauseAud(num)
        End Sub
        Friend Sub _stop(ByVal num As Integer)
            RaiseEvent StopAud(num)
        End Sub
        Friend Sub SetVol(ByVal num As Integer, ByVal vol As Integer)
            RaiseEvent SetVolume(num, vol)
        End Sub
        Friend Sub note_del(ByVal num As Integer)
            RaiseEvent note_delete(num)
        End Sub
    End Class
#End Region

#Region "enums"
    Public Enum enBeep
        ok = 0
        err = 1
        switchon = 2
        switchoff = 3
        calalarm = 4
        timalarm = 5
        timer = 6
        chargeing = 7
        busy = 8
        finished = 9
        CapsLock = 10
        CapslockOn = 11
        CapslockOff = 12
        CapslockOnWarning = 13
    End Enum
    ''' <summary>
    ''' Explicit values with gaps: BACKGROUND 0, NORMAL 5, HIGHEST 10. BACKGROUND is the default for
    ''' each player constructor.
    ''' </summary>
    Public Enum enPriority
        BACKGROUND = 0
        NORMAL = 5
        HIGHEST = 10
    End Enum
#End Region

End Class
