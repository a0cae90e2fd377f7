''' <summary>
''' Three states, press, intermed and up, numbered 0 to 2.
''' </summary>
Enum stat_enum
    press
    intermed
    up
End Enum
