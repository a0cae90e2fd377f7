' Wraps a RichEdit control as a text editor driven by braille keys and a PC keyboard, keeping its
' own cursor, a bookmark and a marked block (clsMarkers). Every edit reports its start and size
' change through update_rel_pointers, which keeps markers and bookmark aligned with the text.
' putKey maps device key strings and Windows key codes to navigation, marking, deletion and
' character input; character input becomes an insert, overwrite, append or grade 2 contracted
' insert depending on the settings. The braille display pulls its cells through the nested
' clsBrlOut, whose GetDots calls back here: it reads the text around the cursor, builds a
' clsBrlData word list (contracted when reading contracted), chooses a window start and returns
' the dots with the cursor cell and marker range. Files load and save through the RichEdit; BRF,
' Word and PowerPoint files first pass through a temporary file, and cursor and bookmark are kept
' as per-file metadata.
Imports nt.BrailleCoding
Imports nt.Config
Imports nt.Braille
Imports nt.Strings


Friend Class clsRichEdit_SR

    ''' <summary>
    ''' The edit control that holds the text. The constructor creates it after init, and GetDots
    ''' returns blank cells while it is Nothing.
    ''' </summary>
    Public WithEvents RichTextBox As RichEdit
    Public ReadOnly Property original_state() As Boolean
        Get
            Return RichTextBox.original_state()
        End Get
    End Property

    ''' <summary>
    ''' Backing field of the cursor property. Most code goes through the clamping setter, but
    ''' insert_char, overwrite_char, insert and read_file use it directly.
    ''' </summary>
    Private curpos As Int32
    Friend gotMetadata As Boolean = False
    ''' <summary>
    ''' Text position saved by SetBookmark; -1 means no bookmark. init sets -1, and
    ''' update_rel_pointer turns any position pushed below 0 back into -1, which JumpToBookmark
    ''' rejects.
    ''' </summary>
    Private bookmark As Int32
    Private _readonly As Boolean = False
    Private _IsBrailleFile As Boolean = False
    Private WithEvents markers As clsMarkers
    ''' <summary>
    ''' Spell levels for characters and words. putKey resets both to 0 after every key except where
    ''' a character or word command clears the matching reset flag, and the switch_spell_level
    ''' methods cycle them through 1..3 and 1..2.
    ''' </summary>
    Private SpellLevelChar As Int32 = 0
    Private SpellLevelWord As Int32 = 0
    ''' <summary>
    ''' Set by putKey when a Windows key code arrives or the R key flag is among pure braille keys,
    ''' and forced True by DelPx before it deletes.
    ''' </summary>
    Private B0_pressed As Boolean = False
    ''' <summary>
    ''' Cursor offset from its line start, stored after every key except line up and line down, so
    ''' repeated vertical moves keep aiming at the same column. Example: cursor 7 in a line starting
    ''' at 0 gives 7; line_up into a line spanning 20..24 targets 27 and is clipped to 24.
    ''' </summary>
    Private ColumnForLineJumps As Int32 = 0
    ''' <summary>
    ''' left and right mean the part of a unit before or after the cursor; actual means the whole
    ''' unit the cursor is in.
    ''' </summary>
    Public Enum enDir
        left
        right
        actual
    End Enum
#Region " As Bookmark "
    Public Sub SetBookmark()
        bookmark = cursor
    End Sub

    ''' <summary>
    ''' Succeeds only for a bookmark from 0 to the current text length, so the -1 "no bookmark"
    ''' value and a bookmark left beyond a shortened text both return False without moving the
    ''' cursor.
    ''' </summary>
    Public Function JumpToBookmark() As Boolean
        Dim jump As Boolean
        If bookmark >= 0 AndAlso bookmark <= RichTextBox.TextLength Then
            cursor = bookmark
            BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateCommon
            jump = True
        Else
            jump = False
        End If
        Return jump
    End Function

    ''' <summary>
    ''' The cursor setter clamps pos into 0..length. Both spell levels are reset, so the next spell
    ''' key starts from its first level.
    ''' </summary>
    Public Function JumpToPosition(ByVal pos As Int32) As Boolean
        cursor = pos
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateCommon
        SpellLevelChar = 0
        SpellLevelWord = 0

    End Function
#End Region

#Region " As readonly "
    ''' <summary>
    ''' The control becomes read-only when the file is read-only or when the braille cursor is
    ''' hidden, so no keystroke can change text the user cannot see.
    ''' </summary>
    Public Property ReadOnlyFlag() As Boolean
        Get
            Return _readonly
        End Get
        Set(ByVal Value As Boolean)
            _readonly = Value
            RichTextBox.ReadOnlyFlag = _readonly Or Not CursorVisible
        End Set
    End Property
#End Region

#Region " Visibility "
    ''' <summary>
    ''' The visibility lives in the braille output interface; setting it also sets marker visibility
    ''' and recomputes the control's read-only state from both flags. Contracted reading hides it,
    ''' and moves such as char_right, to_end or JumpPx show it again.
    ''' </summary>
    Private Property CursorVisible() As Boolean
        Get
            Return BrlOutIfc.cursor_visible
        End Get

        Set(ByVal Value As Boolean)
            BrlOutIfc.cursor_visible = Value
            BrlOutIfc.markers_visible = Value
            RichTextBox.ReadOnlyFlag = _readonly Or Not CursorVisible
        End Set
    End Property

#End Region

#Region " Braille Formatting "
    ''' <summary>
    ''' Braille files use the current BRF translator; for other files the result is Nothing, which
    ''' is what sentence search, copy, paste and saving receive in that case.
    ''' </summary>
    Public Function BrlTranslator() As BrailleCodeObject
        If IsBrailleFile Then
            Return BRF.CurrentTranslator
        Else
            Return Nothing
        End If
    End Function
    Public Property IsBrailleFile() As Boolean
        Get
            Return _IsBrailleFile
        End Get
        Set(ByVal Value As Boolean)
            _IsBrailleFile = Value
        End Set
    End Property

    Private ReadOnly Property BrlWholeWordsOnly() As Boolean
        Get
            Return EditorSettings.BrlShowWholeWords
        End Get
    End Property

    Private ReadOnly Property BrlShowFormattingChars() As Boolean
        Get
            Return EditorSettings.BrlShowFormattingChars
        End Get
    End Property

#End Region

#Region " Grade2 "
    ''' <summary>
    ''' Contracted reading and contracted typing are both switched off for braille files and while
    ''' the computer braille master switch is on, whatever the editor settings say.
    ''' </summary>
    Private Function ReadContracted() As Boolean
        Return EditorSettings.ReadContracted AndAlso Not IsBrailleFile AndAlso Not BrailleSettings.MasterswitchComputerbraille
    End Function

    Private Function TypeContracted() As Boolean
        Return EditorSettings.TypeContracted AndAlso Not IsBrailleFile AndAlso Not BrailleSettings.MasterswitchComputerbraille
    End Function
    ''' <summary>
    ''' Contracted typing also needs the grade 2 translator able to contract and decontract, because
    ''' insert_char_contracted does both on each keystroke.
    ''' </summary>
    Friend Function isGrade2TextInput() As Boolean
        Return Not IsBrailleFile AndAlso TypeContracted() AndAlso clsGrade2Translator.CanDecontract() AndAlso clsGrade2Translator.CanContract()
    End Function
    ''' <summary>
    ''' InputMode 2 sends every inserted character to the text end, but not while grade 2 text input
    ''' is active.
    ''' </summary>
    Private Function isAppendMode() As Boolean
        Return EditorSettings.InputMode = 2 AndAlso Not isGrade2TextInput()
    End Function
#End Region

#Region " Objects "
    Private ReadOnly Property EchoLevel() As enKbdEcho
        Get
            Return Keyboard.settings.KeyboardEcho
        End Get
    End Property

    Public Enum enKbdEcho
        off
        word
        charact
        w_and_char
    End Enum

#End Region

#Region "Command event"
    Public Event TextChanged()
    ''' <summary>
    ''' Raised before a sentence, line, paragraph, page or block is deleted. DoItImmediate starts
    ''' True, so with no handler the deletion goes ahead; a handler sets it False to cancel.
    ''' </summary>
    Public Event AskIfDelete(ByVal unit As enTextUnit, ByVal dir As enDir, ByRef DoItImmediate As Boolean)
    ''' <summary>
    ''' Raised instead of changing the text when the grade 2 translator decontracts whole words
    ''' only: txt is the word before the cursor, ptxt its start, cur the cursor and NewTxt the typed
    ''' character, with a space added when a space was typed too.
    ''' </summary>
    Public Event Grade2InputWord(ByVal txt As String, ByVal ptxt As Int32, ByVal cur As Int32, ByVal NewTxt As String)

    Private Sub RichTextBox_TextChanged() Handles RichTextBox.TextChanged
        RaiseEvent TextChanged()
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' The setter clamps into 0..TextLength, so every position from 0 up to and including the text
    ''' end is valid. Example: with 10 characters, 15 becomes 10 and -3 becomes 0.
    ''' </summary>
    Public Property cursor() As Int32
        Get
            Return curpos
        End Get
        Set(ByVal value As Int32)
            If value > RichTextBox.TextLength Then
                value = RichTextBox.TextLength
            End If
            If value < 0 Then value = 0

            If curpos = value Then Exit Property
            curpos = value
        End Set
    End Property

    Public ReadOnly Property length() As Int32
        Get
            Return RichTextBox.TextLength
        End Get
    End Property

#End Region

#Region " Constructor / Init "
    ''' <summary>
    ''' markers must exist before init, which clears them, and the RichEdit must exist before
    ''' ShowText asks the braille display to redraw.
    ''' </summary>
    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal left As Int32, ByVal top As Int32, ByVal width As Int32, ByVal height As Int32)
        markers = New clsMarkers
        init()
        RichTextBox = New RichEdit(parent, left, top, width, height)
        ShowText()
    End Sub
#End Region

