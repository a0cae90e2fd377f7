''' <summary>
''' Reads an XML file into a dictionary: each element that holds only text is stored under
''' "parent>element", so a name element inside description gives "description>name".
''' A repeated key keeps its first value.
''' </summary>
Public Class myXml

    Public Shared Function ReadFile(ByVal file As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Dim doc As New Xml.XmlDocument
        doc.Load(file)
        For Each el As Xml.XmlElement In doc.GetElementsByTagName("*")
            If el.ParentNode.NodeType = Xml.XmlNodeType.Element AndAlso el.ChildNodes.Count = 1 _
                AndAlso el.FirstChild.NodeType = Xml.XmlNodeType.Text Then
                Dim key As String = el.ParentNode.Name & ">" & el.Name
                If Not result.ContainsKey(key) Then result.Add(key, el.InnerText)
            End If
        Next
        Return result
    End Function

End Class
