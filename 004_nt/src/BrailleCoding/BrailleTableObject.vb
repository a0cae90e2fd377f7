Namespace BrailleCoding
    ''' <summary>
    ''' One braille table file from Strings.Pathes.Braille, looked up by its file name. A file of
    ''' 65536 bytes is a U2B table (one dots byte per character code); any other file is a B2U
    ''' table (one character per dots value) in the formats Braille.Tables reads: 256 bytes, UTF-16,
    ''' or hex code points separated by blanks or line breaks. The file is read on first use, so a
    ''' name that is no file (the built-in "BRF" of the grade-2 plug-in) costs nothing.
    ''' </summary>
    Public Class BrailleTableObject
        Private Shared tables As New Dictionary(Of String, BrailleTableObject)
        Private name As String
        Private u2b As Byte()
        Private b2u As Char()

        Public Shared Function FindByName(ByVal name As String) As BrailleTableObject
            Dim t As BrailleTableObject = Nothing
            tables.TryGetValue(name, t)
            Return t
        End Function

        Public Sub New(ByVal name As String)
            Me.name = name
            tables(name) = Me
        End Sub

        Private Sub Load()
            Dim data As Byte() = IO.File.ReadAllBytes(Strings.Pathes.Braille & "\" & name)
            If data.Length = 65536 Then
                u2b = data
            Else
                Dim s As String
                If data.Length = 512 OrElse data.Length = 514 Then
                    s = New IO.StreamReader(New IO.MemoryStream(data), Text.Encoding.Unicode).ReadToEnd()
                ElseIf data.Length = 256 Then
                    s = Text.Encoding.Default.GetString(data)
                Else
                    s = ""
                    For Each hex As String In Text.Encoding.Default.GetString(data).Split(" "c, ControlChars.Cr, ControlChars.Lf)
                        If hex <> "" Then s &= ChrW(CInt("&H" & hex))
                    Next
                End If
                ' Dots values the file does not list show as a space, as in Braille.Tables.
                b2u = s.PadRight(256).ToCharArray()
            End If
        End Sub

        ''' <summary>
        ''' Print or ASCII braille characters to Unicode braille (U+2800 + dots). Whitespace is
        ''' kept; sixDots drops dots 7 and 8.
        ''' </summary>
        Public Function AsciiBrailleToUnicode(ByVal text As String, ByVal sixDots As Boolean) As String
            If u2b Is Nothing Then Load()
            Dim mask As Integer = 255
            If sixDots Then mask = 63
            Dim r As Char() = text.ToCharArray()
            For i As Integer = 0 To r.Length - 1
                If Not Char.IsWhiteSpace(r(i)) Then r(i) = ChrW((u2b(AscW(r(i))) And mask) + &H2800)
            Next
            Return New String(r)
        End Function

        ''' <summary>
        ''' Unicode braille to the characters of the table; other characters are kept.
        ''' </summary>
        Public Function UnicodeBrailleToAscii(ByVal text As String) As String
            If b2u Is Nothing Then Load()
            Dim r As Char() = text.ToCharArray()
            For i As Integer = 0 To r.Length - 1
                If AscW(r(i)) >= &H2800 AndAlso AscW(r(i)) <= &H28FF Then r(i) = b2u(AscW(r(i)) - &H2800)
            Next
            Return New String(r)
        End Function
    End Class
End Namespace