#Region " Braille I/O "
    ''' <summary>
    ''' A field initializer, so it runs at the start of the constructor and BrlOutIfc already exists
    ''' when ShowText and the CursorVisible property use it.
    ''' </summary>
    Private BrlOutIfc As New clsBrlOut(Me)

    ''' <summary>
    ''' Adapter that lets the braille output interface ask this editor for the dots of each device;
    ''' it holds only a reference back to the editor.
    ''' </summary>
    Private Class clsBrlOut
        Inherits clsBrlOutIfc
        Private parent As clsRichEdit_SR

        Public Sub New(ByVal parent As clsRichEdit_SR)
            MyBase.New()
            Me.parent = parent
            cursor_visible = True
        End Sub

        Public Overrides Function GetDots(ByVal BrlDev As clsBrlOutDev, ByRef NewCursorPos As Integer, ByRef NewCursorMode As clsBrlOutDev.enCursorMode, ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()
            Return parent.GetDots(BrlDev, NewCursorPos, NewCursorMode, MarkerStart, MarkerLength)
        End Function
    End Class

    ''' <summary>
    ''' Builds one display line for a device. It takes the text around the cursor, keeps the
    ''' device's stored window start inside that text, picks a start by words or through the output
    ''' interface, lays words into cells and, when the cursor falls outside the window, moves the
    ''' window to it. It also returns the cursor cell, cursor mode and marker range, and stores the
    ''' start for the next call.
    ''' </summary>
    Private Function GetDots(ByVal BrlDev As clsBrlOutDev, ByRef NewCursorPos As Int32, ByRef NewCursorMode As clsBrlOutDev.enCursorMode, ByRef MarkerStart As Int32, ByRef MarkerLength As Int32) As Byte()
        Dim brlstr As String
        Dim brl As clsBrlData
        Dim pA_cur As Int32 'absolute start of contracted text
        Dim startpos As Int32
        Dim WholeWords, CV, ShowFormattingChars As Boolean

        ' Window starts are kept per device number, so several braille devices can show different
        ' parts of the text.
        startpos = BrlOutIfc.StartPos(BrlDev.BrlDevNum)
        CV = CursorVisible : WholeWords = BrlWholeWordsOnly : ShowFormattingChars = BrlShowFormattingChars
        If RichTextBox Is Nothing Then
            Return Tables.str2dots("", BrlDev.CellCnt)
        Else
            Dim txt As String = GetTextAroundCursor(cursor, pA_cur)
            ' The fetched text covers only the cursor's line, and at most 1000 characters either
            ' side; a stored start before it is moved to its first character.
            If startpos < pA_cur Then
                startpos = pA_cur
                BrlOutIfc.StartPos(BrlDev.BrlDevNum) = pA_cur
            End If
            brl = New clsBrlData(txt, pA_cur, cursor, WholeWords, CV, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
            ' With whole words or contracted reading the start snaps to a word boundary; otherwise
            ' the output interface derives the start from the last command, clamped into the
            ' fetched text.
            If WholeWords Or ReadContracted() Then
                brl.AdjustStartposToWordstart(startpos)
            Else
                Dim realtextlen As Int32 = length
                If ReadOnlyFlag AndAlso realtextlen > 0 Then realtextlen -= 1  'last char = end marker, not input position
                startpos = BrlOutIfc.GetNewStartPos(BrlDev, pA_cur, realtextlen, cursor, BrlOutIfc.LastCmd)
                If startpos < pA_cur Then startpos = pA_cur
                ' Example: text fetched from 100 with 50 characters allows starts from 100 to 149.
                If startpos > pA_cur + txt.Length - 1 Then startpos = pA_cur + txt.Length - 1
            End If

            brl.InitShownWords(startpos)
            ' GetRelCur is negative when the cursor is not in the window (-1 before it, -2 after
            ' it); FindStartPos then picks a start that shows the cursor and the words are laid
            ' out again.
            If brl.ShownWords.GetRelCur < 0 Then
                startpos = brl.FindStartPos(startpos, length)
                brl.InitShownWords(startpos)
            End If

            brlstr = brl.ShownWords.GetBraille
            NewCursorPos = brl.ShownWords.GetRelCur
            brl.ShownWords.GetRelMarkers(markers, MarkerStart, MarkerLength)
            NewCursorMode = brl.GetCursorMode
            ' Without formatting characters, each word break character in the cells is shown as a
            ' blank.
            If Not ShowFormattingChars Then brlstr = substitute_formatting_chars(brlstr)
            brl = Nothing
            BrlOutIfc.StartPos(BrlDev.BrlDevNum) = startpos
            ' Line up and line down leave the stored column alone so the device keeps the same
            ' column across vertical jumps.
            If BrlOutIfc.LastCmd <> clsBrlOutIfc.enLastCmd.LineUp AndAlso BrlOutIfc.LastCmd <> clsBrlOutIfc.enLastCmd.LineDown Then
                BrlDev.StartColumnForLineJumps = startpos - pA_cur
            End If
            Return Tables.str2dots(brlstr, BrlDev.CellCnt)
        End If

    End Function

    ''' <summary>
    ''' Replaces each character returned by word_break_chars with a space, one Replace per
    ''' character.
    ''' </summary>
    Private Function substitute_formatting_chars(ByVal s As String) As String
        Dim break() As Char = word_break_chars().ToCharArray, br As Char
        For Each br In break
            s = s.Replace(br, " ")
        Next
        Return s
    End Function

    Private Function GetTextAroundCursor(ByVal cur As Int32, ByRef p_txt As Int32) As String
        Dim first As Int32
        Dim last As Int32
        Dim EOFlag As Boolean
        Dim txt As String

        GetLineLimits(cur, first, last)
        ' Example: cursor 5000 in a line starting at 3000 makes the piece start at 4000.
        If cur - first > 1000 Then first = cur - 1000
        If last - cur > 1000 Then last = cur + 1000

        If last = length Then
            EOFlag = True
            Dim ln As Int32 = last - first
            If ln > 0 Then
                txt = RichTextBox.GetText(first, ln)
            Else
                txt = ""
            End If

        Else
            Dim ln As Int32 = last - first + 1
            If ln > 0 Then
                txt = RichTextBox.GetText(first, ln)
            Else
                txt = ""
            End If
        End If

        If EOFlag Then
            txt &= " "
        End If
        p_txt = first : Return txt
    End Function

#End Region

#Region " show text on Braille device "
    Public Sub ShowText()
        BrlOutIfc.updateBrl(False)
    End Sub
#End Region

#Region " Commands as from Commands.ini4 "
    ''' <summary>
    ''' Moves one window back: the cursor first goes to one before the current start, then either to
    ''' a start found word by word or CellCnt characters back, never before the line start. Example:
    ''' start 80, 40 cells, line starting at 60: 80 - 40 = 40 is raised to 60. Only the word branch
    ''' stores the new start; the other sets just the cursor.
    ''' </summary>
    Private Sub JumpWindowLeft(ByVal BrlDev As clsBrlOutDev)
        Dim brl As clsBrlData
        Dim startpos As Int32
        Dim brlstr As String
        Dim first, last, pA_txt As Int32
        Dim WholeWords As Boolean

        startpos = BrlOutIfc.StartPos(BrlDev.BrlDevNum)
        If ReadContracted() Then CursorVisible = False

        ' At the text start there is nothing further left, so the cursor stays at 0.
        If startpos <= 0 Then
            cursor = 0
        Else
            cursor = startpos - 1    'same as Windows ->one char left

            WholeWords = BrlWholeWordsOnly
            If WholeWords Or ReadContracted() Then
                brlstr = GetTextAroundCursor(cursor, pA_txt)
                brl = New clsBrlData(brlstr, pA_txt, cursor, WholeWords, CursorVisible, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
                startpos = brl.FindStartPos(startpos, length)
                cursor = startpos
                BrlOutIfc.StartPos(BrlDev.BrlDevNum) = startpos
            Else
                GetLineLimits(cursor, first, last)
                startpos = startpos - BrlDev.CellCnt
                If startpos < first Then startpos = first
                cursor = startpos
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lays out the current window, then puts the cursor and the stored start on the first position
    ''' after its last shown character. If the clamp in the cursor setter leaves the cursor at or
    ''' before that character, the stored start is left unchanged.
    ''' </summary>
    Private Sub JumpWindowRight(ByVal BrlDev As clsBrlOutDev)
        Dim brl As clsBrlData
        Dim startpos As Int32
        Dim brlstr As String
        Dim pA_txt As Int32
        Dim newstartpos As Int32

        startpos = BrlOutIfc.StartPos(BrlDev.BrlDevNum)

        brlstr = GetTextAroundCursor(cursor, pA_txt)
        brl = New clsBrlData(brlstr, pA_txt, cursor, BrlWholeWordsOnly, CursorVisible, ReadOnlyFlag, BrlDev.CellCnt, TypeContracted, ReadContracted)
        brl.InitShownWords(startpos)
        newstartpos = brl.ShownWords.GetEndPos()
        cursor = newstartpos + 1
        If cursor > newstartpos Then BrlOutIfc.StartPos(BrlDev.BrlDevNum) = cursor
        If ReadContracted() Then CursorVisible = False

    End Sub

    ''' <summary>
    ''' Routing key: Plist(0) is the pressed cell, mapped to a text position through the window as
    ''' it is now shown. In a contracted word the cursor goes to the word start and the result is
    ''' False, so DelPx and MarkPx do nothing there.
    ''' </summary>
    Private Function JumpPx(ByVal ie As Keyboard.clsDeviceKeys, Optional ByVal quiet As Boolean = False) As Boolean
        Dim brl As clsBrlData
        Dim pA_txt As Int32
        Dim brlstr As String
        Dim found As Boolean

        Dim k As Keyboard.clsDeviceKeys.clsPDkeys = ie.PDkeys
        Dim i As Int32 = CInt(k.Plist(0))
        brlstr = GetTextAroundCursor(cursor, pA_txt)
        brl = New clsBrlData(brlstr, pA_txt, cursor, BrlWholeWordsOnly, CursorVisible, ReadOnlyFlag, k.BrlDev.CellCnt, TypeContracted, ReadContracted)
        brl.InitShownWords(BrlOutIfc.StartPos(k.BrlDev.BrlDevNum))
        Dim IsContracted As Boolean
        cursor = brl.ShownWords.GetAbsPos(i, IsContracted)
        found = Not IsContracted
        CursorVisible = True

        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input
        Return found

    End Function

    ''' <summary>
    ''' Deletes the character under the pressed cell, after JumpPx has moved the cursor there.
    ''' </summary>
    Private Sub DelPx(ByVal ie As Keyboard.clsDeviceKeys)
        If JumpPx(ie, True) Then
            B0_pressed = True 'force delete
            del_act_char()
        End If
    End Sub

    Private Sub MarkPx(ByVal ie As Keyboard.clsDeviceKeys)
        If JumpPx(ie, True) Then
            mark_char(cursor)
        End If
    End Sub

#End Region

#Region "Grade 2 File Converting"
    ''' <summary>
    ''' Converts the whole text in chunks that end at the next sentence start; a chunk over 500
    ''' characters ends at its line end, and any chunk is cut to 1000. Characters between word
    ''' breaks collect in ContrWord and are contracted or decontracted as one word; word breaks are
    ''' copied. Each chunk's original characters are replaced by the converted text, and the next
    ''' chunk starts after it. Returns 1 when read-only or when a replace fails, else 0.
    ''' </summary>
    Public Function Grade2ConvertFile(ByVal decontract As Boolean) As Int32

        Dim first, last As Int32
        Dim bufmax As Int32 = 5000
        Dim ch As Char, txt As String
        Dim start, endH, startH As Int32
        Dim endReached As Boolean = False
        If ReadOnlyFlag Then
            Return 1
        End If

        cursor = 0
        start = 0
        Dim orig_txt As String
        Dim ContrWord As String = ""
        txt = ""
        Do
            startH = start
            ' Find_Sentence_Start searching forward gives the end of this chunk.
            endH = RichTextBox.Find_Sentence_Start(start, False, BrlTranslator)
            If endH - startH > 500 Then
                RichTextBox.LineLimits(startH, first, last)
                If last + 1 < endH Then endH = last + 1
            End If
            If endH - startH > 1000 Then endH = startH + 1000
            orig_txt = RichTextBox.GetText(startH, endH - startH)

            ' An empty chunk means the text end; the single space flushes a word still held in
            ' ContrWord, and the emptied orig_txt makes the final replacement an insertion at
            ' start instead of replacing anything.
            If orig_txt = "" Then
                endReached = True
                orig_txt = " "
            End If
            If Not decontract Then orig_txt = clsGrade2Translator.ParseBeforeContract(orig_txt)

            ' A word cut by the chunk end stays in ContrWord: its characters are removed with this
            ' chunk and written out whole, converted, at the start of the next chunk's
            ' replacement.
            For Each ch In orig_txt
                If is_word_break(ch) Then
                    If ContrWord.Length > 0 Then
                        If decontract Then
                            If IsBrailleFile Then
                                txt &= BrlTranslator.Decontract(ContrWord).content
                            Else
                                txt &= clsGrade2Translator.Decontract(ContrWord)
                            End If
                        Else
                            txt &= clsGrade2Translator.Contract(ContrWord, False)
                        End If
                        ContrWord = ""
                    End If
                    If Not endReached Then
                        txt &= ch
                    Else
                        orig_txt = ""
                    End If
                Else
                    ContrWord &= ch
                End If
            Next
            RichTextBox.SetSel(start, start + orig_txt.Length)
            If RichTextBox.Replace_Sel_Text(txt) <> RichEdError.ok Then
                Return 1
            End If

            ' Advancing by the converted length keeps start on the first unconverted character,
            ' since the text before it has just changed length.
            start += txt.Length
            cursor = start
            BrlOutIfc.updateBrl(False)
            txt = ""
        Loop Until endReached

        cursor = 0
        Return 0
    End Function

#End Region

#Region "Insert"
    ''' <summary>
    ''' Inserts at the cursor, or at the text end when append is set. Markers and bookmark at or
    ''' after the insert point move by the inserted length; the cursor itself stays where it is.
    ''' </summary>
    Public Sub insert(ByVal str As String, Optional ByVal append As Boolean = False)
        If str = String.Empty Then Exit Sub
        If append Then cursor = length
        RichTextBox.SetSel(curpos, curpos)
        Select Case RichTextBox.Replace_Sel_Text(str)
            Case RichEdError.ok
                update_rel_pointers(curpos, str.Length)
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
    End Sub

    ''' <summary>
    ''' A line break is inserted as a single carriage return, Chr(13), at the cursor or at the text
    ''' end in append mode.
    ''' </summary>
    Public Sub insert_line_feed()
        insert_char(Chr(13), isAppendMode())
    End Sub

    ''' <summary>
    ''' A paragraph separator is two carriage returns.
    ''' </summary>
    Public Sub insert_paragraph_separator()
        insert_char(Chr(13), isAppendMode())
        insert_char(Chr(13), isAppendMode())
    End Sub

    ''' <summary>
    ''' A page separator is a form feed, Chr(12).
    ''' </summary>
    Public Sub insert_page_separator()
        insert_char(Chr(12), isAppendMode())
    End Sub

    Public Sub insert_tab()
        insert_char(Chr(9), isAppendMode())
    End Sub

#End Region

#Region "Cut, Copy, Paste"
    'cut:
    Public Function cut() As Int32
        ' Without a valid marked block only a hint is shown and 1 is returned.
        If markers.status = clsMarkers.enStatus.invalid Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_NoValidMarkers, StandardDialogs.MsgBox.enHintType.dispensable)
            Return 1
        End If
        ' The block is copied through the translator first, then deleted by replacing the
        ' selection with nothing.
        RichTextBox.SetSel(markers.start, markers.behind)
        RichTextBox.copy_sel_text(BrlTranslator)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                ' A cursor inside the block moves to the block start; one after it moves back by
                ' the block length. Example: block 10..15 (length 5): cursor 12 becomes 10, cursor
                ' 20 becomes 15. The property is passed ByRef, so the shifted value is written
                ' back through its setter.
                If cursor >= markers.start And cursor < markers.behind Then
                    cursor = markers.start
                Else
                    update_rel_pointer(cursor, markers.start, -markers.length)
                End If
                update_rel_pointers(markers.start, -markers.length)
                markers.clear()
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select


    End Function

    ''' <summary>
    ''' Copies the marked block through the translator; with invalid markers only a hint is shown
    ''' and 1 is returned.
    ''' </summary>
    Public Function copy() As Int32
        If markers.status = clsMarkers.enStatus.invalid Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_NoValidMarkers, StandardDialogs.MsgBox.enHintType.hint)
            Return 1
        End If
        RichTextBox.SetSel(markers.start, markers.behind)
        RichTextBox.copy_sel_text(BrlTranslator)
    End Function

    ''' <summary>
    ''' The pasted amount is measured as the growth of the text length; markers and bookmark at or
    ''' after the cursor move by it, and the cursor moves to the end of the pasted text.
    ''' </summary>
    Public Sub paste()
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        RichTextBox.SetSel(cursor, cursor)
        Dim sel_len As Int32 = RichTextBox.TextLength
        Select Case RichTextBox.paste_at_sel(BrlTranslator)
            Case RichEdError.ok
                sel_len = RichTextBox.TextLength - sel_len
                update_rel_pointers(cursor, sel_len)
                cursor += sel_len
                Audio.BusyBeep_Stop(False)
            Case RichEdError.isReadOnly
                Audio.BusyBeep_Stop(False)
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
            Case Else
                Audio.BusyBeep_Stop(False)
        End Select
        Audio.BusyBeep_Stop(False)
    End Sub

#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes the marked block only after the AskIfDelete confirmation.
    ''' </summary>
    Public Sub delete()
        del_marked_block_dlg()
    End Sub

    ''' <summary>
    ''' Replaces old_length characters at start. Pointers at or after start move by the length
    ''' difference. Example: start 10, old length 4, new text of 6: markers and bookmark from 10 on
    ''' move by +2. The cursor is not moved.
    ''' </summary>
    Public Sub replace(ByVal start As Int32, ByVal old_length As Int32, ByVal new_txt As String)
        If ReadOnlyFlag Then Exit Sub
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        RichTextBox.SetSel(start, start + old_length)
        Select Case RichTextBox.Replace_Sel_Text(new_txt)
            Case RichEdError.ok
                update_rel_pointers(start, new_txt.Length - old_length)
            Case RichEdError.isReadOnly
        End Select
        Audio.BusyBeep_Stop(False)
    End Sub
#End Region

#Region " Search and Replace "
    ''' <summary>
    ''' A forward search starts one past the cursor, so repeating the search finds the next hit
    ''' instead of the current one; a backward search covers 0 up to the cursor. A hit moves the
    ''' cursor; a miss shows a hint. Returns the hit position, negative when nothing is found.
    ''' </summary>
    Public Function find(ByVal s_data As clsDlgSearchData) As Int32
        Dim pos As Int32
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        Dim start, behind As Int32
        If s_data.back Then
            start = 0
            behind = cursor
        Else
            behind = -1
            If cursor < length Then
                start = cursor + 1
            Else
                start = cursor
            End If
        End If
        pos = RichTextBox.Find(s_data.SearchFor, start, behind, s_data.back, s_data.capitals, s_data.word)
        If pos >= 0 Then cursor = pos
        Audio.BusyBeep_Stop(False)
        If pos < 0 Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_NotFound, StandardDialogs.MsgBox.enHintType.hint)
        End If
        Return pos
    End Function

