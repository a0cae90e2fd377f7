' Names four translation contexts; NormalContext is 0, the enum default.
Option Explicit
Option Strict

Imports nt.BrailleCoding

Namespace BrailleCoding

Public Enum enBrailleContext
    NormalContext
    TechnicalContext
    UncontractedContext
    ComputerBrailleContext
End Enum

End Namespace
