' Gives back, forwards or dontCare; back is 0, the default value.
Option Explicit
Option Strict

Namespace BrailleCoding
Public Enum enTranslationDirection
    back
    forwards
    dontCare
End Enum
End Namespace
