''' <summary>
''' A file type of the editor with its extension and encoding properties.
''' </summary>
Friend Class clsEditorFileType
    Public type As enEditorFileType

    ''' <summary>
    ''' Indexed by the numeric enum value, so the order follows the declaration of enEditorFileType,
    ''' not the order used elsewhere in this class. Example: value 3 gives "brf". Each new enum
    ''' value needs an entry here.
    ''' </summary>
    Private Shared ReadOnly exts() As String = {"rtf", "txt", "txt", "brf", "doc", "docx", "txt", "txt", "bru", "ppt", "pptx", "pps", "ppsx"}

    Public Sub New()
        type = enEditorFileType.RTF
    End Sub
    Public Sub New(ByVal t As enEditorFileType)
        type = t
    End Sub
    ''' <summary>
    ''' Copies only the value; the two objects then change independently.
    ''' </summary>
    Public Sub New(ByVal t As clsEditorFileType)
        type = t.type
    End Sub

    ''' <summary>
    ''' The extension with its dot, e.g. ".rtf".
    ''' </summary>
    Public ReadOnly Property ext() As String
        Get
            ' A type value outside the array raises an IndexOutOfRangeException.
            Return "." & exts(type)
        End Get
    End Property

    Public ReadOnly Property IsBraille() As Boolean
        Get
            Return type = enEditorFileType.BRF OrElse type = enEditorFileType.BRU
        End Get
    End Property

    ''' <summary>
    ''' Office documents are only read through a converter and cannot be written back.
    ''' </summary>
    Public ReadOnly Property isReadOnly() As Boolean
        Get
            Select Case type
                Case enEditorFileType.Doc, enEditorFileType.Docx, enEditorFileType.ppt, enEditorFileType.pptx, enEditorFileType.pps, enEditorFileType.ppsx
                    Return True
            End Select
            Return False
        End Get
    End Property

    Public ReadOnly Property IsUTF8() As Boolean
        Get
            Return type = enEditorFileType.UTF8
        End Get
    End Property

    Public ReadOnly Property IsUnicodeBigEndian() As Boolean
        Get
            Return type = enEditorFileType.UnicodeText_BigEndian
        End Get
    End Property

    Public ReadOnly Property IsANSI() As Boolean
        Get
            Return type = enEditorFileType.AnsiText
        End Get
    End Property

    Public Function IsRTF() As Boolean
        Return type = enEditorFileType.RTF
    End Function

    Public Function IsUnicode() As Boolean
        ' BRF is not counted as Unicode here, although Encoding reads and writes it as Unicode.
        Return type = enEditorFileType.UnicodeText OrElse type = enEditorFileType.UnicodeText_BigEndian OrElse type = enEditorFileType.UTF8 OrElse type = enEditorFileType.BRU
    End Function

    ''' <summary>
    ''' The text encoding used to read and write this type (BRF text is kept as Unicode braille).
    ''' </summary>
    Public Function Encoding() As System.Text.Encoding
        Select Case type
            Case enEditorFileType.UnicodeText, enEditorFileType.BRF, enEditorFileType.BRU
                Return System.Text.Encoding.Unicode
            Case enEditorFileType.UnicodeText_BigEndian
                Return System.Text.Encoding.BigEndianUnicode
            Case enEditorFileType.UTF8
                ' The False argument means UTF-8 is written without a byte order mark.
                Return New System.Text.UTF8Encoding(False)
        End Select
        ' RTF, ANSI text and the Office types fall through to code page 1252.
        Return System.Text.Encoding.GetEncoding(1252)
    End Function

    ''' <summary>
    ''' Text files are opened as ANSI text; the byte order mark, if any, decides the Unicode type on reading.
    ''' </summary>
    Public Shared Function typeFromFilename(ByVal fname As String) As enEditorFileType
        Dim e As String = IO.Path.GetExtension(fname).TrimStart("."c).ToLower
        ' BRF extensions are checked first, with commas around both sides so only whole items
        ' match. Example: the list "brf,brl" becomes ",brf,brl,", which contains ",brl," but not
        ' ",br,". An extension in that list takes precedence over the cases below.
        If ("," & Editor.str.BRF_Extensions.ToLower & ",").Contains("," & e & ",") Then Return enEditorFileType.BRF
        Select Case e
            Case "txt" : Return enEditorFileType.AnsiText
            Case "bru" : Return enEditorFileType.BRU
            Case "doc" : Return enEditorFileType.Doc
            Case "docx" : Return enEditorFileType.Docx
            Case "ppt" : Return enEditorFileType.ppt
            Case "pptx" : Return enEditorFileType.pptx
            Case "pps" : Return enEditorFileType.pps
            Case "ppsx" : Return enEditorFileType.ppsx
        End Select
        ' Unknown or missing extensions, "rtf" among them, yield RTF.
        Return enEditorFileType.RTF
    End Function

    ''' <summary>
    ''' The extensions the editor opens, comma separated without dots.
    ''' </summary>
    Public Shared ReadOnly Property AllowedExtensions() As String
        Get
            Return "rtf,txt,bru,doc,docx,ppt,pptx,pps,ppsx," & Editor.str.BRF_Extensions
        End Get
    End Property

    Public Overrides Function ToString() As String
        Select Case type
            Case enEditorFileType.RTF : Return Editor.str.FileTypeRTF
            Case enEditorFileType.AnsiText : Return Editor.str.FileTypeATXT
            Case enEditorFileType.UnicodeText : Return Editor.str.FileTypeUTXT
            Case enEditorFileType.UnicodeText_BigEndian : Return Editor.str.FileTypeUTF16BE
            Case enEditorFileType.UTF8 : Return Editor.str.FileTypeUTF8
            Case enEditorFileType.BRF : Return Editor.str.FileTypeBRF
            Case enEditorFileType.BRU : Return Editor.str.FileTypeBRU
            Case enEditorFileType.Doc : Return Editor.str.FileTypeDoc
            Case enEditorFileType.Docx : Return Editor.str.FileTypeDocx
            Case enEditorFileType.ppt : Return Editor.str.FileTypePPT
            Case enEditorFileType.pptx : Return Editor.str.FileTypePPTX
            Case enEditorFileType.pps : Return Editor.str.FileTypePPS
        End Select
        ' ppsx and every value not listed above fall through to here.
        Return Editor.str.FileTypePPSX
    End Function

    ''' <summary>
    ''' The conversions let enum values and objects stand for each other. Converting to the class
    ''' creates a new object each time.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal t As enEditorFileType) As clsEditorFileType
        Return New clsEditorFileType(t)
    End Operator
    Public Shared Widening Operator CType(ByVal t As clsEditorFileType) As enEditorFileType
        Return t.type
    End Operator
    ''' <summary>
    ''' These operators read a.type and b.type, so neither operand may be Nothing.
    ''' </summary>
    Public Shared Operator =(ByVal a As clsEditorFileType, ByVal b As enEditorFileType) As Boolean
        Return a.type = b
    End Operator
    Public Shared Operator <>(ByVal a As clsEditorFileType, ByVal b As enEditorFileType) As Boolean
        Return a.type <> b
    End Operator
    Public Shared Operator =(ByVal a As clsEditorFileType, ByVal b As clsEditorFileType) As Boolean
        Return a.type = b.type
    End Operator
    Public Shared Operator <>(ByVal a As clsEditorFileType, ByVal b As clsEditorFileType) As Boolean
        Return a.type <> b.type
    End Operator
End Class
