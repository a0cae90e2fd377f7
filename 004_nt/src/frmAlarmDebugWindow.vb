''' <summary>
''' Debug view of the alarm clock: the device time and whether an alarm is due, once a second.
''' </summary>
Friend Class frmAlarmDebugWindow

    ''' <summary>
    ''' BT_OK serves as both the default and the cancel button, so Enter and Escape both go through
    ''' BT_OK_Click, which stops the timer before the form closes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader
    Private WithEvents Tmr As New Timer

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_OK)
        Tmr.Interval = 1000
    End Sub

    Friend Overloads Sub Show()
        ' Fills the text box once before the timer starts, so the first view does not wait a
        ' second for the first tick.
        Tmr_Tick(Nothing, Nothing)
        Tmr.Enabled = True
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Alarms)
    End Sub

    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tmr.Tick
        Dim t As Date = DateTime.GetLocalTime()
        ' PollAlarms is called with False on each tick, and its Boolean result is shown as text.
        TB_Alarms.Text = DateTime.Date2Str(t) & " " & DateTime.Time2HMSStr(t) & vbNewLine & "alarm due: " & AlarmManager.PollAlarms(False).ToString
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Tmr.Enabled = False
        Close()
    End Sub
End Class
