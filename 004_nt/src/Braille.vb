' Turns a dialog's text into cell patterns for a braille line and keeps the line in sync with that
' text. Dialogs fill a clsBrlOutIfc and call updateBrl, which stops any busy animation and hands
' the interface to the shared clsBrlOutDev. The device asks the interface for a window of dot
' bytes through GetDots, which picks the window start with GetNewStartPos and converts characters
' through the shared Tables. clsMyBraille then lays the cursor, markers and six-dot masking over
' those bytes and sends them to the VarioLib device. Tables.init must run before any conversion,
' and init creates the device, so it has to run before updateBrl, Busy or clear_braille are used.
Imports System.IO
Imports System.Threading

Public Class Braille
#Region "interface zum braillemodul"
    ''' <summary>
    ''' When set, SetBusyMessage returns at once, so Busy messages stop reaching the line while the
    ''' animation thread may still write cell 0.
    ''' </summary>
    Friend Shared SuppressMessages As Boolean = False

    ''' <summary>
    ''' Single output device that is shared by every static entry point here; init creates it, and
    ''' every call that reaches the device dereferences it.
    ''' </summary>
    Friend Shared BrlDev_intern As clsBrlOutDev
    ''' <summary>
    ''' Holds what one dialog wants on the line: the text, a character cursor, markers and the
    ''' window start for each device. GetDots reads this state, and the Jump methods change it.
    ''' </summary>
    Public Class clsBrlOutIfc
        'DIalog gibt Ausgabe an, die auf dem Braillelcd dargestellt werden sollen
        Public simple_text As String = ""

        ''' <summary>
        ''' Character index into simple_text, not a cell index; GetNewStartPos uses it to pick the
        ''' window start.
        ''' </summary>
        Public brl_cursor As Integer
        '** Markierungen. Werden in nav und edit genutzt, zb um Treffer darzustellen
        Friend m As New clsMarkers

        Public cursor_visible As Boolean = False
        Public markers_visible As Boolean = True
