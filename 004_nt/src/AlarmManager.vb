''' <summary>
''' Alarm clock of the shell. Applications set alarms with a callback; a timer hands every due
''' alarm to its callback while the program runs. Before a suspend the alarms are polled instead
''' (EnterPollingMode / PollAlarms), and ExitPollingMode starts the timer again.
''' </summary>
Public Class AlarmManager

    Public Delegate Sub AlarmCallback(ByVal items As clsAlarmItem())

    Public Class clsAlarmItem
        Public time As Date
        Public cookie As Object
        Friend callback As AlarmCallback
    End Class

    Private Shared Alarms As New List(Of clsAlarmItem)
    Private Shared UpdateCount As Integer = 0
    Private Shared Polling As Boolean = False
    Private Shared WithEvents Tmr As New Timer

    Public Shared Sub SetAlarm(ByVal time As Date, ByVal callback As AlarmCallback, ByVal cookie As Object)
        Dim a As New clsAlarmItem
        a.time = time : a.callback = callback : a.cookie = cookie
        Alarms.Add(a)
        Rearm()
    End Sub

    ''' <summary>Removes every alarm set with this callback (same method of the same object).</summary>
    Public Shared Sub ClearAlarms(ByVal callback As AlarmCallback)
        Alarms.RemoveAll(Function(a) a.callback.Equals(callback))
        Rearm()
    End Sub

    ''' <summary>Between BeginUpdate and EndUpdate nothing rings, so a schedule can be replaced as a whole.</summary>
    Public Shared Sub BeginUpdate()
        UpdateCount += 1
    End Sub
    Public Shared Sub EndUpdate()
        If UpdateCount > 0 Then UpdateCount -= 1
        Rearm()
    End Sub

    Public Shared Sub EnterPollingMode()
        Polling = True
        Tmr.Enabled = False
    End Sub

    ''' <summary>
    ''' True when an alarm is due now. With ring set, the due alarms are handed to their callbacks.
    ''' </summary>
    Public Shared Function PollAlarms(ByVal ring As Boolean) As Boolean
        Dim now As Date = DateTime.GetLocalTime()
        Dim due As Boolean = Alarms.Exists(Function(a) a.time <= now)
        If due AndAlso ring Then RingDue(now)
        Return due
    End Function

    Public Shared Sub ExitPollingMode()
        Polling = False
        Rearm()
    End Sub

    ''' <summary>The timer wakes at the next alarm, and at least once a second in case the clock is set.</summary>
    Private Shared Sub Rearm()
        If Polling OrElse UpdateCount > 0 OrElse Alarms.Count = 0 Then
            Tmr.Enabled = False
            Return
        End If
        Dim nextTime As Date = Date.MaxValue
        For Each a As clsAlarmItem In Alarms
            If a.time < nextTime Then nextTime = a.time
        Next
        Dim ms As Double = (nextTime - DateTime.GetLocalTime()).TotalMilliseconds
        Tmr.Interval = CInt(Math.Max(1, Math.Min(1000, ms)))
        Tmr.Enabled = True
    End Sub

    Private Shared Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
        Tmr.Enabled = False
        RingDue(DateTime.GetLocalTime())
        Rearm()
    End Sub

    ''' <summary>The due alarms leave the list first; each callback then gets its own due items at once.</summary>
    Private Shared Sub RingDue(ByVal now As Date)
        Dim due As List(Of clsAlarmItem) = Alarms.FindAll(Function(a) a.time <= now)
        Alarms.RemoveAll(Function(a) a.time <= now)
        While due.Count > 0
            Dim cb As AlarmCallback = due(0).callback
            Dim items As List(Of clsAlarmItem) = due.FindAll(Function(a) a.callback.Equals(cb))
            due.RemoveAll(Function(a) a.callback.Equals(cb))
            cb(items.ToArray())
        End While
    End Sub

End Class
