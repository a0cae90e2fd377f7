' Keeps four alarms, shows them as buttons that open an edit dialog, and registers their firings
' with nt.AlarmManager. MyNew builds default clsAlarmData entries, overlays the stored values from
' Timers.xml and then schedules each alarm; every saved edit and every firing leads back to
' set_alarmtimes, which replaces all registrations at once. On_Alarm counts repeats per alarm in
' ReminderPending, ShowAlarmMessages plays sound or vibration and shows one combined message, and
' OnMsgBox_done reschedules once that message closes. AlarmMessageCurrentlyShown blocks suspend
' while the message is up.
Partial Public Class Alarms

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        MyNew()
    End Sub

#Region " declarations "
    Dim WithEvents FormReader As nt.FormReader, AppManager As nt.AppManager
    ''' <summary>
    ''' Exactly four entries, indices 0 to 3, matched to BT_Alarm1 to BT_Alarm4 and to the settings
    ''' keys AlarmData_1 to AlarmData_4.
    ''' </summary>
    Private AlarmData(3) As clsAlarmData, str As Alarms_Strings
    ''' <summary>
    ''' LastAlarmedTime is the reference time kept while a message is open; OnMsgBox_done passes it
    ''' to set_alarmtimes.
    ''' </summary>
    Private LastAlarmedTime As Date, AlarmMessageCurrentlyShown As Boolean = False
    Dim FormAlarmEdit As AlarmEdit
#End Region
#Region " form "
    Public Sub MyNew()
        str = New Alarms_Strings

        AppManager = New nt.AppManager(Me)
        AppManager.AddMenuItem(Text, nt.AppManager.MenuSection.Apps, 1000)

        FormReader = New nt.FormReader(Me, True)
        With FormReader
            .LocalizeControls("Timers.xml", Nothing)
            .SetDefaultButton(BT_OK)
            ' BT_OK is both default and cancel button, so both end in BtOK_Click, which only hides
            ' the form and leaves the registered alarms in place.
            .SetCancelButton(BT_OK)
            .LocalizeStrings(str, "Timers.xml", "")
        End With

        ' Defaults are built before LoadUserSettings so that stored data, where present,
        ' overwrites them.
        AlarmData(0) = New clsAlarmData(str.DefaultName & " 1", nt.Strings.Pathes.Beep & "\timalarm.wav")
        AlarmData(1) = New clsAlarmData(str.DefaultName & " 2", nt.Strings.Pathes.Beep & "\bell.wav")
        AlarmData(2) = New clsAlarmData(str.DefaultName & " 3", nt.Strings.Pathes.Beep & "\cock.wav")
        AlarmData(3) = New clsAlarmData(str.DefaultName & " 4", nt.Strings.Pathes.Beep & "\timalarm.wav")

        ' Scheduling must follow loading, because next_alarmtime reads mytime and daymask, which
        ' ReadStrings sets from the loaded strings.
        LoadUserSettings()
        set_alarmtimes(nt.DateTime.GetLocalTime)
    End Sub
    Friend Sub ShowMe()
        If Not Visible Then Show()
        BringToFront()
        Focus()
        FormReader.SetInitialFocus(BT_Alarm1)
    End Sub
#End Region
#Region " usersettings "
    Public Sub LoadUserSettings()
        For i = 0 To 3
            ' The key number is i + 1, so index 0 is stored as AlarmData_1.
            nt.FormReader.ReadUserData(AlarmData(i), "Timers.xml", "AlarmData_" & (i + 1).ToString)
            AlarmData(i).ReadStrings()
        Next
    End Sub
    Private Sub SaveUserSettings()
        For i = 0 To 3
            ' WriteStrings runs first so the persisted Time and ActiveOnWeekdays match the current
            ' mytime and daymask.
            AlarmData(i).WriteStrings()
            nt.FormReader.WriteUserData(AlarmData(i), "Timers.xml", "AlarmData_" & (i + 1).ToString)
        Next
    End Sub
