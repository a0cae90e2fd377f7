' Three capitalization choices; None is 0 and so the default value.
Option Explicit
Option Strict

Namespace BrailleCoding
Public Enum enCapitalizationOption
    None
    Initial
    All
End Enum
End Namespace
