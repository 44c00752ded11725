' Declares editor formatting flags, area flags and error codes for combining and testing with And
' and Or.
Imports System
Imports System.Runtime.InteropServices

<Flags()> _
Friend Enum CFMT
	None = 0
	BOLD = 1
	ITALIC = 2
	UNDERLINE = 4
	STRIKEOUT = 8
	''' <summary>
	''' 15 is BOLD, ITALIC, UNDERLINE and STRIKEOUT combined.
	''' </summary>
	EFFECTS = 15
	SIZE = 256
	OFFSET = 512
	FONT = 1024
End Enum

Friend Enum RichEdError
	ok = 0
	isReadOnly = 1
	unknown = 2
End Enum

<Flags()> _
Friend Enum SCF_AREA
	SCF_DEFAULT = 0
	SCF_SELECTION = 1
	SCF_WORD = 2
	SCF_ALL = 4
End Enum
