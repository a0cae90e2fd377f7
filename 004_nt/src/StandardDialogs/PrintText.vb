Namespace StandardDialogs
    ''' <summary>
    ''' Prints the marked text, the current page or all pages of a text on the default printer. The
    ''' text is fetched page by page in blocks through the caller's getText function.
    ''' </summary>
    Public Class PrintText
        ''' <summary>
        ''' Page -1 asks for the marked text. Block counts from 0 in steps of blocksize, and an
        ''' empty string ends the page. UseClipboard and position are ByRef so the callee can carry
        ''' state from one block of a page to the next.
        ''' </summary>
        Public Delegate Function fnGetText(ByVal page As Integer, ByVal block As Integer, ByVal blocksize As Integer, ByRef UseClipboard As Boolean, ByRef position As Integer) As String

        ''' <summary>
        ''' One shared form is reused by every Show call, and each call overwrites getText, pages
        ''' and curPage.
        ''' </summary>
        Private Shared MyInstance As PrintText = Nothing
        Private WithEvents FormReader As FormReader
        Private getText As fnGetText
        Private pages, curPage As Integer
        Private lines As List(Of String)

        Public Sub New()
            InitializeComponent()
            FormReader = New FormReader(Me, False)
            FormReader.LocalizeControls("Editor.xml", Nothing)
            FormReader.SetDefaultButton(BT_OK)
            FormReader.SetCancelButton(BT_Cancel)
        End Sub

        Public Overloads Shared Sub Show(ByVal hasMarker As Boolean, ByVal pages As Integer, ByVal curPage As Integer, ByVal getText As fnGetText)
            If MyInstance Is Nothing Then MyInstance = New PrintText
            With MyInstance
                .getText = getText : .pages = pages : .curPage = curPage
                .RB_Marked.Enabled = hasMarker
                ' Without marked text, that choice is disabled and the current page is
                ' preselected.
                .RB_Marked.Checked = hasMarker
                .RB_Page.Checked = Not hasMarker
                .ShowForm()
            End With
        End Sub

        Private Sub ShowForm()
            MyBase.Show()
            If RB_Marked.Checked Then RB_Marked.Focus() Else RB_Page.Focus()
        End Sub

        ''' <summary>
        ''' Page -1 stands for the marked text.
        ''' </summary>
        Private Function PageText(ByVal page As Integer) As String
            ' clip and pos start afresh for each page and then pass through every getText call of
            ' that page.
            Dim sb As New System.Text.StringBuilder, block As Integer = 0, clip As Boolean = False, pos As Integer
            Do
                Dim s As String = getText(page, block, 1024, clip, pos)
                If s = "" Then Exit Do
                sb.Append(s)
                block += 1
            Loop
            Return sb.ToString
        End Function

        Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
            Dim txt As String = ""
            If RB_Marked.Checked Then
                txt = PageText(-1)
            ElseIf RB_Page.Checked Then
                txt = PageText(curPage)
            Else
                ' The pages are joined with no separator. With pages 0 the loop never runs and an
                ' empty text is printed.
                For p As Integer = 1 To pages
                    txt &= PageText(p)
                Next
            End If
            ' CRLF becomes CR before the split, so both CRLF and a lone CR end a line, while a
            ' lone LF stays inside a line. For example, "a" CRLF "b" CR "c" gives a, b and c.
            lines = New List(Of String)(txt.Replace(vbCrLf, vbCr).Split(ChrW(13)))
            Hide()
            Using doc As New System.Drawing.Printing.PrintDocument
                ' PrintPage consumes the shared lines list, removing what it draws, and is called
                ' once per sheet.
                AddHandler doc.PrintPage, AddressOf PrintPage
                Try
                    doc.Print()
                Catch ex As Exception
                    ' Print errors are shown to the user rather than thrown.
                    MsgBox.ShowMessage(ex.Message, MsgBox.enMessageType.error)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' A form feed in the text starts a new sheet.
        ''' </summary>
        Private Sub PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            ' Lines go down from the top margin, one font height apart, as long as a whole line
            ' still fits above the bottom margin.
            Dim y As Single = e.MarginBounds.Top
            Dim h As Single = Font.GetHeight(e.Graphics)
            While lines.Count > 0 AndAlso y + h <= e.MarginBounds.Bottom
                Dim l As String = lines(0)
                Dim ff As Integer = l.IndexOf(ChrW(12))
                ' With "ab" form feed "cd", this sheet ends after "ab" and the next one starts
                ' with "cd".
                If ff >= 0 Then
                    e.Graphics.DrawString(l.Substring(0, ff), Font, System.Drawing.Brushes.Black, e.MarginBounds.Left, y)
                    lines(0) = l.Substring(ff + 1)
                    Exit While
                End If
                e.Graphics.DrawString(l, Font, System.Drawing.Brushes.Black, e.MarginBounds.Left, y)
                lines.RemoveAt(0)
                y += h
            End While
            ' While lines remain, PrintDocument calls PrintPage again for another sheet.
            e.HasMorePages = lines.Count > 0
        End Sub

        Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
            Hide()
        End Sub
    End Class
End Namespace
