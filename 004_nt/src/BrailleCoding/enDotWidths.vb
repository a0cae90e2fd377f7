' Chooses six-dot or eight-dot cells; Dots6 is 0, the default.
Option Explicit
Option Strict

Namespace BrailleCoding
Public Enum enDotWidths
    Dots6
    Dots8
End Enum
End Namespace
