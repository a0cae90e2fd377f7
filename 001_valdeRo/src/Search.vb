''' <summary>
''' Finds files and folders by name on the storage media: OK searches for the text, and OK again on
''' a result (text unchanged) picks it.
''' </summary>
Public Class Search

    ''' <summary>
    ''' On Cancel, item is Nothing. On OK it can be the "nothing found" line, because that line is
    ''' selected, so callers must check IsString.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal item As clsMyItem)

    ''' <summary>A result line: a found file or folder, or a text such as "nothing found" (IsString).</summary>
    Public Class clsMyItem
        ''' <summary>
        ''' True only for the text constructor. In that case GetPath and GetName return Nothing.
        ''' </summary>
        Public IsString As Boolean
        Private Text, Path, Name As String

        Friend Sub New(ByVal text As String)
            IsString = True : Me.Text = text
        End Sub

        Friend Sub New(ByVal path As String, ByVal name As String)
            Me.Path = path : Me.Name = name
        End Sub

        Public Function GetPath() As String
            Return Path
        End Function

        Public Function GetName() As String
            Return Name
        End Function

        Public Overrides Function ToString() As String
            ' A found entry reads as name and parent path, e.g. "a.txt (\Disk\docs)".
            Return If(IsString, Text, Name & " (" & Path & ")")
        End Function
    End Class

    Private Class Search_Strings
        Public NothingFound As String = "nothing found"
    End Class
    Private str As New Search_Strings

    Private WithEvents FormReader As nt.FormReader
    ''' <summary>
    ''' LastSearch is Nothing after Show, so the first OK always searches.
    ''' </summary>
    Private Filter As nt.FormReader.clsFileListBox.FilterSettings, LastSearch As String = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        FormReader = New nt.FormReader(Me, True)
        FormReader.LocalizeControls("FileManager.xml", Nothing)
        FormReader.LocalizeStrings(str, "FileManager.xml", "")
        FormReader.SetDefaultButton(BT_OK)
        FormReader.SetCancelButton(BT_Cancel)
    End Sub

    ''' <summary>Only what Filter shows is found.</summary>
    Public Overloads Sub Show(ByVal Filter As nt.FormReader.clsFileListBox.FilterSettings)
        Me.Filter = Filter
        LastSearch = Nothing
        LB_Result.Items.Clear()
        FormReader.SetInitialFocus(TB_Search)
        MyBase.Show()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' A second OK picks the result only if the text is exactly unchanged, spaces included, and
        ' a line is selected.
        If TB_Search.Text = LastSearch AndAlso LB_Result.SelectedItem IsNot Nothing Then
            Hide()
            RaiseEvent done(DialogResult.OK, CType(LB_Result.SelectedItem, clsMyItem))
            Exit Sub
        End If
        LastSearch = TB_Search.Text
        LB_Result.Items.Clear()
        ' A blank or space-only text searches nothing and ends with "nothing found".
        If LastSearch.Trim <> "" Then
            ' Searches these media roots in this order and skips any that don't exist; the results
            ' keep this order.
            For Each media As String In New String() {nt.Strings.Pathes.Flashdisk, nt.Strings.Pathes.StorageCard, nt.Strings.Pathes.Harddisk, nt.Strings.Pathes.DiskOnChip, nt.Strings.Pathes.Stick}
                ' The text is lowered once here and each name is lowered in SearchDir, so matching
                ' ignores case.
                If IO.Directory.Exists(media) Then SearchDir(New IO.DirectoryInfo(media), LastSearch.Trim.ToLower)
            Next
        End If
        If LB_Result.Items.Count = 0 Then LB_Result.Items.Add(New clsMyItem(str.NothingFound))
        ' Index 0 always exists here, because an empty list got the "nothing found" line.
        LB_Result.SelectedIndex = 0
        LB_Result.Focus()
    End Sub

    ''' <summary>A text with * or ? is a pattern; any other text is looked for inside the names.</summary>
    Private Sub SearchDir(ByVal dir As IO.DirectoryInfo, ByVal text As String)
        ' "*.txt" is matched with Like against the whole name; "rep" is a substring test and
        ' matches "report.doc".
        Dim isPattern As Boolean = text.IndexOfAny("*?".ToCharArray) >= 0
        ' If a folder denies access, the rest of that folder is skipped quietly and the results
        ' found so far stay.
        Try
            For Each fsi As IO.FileSystemInfo In dir.GetFileSystemInfos
                Dim d As IO.DirectoryInfo = TryCast(fsi, IO.DirectoryInfo)
                If If(d Is Nothing, Filter.ShowThis(CType(fsi, IO.FileInfo)), Filter.ShowThis(d)) Then
                    Dim n As String = fsi.Name.ToLower
                    ' The path stored is the parent folder, dir.FullName, not the entry's own full
                    ' path.
                    If If(isPattern, n Like text, n.Contains(text)) Then LB_Result.Items.Add(New clsMyItem(dir.FullName, fsi.Name))
                End If
                ' The search recurses only into folders the filter shows, so a filtered-out folder
                ' is neither listed nor searched.
                If d IsNot Nothing AndAlso Filter.ShowThis(d) Then SearchDir(d, text)
            Next
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(DialogResult.Cancel, Nothing)
    End Sub

End Class