#End Region

#Region " Save / Read "
    Public Function save_file(ByVal fname As String, ByVal filetype As clsEditorFileType, ByVal brfSettings As BRFparameters, ByVal selection_only As Boolean, ByVal parstring As String, Optional ByVal SaveToTempFile As Boolean = False) As Int32
        Dim rv As Int32
        Dim fn As String = fname
        ' For BRF the RichEdit first writes a file named fname plus "u", which BRF.saveFile
        ' converts into fname; the intermediate file is then deleted.
        If filetype = enEditorFileType.BRF Then fn &= "u"
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        rv = RichTextBox.Save_File(fn, filetype, selection_only, parstring, SaveToTempFile)
        If rv = 0 AndAlso filetype = enEditorFileType.BRF Then
            If brfSettings Is Nothing Then brfSettings = New BRFparameters()
            BRF.saveFile(fn, fname, brfSettings, BrlTranslator, Nothing)
        End If
        If fn <> fname Then IO.File.Delete(fn)
        ' Metadata is written only after a successful save, so a failed save keeps the earlier
        ' cursor and bookmark record.
        If rv = 0 Then save_metadata(fname)
        Audio.BusyBeep_Stop(False)
        Return rv
    End Function

    ''' <summary>
    ''' Stores the cursor and bookmark for this file name; read_file restores them on the next
    ''' successful load.
    ''' </summary>
    Public Sub save_metadata(ByVal fullname As String)
        Dim data As New Tools.FileMetaData.clsObjData(fullname)
        data.cursor = curpos
        data.bookmark1 = bookmark
        Tools.FileMetaData.SetData(data)
    End Sub

    ''' <summary>
    ''' The same fixed name serves all conversions; read_file deletes it after use.
    ''' </summary>
    Private Function tempFile() As String
        Dim rv As String
        rv = "\___TempWP.tmp"
        Return rv
    End Function

    ''' <summary>
    ''' Loads a file into the control, first converting BRF, Doc/Docx and PowerPoint files into the
    ''' temporary file. 0 means success; 2, 4, 5, 6 and 7 are set for the conversion and size
    ''' failures below. After a success, stored metadata restores the cursor and bookmark.
    ''' </summary>
    Public Function read_file(ByVal fname As String, ByVal filetype As clsEditorFileType, ByRef brfSettings As BRFparameters, ByVal insert_in_current_text As Boolean, ByRef parstring As String, Optional ByVal password As String = "") As Int32

        Dim read As Int32 = 0
        Dim filename As String
        Dim data As Tools.FileMetaData.clsObjData
        cursor = 0
        Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        filename = fname

        If filetype = enEditorFileType.BRF Then
            filename = tempFile()
            ' When BRF conversion fails, the temporary file is deleted and the original file is
            ' read directly.
            If Not BRF.readFile(fname, filename, brfSettings, BrlTranslator) Then IO.File.Delete(filename) : filename = fname
        ElseIf filetype = enEditorFileType.Doc OrElse filetype = enEditorFileType.Docx Then
            filename = tempFile()
            ' -1 stands until the converter reports, so an unexpected path cannot be taken as
            ' success.
            read = -1
            Try
                If Config.UI_Style = Config.enUI_Style.conversational Then StandardDialogs.MsgBox.ShowHint(Editor.str.OpeningWaitMsg, StandardDialogs.MsgBox.enHintType.dispensable)
                ' doc2txt takes its paths inside an XML-like command line, so special characters
                ' are written as entities. The quotes keep it one argument with its backslashes
                ' and spaces (Mono splits an unquoted command line as a shell does).
                Dim from As String = replaceXMLentities(fname)
                Dim p As Process = Process.Start(Strings.Pathes.Local & "\doc2txt.exe", Chr(34) & "<doc2txt><open>" & from & "</open><save>" & filename & "</save></doc2txt>" & Chr(34))
                ' Polls every 100 ms until the converter process exits.
                While Not p.HasExited
                    System.Threading.Thread.Sleep(100)
                End While
                ' Exit code 3 (Doc2Txt_FailedToOpen in Doc2TxtRetCode) becomes 5, 0 becomes
                ' success, any other code or an exception becomes 4.
                If p.ExitCode = 3 Then
                    read = 5
                ElseIf p.ExitCode = 0 Then
                    read = 0
                Else
                    read = 4
                End If
            Catch e As Exception
                read = 4
            End Try


        ElseIf filetype = enEditorFileType.ppt OrElse filetype = enEditorFileType.pptx OrElse filetype = enEditorFileType.pps OrElse filetype = enEditorFileType.ppsx Then
            filename = tempFile()
            read = -1
            Try
                Dim from As String = replaceXMLentities(fname)
                ' The converter answers with a string: "ok" is success, either password answer
                ' gives 6, anything else gives 7.
                Dim ret As String = DocReader.toTextfile(from, filename, password)
                If ret = "ok" Then
                    read = 0
                ElseIf ret = "NEEDS_PASSWORD" OrElse ret = "BAD_PASSWORD" Then
                    read = 6
                Else
                    read = 7
                End If
            Catch e As Exception
                read = 4
            End Try

        End If

        ' Plain text files reach this point with read still 0 and are loaded straight from fname.
        If read = 0 Then read = RichTextBox.Read_File(filename, filetype, insert_in_current_text, parstring)

        If filename <> fname Then IO.File.Delete(filename)
        Audio.BusyBeep_Stop(False)

        If read = 0 Then
            Dim fileinfo As New System.IO.FileInfo(fname)
            Dim fileLen As Integer = Convert.ToInt32(fileinfo.Length)
            Dim textLen As Integer = RichTextBox.TextLength
            ' A file over 100000 bytes that loads as empty text is reported as 2, the same code as
            ' the too-many-characters case below.
            If textLen = 0 AndAlso fileLen > 100000 Then read = 2
        ElseIf read = &H80030070 Then
            '&H80030070 can occur when file contains too many chars
            read = 2
        End If
        If read = 0 Then
            data = Tools.FileMetaData.GetData(fname)
            If Not data Is Nothing Then
                gotMetadata = True
                ' Stored positions are used only if they are not beyond the loaded text; curpos is
                ' set directly, without the cursor setter.
                If Not data.cursor > length Then curpos = data.cursor
                If Not data.bookmark1 > length Then bookmark = data.bookmark1
            End If
        End If
        Return read
    End Function

    ''' <summary>
    ''' Encodes a path for the XML-like converter command. The five entities are first decoded, then
    ''' all five characters encoded again, with &amp; first so later entities are not escaped twice;
    ''' already encoded input is therefore not double-encoded. Example: a&amp;amp;b&amp;c becomes
    ''' a&amp;b&amp;c, then a&amp;amp;b&amp;amp;c.
    ''' </summary>
    Private Function replaceXMLentities(str As String) As String
        str = str.Replace("&amp;", "&")
        str = str.Replace("&lt;", "<")
        str = str.Replace("&gt;", ">")
        str = str.Replace("&quot;", Chr(34))
        str = str.Replace("&apos;", "'")

        str = str.Replace("&", "&amp;")
        str = str.Replace("<", "&lt;")
        str = str.Replace(">", "&gt;")
        str = str.Replace(Chr(34), "&quot;")
        str = str.Replace("'", "&apos;")

        Return str
    End Function


#End Region

