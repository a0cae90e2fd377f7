' Marks whether a braille setting is for reading, writing or anything.
Option Explicit
Option Strict

Namespace BrailleCoding
Public Enum enBraillePurposes
    forReading
    forWriting
    forAnything
End Enum
End Namespace
