' Lists editor file formats starting with RTF at 0, plus the marker kinds line, page, language and
' coding.
Option Explicit
Option Strict


Enum enEditorFileType
    RTF
    AnsiText
    UnicodeText
    BRF
    Doc
    Docx
    UnicodeText_BigEndian
    UTF8
    BRU
    ppt
    pptx
    pps
    ppsx
End Enum

Enum enMarkerType
    line
    page
    language
    coding
End Enum