#End Region
#Region " buttons "
    ''' <summary>
    ''' Fills the placeholders _NAME_, _TIME_ and _ACTIVE_ in the given label with the values of
    ''' alarm index; the active flag becomes Active_ON or Active_OFF.
    ''' </summary>
    Private Function GetButtonString(ByVal formatstring As String, ByVal index As Integer, ByVal brl As Boolean) As String
        Dim AlarmInfo As String

        With AlarmData(index)
            GetButtonString = formatstring
            If .Active Then AlarmInfo = str.Active_ON Else AlarmInfo = str.Active_OFF
            If brl Then
                ' In braille mode the placeholder and the value both go through Contract with the
                ' same arguments, so the search and the replacement are both made in contracted
                ' text.
                GetButtonString = GetButtonString.Replace(nt.BrailleCoding.BrailleServices.Contract("_NAME_", True, False, 0, -1), nt.BrailleCoding.BrailleServices.Contract(.Name, True, False, 0, -1))
                GetButtonString = GetButtonString.Replace(nt.BrailleCoding.BrailleServices.Contract("_TIME_", True, False, 0, -1), nt.BrailleCoding.BrailleServices.Contract(nt.DateTime.Time2HMStr(.mytime), True, False, 0, -1))
                GetButtonString = GetButtonString.Replace(nt.BrailleCoding.BrailleServices.Contract("_ACTIVE_", True, False, 0, -1), nt.BrailleCoding.BrailleServices.Contract(AlarmInfo, True, False, 0, -1))
            Else
                GetButtonString = GetButtonString.Replace("_NAME_", .Name)
                GetButtonString = GetButtonString.Replace("_TIME_", nt.DateTime.Time2HMStr(.mytime))
                GetButtonString = GetButtonString.Replace("_ACTIVE_", AlarmInfo)
            End If
        End With
    End Function

    Private Sub BtAlarm1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Alarm1.Click
        ShowEditWindow(0)
    End Sub
    Private Sub BtAlarm2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Alarm2.Click
        ShowEditWindow(1)
    End Sub
    Private Sub BtAlarm3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Alarm3.Click
        ShowEditWindow(2)
    End Sub
    Private Sub BtAlarm4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Alarm4.Click
        ShowEditWindow(3)
    End Sub
    Private Sub ShowEditWindow(ByVal index As Integer)
        ' One AlarmEdit instance is reused for all four alarms; On_edit_done receives its result.
        frmAlarmEdit().Show(AlarmData(index), AddressOf On_edit_done)
    End Sub
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
    End Sub
    Private Sub On_edit_done(ByVal result As System.Windows.Forms.DialogResult)
        ' Only OK saves all four alarms and rebuilds the schedule from now; any other result
        ' changes neither.
        If result = Windows.Forms.DialogResult.OK Then
            SaveUserSettings()
            set_alarmtimes(nt.DateTime.GetLocalTime)
        End If
    End Sub
