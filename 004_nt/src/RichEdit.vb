Imports System.IO
Imports System.Text

''' <summary>
''' The editor's rich-edit text engine. It runs in this process: the text is held here with CR line
''' breaks and FF page breaks, and a WinForms RichTextBox on the parent form shows it. Files are read
''' and written as RTF or as text in the encoding of their type.
''' </summary>
Friend Class RichEdit
    Public Shared SameProcess As Boolean = False

    ''' <summary>
    ''' There is no separate host process: the engine always runs inside the editor's process.
    ''' </summary>
    Public Shared Sub Init_IPC()
        SameProcess = True
    End Sub

    Public Event TextChanged()

    Private txt As New StringBuilder
    Private selStart, selBehind As Int32
    Private rtb As RichTextBox
    Private changed As Boolean = False
    Private changedSinceTemp As Boolean = False
    Public ReadOnlyFlag As Boolean = False

    Public Sub New(ByVal parent As Form, ByVal left As Int32, ByVal top As Int32, ByVal width As Int32, ByVal height As Int32)
        rtb = New RichTextBox
        rtb.SetBounds(left, top, width, height)
        rtb.ReadOnly = True
        rtb.TabStop = False
        If Not parent Is Nothing Then parent.Controls.Add(rtb)
    End Sub

    Public Sub Dispose()
        If rtb Is Nothing Then Exit Sub
        If Not rtb.Parent Is Nothing Then rtb.Parent.Controls.Remove(rtb)
        rtb.Dispose()
        rtb = Nothing
    End Sub

    Public Sub BringToFront()
        If Not rtb Is Nothing Then rtb.BringToFront()
    End Sub

    ''' <summary>
    ''' True while the text equals the last file read or saved.
    ''' </summary>
    Public Function original_state() As Boolean
        Return Not changed
    End Function

    ''' <summary>
    ''' True while the text equals the last backup written to a temporary file (or is unchanged).
    ''' </summary>
    Public ReadOnly Property orig_state_tempfile() As Boolean
        Get
            Return Not changedSinceTemp
        End Get
    End Property

    Public ReadOnly Property TextLength() As Int32
        Get
            Return txt.Length
        End Get
    End Property

    Private Sub SetChanged()
        changed = True
        changedSinceTemp = True
        If Not rtb Is Nothing Then rtb.Text = txt.ToString.Replace(vbCr, vbLf)
        RaiseEvent TextChanged()
    End Sub

    Private Function Clamp(ByVal p As Int32) As Int32
        If p < 0 Then Return 0
        If p > txt.Length Then Return txt.Length
        Return p
    End Function

    Private Shared Function Normalize(ByVal s As String) As String
        Return s.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
    End Function

