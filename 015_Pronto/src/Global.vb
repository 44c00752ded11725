Imports ProntoLib
Imports System.IO
Imports System.Text

''' <summary>
''' Mutable bundle of speech-parser settings. A field added here must also be copied in clone and
''' compared in operator =.
''' </summary>
Public Class ParserControl
  '#######################################
  '   Access to individual settings
  Public verbosity As enVerbosity
  Public numbersOption As enNumbersOption
  Public allowPauses As Boolean
  Public dictionaryOn As Boolean
  Public specificType As SpeechParser.enSpecificType

  ''' <summary>
  ''' dictionaryOn starts True and specificType starts None; clone sets both explicitly afterwards.
  ''' </summary>
  Public Sub New(verbosity As enVerbosity, numbers As enNumbersOption, pauses As Boolean)
    Me.verbosity = verbosity
    Me.numbersOption = numbers
    Me.allowPauses = pauses
    dictionaryOn = True
    specificType = SpeechParser.enSpecificType.None
  End Sub

  ''' <summary>
  ''' Copies all five settings, so changes to the copy leave this instance unchanged.
  ''' </summary>
  Public Function clone() As ParserControl
    Dim pc As New ParserControl(verbosity, numbersOption, allowPauses)
    pc.dictionaryOn = dictionaryOn
    pc.specificType = specificType
    Return pc
  End Function

  Public ReadOnly Property IsSpelling As Boolean
    Get
      Return verbosity = enVerbosity.Spell OrElse verbosity = enVerbosity.SpellExpanded OrElse verbosity = enVerbosity.SpellNoCase
    End Get
  End Property

  ''' <summary>
  ''' Equality is by value over all five settings, not by reference; two separately built presets
  ''' with the same values compare equal.
  ''' </summary>
  Public Shared Operator =(pc1 As ParserControl, pc2 As ParserControl) As Boolean
    If pc1.verbosity <> pc2.verbosity Then Return False
    If pc1.numbersOption <> pc2.numbersOption Then Return False
    If pc1.allowPauses <> pc2.allowPauses Then Return False
    If pc1.dictionaryOn <> pc2.dictionaryOn Then Return False
    If pc1.specificType <> pc2.specificType Then Return False
    Return True
  End Operator

  Public Shared Operator <>(pc1 As ParserControl, pc2 As ParserControl) As Boolean
    Return Not pc1 = pc2
  End Operator

  '########################################################################
  '   Standard setups

  Public Shared ReadOnly Property AllSymbols As ParserControl
    Get
      ' Every preset property builds a new instance, so a caller may change the result without
      ' affecting later calls.
      Return New ParserControl(enVerbosity.All, enNumbersOption.defaultOption, True)
    End Get
  End Property

  Public Shared ReadOnly Property Normal As ParserControl
    Get
      Return New ParserControl(enVerbosity.Normal, enNumbersOption.defaultOption, True)
    End Get
  End Property

  Public Shared ReadOnly Property NumbersAsWords As ParserControl
    Get
      Return New ParserControl(enVerbosity.Normal, enNumbersOption.words, True)
    End Get
  End Property

  Public Shared ReadOnly Property Reading As ParserControl
    Get
      Return New ParserControl(enVerbosity.Reading, enNumbersOption.defaultOption, True)
    End Get
  End Property

  Public Shared ReadOnly Property Spell As ParserControl
    Get
      ' All spelling presets turn pauses off.
      Return New ParserControl(enVerbosity.Spell, enNumbersOption.defaultOption, False)
    End Get
  End Property

  Public Shared ReadOnly Property SpellExpanded As ParserControl
    Get
      Return New ParserControl(enVerbosity.SpellExpanded, enNumbersOption.defaultOption, False)
    End Get
  End Property

  Public Shared ReadOnly Property SpellDots As ParserControl
    Get
      Return New ParserControl(enVerbosity.SpellDots, enNumbersOption.defaultOption, False)
    End Get
  End Property

  ''' <summary>
  ''' Retrieves the words-level parser control based on the current parser control
  ''' The words-level maintains some of the parent's settings without affecting the parent.
  ''' For example, the words-level will inherit the parent's number settings
  ''' </summary>
  Public Shared ReadOnly Property Words(Optional parent As ParserControl = Nothing) As ParserControl
    Get
      ' Only numbersOption and dictionaryOn come from the parent. Verbosity stays All, pauses stay
      ' off and specificType stays None, even when a parent is given.
      Dim pc As New ParserControl(enVerbosity.All, enNumbersOption.defaultOption, False)
      If parent IsNot Nothing Then
        pc.numbersOption = parent.numbersOption
        pc.dictionaryOn = parent.dictionaryOn
      End If
      Return pc
    End Get
  End Property

  Public Shared ReadOnly Property DontParse As ParserControl
    Get
      Return New ParserControl(enVerbosity.DontParse, enNumbersOption.defaultOption, False)
    End Get
  End Property

End Class

''' <summary>
''' Text selection held as two positions, where a negative value means unset. After sort, a single
''' set marker is always in _m1 and a block has _m1 &lt;= _m2.
''' </summary>
Friend Class clsMarkers

  Public Event MarkersChanged()
  Public Enum enStatus
    invalid
    single_char
    block
  End Enum
  ''' <summary>
  ''' _m2 is the inclusive last index of a block, not the position after it.
  ''' </summary>
  Private _m1, _m2 As Integer

  Public ReadOnly Property status() As enStatus
    Get
      ' Both set gives a block, neither set gives invalid, and exactly one set gives a single
      ' character at _m1.
      If _m1 >= 0 And _m2 >= 0 Then Return enStatus.block
      If _m1 < 0 And _m2 < 0 Then Return enStatus.invalid
      Return enStatus.single_char
    End Get
  End Property

  Public ReadOnly Property length() As Integer
    Get
      Select Case status
        Case enStatus.invalid : Return 0
        Case enStatus.single_char : Return 1
        ' Inclusive range: _m1 = 3 and _m2 = 7 give length 5.
        Case enStatus.block : Return _m2 - _m1 + 1
      End Select
    End Get
  End Property

  Public ReadOnly Property start() As Integer
    Get
      Select Case status
        Case enStatus.invalid : Return -1
        Case Else : Return _m1
      End Select
    End Get
  End Property

  ''' <summary>
  ''' First index after the marked range, or -1 when nothing is marked.
  ''' </summary>
  Public ReadOnly Property behind() As Integer
    Get
      Select Case status
        Case enStatus.invalid : Return -1
        Case enStatus.single_char : Return _m1 + 1
        Case enStatus.block : Return _m2 + 1
      End Select
    End Get
  End Property

  ''' <summary>
  ''' Starts with both markers unset; the constructor also raises MarkersChanged.
  ''' </summary>
  Public Sub New()
    Me.clear()
  End Sub

  'clears the markers.
  Public Sub clear()
    _m1 = -1
    _m2 = -1
    RaiseEvent MarkersChanged()
  End Sub

  'Allows to set markers to arbitrary positions.
  'If only one argument is given, the markers are set quasi by qwerty semantics
  Public Sub SetTo(m1 As Integer, Optional m2 As Integer = -100)
    ' -100 is the marker for "m2 omitted". Each one-argument call sets _m1, then _m2, then starts
    ' over with a new _m1.
    If m2 = -100 Then
      'toggling behavior
      If _m1 < 0 Then
        _m1 = m1
      ElseIf _m2 < 0 Then
        _m2 = m1
      Else
        _m1 = m1
        _m2 = -1
      End If
    Else
      'keepgoing behavior
      _m1 = m1
      _m2 = m2
    End If
    sort()
    RaiseEvent MarkersChanged()
  End Sub

  'qwert semantics: first command for a parser sets marker one to the start
  'position of that parser and sets marker two to the position of the cursor.
  Public Sub Qwert_MoveOrSet(oldcursor As Integer, newcursor As Integer, ByRef oldlen As Integer, ByRef ClearedMarking As Boolean)
    ' oldcursor and newcursor are half-open bounds of the span the cursor moved over.
    Dim m1, m2 As Integer
    Dim neworigin As Boolean = (newcursor < oldcursor)
    ' m1 first holds a case code (0 new mark, 1 extend from start, 2 move start) and only later a
    ' position.
    m1 = 0
    ClearedMarking = False
    If status = enStatus.invalid Then
      m1 = 0
    ElseIf oldcursor = behind Then 'mark started behind the current parser
      m1 = 1
    ElseIf oldcursor = start Then 'mark started at the beginning of the parser
      m1 = 2
    Else 'the last parser wasn't part of the mark !
      m1 = 0
    End If
    Select Case m1
      Case 0 'the mark starts now.
        m1 = oldcursor : m2 = newcursor
        ' Starting a new mark discards the previous one; ClearedMarking is only reported when
        ' oldlen was non-zero.
        If oldlen <> 0 Then ClearedMarking = True : oldlen = 0
      Case 1 'mark started behind the current parser
        m1 = start : m2 = newcursor
      Case 2 'mark already started. Extend or shrink it.
        m1 = newcursor : m2 = behind
    End Select
    ' Converts the half-open span [min, max) to the inclusive form: oldcursor 4 and newcursor 9
    ' give _m1 = 4 and _m2 = 8, so length is 5.
    _m1 = Min(m1, m2) : _m2 = Max(m1, m2)
    ' An empty span clears the mark. In that case clear raises MarkersChanged as well, so
    ' listeners get the event twice.
    If _m1 = _m2 Then
      Me.clear()
    ElseIf _m2 = _m1 + 1 Then
      _m2 = -1
    Else
      _m2 = _m2 - 1
    End If
    RaiseEvent MarkersChanged()
  End Sub

  Private Function Min(a As Integer, b As Integer) As Integer
    If a <= b Then Return a
    Return b
  End Function
  Private Function Max(a As Integer, b As Integer) As Integer
    If a >= b Then Return a
    Return b
  End Function

  'Insert or delete a character in the text to mark :
  'the markers follow their character. 
  Public Sub shift(start As Integer, delta As Integer)
    ' Markers at or after start move by delta, so they stay on their character: with _m1 = 5,
    ' shift(3, -2) gives 3. This raises no event and does not re-sort.
    If _m1 >= start Then _m1 = _m1 + delta
    If _m2 >= start Then _m2 = _m2 + delta
    ' A marker pushed below zero by a deletion becomes unset (-1).
    If _m1 < 0 Then _m1 = -1
    If _m2 < 0 Then _m2 = -1
  End Sub

  Private Sub sort()
    If _m2 < 0 Then Exit Sub
    ' A lone _m2 is moved into _m1, and a reversed pair is swapped.
    If _m1 < 0 Or _m2 < _m1 Then
      Dim i As Integer
      i = _m1 : _m1 = _m2 : _m2 = i
    End If
  End Sub

