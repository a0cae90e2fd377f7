''' <summary>
''' Sets the device clock and the patterns of the time and date texts (nt.DateTime).
''' </summary>
Friend Class ClockSettings

    Public Sub New()
        InitializeComponent()
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    Friend Overloads Sub Show()
        ' The time and date texts both come from one reading of the device clock and use the short
        ' patterns stored now.
        Dim t As Date = DateTime.GetLocalTime()
        TB_TimePattern.Text = DateTime.DateTimeSettings.ShortTimePattern
        TB_DatePattern.Text = DateTime.DateTimeSettings.ShortDatePattern
        TB_Time.Text = DateTime.Time2HMStr(t)
        TB_Date.Text = DateTime.Date2Str(t)
        CB_LongTime.Checked = DateTime.DateTimeSettings.S4_UseLongTimePattern
        CB_LongDate.Checked = DateTime.DateTimeSettings.S4_UseLongDatePattern
        MyBase.Show()
        FormReader.SetInitialFocus(TB_Time)
    End Sub

    ''' <summary>
    ''' A time pattern needs hours (h or H) and minutes (m); a date pattern needs d, M and y.
    ''' </summary>
    Private Shared Function PatternHas(ByVal pattern As String, ByVal ParamArray letters() As String) As Boolean
        ' A group passes if any one of its letters occurs, so "hH" takes either hour letter, and
        ' every group must pass. For example, "HH:mm" passes the time check, while "HH" fails on
        ' "m".
        For Each l As String In letters
            If pattern.IndexOfAny(l.ToCharArray) < 0 Then Return False
        Next
        Return True
    End Function

    Private Sub Fail(ByVal c As Control, ByVal msg As String)
        ' The bad field gets the focus before the error message is shown.
        c.Focus()
        StandardDialogs.MsgBox.ShowMessage(msg, StandardDialogs.MsgBox.enMessageType.error)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim timePattern As String = TB_TimePattern.Text.Trim
        Dim datePattern As String = TB_DatePattern.Text.Trim
        ' Both patterns are checked before the clock is touched, so a bad pattern leaves the clock
        ' and the settings unchanged.
        If Not PatternHas(timePattern, "hH", "m") Then Fail(TB_TimePattern, Strings.DateTime.Msg_InvalidTimePattern) : Exit Sub
        If Not PatternHas(datePattern, "d", "M", "y") Then Fail(TB_DatePattern, Strings.DateTime.Msg_InvalidDatePattern) : Exit Sub
        ' Time and date are read as they were shown, with the old patterns or plain "H:mm".
        Dim ok As Boolean
        Dim t As Date = DateTime.Str2Time(TB_Time.Text, ok)
        Dim d As Date
        ' Besides the old pattern, the date may also be typed in the newly entered pattern. A
        ' failure on either the time or the date puts the focus on the time box.
        If Not ok OrElse Not Date.TryParseExact(TB_Date.Text.Trim, New String() {DateTime.DateTimeSettings.ShortDatePattern, datePattern}, Config.CultureInfo, Globalization.DateTimeStyles.AllowWhiteSpaces, d) Then
            Fail(TB_Time, Strings.DateTime.Msg_CouldntSetDateTime) : Exit Sub
        End If
        Try
            ' The date part of d is joined with the time of day of t, so the date that Str2Time
            ' attaches is dropped. If setting the clock throws, nothing is stored.
            VarioLib.Clock.LocalTime = d.Date.Add(t.TimeOfDay)
        Catch ex As Exception
            Fail(TB_Time, Strings.DateTime.Msg_CouldntSetDateTime) : Exit Sub
        End Try
        ' The patterns and the long-pattern flags are stored only after the clock was set.
        ' WriteUserData then writes DateTime.Settings to Pronto.xml.
        DateTime.DateTimeSettings.ShortTimePattern = timePattern
        DateTime.DateTimeSettings.ShortDatePattern = datePattern
        DateTime.DateTimeSettings.S4_UseLongTimePattern = CB_LongTime.Checked
        DateTime.DateTimeSettings.S4_UseLongDatePattern = CB_LongDate.Checked
        FormReader.WriteUserData(DateTime.Settings, "Pronto.xml", "")
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub
End Class
