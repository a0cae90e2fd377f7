' Presents a serial port API whose calls report no connection: Open returns False, CTS is False,
' Handle is IntPtr.Zero, and SendBytes and Close do nothing.
Option Strict
Option Explicit

Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Forms


Namespace ProntoLib2

	Public Class SerialPort

		'     The baud rate at which the communications device operates.
		Public Enum BaudRates As Integer
			''' <summary>
			''' Values are positions in the list, not rates: CBR_9600 is 6 and CBR_115200 is 10, so
			''' code needing the numeric rate must map it.
			''' </summary>
			CBR_110 = 0
			CBR_300 = 1
			CBR_600 = 2
			CBR_1200 = 3
			CBR_2400 = 4
			CBR_4800 = 5
			CBR_9600 = 6
			CBR_19200 = 7
			CBR_38400 = 8
			CBR_57600 = 9
			CBR_115200 = 10
		End Enum

		'/** @group Public Enumerations */
		Public Enum StopBits As Integer
			'<summary>1 stopbit</summary>
			ONESTOPBIT = 0
			'<summary>2 stopbits</summary>
			TWOSTOPBIT = 1
		End Enum

		'/** @group Public Enumerations */
		Public Enum Parities As Integer
			'<summary>No parity</summary>
			NOPARITY = 0
			'<summary>Even parity</summary>
			EVENPARITY = 1
			'<summary>Odd parity</summary>
			ODDPARITY = 2
		End Enum

		Public ReadOnly Property CTS() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Returns False whatever the arguments; the defaults are ByteSize 8, one stop bit, no
		''' parity, TxBufferSize 512, RxBufferSize 1024 and prefix COM.
		''' </summary>
		Public Function Open(ByVal PortNo As Short, ByVal BaudRate As BaudRates, Optional ByVal ByteSize As Short = 8, Optional ByVal StopBit As StopBits = StopBits.ONESTOPBIT, Optional ByVal Parity As Parities = Parities.NOPARITY, Optional ByVal HandShake As Short = 0, Optional ByVal TxBufferSize As Integer = 512, Optional ByVal RxBufferSize As Integer = 1024, Optional ByVal Prefix As String = "COM") As Boolean
			Return False
		End Function

		Public Sub Close()

		End Sub


		Public ReadOnly Property Handle() As IntPtr
			Get
				Return IntPtr.Zero
			End Get
		End Property

		Public Function ReceiveBytes() As Byte()
			' Each call returns a fresh two-byte array of zeros, never an empty one.
			Dim c As Byte() = New Byte() {0, 0}
			Return c
		End Function

		Public Sub SendBytes(ByVal DataBytes As Byte())

		End Sub

	End Class

End Namespace
