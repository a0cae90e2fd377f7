' Accesses EEPROM while ignoring its arguments: writes do nothing and reads return two zero bytes.
Namespace ProntoLib2
Public Class I2C

    Public Shared Sub WriteEEP(ByVal addr As Short, ByVal data As Byte(), ByVal cnt As Short)

    End Sub

    Public Shared Function ReadEEP(ByVal addr As Short, ByVal cnt As Short) As Byte()
        Dim a(1) As Byte
        a(0) = 0
        Return a
    End Function

End Class
End Namespace