#Region "Navigation über die Lineview"
        ''' <summary>
        ''' Tells GetNewStartPos how the cursor got to its place, so that it can choose between
        ''' keeping the window, paging or scrolling.
        ''' </summary>
        Public Enum enLastCmd
            Input
            NavigateChar
            NavigateCommon
            WindowLeft
            WindowRight
            Begin
            [End]
            LineUp
            LineDown
        End Enum
        ''' <summary>
        ''' How the window start is placed around the cursor; each value matches one branch of the
        ''' second Select in GetNewStartPos.
        ''' </summary>
        Private Enum enJumpMode
            DontChange
            SameColumn
            LeftMargin
            RightMargin
            FirstCell
            LastCell
        End Enum


        Public LastCmd As enLastCmd
        ''' <summary>
        ''' Window start for each device, indexed by BrlDevNum; GetDots writes it back after each
        ''' render, and the next move is measured from it.
        ''' </summary>
        Public StartPos(1) As Integer

        Public Sub New()
            ResetStartPos()
        End Sub

        Public Sub ResetStartPos()
            StartPos(0) = 0
            StartPos(1) = 0
        End Sub
        ''' <summary>
        ''' Puts the cursor on the first character and shows the window from the start for every
        ''' device.
        ''' </summary>
        Public Overridable Sub ResetCursor()
            brl_cursor = 0
            Call ResetStartPos()
        End Sub
        ''' <summary>
        ''' Moves the cursor one window width past the current window start and clamps it to the
        ''' last usable index. Example: 100 characters, read-only, start 80, 40 cells: 120 is
        ''' clamped to 99, LastCmd becomes End and the result is False. True means the window could
        ''' move by a full width.
        ''' </summary>
        Public Function JumpWindowRight(ByVal BrlDev As clsBrlOutDev, Optional ByVal Read_Only As Boolean = True) As Boolean
            Dim maxpos As Integer = simple_text.Length
            ' In read-only mode the cursor may not pass the last character; in edit mode it may
            ' sit one past the end to append.
            If Read_Only AndAlso maxpos > 0 Then maxpos -= 1
            brl_cursor = StartPos(BrlDev.BrlDevNum) + BrlDev.CellCnt
            If brl_cursor > maxpos Then
                brl_cursor = maxpos
                LastCmd = enLastCmd.End
            Else
                LastCmd = enLastCmd.WindowRight
            End If
            Return brl_cursor >= StartPos(BrlDev.BrlDevNum) + BrlDev.CellCnt
        End Function
        ''' <summary>
        ''' Moves the cursor one window width back and clamps it at 0. Example: start 40, 40 cells
        ''' gives cursor 0, LastCmd Begin and True; with start 0 the cursor also goes to 0 and the
        ''' result is False, because nothing moved.
        ''' </summary>
        Public Function JumpWindowLeft(ByVal BrlDev As clsBrlOutDev) As Boolean
            Dim old_cursor As Integer = brl_cursor
            brl_cursor = StartPos(BrlDev.BrlDevNum) - BrlDev.CellCnt
            If brl_cursor <= 0 Then
                brl_cursor = 0
                LastCmd = enLastCmd.Begin
            Else
                LastCmd = enLastCmd.WindowLeft
            End If
            Return brl_cursor < StartPos(BrlDev.BrlDevNum)
        End Function
        ''' <summary>
        ''' Routes through the shared updateBrl, so blocking and the busy animation are handled
        ''' before the device redraws.
        ''' </summary>
        Public Sub updateBrl(Optional ByVal IsBrailleMessage As Boolean = False)
            Braille.updateBrl(Me, IsBrailleMessage)
        End Sub
        ''' <summary>
        ''' Produces one window of cell bytes for the device and reports the marker range relative
        ''' to that window. The window start comes from GetNewStartPos, limited to the text. It is
        ''' stored in StartPos so that the next navigation step compares against what is really
        ''' shown.
        ''' </summary>
        Public Overridable Function GetDots( _
            ByVal BrlDev As clsBrlOutDev, _
            ByRef NewCursorPos As Integer, ByRef NewCursorMode As Braille.clsBrlOutDev.enCursorMode, _
            ByRef MarkerStart As Integer, ByRef MarkerLength As Integer) As Byte()
            ' start cursor Position in zeichen berechnen
            Dim ptext As String = simple_text
            Dim LeftMargin, RightMargin As Integer
            BrlDev.GetMargins(LeftMargin, RightMargin)
            Dim nutzbreite As Integer = BrlDev.CellCnt - LeftMargin - RightMargin
            Dim Limit As Integer
            ' With a visible cursor the window may begin one past the last character, so an append
            ' position at the end can still be shown.
            If cursor_visible Then
                Limit = ptext.Length
            Else
                Limit = ptext.Length - 1
            End If
            ' Empty text gives Limit -1; clamping to 0 keeps Substring valid and shows a blank
            ' line.
            If Limit < 0 Then Limit = 0
            Dim start As Integer = GetNewStartPos(BrlDev, 0, Limit, brl_cursor, LastCmd)

            Dim rpos As String
            rpos = ptext.Substring(start)

            ' This implementation always reports no cursor; an override can set another mode and
            ' position.
            NewCursorMode = Braille.clsBrlOutDev.enCursorMode.invisible

            ' Example: markers 5 to 12 with a window start of 8 give MarkerStart -3 and length 7,
            ' which becomes start 0 and length 4, so only the visible part is marked.
            If markers_visible Then
                '* Marker start und laenge berechnen
                MarkerStart = m.start - start
                MarkerLength = m.behind - m.start
                If MarkerStart < 0 Then
                    MarkerLength += MarkerStart
                    MarkerStart = 0
                End If
            Else
                ' A start of -1 together with length 0 makes refresh skip marker drawing.
                MarkerStart = -1
                MarkerLength = 0
            End If

            StartPos(BrlDev.BrlDevNum) = start
            ' str2dots pads with blank cells or cuts off at CellCnt, so the array always has the
            ' device width.
            Return Braille.Tables.str2dots(rpos, BrlDev.CellCnt)
        End Function


        ''' <summary>
        ''' Chooses the window start from how the cursor moved (LastCmd) and where it now sits
        ''' relative to the old start. With JumpingMode the window pages so that the cursor lands at
        ''' the opposite edge; without it the window scrolls just far enough. The result is always
        ''' clamped to StartPosMin through StartPosMax.
        ''' </summary>
        Friend Function GetNewStartPos( _
            ByVal BrlDev As Braille.clsBrlOutDev, _
            ByVal StartPosMin As Integer, ByVal StartPosMax As Integer, ByVal cursor As Integer, _
            ByVal LastCmd As enLastCmd) As Integer

            ' Offset of the cursor beyond the crossed edge; it keeps the page alignment when a
            ' single step crosses more than one cell.
            Dim SrcParm As Integer = 0
            Dim jumpmode As enJumpMode

            ' Cursor position relative to the window now shown; a negative value or a value at or
            ' past the right edge means the cursor has left it.
            Dim oldrelpos As Integer = cursor - StartPos(BrlDev.BrlDevNum)

            Dim LeftMargin, RightMargin As Integer
            BrlDev.GetMargins(LeftMargin, RightMargin)
            Dim nutzbreite As Integer = BrlDev.CellCnt - LeftMargin - RightMargin

            Dim newstartpos As Integer

            ' Informiert uns über die art der cursorbewegung
            Select Case LastCmd

                ' Example with 40 cells, no margins and jumping on: start 0 and cursor 40 give
                ' LeftMargin mode with SrcParm 0, so the new start is 40. Cursor 41 gives SrcParm
                ' 1, so the start is again 40 and the page grid is kept.
                Case enLastCmd.Input, enLastCmd.NavigateChar
                    ' Cursor wird an rand gefahren
                    If oldrelpos < LeftMargin Then
                        ' Paging back: cursor 39 with start 40 gives oldrelpos -1 and SrcParm 0,
                        ' and RightMargin places the start at 0, so the cursor is in the last
                        ' cell.
                        If BrailleSettings.JumpingMode Then
                            jumpmode = enJumpMode.RightMargin
                            SrcParm = oldrelpos - LeftMargin + 1
                        Else
                            jumpmode = enJumpMode.LeftMargin
                        End If
                    ElseIf oldrelpos >= BrlDev.CellCnt - RightMargin Then
                        ' Without jumping, cursor 40 and start 0 give RightMargin mode and start
                        ' 1, so the line scrolls by a single cell.
                        If BrailleSettings.JumpingMode Then
                            jumpmode = enJumpMode.LeftMargin
                            SrcParm = oldrelpos - (BrlDev.CellCnt - RightMargin)
                        Else
                            jumpmode = enJumpMode.RightMargin
                        End If
                    Else
                        jumpmode = enJumpMode.DontChange ' der schriebtisch wird verschoben.
                    End If

                ' Unlike character moves, the left test here ignores LeftMargin, and paging back
                ' puts the cursor near the last cell.
                Case enLastCmd.NavigateCommon
                    ' Cursor wird an rand gefahren
                    If oldrelpos < 0 Then
                        ' die sache ist nun ein wenig komplexer, da man die fühler vllt genau deswegen auf die zeile
                        ' legt, weil man bis zum ende der letzten information wissen will.
                        ' die idee die erste variante ist die, dass der pfeil nach oben brailleanzeige jumpend in das textfeld
                        ' rückt. oder spaces unten anhängt, je nachdem, was gegeben ist.
                        ' Spaces hängt es eh auf, wenn sich das gegebene feld nicht verändert
                        ' also kann ich es entweder so lassen, oder die variante Pfeil nach unten drücken, jumpt um Braillezeile
                        ' nach links. (aktuelle variante)

                        If BrailleSettings.JumpingMode Then
                            jumpmode = enJumpMode.LastCell
                            ' Example: start 40, cursor 30 give oldrelpos -10 and SrcParm -9, so
                            ' the new start is 30-40+1+9 = 0 and cursor 30 stays in its page.
                            SrcParm = oldrelpos + 1
                        Else
                            jumpmode = enJumpMode.FirstCell
                        End If
                    ElseIf oldrelpos >= BrlDev.CellCnt - RightMargin Then
                        If BrailleSettings.JumpingMode Then
                            jumpmode = enJumpMode.FirstCell
                            SrcParm = oldrelpos - (BrlDev.CellCnt - RightMargin)
                        Else
                            jumpmode = enJumpMode.RightMargin
                        End If
                    Else
                        jumpmode = enJumpMode.DontChange ' der schriebtisch wird verschoben.
                    End If

                ' Explicit window moves and Begin put the cursor in the first cell, because the
                ' Jump methods already placed it on the new window start.
                Case enLastCmd.WindowLeft
                    jumpmode = enJumpMode.FirstCell
                Case enLastCmd.WindowRight
                    jumpmode = enJumpMode.FirstCell
                Case enLastCmd.Begin
                    jumpmode = enJumpMode.FirstCell
                ' End keeps the window if the clamped cursor is still inside it; otherwise the
                ' cursor is put at the right margin.
                Case enLastCmd.End
                    If oldrelpos < BrlDev.CellCnt Then
                        jumpmode = enJumpMode.DontChange
                    Else
                        jumpmode = enJumpMode.RightMargin
                    End If
                ' Line moves restore a fixed column offset that the device keeps in
                ' StartColumnForLineJumps.
                Case enLastCmd.LineUp, enLastCmd.LineDown
                    jumpmode = enJumpMode.SameColumn
            End Select


            Select Case jumpmode
                Case enJumpMode.DontChange
                    newstartpos = StartPos(BrlDev.BrlDevNum)
                Case enJumpMode.FirstCell
                    ' An offset of a whole width or more is dropped, so that the cursor still
                    ' lands inside the window.
                    If SrcParm >= BrlDev.CellCnt Then SrcParm = 0
                    newstartpos = cursor - SrcParm
                Case enJumpMode.LastCell
                    ' Example: 40 cells, cursor 100, SrcParm 0 gives start 61, so the cursor is in
                    ' the last cell.
                    If SrcParm <= -BrlDev.CellCnt Then SrcParm = 0
                    newstartpos = cursor - BrlDev.CellCnt + 1 - SrcParm
                Case enJumpMode.LeftMargin
                    ' Same guard against the usable width between the margins.
                    If SrcParm >= nutzbreite Then SrcParm = 0
                    newstartpos = cursor - LeftMargin - SrcParm
                Case enJumpMode.RightMargin
                    If SrcParm <= -nutzbreite Then SrcParm = 0
                    ' Example: 40 cells, right margin 2, cursor 100 gives start 63, so the cursor
                    ' sits in cell 37, just before the margin.
                    newstartpos = cursor - BrlDev.CellCnt + RightMargin + 1 - SrcParm
                Case enJumpMode.SameColumn
                    ' If the cursor would fall outside the window at the remembered column, the
                    ' window is put so that the cursor is in the last cell.
                    newstartpos = StartPosMin + BrlDev.StartColumnForLineJumps
                    oldrelpos = cursor - newstartpos
                    If oldrelpos < 0 Then
                        newstartpos = cursor - BrlDev.CellCnt + 1
                    ElseIf oldrelpos >= BrlDev.CellCnt Then
                        newstartpos = cursor - BrlDev.CellCnt + 1
                    End If
            End Select
            ' Both clamps run in this order, so if StartPosMax is below StartPosMin the maximum
            ' wins.
            If newstartpos < StartPosMin Then newstartpos = StartPosMin
            If newstartpos > StartPosMax Then newstartpos = StartPosMax
            Return newstartpos
        End Function
#End Region


    End Class

#Region "Braillestandard Tabellen"
    ''' <summary>
    ''' Shared character-to-dots and dots-to-character tables; init fills them, and every conversion
    ''' in this class reads them without checking.
    ''' </summary>
    Public Class Tables

#Region "Loading of Translation Tables"
        ' we have two tabletypes:
        ' U2B has a line for every char in the UNICODE TABLE.Honestly, it only needs a line for every U2B needs for every char
        ' If a character is not represented in the table, then the mapping should be either the unicode character with the high byte set to all ones (0xff) or with the high byte set to all zeros (0x00)
        ' B2U has a line for every brailledot value. So it has 2^8 lines. if there is no unicodechar for a bre-dot
        ' the dot itself may be mapped into the PUA, or mapped to a WhiteSpace.
        ' These are considerations and not realy a tablestyle

        Private Shared TheTranslationTable(65536) As Byte
        ''' <summary>
        ''' Reverse map from each dot byte to a display character; it is filled from a file or
        ''' derived from the forward table.
        ''' </summary>
        Private Shared b2uMap(256) As Char

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Loads the dots-to-character map. Files of 256 bytes are read as single-byte text, 512 as
        ''' UTF-16 and 514 as UTF-16 whose byte-order mark the reader drops; each yields 256
        ''' characters. Any other size is read as hexadecimal code values separated by spaces or
        ''' line breaks. Returns False only when the file is missing.
        ''' </summary>
        Friend Shared Function LoadB2UTableFile(ByVal FN As String) As Boolean

            Dim ReturnValue As Boolean = False
            Dim path As String = Strings.Pathes.Braille

            Dim DataFileName As String = path + "\" + FN
            ' first of all, if file exists:
            If File.Exists(DataFileName) = False Then
                Globals.err_file.write("file '" + DataFileName + "' not found!", True)
            Else
                Dim fi As New FileInfo(DataFileName)
                Dim sr As StreamReader
                Dim s As String
                If fi.Length = 256 Then
                    sr = New StreamReader(DataFileName, System.Text.Encoding.Default)
                    s = sr.ReadToEnd()
                    sr.Close()
                    b2uMap = s.ToCharArray()
                    ReturnValue = True
                ElseIf fi.Length = 512 Then
                    sr = New StreamReader(DataFileName, System.Text.Encoding.Unicode)
                    s = sr.ReadToEnd()
                    sr.Close()
                    b2uMap = s.ToCharArray()
                    ReturnValue = True
                ElseIf fi.Length = 514 Then
                    sr = New StreamReader(DataFileName, System.Text.Encoding.Unicode)
                    s = sr.ReadToEnd()
                    sr.Close()
                    b2uMap = s.ToCharArray()
                    ReturnValue = True
                Else
                    ' Now we should read the file line by line,
                    ' and parse the lines to find our lines
                    ' then, the parser has to see which line contains 
                    ' the dots for the code. Although it should not split
                    ' the code unnecessary (e.g. at "," and ";")

                    Dim Seperators As String = " " & vbCr & vbLf

                    ' Only spaces, CR and LF separate tokens; empty tokens between consecutive
                    ' separators are skipped below.
                    Dim sepMap As Char() = Seperators.ToCharArray
                    Dim Line As String
                    Dim value As Integer
                    Dim index As Integer
                    Dim hexstring As String

                    Dim m_stringList As String() = Nothing

                    sr = New StreamReader(DataFileName, System.Text.Encoding.Default)
                    s = sr.ReadToEnd()
                    sr.Close()

                    m_stringList = s.Split(sepMap)

                    index = 0

                    For Each Line In m_stringList
                        If Line.Length > 0 Then
                            ' Each token is read as a hexadecimal number, so "41" gives 65; a
                            ' token that is not hexadecimal makes CInt throw out of this method.
                            value = CInt("&H" + Line)
                            b2uMap(index) = ChrW(value)
                            index = index + 1
                            If index > 255 Then
                                Exit For
                            End If
                        End If
                    Next

                    ' Dot values that the file leaves out show as spaces.
                    While index <= 255
                        b2uMap(index) = " "c
                        index += 1
                    End While

                    ReturnValue = True
                End If
            End If
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Returns True when the required character-to-dots file exists and the optional reverse
        ''' file is either not given or also exists; no file content is read.
        ''' </summary>
        Public Shared Function ValidateTableFiles(ByVal U2B As String, ByVal B2U As String) As Boolean

            Dim DataFileName As String

            If U2B Is Nothing OrElse U2B = "" Then Return False
            DataFileName = Strings.Pathes.Braille + "\" + U2B

            ' first of all, if file exists:
            If Not File.Exists(DataFileName) Then Return False

            If B2U Is Nothing OrElse B2U = "" Then Return True

            DataFileName = Strings.Pathes.Braille + "\" + B2U

            ' first of all, if file exists:
            Return File.Exists(DataFileName)
        End Function

        ''' <summary>
        ''' Reads the raw 65536-byte table, one dot byte for each UTF-16 code unit. It then forces
        ''' the code units 10240 to 10495 to map to their own low byte, so that those characters
        ''' always pass through as their dot patterns whatever the file contains.
        ''' </summary>
        Friend Shared Function LoadU2BTableFile(ByVal FN As String) As Boolean
            Dim errormsg As Boolean
            Dim path As String = Strings.Pathes.Braille
            Dim DataFileName As String

            DataFileName = path + "\" + FN
            If Not File.Exists(DataFileName) Then Globals.err_file.write("file '" + DataFileName + "' not found!", True) : Return False
            Dim sr As FileStream = File.OpenRead(DataFileName)

            sr.Read(TheTranslationTable, 0, 65536)
            Dim y As Integer = 10240
            While y < 10496
                TheTranslationTable(y) = y And 255
                y += 1
            End While
            sr.Close()
            Return True
        End Function

        ''' <summary>
        ''' Derives the reverse map by giving each dot value the lowest code unit whose forward
        ''' entry matches it, or a space if none does. Each dot value scans up to 65536 entries, so
        ''' this is slow.
        ''' </summary>
        Friend Shared Sub CalculateB2UTable()
            Dim j As Integer
            Dim c As Integer = 0
            While c < 256
                b2uMap(c) = " "c
                j = 0
                While j < 65536
                    If TheTranslationTable(j) = c Then
                        b2uMap(c) = Convert.ToChar(j)
                        Exit While
                    End If
                    j += 1
                End While
                c += 1
            End While
            Try
                ' Saved in the working directory as UTF-16 with a byte-order mark, which gives 514
                ' bytes, a size LoadB2UTableFile accepts.
                Dim sw As New StreamWriter("calculated.b2u", False, System.Text.Encoding.Unicode)
                c = 0
                While c < 256
                    sw.Write(b2uMap(c))
                    c += 1
                End While
                sw.Close()
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End Sub

        ''' <summary>
        ''' Names of the loaded tables, so that init can skip reloading; the reverse name is Nothing
        ''' when the map was derived.
        ''' </summary>
        Private Shared currentTableU2B As String
        Private Shared currentTableB2U As String
        Friend Shared Sub init(ByVal TableU2B As String, ByVal TableB2U As String, ByVal forceReload As Boolean)
            ' Without forceReload, a request for the same pair of names does nothing.
            If Not forceReload AndAlso TableU2B = currentTableU2B AndAlso TableB2U = currentTableB2U Then Exit Sub
            LoadU2BTableFile(TableU2B)
            currentTableU2B = TableU2B
            ' The forward table must be loaded first, because deriving the reverse map reads it.
            If Not LoadB2UTableFile(TableB2U) Then
                CalculateB2UTable()
                ' Records Nothing instead of the requested name, so the remembered pair does not
                ' claim the requested reverse file was loaded.
                currentTableB2U = Nothing
            Else
                currentTableB2U = TableB2U
            End If
        End Sub

#End Region
#Region "Brailletabelle Konvertierung"
        ''' <summary>
        ''' Looks up the character's dots and lists the set dot numbers, each followed by a space;
        ''' bit 0 is dot 1 and bit 7 is dot 8. Example: dots 19 gives "1 2 5 ".
        ''' </summary>
        Friend Shared Function char_to_dotstring(ByVal c As Char) As String
            char_to_dotstring = ""
            Dim b As Integer
            Dim mask As Byte
            Dim n As Integer
            Dim dots As Byte
            Dim token As String = ""

            dots = TheTranslationTable(AscW(c))
            mask = 1
            For n = 1 To 8
                b = CInt(dots And mask)
                If b Then
                    token = token & (n.ToString() & " ")
                End If
                ' Doubling stops at 128; one more doubling would overflow the Byte.
                If n < 8 Then mask = mask + mask
            Next
            Return token
        End Function
        ''' <summary>
        ''' Same formatting as char_to_dotstring, but for a dot byte given directly.
        ''' </summary>
        Friend Shared Function dots_to_dotstring(ByVal dots As Byte) As String
            Dim b As Integer
            Dim mask As Byte
            Dim n As Integer
            Dim token As String = ""

            mask = 1
            For n = 1 To 8
                b = CInt(dots And mask)
                If b Then
                    token = token & (n.ToString() & " ")
                End If
                If n < 8 Then mask = mask + mask
            Next
            Return token
        End Function
        Friend Shared Function dotstring_to_char(ByVal dotstring As String) As Char
            Return dots_to_char(dotstring_to_dots(dotstring))
        End Function
        ''' <summary>
        ''' Sets a bit for each digit 1 to 8 found anywhere in the string, so order, spaces and
        ''' repeats do not matter. Example: "5 1 2" gives 19.
        ''' </summary>
        Friend Shared Function dotstring_to_dots(ByVal dotstring As String) As Byte
            Dim a As Byte = 0
            If dotstring.IndexOf("1"c) >= 0 Then a = a Or 1
            If dotstring.IndexOf("2"c) >= 0 Then a = a Or 2
            If dotstring.IndexOf("3"c) >= 0 Then a = a Or 4
            If dotstring.IndexOf("4"c) >= 0 Then a = a Or 8
            If dotstring.IndexOf("5"c) >= 0 Then a = a Or 16
            If dotstring.IndexOf("6"c) >= 0 Then a = a Or 32
            If dotstring.IndexOf("7"c) >= 0 Then a = a Or 64
            If dotstring.IndexOf("8"c) >= 0 Then a = a Or 128
            Return a
        End Function
        ''' <summary>
        ''' No table lookup checks bounds against the table: any Byte is a valid index.
        ''' </summary>
        Public Shared Function dots_to_char(ByVal dots As Byte) As Char
            Dim c As Char
            c = b2uMap(dots)
            Return c
        End Function
        ''' <summary>
        ''' Adds dots to a character by mapping it to dots, ORing the extra dots in and mapping back
        ''' through the reverse table.
        ''' </summary>
        Friend Shared Function dots_add(ByVal c As Char, ByVal dots As Byte) As Char
            Dim a As Byte = Braille.Tables.char_to_dots(c)
            a = (a Or dots)
            c = Braille.Tables.dots_to_char(a)
            Return c
        End Function

        ' function to decode a special character to just the braille 
        ' character without the grade 2 symbols
        Public Shared Function char_to_dots(ByVal c As Char) As Byte
            ' Direct forward lookup by UTF-16 code unit, with no fallback.
            Dim d As Byte
            d = TheTranslationTable(AscW(c))
            Return d
        End Function


        ' umkehrfunktion
        Public Shared Function char_to_dots_using_B2U(ByVal c As Char) As Byte
            ' Prefers the forward entry if the reverse map turns it back into the same character.
            ' Otherwise it searches the reverse map for the character and returns the first
            ' matching dot value; if nothing matches, it returns the forward entry after all.
            Dim d As Byte = TheTranslationTable(AscW(c))
            Dim k As Integer
            If b2uMap(d) = c Then
                Return d
            Else
                ' wir kennen den char nicht. anssonsten wäre d korrekt
                ' wir müssen also in der gegen tabelle nachsehen
                k = 0
                Do While k <= 255
                    If b2uMap(k) = c Then Return Convert.ToByte(k)
                    k += 1
                Loop
                ' nichts gefunden. liefer den B2U tabelleneinstieg
                Return d
            End If
        End Function

        ' string in bytearray übersetzen.
        Friend Shared Function str2dots(ByVal s As String, ByVal length As Integer) As Byte()
            ' Converts to exactly length cells: extra characters are dropped, and missing ones
            ' become 0 (an empty cell).
            Dim i As Integer = 0
            Dim n As Byte()
            ReDim n(length - 1)
            For i = 0 To length - 1
                If (i >= s.Length) Then
                    n(i) = 0
                Else
                    n(i) = TheTranslationTable(AscW(s.Chars(i)))
                End If
            Next
            Return n
        End Function
#End Region
        ''' <summary>
        ''' Converts text to characters from code 10240 upward by dot value, using the named tables
        ''' for this call only, and then restores the tables that were active before. Whitespace is
        ''' copied as it is. Example: dots 19 with SixDotsOnly gives 19 And 63 = 19, then code
        ''' 10259.
        ''' </summary>
        Public Shared Function UnicodeStringToBrailleUnicodeString(ByVal PrintText As String, ByVal TableU2B As String, ByVal TableB2U As String, ByVal SixDotsOnly As Boolean) As String
            Dim oldU2B As String = currentTableU2B
            Dim oldB2U As String = currentTableB2U
            Dim CurDots As Byte, i As Integer, CurChar As Char
            init(TableU2B, TableB2U, False)
            Dim Mask As Byte
            ' 63 keeps bits 0 to 5, that is dots 1 to 6; 255 keeps all eight.
            If SixDotsOnly Then Mask = 63 Else Mask = 255
            Dim result(PrintText.Length - 1) As Char
            For i = 0 To PrintText.Length - 1
                CurChar = PrintText.Chars(i)
                If Char.IsWhiteSpace(CurChar) Then
                    result(i) = CurChar
                Else
                    CurDots = TheTranslationTable(AscW(CurChar))
                    result(i) = ChrW((CurDots And Mask) + 10240)
                End If
            Next i
            ' Restoring without force costs nothing when the same tables were requested.
            init(oldU2B, oldB2U, False)
            Return New String(result)
        End Function
    End Class

#End Region


    ''' <summary>
    ''' Instance handed to FormReader for loading and saving; the settings themselves are shared
    ''' fields.
    ''' </summary>
    Private Shared brlsett As BrailleSettings
    ''' <summary>
    ''' Shared user settings for margins, jumping, table names and cursor looks. The Dots values
    ''' follow the bit order of dotstring_to_dots, so 128 is dot 8 and 192 is dots 7 and 8.
    ''' </summary>
    Friend Class BrailleSettings
        Public Shared DotPressurePercent As Integer = 50
        Public Shared LeftMargin As Integer = 0
        Public Shared RightMargin As Integer = 0
        Public Shared JumpingMode As Boolean = True
        Public Shared SixDotsOnly As Boolean = False
        Public Shared WholeWordsOnMessages As Boolean = False
        Public Shared MasterswitchComputerbraille As Boolean = False
        Public Shared BrailleTableU2B As String = Config.BrailleTableU2B
        Public Shared BrailleTableB2U As String = Config.BrailleTableB2U

        ''' <summary>
        ''' Read cursor: dot 8, blinking with a full on/off cycle of 1000 ms.
        ''' </summary>
        Public Shared ReadCursor_Dots As Integer = 128
        Public Shared ReadCursor_Inverted As Boolean = False
        Public Shared ReadCursor_Blinking As Boolean = True
        Public Shared ReadCursor_Interval As Integer = 1000

        ''' <summary>
        ''' Edit cursor: dots 7 and 8, steady.
        ''' </summary>
        Public Shared EditCursor_Dots As Integer = 192
        Public Shared EditCursor_Inverted As Boolean = False
        Public Shared EditCursor_Blinking As Boolean = False
        Public Shared EditCursor_Interval As Integer = 1000

        ''' <summary>
        ''' Cursor used for the input_grade2 mode: dots 7 and 8, blinking every 500 ms.
        ''' </summary>
        Public Shared Grade2Cursor_Dots As Integer = 192
        Public Shared Grade2Cursor_Inverted As Boolean = False
        Public Shared Grade2Cursor_Blinking As Boolean = True
        Public Shared Grade2Cursor_Interval As Integer = 500
    End Class

