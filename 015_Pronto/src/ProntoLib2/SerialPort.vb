' The members here perform no port I/O. Open returns False for any arguments, CTS is False and
' Handle is IntPtr.Zero. ReceiveBytes returns a two-element array of zeros, and Close and
' SendBytes do nothing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class SerialPort

	''' <summary>
	''' Members are ordinal indexes, not rates: CBR_110 is 0 and CBR_9600 is 6, so a member must be
	''' mapped to its rate before the number is used as a baud rate.
	''' </summary>
	Enum BaudRates
		CBR_110 = 0
		CBR_300
		CBR_600
		CBR_1200
		CBR_2400
		CBR_4800
		CBR_9600
		CBR_19200
		CBR_38400
		CBR_57600
		CBR_115200
	End Enum

	Enum StopBits
		ONESTOPBIT = 0
		TWOSTOPBIT = 1

	End Enum

	Enum Parities
		NOPARITY = 0
		EVENPARITY = 1
		ODDPARITY = 2
	End Enum

	Public ReadOnly Property CTS() As Boolean
		Get
			Return False
		End Get
	End Property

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
		Dim result(1) As Byte
		result(0) = 0
		Return result
	End Function

	Public Sub SendBytes(ByVal DataBytes() As Byte)
	End Sub


End Class
End Namespace
