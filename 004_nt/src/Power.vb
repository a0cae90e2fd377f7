''' <summary>
''' Tracks the device's on/off state, counts down to automatic suspend and watches the battery, all
''' driven by a one-second timer that init starts. Each tick lowers AutoPowerOffCnt, ResetCounter
''' refills it, and SwitchOff shortens it. At zero the tick asks Suspend.doSuspend to sleep and
''' retries every second when that is refused. The power-down and wake-up events from the device
''' library record SystemActionPending and SystemWakeupSource, which Suspend reads while it waits
''' for wake-up. Falling charge raises LoBattWarning, and three minutes of an empty battery force a
''' switch-off.
''' </summary>
Friend Class Power

#Region "settings"
    Friend Class PowerSettings
        Public Shared AutoPowerOffEnabled As Boolean = True
        Public Shared AutoPowerOffMinutes As Integer = 10
        Public Shared AutoPowerOffBeep As Boolean = True
        Public Shared WriteLogFile As Boolean = False
    End Class

    Private Shared settings As PowerSettings

    '--------------------------------------------------------
    Friend Enum enStatus
        IsOn
        IsOff
        SleepMessage
    End Enum
    ''' <summary>
    ''' IsOn lets ResetCounter refill the countdown; IsOff and SleepMessage leave it running down to
    ''' suspend.
    ''' </summary>
    Friend Shared Status As enStatus = enStatus.IsOn

    Friend Shared strings As Power_Strings
    Friend Class Power_Strings
        Public Shared accu_X_percent_CHARGESTATE_brl As String = "_X_% accu _CHARGESTATE_"
        Public Shared accu_X_percent_CHARGESTATE_sp As String = "accu _X_ percent, _CHARGESTATE_"
        Public Shared accu_quickcharge As String = "quickcharge"
        Public Shared accu_preservecharge As String = "tricklecharge"

        Public Shared accu_warn_X_percent_brl As String = "w: _X_% accu please charge!"
        Public Shared accu_warn_X_percent_sp As String = "accu _X_ percent, please charge!"
        Public Shared accu_switchoff_soon_brl As String = "w: switching off soon!"
        Public Shared accu_switchoff_soon_sp As String = "Pronto will switch off soon!"
        Public Shared accu_switchoff_now_brl As String = "w: off! Charge!"
        Public Shared accu_switchoff_now_sp As String = "Pronto is switching off! Please charge!"

        Public Shared brlmsg_suspending As String = "suspending"
        Public Shared brlmsg_awaking As String = "on"
        Public Shared brlmsg_awakingUSB As String = "USB"
        Public Shared brlmsg_awakingTimer As String = "timer"
        Public Shared msg_USBinfo As String = "batt _BATT_%"
    End Class

    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Public Delegate Sub LoBattWarningEventHandler(ByVal percent As Integer)
    Public Shared Event LoBattWarning As LoBattWarningEventHandler
    Public Delegate Sub ShutDownWarningEventHandler(ByVal level As Integer)
    Public Shared Event ShutDownWarning As ShutDownWarningEventHandler

    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

    Public Delegate Sub RequestSuspendEventHandler()
    Public Shared Event RequestSuspend As RequestSuspendEventHandler

    ''' <summary>
    ''' Loads settings and localized strings, then starts the timer with a 1000 ms interval, so
    ''' every counter in this class counts seconds.
    ''' </summary>
    Public Shared Sub init()
        settings = New PowerSettings
        FormReader.ReadUserData(settings, "Pronto.xml", "")
        strings = New Power_Strings
        FormReader.LocalizeStrings_Shared(strings, "MainMenu.xml", "", Nothing)
        '-Batterie ---------
        PowerManagementTimer = New Timer
        PowerManagementTimer.Interval = 1000
        PowerManagementTimer.Enabled = True

        '-Power-Ereignisse ---------------------------
        AddHandler VarioLib.Power.OnPowerDown, AddressOf OnPowerDown
        AddHandler VarioLib.Power.OnWakeUp, AddressOf OnWakeUp
        '---------------------------------------------
        Status = enStatus.IsOn
        ResetCounter()

        '--------------------------------------------
        BatterySettings.InitLogfile()
        '--------------------------------------------
    End Sub

    Friend Shared Sub SaveSettings()
        FormReader.WriteUserData(settings, "Pronto.xml", "")
    End Sub

    '------------------------------
    Friend Shared Sub showBrl(ByVal text As String)
        Braille.BrlDev_intern.MyBrl.SetLineImmediately(text)
    End Sub
    '------------------------------

    Friend Shared Sub SwitchOn(Optional ByVal silent As Boolean = False)
        ' The switch-on event fires only on a real transition, but the counter is reset on every
        ' call. Status is set first because ResetCounter does nothing unless it is IsOn.
        If Power.Status <> enStatus.IsOn Then
            Power.Status = enStatus.IsOn
            AppManager.RaiseEvent_On_Switchon()
            If Not silent Then
            End If
        End If
        ResetCounter()
    End Sub

    Friend Shared Sub SwitchOff(Optional ByVal silent As Boolean = False, Optional ByVal msg As String = "")
        If Power.Status = enStatus.IsOn Then
            AppManager.RaiseEvent_On_Switchoff()
            If Not silent Then
            End If
        ElseIf Power.Status = enStatus.SleepMessage Then
        End If

        ' With a message, the device stays in SleepMessage until the message timeout runs out; the
        ' timeout is converted from milliseconds to whole seconds (6500 becomes 6). Without a
        ' message the counter is 0, so the next tick starts suspend.
        If msg <> "" Then
            log("SwitchOff(" & msg & ")")
            FormReader.UnobtrusiveMessage.Show(msg, StandardDialogs.MsgBox.enHintType.hint, 0, Nothing, False)
            Power.Status = enStatus.SleepMessage
            Power.AutoPowerOffCnt = MessageSettings.settings.Timeout \ 1000
        Else
            Power.Status = enStatus.IsOff
            AutoPowerOffCnt = 0
        End If
    End Sub

    ''' <summary>
    ''' Called after wake-up so a new empty-battery period is timed from zero.
    ''' </summary>
    Friend Shared Sub init_after_suspend()
        battEmptyCnt = 0
    End Sub


    ''' <summary>
    ''' A battery flagged empty reports 0 whatever percentage the library gives.
    ''' </summary>
    Public Shared Function Charge() As Integer
        If VarioLib.Battery.CurrentState.BatteryEmpty Then
            Charge = 0
        Else
            Charge = VarioLib.Battery.CurrentState.EnergyAvailablePercent
        End If
    End Function

    Private Shared WithEvents PowerManagementTimer As Timer

    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Private Shared AutoPowerOffCnt As Integer
    ''' <summary>
    ''' With auto power-off enabled and 10 minutes set, the counter becomes 600 ticks; when it is
    ''' disabled the counter is 259200, three days of ticks. Calls made while not IsOn are ignored.
    ''' </summary>
    Public Shared Sub ResetCounter()
        If Status <> enStatus.IsOn Then
            Return
        End If
        If PowerSettings.AutoPowerOffEnabled Then
            AutoPowerOffCnt = PowerSettings.AutoPowerOffMinutes * 60
        Else
            '-- 3 Tage -----
            AutoPowerOffCnt = 60 * 60 * 24 * 3
        End If
    End Sub
    ''' <summary>
    ''' Sets the count without the IsOn check, so Suspend can schedule a suspend 3 ticks after a
    ''' timer wake-up.
    ''' </summary>
    Friend Shared Sub SetCounter(ByVal cnt As Integer)
        AutoPowerOffCnt = cnt
    End Sub

    '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Private Shared battEmptyCnt As Integer = 0
    Private Shared Sub PowerManagementTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PowerManagementTimer.Tick
        '- Stromschluck --------------------------------------------------------------
        If nt.ProntoLib2.PowerManagement.ACPower Then
            battEmptyCnt = 0
        Else
            ' While the battery stays flagged empty, battEmptyCnt grows by one per tick, giving
            ' the shutdown warning at 120 (two minutes) and the forced switch-off at 180; mains
            ' power or a non-empty battery clears it.
            If VarioLib.Battery.CurrentState.BatteryEmpty Then
                percent_warning()
                If battEmptyCnt = 2 * 60 Then
                    RaiseEvent ShutDownWarning(0)
                ElseIf battEmptyCnt = 3 * 60 Then
                    SwitchOff(, Power_Strings.accu_switchoff_now_brl)
                End If
                battEmptyCnt += 1
            Else
                percent_warning()
                battEmptyCnt = 0
            End If
            '-----------------------------------------------------
        End If

        ' While a system power action is pending, the system power timeout is set back to 600000
        ' on every tick.
        If SystemActionPending <> 0 Then
            VarioLib.Power.SystemPowerTimeout = 600000
        End If

        ' In the last ten ticks, a running zip job, an MTP transfer or an active mode switch with
        ' connected channels restarts the countdown instead of letting the device suspend; this
        ' applies only while IsOn.
        If AutoPowerOffCnt <= 10 AndAlso Status = enStatus.IsOn AndAlso (nt.Tools.Zip.Busy() OrElse VarioLib.Power.OnGoingMtpTransfer OrElse (VarioLib.DeviceButtons.ModeSwitch AndAlso VarioLib.BrailleDisplayMode.ConnectedChannels <> 0)) Then
            ResetCounter()
        ElseIf AutoPowerOffCnt > 5 Then
            'do nothing
        ElseIf AutoPowerOffCnt > 0 Then
            If PowerSettings.AutoPowerOffBeep And Power.Status = enStatus.IsOn Then
            End If
        Else
            log("Autosuspend.timer_Tick: switch to suspend")
            ' If suspend is refused, the counter is set to 1 and the decrement below takes it to
            ' 0, so the next tick tries to suspend again.
            If Not Suspend.doSuspend() Then
                '-Fehlerkorrektur ---------
                AutoPowerOffCnt = 1
            End If
        End If
        ' Runs in every state, so the count also falls while the device is off or showing a sleep
        ' message.
        AutoPowerOffCnt -= 1
    End Sub

    ''' <summary>
    ''' Warns once each time the charge drops past one of the thresholds 10, 5, 3, 2 or 1 since the
    ''' previous tick, passing the new level. A drop from 6 to 4 crosses 5 and raises
    ''' LoBattWarning(4), and a drop from 11 to 2 still raises a single warning. lastPer starts at
    ''' 0, so the first call only records the level.
    ''' </summary>
    Private Shared Sub percent_warning()
        Dim prozente() As Integer = {10, 5, 3, 2, 1}
        Static lastPer As Integer = 0
        Dim st As Integer

        Try
            st = Charge()
            ' At 0 or below, a further drop raises -1 when the battery is flagged empty and 1
            ' otherwise.
            If st <= 0 Then
                If st < lastPer Then
                    If VarioLib.Battery.CurrentState.BatteryEmpty Then
                        RaiseEvent LoBattWarning(-1)
                    Else
                        RaiseEvent LoBattWarning(1)
                    End If
                End If
            Else
                For Each p As Integer In prozente
                    If lastPer > p And st <= p Then
                        RaiseEvent LoBattWarning(st)
                        Exit For
                    End If
                Next
            End If
            lastPer = st
        Catch ex As Exception
            err_file.write("Error at percent_warning()", False)
        End Try
    End Sub


    Public Shared Sub log(ByVal msg As String)
        If Config.LogActiveWindows Then
            nt.Tools.Logfile.write(msg)
        End If
    End Sub


#Region "Auswerten der Power-Events"
    Friend Shared SystemActionPending As VarioLib.Power.SystemAction = Nothing
    Friend Shared SystemWakeupSource As VarioLib.Power.WakeUpSource = Nothing
    Friend Shared SystemWakeupTime As Integer = 0

    ''' <summary>
    ''' Switches off with no message, which sets the counter to 0 so the next tick calls doSuspend;
    ''' the recorded action then makes DoSystemSuspend clear it rather than request another suspend.
    ''' The logged time counts from SystemWakeupTime, which DoSystemSuspend sets.
    ''' </summary>
    Private Shared Sub OnPowerDown(ByVal action As VarioLib.Power.SystemAction, ByVal TimeStamp As Long)
        VarioLib.Power.SystemPowerTimeout = 600000
        Dim ms As Integer = Environment.TickCount - SystemWakeupTime
        log("event OnPowerDown(" & action.ToString & "): " & (ms / 1000).ToString & "s since wakeup)")
        showBrl(Power_Strings.brlmsg_suspending)
        SystemActionPending = action
        SystemWakeupSource = Nothing
        Keyboard.ClearDeviceKeys()
        SwitchOff(, "")
    End Sub

    Private Shared Sub OnWakeUp(ByVal source As VarioLib.Power.WakeUpSource, ByVal timeStamp As Long)
        log("event OnWakeUp(" & source.ToString & ")")
        SystemWakeupSource = source
        ' A wake-up without a source is treated as a timer wake, so it still ends the waiting loop
        ' in DoSystemSuspend.
        If source = Nothing Then SystemWakeupSource = VarioLib.Power.WakeUpSource.Timer
        SystemActionPending = Nothing
    End Sub
#End Region '- Power-Events auswerten --------------------------------------------------------------

    ''' <summary>
    ''' Fills the USB info text with the charge, so "batt _BATT_%" at 57 percent becomes "batt 57%";
    ''' _CHARGESTATE_ is removed.
    ''' </summary>
    Friend Shared Function InfoMessage() As String
        Dim st As String = Power_Strings.msg_USBinfo
        Dim pCharge As String = Power.Charge.ToString
        Dim pChargeState As String = ""
        st = st.Replace("_BATT_", pCharge)
        st = st.Replace("_CHARGESTATE_", pChargeState)

        Return st
    End Function

#End Region ' WindowsCE
End Class