#Region " Text editing "
    Public Function GetText(ByVal start As Int32, ByVal len As Int32) As String
        start = Clamp(start)
        Dim e As Int32 = Clamp(start + Math.Max(len, 0))
        Return txt.ToString(start, e - start)
    End Function

    Public Sub SetSel(ByVal start As Int32, ByVal behind As Int32)
        selStart = Clamp(start)
        selBehind = Clamp(behind)
        If selBehind < selStart Then selBehind = selStart
    End Sub

    Public Function Replace_Sel_Text(ByVal s As String) As RichEdError
        If ReadOnlyFlag Then Return RichEdError.isReadOnly
        s = Normalize(s)
        txt.Remove(selStart, selBehind - selStart)
        txt.Insert(selStart, s)
        selBehind = selStart + s.Length
        SetChanged()
        Return RichEdError.ok
    End Function

    Public Function Insert_Text(ByVal pos As Int32, ByVal s As String) As RichEdError
        SetSel(pos, pos)
        Return Replace_Sel_Text(s)
    End Function

    Public Function Insert_Text(ByVal pos As Int32, ByVal c As Char) As RichEdError
        Return Insert_Text(pos, c.ToString)
    End Function

    ''' <summary>
    ''' Overwrites the character at pos; at a line end or the text end the character is inserted.
    ''' </summary>
    Public Function Overwrite_Text(ByVal pos As Int32, ByVal c As Char) As RichEdError
        pos = Clamp(pos)
        If pos < txt.Length AndAlso txt(pos) <> ChrW(13) AndAlso txt(pos) <> ChrW(12) Then
            SetSel(pos, pos + 1)
        Else
            SetSel(pos, pos)
        End If
        Return Replace_Sel_Text(c.ToString)
    End Function
#End Region

#Region " Clipboard "
    Private Shared Sub PutOnClipboard(ByVal s As String)
        If s.Length = 0 Then Clipboard.Clear() Else Clipboard.SetText(s.Replace(vbCr, vbCrLf))
    End Sub

    Public Sub CopyToClipboard(ByVal start As Int32, ByVal behind As Int32)
        start = Clamp(start)
        PutOnClipboard(GetText(start, Clamp(behind) - start))
    End Sub

    ''' <summary>
    ''' Braille text is copied as it stands.
    ''' </summary>
    Public Sub copy_sel_text(ByVal tr As BrailleCoding.BrailleCodeObject)
        CopyToClipboard(selStart, selBehind)
    End Sub

    ''' <summary>
    ''' With a braille translator (braille file), print text from the clipboard is contracted to
    ''' braille first; text that is already braille goes in unchanged.
    ''' </summary>
    Public Function paste_at_sel(ByVal tr As BrailleCoding.BrailleCodeObject) As RichEdError
        Dim s As String = Clipboard.GetText()
        If String.IsNullOrEmpty(s) Then Return RichEdError.unknown
        If Not tr Is Nothing Then
            Dim isBraille As Boolean = True
            For Each c As Char In s
                If Not Char.IsWhiteSpace(c) AndAlso Not BrailleCoding.BrailleServices.isBrailleUnicode(c) Then isBraille = False : Exit For
            Next
            If Not isBraille Then s = tr.Contract(s, False).content
        End If
        Return Replace_Sel_Text(s)
    End Function
#End Region

