' Exposes battery and power readings as shared properties, each reading
' VarioLib.Battery.CurrentState again on every access rather than caching a value.
Namespace ProntoLib2
Public Class PowerManagement

    Public Enum ChargerStates
        Charge
        Done
        Fault
    End Enum 'ChargerStates

    Public Shared ReadOnly Property BatteryVoltage() As Double
        Get
            ' Divides the raw voltage by 1000.0 in floating point, so a reading of 3700 becomes
            ' 3.7 without integer truncation.
            Return VarioLib.Battery.CurrentState.Voltage / 1000.0
        End Get
    End Property

    Public Shared ReadOnly Property BatteryCharge() As Integer
        Get
            ' Returned without scaling, unlike BatteryVoltage.
            Return VarioLib.Battery.CurrentState.EnergyAvailable
        End Get
    End Property

    Public Shared ReadOnly Property BatteryCapacity() As Integer
        Get
            Return VarioLib.Battery.CurrentState.TotalCapacity
        End Get
    End Property

    Public Shared ReadOnly Property Current() As Integer
        Get
            Return VarioLib.Battery.CurrentState.Current
        End Get
    End Property

    Public Shared ReadOnly Property ACPower() As Boolean
        Get
            Return VarioLib.Battery.CurrentState.ACConnected
        End Get
    End Property

    Public Shared ReadOnly Property Charging() As Boolean
        Get
            Return VarioLib.Battery.CurrentState.Charging
        End Get
    End Property

End Class
End Namespace
