Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class I2C

	Public Shared Sub WriteEEP(ByVal addr As Short, ByVal data() As Byte, ByVal cnt As Short)
		'No EEPROM on Vectrabook
	End Sub

	Public Shared Function ReadEEP(ByVal addr As Short, ByVal cnt As Short) As Byte()
		' Dim result(1) makes two bytes, so callers get two zeros whatever cnt asks.
		Dim result(1) As Byte
		result(0) = 0
		Return result
		'No EEPROM on A8
	End Function

End Class
End Namespace