End Class

''' <summary>
''' Character entry keyed by its UTF-16 code point; ordering and equality use only number.
''' </summary>
Friend Class UnicodeEntry
  Implements IComparable
  Implements IEquatable(Of UnicodeEntry)

  '  An entry consists of a name for a Unicode character
  '  (e.g., "&" for 00F1 in Spanish), and a list of
  '  verbosities for which that name is appropriate.

  Public number As Integer

  ''' <summary>
  ''' A plural name for verbosity v is stored as v + 1000; for example, the plural Spell name is
  ''' stored under CInt(Spell) + 1000.
  ''' </summary>
  Private Const pluralVerbosityOffset As Integer = 1000
  'A plural name of verbosity v is coded as v+pluralVerbosityOffset.
  'pluralVerbosityOffset shall be larger than the number of verbosities.

  Private Structure verbosityEntry
    Public verbosity As Integer
    Public name As String
    Public Sub New(v As Integer, n As String)
      verbosity = v
      name = n
    End Sub
  End Structure
  ''' <summary>
  ''' Stays Nothing until the first AddName, and findName treats that as "no names".
  ''' </summary>
  Private names As List(Of verbosityEntry)

  Public Sub New()
  End Sub

  Public Sub new(number As Integer)
    Me.number = number
    names = Nothing
  End Sub

  Public Overrides Function ToString() As String
    Dim ret As String
    ret = Me.number.ToString & ":  " & Me.GetName(enVerbosity.UnicodeName)
    Return ret
  End Function

  ''' <summary>
  ''' UnicodeTable.BinarySearch depends on this ordering by number.
  ''' </summary>
  Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
    If TypeOf obj Is UnicodeEntry Then
      Dim other As UnicodeEntry = DirectCast(obj, UnicodeEntry)
      Return number.CompareTo(other.number)
    Else
      Throw New ArgumentException("Object is not a UnicodeEntry")
    End If
  End Function

  ''' <summary>
  ''' UnicodeTable.Read finds existing entries with List.IndexOf through this code-only comparison.
  ''' </summary>
  Public Overloads Function Equals(other As UnicodeEntry) As Boolean Implements System.IEquatable(Of UnicodeEntry).Equals
    Return (other.number = Me.number)

  End Function

  Public Sub AddName(name As String, verbosity As enVerbosity, plural As Boolean)
    'Adds name to the entry. May overwrite some name that was there before.
    'A verbosity may have two names, plural and singular.
    'A verbosity may be registered only once, but several verbosities
    'may have the same name. Such elements have to be stored as references.
    Dim v As Integer = -1
    Dim vv As Integer = verbosity
    If plural Then vv += pluralVerbosityOffset
    If names Is Nothing Then
      names = New List(Of verbosityEntry)
    Else
      ' The loop stops at the first entry that matches by verbosity. Only a verbosity
      ' match replaces an entry; otherwise a new one is appended.
      For Each e In names
        If e.name = name Then 'Identical names: we have to share the memory
          ' Takes the existing string instance, so equal names share one object.
          name = e.name
        End If
        If e.verbosity = vv Then
          ' IndexOf on a structure finds the first entry with equal field values.
          v = names.IndexOf(e)
          Exit For
        End If
      Next

    End If
    If v = -1 Then
      names.Add(New verbosityEntry(vv, name))
    Else
      names(v) = New verbosityEntry(vv, name)
    End If
  End Sub

  Private Function findName(verbosity As enVerbosity, plural As Boolean) As String
    If names Is Nothing Then Return Nothing
    Dim v As Integer = CInt(verbosity)
    If plural Then v += pluralVerbosityOffset
    For Each e In names
      If e.verbosity = v Then
        ' Nothing means no name at this level and lets callers fall back. "" is a deliberate empty
        ' name that stops the fallback.
        If e.name Is Nothing Then Return "" Else Return e.name
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Gets the name to be spoken for a character,
  ''' based on the verbosity level and numbers option.
  ''' </summary>
  ''' <param name="text">text is the string whose parser is returning the name</param>
  ''' <param name="textIndex">The index in the text of the character to be named</param>
  Public Overridable Function GetName(text As String, textIndex As Integer, verbosity As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition) As String
    ' The base ignores text, textIndex and pd; the overrides use them.
    Return GetName(verbosity)
  End Function

  ''' <summary>
  ''' Gets the name to be spoken for a character,
  ''' based on the verbosity level .
  ''' </summary>
  Public Overridable Function GetName(verbosity As enVerbosity) As String
    Dim nm As String
    Dim v As enVerbosity = verbosity
    ' Fallback order is the given level, then Spell, then UnicodeName. A request for UnicodeName
    ' itself never falls back. A Nothing result makes UnicodeTable use its code-number template.
    nm = findName(v, False)            'Begin with the given level
    If nm Is Nothing Then
      'We have no description at the level of the initial verbosity.
      'Can we downgrade to spell? If not, at least to unicode name.
      If v <> enVerbosity.Spell AndAlso v <> enVerbosity.UnicodeName Then v = enVerbosity.Spell : nm = findName(v, False)
      'If nm is empty, we go with it. Downgrade ends.
      If nm Is Nothing AndAlso v = enVerbosity.Spell Then nm = findName(enVerbosity.UnicodeName, False)
      'If there's nothing at the level of unicode name,
      'we have to fall back to the character template in UnicodeTable.
    End If
    Return nm
  End Function

  ''' <summary>
  ''' Gets the name to be spoken for several identical characters,
  ''' based on the verbosity level and numbers option
  ''' </summary>
  ''' <param name="text">text is the string whose parser is returning the name */ </param>
  ''' <param name="textIndex">The index in the text of the first character to be named </param>
  ''' <param name="repeats">repeats returns the number of identical characters in a row</param>
  ''' <param name="verbosity">The verbosity level, which may cause some prosodic difference in the pronunciation. for example, the period is pronounced with falling tone at higher verbosity, but with rising tone at medium verbosity.</param>
  ''' <param name="pd">pd returns the prosodic feature for the word</param>
  Public Overridable Function GetPluralName(text As String, textIndex As Integer, ByRef repeats As Integer, verbosity As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition) As String
    Dim nm As String = Nothing
    Dim v As enVerbosity = verbosity

    nm = findName(v, True)              'Begin with the given level
    ' Same fallback over plural names. The final step uses the overridable singular GetName, so
    ' subclass rules still apply.
    If nm Is Nothing Then
      'We have no description at the level of the initial verbosity.
      'Can we downgrade to spell? If not, at least to unicode name.
      If v <> enVerbosity.Spell AndAlso v <> enVerbosity.UnicodeName Then v = enVerbosity.Spell : nm = findName(v, True)
      'If nm is empty, we go with it. Downgrade ends.
      If nm Is Nothing AndAlso v = enVerbosity.Spell Then nm = findName(enVerbosity.UnicodeName, True)
      'If there's nothing at the level of unicode name,
      'we have to fall back to the character template + singular from UnicodeTable.
      If nm Is Nothing Then nm = GetName(text, textIndex, verbosity, pd) 'Character template + singular from UnicodeTable.
    End If
    Return nm
  End Function

End Class

''' <summary>
''' Period entry that switches to its Alternative name when the period sits between non-blank
''' characters.
''' </summary>
Friend Class UnicodePeriodEntry
  Inherits UnicodeEntry

  'A particular entry allowing for brailling sentences of MRUNY in spanish.
  ' Sentences as `(.)blabla.´ are read perhaps like `prth blabla prth dot´,
  ' but if they are part of a terminal string, the last should be skeeped.
  Dim periodMixture As String = """}])?!.:;,"
  'Characters that may be printed by my Type String when it ends with a
  '"period".


  Private Function isDot(text As String, textIndex As Integer, baseName As String) As Boolean

    'A period/dot is pronounced as a dot if it is preceded and followed by
    'characters. Otherwise, it is sound of "period" in some appropriate 
    'verbosity level.
    'This function returns true if the period/dot at textIndex is an actual dot 

    isDot = baseName <> ""
    ' VB treats Nothing as equal to "", so an empty or missing base name starts out False.
    ' Characters in periodMixture are skipped in both directions.
    Dim i As Integer = textIndex
    While i > 0
      i = i - 1
      If periodMixture.IndexOf(text(i)) = -1 Then
        If Char.IsWhiteSpace(text(i)) Then
        Else
          ' When the nearest non-blind character before the period is not whitespace, the result
          ' depends on the character after it. In "a.b" the period is a dot; in "a. b" and "a." it
          ' is not.
          isDot = False : i = textIndex
          While i < text.Length - 1
            i = i + 1
            If periodMixture.IndexOf(text(i)) = -1 Then 'characters of periodMixture are "blind" in _this_ context
              isDot = Not Char.IsWhiteSpace(text(i))
              Exit While
            End If
          End While
        End If
        Exit While
      End If
    End While
    Return isDot

  End Function

  Public Sub New(c As Char)
    MyBase.New(AscW(c))
  End Sub

  Public Overrides Function GetName(text As String, textIndex As Integer, verbosityLevel As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition) As String
    Dim nm As String = MyBase.GetName(text, textIndex, verbosityLevel, pd)
    Dim newname As String
    ' When there is no Alternative name (nor a Spell or UnicodeName fallback from it), the
    ' ordinary name is kept.
    If isDot(text, textIndex, nm) Then
      newname = MyBase.GetName(enVerbosity.Alternative)
      ' A dot is spoken with no prosodic position, so it does not close a sentence.
      pd = SpeechParser.Parser.enProsodicPosition.None
    Else
      newname = Nothing
    End If
    If newname Is Nothing Then newname = nm
    Return newname
  End Function

  ''' <summary>
  ''' Same dot rule for runs of periods, using the plural Alternative name.
  ''' </summary>
  Public Overrides Function GetPluralName(text As String, textIndex As Integer, ByRef repeats As Integer, verbosityLevel As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition) As String
    Dim nm As String = MyBase.GetPluralName(text, textIndex, repeats, verbosityLevel, pd)
    Dim newname As String
    If isDot(text, textIndex, nm) Then
      newname = MyBase.GetPluralName(text, textIndex, repeats, enVerbosity.Alternative, pd)
      pd = SpeechParser.Parser.enProsodicPosition.None
    Else
      newname = Nothing
    End If
    If newname Is Nothing Then newname = nm
    Return newname
  End Function

