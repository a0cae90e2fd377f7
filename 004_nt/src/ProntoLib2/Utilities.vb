' Reports device capabilities as fixed answers and forwards MasterVolume reads and writes
' unchanged to VarioLib.Audio.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Namespace ProntoLib2
Public Class Utilities

    Public Shared Property MasterVolume() As Integer
        Get
            Return VarioLib.Audio.MasterVolume
        End Get
        Set(ByVal Value As Integer)
            VarioLib.Audio.MasterVolume = Value
        End Set
    End Property

    ''' <summary>
    ''' Fixed answers: no volume control or QWERTY keyboard, but a braille keyboard.
    ''' </summary>
    Public Shared Function HasVolumeControl() As Boolean
        Return False
    End Function
    Public Shared Function HasBrailleKeyboard() As Boolean
        Return True
    End Function
    Public Shared Function HasQWERTYKeyboard() As Boolean
        Return False
    End Function

End Class

End Namespace
