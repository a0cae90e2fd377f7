' Exposes Bluetooth members that return Nothing or False or do nothing, so callers see no running
' stack, no device list and no external braille device.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

Namespace ProntoLib2
Public Class BluetoothEx

    <StructLayout(LayoutKind.Sequential)>
    Public Structure BT_ADDR

        ''' <summary>
        ''' The address string is ignored, so SAP keeps its default of 0.
        ''' </summary>
        Sub New(ByVal btas As String)

        End Sub
        Public SAP As Integer
    End Structure

    Public Class BluetoothDevice

    End Class

    Public Class BluetoothDeviceCollection
        Inherits Dictionary(Of BT_ADDR, BluetoothDevice)

        ''' <summary>
        ''' Returns Nothing for every address, even one present as a key.
        ''' </summary>
        Function FindDeviceFromAddress(ByVal bta As BT_ADDR) As BluetoothDevice
            Return Nothing
        End Function
    End Class

    Public Shared Property ExtBrailleDevice() As BluetoothDevice
        Get
            Return Nothing
        End Get
        Set(ByVal Value As BluetoothDevice)

        End Set
    End Property

    Public Shared ReadOnly Property Devices() As BluetoothDeviceCollection
        Get
            Return Nothing
        End Get
    End Property

    Public Shared Function IsBluetoothRunning() As Boolean

        Return False
    End Function

    Public Shared Sub Start()

    End Sub

    Public Shared Sub [Stop]()

    End Sub

End Class
End Namespace
