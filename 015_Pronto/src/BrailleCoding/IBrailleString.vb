Namespace BrailleCoding
    ''' <summary>
    ''' A list item that supplies its own braille text (FormReader's list box control asks for it).
    ''' </summary>
    Public Interface IBrailleString
        ReadOnly Property IsSystemText() As Boolean
        ReadOnly Property RetainCase() As Boolean
        ReadOnly Property ToBrailleString(ByVal forSpeech As Boolean) As BrailleString
    End Interface
End Namespace
