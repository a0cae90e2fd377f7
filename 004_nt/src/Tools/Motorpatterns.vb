' Plays vibration patterns written as comma- or semicolon-separated lists of numbers, skipping
' playback while vibration is turned off in the audio settings. A shared MotorPatterns instance
' holds the default patterns and an alarm list in the form "name:pattern;name:pattern", and its
' constructor hands the instance to FormReader with Motor.xml. AlarmNames and AlarmPattern parse
' that list with the same filters, so the same index gives an alarm's name and its pattern.
Imports nt.Audio

Namespace Tools
Public Class Motor
    '  Handler class for Form MotorPatterns


    Public Shared Patterns As New MotorPatterns


    Public Shared Sub Run(ByVal Pattern As String)

        If (Not AudioSettings.VibrationEnabled) Then Exit Sub

        ' Both separators are accepted, and each element that does not parse becomes 500, empty
        ' ones included; for example "100,,200" plays 100, 500, 200.
        Dim pat() As String = Pattern.Split(",;".ToCharArray)
        If (pat.Length < 1) Then
            VarioLib.Motor.Vibrate(500, True)
            Exit Sub
        End If

        Dim pv(pat.Length - 1) As Integer
        Dim i As Integer = 0
        For Each p As String In pat
            Try
                pv(i) = Integer.Parse(p)
            Catch ex As Exception
                pv(i) = 500
            End Try
            i += 1
        Next
        VarioLib.Motor.Vibrate(pv, True)

    End Sub

    Public Shared Function AlarmNames() As List(Of String)

        Dim L As New List(Of String)

        Dim pn() As String = Patterns.AlarmDefinitions.Split(";".ToCharArray)
        For Each p As String In pn
            Dim i As Integer = p.IndexOf(":"c)
            ' Entries with no name before the colon, or with nothing after it, are skipped;
            ' AlarmPattern applies the same two checks so that its indexes line up with these
            ' names.
            If (i <= 0) Then Continue For
            If (p.Length < i + 2) Then Continue For
            L.Add(p.Substring(0, i))
        Next

        Return L

    End Function

    Public Shared Function AlarmPattern(ByVal index As Integer) As String

        Dim L As New List(Of String)

        Dim pn() As String = Patterns.AlarmDefinitions.Split(";".ToCharArray)
        For Each p As String In pn
            Dim i As Integer = p.IndexOf(":"c)
            If (i <= 0) Then Continue For
            If (p.Length < i + 2) Then Continue For
            L.Add(p.Substring(i + 1))
        Next

        ' An index outside the parsed list falls back to "300"; with the default definitions,
        ' index 1 returns "100,200,100".
        If (index >= 0 AndAlso index < L.Count) Then
            Return L(index)
        End If
        Return "300"

    End Function

    Public Class MotorPatterns
        Public AlarmDefinitions As String = "standard:150,500,150,500,150;short:100,200,100;long:200,700,200,700,200,700,200"
        Public bt1_connected As String = "100"
        Public bt2_connected As String = "100,100,80"
        Public bt3_connected As String = "100,100,80,120,80"
        Public bt4_connected As String = "100,100,80,120,80,120,80"
        Public bt1_disconnected As String = "200"
        Public bt2_disconnected As String = "100,400,100"
        Public bt3_disconnected As String = "100,400,100,400,100"
        Public bt4_disconnected As String = "100,400,100,400,100,400,100"

        Public Sub New()
            FormReader.LocalizeStrings_Shared(Me, "Motor.xml", "Motor", Nothing)
        End Sub
    End Class

End Class
End Namespace
