Imports System.Globalization

''' <summary>
''' The program's clock and its date and time texts. Not System.DateTime: inside nt this name
''' hides it, so the framework type is written as Date here.
''' </summary>
Public Class DateTime

    ''' <summary>
    ''' The patterns start from the device culture (initDefaultValues) and are then overwritten by
    ''' the user data in Pronto.xml (init).
    ''' </summary>
    Public Class DateTimeSettings
        Public Shared S4_UseLongTimePattern As Boolean = False
        Public Shared S4_UseLongDatePattern As Boolean = False
        Public Shared ShortTimePattern As String = "HH:mm"
        Public Shared LongTimePattern As String = "HH:mm:ss"
        Public Shared ShortDatePattern As String = "dd.MM.yyyy"
        Public Shared LongDatePattern As String = "dddd, d. MMMM yyyy"

        Public Shared Sub initDefaultValues(ByVal ci As CultureInfo)
            With ci.DateTimeFormat
                ShortTimePattern = .ShortTimePattern
                LongTimePattern = .LongTimePattern
                ShortDatePattern = .ShortDatePattern
                LongDatePattern = .LongDatePattern
            End With
        End Sub
    End Class

    Public Shared Settings As New DateTimeSettings

    Public Shared Sub init()
        FormReader.ReadUserData(Settings, "Pronto.xml", "")
    End Sub

    ''' <summary>The device clock. Needs no init, so the error log can use it from the first line.</summary>
    Public Shared Function GetLocalTime() As Date
        Return VarioLib.Clock.LocalTime
    End Function

    Public Shared Function Time2HMStr(ByVal t As Date) As String
        Return t.ToString(DateTimeSettings.ShortTimePattern, Config.CultureInfo)
    End Function
    Public Shared Function Time2HMSStr(ByVal t As Date) As String
        Return t.ToString(DateTimeSettings.LongTimePattern, Config.CultureInfo)
    End Function
    Public Shared Function Date2Str(ByVal t As Date) As String
        Return t.ToString(DateTimeSettings.ShortDatePattern, Config.CultureInfo)
    End Function
    Public Shared Function Date2LStr(ByVal t As Date) As String
        Return t.ToString(DateTimeSettings.LongDatePattern, Config.CultureInfo)
    End Function

    ''' <summary>
    ''' Reads a time of day as Time2HMStr or Time2HMSStr write it, or as plain hours and minutes
    ''' ("7:30", "07:30:15"). The result carries today's date; ok tells whether the text was a time.
    ''' </summary>
    Public Shared Function Str2Time(ByVal s As String, ByRef ok As Boolean) As Date
        Dim patterns() As String = {DateTimeSettings.ShortTimePattern, DateTimeSettings.LongTimePattern, "H:mm", "H:mm:ss"}
        Dim t As Date
        ok = Date.TryParseExact(s.Trim(), patterns, Config.CultureInfo, DateTimeStyles.AllowWhiteSpaces, t)
        If Not ok Then Return Date.MinValue
        Return GetLocalTime().Date.Add(t.TimeOfDay)
    End Function

End Class
