' Provides debug helpers: timerStart records a Stopwatch timestamp and timerRead reports the time
' elapsed since then through write. refreshBraille turns a row of Braille dot bytes into
' characters and passes the line to writeBraille only when the text, cursor or marker differs from
' the previous call.
Imports System.Runtime.InteropServices
Imports VarioLib.Braille
Public Class debugsci

    Private Declare Sub RETAILMSG Lib "coredll.dll" Alias "NKDbgPrintfW" (ByVal str As String)

    ''' <summary>
    ''' One shared timestamp, so each timerStart replaces the previous start point.
    ''' </summary>
    Private Shared timercount As Long = 0

    Public Shared Sub write(ByVal str As String)

    End Sub

    Public Shared Sub writeBraille(ByVal str As String)


    End Sub

    Public Shared Sub timerStart(ByVal str As String)

        System.Diagnostics.Stopwatch.StartNew()
        timercount = System.Diagnostics.Stopwatch.GetTimestamp
        write("Stopwatch: 0000 " & str)

    End Sub

    Public Shared Sub timerRead(ByVal str As String)

        ' Ticks divided by Frequency give seconds rounded to three decimals, so 125 ms is printed
        ' as 0.125.
        Dim deltaMS = System.Math.Round((System.Diagnostics.Stopwatch.GetTimestamp - timercount) / System.Diagnostics.Stopwatch.Frequency, 3)
        write("Stopwatch: " & deltaMS.ToString & " " & str)

    End Sub


    ''' <summary>
    '''  A monitor for the Braille Display
    ''' </summary>
    Friend Shared Sub refreshBraille(ByVal content() As Byte, ByVal CursorPos As Integer, ByVal MarkerStart As Integer, ByVal MarkerLength As Integer)

        ' Static locals keep the last line, cursor and marker state between calls.
        Static BrlLast As String = ""
        Static BrlLastCursor As Integer = -1
        Static BrlLastMarkerStart As Integer = -1
        Static BrlLastMarkerLength As Integer = 0

        Dim b As Byte
        Dim cursor As Integer = CursorPos
        Dim markerBegin As Integer = MarkerStart, markerLen As Integer = MarkerLength

        Dim Line As String = ""
        For Each b In content
            Line &= Braille.Tables.dots_to_char(b)
        Next
        ' The empty first branch sends a changed line or cursor straight to output; otherwise
        ' output is skipped only when both marker values are also unchanged.
        If (Not Line = BrlLast) OrElse (Not cursor = BrlLastCursor) Then
        ElseIf (markerBegin = BrlLastMarkerStart) AndAlso (markerLen = BrlLastMarkerLength) Then
            GoTo No_Change
        End If
        writeBraille(Line)
        BrlLast = Line
        BrlLastCursor = cursor
        BrlLastMarkerStart = markerBegin
        BrlLastMarkerLength = markerLen
No_Change:

    End Sub

End Class
