''' <summary>
''' Holds one alarm: a time of day, a weekday bit mask, an active flag and sound and vibration
''' settings. Time and ActiveOnWeekdays are the stored string forms, and ReadStrings and
''' WriteStrings convert them to and from mytime and daymask. next_alarmtime uses the working fields
''' to find the next firing, or a 30-second reminder while ReminderPending is above zero.
''' </summary>
Public Class clsAlarmData
    ''' <summary>
    ''' Bit flags with one bit per day: workdays is 62 and all is 127.
    ''' </summary>
    Friend Enum enDaysOfWeek
        none = 0
        Su = 1
        Mo = 2
        Tu = 4
        We = 8
        Th = 16
        Fr = 32
        Sa = 64

        workdays = Mo Or Tu Or We Or Th Or Fr
        all = Su Or Mo Or Tu Or We Or Th Or Fr Or Sa
    End Enum
    ''' <summary>
    ''' Only the time of day of mytime is used when the next firing is computed.
    ''' </summary>
    Friend mytime As DateTime
    Friend daymask As enDaysOfWeek
    ''' <summary>
    ''' Counts the reminders not yet confirmed; any value above zero makes next_alarmtime return ref
    ''' plus 30 seconds.
    ''' </summary>
    Friend ReminderPending As Integer
    Public Name, Time, SoundFile, ActiveOnWeekdays As String
    Public Active, SoundOn As Boolean, SoundVolume As Integer, VibrationOn As Boolean, VibrationType As Integer
    ''' <summary>
    ''' Defaults of an alarm that Timers.xml doesn't hold yet: off, 00:00, no weekday.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal soundFile As String)
        Me.Name = name
        Me.SoundFile = soundFile
        ' Fills the string forms from the empty mytime and daymask, so they hold valid values even
        ' if nothing is stored.
        WriteStrings()
    End Sub
    ''' <summary>
    ''' Must run after the data is read, so that mytime and daymask match Time and
    ''' ActiveOnWeekdays; an unreadable time keeps mytime.
    ''' </summary>
    Friend Sub ReadStrings()
        Dim ok As Boolean, t As Date = nt.DateTime.Str2Time(Time, ok)
        If ok Then mytime = t
        daymask = GetDayMask(ActiveOnWeekdays)
    End Sub
    Friend Sub WriteStrings()
        Time = nt.DateTime.Time2HMStr(mytime)
        ActiveOnWeekdays = GetDayMask(daymask)
    End Sub
    Private Function AlarmOnDay(ByVal day As Date) As Boolean
        Select Case day.DayOfWeek
            ' Each weekday is tested against its own bit, so a day counts only if its bit is set.
            Case DayOfWeek.Sunday : AlarmOnDay = Not (daymask And enDaysOfWeek.Su) = 0
            Case DayOfWeek.Monday : AlarmOnDay = Not (daymask And enDaysOfWeek.Mo) = 0
            Case DayOfWeek.Tuesday : AlarmOnDay = Not (daymask And enDaysOfWeek.Tu) = 0
            Case DayOfWeek.Wednesday : AlarmOnDay = Not (daymask And enDaysOfWeek.We) = 0
            Case DayOfWeek.Thursday : AlarmOnDay = Not (daymask And enDaysOfWeek.Th) = 0
            Case DayOfWeek.Friday : AlarmOnDay = Not (daymask And enDaysOfWeek.Fr) = 0
            Case DayOfWeek.Saturday : AlarmOnDay = Not (daymask And enDaysOfWeek.Sa) = 0
        End Select
    End Function
    Friend Function next_alarmtime(ByVal ref As Date) As Date
        Dim date_i As Date, i As Integer
        If Not Active Then
            next_alarmtime = Date.MaxValue
        Else
            If ReminderPending > 0 Then
                next_alarmtime = ref.AddSeconds(30)
            Else
                date_i = ref.Date.Add(mytime.TimeOfDay)
                ' An equal time counts as passed, so an alarm that fired at ref is not scheduled
                ' again for the same moment.
                If ref.CompareTo(date_i) >= 0 Then date_i = date_i.AddDays(1)
                ' Seven tries cover a full week. Example: ref Friday 08:00, mytime 07:00, daymask
                ' workdays, so Saturday and Sunday are skipped and Monday 07:00 is returned; with
                ' no weekday set the result is MaxValue.
                For i = 1 To 7
                    If AlarmOnDay(date_i) Then
                        next_alarmtime = date_i
                        Exit Function
                    End If
                    date_i = date_i.AddDays(1)
                Next
                next_alarmtime = Date.MaxValue
            End If
        End If
    End Function
    ''' <summary>
    ''' Looks for each two-letter code anywhere in the string, so order does not matter and an empty
    ''' string gives none.
    ''' </summary>
    Private Function GetDayMask(ByVal ActiveWeekDays As String) As enDaysOfWeek
        Dim mask As enDaysOfWeek = enDaysOfWeek.none
        With ActiveWeekDays
            If .IndexOf("Su") >= 0 Then mask = mask Or enDaysOfWeek.Su
            If .IndexOf("Mo") >= 0 Then mask = mask Or enDaysOfWeek.Mo
            If .IndexOf("Tu") >= 0 Then mask = mask Or enDaysOfWeek.Tu
            If .IndexOf("We") >= 0 Then mask = mask Or enDaysOfWeek.We
            If .IndexOf("Th") >= 0 Then mask = mask Or enDaysOfWeek.Th
            If .IndexOf("Fr") >= 0 Then mask = mask Or enDaysOfWeek.Fr
            If .IndexOf("Sa") >= 0 Then mask = mask Or enDaysOfWeek.Sa
        End With
        GetDayMask = mask
    End Function
    ''' <summary>
    ''' Writes the codes in the fixed order Su to Sa, so workdays becomes MoTuWeThFr.
    ''' </summary>
    Private Function GetDayMask(ByVal mask As enDaysOfWeek) As String
        Dim ActiveWeekDays As String = ""
        If (mask And enDaysOfWeek.Su) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Su"
        If (mask And enDaysOfWeek.Mo) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Mo"
        If (mask And enDaysOfWeek.Tu) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Tu"
        If (mask And enDaysOfWeek.We) <> 0 Then ActiveWeekDays = ActiveWeekDays & "We"
        If (mask And enDaysOfWeek.Th) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Th"
        If (mask And enDaysOfWeek.Fr) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Fr"
        If (mask And enDaysOfWeek.Sa) <> 0 Then ActiveWeekDays = ActiveWeekDays & "Sa"
        GetDayMask = ActiveWeekDays
    End Function
End Class