End Class

''' <summary>
''' Carriage-return entry where pairs of CR are spoken with the Alternative name.
''' </summary>
Friend Class UnicodeCREntry
  Inherits UnicodeEntry

  Public Sub New()
    MyBase.new(13) 'number of CR AscW-code.
  End Sub

  Public Overrides Function GetPluralName(text As String, textIndex As Integer, ByRef repeats As Integer, verbosityLevel As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition) As String
    '1: Two consecutive CR are converted to an alternative name (spanish: punto aparte)
    '   3 or more consecutive CR are say: 2 times PunktName, ... (N-2) times alternative
    Dim nm As String = Nothing
    ' Closing is the default prosody; the base call may still change it.
    pd = SpeechParser.Parser.enProsodicPosition.Closing
    nm = MyBase.GetPluralName(text, textIndex, repeats, verbosityLevel, pd)
    ' An empty name stays silent whatever the count.
    If String.IsNullOrEmpty(nm) Then
      Return nm
    ElseIf repeats Mod 2 = 1 Then
      Return nm
    Else
      ' An even count is halved and written back through repeats, so the caller's "_N_" gets the
      ' halved number. Four CRs give repeats = 2 with the plural Alternative name. Two CRs give
      ' the singular Alternative name, and UnicodeTable then replaces "_N_" with "".
      repeats = repeats \ 2
      If repeats = 1 Then
        Return MyBase.GetName(text, textIndex, enVerbosity.Alternative, pd)
      Else
        Return MyBase.GetPluralName(text, textIndex, repeats, enVerbosity.Alternative, pd)
      End If
    End If
  End Function

End Class

'Represents a table of unicode entries, with functions to
'manipulate this table and get a name to speak for a Unicode character.
Friend Class UnicodeTable

  ''' <summary>
  ''' Must be sorted by number for BinarySearch. Read sorts it, but Add only appends.
  ''' </summary>
  Public UnicodeList As List(Of UnicodeEntry) = New List(Of UnicodeEntry)
  Dim NoNamePluralTemplate As String
  Dim CharacterNumberTemplate As String
  Dim PluralTemplate As String

  ''' <summary>
  ''' Templates contain "_N_" for a count or code number and "_NAME_" for a name.
  ''' </summary>
  Public Sub New(NoNamePluralTemplate As String, CharacterNumberTemplate As String, PluralTemplate As String)
    Me.NoNamePluralTemplate = NoNamePluralTemplate
    Me.CharacterNumberTemplate = CharacterNumberTemplate
    Me.PluralTemplate = PluralTemplate
  End Sub

  ''' <summary>
  '''  GetName retrieves the name to be spoken for a given verbosity of the unicode character.
  '''   This function is also used by the number parsers, as some numbers are not represented in unicode.
  '''   In this case, 2-byte codes are used in the unicode table, but these should never be actually
  '''   output. They should be played back using the numbers parser.
  ''' </summary>
  ''' <param name="text">text is the string whose parser is returning the name</param>
  ''' <param name="textIndex">The index in the text of the character to be named</param>
  ''' <param name="repeats">repeats returns the number of identical characters in a row</param>
  ''' <param name="verbosityLevel">The verbosity level, which may cause some prosodic difference in the pronunciation. for example, the period is pronounced with falling tone at higher verbosity, but with rising tone at medium verbosity.</param>
  ''' <param name="pd">pd returns the prosodic feature for the word</param>
  Public Function GetName(text As String, textIndex As Integer, verbosityLevel As enVerbosity, ByRef pd As SpeechParser.Parser.enProsodicPosition, repeats As Integer, dictionary As SpeechDictionary) As String
    ' textIndex must be a valid index into text.
    Dim c As Char = text(textIndex)
    Dim i As Integer
    Dim baseName As String
    Dim searchEntry As New UnicodeEntry(AscW(c))

    i = UnicodeList.BinarySearch(searchEntry)
    If i >= 0 Then
      baseName = UnicodeList(i).GetName(text, textIndex, verbosityLevel, pd)
    Else
      'Not found
      baseName = Nothing
    End If
    'What we really want is baseName(1), not baseName(repeats)
    'Even if there's a plurale name for this character too!
    If baseName <> "" Then
      ' The dictionary is only consulted when the table gives a non-empty name (Nothing <> "" is
      ' False in VB). An empty table name therefore stays silent even when the dictionary has an
      ' entry.
      Dim name As String = dictionary.lookup(c.ToString)
      If Not String.IsNullOrEmpty(name) Then baseName = name
    End If

    ' An unknown character is spoken by its decimal code: U+00E9 puts "233" in place of "_N_".
    If baseName Is Nothing Then
      'return name as the unicode - in N form using the numbers parser
      baseName = CharacterNumberTemplate.Replace("_N_", AscW(c).ToString)
    End If
    ' For a single character, the plural table and the plural template are never used.
    If repeats <= 1 Then Return baseName

    Dim pluralName As String

    If i >= 0 Then
      pluralName = UnicodeList(i).GetPluralName(text, textIndex, repeats, verbosityLevel, pd)
    Else
      pluralName = Nothing
    End If
    'And now, try with the dictionary
    If pluralName <> "" Then
      ' The dictionary key for the plural is the character followed by "s".
      Dim name As String = dictionary.lookup(c.ToString & "s")
      If Not String.IsNullOrEmpty(name) Then pluralName = name
    End If


    ' With no plural name, the singular is wrapped in NoNamePluralTemplate, unless it is empty, in
    ' which case it is returned unchanged.
    If pluralName Is Nothing Then
      If String.IsNullOrEmpty(baseName) Then
        Return baseName
      Else
        pluralName = NoNamePluralTemplate.Replace("_NAME_", baseName)
      End If
    ElseIf pluralName <> "" Then
      pluralName = PluralTemplate.Replace("_NAME_", pluralName)
    End If
    ' repeats may have been changed by the entry, as with CR halving; with repeats 3, every "_N_"
    ' becomes "3".
    If repeats > 1 Then pluralName = pluralName.Replace("_N_", repeats.ToString) Else pluralName = pluralName.Replace("_N_", "")
    Return pluralName
  End Function

  ''' <summary>
  ''' Single-character lookup with no dictionary, plural or context rules. It falls back to the
  ''' code-number template.
  ''' </summary>
  Public Function GetName(c As Char, verbosity As enVerbosity) As String
    Dim name As String = Nothing
    Dim searchEntry As New UnicodeEntry(AscW(c))
    Dim i As Integer = UnicodeList.BinarySearch(searchEntry)
    If i >= 0 Then
      name = UnicodeList(i).GetName(verbosity)
    End If
    If name Is Nothing Then
      name = CharacterNumberTemplate.Replace("_N_", AscW(c).ToString)
      Return name
    Else
      Return name
    End If
  End Function

  ''' <summary>
  ''' Merges names for one verbosity into the table. Calling it once per verbosity builds up the
  ''' entries.
  ''' </summary>
  Public Sub Read(filename As String, verbosity As enVerbosity)
    'The table consists of lines in the form <code>=name,name.
    'The code may be expressed in hex  format (starting with 0x) or in normal decimal format.
    'If only one character should be used, it may be expressed as 'x', where x is the character.
    Dim file As IO.StreamReader = Nothing
    Try
      Dim line As String
      Dim name, pname As String
      Dim code As Integer
      file = New IO.StreamReader(filename)
      Dim encoding As Encoding = file.CurrentEncoding

      line = file.ReadLine
      While line IsNot Nothing
        Dim pos As Integer
        pos = line.IndexOf("="c)

        ' Lines starting with "-" are skipped, as are lines with no "=" or with "=" first.
        If line.StartsWith("-") Then pos = -1
        code = -1
        If pos > 0 Then
          Dim smallCode As String = line.Substring(0, pos)
          Try
            ' Key forms: a bare character, a quoted 'x', 0x hex, or decimal with an optional "#".
            If smallCode.Length = 1 Then
              code = AscW(smallCode(0))
            ElseIf smallCode.Length = 3 AndAlso smallCode(0) = "'"c Then
              code = AscW(smallCode(1))
            ElseIf smallCode.ToLower.StartsWith("0x") Then
              code = Integer.Parse(smallCode.Substring(2), Globalization.NumberStyles.AllowHexSpecifier)
            Else
              If smallCode.StartsWith("#") Then smallCode = smallCode.Substring(1)
              code = Integer.Parse(smallCode)
            End If
          Catch ex As Exception
            ' A bad key is logged and code stays -1, so only that line is dropped and reading
            ' continues.
            Globals.err_file.write("Error in speech symbol table: " & filename & ". Line: " & line, False)
          End Try
          ' Only one UTF-16 code unit (0 to &HFFFF) is accepted, the range AscW returns.
          If code >= 0 AndAlso code <= &HFFFF Then
            Dim s() As String = line.Substring(pos + 1).Split(","c)
            If s.Length > 0 Then name = s(0).Trim Else name = ""
            ' Text after the first comma is the plural; with no comma, no plural name is
            ' registered. Further commas are ignored.
            If s.Length > 1 Then pname = s(1).Trim Else pname = Nothing
            Dim entry As New UnicodeEntry(code)
            ' Linear search, because the list is not sorted until the end.
            Dim i As Integer = UnicodeList.IndexOf(entry)
            If i = -1 Then
              entry.AddName(name, verbosity, False)
              If pname IsNot Nothing Then entry.AddName(pname, verbosity, True)
              UnicodeList.Add(entry)
            Else
              UnicodeList(i).AddName(name, verbosity, False)
              If pname IsNot Nothing Then UnicodeList(i).AddName(pname, verbosity, True)
            End If
          End If
        End If
        line = file.ReadLine
      End While
    Catch ex As Exception
      ' A read failure keeps the entries parsed so far.
      Globals.err_file.write("Error reading: " & filename & " " & ex.Message, True)
    End Try
    If file IsNot Nothing Then file.Close()
    ' Sorting runs even after an error, so BinarySearch stays usable.
    UnicodeList.Sort()
  End Sub

  Public Sub Add(ByVal entry As UnicodeEntry)
    UnicodeList.Add(entry)
  End Sub


End Class

Public Class debugsci
  Public Shared Sub write(str As String)
    Dim s As String
    ' The prefix marks these lines in the shared debug output.
    s = ("**Notetaker**" + str + vbCrLf).Replace("%", "%%")
    RETAILMSG(s)
  End Sub

  ''' <summary>
  ''' Windows CE kernel debug print from coredll.dll.
  ''' </summary>
  Private Declare Sub RETAILMSG Lib "coredll.dll" Alias "NKDbgPrintfW" (ByVal str As String)

End Class
