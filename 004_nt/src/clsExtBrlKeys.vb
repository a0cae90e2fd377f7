' Adapts key input from an external braille display. Display and sensor key states are merged into
' the braille and position arguments of a private NoteTakerKeys instance. Its keysReleased event
' is re-raised as the shared On_ExternalKeys, with the originating output device attached. The
' brl_ handlers bypass this and forward input straight to Keyboard.
Option Explicit On
Option Strict Off

Friend Class clsExtBrlKeys
    Private WithEvents ntkeys As nt.NoteTakerKeys
    Private BrlDev As nt.Braille.clsBrlOutDev

    Private BrailleKeys As Integer
    Private SensorKeys As Integer

    Friend Sub New(ByVal BrlDevice As nt.Braille.clsBrlOutDev)
        ntkeys = New nt.NoteTakerKeys
        BrlDev = BrlDevice
        BrailleKeys = 0
        SensorKeys = 0
    End Sub
    ''' <summary>
    ''' Keys are moved up 8 bits into the range that NoteTakerKeys maps to D1 to D6 (256 to 8192),
    ''' after clearing &amp;H3F00 so released keys drop out. For example, Keys = 5 gives &amp;H500.
    ''' </summary>
    Public Sub OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        Dim BrailleKeysNew As Integer
        BrailleKeysNew = Keys * 256
        BrailleKeys = BrailleKeys And Not &H3F00
        BrailleKeys = BrailleKeys Or BrailleKeysNew
        ntkeys.OnBrailleKeyChange(BrailleKeys, SensorKeys, TimeStamp)
    End Sub
    ''' <summary>
    ''' The new sensor value replaces the old one. The current braille keys are resent with it,
    ''' because NoteTakerKeys treats zero in both as all keys released.
    ''' </summary>
    Public Sub OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)
        SensorKeys = Sensor
        ntkeys.OnBrailleKeyChange(BrailleKeys, SensorKeys, TimeStamp)
    End Sub
    Public Sub brl_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        Keyboard.pronto_keys_OnBrailleKeys(Keys, TimeStamp)
    End Sub
    Public Sub brl_OnJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long)
        Keyboard.pronto_keys_OnJoystick(Direction, TimeStamp)
    End Sub
    Public Sub brl_OnKey(ByVal Keys As Integer, ByVal TimeStamp As Long)
        Keyboard.pronto_keys_OnSysKey(Keys, TimeStamp)
    End Sub

    ''' <summary>
    ''' Setting sender lets handlers of the shared event tell which device produced the keys.
    ''' </summary>
    Private Sub ntkeys_keysReleased(ByVal ie As Keyboard.clsDeviceKeys) Handles ntkeys.keysReleased
        ie.sender = BrlDev
        RaiseEvent On_ExternalKeys(ie)
    End Sub

    Public Shared Event On_ExternalKeys(ByVal ie As Keyboard.clsDeviceKeys)

End Class