#Region " Delete Text Units "
    ''' <summary>
    ''' Names the converter exit codes; read_file compares p.ExitCode with the literals 0 and 3.
    ''' </summary>
    Public Enum Doc2TxtRetCode As Integer
        Doc2Txt_NoError = 0
        Doc2Txt_InvalidCmdLine = 1
        Doc2Txt_UnsupportedPlatform = 2
        Doc2Txt_FailedToOpen = 3
        Doc2Txt_FailedToSave = 4
    End Enum

    ''' <summary>
    ''' Deletes the chosen unit around the cursor and redraws the display. The *_dlg wrappers call
    ''' it only after del_possible and the AskIfDelete confirmation.
    ''' </summary>
    Public Sub DeleteUnit(ByVal unit As enTextUnit, ByVal dir As enDir)
        Select Case unit
            Case enTextUnit.sentence
                del_sentence(dir)
            Case enTextUnit.line
                del_line(dir)
            Case enTextUnit.paragraph
                del_paragraph(dir)
            Case enTextUnit.page
                del_page(dir)
            Case enTextUnit.block
                del_marked_block()
        End Select
        ShowText()
    End Sub
#End Region

#Region " Mark "
    Public Sub mark_char()
        mark_char(cursor)
    End Sub
    ''' <summary>
    ''' Marks from position 0 up to TextLength - 1.
    ''' </summary>
    Public Sub mark_all()
        markers.SetTo(0, RichTextBox.TextLength - 1)
    End Sub

    Friend Function HasMarkedText() As Boolean
        Return markers.length > 0
    End Function

    ''' <summary>
    ''' Returns the block start and length; True only for a non-empty block.
    ''' </summary>
    Friend Function GetMarker(ByRef start As Int32, ByRef length As Int32) As Boolean
        start = markers.start
        length = markers.length
        Return length > 0
    End Function

#End Region

#Region " nativ move commands"

    ''' <summary>
    ''' Moves to the next sentence start; sentence_left moves to the previous one. Sentence rules
    ''' come from the RichEdit and, for braille files, the translator.
    ''' </summary>
    Friend Sub sentence_right()
        cursor = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
    End Sub

    Friend Sub sentence_left()
        Dim oc As Int32 = cursor
        cursor = RichTextBox.Find_Sentence_Start(cursor, True, BrlTranslator)
    End Sub

#End Region

#Region " PutKey "
    ''' <summary>
    ''' Handles one key press from the braille device (ie_data) or the PC keyboard (qu_keydata,
    ''' qu_char). Character input is recognised first; otherwise the key is matched against the
    ''' command table. After that, spell levels are reset, collected characters are inserted in the
    ''' active input mode, and the column for vertical moves is stored. Returns False when the key
    ''' was not used.
    ''' </summary>
    Public Function putKey(ByVal ie_data As Keyboard.clsDeviceKeys, ByVal qu_keydata As System.Windows.Forms.Keys, ByVal qu_char As Char) As Boolean

        Dim ret As Boolean = True
        Dim ch_in As Char = Nothing, spc_in As Boolean = False
        Dim sLLchar, sLLword, DelWordOrBlank As Boolean
        Dim sLLkeys As String
        Dim brlkey As String

        sLLchar = True : sLLword = True : DelWordOrBlank = True
        brlkey = ie_data.DeviceKeyString
        ' sLLkeys drops a 0 directly after B9, so for example B901 becomes B91 and matches the
        ' same commands; the marking commands compare brlkey, the unchanged string.
        sLLkeys = brlkey.Replace("B90", "B9")
        ' Default for the display; the command handlers below overwrite it.
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateCommon

        'keyboard input
        If qu_keydata <> 0 OrElse ie_data.brl_keys_only AndAlso (ie_data.device_keys And NT_keys.R) = NT_keys.R Then B0_pressed = True Else B0_pressed = False
        ' With the matching settings, dot 7 alone deletes the character left of the cursor and dot
        ' 8 alone inserts a line break.
        If ie_data.brl_keys_only AndAlso ie_data.device_keys = NT_keys.dot7 AndAlso Keyboard.settings.B7_IsBackspace Then
            del_char_left()
        ElseIf ie_data.brl_keys_only AndAlso ie_data.device_keys = NT_keys.dot8 AndAlso Keyboard.settings.B8_IsCarriageReturn Then
            insert_line_feed()
        Else
            ' A recognised character skips the whole command table and goes straight to insertion
            ' at testchar.
            If brl_char_input(ie_data, ch_in, spc_in, ret) Then GoTo testchar
            If qu_char_input(qu_keydata, qu_char, ch_in, spc_in, ret) Then GoTo testchar

            If sLLkeys = "B91" Then
                char_left(False)
                sLLchar = False
            ElseIf sLLkeys = "B94" Then
                char_right(False)
                sLLchar = False
            ElseIf brlkey = "W2" OrElse qu_keydata = Keys.Left Then
                char_left(True)
                sLLchar = False
            ElseIf brlkey = "W4" OrElse qu_keydata = Keys.Right Then
                char_right(True)
                sLLchar = False
            ElseIf sLLkeys = "B92" OrElse qu_keydata = (Keys.Control Or Keys.Left) Then
                word_left()
                sLLword = False
            ElseIf sLLkeys = "B95" OrElse qu_keydata = (Keys.Control Or Keys.Right) Then
                word_right()
                sLLword = False
            ElseIf sLLkeys = "B93" Then
                sentence_left()
            ElseIf sLLkeys = "B96" Then
                sentence_right()
            ElseIf sLLkeys = "B9123" OrElse qu_keydata = (Keys.Control Or Keys.Home) Then
                to_start()
            ElseIf sLLkeys = "B9456" OrElse qu_keydata = (Keys.Control Or Keys.End) Then
                to_end()
            ElseIf sLLkeys = "B917" OrElse qu_keydata = Keys.Back Then
                del_char_left()
            ElseIf sLLkeys = "B9147" OrElse qu_keydata = Keys.Delete Then
                del_act_char()
            ElseIf sLLkeys = "B947" Then
                del_char_right()
            ElseIf sLLkeys = "B9257" Then
                del_word(enDir.actual)
            ElseIf sLLkeys = "B927" Then
                del_word(enDir.left)
            ElseIf sLLkeys = "B957" Then
                del_word(enDir.right)
            ElseIf sLLkeys = "B9367" Then
                DelWordOrBlank = False
                del_sentence_dlg(enDir.actual)
            ElseIf sLLkeys = "B937" Then
                DelWordOrBlank = False
                del_sentence_dlg(enDir.left)
            ElseIf sLLkeys = "B967" Then
                DelWordOrBlank = False
                del_sentence_dlg(enDir.right)

            ElseIf brlkey = "B914" Then
                mark_char(cursor)
            ElseIf brlkey = "B925" Then
                mark_word()
            ElseIf brlkey = "B936" Then
                mark_sentence()
            ElseIf brlkey = "B91245" Then
                mark_line()
            ElseIf brlkey = "B91346" Then
                mark_paragraph()
            ElseIf brlkey = "B92356" Then
                mark_page()
            ElseIf sLLkeys = "B97" Then
                DelWordOrBlank = False
                del_marked_block_dlg()
            ElseIf sLLkeys = "B978" OrElse brlkey = "D4" OrElse qu_keydata = Keys.Escape Then
                escape()


            ElseIf qu_keydata = (Keys.Shift Or Keys.Right) Then
                sLLword = False
                move_cursor_and_mark_char_right()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Left) Then
                sLLword = False
                move_cursor_and_mark_char_left()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Control Or Keys.Right) Then
                move_cursor_and_mark_word_right()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Control Or Keys.Left) Then
                move_cursor_and_mark_word_left()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Home) Then
                move_cursor_to_linestart_and_mark()
            ElseIf qu_keydata = (Keys.Shift Or Keys.End) Then
                move_cursor_to_lineend_and_mark()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Control Or Keys.Home) Then
                move_cursor_to_textstart_and_mark()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Control Or Keys.End) Then
                move_cursor_to_textend_and_mark()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Up) Then
                move_cursor_lineup_and_mark()
            ElseIf qu_keydata = (Keys.Shift Or Keys.Down) Then
                move_cursor_linedown_and_mark()
                'pos. based char jumps
            ElseIf brlkey = "P1" Then
                JumpPx(ie_data, False)
            ElseIf brlkey = "B7P1" Then
                DelPx(ie_data)
            ElseIf brlkey = "B9P1" Then
                MarkPx(ie_data)
            ElseIf sLLkeys = "B91237" OrElse brlkey = "D12" OrElse qu_keydata = Keys.Home Then
                line_first_pos()
            ElseIf brlkey = Keyboard.Commands.Scoll_Left Then
                JumpWindowLeft(ie_data.PDkeys.BrlDev)
            ElseIf brlkey = Keyboard.Commands.Scoll_Right Then
                JumpWindowRight(ie_data.PDkeys.BrlDev)
            ElseIf sLLkeys = "B94568" OrElse brlkey = "D23" OrElse qu_keydata = Keys.End Then
                line_last_pos()
            ElseIf sLLkeys = "B948" OrElse qu_keydata = Keys.Tab Then
                insert_tab()
            ElseIf sLLkeys = "B9458" OrElse qu_keydata = Keys.Enter Then
                insert_line_feed()
            ElseIf sLLkeys = "B9468" Then
                insert_paragraph_separator()
            ElseIf sLLkeys = "B9568" Then
                insert_page_separator()

            ElseIf sLLkeys = "B912" Then
                line_left()
            ElseIf sLLkeys = "B945" Then
                line_right()
            ElseIf brlkey = "W1" OrElse qu_keydata = Keys.Up Then
                line_up(True, False)
            ElseIf brlkey = "W3" OrElse qu_keydata = Keys.Down Then
                line_down(True, False)
            ElseIf brlkey = "D1" Then
                line_up(False, False)
            ElseIf brlkey = "D3" Then
                line_down(False, False)

            ElseIf sLLkeys = "B9127" Then
                DelWordOrBlank = False
                del_line_dlg(enDir.left)
            ElseIf sLLkeys = "B9457" Then
                DelWordOrBlank = False
                del_line_dlg(enDir.right)
            ElseIf sLLkeys = "B912457" Then
                DelWordOrBlank = False
                del_line_dlg(enDir.actual)

            ElseIf sLLkeys = "B913" OrElse qu_keydata = (Keys.Control Or Keys.Up) Then
                paragraph_left()
            ElseIf sLLkeys = "B946" OrElse qu_keydata = (Keys.Control Or Keys.Down) Then
                paragraph_right()
            ElseIf sLLkeys = "B9137" Then
                DelWordOrBlank = False
                del_paragraph_dlg(enDir.left)
            ElseIf sLLkeys = "B9467" Then
                DelWordOrBlank = False
                del_paragraph_dlg(enDir.right)
            ElseIf sLLkeys = "B913467" Then
                DelWordOrBlank = False
                del_paragraph_dlg(enDir.actual)

            ElseIf sLLkeys = "B923" OrElse qu_keydata = Keys.PageUp Then
                page_left()
            ElseIf sLLkeys = "B956" OrElse qu_keydata = Keys.PageDown Then
                page_right()
            ElseIf sLLkeys = "B9237" Then
                DelWordOrBlank = False
                del_page_dlg(enDir.left)
            ElseIf sLLkeys = "B9567" Then
                DelWordOrBlank = False
                del_page_dlg(enDir.right)
            ElseIf sLLkeys = "B923567" Then
                DelWordOrBlank = False
                del_page_dlg(enDir.actual)
            Else
                ' Unmatched keys return False and trigger neither insertion nor deletion.
                ret = False
                DelWordOrBlank = False
            End If
        End If

testchar:
        ' A lone Ctrl key press keeps both spell levels; any other key resets the levels whose
        ' flag is still set.
        If Not qu_keydata = (Keys.Control Or Keys.ControlKey) Then
            If sLLchar Then SpellLevelChar = 0
            If sLLword Then SpellLevelWord = 0
        End If

        If ret Then
            ' FileIsProtected rejects typing into read-only text or with a hidden cursor, and
            ' skips straight to the column update.
            If ch_in <> Nothing OrElse spc_in Then
                If FileIsProtected() Then GoTo nokey

                Dim GradeMode As Boolean
                GradeMode = isGrade2TextInput()
                If ch_in <> Nothing Then
                    ' Input modes: grade 2 contracted typing first, then InputMode 1 overwrites, 2
                    ' appends at the text end, anything else inserts at the cursor.
                    If GradeMode Then
                        insert_char_contracted(ch_in, spc_in)
                    ElseIf EditorSettings.InputMode = 1 Then
                        overwrite_char(ch_in)
                    ElseIf EditorSettings.InputMode = 2 Then
                        insert_char(ch_in, True)
                    Else
                        insert_char(ch_in, False)
                    End If
                End If

                If spc_in Then
                    ' In grade 2 mode insert_char_contracted may already have passed the space on
                    ' with the Grade2InputWord event and cleared spc_in through its ByRef
                    ' argument, so the space is not inserted twice.
                    If GradeMode Then
                        insert_char(" ", False)
                    ElseIf EditorSettings.InputMode = 1 Then
                        overwrite_char(" ")
                    ElseIf EditorSettings.InputMode = 2 Then
                        insert_char(" ", True)
                    Else
                        insert_char(" ", False)
                    End If

                End If

            End If
        End If

