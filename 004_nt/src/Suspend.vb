''' <summary>
''' Decides whether the device may suspend, then carries out the suspend and the recovery after
''' wake-up. doSuspend runs the checks, and each refusal leaves the alarm polling mode it entered
''' and returns False, which Power's timer answers by retrying on the next tick. suspending notifies
''' apps and blocks in DoSystemSuspend until a wake-up source arrives. It then reinitialises
''' keyboard, audio and power state and sends the wake-up event.
''' </summary>
Friend Class Suspend
    Public Shared Function doSuspend() As Boolean
        debugsci.write("prepare for suspend")

        Dim denied As Boolean
        '-alarmtimer checken ----
        AlarmManager.EnterPollingMode()
        If AlarmManager.PollAlarms(True) Then
            AlarmManager.ExitPollingMode() : Return False
        End If

        '-Fremdanwendungen checken ------------
        denied = False
        AppManager.SendRequestSuspendEvent(denied)
        If denied Then
            AlarmManager.ExitPollingMode() : Return False
        End If

        '-Nachrichten --------
        If Not StandardDialogs.StatusBox.IsFree() OrElse Tools.Zip.Busy() Then
            AlarmManager.ExitPollingMode() : Return False
        End If
        ' Background audio is stopped here even though the busy check below may still refuse the
        ' suspend.
        Audio.Manager.kill(Audio.enPriority.BACKGROUND, False)

        If busy.status <> enBusyStatus.free Then
            debugsci.write(busy.status_msg())
            AlarmManager.ExitPollingMode() : Return False
        End If

        suspending()
        Return True
    End Function

    Private Shared Sub suspending()
        debugsci.write("suspending...")
        AppManager.SendSuspendingEvent()
        Power.log("suspending...")

        '-Alarmtimer neu berechnen ------
        AlarmManager.ExitPollingMode()

        '-suspend ------
        DoSystemSuspend()
        '-aufgewacht ---------
        Keyboard.init_after_suspend()
        Audio.Manager.init_after_suspend()
        Power.init_after_suspend()
        ' Only a button wake sets IsOn, so the braille display mode is refreshed only then; timer
        ' and USB wakes stay in SleepMessage.
        If Power.Status = Power.enStatus.IsOn Then
            VarioLib.BrailleDisplayMode.UpdateStatus()
            BrailleDisplayMode.UpdateModeAfterSuspend()
        End If


        If Config.LogActiveWindows Then
            Power.log("wokeup from suspend.")
        End If
        FormReader.GotInfo_Shared(True, False, False)

        AppManager.SendWakeupEvent()

        '- Modusanzeige -----------------
        AppManager.MediaChanged.InitAfterSuspend()
    End Sub

    Private Shared Sub DoSystemSuspend()
        Power.log("Suspend (" & Power.SystemActionPending.ToString & ")")
        Power.showBrl(Power.Power_Strings.brlmsg_suspending)

        ' A pending action recorded by Power.OnPowerDown is cleared and the system power timeout
        ' set to 0. In that case, and when a wake-up is already recorded, no suspend is requested
        ' here.
        If Power.SystemActionPending <> 0 Then
            '-User hat abgebrochen ---------------
            Power.SystemActionPending = Nothing
            VarioLib.Power.SystemPowerTimeout = 0
        ElseIf Power.SystemWakeupSource <> 0 Then
            '-Der Benutzer hat den Pronto geweckt, aber die Sync verwirrt --
            Power.log("Suspend: aborted because of wakeup-event")
        Else
            '-suspend -------------------
            VarioLib.Power.Suspend(Nothing)
        End If

        ' Polls every 50 ms until Power.OnWakeUp stores a source; a source not listed below keeps
        ' the loop waiting.
        While True
            Select Case Power.SystemWakeupSource
                Case VarioLib.Power.WakeUpSource.ButtonPress
                    '-Der Pronto ist vom Benutzer geweckt worden ------------
                    Power.SwitchOn()
                    Power.showBrl(Power.Power_Strings.brlmsg_awaking)
                    Power.log("suspend.Suspend:wokeup(" & Power.SystemWakeupSource.ToString & ")")
                    Exit While
                Case VarioLib.Power.WakeUpSource.Timer
                    '-Er ist vom Timer geweckt worden:
                    Power.showBrl(Power.Power_Strings.brlmsg_awakingTimer)
                    Power.log("suspend.Suspend:wokeup(timer)->autosleep in 3s")
                    '- in 3 Sek. abschalten -----
                    Power.Status = Power.enStatus.SleepMessage
                    ' The timer wake leaves the device in SleepMessage with 3 ticks left, so
                    ' Power's timer suspends it again after about three seconds.
                    Power.SetCounter(3)
                    Exit While
                Case VarioLib.Power.WakeUpSource.Usb
                    '-USB-Kabel angeschlossen-------
                    Power.showBrl(Power.Power_Strings.brlmsg_awakingUSB)
                    Power.log("suspend.Suspend:wokeup(USB)->autosleep in 6s")
                    ' A silent switch-off with the battery info puts the device in SleepMessage
                    ' for the message timeout before it suspends again.
                    Power.SwitchOff(True, Power.InfoMessage())
                    Exit While
            End Select
            System.Threading.Thread.Sleep(50)
        End While

        Power.SystemWakeupSource = Nothing
        ' Power.OnPowerDown reads this time to log how long the device was awake.
        Power.SystemWakeupTime = Environment.TickCount
    End Sub
End Class
