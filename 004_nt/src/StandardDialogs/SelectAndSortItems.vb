Namespace StandardDialogs
    ''' <summary>
    ''' Items of a presentation template. Data strings hold the items in order; every item after
    ''' the first starts with "|" and a flag: "s" shown, "u" hidden. A first item without flag is
    ''' shown. The template is the text of the shown items in order.
    ''' </summary>
    Public Class SelectAndSortItems
        Public Class PresentationItem
            Public Text As String
            Public Selected As Boolean
            Public Sub New(ByVal text As String, ByVal selected As Boolean)
                Me.Text = text
                Me.Selected = selected
            End Sub
            Public Overrides Function ToString() As String
                Dim status As String = Strings.CheckboxControl.Brl_unchecked
                If Selected Then status = Strings.CheckboxControl.Brl_checked
                Return status & " " & ControlsSettings.PlaceholderNames.ToLocalizedNames(Text)
            End Function
        End Class

        ''' <summary>
        ''' Allowed placeholders (comma list) that no item holds are added as hidden items, so they
        ''' can be switched on.
        ''' </summary>
        Public Shared Function ConvertData(ByVal data As String, ByVal allowed As String) As List(Of PresentationItem)
            Dim items As New List(Of PresentationItem)
            If data Is Nothing Then data = ""
            Dim parts() As String = data.Split("|"c)
            For i As Integer = 0 To parts.Length - 1
                If i = 0 Then
                    If parts(0) <> "" Then items.Add(New PresentationItem(parts(0), True))
                ElseIf parts(i) <> "" Then
                    items.Add(New PresentationItem(parts(i).Substring(1), parts(i).Chars(0) <> "u"c))
                End If
            Next
            For Each p As String In allowed.Split(","c)
                If p = "" OrElse data.IndexOf(p) >= 0 Then Continue For
                items.Add(New PresentationItem(p & " ", False))
            Next
            Return items
        End Function

        Public Shared Function ConvertItemsToData(ByVal items As IEnumerable) As String
            Dim data As String = ""
            For Each it As PresentationItem In items
                If it.Selected Then data &= "|s" & it.Text Else data &= "|u" & it.Text
            Next
            If data.StartsWith("|s") Then data = data.Substring(2)
            Return data
        End Function

        Public Shared Function ConvertDataToTemplate(ByVal data As String) As String
            Dim template As String = ""
            For Each it As PresentationItem In ConvertData(data, "")
                If it.Selected Then template &= it.Text
            Next
            Return template
        End Function
    End Class
End Namespace
