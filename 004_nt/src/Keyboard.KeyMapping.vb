' Lists and applies key-mapping files (*.km) from the localized KeyMapping folder. Each file's
' first line is its display name, and each later line is a rule parsed by KmRule.
' FillKeymappingList fills a ListBox with the named files. init loads one file and calls
' SetKeyMap, which folds the display rules into a 64-entry key-code table, picks the thumb-key
' arrangement and hands both to VarioLib.KeyMapping. A file whose first line is empty or missing
' is left out of the list and is not applied by init.
Imports System.IO

Partial Class Keyboard
    Friend Class KeyMapping
        Implements IComparable

        ''' <summary>
        ''' Full path as found on disk; CompareTo orders by it, and FillKeymappingList matches the
        ''' stored selection against it.
        ''' </summary>
        Public filename As String
        ''' <summary>
        ''' Trimmed first line of the file, shown through ToString; empty when the file is absent,
        ''' empty or starts with a blank line.
        ''' </summary>
        Private name As String

        Public Shared Sub FillKeymappingList(ByVal myListBox As ListBox, ByVal selected As String)

            myListBox.Items.Clear()

            Dim DirInfo As New DirectoryInfo(Strings.Pathes.Localize(-1) & "\KeyMapping")
            ' A missing folder leaves the list empty with nothing selected.
            If Not DirInfo.Exists Then Exit Sub

            Dim FileInfo As FileInfo

            Dim a As List(Of String) = New List(Of String)
            For Each FileInfo In DirInfo.GetFiles("*.km")
                a.Add(FileInfo.FullName)
            Next
            ' Sorting the full paths makes the display order independent of GetFiles; all entries
            ' share one folder, so this is in effect an order by file name.
            a.Sort()
            For Each filename As String In a
                Dim km As New Keyboard.KeyMapping(filename)
                If km.name <> "" Then
                    myListBox.Items.Add(km)
                    ' The comparison is case-insensitive on the full path, so the stored selection
                    ' must hold the whole path and not just the name.
                    If filename.ToLower = selected.ToLower Then myListBox.SelectedItem = km
                End If
            Next
            ' When the stored selection is not among the listed files, the first entry is selected
            ' instead; any exception from that assignment is ignored.
            If myListBox.Items.Count >= 1 AndAlso myListBox.SelectedIndex < 0 Then
                Try
                    myListBox.SelectedIndex = 0
                Catch ex As Exception
                End Try
            End If
        End Sub

        Public Shared Sub init(ByVal KeyMappingFile As String)
            Dim km As New Keyboard.KeyMapping(KeyMappingFile)
            ' Unnamed files are never applied, so the current device mapping stays as it was.
            If km.name <> "" Then km.SetKeyMap()
        End Sub


        Public Sub New(ByVal filename As String)
            Me.filename = filename
            getName()
        End Sub

        Private Sub getName()
            name = ""
            If File.Exists(filename) Then
                Dim sr As New StreamReader(filename)
                ' Only the name line is read here; the rules below it are parsed later by
                ' SetKeyMap.
                If Not sr.EndOfStream Then name = sr.ReadLine.Trim
                sr.Close()
            End If
        End Sub

        Public Sub SetKeyMap()
            ' Six bits cover dots 1 to 6, so the table has 64 entries, one for every dot
            ' combination.
            Dim exponent As Integer = 6
            Dim KeyCodes((1 << exponent) - 1) As Integer

            '-----------------------------------
            'Parameter einlesen
            '-----------------------------------
            Dim thumbs As VarioLib.KeyMapping.ThumbKeyMap = VarioLib.KeyMapping.ThumbKeyMap.LeftRight

            Dim rules As New List(Of KmRule)
            If File.Exists(filename) Then

                Using sr As New StreamReader(filename)

                    ' Skips the name line so it is not parsed as a rule.
                    If Not sr.EndOfStream Then sr.ReadLine()

                    While Not sr.EndOfStream
                        Dim tmp As New KmRule(sr.ReadLine)
                        ' KmRule leaves op blank for blank lines, unknown categories and rejected
                        ' rules, so only valid rules are kept.
                        If tmp.op <> " " Then rules.Add(tmp)
                    End While

                End Using

            End If

            '-----------------------------------
            'Brlltasten aus Rules extrahieren
            '-----------------------------------
            KeyCodes(0) = 0

            ' For each dot combination i, the display rules are applied in file order. A ':' rule
            ' whose left side equals i exactly wins outright and discards any '*' results
            ' collected so far. A '*' rule fires when all of its left bits are contained in i, and
            ' several such rules combine. Example: "d1*4" has left 1 and right 8; for i = 3 it
            ' matches, so old_keys = 1, new_keys = 8 and KeyCodes(3) = (3 And Not 1) Or 8 = 10.
            ' With no matching rule, KeyCodes(i) = i.
            For i As Integer = 1 To (1 << exponent) - 1

                Dim old_keys As Integer = 0
                Dim new_keys As Integer = 0
                For Each rule As KmRule In rules
                    If rule.KeyCategory = KmRule.enKeyCategory.Display Then
                        If rule.op = ":" AndAlso i = rule.left Then
                            old_keys = rule.left
                            new_keys = rule.right
                            Exit For
                        ElseIf rule.op = "*" AndAlso (i And rule.left) = rule.left Then
                            old_keys = old_keys Or rule.left
                            new_keys = new_keys Or rule.right
                        End If
                    End If
                Next

                ' Bits named on matching left sides are cleared and the right-side bits are set;
                ' bits that no rule mentions pass through unchanged.
                KeyCodes(i) = (i And Not old_keys) Or new_keys

            Next


            '-----------------------------------
            'Daumentasten aus Rules extrahieren
            '-----------------------------------
            For Each rule As KmRule In rules
                ' Each later thumb rule overwrites the earlier ones, so the last valid one in the
                ' file wins; with none, LeftRight stays.
                If rule.KeyCategory = KmRule.enKeyCategory.Thumbs Then
                    thumbs = rule.thumbs
                End If
            Next

            '-----------------------------------
            'aktive Keymapping setzen
            '-----------------------------------

            VarioLib.KeyMapping.SetKeyMap(VarioLib.KeyMapping.KeyCategory.Braille, KeyCodes, 0)
            VarioLib.KeyMapping.ThumbKeyMapping = thumbs

        End Sub

        ''' <summary>
        ''' List boxes display the mapping under this name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return name
        End Function

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            ' Orders by full path using the default culture-sensitive string comparison; an
            ' argument of another type fails the cast.
            Return filename.CompareTo((CType(obj, Keyboard.KeyMapping)).filename)
        End Function

        ''' <summary>
        ''' One parsed line of a .km file. The text is trimmed and lowercased first. Its first
        ''' letter selects the category: 'd' for display, 't' for thumbs. Any other letter leaves op
        ''' blank, so the line is discarded.
        ''' </summary>
        Private Class KmRule
            Public Enum enKeyCategory
                Braille = 1
                Thumbs = 2
                Display = 3
            End Enum

            Public KeyCategory As KmRule.enKeyCategory
            Public op As Char = " "
            Public left As Integer = 0
            Public right As Integer = 0
            Public thumbs As VarioLib.KeyMapping.ThumbKeyMap = VarioLib.KeyMapping.ThumbKeyMap.LeftRight

            Public Sub New(ByVal str As String)

                str = str.Trim.ToLower
                If str.Length = 0 Then Exit Sub

                If str.Chars(0) = "d"c Then
                    KeyCategory = enKeyCategory.Display
                ElseIf str.Chars(0) = "t"c Then
                    KeyCategory = enKeyCategory.Thumbs
                Else
                    Exit Sub
                End If

                ' For thumb rules the second character is skipped, and the rest must be lr, rl, ll
                ' or rr, as in "t:rl"; anything else blanks op.
                If KeyCategory = enKeyCategory.Thumbs Then
                    op = ":"
                    Select Case If(str.Length > 2, str.Substring(2), "")
                        Case "lr" : thumbs = VarioLib.KeyMapping.ThumbKeyMap.LeftRight
                        Case "rl" : thumbs = VarioLib.KeyMapping.ThumbKeyMap.RightLeft
                        Case "ll" : thumbs = VarioLib.KeyMapping.ThumbKeyMap.LeftLeft
                        Case "rr" : thumbs = VarioLib.KeyMapping.ThumbKeyMap.RightRight
                        Case Else : op = " "
                    End Select
                Else
                    Dim indexOfOp As Integer = str.IndexOfAny(":*".ToCharArray)
                    ' At least one character must stand between the category letter and the
                    ' operator, so "d:2" is rejected.
                    If indexOfOp < 2 Then Exit Sub

                    op = str.Chars(indexOfOp)

                    ' Digit 0 is 1 << 9 and digit n is 1 << (n - 1). Digits 7, 8, 9 and 0 set bits
                    ' above 63, so a rule using them is dropped below.
                    Dim KeyValue As Integer() = {1 << 9, 1 << 0, 1 << 1, 1 << 2, 1 << 3, 1 << 4, 1 << 5, 1 << 6, 1 << 7, 1 << 8}

                    ' Digits before the operator form the left mask and digits after it the right
                    ' mask. Non-digits are ignored. A repeated digit is added twice, so "d11:3"
                    ' gives left 2.
                    For i As Integer = 1 To indexOfOp - 1
                        Dim tmp As Integer = Asc(str.Chars(i)) - 48
                        If tmp >= 0 And tmp <= 9 Then
                            left += KeyValue(tmp)
                        End If
                    Next

                    For i As Integer = indexOfOp + 1 To str.Length - 1
                        Dim tmp As Integer = Asc(str.Chars(i)) - 48
                        If tmp >= 0 And tmp <= 9 Then
                            right += KeyValue(tmp)
                        End If
                    Next

                    If KeyCategory = enKeyCategory.Display Then
                        Const mask As Integer = (1 << 6) - 1
                        ' A display rule needs a non-empty left side within dots 1 to 6 and a
                        ' right side in the same range. A right side of 0 is allowed and yields a
                        ' rule that only removes dots.
                        If (left <= 0 Or left > mask) Or (right < 0 Or right > mask) Then
                            op = " "
                        End If
                    End If
                End If


            End Sub

        End Class

    End Class
End Class