nokey:
        ' Skipped after vertical moves, so a run of up and down keys keeps the column from before
        ' the run.
        If BrlOutIfc.LastCmd <> clsBrlOutIfc.enLastCmd.LineUp AndAlso BrlOutIfc.LastCmd <> clsBrlOutIfc.enLastCmd.LineDown AndAlso RichTextBox IsNot Nothing Then
            Dim first As Int32, last As Int32
            RichTextBox.LineLimits(cursor, first, last)
            ColumnForLineJumps = cursor - first
        End If


        Return ret

    End Function

    ''' <summary>
    ''' Handles pure braille keys without the L key. Braille files take the Unicode braille
    ''' character. Without speed input, dots together with the R key are refused (ret False), yet
    ''' True is still returned so the command table is skipped. A blank character is never inserted
    ''' itself; the R key sets spc_in.
    ''' </summary>
    Private Function brl_char_input(ByVal ie_data As Keyboard.clsDeviceKeys, ByRef ch_in As Char, ByRef spc_in As Boolean, ByRef ret As Boolean) As Boolean
        If ie_data.brl_keys_only And (ie_data.device_keys And NT_keys.L) = 0 Then
            'brl_keys_only:
            Dim c As Char
            If IsBrailleFile Then
                c = ie_data.unicode_brl_char
            Else
                c = ie_data.brl_char
            End If

            If Not Keyboard.settings.SpeedInput And Not c = " " And Not (ie_data.device_keys And NT_keys.R) = 0 Then
                ret = False
            Else
                'space must be ignored, if any dot is pressed
                If Not c = " " Then ch_in = c
                If (ie_data.device_keys And NT_keys.R) <> 0 Then spc_in = True
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A typed character counts only without Ctrl. A space is reported through spc_in instead of
    ''' ch_in, so every input mode handles it on the space path.
    ''' </summary>
    Private Function qu_char_input(ByVal qu_keydata As System.Windows.Forms.Keys, ByVal qu_char As Char, ByRef ch_in As Char, ByRef spc_in As Boolean, ByRef ret As Boolean) As Boolean
        If qu_char <> Nothing AndAlso (qu_keydata And Keys.Control) = 0 Then
            ch_in = qu_char
            If ch_in = " " Then
                spc_in = True
                ch_in = Nothing
            End If
            Return True
        End If
        Return False
    End Function
#End Region
#Region " Bring to Front "
    Public Sub BringToFront()
        RichTextBox.BringToFront()
    End Sub
#End Region
#Region " core commands "

#Region " char left / right "
    ''' <summary>
    ''' At the text end the cursor setter keeps the cursor where it is; at 0 the same holds for
    ''' char_left.
    ''' </summary>
    Private Sub char_right(ByVal SpeakCharAlways As Boolean)
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True
        cursor = cursor + 1                                  'same as in Windows
    End Sub

    Private Sub char_left(ByVal SpeakCharAlways As Boolean)
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True
        Dim oc As Int32 = cursor
        cursor -= 1                                     'same as in Windows
    End Sub

#End Region

#Region " word left / right "
    ''' <summary>
    ''' Word moves hide the braille cursor while reading contracted.
    ''' </summary>
    Private Sub word_right()
        If ReadContracted() Then CursorVisible = False
        cursor = RichTextBox.Find_Word_Start(cursor, False, False)
    End Sub

    Private Sub word_left()
        If ReadContracted() Then CursorVisible = False
        Dim oc As Int32 = cursor
        cursor = RichTextBox.Find_Word_Start(cursor, True, False)
    End Sub

#End Region

#Region " line up / down "
    ''' <summary>
    ''' Goes to the line above at ColumnForLineJumps, clipped to that line's last position. On the
    ''' first line nothing moves.
    ''' </summary>
    Private Sub line_up(ByVal SpeakLine As Boolean, ByVal quiet As Boolean)
        Dim first, last As Int32, pos As Int32
        Dim prevfirst, prevlast As Int32  'first and last char of preceeding line
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.LineUp
        RichTextBox.LineLimits(cursor, first, last)
        If first = 0 Then Exit Sub
        RichTextBox.LineLimits(first - 1, prevfirst, prevlast)
        pos = prevfirst + ColumnForLineJumps
        If pos > prevlast Then pos = prevlast
        If pos < 0 Then pos = 0
        cursor = pos
    End Sub

    ''' <summary>
    ''' Goes to the line below at ColumnForLineJumps, clipped to its last position. When the next
    ''' line is the current one, as on the last line, only the cursor is made visible.
    ''' </summary>
    Private Sub line_down(ByVal SpeakLine As Boolean, ByVal quiet As Boolean)
        Dim first, last As Int32, pos As Int32
        Dim nextfirst, nextlast As Int32  'first and last char of next line
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.LineDown
        RichTextBox.LineLimits(cursor, first, last)
        RichTextBox.LineLimits(last + 1, nextfirst, nextlast)
        If nextfirst = first Then CursorVisible = True : Exit Sub
        pos = nextfirst + ColumnForLineJumps
        If pos > nextlast Then pos = nextlast
        cursor = pos
    End Sub

#End Region
#Region " line left / right "
    Private Sub line_left()
        Dim first, last As Int32
        If cursor = 0 Then Exit Sub
        RichTextBox.LineLimits(cursor - 1, first, last)
        cursor = first
    End Sub

    ''' <summary>
    ''' last + 1 is the start of the next line; at the text end the cursor is made visible.
    ''' </summary>
    Private Sub line_right()
        Dim first, last As Int32
        RichTextBox.LineLimits(cursor, first, last)
        cursor = last + 1
        If cursor >= length Then CursorVisible = True          'same as in Windows
    End Sub

    Private Sub line_first_pos()
        Dim first, last As Int32
        RichTextBox.LineLimits(cursor, first, last)
        cursor = first
    End Sub

    Private Sub line_last_pos()
        Dim first, last As Int32
        RichTextBox.LineLimits(cursor, first, last)
        cursor = last
    End Sub

#End Region
#Region " paragraph left / right "
    ''' <summary>
    ''' Same scheme as line_left and line_right, with paragraph limits.
    ''' </summary>
    Private Sub paragraph_left()
        Dim first, last As Int32
        If cursor = 0 Then Exit Sub
        RichTextBox.ParagraphLimits(cursor - 1, first, last)
        cursor = first
    End Sub

    Private Sub paragraph_right()
        Dim first, last As Int32
        RichTextBox.ParagraphLimits(cursor, first, last)
        cursor = last + 1
        If cursor = length Then CursorVisible = True
    End Sub

#End Region
#Region " page left / right "
    ''' <summary>
    ''' Same scheme with page limits.
    ''' </summary>
    Private Sub page_left()
        Dim first, last As Int32
        If cursor = 0 Then Exit Sub
        RichTextBox.PageLimits(cursor - 1, first, last)
        cursor = first
    End Sub

    Private Sub page_right()
        Dim first, last As Int32
        RichTextBox.PageLimits(cursor, first, last)
        cursor = last + 1
        If cursor = length Then CursorVisible = True
    End Sub

#End Region

    Private Sub to_end()
        cursor = length
        CursorVisible = True
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.End
    End Sub
    Private Sub to_start()
        cursor = 0
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Begin
    End Sub

#Region " Insert "

    ''' <summary>
    ''' Inserts at curpos, or at the text end in append mode. Pointers are shifted at the old
    ''' position before the cursor steps past the new character.
    ''' </summary>
    Private Sub insert_char(ByVal c As Char, Optional ByVal append As Boolean = False)
        'without update and sounds
        If append Then cursor = length
        Select Case RichTextBox.Insert_Text(curpos, c)
            Case RichEdError.ok
                update_rel_pointers(cursor, 1)
                cursor = cursor + 1
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input
    End Sub

    ''' <summary>
    ''' Pointers move by the length change, 0 or 1, and the cursor always steps one on.
    ''' </summary>
    Private Sub overwrite_char(ByVal c As Char)
        'without update and sounds
        ' Only a character put at a line end or the text end makes the text longer.
        Dim LenOld As Int32 = length
        Select Case RichTextBox.Overwrite_Text(curpos, c)
            Case RichEdError.ok
                update_rel_pointers(cursor, length - LenOld)
                cursor = cursor + 1
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input
    End Sub

    ''' <summary>
    ''' Grade 2 typing. GetTextpiece returns the word piece from its start up to the cursor. Inside
    ''' a word the character is inserted plainly. With a piece before the cursor, either
    ''' Grade2InputWord is raised, or the piece is contracted, the character appended, the result
    ''' decontracted and written over the piece. At a word start the single character is
    ''' decontracted and inserted. Unless the event was raised, the cursor moves by the text's
    ''' growth. Example: piece of 2 replaced by 3 characters moves the cursor from 12 to 13.
    ''' </summary>
    Private Function insert_char_contracted(ByVal c As Char, ByRef spc As Boolean) As Boolean
        Dim pA_txt As Int32
        Dim ok As Boolean = True
        Dim ContrLenOld As Int32
        Dim new_txt As String
        Dim txt As String
        Dim word As String

        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input

        txt = GetTextpiece(cursor, pA_txt)
        ContrLenOld = length
        ' The character under the cursor is not a word break, so the cursor is inside a word and
        ' plain insertion applies.
        If cursor <> length AndAlso cursor - pA_txt < txt.Length AndAlso Not is_word_break(txt(cursor - pA_txt)) Then
            GoTo noGradeTextKey
        End If

        If pA_txt <> cursor Then  'cursor is at or before the end of a contracted word
            word = txt.Substring(0, cursor - pA_txt)
            If clsGrade2Translator.DecontractWholeWordsOnly Then
                If spc Then
                    RaiseEvent Grade2InputWord(word, pA_txt, cursor, c & " ")
                    spc = False
                Else
                    RaiseEvent Grade2InputWord(word, pA_txt, cursor, c)
                End If
                ok = False
            Else 'full grade 2 contraction/decontraction
                new_txt = clsGrade2Translator.Contract(word, False)
                new_txt &= c
                new_txt = clsGrade2Translator.Decontract(new_txt)
                RichTextBox.SetSel(pA_txt, cursor)
                Select Case RichTextBox.Replace_Sel_Text(new_txt)
                    Case RichEdError.ok
                        update_rel_pointers(curpos, new_txt.Length - word.Length)
                    Case RichEdError.isReadOnly
                        StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
                End Select
            End If
        ElseIf clsGrade2Translator.DecontractWholeWordsOnly Then  'cursor is at the beginning of a word
            'at word start
            If spc Then
                RaiseEvent Grade2InputWord("", cursor, cursor, c & " ")
                spc = False
            Else
                RaiseEvent Grade2InputWord("", cursor, cursor, c)
            End If
            ok = False
        Else
            new_txt = clsGrade2Translator.Decontract(c.ToString)
            insert(new_txt, False)
        End If

        If ok Then cursor = cursor + (length - ContrLenOld)
        GoTo SkipNoGradeTextKey
noGradeTextKey:
        insert_char(c, False)
SkipNoGradeTextKey:

        Return ok
    End Function
#End Region
#End Region

#Region " mark commands "
    ''' <summary>
    ''' Positions beyond the text end are ignored.
    ''' </summary>
    Private Sub mark_char(ByVal pos As Int32)
        If pos > RichTextBox.TextLength Then Exit Sub
        markers.SetTo(pos, -100)
    End Sub

    ''' <summary>
    ''' prev starts one before the next word start and start is the word start before prev. prev
    ''' then steps back while the character just before it is a separator. Example: with two blanks
    ''' before the next word at 5, prev goes from 4 to 3.
    ''' </summary>
    Private Sub mark_word()
        Dim prev, start As Int32
        prev = RichTextBox.Find_Word_Start(cursor, False, False) - 1
        start = RichTextBox.Find_Word_Start(prev, True, False)
        'go back if there are word breaks at the end
        While prev > 0 AndAlso RichTextBox.is_word_sep(prev - 1)
            prev -= 1
        End While
        markers.SetTo(start, prev)
    End Sub

    ''' <summary>
    ''' Marks from the start of the sentence containing the cursor up to one before the next
    ''' sentence start.
    ''' </summary>
    Private Sub mark_sentence()
        Dim prev, start As Int32
        prev = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator) - 1
        start = RichTextBox.Find_Sentence_Start(prev, True, BrlTranslator)
        markers.SetTo(start, prev)
    End Sub

    Private Sub mark_line()
        Dim first, last As Int32
        RichTextBox.LineLimits(cursor, first, last)
        markers.SetTo(first, last)
    End Sub

    Private Sub mark_paragraph()
        Dim first, last As Int32
        RichTextBox.ParagraphLimits(cursor, first, last)
        markers.SetTo(first, last)
    End Sub

    Private Sub mark_page()
        Dim first, last As Int32
        RichTextBox.PageLimits(cursor, first, last)
        markers.SetTo(first, last)
    End Sub

    ''' <summary>
    ''' Inserts a copy of the block at the cursor. When the cursor is before the block,
    ''' update_rel_pointers moves the markers by the inserted length, so they still cover the
    ''' original text.
    ''' </summary>
    Public Sub insert_marked_block()
        If markers.status = clsMarkers.enStatus.invalid Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_NoValidMarkers, StandardDialogs.MsgBox.enHintType.hint)
            Exit Sub
        End If
        If FileIsProtected() Then Exit Sub
        Dim txt As String = RichTextBox.GetText(markers.start, markers.length)
        Select Case RichTextBox.Insert_Text(cursor, txt)
            Case RichEdError.ok
                update_rel_pointers(cursor, txt.Length)
                cursor = cursor + txt.Length
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
    End Sub
    ''' <summary>
    ''' Insert first, then delete: inserting before the block shifts the markers with it, so
    ''' del_marked_block removes the original block and not the copy.
    ''' </summary>
    Public Sub move_marked_block()
        If FileIsProtected() Then Exit Sub
        insert_marked_block()
        del_marked_block()
    End Sub