#End Region
#Region " callbacks "
    Private Sub On_Alarm(ByVal alarm_items As nt.AlarmManager.clsAlarmItem())
        ' ref_date is one hour before now; firings older than that count as stale.
        Dim d As Date = Date.MinValue, alarm_data As clsAlarmData, ref_date As Date = nt.DateTime.GetLocalTime.AddHours(-1)

        For Each a As nt.AlarmManager.clsAlarmItem In alarm_items
            ' cookie is the clsAlarmData that set_alarmtimes handed to SetAlarm.
            alarm_data = CType(a.cookie, clsAlarmData)
            'reset reminder count if the last occurrence was more than an hour ago
            If a.time.CompareTo(ref_date) < 0 Then alarm_data.ReminderPending = 0 Else alarm_data.ReminderPending += 1
            'get time for next alarm generation
            If a.time.CompareTo(d) > 0 Then d = a.time
        Next
        ' d stays MinValue only when the list is empty.
        If d.CompareTo(Date.MinValue) > 0 Then
            ' If even the latest firing is over an hour old, every counter was reset above, so
            ' scheduling from ref_date gives each alarm its regular next occurrence and no message
            ' is shown.
            If d.CompareTo(ref_date) < 0 Then
                LastAlarmedTime = ref_date
                set_alarmtimes(ref_date)
            Else
                ' Example: an alarm at 07:00 fires on time and its count goes from 0 to 1, a
                ' message is shown, and rescheduling waits for OnMsgBox_done with LastAlarmedTime
                ' 07:00.
                If ShowAlarmMessages() Then
                    LastAlarmedTime = d
                Else
                    set_alarmtimes(d)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Collects every alarm whose ReminderPending is above zero, including alarms outside the
    ''' current firing batch, as a comma-separated list of name and time; returns True only if a
    ''' message was shown.
    ''' </summary>
    Private Function ShowAlarmMessages() As Boolean
        Dim a As clsAlarmData, alarms As String = ""

        For Each a In AlarmData
            With a
                If .ReminderPending > 0 Then
                    If alarms <> "" Then alarms &= ", "
                    alarms &= .Name & " " & nt.DateTime.Time2HMStr(.mytime)
                    If .SoundOn Then
                        ' A missing sound file falls back to DefaultSoundFile.
                        If System.IO.File.Exists(.SoundFile) Then nt.Audio.play_wav_or_mp3(.SoundFile, True) Else nt.Audio.play_wav_or_mp3(str.DefaultSoundFile, True)
                    End If
                    If .VibrationOn Then nt.Tools.Motor.Run(nt.Tools.Motor.AlarmPattern(.VibrationType))
                End If
            End With
        Next
        If alarms <> "" Then
            AlarmMessageCurrentlyShown = True
            nt.FormReader.UnobtrusiveMessage.Show(alarms, nt.StandardDialogs.MsgBox.enHintType.alarm, 0, AddressOf OnMsgBox_done, False)
            ShowAlarmMessages = True
        Else
            ShowAlarmMessages = False
        End If
    End Function
    Private Sub OnMsgBox_done(ByVal result As System.Windows.Forms.DialogResult)
        ' OK clears all counts, so the schedule returns to regular times; otherwise the counts
        ' stay and next_alarmtime sets a reminder 30 seconds after LastAlarmedTime.
        If result = Windows.Forms.DialogResult.OK Then
            For Each alarm_data As clsAlarmData In AlarmData
                alarm_data.ReminderPending = 0
            Next
        End If
        set_alarmtimes(LastAlarmedTime)
        AlarmMessageCurrentlyShown = False
    End Sub
#End Region
#Region " alarm generation "
    Private Sub set_alarmtimes(ByVal ref_date As Date)
        ' ClearAlarms drops all registrations for On_Alarm, so each call replaces the whole set
        ' inside one BeginUpdate/EndUpdate pair.
        nt.AlarmManager.BeginUpdate() : nt.AlarmManager.ClearAlarms(AddressOf On_Alarm)
        Dim d As Date
        For Each a As clsAlarmData In AlarmData
            ' This caps the repeats: after the 11th unconfirmed reminder the count returns to 0
            ' and the alarm moves to its regular next occurrence.
            If a.ReminderPending > 10 Then a.ReminderPending = 0
            d = a.next_alarmtime(ref_date)
            ' MaxValue marks an inactive alarm or one with no weekday; it is not registered.
            If d.CompareTo(Date.MaxValue) < 0 Then nt.AlarmManager.SetAlarm(d, AddressOf On_Alarm, a)
        Next
        nt.AlarmManager.EndUpdate()
    End Sub
#End Region
#Region " taskmanager stuff "
    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        ShowMe()
    End Sub
    Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
        ' Suspend is refused while an alarm message waits for the user.
        If AlarmMessageCurrentlyShown Then deny = True
    End Sub
    Private Sub AppManager_On_WakeUp() Handles AppManager.On_WakeUp
        AlarmMessageCurrentlyShown = False
    End Sub
#End Region
#Region " formreader events "
    Private Sub FormReader_ON_BrailleOut(ByVal C As nt.FormReader.clsControl, ByRef txt As String, ByRef label As String) Handles FormReader.ON_BrailleOut
        ' The placeholders are filled on every braille output, so the labels show current data
        ' without a change event.
        If C.C Is BT_Alarm1 Then label = GetButtonString(label, 0, True)
        If C.C Is BT_Alarm2 Then label = GetButtonString(label, 1, True)
        If C.C Is BT_Alarm3 Then label = GetButtonString(label, 2, True)
        If C.C Is BT_Alarm4 Then label = GetButtonString(label, 3, True)
        'with that we need no alarm change event
    End Sub
#End Region

    Private Function frmAlarmEdit() As AlarmEdit
        ' Created on first use and kept for later calls.
        If FormAlarmEdit Is Nothing Then FormAlarmEdit = New AlarmEdit
        Return FormAlarmEdit
    End Function

    ''' <summary>
    ''' These English defaults are overwritten by LocalizeStrings in MyNew.
    ''' </summary>
    Private Class Alarms_Strings
        Public Active_ON As String = "ON"
        Public Active_OFF As String = "OFF"
        Public DefaultName As String = "Alarm"
        Public DefaultSoundFile As String = nt.Strings.Pathes.Beep & "\timalarm.wav"
        Public Sp_Alarms As String = "alarms"
    End Class

End Class