#End Region

#Region "Busy"
    ''' <summary>
    ''' Busy indicator: a message on the line plus a background thread that switches cell 0 between
    ''' two patterns about every half second, until stop or the next updateBrl. All state is shared,
    ''' so only one indicator exists at a time.
    ''' </summary>
    Public Class Busy
        Private Shared thr As Threading.Thread
        ''' <summary>
        ''' Cell patterns shown in turn in cell 0; pattern_index chooses the current one.
        ''' </summary>
        Private Shared patterns() As Byte = {27, 228}
        Private Shared pattern_index As Integer = 0
        Private Shared flag_stop As Boolean = False
        Private Shared percent_msg As String = ""
        Private Shared percent_time As Long = 0
        Private Shared percent_value As Long = -1
        ''' <summary>
        ''' Stopwatch ticks in half a second; updatePercent uses it to limit how often the text
        ''' changes.
        ''' </summary>
        Private Shared time_inc As Long = Stopwatch.Frequency \ 2

        '*BUSY* fuer longterm prozess anzeige.
        Public Shared Sub start(ByVal msg As String)
            ' While blocked, no busy output is started or changed.
            If IsBlocked Then Exit Sub
            ' A second start only replaces the text, so that no second thread is started.
            If running Then
                Busy.update(msg)
                Exit Sub
            End If

            pattern_index = 0
            flag_stop = False
            Busy.update(msg)

            ' Each start makes a new thread, so setting Name once per thread is valid.
            thr = New Threading.Thread(AddressOf MyThreadStart)
            ' Note: setting the name is allowed even when the thread is running,
            ' but setting it twice raises an exception.
            thr.Name = "BrlBusy"
            thr.Priority = ThreadPriority.Normal
            ' Start the Thread. But first yield so we're sure it started.
            thr.Start()
            ' Gives up the rest of the time slice so that the new thread can begin running.
            Threading.Thread.Sleep(0)
        End Sub
        ''' <summary>
        ''' Sets the stop flag and waits for the thread to end, so that after return nothing writes
        ''' cell 0 any more; thr is cleared so running turns False.
        ''' </summary>
        Public Shared Sub [stop]()
            If running Then
                flag_stop = True
                thr.Join()
                thr = Nothing
                flag_stop = False
            End If
        End Sub
        ''' <summary>
        ''' Redraws the message with the pattern that is current, so cell 0 fits the animation.
        ''' </summary>
        Public Shared Sub update(ByVal msg As String)
            If IsBlocked Then Exit Sub
            BrlDev_intern.SetBusyMessage(msg, patterns(pattern_index))
        End Sub
        ''' <summary>
        ''' Shows msg with _PERCENT_ replaced by value and allows the next change only half a second
        ''' later.
        ''' </summary>
        Public Shared Sub startPercent(ByVal msg As String, ByVal value As Integer)
            If IsBlocked Then Exit Sub
            percent_msg = msg
            percent_value = value
            Busy.start(percent_msg.Replace("_PERCENT_", value.ToString))
            Stopwatch.StartNew()
            percent_time = Stopwatch.GetTimestamp() + time_inc
        End Sub
        ''' <summary>
        ''' Example: values 1, 2, 3 given within half a second after a change show only the first;
        ''' an unchanged value never redraws.
        ''' </summary>
        Public Shared Sub updatePercent(ByVal value As Integer)
            If IsBlocked Then Exit Sub
            If value <> percent_value _
                AndAlso Stopwatch.GetTimestamp() >= percent_time Then
                Busy.update(percent_msg.Replace("_PERCENT_", value.ToString()))
                percent_value = value
                percent_time = Stopwatch.GetTimestamp() + time_inc
            End If
        End Sub
        ''' <summary>
        ''' True from start until stop, because only these two methods set thr.
        ''' </summary>
        Public Shared ReadOnly Property running() As Boolean
            Get
                Return Not thr Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' Checks the stop flag every 20 ms within each 500 ms wait, so stop returns quickly
        ''' instead of waiting for a whole period.
        ''' </summary>
        Private Shared Sub MyThreadStart()
            Dim t As Integer
            While Not flag_stop
                t = Environment.TickCount + 500
                Do
                    Threading.Thread.Sleep(20)
                    If flag_stop Then Exit Do
                Loop Until Environment.TickCount >= t
                If flag_stop Then Exit While
                ' Writes cell 0 straight to the device, leaving the message cells as they are.
                BrlDev_intern.SetCellImmediately(0, patterns(pattern_index))
                pattern_index += 1
                If pattern_index >= patterns.Length Then pattern_index = 0
            End While
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Set by StartBlocking; while True, Busy ignores calls and updateBrl only passes braille
    ''' messages.
    ''' </summary>
    Private Shared IsBlocked As Boolean = False

    ''' <summary>
    ''' Loads the settings before UpdateTables, because the table names come from them; the device
    ''' is created last.
    ''' </summary>
    Friend Shared Sub init()
        brlsett = New BrailleSettings
        FormReader.ReadUserData(brlsett, "Pronto.xml", "")
        UpdateTables()
        BrlDev_intern = New clsBrlOutDev
    End Sub

    ''' <summary>
    ''' Forces a reload by default, so changed table files on disk are read again.
    ''' </summary>
    Friend Shared Sub UpdateTables(Optional ByVal forceLoad As Boolean = True)
        Braille.Tables.init(BrailleSettings.BrailleTableU2B, BrailleSettings.BrailleTableB2U, forceLoad)
    End Sub

    Friend Shared Sub SaveUserData()
        FormReader.WriteUserData(brlsett, "Pronto.xml", "")
    End Sub

    ''' <summary>
    ''' Stops the busy animation first, so that its thread cannot overwrite the new content; a
    ''' Nothing ifc makes the device redraw the last interface it drew.
    ''' </summary>
    Friend Shared Sub updateBrl(ByRef ifc As clsBrlOutIfc, ByVal IsBrailleMessage As Boolean)
        Busy.stop()
        If IsBlocked And Not IsBrailleMessage Then
            Exit Sub

        Else
            Braille.BrlDev_intern.updateBrl(ifc)
        End If
    End Sub
    Friend Shared Sub clear_braille()
        Braille.BrlDev_intern.clearLine()
    End Sub


    ''' <summary>
    ''' Shows the device name and the cell count as a busy message, so the animation runs until the
    ''' first updateBrl.
    ''' </summary>
    Friend Shared Sub showStartMsg()
        Dim msg As String
        msg = "VarioUltra " + Braille.BrlDev_intern.CellCnt.ToString()
        Braille.Busy.start(msg)
    End Sub

    ''' <summary>
    ''' Blocking has no depth count: one StopBlocking ends any number of StartBlocking calls.
    ''' </summary>
    Friend Shared Sub StartBlocking()
        IsBlocked = True
    End Sub

    Friend Shared Sub StopBlocking()
        IsBlocked = False
    End Sub


    '*!* Begin Region FormatNoWordWrap
    Public Shared Function FormatNoWordWrap(ByVal txt As String, ByVal cellcnt As Integer) As String
        ' FormatNoWordWrap
        '
        ' Diese Funktion formatiert einen gegebenen Text so, dass Wörter auf keinen
        ' Fall (auch nicht bei Bindestrichen) über das Zeilenende hinaus getrennt
        ' werden. Das Wort, das über die Zeilengrenze hinausragen würde, wird stattdessen
        ' in die nächste Zeile geschoben.
        Dim sb As New System.Text.StringBuilder(),
        i, l As Integer,
        foo As String,
        bar As String()

        i = 0

        ' i is the column on the current line. A word that would pass the end is put on a new line
        ' by padding the rest with spaces. Example with 10 cells, "hello world foo": "hello" plus
        ' a space ends at 6, 4 spaces pad the line, "world " ends at 6 and "foo " ends at 10.
        bar = txt.Split(" ".ToCharArray())
        For Each foo In bar
            ' A word that exactly fills the line still fits here; the column then wraps to 0
            ' below, and no space follows it.
            If (i + foo.Length <= cellcnt) Then
                sb.Append(foo)
                i = i + foo.Length
            Else
                sb.Append(" "c, cellcnt - i)
                i = 0
                sb.Append(foo)
                i = foo.Length
            End If

            ' A word longer than a line is added whole, and its column wraps by the cell count.
            While (i >= cellcnt)
                i = i - cellcnt
            End While

            ' A space goes after each word except at the start of a line, so the result can end
            ' with a space.
            If (i > 0) Then
                sb.Append(" "c)
                i = i + 1
            End If
        Next

        FormatNoWordWrap = sb.ToString()
    End Function
    '*!* End Region FormatNoWordWrap

