Imports System.Runtime.InteropServices

''' <summary>
''' free is zero, so a newly declared enBusyStatus field starts as free.
''' </summary>
Friend Enum enBusyStatus
	free = 0
	pending = 1
	busy = 2
End Enum
''' <summary>
''' Number reading option.
''' defaultOption : read numbers in a natural way, depending on the context.
''' words : write numbers using words only.
''' digits : write numbers as digits. Example: ``one hundred thirty seven'' must be spoken as ``one three seven''.
''' </summary>
Public Enum enNumbersOption
	defaultOption = 0
	words = 1
	digits = 2
End Enum
Public Enum enVerbosity
	''' <summary>
	''' None and DontParse are negative so they sort below Normal, and Normal is zero, the default
	''' of an unset field.
	''' </summary>
	None = -2
	DontParse = -1
	Normal = 0
	UnicodeName = 1
	Spell = 2
	SpellExpanded = 3
	Alternative = 4
	NumberSymbol = 5
	Reading = 6
	All = 7
	SpellDots = 8
	SpellNoCase = 9
	Extra1 = 10
	Extra2 = 11
	Extra3 = 12
End Enum

Namespace SpeechParser
Public Enum enSpecificType
	None = 0
	Ordinal = 1
	Money = 2
	TelephoneNumber = 3
	Time = 4
	Int = 5
	DurationDHM = 6
	DurationHMS = 7
End Enum
End Namespace