#End Region

#Region " Move and Mark commands "
    ''' <summary>
    ''' The mark helpers pass the old and new cursor and the current block length to the markers.
    ''' When the cursor setter's clamp prevents a move, the markers are left alone.
    ''' </summary>
    Private Sub move_cursor_and_mark_char_right()
        Dim markers_visible As Boolean, sel_mark As Int32, oc As Int32
        sel_mark = markers.length
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True
        oc = cursor
        cursor = cursor + 1
        If cursor <= oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    Private Sub move_cursor_and_mark_char_left()
        Dim markers_visible As Boolean, sel_mark As Int32, oc As Int32
        sel_mark = markers.length
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.NavigateChar
        CursorVisible = True
        oc = cursor
        cursor = cursor - 1
        If cursor >= oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    ''' <summary>
    ''' When no later word start exists, the cursor only becomes visible.
    ''' </summary>
    Private Sub move_cursor_and_mark_word_right()
        Dim markers_visible As Boolean, sel_mark As Int32, oc As Int32, pos As Int32, spoken As String
        spoken = ""
        sel_mark = markers.length
        oc = cursor
        If ReadContracted() Then CursorVisible = False
        pos = RichTextBox.Find_Word_Start(cursor, False, False)
        If pos > cursor Then
            cursor = pos
            markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
        Else
            CursorVisible = True      'same as in Windows
        End If
    End Sub
    Private Sub move_cursor_and_mark_word_left()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32, pos As Int32, spoken As String
        oc = cursor
        spoken = ""
        sel_mark = markers.length
        If ReadContracted() Then CursorVisible = False
        pos = RichTextBox.Find_Word_Start(cursor, True, False)
        If pos < cursor Then
            cursor = pos
            markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
        Else
            CursorVisible = True      'same as in Windows
        End If
    End Sub

    Private Sub move_cursor_to_linestart_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32, first As Int32, last As Int32
        oc = cursor
        sel_mark = markers.length
        RichTextBox.LineLimits(cursor, first, last)
        cursor = first
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    Private Sub move_cursor_to_lineend_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32, first As Int32, last As Int32
        oc = cursor
        sel_mark = markers.length
        RichTextBox.LineLimits(cursor, first, last)
        cursor = last
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    Private Sub move_cursor_to_textstart_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32
        oc = cursor
        sel_mark = markers.length
        cursor = 0
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    Private Sub move_cursor_to_textend_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32
        oc = cursor
        sel_mark = markers.length
        cursor = length
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    ''' <summary>
    ''' On the first line line_up cannot move, so the cursor falls back to the text start; no move
    ''' at all leaves the markers unchanged.
    ''' </summary>
    Private Sub move_cursor_lineup_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32
        oc = cursor
        sel_mark = markers.length
        line_up(False, True)
        If cursor = oc AndAlso cursor > 0 Then cursor = 0
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub

    ''' <summary>
    ''' On the last line the cursor falls back to the text end.
    ''' </summary>
    Private Sub move_cursor_linedown_and_mark()
        Dim markers_visible As Boolean, oc As Int32, sel_mark As Int32
        oc = cursor
        sel_mark = markers.length
        line_down(False, True)
        If cursor = oc AndAlso cursor < length Then cursor = length
        If cursor = oc Then Exit Sub
        markers.Qwert_MoveOrSet(oc, cursor, sel_mark, markers_visible)
    End Sub
#End Region

#Region " Delete text units "
#Region " char "
    ''' <summary>
    ''' At the text end there is nothing to delete.
    ''' </summary>
    Private Sub del_act_char()
        'same as in Windows
        If FileIsProtected() Then Exit Sub
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input
        If cursor >= length Then Exit Sub
        del_text(cursor, cursor + 1)
    End Sub
    Private Sub del_char_right()
        del_act_char()
    End Sub
    ''' <summary>
    ''' Deletes the character before the cursor; at 0 nothing happens.
    ''' </summary>
    Private Sub del_char_left()
        If FileIsProtected() Then Exit Sub
        BrlOutIfc.LastCmd = clsBrlOutIfc.enLastCmd.Input
        If cursor < 1 Then Exit Sub
        del_text(cursor - 1, cursor)
    End Sub

    ''' <summary>
    ''' The range ends before behind, and behind is clamped to the text length. Example: start 5,
    ''' behind 8: three characters go, pointers from 5 on move by -3, and the cursor goes to 5.
    ''' </summary>
    Private Function del_text(ByVal start As Int32, ByVal behind As Int32) As Int32
        ' start..behind exclusive behind: will be deleted
        'Return value: >0: number of characters were deleted
        '               0: nothing was deleted
        If FileIsProtected() Then Return 0
        If behind <= start Then Return 0
        If behind > length Then behind = length
        RichTextBox.SetSel(start, behind)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                update_rel_pointers(start, start - behind)
                cursor = start
                Return behind - start
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
        Return 0
    End Function
#End Region

#Region " word "
    ''' <summary>
    ''' get_word_pos chooses the range; del_text ignores an empty range.
    ''' </summary>
    Private Sub del_word(ByVal dir As enDir)
        Dim start As Int32, behind As Int32
        get_word_pos(cursor, dir, start, behind)

        If del_text(start, behind) <= 0 Then Exit Sub
    End Sub

#End Region

#Region " sentence "
    ''' <summary>
    ''' Deletion is refused for a protected file, left of position 0, right of the text end, or in
    ''' an empty text.
    ''' </summary>
    Private Function del_possible(ByVal dir As enDir) As Boolean
        Dim ret As Boolean = False
        If FileIsProtected() Then Exit Function
        If dir = enDir.left And cursor = 0 Then Exit Function
        If dir = enDir.right And cursor >= length Then Exit Function
        If length <= 0 Then Exit Function
        ret = True
        Return ret
    End Function

    Private Sub del_sentence_dlg(ByVal dir As enDir)
        Dim ButtonOK As Boolean = True
        If Not del_possible(dir) Then Exit Sub
        RaiseEvent AskIfDelete(enTextUnit.sentence, dir, ButtonOK)
        If Not ButtonOK Then Exit Sub
        DeleteUnit(enTextUnit.sentence, dir)
    End Sub

    ''' <summary>
    ''' Here start and behind describe positions around the cursor, and del_text receives them as
    ''' (behind, start) so the lower position comes first. Example left: cursor 50, previous
    ''' sentence start 30 gives del_text(30, 50).
    ''' </summary>
    Private Sub del_sentence(ByVal dir As enDir)

        Dim p1, p2, start, behind As Int32

        Select Case dir
            Case enDir.left
                start = cursor
                behind = RichTextBox.Find_Sentence_Start(cursor, True, BrlTranslator)
            Case enDir.right
                behind = cursor
                start = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
            Case enDir.actual
                ' For the actual sentence, p1 is the next sentence start and p2 the start of the
                ' sentence ending there, so the range is p2 up to p1.
                p1 = RichTextBox.Find_Sentence_Start(cursor, False, BrlTranslator)
                p2 = RichTextBox.Find_Sentence_Start(p1, True, BrlTranslator)
                start = p1
                behind = p2
        End Select

        If del_text(behind, start) <= 0 Then Exit Sub

    End Sub
#End Region

#Region " line "
    Private Sub del_line_dlg(ByVal dir As enDir)
        Dim ButtonOK As Boolean = True
        If Not del_possible(dir) Then Exit Sub
        RaiseEvent AskIfDelete(enTextUnit.line, dir, ButtonOK)
        If Not ButtonOK Then Exit Sub
        DeleteUnit(enTextUnit.line, dir)
    End Sub
    Private Sub del_line(ByVal dir As enDir)
        Dim start, behind As Int32
        Dim prevfirst, prevlast As Int32  'first and last char of the line
        If dir = enDir.left Then
            RichTextBox.LineLimits(cursor - 1, prevfirst, prevlast)
            behind = cursor
            start = prevfirst
        Else
            RichTextBox.LineLimits(cursor, prevfirst, prevlast)
            Select Case dir
                Case enDir.right
                    start = cursor
                    behind = prevlast + 1
                Case enDir.actual
                    behind = prevlast + 1
                    start = prevfirst
            End Select
        End If

        If del_text(start, behind) <= 0 Then Exit Sub

    End Sub

#End Region

#Region " paragraph "
    Private Sub del_paragraph_dlg(ByVal dir As enDir)
        Dim ButtonOK As Boolean = True
        If Not del_possible(dir) Then Exit Sub
        RaiseEvent AskIfDelete(enTextUnit.paragraph, dir, ButtonOK)
        If Not ButtonOK Then Exit Sub
        DeleteUnit(enTextUnit.paragraph, dir)
    End Sub

    ''' <summary>
    ''' As in del_sentence, start and behind are swapped at the del_text call. Left deletes from the
    ''' start of the paragraph containing cursor - 1 up to the cursor; right from the cursor to past
    ''' the paragraph end; actual the whole paragraph.
    ''' </summary>
    Private Sub del_paragraph(ByVal dir As enDir)
        Dim start, behind, LFirst, LLast As Int32
        If dir = enDir.left Then
            RichTextBox.ParagraphLimits(cursor - 1, LFirst, LLast)
        Else
            RichTextBox.ParagraphLimits(cursor, LFirst, LLast)
        End If

        Select Case dir
            Case enDir.left
                start = cursor
                behind = LFirst
            Case enDir.right
                behind = cursor
                start = LLast + 1
            Case enDir.actual
                start = LLast + 1
                behind = LFirst
        End Select

        If del_text(behind, start) <= 0 Then Exit Sub
    End Sub

#End Region

#Region " page "
    Private Sub del_page_dlg(ByVal dir As enDir)
        Dim ButtonOK As Boolean = True
        If Not del_possible(dir) Then Exit Sub
        RaiseEvent AskIfDelete(enTextUnit.page, dir, ButtonOK)
        If Not ButtonOK Then Exit Sub
        DeleteUnit(enTextUnit.page, dir)
    End Sub
    'Page: if you point to a page delimiter, it is now treated as last character of the preceding page
    Private Sub del_page(ByVal dir As enDir)
        ' Left uses the page of cursor - 1, so at a page start the previous page is deleted; start
        ' and behind reach del_text swapped, as above.
        Dim start, behind, PFirst, PLast As Int32
        If dir = enDir.left Then
            RichTextBox.PageLimits(cursor - 1, PFirst, PLast)
        Else
            RichTextBox.PageLimits(cursor, PFirst, PLast)
        End If

        Select Case dir
            Case enDir.left
                start = cursor
                behind = PFirst
            Case enDir.right
                behind = cursor
                start = PLast + 1
            Case enDir.actual
                start = PLast + 1
                behind = PFirst
        End Select

        If del_text(behind, start) <= 0 Then Exit Sub
    End Sub

#End Region

#Region " marked block "
    Private Sub del_marked_block_dlg()
        Dim ButtonOK As Boolean = True
        If markers.status = clsMarkers.enStatus.invalid Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_NoValidMarkers, StandardDialogs.MsgBox.enHintType.hint)
            Exit Sub
        End If
        If FileIsProtected() Then Exit Sub
        RaiseEvent AskIfDelete(enTextUnit.block, enDir.actual, ButtonOK)
        If Not ButtonOK Then Exit Sub
        DeleteUnit(enTextUnit.block, enDir.actual)
    End Sub
    ''' <summary>
    ''' Cursor and pointers follow the same rules as in cut, then the markers are cleared.
    ''' </summary>
    Private Sub del_marked_block()
        RichTextBox.SetSel(markers.start, markers.behind)
        Select Case RichTextBox.Replace_Sel_Text("")
            Case RichEdError.ok
                If cursor >= markers.start And cursor < markers.behind Then
                    cursor = markers.start
                Else
                    update_rel_pointer(cursor, markers.start, -markers.length)
                End If
                update_rel_pointers(markers.start, -markers.length)
                markers.clear()
            Case RichEdError.isReadOnly
                StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
        End Select
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Resets cursor, markers and bookmark; -1 is the no-bookmark value.
    ''' </summary>
    Private Sub init()
        curpos = 0
        markers.clear()
        bookmark = -1
    End Sub

#Region " Update helpers "

    ''' <summary>
    ''' Positions at or after start move by delta; a result below 0 becomes -1. Example: pointer 3,
    ''' start 0, delta -5 gives -2, stored as -1.
    ''' </summary>
    Private Sub update_rel_pointer(ByRef pointer As Int32, ByVal start As Int32, ByVal delta As Int32)
        If pointer >= start Then pointer += delta
        If pointer < 0 Then pointer = -1
    End Sub

    ''' <summary>
    ''' Shifts markers and bookmark; callers handle the cursor themselves.
    ''' </summary>
    Private Sub update_rel_pointers(ByVal start As Int32, ByVal delta As Int32)
        markers.shift(start, delta)
        update_rel_pointer(bookmark, start, delta)
    End Sub

    ''' <summary>
    ''' Escape clears a valid block; without one it beeps.
    ''' </summary>
    Private Sub escape()
        If markers.status <> clsMarkers.enStatus.invalid Then
            markers.clear()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
    End Sub

    Private Sub GetLineLimits(ByVal pos As Int32, ByRef first As Int32, ByRef last As Int32)
        RichTextBox.LineLimits(pos, first, last)
    End Sub

    ''' <summary>
    ''' The start is set to at most 100 characters before StartPos within its line, and the end to
    ''' at most 1000 after it. p_txt then walks back from StartPos to just after the nearest word
    ''' break. Example: line "see the" from 0, StartPos 7: the walk stops at 4, returning "the" with
    ''' p_txt 4.
    ''' </summary>
    Private Function GetTextpiece(ByVal StartPos As Int32, ByRef p_txt As Int32) As String
        'Text from start of last word before StartPos
        'because actual word may be incomplete
        Dim s As String
        Dim pS As Int32
        Dim linestart, lineend As Int32

        GetLineLimits(StartPos, linestart, lineend)
        'take at most 100 cells before cursor pos
        If StartPos - linestart > 100 Then
            pS = StartPos - 100
        Else
            pS = linestart
        End If

        'take at most 1000 cells after cursor pos
        Dim lastpos As Int32
        If lineend - StartPos > 1000 Then
            lastpos = StartPos + 1000
        Else
            lastpos = lineend
        End If

        If lineend - linestart > 1000 Then
            lineend = linestart + 1000
        End If
        p_txt = pS

        s = RichTextBox.GetText(pS, lastpos - pS)
        pS = StartPos
        While (pS > p_txt)
            If is_word_break(s(pS - 1 - p_txt)) Then Exit While
            pS -= 1
        End While
        s = s.Substring(pS - p_txt)
        p_txt = pS
        Return s
    End Function


#End Region

#Region " Command Conditions "
    ''' <summary>
    ''' A read-only file gets a hint, a hidden cursor gets a beep; both count as protected.
    ''' </summary>
    Private Function FileIsProtected() As Boolean
        If ReadOnlyFlag Then
            StandardDialogs.MsgBox.ShowHint(Editor.str.Sp_FileIsReadonly, StandardDialogs.MsgBox.enHintType.hint)
            Return True
        ElseIf Not CursorVisible Then
            Audio.beep(Audio.enBeep.err, False)  'the action is not visible in braille output
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Left: from the previous word start to pos; right: pos to the next word start; actual: from
    ''' the word start before the next word start up to it.
    ''' </summary>
    Private Sub get_word_pos(ByVal pos As Int32, ByVal dir As enDir, ByRef start As Int32, ByRef behind As Int32)
        Select Case dir
            Case enDir.left
                behind = pos
                start = RichTextBox.Find_Word_Start(pos, True, False)
            Case enDir.right
                start = pos
                behind = RichTextBox.Find_Word_Start(pos, False, False)
            Case enDir.actual
                behind = RichTextBox.Find_Word_Start(pos, False, False)
                start = RichTextBox.Find_Word_Start(behind, True, False)
        End Select
    End Sub

