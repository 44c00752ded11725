' Declares braille coding and marker kinds, plus a structure pairing a reference string with its
' text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Enum enBrlCoding
	cb = 0
	sb
	dot
End Enum

Friend Enum enMarkerType
	line = 0
	page
	language
	coding
End Enum

Friend Structure TEXT_LIST_STRUCT
	Dim ref As String
	Dim text As String
End Structure
