' Defines the option sets for braille translation: dot width, code table, purpose, capitalization,
' context and direction, each with fixed integer values so stored numbers map back unchanged.
Namespace BrailleCoding
Public Enum enDotWidths
'dot width
	Dots6 = 0
	Dots8 = 1
End Enum
Public Enum enBrailleCodes
	unicode = 0
	grade1 = 1
	grade2 = 2
	math = 3
	music = 4
	''' <summary>
	''' Codes 5 and 6 are the eight-dot counterparts of grades 1 and 2.
	''' </summary>
	grade1Dots8 = 5
	grade2Dots8 = 6
End Enum
Public Enum enBraillePurposes
	forReading = 0
	forWriting = 1
	forAnything = 2
End Enum
Public Enum enCapitalizationOption
	None = 0
	Initial = 1
	All = 2
End Enum
Public Enum enBrailleContext
	NormalContext = 0
	TechnicalContext = 1
	UncontractedContext = 2
	ComputerBrailleContext = 3
End Enum
Public Enum enTranslationDirection
	back = 0
	forwards = 1
	dontCare = 2
End Enum
Public Enum enContext
	braille = 0
	print = 1
End Enum
End Namespace