#Region "Braille Device, output side"
    ''' <summary>
    ''' Output device: gets window bytes from an interface, raises NewData with their text form and
    ''' draws them through clsMyBraille. It also remembers the last interface, so that it can redraw
    ''' without one being given.
    ''' </summary>
    Public Class clsBrlOutDev
        Friend MyBrl As clsMyBraille
        Friend Exists As Boolean = False
        Friend BrlDevNum As Integer
        ''' <summary>
        ''' Raised on each redraw with the window as reverse-mapped characters, the cursor position
        ''' and the marker range, so that a text view can mirror the line.
        ''' </summary>
        Event NewData(ByVal txt As String, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
        ''' <summary>
        ''' input_grade2 and input_computerbraille share value 3, so the Select in updateBrl treats
        ''' them the same.
        ''' </summary>
        Public Enum enCursorMode
            invisible = 0
            read = 1
            edit = 2
            input_grade2 = 3
            input_computerbraille = 3
        End Enum


        ''' <summary>
        ''' Offset from the text start where line jumps put the window; GetNewStartPos adds it in
        ''' SameColumn mode.
        ''' </summary>
        Friend StartColumnForLineJumps As Integer
        ''' <summary>
        ''' Last interface drawn; updateBrl with Nothing redraws it.
        ''' </summary>
        Private Intfc As clsBrlOutIfc = Nothing

        Friend ReadOnly Property CellCnt() As Integer
            Get
                Return MyBrl.CellCnt()
            End Get
        End Property


        ''' <summary>
        ''' Takes the margins from the settings; if they leave no free cell, they are scaled down in
        ''' proportion. Example with 40 cells, left 30, right 20: right = 39*20\50 = 15 and left =
        ''' 39-15 = 24, leaving one free cell.
        ''' </summary>
        Public Overloads Sub GetMargins(ByRef LeftMargin As Integer, ByRef RightMargin As Integer)
            LeftMargin = BrailleSettings.LeftMargin
            RightMargin = BrailleSettings.RightMargin
            If (LeftMargin + RightMargin + 1) > CellCnt() Then
                ' scale the margins down to fit the display
                RightMargin = (CellCnt() - 1) * RightMargin \ (LeftMargin + RightMargin)
                LeftMargin = CellCnt() - 1 - RightMargin
                ' Keeps at least a few cells clear of the right margin on small displays.
                If RightMargin > CellCnt() - 3 Then RightMargin = CellCnt() - 3
            End If
        End Sub

        ''' <summary>
        ''' Gives callers the library device object, or Nothing if no wrapper exists.
        ''' </summary>
        Friend Function GetProntolibBrl() As VarioLib.Braille
            If MyBrl Is Nothing Then
                Return Nothing
            Else
                Return MyBrl.brl
            End If
        End Function

        Friend Sub New()
            Me.MyBrl = New clsMyBraille(Me)
            Exists = True
            BrlDevNum = 0
        End Sub
        ''' <summary>
        ''' Errors while releasing the native device are swallowed, so shutdown goes on.
        ''' </summary>
        Friend Sub Dispose()
            ' Dont't finalize in classes with native resources;
            ' this can lead to program hangs (Interop errors)
            Try
                Me.MyBrl.Dispose()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Redraws the line: either stores ifc as the new current interface or, if it is Nothing,
        ''' reuses the stored one and writes it back through ByRef. The order is GetDots, NewData,
        ''' content, cursor, markers and then refresh, so that a single refresh shows all layers
        ''' together.
        ''' </summary>
        Friend Sub updateBrl(ByRef ifc As clsBrlOutIfc)
            If ifc Is Nothing Then
                ifc = Intfc
            Else
                Intfc = ifc
            End If
            If ifc Is Nothing Then Exit Sub
            Dim NewCursorPos As Integer
            Dim NewCursorMode As enCursorMode
            Dim NewContent() As Byte
            Dim NewMarkerStart As Integer, NewMarkerLength As Integer
            NewContent = ifc.GetDots(Me, NewCursorPos, NewCursorMode, NewMarkerStart, NewMarkerLength)
            ' Raised before the device is written, with the plain bytes, not the version with
            ' cursor and markers.
            SendToLCD(NewContent, NewCursorPos, NewMarkerStart, NewMarkerLength)
            MyBrl.SetContent(NewContent)
            ' The cursor mode chooses which group of cursor settings applies; invisible passes
            ' position -1, which refresh leaves out.
            Select Case NewCursorMode
                Case enCursorMode.invisible
                    MyBrl.SetCursor(-1, 0, False, False, 0)
                Case enCursorMode.read
                    MyBrl.SetCursor(NewCursorPos, Convert.ToByte(BrailleSettings.ReadCursor_Dots), BrailleSettings.ReadCursor_Inverted, BrailleSettings.ReadCursor_Blinking, BrailleSettings.ReadCursor_Interval)
                Case enCursorMode.edit
                    MyBrl.SetCursor(NewCursorPos, Convert.ToByte(BrailleSettings.EditCursor_Dots), BrailleSettings.EditCursor_Inverted, BrailleSettings.EditCursor_Blinking, BrailleSettings.EditCursor_Interval)
                    ' Cursor auf Pufferinhalt oder leeres Feld Computerbraille
                Case enCursorMode.input_grade2
                    MyBrl.SetCursor(NewCursorPos, Convert.ToByte(BrailleSettings.Grade2Cursor_Dots), BrailleSettings.Grade2Cursor_Inverted, BrailleSettings.Grade2Cursor_Blinking, BrailleSettings.Grade2Cursor_Interval)
            End Select
            ' Marker cells get the dot-8 bit ORed in.
            MyBrl.SetMarkers(NewMarkerStart, NewMarkerLength, 128)
            MyBrl.refresh()
        End Sub
        ''' <summary>
        ''' Builds the text through the reverse map, one character per cell.
        ''' </summary>
        Private Sub SendToLCD(ByVal dots() As Byte, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
            Dim ret As String = ""
            Dim i As Byte
            For Each i In dots
                ret &= Braille.Tables.dots_to_char(i)
            Next
            RaiseEvent NewData(ret, curpos, mstart, mlength)
        End Sub
        Friend Sub clearLine()
            MyBrl.ClearLine()
        End Sub


        ''' <summary>
        ''' Cell 0 holds the animation pattern, cell 1 stays blank and the message starts at cell 2;
        ''' the old cursor and markers are cleared.
        ''' </summary>
        Friend Sub SetBusyMessage(ByVal message As String, ByVal pattern As Byte)
            If SuppressMessages Then Exit Sub
            'One Cell for Cursor + two spaces
            Dim s As String = "  " & message
            Dim dots() As Byte
            dots = Braille.Tables.str2dots(s, CellCnt)
            dots(0) = pattern
            With MyBrl
                .SetContent(dots)
                .SetCursor(-1, 0, False, False, 0)
                .SetMarkers(-1, 0)
                .refresh()
            End With
        End Sub
        ''' <summary>
        ''' Passes one cell directly to the device, bypassing the composed content.
        ''' </summary>
        Friend Sub SetCellImmediately(ByVal index As Integer, ByVal dots As Byte)
            MyBrl.SetCellImmediately(index, dots)
        End Sub
        ''' <summary>
        ''' Wraps the VarioLib device: keeps the content, cursor and marker layers and merges them
        ''' in refresh. It drives cursor blinking with a timer and forwards device key events to the
        ''' key handler.
        ''' </summary>
        Friend Class clsMyBraille
            Public exists As Boolean = False
            Private ready As Boolean = True
            Friend WithEvents brl As VarioLib.Braille
            Private keyHnd As clsExtBrlKeys
            Private IsLCDDriver As Boolean = False

            ''' <summary>
            ''' Last content from SetContent; refresh and SetCellImmediately need it to be set
            ''' first.
            ''' </summary>
            Private Content() As Byte
            Private CursorPos As Integer
            Private CursorDots As Byte
            Private IsInverted As Boolean
            Private IsBlinking As Boolean
            Private CursorInterval As Integer
            ''' <summary>
            ''' Windows Forms timer, so ticks and the redraws they cause run on the UI thread.
            ''' </summary>
            Private WithEvents BlinkTimer As New System.Windows.Forms.Timer
            Private BlinkON As Boolean = True


            Private MarkerDots As Byte
            Private MarkerStart As Integer
            Private MarkerLength As Integer
            ''' <summary>
            ''' Fixed at 40 cells in LCD-driver mode; otherwise the count reported by the device.
            ''' </summary>
            Public ReadOnly Property CellCnt() As Integer
                Get
                    If IsLCDDriver Then Return 40
                    Return brl.CellCount
                End Get
            End Property
            ''' <summary>
            ''' Opens the device with "INTERNAL" for both arguments and connects the key handler to
            ''' the owning output device.
            ''' </summary>
            Public Sub New(ByVal BrlDev As clsBrlOutDev)
                brl = New VarioLib.Braille("INTERNAL", "INTERNAL")
                keyHnd = New clsExtBrlKeys(BrlDev)
            End Sub


            ''' <summary>
            ''' Looks up a Bluetooth device from its address text through ProntoLib2.
            ''' </summary>
            Private Function GetBTDevice(ByVal Addr As String) As ProntoLib2.BluetoothEx.BluetoothDevice
                Dim btaddr As New ProntoLib2.BluetoothEx.BT_ADDR(Addr)
                Dim device As ProntoLib2.BluetoothEx.BluetoothDevice
                device = ProntoLib2.BluetoothEx.Devices.FindDeviceFromAddress(btaddr)
                Return device
            End Function
            ''' <summary>
            ''' Stops the blink timer before releasing the device, so that a tick cannot redraw on a
            ''' released device.
            ''' </summary>
            Friend Sub Dispose()
                ' Dont't finalize in classes with native resources;
                ' this can lead to program hangs (Interop errors)
                Try
                    BlinkTimer.Enabled = False
                    If Not brl Is Nothing Then
                        brl.Dispose()
                        brl = Nothing
                    End If
                Catch ex As Exception
                End Try
            End Sub

            ''' <summary>
            ''' Fills the line with blank cells and clears the cursor and markers; the marker dot
            ''' pattern stays as it was.
            ''' </summary>
            Public Sub ClearLine()
                SetContent(Braille.Tables.str2dots(" ", CellCnt))
                SetCursor(-1, 0, False, False, 0)
                SetMarkers(-1, 0)
                refresh()
            End Sub
            ''' <summary>
            ''' Stores a copy, so later changes to the caller's array do not reach the display.
            ''' </summary>
            Public Sub SetContent(ByVal dots() As Byte)
                Content = dots.Clone
            End Sub

            ''' <summary>
            ''' Resets BlinkON, so that a moved cursor is visible at once instead of in the off
            ''' phase.
            ''' </summary>
            Public Sub SetCursor(ByVal CurPos As Integer, ByVal Dots As Byte, ByVal inverted As Boolean, ByVal blinking As Boolean, ByVal interval As Integer)
                CursorPos = CurPos
                CursorDots = Dots
                IsInverted = inverted
                IsBlinking = blinking
                CursorInterval = interval
                BlinkON = True
            End Sub
            ''' <summary>
            ''' A MarkDots of 0 keeps the earlier marker pattern, so callers can clear the range
            ''' without losing it.
            ''' </summary>
            Public Sub SetMarkers(ByVal Start As Integer, ByVal MarkedLength As Integer, Optional ByVal MarkDots As Byte = &H0)
                MarkerStart = Start
                MarkerLength = MarkedLength
                If MarkDots <> 0 Then
                    MarkerDots = MarkDots
                End If
            End Sub

            ''' <summary>
            ''' Builds the cells to send from the content, padded or cut to CellCnt and masked to
            ''' six dots if that is set. Then it adds the cursor and markers, writes to the device
            ''' and restarts or stops the blink timer.
            ''' </summary>
            Public Sub refresh()
                If Not ready Then Exit Sub

                Dim NewContent(CellCnt - 1) As Byte
                Dim x As Integer
                Dim dl As Integer = Content.GetUpperBound(0)
                For x = 0 To CellCnt - 1
                    If x <= dl Then
                        NewContent(x) = Content(x)
                        ' 63 removes dots 7 and 8 from the text; the cursor and markers added
                        ' later can still set them.
                        If BrailleSettings.SixDotsOnly Then NewContent(x) = NewContent(x) And 63
                    Else
                        NewContent(x) = 0
                    End If
                Next
                ' A steady cursor is always drawn; a blinking one only in its on phase.
                If Not IsBlinking Or BlinkON Then
                    If (CursorPos >= 0) AndAlso (CursorPos < CellCnt) Then
                        If IsInverted Then
                            ' An inverted cursor toggles the cell's dots, so dots already set are
                            ' cleared; otherwise they are ORed in.
                            NewContent(CursorPos) = NewContent(CursorPos) Xor CursorDots
                        Else
                            NewContent(CursorPos) = NewContent(CursorPos) Or CursorDots
                        End If
                    End If
                End If

                ' Markers are ORed in after the cursor and cut off at the end of the line.
                If MarkerLength > 0 And MarkerStart >= 0 And MarkerStart < CellCnt Then
                    For x = MarkerStart To MarkerStart + MarkerLength - 1
                        If x >= CellCnt Then Exit For
                        NewContent(x) = NewContent(x) Or MarkerDots
                    Next
                End If
                Try
                    ' Device errors are swallowed here, so a failed write leaves the old line in
                    ' place.
                    If Not brl Is Nothing AndAlso CellCnt > 1 Then
                        brl.SetDots(NewContent)
                    End If
                Catch ex As Exception
                End Try

                If IsBlinking Then
                    ' Toggling every half interval makes one full on/off cycle take
                    ' CursorInterval; for example, 1000 gives a tick every 500 ms.
                    BlinkTimer.Interval = CursorInterval \ 2
                    BlinkTimer.Enabled = True
                Else
                    BlinkTimer.Enabled = False
                End If
                brl.DotPressurePercent = BrailleSettings.DotPressurePercent
            End Sub
            ''' <summary>
            ''' Writes one cell at once without changing Content; the next refresh replaces it with
            ''' the composed layers.
            ''' </summary>
            Public Sub SetCellImmediately(ByVal Index As Integer, ByVal dots As Byte)
                If Index < 0 Then Exit Sub
                ' Limits the index to the size of the last content.
                If Index >= Content.Length Then Exit Sub
                ' Static one-element buffer, reused between calls.
                Static dotarr(0) As Byte
                dotarr(0) = dots
                brl.SetDots(dotarr, Index)
            End Sub

            ''' <summary>
            ''' Writes a whole line at once from text through the forward table, bypassing the
            ''' stored content, cursor and markers.
            ''' </summary>
            Public Sub SetLineImmediately(ByVal text As String)
                Dim dots(CellCnt - 1) As Byte
                Dim i As Integer
                For i = 0 To CellCnt - 1
                    If text.Length > i Then
                        dots(i) = Braille.Tables.char_to_dots(text.Chars(i))
                    Else
                        dots(i) = 0
                    End If
                Next
                brl.SetDots(dots)
            End Sub
            ''' <summary>
            ''' Each tick flips the phase and redraws; refresh then sets the timer again.
            ''' </summary>
            Private Sub BlinkTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlinkTimer.Tick
                BlinkON = Not BlinkON
                refresh()
            End Sub
            ''' <summary>
            ''' Each device event is forwarded to the key handler and is ignored if none is set.
            ''' </summary>
            Private Sub brl_OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnDisplayKeys
                If keyHnd Is Nothing Then Exit Sub
                keyHnd.OnDisplayKeys(Keys, TimeStamp)
            End Sub
            Private Sub brl_OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long) Handles brl.OnSensor
                If keyHnd Is Nothing Then Exit Sub
                keyHnd.OnSensor(Sensor, TimeStamp)
            End Sub
            Private Sub brl_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnBrailleKeys
                If keyHnd Is Nothing Then Exit Sub
                keyHnd.brl_OnBrailleKeys(Keys, TimeStamp)
            End Sub
            Private Sub brl_OnJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long) Handles brl.OnJoystick
                If keyHnd Is Nothing Then Exit Sub
                keyHnd.brl_OnJoystick(Direction, TimeStamp)
            End Sub
            Private Sub brl_OnKey(ByVal Keys As Integer, ByVal TimeStamp As Long) Handles brl.OnKey
                If keyHnd Is Nothing Then Exit Sub
                keyHnd.brl_OnKey(Keys, TimeStamp)
            End Sub

        End Class


    End Class

#End Region

End Class
