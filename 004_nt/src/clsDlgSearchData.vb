''' <summary>
''' Data of the search and replace dialogs; one object is kept by the editor so options carry over.
''' </summary>
Friend Class clsDlgSearchData
    Public Replace As Boolean = False
    Public RichEd As RichEdit
    Public BrlTrans As BrailleCoding.BrailleCodeObject
    Public result As DialogResult = DialogResult.Cancel
    Public back As Boolean = False
    Public capitals As Boolean = False
    Public word As Boolean = False
    Public SearchFor As String = ""
    Public ReplaceWith As String = ""
End Class
