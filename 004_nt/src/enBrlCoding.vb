''' <summary>
''' Three coding choices, cb, sb and dot; cb is 0, the default.
''' </summary>
Enum enBrlCoding
    cb
    sb
    dot

End Enum