#End Region

#Region " spell key levels "
    Private Sub switch_spell_level_char()
        SpellLevelChar += 1
        If SpellLevelChar > 3 Then SpellLevelChar = 1
    End Sub

    Private Sub switch_spell_level_word()
        SpellLevelWord += 1
        If SpellLevelWord > 2 Then SpellLevelWord = 1
    End Sub

#End Region

    ''' <summary>
    ''' Lays out text around the cursor for one braille line. FillWordList splits the text into
    ''' words and single word-break characters, each split to at most CellCount cells, until enough
    ''' cells lie on either side of the cursor. clsShownWords then picks the entries for a given
    ''' start position.
    ''' </summary>
    Private Class clsBrlData
        Private WordList As ArrayList

        Private Class clsWordInfo
            'analyses a word, which starts at AbsPos in SourceText
            'SourceText starts at p_sourceText of the whole text
            Public orig_txt As String
            Public pstart As Int32
            Public stxt As String  'text to show on braille device
            Public isContracted As Boolean
            ''' <summary>
            ''' A word break character becomes its own entry. A word is shown with bridge whitespace
            ''' as blanks and is contracted only in contracted reading and when the cursor is not
            ''' inside it (a visible cursor on its first character also counts). If contraction
            ''' throws, the original text is shown.
            ''' </summary>
            Public Sub New(ByVal SourceText As String, ByVal p_sourceText As Int32, ByVal AbsPos As Int32, ByVal cursor As Int32, ByVal CursorVisible As Boolean, ByVal ReadContracted As Boolean)
                Dim RelPos, RelStart, RelEnd As Int32
                Dim ch As Char
                RelPos = AbsPos - p_sourceText
                If RelPos < 0 Or RelPos >= SourceText.Length Then
                    stxt = ""
                    Exit Sub
                End If
                ch = SourceText.Chars(RelPos)
                If is_word_break(ch) Then
                    orig_txt = ch : stxt = ch : isContracted = False : pstart = AbsPos
                    Exit Sub
                End If

                orig_txt = get_word_only(SourceText, RelPos, RelStart, RelEnd)
                pstart = p_sourceText + RelStart

                stxt = orig_txt.Replace(BrailleCodeObject.bridgeWhitespace, " "c)
                isContracted = False
                If Not ReadContracted Then Exit Sub

                'read contracted
                'check, wether cursor is within this word
                If CursorVisible And cursor >= pstart And cursor < pstart + orig_txt.Length Then Exit Sub
                If cursor > pstart And cursor < pstart + orig_txt.Length Then Exit Sub

                'word isnt grade1 - translation might fail. No problem than, simply show orig_text
                Try
                    stxt = clsGrade2Translator.Contract(orig_txt, True)
                    isContracted = True
                Catch e As Exception

                End Try
            End Sub

            Private Sub New()
                'just for use in split()
            End Sub
            ''' <summary>
            ''' pc is the number of CellCount-wide pieces and ow the original characters per piece,
            ''' or CellCount when the contracted length equals the original length. Example: 25
            ''' cells and 40 characters at 10 cells give pc 3 and ow 13; the last piece takes the
            ''' remaining 14 characters.
            ''' </summary>
            Public Function split(ByVal CellCount As Int32) As ArrayList
                'separate a word into a list of pieces, each one at most CellCount cells long
                Dim ret As ArrayList
                Dim pc, oc As Int32
                Dim pw, ow As Int32

                pc = (stxt.Length - 1) \ CellCount + 1
                ow = (orig_txt.Length) \ pc
                pw = 0
                If stxt.Length = orig_txt.Length Then ow = CellCount

                ret = New ArrayList()
                oc = 0
                While oc < stxt.Length
                    Dim wi As New clsWordInfo
                    With wi
                        .pstart = pstart + pw
                        .isContracted = isContracted
                        If stxt.Length - oc <= CellCount Then
                            'last piece
                            .stxt = stxt.Substring(oc)
                            .orig_txt = orig_txt.Substring(pw)
                        Else
                            .stxt = stxt.Substring(oc, CellCount)
                            .orig_txt = orig_txt.Substring(pw, ow)
                        End If
                    End With
                    oc += CellCount
                    pw += ow
                    ret.Add(wi)
                End While
                Return ret
            End Function

            ''' <summary>
            ''' Offset of a position within the original word, -1 outside it.
            ''' </summary>
            Public Function RelPosition(ByVal AbsPosition As Int32) As Int32
                If AbsPosition >= pstart And AbsPosition < pstart + orig_txt.Length Then
                    Return AbsPosition - pstart
                Else
                    Return -1
                End If
            End Function
            ''' <summary>
            ''' Contracted text can be shorter than its original, so the offset is clamped to the
            ''' last shown cell. Example: 8 original characters shown in 3 cells, offset 6 becomes
            ''' 2.
            ''' </summary>
            Public Function RelPositionContracted(ByVal AbsPosition As Int32) As Int32
                Dim Pos As Int32
                Pos = RelPosition(AbsPosition)
                If Pos >= stxt.Length Then Pos = stxt.Length - 1
                Return Pos
            End Function
        End Class

        Private cursor As Int32
        Private CellCount As Int32
        Private WholeWordsOnly As Boolean
        Private CursorVisible As Boolean
        Private ReadContracted As Boolean
        Private TypeContracted As Boolean


        ''' <summary>
        ''' The cursor counts as visible only when not read-only. Both contraction flags need the
        ''' translator able to do them, and contracted reading forces whole-word layout.
        ''' </summary>
        Public Sub New(ByVal txt As String, ByVal p_txt As Int32, ByVal curpos As Int32, ByVal WholeWordsOnly As Boolean, ByVal cursorvisible As Boolean, ByVal IsReadOnly As Boolean, ByVal CellCnt As Int32, ByVal TypeContracted As Boolean, ByVal readContracted As Boolean)
            Me.cursor = curpos : Me.CellCount = CellCnt : Me.CursorVisible = cursorvisible And Not IsReadOnly
            Me.ReadContracted = readContracted And clsGrade2Translator.CanContract
            Me.TypeContracted = TypeContracted And clsGrade2Translator.CanDecontract
            Me.WholeWordsOnly = WholeWordsOnly Or Me.ReadContracted
            Me.WordList = New ArrayList()
            FillWordList(txt, p_txt)
        End Sub

        ''' <summary>
        ''' Always returns Nothing; the layout is left in the ShownWords field.
        ''' </summary>
        Public Function InitShownWords(ByVal StartPos As Int32) As ArrayList
            ShownWords = New clsShownWords(WordList, StartPos, WholeWordsOnly, CellCount, cursor)
            Return Nothing
        End Function

        ''' <summary>
        ''' The cursor mode is read when the cursor is hidden, input_grade2 when typing contracted
        ''' with the cursor on a word break, and edit otherwise.
        ''' </summary>
        Public Function GetCursorMode() As clsBrlOutDev.enCursorMode
            Dim CursorMode As clsBrlOutDev.enCursorMode
            Dim wi As clsWordInfo

            CursorMode = clsBrlOutDev.enCursorMode.edit
            'ask CurrentWordInfo
            wi = GetWordInfo(WordList, cursor)
            If TypeContracted AndAlso is_word_break(wi.orig_txt(wi.RelPosition(cursor))) Then
                CursorMode = clsBrlOutDev.enCursorMode.input_grade2
            Else
                CursorMode = clsBrlOutDev.enCursorMode.edit
            End If
            If Not CursorVisible Then CursorMode = clsBrlOutDev.enCursorMode.read
            Return CursorMode
        End Function

        ''' <summary>
        ''' When the cursor is before the old start, cell lengths are added word by word backwards
        ''' from the cursor's word until more than CellCount; the earliest word that fits becomes
        ''' the start. Example: 10 cells, entries xyzw, blank, foo, blank, bar, cursor in bar:
        ''' totals 3, 4, 7, 8, 12, so the blank before foo fits last and, as a break, is skipped for
        ''' foo. Otherwise the start is the cursor's word start (whole words) or the cursor.
        ''' </summary>
        Public Function FindStartPos(ByVal oldStartPos As Int32, ByVal length As Int32) As Int32
            Dim startpos As Int32
            Dim wi, wr As clsWordInfo

            If cursor < oldStartPos Then
                'search backwards
                Dim cutCnt, pos As Int32
                Dim cnt As Int32 = 0
                wr = GetWordInfo(WordList, cursor)
                If wr Is Nothing Then Return cursor
                pos = WordList.IndexOf(wr)
                startpos = -1 : cutCnt = -1
                Do
                    wr = WordList(pos)
                    cnt += wr.stxt.Length
                    If cnt > CellCount Then Exit Do
                    startpos = wr.pstart
                    cutCnt = pos
                    pos -= 1
                Loop Until pos < 0

                'startpos should start with a word
                If cutCnt >= 0 AndAlso WordList.Count > cutCnt + 1 Then
                    wr = WordList(cutCnt)
                    If is_word_break(wr.orig_txt(0)) Then
                        wr = WordList(cutCnt + 1)
                        If Not is_word_break(wr.orig_txt(0)) Then startpos = wr.pstart

                    End If
                End If
            ElseIf WholeWordsOnly Then
                ' At the text end the cursor has no entry of its own, so the word before it is
                ' used.
                If cursor = length And cursor > 0 Then
                    wi = GetWordInfo(WordList, cursor - 1)
                Else
                    wi = GetWordInfo(WordList, cursor)
                End If
                If wi Is Nothing Then Return cursor
                startpos = wi.pstart
            Else
                startpos = cursor
            End If
            Return startpos
        End Function

        ''' <summary>
        ''' A start outside the list is clamped to the first entry or to just past the last. A word
        ''' wider than the display snaps the start down to a multiple of CellCount; otherwise the
        ''' start becomes the word start. Example: 40 cells, start 95 in a 100-cell word: 95 mod 40
        ''' = 15, start 80.
        ''' </summary>
        Public Sub AdjustStartposToWordstart(ByRef StartPos As Int32)
            Dim wi As clsWordInfo

            wi = GetWordInfo(WordList, StartPos)
            If wi Is Nothing Then
                If WordList.Count <= 0 Then Exit Sub
                wi = WordList(0)
                If StartPos < wi.pstart Then
                    StartPos = wi.pstart
                Else
                    wi = WordList(WordList.Count - 1)
                    If StartPos >= wi.pstart + wi.orig_txt.Length Then
                        StartPos = wi.pstart + wi.orig_txt.Length
                        Exit Sub
                    End If
                    StartPos = wi.pstart
                End If
            End If
            If wi.stxt.Length > CellCount Then _
                StartPos -= (StartPos Mod CellCount) _
                    Else StartPos = wi.pstart
        End Sub

        ''' <summary>
        ''' Adds entries going back from the cursor until about CellCount - 1 cells precede it, then
        ''' going forward after the last entry until as many follow. Each side stops early at an
        ''' entry with empty text, which clsWordInfo yields outside the fetched text.
        ''' </summary>
        Private Sub FillWordList(ByVal txt As String, ByVal p_txt As Int32)
            'fill hidden words before cursor until the first CellCount cells can be shown
            ' - or: cell length of WordList preceeding the cursor >=CellCount
            Dim wi As clsWordInfo
            Dim pwi As Int32
            Dim contrfound As Boolean = False  'grade2: least 1 word must be contracted

            If ReadContracted AndAlso clsGrade2Translator.CanContract Then txt = clsGrade2Translator.ParseBeforeContract(txt)

            pwi = cursor
            Do
                wi = New clsWordInfo(txt, p_txt, pwi, cursor, CursorVisible, ReadContracted)
                If wi.stxt = "" Then Exit Do
                Me.WordList.InsertRange(0, wi.split(CellCount))
                pwi = wi.pstart - 1
            Loop Until ContrLengthPreceedingCur() >= CellCount - 1

            'fill hidden words after cursor
            If Me.WordList.Count > 0 Then
                wi = Me.WordList(Me.WordList.Count - 1)
                pwi = wi.pstart + wi.orig_txt.Length
                While ContrLengthPostCur() < CellCount - 1
                    wi = New clsWordInfo(txt, p_txt, pwi, cursor, CursorVisible, ReadContracted)
                    If wi.stxt = "" Then Exit While
                    Me.WordList.AddRange(wi.split(CellCount))
                    pwi = wi.pstart + wi.orig_txt.Length
                End While
            End If
        End Sub

        ''' <summary>
        ''' Linear search for the entry that covers AbsPos in original positions; Nothing when none
        ''' does.
        ''' </summary>
        Private Function GetWordInfo(ByVal Wordlist As ArrayList, ByVal AbsPos As Int32) As clsWordInfo
            Dim wi As clsWordInfo
            For Each wi In Wordlist
                If wi.RelPosition(AbsPos) >= 0 Then Return wi
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Cells before the cursor: whole entries before its entry plus its offset in original
        ''' characters; 0 while the cursor's entry is missing.
        ''' </summary>
        Private Function ContrLengthPreceedingCur() As Int32
            Dim wi As clsWordInfo
            Dim cell_count As Int32 = 0
            For Each wi In Me.WordList
                If wi.RelPosition(cursor) >= 0 Then Return cell_count + (cursor - wi.pstart)
                cell_count += wi.stxt.Length
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Cells after the cursor's cell up to the list end; 0 when the cursor has no entry.
        ''' </summary>
        Private Function ContrLengthPostCur() As Int32
            Dim wi As clsWordInfo
            Dim cell_count As Int32 = -1
            For Each wi In Me.WordList
                If cell_count > -1 Then
                    cell_count += wi.stxt.Length
                ElseIf wi.RelPosition(cursor) >= 0 Then
                    cell_count = wi.stxt.Length - (cursor - wi.pstart) - 1
                End If
            Next
            If cell_count < 0 Then cell_count = 0
            Return cell_count
        End Function

        Public ShownWords As clsShownWords

        ''' <summary>
        ''' Entries in one display line with their cell offsets (rstart). The first entry has a
        ''' negative rstart when the line begins inside it, so its first cells are hidden.
        ''' </summary>
        Public Class clsShownWords
            Private Class clsShownWordInfo
                Public wi As clsWordInfo
                Public rstart As Int32
                Public ReadOnly Property rend() As Int32
                    Get
                        Return rstart + wi.stxt.Length
                    End Get
                End Property

                Public Sub New(ByVal wi As clsWordInfo)
                    Me.wi = wi
                    rstart = -1
                End Sub
            End Class
            Private ShownWords As ArrayList
            Private CellCount As Int32
            Private CurPos As Int32
            Public Sub New(ByVal WordList As ArrayList, ByVal StartPos As Int32, ByVal wholewordsonly As Boolean, ByVal cellcount As Int32, ByVal CurPos As Int32)
                ShownWords = New ArrayList()
                Me.CellCount = cellcount
                Me.CurPos = CurPos
                InitShownWords(WordList, StartPos, wholewordsonly, cellcount)
            End Sub

            ''' <summary>
            ''' The first entry contributes its text from cell -rstart; the rest are appended whole,
            ''' and the result is cut to CellCount.
            ''' </summary>
            Public Function GetBraille() As String
                Dim brlstr As String = ""
                Dim wi As clsShownWordInfo
                For Each wi In ShownWords
                    If wi.rstart < 0 Then
                        brlstr = wi.wi.stxt.Substring(-wi.rstart)
                    Else
                        brlstr &= wi.wi.stxt
                    End If
                Next
                If brlstr.Length > CellCount Then brlstr = brlstr.Substring(0, CellCount)
                Return brlstr
            End Function
            Public Function GetRelCur() As Int32
                Return GetRelPos(CurPos)
            End Function
            ''' <summary>
            ''' Cell of position p, -1 when before the line, -2 when after it. Example: first entry
            ''' rstart -3 with p at its cell 5 gives cell 2.
            ''' </summary>
            Private Function GetRelPos(ByVal p As Int32) As Int32
                Dim ret As Int32
                Dim found As Boolean = False
                Dim rp As Int32
                Dim wi As clsShownWordInfo
                For Each wi In ShownWords
                    rp = wi.wi.RelPositionContracted(p)
                    If rp >= 0 Then
                        ret = wi.rstart + rp
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    If ret < 0 Then ret = -1
                    If ret >= CellCount Then ret = -2
                Else
                    ' A position not in any shown entry counts as after the line when it lies
                    ' beyond the first entry's start.
                    If ShownWords.Count > 0 AndAlso p > CType(ShownWords(0), clsShownWordInfo).wi.pstart Then
                        ret = -2 'cursor is not in word
                    Else
                        ret = -1
                    End If
                End If

                Return ret
            End Function

            ''' <summary>
            ''' The block is mapped to cells by its first and last character. A block starting
            ''' before the line starts at cell 0; one ending after the line runs to the last used
            ''' cell. Example: block cells 5..9 gives start 5, length 5; starting before and ending
            ''' at cell 3 gives start 0, length 4. Other cases give -1 and 0.
            ''' </summary>
            Public Sub GetRelMarkers(ByVal markers As clsMarkers, ByRef MarkerStart As Int32, ByRef MarkerLength As Int32)
                Dim MStart, MEnd As Int32
                If markers.status = clsMarkers.enStatus.invalid Then
                    MStart = -1 : MEnd = -1
                Else
                    MStart = GetRelPos(markers.start)
                    MEnd = GetRelPos(markers.behind - 1)
                End If
                If MStart = -1 And MEnd = -2 Then
                    MarkerStart = 0
                    MarkerLength = GetRelPosBehindEnd()
                ElseIf MStart = -1 And MEnd >= 0 Then
                    MarkerStart = 0
                    MarkerLength = MEnd + 1
                ElseIf MStart >= 0 And MEnd >= 0 Then
                    MarkerStart = MStart
                    MarkerLength = MEnd - MStart + 1
                ElseIf MStart >= 0 And MEnd = -2 Then
                    MarkerStart = MStart
                    MarkerLength = GetRelPosBehindEnd() - MStart
                Else
                    MarkerStart = -1
                    MarkerLength = 0
                End If

            End Sub

            ''' <summary>
            ''' Cell just past the last shown entry, at most CellCount; -1 for an empty line.
            ''' </summary>
            Private Function GetRelPosBehindEnd() As Int32
                Dim wi As clsShownWordInfo
                If ShownWords.Count <= 0 Then Return -1
                wi = ShownWords(ShownWords.Count - 1)
                If wi.rend <= CellCount Then Return wi.rend
                Return CellCount
            End Function

            ''' <summary>
            ''' Text position of the last shown character. When the last entry runs past the line,
            ''' the visible cells are counted one per character. Example: rstart 35 at 40 cells
            ''' gives pstart + 4.
            ''' </summary>
            Public Function GetEndPos() As Int32
                Dim wi As clsShownWordInfo

                If ShownWords.Count <= 0 Then Return 0
                wi = ShownWords(ShownWords.Count - 1)
                If wi.rend <= CellCount Then
                    Return wi.wi.pstart + wi.wi.orig_txt.Length - 1
                Else
                    Return wi.wi.pstart + (CellCount - wi.rstart) - 1
                End If
            End Function

            ''' <summary>
            ''' Position for a display cell: a contracted word gives its start, another word the
            ''' matching character. A cell past every entry falls back to the line's last position.
            ''' </summary>
            Public Function GetAbsPos(ByVal relPos As Int32, ByRef IsContracted As Boolean) As Int32
                Dim wi As clsShownWordInfo
                Dim absPos As Int32 = -1
                For Each wi In ShownWords
                    If relPos >= wi.rstart AndAlso relPos < wi.rend Then
                        IsContracted = wi.wi.isContracted
                        If wi.wi.isContracted Then
                            absPos = wi.wi.pstart
                        Else
                            absPos = wi.wi.pstart + (relPos - wi.rstart)
                        End If
                        Exit For
                    End If
                Next
                If absPos < 0 Then absPos = GetEndPos()
                Return absPos
            End Function

            ''' <summary>
            ''' Entries ending at or before StartPos are skipped; collecting stops once CellCount
            ''' cells are filled. The first entry is offset by StartPos's cell within it, or starts
            ''' whole when StartPos is not in it. In whole-word mode an overflowing last entry is
            ''' dropped if it is not the only one.
            ''' </summary>
            Private Sub InitShownWords(ByVal WordList As ArrayList, ByVal StartPos As Int32, ByVal WholeWordsOnly As Boolean, ByVal CellCount As Int32)
                ShownWords.Clear()

                Dim wt As String = ""

                For Each wi As clsWordInfo In WordList
                    Dim swi As clsShownWordInfo
                    If wi.pstart + wi.orig_txt.Length <= StartPos Then
                        Continue For
                    End If
                    If wt.Length >= CellCount Then
                        Exit For
                    End If

                    swi = New clsShownWordInfo(wi)
                    If ShownWords.Count = 0 Then
                        Dim d As Int32 = wi.RelPositionContracted(StartPos)
                        If d < 0 Then
                            StartPos = wi.pstart
                            d = 0
                        End If
                        swi.rstart = -d
                        wt = wi.stxt.Substring(d)
                    Else
                        swi.rstart = wt.Length
                        wt &= wi.stxt
                    End If
                    ShownWords.Add(swi)
                Next

                If wt.Length > CellCount Then
                    If WholeWordsOnly AndAlso ShownWords.Count > 1 Then
                        ShownWords.RemoveAt(ShownWords.Count - 1)
                    End If
                End If
                'now ShownWords contains the wordinfos to a cellcount-cell - line
                'if only whole words were requested, the cursor is visible

            End Sub
        End Class
    End Class

End Class
