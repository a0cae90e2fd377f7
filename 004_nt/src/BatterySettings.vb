' Shows live battery readings in a form and lets the user switch battery logging on or off, while
' shared members keep a once-a-minute log going without any form instance. Show fills the
' controls, and the Activated and Deactivate handlers run Timer1 so the readings refresh only
' while the form is active. Pressing OK saves the logging setting and switches the shared
' LogFileTimer, so InitLogfile has to create that timer first. Low-battery and shutdown warnings,
' and each LogFileTimer tick, go through write_log. write_log builds one semicolon-separated line
' and appends it to acculog.txt, adding a header when the file is new.
Imports VarioLib
Imports nt.ProntoLib2.PowerManagement
Imports System.IO
Partial Friend Class BatterySettings

    Private WithEvents FormReader As FormReader
    Private Shared WithEvents LogFileTimer As System.Windows.Forms.Timer

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With

        CB_WriteLogfile.Enabled = True
        ' The readout fields are enabled only when EditLocalize is set, so they normally act as
        ' display-only.
        TB_Charge.Enabled = nt.Config.EditLocalize
        TB_Current.Enabled = nt.Config.EditLocalize
        TB_Voltage.Enabled = nt.Config.EditLocalize
        CB_BattEmpty.Enabled = nt.Config.EditLocalize
        CB_Charging.Enabled = nt.Config.EditLocalize
        TB_CalibrationStatus.Enabled = nt.Config.EditLocalize
    End Sub
    Friend Overloads Sub Show()
        MyBase.Show()
        fill_controls()
        ' The checkbox is reloaded from the saved setting each time the form is shown, so an
        ' earlier change that was cancelled is dropped.
        CB_WriteLogfile.Checked = Power.PowerSettings.WriteLogFile
        FormReader.SetInitialFocus(TB_Level)
    End Sub
    Private Sub Power_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Timer1.Enabled = True
    End Sub
    Private Sub Power_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Timer1.Enabled = False
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped during the refresh and restarted afterwards, so the next interval
        ' counts from the end of each refresh.
        Timer1.Enabled = False
        If FormReader.Active Then
            fill_controls()
        End If
        Timer1.Enabled = True
    End Sub
    Private Sub fill_controls()

        Try
            ' If reading Power.Charge throws, the field shows 0% instead.
            TB_Level.Text = Power.Charge.ToString & "%"
        Catch ex As Exception
            TB_Level.Text = "0%"
        End Try


        TB_Voltage.Text = BatteryVoltage.ToString(Strings.MyCultureInfo)
        TB_Charge.Text = BatteryCharge.ToString
        TB_Capacity.Text = BatteryCapacity.ToString
        TB_Current.Text = Current.ToString
        CB_BattEmpty.Checked = Battery.CurrentState.BatteryEmpty
        CB_Charging.Checked = Charging
        TB_CalibrationStatus.Text = Battery.CurrentState.CalibrationStatus.ToString


        ' Level and capacity get the Approximately prefix while the battery is not calibrated, so
        ' "85%" is shown after that prefix.
        If Battery.CurrentState.CalibrationStatus <> Battery.CalibtrationStates.Calibrated Then
            TB_Level.Text = Strings.General.Approximately & TB_Level.Text
            TB_Capacity.Text = Strings.General.Approximately & TB_Capacity.Text
        End If

        ' Units are appended only in the conversational UI style; other styles show bare numbers.
        If nt.Config.UI_Style = nt.Config.enUI_Style.conversational Then
            TB_Voltage.Text = TB_Voltage.Text & " volts"
            TB_Charge.Text = TB_Charge.Text & " mAh"
            TB_Capacity.Text = TB_Capacity.Text & " mAh"
            TB_Current.Text = TB_Current.Text & " mA"

        End If
    End Sub
    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Settings are saved and the timer switched only when the checkbox differs from the stored
        ' value.
        If CB_WriteLogfile.Checked <> Power.PowerSettings.WriteLogFile Then
            Power.PowerSettings.WriteLogFile = CB_WriteLogfile.Checked
            Power.SaveSettings()
            LogFileTimer.Enabled = Power.PowerSettings.WriteLogFile
        End If
        ' The form is hidden, not closed, so the same instance can be shown again.
        Me.Hide()
    End Sub
    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
    Friend Shared Sub InitLogfile()
        AddHandler Power.LoBattWarning, AddressOf LowBatt
        AddHandler Power.ShutDownWarning, AddressOf ShutDown
        LogFileTimer = New System.Windows.Forms.Timer()
        ' 60000 ms gives one log line per minute.
        LogFileTimer.Interval = 60000
        LogFileTimer.Enabled = Power.PowerSettings.WriteLogFile
    End Sub
    Private Shared Sub LowBatt(ByVal percent As Integer)
        write_log("LowBatt " & percent.ToString & "%")
    End Sub
    Private Shared Sub ShutDown(ByVal level As Integer)
        ' Levels other than 0 and 1 write nothing.
        Select Case level
            Case 0
                write_log("Will ShutDown Soon")
            Case 1
                write_log("Is Shutting Down")
        End Select
    End Sub
    Private Shared Sub LogFileTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles LogFileTimer.Tick
        write_log()
    End Sub
    Friend Shared Sub write_log(Optional ByVal warning As String = "")
        ' When logging is off, warning lines are not written either.
        If Not Power.PowerSettings.WriteLogFile Then Return
        Dim dt As Date = Clock.LocalTime
        Dim s As String = dt.ToShortDateString() & ";" & dt.ToShortTimeString() & ";"
        s &= BatteryVoltage.ToString & ";"
        s &= Current & ";"
        s &= BatteryCharge.ToString & ";"
        s &= BatteryCapacity & ";"
        If Battery.CurrentState.BatteryEmpty Then
            s &= "1;"
        Else
            s &= "0;"
        End If

        If ACPower Then
            s &= "1;"
        Else
            s &= " 0;"
        End If

        If Charging Then
            s &= "1;"
        Else
            s &= "0;"
        End If

        ' UserChargeState is 0 on battery, 1 on AC while charging, and 2 on AC when not charging.
        If ACPower Then
            If Charging Then
                s &= "1;"
            Else
                s &= "2;"
            End If
        Else
            s &= "0;"
        End If

        s &= Power.Charge.ToString

        ' Timed lines carry no Warning field; only warnings add one.
        If warning <> "" Then
            s &= ";" & warning
        End If
        ' Calibration status and average current are joined with commas, followed by a semicolon
        ' and the available-energy percent.
        s &= "," & VarioLib.Battery.CurrentState.CalibrationStatus.ToString & ","
        s &= VarioLib.Battery.CurrentState.AverageCurrent.ToString & "mA;"
        s &= VarioLib.Battery.CurrentState.EnergyAvailablePercent.ToString & "%"

        Dim head As String = "Date;Time;Voltage(V);Current(mA);Charge(mAh);Capacity(mAh);IsEmpty; ACPower;Charging;UserChargeState;UserPercent;Warning;calibrated;LastCycle(Empty,Full,Unknown); AverageCurrent; LifePercent"
        write_to_file(s, head)

    End Sub
    Private Shared Sub write_to_file(ByVal s As String, ByVal header As String)
        ' This is a relative path, so the file lands in the process's current directory.
        Dim path As String = "acculog.txt"
        Dim sw As StreamWriter = Nothing
        Try
            ' AppendText creates a missing file, and the header is written only in that case.
            If Not File.Exists(path) Then
                sw = File.AppendText(path)
                sw.WriteLine(header)
            Else
                sw = File.AppendText(path)
            End If
            sw.WriteLine(s)
        Catch ex As Exception
        End Try
        ' Errors from writing and closing are swallowed, so a failed log line is silently lost.
        Try
            sw.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
