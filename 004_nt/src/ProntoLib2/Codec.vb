' Wraps audio settings; only Speaker reaches the hardware library, through VarioLib.Audio.Mute.
Namespace ProntoLib2
Public Class Codec

    Public Enum CodecModes
        SpeakerPhone
    End Enum

    Private _Speaker As Boolean = True

    Public Property Speaker() As Boolean
        Get
            Return _Speaker
        End Get
        Set(ByVal Value As Boolean)
            ' Speaker on means not muted; the initial True is not pushed to Mute until this setter
            ' runs.
            _Speaker = Value
            VarioLib.Audio.Mute = Not _Speaker
        End Set
    End Property

    Public BassBoost As Integer = 0
    Public TrebleBoost As Integer = 0

    Public Property Mode() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property
End Class
End Namespace