#Region " Search and limits "
    ''' <summary>
    ''' Searches start up to behind (-1: the text end), forward or backward. Returns the position
    ''' found, or -1.
    ''' </summary>
    Public Function Find(ByVal what As String, ByVal start As Int32, ByVal behind As Int32, ByVal back As Boolean, ByVal capitals As Boolean, ByVal word As Boolean) As Int32
        If String.IsNullOrEmpty(what) Then Return -1
        If behind < 0 Then behind = txt.Length
        start = Clamp(start) : behind = Clamp(behind)
        Dim s As String = txt.ToString
        Dim cmp As StringComparison = If(capitals, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        Dim p As Int32 = If(back, behind - what.Length, start)
        While p >= start AndAlso p + what.Length <= behind
            If String.Compare(s, p, what, 0, what.Length, cmp) = 0 Then
                If Not word OrElse ((p = 0 OrElse is_word_sep(p - 1)) AndAlso (p + what.Length = s.Length OrElse is_word_sep(p + what.Length))) Then Return p
            End If
            p += If(back, -1, 1)
        End While
        Return -1
    End Function

    Public Function is_word_sep(ByVal pos As Int32) As Boolean
        If pos < 0 OrElse pos >= txt.Length Then Return True
        Return Strings.is_word_break(txt(pos))
    End Function

    ''' <summary>
    ''' Forward: the start of the next word after pos (or the text end). Backward: the start of the
    ''' word before pos (or 0).
    ''' </summary>
    Public Function Find_Word_Start(ByVal pos As Int32, ByVal back As Boolean, ByVal unused As Boolean) As Int32
        pos = Clamp(pos)
        If back Then
            Dim p As Int32 = pos - 1
            While p > 0 AndAlso is_word_sep(p) : p -= 1 : End While
            While p > 0 AndAlso Not is_word_sep(p - 1) : p -= 1 : End While
            Return Math.Max(p, 0)
        End If
        While pos < txt.Length AndAlso Not is_word_sep(pos) : pos += 1 : End While
        While pos < txt.Length AndAlso is_word_sep(pos) : pos += 1 : End While
        Return pos
    End Function

    ''' <summary>
    ''' A sentence starts at the text start and at the first non-blank character after a sentence
    ''' end (. ! ? or a line or page break). In braille text the translator decides which word ends
    ''' a sentence (its sentence-end function returns a positive value).
    ''' </summary>
    Public Function Find_Sentence_Start(ByVal pos As Int32, ByVal back As Boolean, ByVal tr As BrailleCoding.BrailleCodeObject) As Int32
        pos = Clamp(pos)
        Dim fn As BrailleCoding.BrailleCodeObject.fnIsSentenceEnd = Nothing
        If Not tr Is Nothing Then fn = tr.GetIsSentenceEndFunction
        Dim p As Int32 = pos
        Do
            p += If(back, -1, 1)
            If p <= 0 Then Return 0
            If p >= txt.Length Then Return txt.Length
            If IsSentenceStart(p, fn) Then Return p
        Loop
    End Function

    Private Function IsBlank(ByVal c As Char) As Boolean
        Return c = " "c OrElse c = ChrW(9) OrElse c = ChrW(13) OrElse c = ChrW(12) OrElse c = ChrW(160)
    End Function

    Private Function IsSentenceStart(ByVal p As Int32, ByVal fn As BrailleCoding.BrailleCodeObject.fnIsSentenceEnd) As Boolean
        If IsBlank(txt(p)) OrElse Not IsBlank(txt(p - 1)) Then Return False
        Dim q As Int32 = p - 1
        While q >= 0 AndAlso IsBlank(txt(q))
            If txt(q) = ChrW(13) OrElse txt(q) = ChrW(12) Then Return True
            q -= 1
        End While
        If q < 0 Then Return True
        If fn Is Nothing Then Return ".!?".IndexOf(txt(q)) >= 0
        Dim w As Int32 = q
        While w > 0 AndAlso Not IsBlank(txt(w - 1)) : w -= 1 : End While
        Return fn(txt.ToString(w, q - w + 1)) > 0
    End Function

    ''' <summary>
    ''' first is the first character of the unit containing pos; last is its final character
    ''' including the separator, or the text length for the last unit.
    ''' </summary>
    Private Sub Limits(ByVal pos As Int32, ByVal sep As String, ByRef first As Int32, ByRef last As Int32)
        Dim s As String = txt.ToString
        pos = Clamp(pos)
        first = 0
        If pos > 0 Then
            Dim i As Int32 = s.LastIndexOfAny(sep.ToCharArray, pos - 1)
            If i >= 0 Then first = i + 1
        End If
        Dim j As Int32 = If(pos < s.Length, s.IndexOfAny(sep.ToCharArray, pos), -1)
        last = If(j >= 0, j, s.Length)
    End Sub

    Public Sub LineLimits(ByVal pos As Int32, ByRef first As Int32, ByRef last As Int32)
        Limits(pos, vbCr & ChrW(12), first, last)
    End Sub

    Public Sub PageLimits(ByVal pos As Int32, ByRef first As Int32, ByRef last As Int32)
        Limits(pos, ChrW(12), first, last)
    End Sub

    ''' <summary>
    ''' Paragraphs end with an empty line (two or more line breaks) or a page break; the last of
    ''' these breaks belongs to the paragraph.
    ''' </summary>
    Public Sub ParagraphLimits(ByVal pos As Int32, ByRef first As Int32, ByRef last As Int32)
        Dim s As String = txt.ToString
        pos = Clamp(pos)
        first = pos
        While first > 0 AndAlso Not ParEndAt(s, first - 1) : first -= 1 : End While
        last = pos
        While last < s.Length AndAlso Not ParEndAt(s, last) : last += 1 : End While
    End Sub

    Private Function ParEndAt(ByVal s As String, ByVal i As Int32) As Boolean
        If s(i) = ChrW(12) Then Return True
        If s(i) <> ChrW(13) OrElse i = 0 OrElse s(i - 1) <> ChrW(13) Then Return False
        Return i + 1 >= s.Length OrElse s(i + 1) <> ChrW(13)
    End Function
#End Region

#Region " Positions "
    ''' <summary>
    ''' Page, line in page and column of pos, all counted from 1. Pages end at FF, lines at CR.
    ''' </summary>
    Public Sub GetPositionDetails(ByVal pos As Int32, ByRef page As Int32, ByRef line As Int32, ByRef column As Int32)
        pos = Clamp(pos)
        page = 1 : line = 1 : column = 1
        For i As Int32 = 0 To pos - 1
            Select Case txt(i)
                Case ChrW(12) : page += 1 : line = 1 : column = 1
                Case ChrW(13) : line += 1 : column = 1
                Case Else : column += 1
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The position of page, line and column (from 1); values past an end stop at that end.
    ''' </summary>
    Public Function GetPosition(ByVal page As Int32, ByVal line As Int32, ByVal column As Int32) As Int32
        Dim p As Int32 = 0, first, last As Int32
        For i As Int32 = 2 To page
            PageLimits(p, first, last)
            If last >= txt.Length Then Return txt.Length
            p = last + 1
        Next
        PageLimits(p, first, last)
        For i As Int32 = 2 To line
            Dim lf, ll As Int32
            LineLimits(p, lf, ll)
            If ll >= last Then Exit For
            p = ll + 1
        Next
        Dim f, l As Int32
        LineLimits(p, f, l)
        Return Math.Min(p + Math.Max(column, 1) - 1, l)
    End Function

    Public Function GetFreeRamKB() As Int32
        Return CInt(New Microsoft.VisualBasic.Devices.ComputerInfo().AvailablePhysicalMemory \ 1024UL)
    End Function
#End Region

#Region " Files "
    ''' <summary>
    ''' Writes the text (or the selection) as RTF or as text in the type's encoding. Returns 0 on
    ''' success and 1 on failure. A save to a temporary file marks only the backup state as
    ''' unchanged.
    ''' </summary>
    Public Function Save_File(ByVal fname As String, ByVal type As clsEditorFileType, ByVal selOnly As Boolean, ByVal params As String, ByVal toTemp As Boolean) As Int32
        Dim s As String = If(selOnly, GetText(selStart, selBehind - selStart), txt.ToString)
        Try
            If type.IsRTF Then
                File.WriteAllText(fname, ToRtf(s, params), Encoding.ASCII)
            Else
                File.WriteAllText(fname, s.Replace(vbCr, vbCrLf), type.Encoding)
            End If
        Catch ex As Exception
            Return 1
        End Try
        changedSinceTemp = False
        If Not toTemp Then changed = False
        Return 0
    End Function

    ''' <summary>
    ''' Reads a file into the text (or at the selection). A byte order mark sets the text type to
    ''' the matching Unicode type. An RTF file returns the parameters stored in it. Returns 0 on
    ''' success and 1 if the file cannot be read.
    ''' </summary>
    Public Function Read_File(ByVal fname As String, ByVal type As clsEditorFileType, ByVal insert As Boolean, ByRef params As String) As Int32
        Dim b() As Byte, s As String
        params = ""
        Try
            b = File.ReadAllBytes(fname)
        Catch ex As Exception
            Return 1
        End Try
        Dim head As String = Encoding.ASCII.GetString(b, 0, Math.Min(b.Length, 5))
        ' Braille files and converted documents keep their type.
        Dim retype As Boolean = Not type.IsBraille AndAlso Not type.isReadOnly
        If head = "{\rtf" Then
            s = FromRtf(Encoding.GetEncoding(1252).GetString(b), params)
            If retype Then type.type = enEditorFileType.RTF
        ElseIf b.Length >= 2 AndAlso b(0) = &HFF AndAlso b(1) = &HFE Then
            s = Encoding.Unicode.GetString(b, 2, b.Length - 2)
            If retype Then type.type = enEditorFileType.UnicodeText
        ElseIf b.Length >= 2 AndAlso b(0) = &HFE AndAlso b(1) = &HFF Then
            s = Encoding.BigEndianUnicode.GetString(b, 2, b.Length - 2)
            If retype Then type.type = enEditorFileType.UnicodeText_BigEndian
        ElseIf b.Length >= 3 AndAlso b(0) = &HEF AndAlso b(1) = &HBB AndAlso b(2) = &HBF Then
            s = Encoding.UTF8.GetString(b, 3, b.Length - 3)
            If retype Then type.type = enEditorFileType.UTF8
        ElseIf retype AndAlso type.IsRTF AndAlso b.Length > 0 Then
            s = Encoding.GetEncoding(1252).GetString(b)
            type.type = enEditorFileType.AnsiText
        ElseIf type = enEditorFileType.BRF Then
            s = Encoding.GetEncoding(28591).GetString(b) ' a BRF file read as it is (no braille code to convert it)
        Else
            s = type.Encoding.GetString(b)
        End If
        s = Normalize(s)
        If insert Then
            txt.Remove(selStart, selBehind - selStart)
            txt.Insert(selStart, s)
            SetChanged()
        Else
            txt.Length = 0
            txt.Append(s)
            selStart = 0 : selBehind = 0
            SetChanged()
            changed = False
            changedSinceTemp = False
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Plain RTF: line breaks as \par, page breaks as \page, characters beyond ASCII as \u. The
    ''' parameters go into an ignorable \*\ntparams group.
    ''' </summary>
    Private Shared Function ToRtf(ByVal s As String, ByVal params As String) As String
        Dim r As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0 Tahoma;}}")
        If Not String.IsNullOrEmpty(params) Then r.Append("{\*\ntparams " & params & "}")
        r.Append(vbCrLf)
        For Each c As Char In s
            Select Case c
                Case "\"c, "{"c, "}"c : r.Append("\" & c)
                Case ChrW(13) : r.Append("\par" & vbCrLf)
                Case ChrW(12) : r.Append("\page" & vbCrLf)
                Case ChrW(9) : r.Append("\tab ")
                Case Else
                    If AscW(c) < 128 Then r.Append(c) Else r.Append("\u" & CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0)).ToString & "?")
            End Select
        Next
        r.Append("}")
        Return r.ToString
    End Function

    ''' <summary>
    ''' Reads the text of an RTF document: groups of fonts, colours, styles, document info and
    ''' ignorable destinations are skipped.
    ''' </summary>
    Private Shared Function FromRtf(ByVal rtf As String, ByRef params As String) As String
        Dim r As New StringBuilder
        Dim skip As New Stack(Of Boolean)
        Dim skipping As Boolean = False, uc As Int32 = 1, drop As Int32 = 0
        Dim i As Int32 = 0
        While i < rtf.Length
            Dim c As Char = rtf(i)
            If c = "{"c Then
                skip.Push(skipping) : i += 1
                If rtf.Substring(i).StartsWith("\*\ntparams ") Then
                    Dim e As Int32 = rtf.IndexOf("}"c, i)
                    params = rtf.Substring(i + 11, e - i - 11)
                End If
                If rtf.Substring(i).StartsWith("\*") Then skipping = True
            ElseIf c = "}"c Then
                If skip.Count > 0 Then skipping = skip.Pop()
                i += 1
            ElseIf c = "\"c Then
                i += 1
                If i >= rtf.Length Then Exit While
                c = rtf(i)
                If "\{}".IndexOf(c) >= 0 Then
                    If Not skipping Then r.Append(c)
                    i += 1
                ElseIf c = "'"c Then
                    If Not skipping AndAlso drop = 0 Then r.Append(Encoding.GetEncoding(1252).GetString(New Byte() {Convert.ToByte(rtf.Substring(i + 1, 2), 16)}))
                    If drop > 0 Then drop -= 1
                    i += 3
                ElseIf Char.IsLetter(c) Then
                    Dim w As Int32 = i
                    While i < rtf.Length AndAlso Char.IsLetter(rtf(i)) : i += 1 : End While
                    Dim word As String = rtf.Substring(w, i - w)
                    Dim n As Int32 = i
                    If i < rtf.Length AndAlso (rtf(i) = "-"c OrElse Char.IsDigit(rtf(i))) Then i += 1
                    While i < rtf.Length AndAlso Char.IsDigit(rtf(i)) : i += 1 : End While
                    Dim num As Int32 = 0
                    If i > n Then num = Int32.Parse(rtf.Substring(n, i - n))
                    If i < rtf.Length AndAlso rtf(i) = " "c Then i += 1
                    Select Case word
                        Case "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer"
                            skipping = True
                        Case "par", "line"
                            If Not skipping Then r.Append(vbCr)
                        Case "page"
                            If Not skipping Then r.Append(ChrW(12))
                        Case "tab"
                            If Not skipping Then r.Append(ChrW(9))
                        Case "uc"
                            uc = num
                        Case "u"
                            If Not skipping Then r.Append(ChrW(If(num < 0, num + 65536, num)))
                            drop = uc
                    End Select
                Else
                    i += 1
                End If
            ElseIf c = vbCr OrElse c = vbLf Then
                i += 1
            Else
                If drop > 0 Then
                    drop -= 1
                ElseIf Not skipping Then
                    r.Append(c)
                End If
                i += 1
            End If
        End While
        Return r.ToString
    End Function
#End Region

End Class
