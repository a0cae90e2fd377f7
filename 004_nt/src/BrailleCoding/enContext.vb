' Distinguishes braille from print context; braille is 0, the default.
Option Explicit
Option Strict

Imports System

Namespace BrailleCoding
    Public Enum enContext
        braille
        print
    End Enum
End Namespace
