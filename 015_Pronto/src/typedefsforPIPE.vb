' Declares key-press stages, text units and editor file types; stat_enum and enEditorFileType
' number their members from 0 in declaration order, so inserting a member shifts every later
' value.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Enum stat_enum
	press
	intermed
	up
End Enum

Friend Enum enTextUnit
	none = 0
	character = 1
	word = 2
	sentence = 3
	line = 4
	paragraph = 5
	page = 6
	whole_text = 7
	block = 8
End Enum

Friend Enum enEditorFileType
	RTF
	AnsiText
	UnicodeText
	BRF
	Doc
	Docx
	UnicodeText_BigEndian
	UTF8
	BRU
	ppt
	pptx
	pps
	ppsx
End Enum
