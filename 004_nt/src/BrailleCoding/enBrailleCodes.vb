' Lists braille code tables; members take implicit values from 0 upward.
Option Explicit
Option Strict

Namespace BrailleCoding

Public Enum enBrailleCodes
    unicode
    grade1
    grade2
    math
    music
    grade1Dots8
    grade2Dots8
End Enum


End Namespace
