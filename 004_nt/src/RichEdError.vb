''' <summary>
''' ok is 0, so a default-initialized value reads as no error.
''' </summary>
Enum RichEdError
    ok                       'kein Fehler augetreten
    isReadOnly
    unknown

End Enum
