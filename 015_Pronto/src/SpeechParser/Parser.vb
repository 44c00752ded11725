' Converts text into speakable wording for one language, using regular expressions, number
' patterns, templates, symbol tables and speech dictionaries read from an XML data file. Load
' reads SpeechParse.xml from the localization folder. It creates or replaces the cached Parser for
' the language, lets GetData fill its lists from every matching Parser section, and then runs
' Setup to add default expressions and build the symbol table and dictionary. Parse clears the
' instance's single clsOutput and hands the text to ParsePart, which walks it one whole word at a
' time: it tries dictionary entries, letter-word expressions, braille runs and number expressions,
' and sends whatever is left to UnicodeToWords for symbol names. Numbers are reversed and
' converted by numberGroupToString, which scans numberPattern lists from the leading digit and
' fills templates, recursing for nested groups. clsOutput chooses spaces and pauses from the kind
' of each piece it receives.
Imports System.Xml
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Pronto.Config

Namespace SpeechParser
    Public Class Parser
        ''' <summary>
        ''' Kinds of construct the parser recognises; they key the regular expression lists, the
        ''' templates and the number pattern lists. The data file names these members as text for
        ''' Enum.Parse with case sensitivity on, so spellings there must match exactly. None (-1)
        ''' means no type was given and is rejected wherever an entry needs a type.
        ''' </summary>
        Private Enum enConstructType
            None = -1
            Number = 0
            NumberAsDigits
            PluralInteger
            Ordinal
            Digits
            Money
            MoneyInDecimalFormat
            TelephoneNumber
            Time
            DigitPairs
            PluralDigitPairs
            Int
            DurationDHM
            DurationHMS
            LowerUppercaseTransitionSplit
            NextWordOrNum
            StripPunctuation
            WholeWord
            AlphaWord
            CharacterNumber
            PluralCharacterNoPluralName
            PluralCharacter
            DateType
            Int2
            Reparse
        End Enum

        ''' <summary>
        ''' LCID this parser was requested for; GetParser and Load compare it exactly, so a regional
        ''' and a neutral request get separate instances.
        ''' </summary>
        Private Language As Integer
        ''' <summary>
        ''' Neutral culture LCID: the language itself when it is already neutral, otherwise its
        ''' parent culture, so fillVerbosityListbox can group regional variants under one key.
        ''' </summary>
        Private ParentLanguage As Integer
        ''' <summary>
        ''' Selects the folder from which the data file, the symbol tables and the system dictionary
        ''' are read.
        ''' </summary>
        Friend LocalizationLanguage As Integer

        ''' <summary>
        ''' Symbol-name source for UnicodeToWords, handleWord and number parts; it is created only
        ''' in Setup, so Parse relies on Setup having run, which Load always does before returning a
        ''' parser.
        ''' </summary>
        Private Table As UnicodeTable
        ''' <summary>
        ''' Read from the data file as a bare name and turned into a full path under the
        ''' localization folder in Setup; stays empty when the data gives none.
        ''' </summary>
        Private SystemSpeechDictionaryFilename As String
        ''' <summary>
        ''' Setup defaults it to the parser language name plus ".xml" and always places it under the
        ''' user folder.
        ''' </summary>
        Private UserSpeechDictionaryFilename As String
        Friend ParserLanguageName As String
        ''' <summary>
        ''' Consulted for whole words, for words with wrapping punctuation stripped, for word parts
        ''' and for number text, but only when dictionaryOn is set and not while spelling.
        ''' </summary>
        Friend Dictionary As SpeechDictionary
        ''' <summary>
        ''' Number expressions used when numbers are read as words; ParsePart tries them in
        ''' data-file order and takes the first whose match starts at or before the word's first
        ''' letter or digit.
        ''' </summary>
        Private numberMatches As New List(Of ParseEx)
        ''' <summary>
        ''' Number expressions used instead of numberMatches while spelling or when the digits
        ''' option is set.
        ''' </summary>
        Private digitsMatches As New List(Of ParseEx)
        ''' <summary>
        ''' Expressions for words that begin with a letter, tried in data-file order; Setup adds a
        ''' default AlphaWord entry only when the data supplied no entry of that type.
        ''' </summary>
        Private alphaMatches As New List(Of ParseEx)
        ''' <summary>
        ''' Helper expressions such as WholeWord, StripPunctuation, NextWordOrNum and
        ''' LowerUppercaseTransitionSplit; matchRegEx and matchesRegEx look only at the first entry
        ''' of each type.
        ''' </summary>
        Private RegExList As New List(Of ParseEx)
        ''' <summary>
        ''' Templates per construct type; an entry may hold text or redirect to another type's
        ''' template.
        ''' </summary>
        Private templates As New List(Of TemplateItem)

        ''' <summary>
        ''' Symbol tables named by SymbolTable sections, in file order; Setup reads each one, and
        ''' the verbosity listbox shows those that have a user-visible name.
        ''' </summary>
        Private TablesToLoad As New List(Of tableInfo)

        ''' <summary>
        ''' Output buffer reused by every Parse call on this instance; Parse clears it first, so the
        ''' string returned covers only that call, and two Parse calls on one instance cannot run at
        ''' the same time without mixing their text.
        ''' </summary>
        Private output As New clsOutput(ParserControl.Normal)
        ''' <summary>
        ''' Holds at most one pattern list per construct type, because addNumberPatternsList
        ''' replaces rather than appends.
        ''' </summary>
        Private patterns As New List(Of numberPatternsList)

        ''' <summary>
        ''' Decimal separator of the parser culture, taken from its number format in the
        ''' constructor.
        ''' </summary>
        Private decimalPoint As String

        ''' <summary>
        ''' Optional per-character replacements handed to the output buffer in Parse; clsOutput.map
        ''' applies them to every piece it appends.
        ''' </summary>
        Friend charMap As Dictionary(Of Char, String)

        ''' <summary>
        ''' Passed to the output buffer in Parse; when set, one leading punctuation character is
        ''' dropped from the first piece of output.
        ''' </summary>
        Friend RemoveLeadingProsody As Boolean

        ''' <summary>
        ''' Private-use characters stand in for parentheses inside substituted values, because
        ''' processBrackets deletes every "(" and ")" still in a template; they are turned back into
        ''' real parentheses right after that deletion.
        ''' </summary>
        Private Const leftParenProxy As Char = ChrW(&HFFF0)
        Private Const rightParenProxy As Char = ChrW(&HFFF1)

        ''' <summary>
        ''' Maps a type forced through ParserControl.specificType to the construct used for number
        ''' conversion; a forced type not listed here leaves the construct as None, and normal
        ''' number matching runs instead.
        ''' </summary>
        Private typeMap() As tmi = _
                {New tmi(enSpecificType.None, enConstructType.None), _
                New tmi(enSpecificType.DurationDHM, enConstructType.DurationDHM), _
                New tmi(enSpecificType.DurationHMS, enConstructType.DurationHMS), _
                New tmi(enSpecificType.Int, enConstructType.Int), _
                New tmi(enSpecificType.Money, enConstructType.Money), _
                New tmi(enSpecificType.Ordinal, enConstructType.Ordinal), _
                New tmi(enSpecificType.TelephoneNumber, enConstructType.TelephoneNumber), _
                New tmi(enSpecificType.Time, enConstructType.Time)}

        ''' <summary>
        ''' Characters that can carry prosody. The double quote and the hyphen appear in both
        ''' strings, so IsProsodic reports them as Either and UnicodeToWords decides their side by
        ''' position.
        ''' </summary>
        Private prosodicOpeningCharacters As String = """([{-"
        Private prosodicClosingCharacters As String = "!""),.:;?]}-"

        ''' <summary>
        ''' Pairs one enSpecificType with its construct type for typeMap lookups.
        ''' </summary>
        Private Structure tmi
            Public sp As enSpecificType
            Public ct As enConstructType
            Sub New(ByVal sp As enSpecificType, ByVal ct As enConstructType)
                Me.sp = sp
                Me.ct = ct
            End Sub
        End Structure

        ''' <summary>
        ''' Cache of loaded parsers shared by all instances; GetParser searches it by Language, and
        ''' Load removes entries for a language before adding the new one.
        ''' </summary>
        Friend Shared parsers As New List(Of Parser)

        ''' <summary>
        ''' Linear search by type; returns Nothing when no NumberData section defined that type,
        ''' which numberGroupToString takes as the cue to fall back to Int patterns.
        ''' </summary>
        Private Function findNumberPatternsList(ByVal type As enConstructType) As List(Of numberPattern)
            For Each p As numberPatternsList In patterns
                If p.Type = type Then Return p.PatternList
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A later NumberData section for the same type replaces the earlier list entirely instead
        ''' of merging with it.
        ''' </summary>
        Private Sub addNumberPatternsList(ByVal type As enConstructType, ByVal newList As List(Of numberPattern))
            For Each p As numberPatternsList In patterns
                If p.Type = type Then
                    p.PatternList = newList
                    Return
                End If
            Next
            patterns.Add(New numberPatternsList(type, newList))
        End Sub

        ''' <summary>
        ''' Derives the neutral parent LCID and the decimal separator from the culture; the
        ''' CultureInfo constructor throws for an unsupported LCID, which Load tests before it
        ''' constructs a parser.
        ''' </summary>
        Public Sub New(ByVal parserLanguage As Integer, ByVal localizationLanguage As Integer)
            Language = parserLanguage
            Dim cultInfo As New CultureInfo(parserLanguage)
            If cultInfo.IsNeutralCulture = True Then
                ParentLanguage = parserLanguage
            Else
                ParentLanguage = cultInfo.Parent.LCID
            End If

            LocalizationLanguage = localizationLanguage
            decimalPoint = cultInfo.NumberFormat.NumberDecimalSeparator
        End Sub

        ''' <summary>
        ''' Returns every match of the first RegExList entry with this type, or Nothing when that
        ''' entry finds nothing or no entry exists; later entries of the same type are never tried.
        ''' </summary>
        Private Function matchesRegEx(ByVal type As enConstructType, ByVal text As String) As System.Text.RegularExpressions.MatchCollection
            For Each rd As ParseEx In RegExList
                If rd.type = type Then
                    Dim matches As System.Text.RegularExpressions.MatchCollection = rd.reg.Matches(text)
                    If matches.Count >= 1 Then
                        Return matches
                    Else
                        Exit For
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' endIndex is inclusive and -1 means search to the end of the text; a failed match is
        ''' turned into Nothing so callers only need to test for Nothing.
        ''' </summary>
        Private Function matchRegEx(ByVal type As enConstructType, ByVal text As String, Optional ByVal startIndex As Integer = 0, Optional ByVal endIndex As Integer = -1) As System.Text.RegularExpressions.Match
            For Each rd As ParseEx In RegExList
                If rd.type = type Then
                    Dim m As System.Text.RegularExpressions.Match
                    If endIndex = -1 Then
                        m = rd.Match(text, startIndex)
                    Else
                        m = rd.Match(text, startIndex, endIndex)
                    End If
                    If m.Success Then
                        Return m
                    Else
                        Exit For
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Looks up the template for the construct type of a regular expression entry.
        ''' </summary>
        Private Function getTemplate(ByVal regData As ParseEx) As String
            Return getTemplate(regData.type)
        End Function

        ''' <summary>
        ''' Follows TemplateSameAs redirections recursively, so every chain has to end at a type
        ''' with its own text; returns Nothing when the type has no entry.
        ''' </summary>
        Private Function getTemplate(ByVal type As enConstructType) As String
            For Each tid As TemplateItem In templates
                If tid.type = type Then
                    If tid.redirectedType <> enConstructType.None Then
                        Return getTemplate(tid.redirectedType)
                    Else
                        Return tid.template
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' An empty template with no redirection removes an existing entry; otherwise an existing
        ''' entry is overwritten in place, and a new entry is added only when there is something to
        ''' store. The removal inside the loop is followed at once by Return, so the enumeration
        ''' never resumes over the changed list.
        ''' </summary>
        Private Sub addTemplate(ByVal type As enConstructType, ByVal template As String, ByVal templateSameAs As enConstructType)
            For Each tid As TemplateItem In templates
                If tid.type = type Then
                    If String.IsNullOrEmpty(template) AndAlso templateSameAs = enConstructType.None Then
                        templates.Remove(tid)
                    Else
                        tid.template = template
                        tid.redirectedType = templateSameAs
                    End If
                    Return
                End If
            Next
            If String.IsNullOrEmpty(template) = False OrElse templateSameAs <> enConstructType.None Then
                templates.Add(New TemplateItem(type, template, templateSameAs))
            End If
        End Sub

        ''' <summary>
        ''' Normalises the LCID to its neutral culture and lets each cached parser with that parent
        ''' fill the listbox; each instance call clears the listbox first, so when several parsers
        ''' match, the last one's tables are what remain listed.
        ''' </summary>
        Friend Shared Sub fillVerbosityListbox(ByVal listbox As Controls.ListBox, ByVal language As Integer, ByVal selectedVerbosity As enVerbosity)
            Dim ci As New CultureInfo(language)
            If ci.IsNeutralCulture = False Then language = ci.Parent.LCID

            For Each p As Parser In parsers
                If p.ParentLanguage = language Then p.fillVerbosityListbox(listbox, selectedVerbosity)
            Next
        End Sub

        ''' <summary>
        ''' Listbox items are the tableInfo objects added by fillVerbosityListbox, so the selected
        ''' item is cast back to read its verbosity; any other object makes DirectCast throw.
        ''' </summary>
        Friend Shared Function getSelectedVerbosity(ByVal selectedItem As Object) As enVerbosity
            Return DirectCast(selectedItem, tableInfo).verbosity
        End Function

        ''' <summary>
        ''' Lists only tables that have a user-visible name, selects the one whose verbosity equals
        ''' selectedVerbosity or else the first, and disables the listbox when nothing is listed;
        ''' BeginUpdate and EndUpdate keep it from redrawing per item.
        ''' </summary>
        Private Sub fillVerbosityListbox(ByVal listbox As Controls.ListBox, ByVal selectedVerbosity As enVerbosity)
            listbox.BeginUpdate()
            listbox.Items.Clear()
            listbox.SelectedIndex = -1

            For Each ti As tableInfo In TablesToLoad
                If String.IsNullOrEmpty(ti.userVerbosityName) = False Then
                    listbox.Items.Add(ti)
                    If ti.verbosity = selectedVerbosity Then listbox.SelectedItem = ti
                End If
            Next

            listbox.Enabled = listbox.Items.Count > 0
            If listbox.Enabled AndAlso listbox.SelectedIndex = -1 Then listbox.SelectedIndex = 0
            listbox.EndUpdate()
        End Sub

        ''' <summary>
        ''' Returns the cached parser whose Language equals the request unless forceReload is set;
        ''' Load may return Nothing when the culture or the data file is unavailable, so callers
        ''' must test the result.
        ''' </summary>
        Public Shared Function GetParser(ByVal parserLanguage As Integer, ByVal localizationLanguage As Integer, ByVal synthPath As String, ByVal forceReload As Boolean) As Parser
            If forceReload = False Then
                For Each p As Parser In parsers
                    If p.Language = parserLanguage Then Return p
                Next
            End If
            Return Load(parserLanguage, localizationLanguage, synthPath)
        End Function

        ''' <summary>
        ''' Callback from clsOutput.MarkWord: newpos and newlength locate a word's spoken text in
        ''' the output string, and oldlength is how many source characters produced it.
        ''' </summary>
        Public Delegate Sub WordMarker(ByVal newpos As Integer, ByVal newlength As Integer, ByVal oldlength As Integer)

        ''' <summary>
        ''' With DontParse the text comes back unchanged. Otherwise the control data is merged with
        ''' the defaults, the whole text is parsed into the shared buffer with word marking on, and
        ''' a Terminate piece appends any pause owed by the last piece.
        ''' </summary>
        Public Function Parse(ByVal text As String, ByVal pcd As ParserControl, ByVal defaultParserControlData As ParserControl, ByVal spellIndex As Integer, ByVal brlCuID As Pronto.BrailleCoding.BrailleCultureID, ByVal wordMarkerCallback As WordMarker) As String
            If pcd.verbosity = enVerbosity.DontParse Then
                Return text
            End If

            Dim pcdx As ParserControl
            ' ParserControl is compared with Is, so it is a reference type; the Normal instance
            ' stands for "use the defaults" and is replaced by them outright.
            If pcd Is ParserControl.Normal Then
                pcdx = defaultParserControlData
            Else
                pcdx = pcd
                ' pcdx refers to the caller's object, so these default values are written into
                ' that object as well.
                If pcdx.verbosity = enVerbosity.Normal Then pcdx.verbosity = defaultParserControlData.verbosity
                If pcdx.numbersOption = enNumbersOption.defaultOption Then pcdx.numbersOption = defaultParserControlData.numbersOption
            End If

            output.clear(pcdx, RemoveLeadingProsody, charMap, wordMarkerCallback)
            ' For empty text the end index is -1, so ParsePart consumes nothing and only the
            ' Terminate step runs.
            ParsePart(text, 0, text.Length - 1, pcdx, spellIndex, brlCuID, output, True)
            output.output("", enOutputType.Terminate)
            Return output.ToString()
        End Function

        ''' <summary>
        ''' Walks text from startIndex to the inclusive endIndex, one whole word per pass, and
        ''' returns the index just after the last character consumed. Each pass takes the first
        ''' handler that succeeds: dictionary entry, letter-word expression, braille run, number
        ''' expression, and finally symbol names for the rest of the word. Text between the current
        ''' position and the handled part, usually spaces, is spoken through UnicodeToWords first.
        ''' thisReg excludes one alpha expression so a span reparsed for its verbosity exception is
        ''' not caught by the same entry again.
        ''' </summary>
        Private Function ParsePart(ByVal text As String, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal parserControlData As ParserControl, ByVal spellIndex As Integer, ByVal brlCuID As Pronto.BrailleCoding.BrailleCultureID, ByVal op As clsOutput, Optional ByVal markWords As Boolean = False, Optional ByVal thisReg As ParseEx = Nothing) As Integer
            Dim spelling As Boolean = parserControlData.IsSpelling
            Dim i As Integer = startIndex

            While i <= endIndex
                Dim handled As Boolean = False
                Dim wholeWordStartIndex As Integer = i
                Dim lastWordIndex As Integer = i
                Dim matchWholeWord As System.Text.RegularExpressions.Match
                ' The default WholeWord expression is "\S+", so a word is a run of non-space
                ' characters, searched only inside the range.
                matchWholeWord = matchRegEx(enConstructType.WholeWord, text, i, endIndex)

                ' No word left: the remaining range, typically trailing spaces, becomes symbol
                ' names without dictionary lookup, and moving i past endIndex ends the loop.
                If matchWholeWord Is Nothing Then
                    UnicodeToWords(text, i, endIndex, spellIndex, parserControlData, op, brlCuID, False)
                    i = endIndex + 1
                    handled = True
                Else
                    lastWordIndex = matchWholeWord.Index + matchWholeWord.Length - 1
                End If

                ' Dictionary entries are skipped while spelling; when an entry is found, the text
                ' from i up to the word is spoken before it.
                If handled = False AndAlso spelling = False AndAlso parserControlData.dictionaryOn Then
                    Dim s As String
                    s = Dictionary.lookup(matchWholeWord.Value)
                    If s <> "" Then
                        UnicodeToWords(text, i, matchWholeWord.Index - 1, spellIndex, parserControlData, op, brlCuID)
                        op.output(s, enOutputType.DictionaryEntry)
                        i = lastWordIndex + 1
                        handled = True
                    Else
                        Dim stripped As System.Text.RegularExpressions.Match
                        ' StripPunctuation picks the inner part of a word wrapped in punctuation.
                        ' For "(hello)" the default expression matches "hello" at offset 1: "(" is
                        ' spoken as a symbol, the entry for "hello" follows, and i lands on ")" so
                        ' the next pass speaks it.
                        stripped = matchRegEx(enConstructType.StripPunctuation, matchWholeWord.Value)
                        If Not stripped Is Nothing Then
                            s = Dictionary.lookup(stripped.Value)
                            If s <> "" Then
                                UnicodeToWords(text, i, matchWholeWord.Index + stripped.Index - 1, spellIndex, parserControlData, op, brlCuID)
                                op.output(s, enOutputType.DictionaryEntry)
                                i = matchWholeWord.Index + stripped.Index + stripped.Length
                                handled = True
                            End If
                        End If
                    End If
                End If

                If handled = False Then
                    Dim numm As System.Text.RegularExpressions.Match
                    ' Finds the first letter or digit in the rest of this word; with the default
                    ' expression that is a letter or digit below U+0100 or a braille pattern. No
                    ' hit leaves the whole word to the symbol-name fallback at the end of the
                    ' pass.
                    numm = matchRegEx(enConstructType.NextWordOrNum, text, i, lastWordIndex)
                    If Not numm Is Nothing Then
                        Dim character As Char = text.Chars(numm.Index)
                        ' A leading letter sends the word to the alpha expressions.
                        If Char.IsLetter(character) Then
                            Dim noAlpha As System.Text.RegularExpressions.Match = Nothing
                            Dim regData As ParseEx = Nothing
                            ' A candidate is skipped when it is the excluded entry, when it has a
                            ' verbosity restriction different from the current verbosity, or when
                            ' it has a verbosity exception while spelling.
                            For Each regData In alphaMatches
                                If regData Is thisReg = False Then
                                    If regData.VerbosityRestriction <> enVerbosity.None AndAlso regData.VerbosityRestriction <> parserControlData.verbosity Then Continue For
                                    If regData.verbosityException <> enVerbosity.None AndAlso spelling Then Continue For
                                    Dim extent As Integer
                                    ' The extent sets how far a match may reach: -1 means to the
                                    ' end of the range, 0 to the end of the current word, and a
                                    ' positive N means N characters from the word's start, capped
                                    ' at endIndex.
                                    If regData.extent = -1 Then
                                        extent = endIndex
                                    ElseIf regData.extent = 0 Then
                                        extent = lastWordIndex
                                    Else
                                        extent = matchWholeWord.Index + regData.extent - 1
                                        If extent > endIndex Then extent = endIndex
                                    End If
                                    noAlpha = regData.Match(text, i, extent)
                                    ' A match must start no later than the first letter found; if
                                    ' its lowercased text is listed in csvExceptions, the loop
                                    ' moves on to the next candidate instead of stopping.
                                    If noAlpha.Success AndAlso noAlpha.Index <= numm.Index Then
                                        Dim go As Boolean = False
                                        If String.IsNullOrEmpty(regData.csvExceptions) = False Then
                                            Dim num As String = noAlpha.Value.ToLower()
                                            For Each ex As String In regData.csvExceptions.Split(","c)
                                                ex = ex.Trim()
                                                If ex = num Then
                                                    go = True
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        If go = False Then Exit For
                                    End If
                                End If
                            Next
                            ' noAlpha and regData hold whatever the loop stopped on, or the last
                            ' candidate tried when the loop ran to its end.
                            If Not noAlpha Is Nothing AndAlso noAlpha.Success Then
                                UnicodeToWords(text, i, noAlpha.Index - 1, spellIndex, parserControlData, op, brlCuID)
                                ' An entry with a verbosity exception reparses just the matched
                                ' span with a cloned control at that verbosity, excluding this
                                ' entry, and continues from the index that call returns.
                                If regData.verbosityException <> enVerbosity.None Then
                                    Dim pcd As ParserControl = parserControlData.clone
                                    pcd.verbosity = regData.verbosityException
                                    i = ParsePart(text, noAlpha.Index, noAlpha.Index + noAlpha.Length - 1, pcd, spellIndex, brlCuID, op, False, regData)
                                    handled = True
                                Else
                                    ' The lookup flag is set only when the match is a part of the
                                    ' word, because the whole word was already looked up above,
                                    ' and never while spelling.
                                    handled = handleWord(noAlpha, regData, text, spellIndex, parserControlData, noAlpha.Value <> matchWholeWord.Value AndAlso spelling = False, op)
                                    i = noAlpha.Index + noAlpha.Length
                                End If
                            End If

                        ElseIf &H2800 <= Convert.ToInt32(character) AndAlso Convert.ToInt32(character) <= &H28FF Then
                            ' Braille pattern characters (U+2800 to U+28FF): the preceding text is
                            ' spoken, then handleBraille consumes the braille run and returns the
                            ' next index.
                            UnicodeToWords(text, i, numm.Index - 1, spellIndex, parserControlData, op, brlCuID)
                            i = handleBraille(text, numm.Index, spellIndex, parserControlData, brlCuID, op)
                            handled = True
                        Else
                            Dim foundNumber As Boolean = False
                            Dim uword As String = Nothing
                            Dim sInd As Integer
                            Dim eInd As Integer
                            Dim ct As enConstructType = enConstructType.None
                            ' A forced specific type treats the entire range as one construct of
                            ' that type, with the whole text string as its value and the range
                            ' bounds as its span.
                            If parserControlData.specificType <> enSpecificType.None Then
                                foundNumber = True
                                uword = text
                                sInd = startIndex
                                eInd = endIndex
                                For Each itm As tmi In typeMap
                                    If itm.sp = parserControlData.specificType Then
                                        ct = itm.ct
                                        Exit For
                                    End If
                                Next
                            End If
                            If ct = enConstructType.None Then
                                Dim numParsers As List(Of ParseEx)
                                ' Spelling or the digits option switches the candidates to
                                ' digitsMatches.
                                If spelling OrElse parserControlData.numbersOption = enNumbersOption.digits Then
                                    numParsers = digitsMatches
                                Else
                                    numParsers = numberMatches
                                End If

                                Dim noNumber As System.Text.RegularExpressions.Match = Nothing
                                Dim regData As ParseEx = Nothing
                                For Each regData In numParsers
                                    Dim extent As Integer
                                    If regData.extent = -1 Then
                                        extent = endIndex
                                    ElseIf regData.extent = 0 Then
                                        extent = lastWordIndex
                                    Else
                                        ' Unlike the alpha expressions, a positive extent here
                                        ' counts from i rather than from the word's start.
                                        extent = i + regData.extent - 1
                                        If extent > endIndex Then extent = endIndex
                                    End If
                                    noNumber = regData.Match(text, i, extent)
                                    ' The first expression whose match starts at or before the
                                    ' first letter or digit wins; list order in the data file is
                                    ' therefore priority order.
                                    If noNumber.Success AndAlso noNumber.Index <= numm.Index Then Exit For
                                Next
                                If Not noNumber Is Nothing AndAlso noNumber.Success Then
                                    foundNumber = True
                                    sInd = noNumber.Index
                                    eInd = noNumber.Index + noNumber.Length - 1
                                    ct = regData.type
                                    ' A key is a Match.Result replacement pattern that rebuilds
                                    ' the value from the match's groups; without one the matched
                                    ' text is used as it is.
                                    If regData.key Is Nothing Then
                                        uword = noNumber.Value
                                    Else
                                        uword = noNumber.Result(regData.key)
                                    End If
                                    ' Each character in removeSep is deleted from the value, so a
                                    ' removeSep of "," turns "1,234" into "1234" before
                                    ' conversion.
                                    Dim rs As String = regData.removeSep
                                    If rs Is Nothing = False Then
                                        For Each rc As Char In rs
                                            uword = uword.Replace(rc, "")
                                        Next
                                    End If
                                    UnicodeToWords(text, i, sInd - 1, spellIndex, parserControlData, op, brlCuID)
                                    Dim lookup As String = ""
                                    ' A number that is only part of its word may have its own
                                    ' dictionary entry; it is checked only when reading numbers as
                                    ' words with the dictionary on and not spelling.
                                    If spelling = False AndAlso noNumber.Value <> matchWholeWord.Value AndAlso parserControlData.numbersOption = enNumbersOption.words AndAlso _
                                        parserControlData.dictionaryOn = True Then
                                        lookup = Dictionary.lookup(noNumber.Value)
                                    End If
                                    If lookup <> "" Then
                                        op.output(lookup, enOutputType.DictionaryEntry)
                                        i = eInd + 1
                                        handled = True
                                    End If
                                End If
                            End If

                            If foundNumber Then
                                If handled = False Then
                                    ' When one position is being spelled, only the character at
                                    ' spellIndex is spoken, and only if it falls inside the
                                    ' number: a digit is reparsed on its own, anything else gets
                                    ' its number-symbol name.
                                    If spellIndex >= 0 Then
                                        If spellIndex >= sInd AndAlso spellIndex <= eInd Then
                                            If Char.IsDigit(text.Chars(spellIndex)) Then
                                                ParsePart(text, spellIndex, spellIndex, parserControlData, -1, Nothing, op)
                                            Else
                                                op.output(Table.GetName(text.Chars(spellIndex), enVerbosity.NumberSymbol), enOutputType.NumberPart)
                                            End If
                                        End If
                                    Else
                                        ' Otherwise the value is spoken in full through
                                        ' NumberToWords with the matched construct type.
                                        NumberToWords(uword, ct, parserControlData, op)
                                    End If
                                    handled = True
                                    i = eInd + 1
                                End If
                            End If
                        End If
                    End If
                End If

                ' Nothing handled the word: the text from i to the end of the word is spoken as
                ' symbol names without dictionary lookup.
                If handled = False Then
                    UnicodeToWords(text, i, matchWholeWord.Index + matchWholeWord.Length - 1, spellIndex, parserControlData, op, brlCuID, False)
                    i = matchWholeWord.Index + matchWholeWord.Length
                End If

                ' Reports to the callback how many source characters this pass consumed, counting
                ' the spaces before the word; only the top-level call from Parse sets markWords.
                If markWords = True Then op.MarkWord(i - wholeWordStartIndex)
            End While

            Return i
        End Function

        ''' <summary>
        ''' Consumes a run of braille cells and spaces starting at index and returns the index just
        ''' past it. While spelling, or without a braille culture, cells are spelled one at a time,
        ''' or only the cell at spellIndex; otherwise the run is passed to
        ''' BrailleServices.Decontract and the returned text is parsed like ordinary text.
        ''' </summary>
        Private Function handleBraille(ByVal text As String, ByVal index As Integer, ByVal spellIndex As Integer, ByVal parserControlData As ParserControl, ByVal brlCuID As Pronto.BrailleCoding.BrailleCultureID, ByVal op As clsOutput) As Integer
            Dim start As Integer = index
            Dim endIndex As Integer = index
            While endIndex < text.Length AndAlso (Pronto.BrailleCoding.BrailleServices.isBrailleUnicode(text.Chars(endIndex)) OrElse text.Chars(endIndex) = " ")
                endIndex += 1
            End While

            If parserControlData.IsSpelling OrElse brlCuID Is Nothing Then
                Dim c As String
                If spellIndex >= start AndAlso spellIndex < endIndex Then
                    c = Pronto.BrailleCoding.BrailleServices.SpellBraille(text, brlCuID, spellIndex, 0)
                    ' A one-character result under SpellExpanded is reparsed so it receives its
                    ' expanded spelling; a Nothing result falls back to the speaker system's
                    ' spelling text for the raw cell.
                    If Not c Is Nothing AndAlso parserControlData.verbosity = enVerbosity.SpellExpanded AndAlso c.Length = 1 Then
                        ParsePart(c, 0, 0, parserControlData, -1, brlCuID, op)
                    ElseIf c Is Nothing Then
                        op.output(Audio.SpeakerSystem.GetSpellText(text.Chars(spellIndex), 3), enOutputType.Spell)
                    Else
                        op.output(c, enOutputType.Spell)
                    End If
                ElseIf spellIndex < 0 Then
                    Dim k As Integer
                    ' With no spell position every cell in the run is spelled; single letters go
                    ' through ParsePart so they are named the same way as typed letters.
                    For k = start To endIndex - 1
                        c = Pronto.BrailleCoding.BrailleServices.SpellBraille(text, brlCuID, k, 0)
                        If Not c Is Nothing AndAlso c.Length = 1 AndAlso Char.IsLetter(c.Chars(0)) Then
                            ParsePart(c.ToString(), 0, 0, parserControlData, -1, Nothing, op)
                        ElseIf c Is Nothing Then
                            op.output(Audio.SpeakerSystem.GetSpellText(text.Chars(k), 3), enOutputType.Spell)
                        Else
                            op.output(c, enOutputType.Spell)
                        End If
                    Next
                Else
                    ' spellIndex lies outside this run, so nothing is spoken and the run is simply
                    ' skipped.
                    Return endIndex
                End If
            Else
                Dim uni As String = Pronto.BrailleCoding.BrailleServices.Decontract( _
                    Pronto.BrailleCoding.enBraillePurposes.forReading, text.Substring(start, endIndex - start), brlCuID)
                ParsePart(uni, 0, uni.Length - 1, parserControlData, -1, Nothing, op)
            End If
            Return endIndex
        End Function

        ''' <summary>
        ''' Speaks a matched letter word and always returns True. While spelling it names each
        ''' character, or only the one at spellIndex; otherwise it tries a dictionary entry, then
        ''' splits the word where LowerUppercaseTransitionSplit finds parts, looking each part up,
        ''' and finally outputs the text itself.
        ''' </summary>
        Private Function handleWord(ByVal m As System.Text.RegularExpressions.Match, ByVal regData As ParseEx, ByVal text As String, ByVal spellIndex As Integer, ByVal parserControlData As ParserControl, ByVal lookup As Boolean, ByVal op As clsOutput) As Boolean
            If parserControlData.IsSpelling Then
                Dim s As String = m.Value
                ' A spell position outside the match produces no output, but returning True still
                ' lets the caller move past the word.
                If spellIndex >= 0 Then
                    If spellIndex >= m.Index AndAlso spellIndex < m.Index + m.Length Then
                        s = text.Chars(spellIndex)
                    Else
                        Return True
                    End If
                End If
                For Each c As Char In s
                    If parserControlData.verbosity = enVerbosity.SpellNoCase Then c = Char.ToLower(c)
                    Dim spellVal As String = ""
                    ' The SpellExpanded name is tried first, and the plain Spell name is the
                    ' fallback when it is empty; SpellNoCase lowercases the character first.
                    If parserControlData.verbosity = enVerbosity.SpellExpanded Then
                        spellVal = Table.GetName(c, enVerbosity.SpellExpanded)
                    End If
                    If spellVal = "" Then
                        spellVal = Table.GetName(c, enVerbosity.Spell)
                    End If
                    op.output(spellVal, enOutputType.Spell)
                Next
                Return True
            End If

            If lookup AndAlso parserControlData.dictionaryOn Then
                Dim s As String = Dictionary.lookup(m.Value)
                If s <> "" Then
                    op.output(s, enOutputType.DictionaryEntry)
                    Return True
                End If
            End If

            Dim matches As System.Text.RegularExpressions.MatchCollection = matchesRegEx(enConstructType.LowerUppercaseTransitionSplit, m.Value)
            ' Splitting applies only when the expression yields more than one part; a spacing
            ' piece goes between parts, except before an empty part, and each part may be replaced
            ' by its own dictionary entry.
            If matches IsNot Nothing AndAlso matches.Count > 1 Then
                Dim noSpaceBefore As Boolean = True
                For Each ma As System.Text.RegularExpressions.Match In matches
                    If noSpaceBefore = False AndAlso ma.Value <> "" Then op.output(" ", enOutputType.Spacing)
                    noSpaceBefore = False
                    If matches.Count > 1 AndAlso parserControlData.dictionaryOn Then
                        Dim s As String = Dictionary.lookup(ma.Value)
                        If s <> "" Then
                            op.output(s, enOutputType.DictionaryEntry)
                            Continue For
                        End If
                    End If
                    op.output(ma.Value, enOutputType.Text)
                Next
                Return True
            Else
                op.output(m.Value, enOutputType.Text)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Deletes the inclusive span from opening to closing, then also deletes a parenthesised
        ''' group directly after it and one directly before it, so text tied to a dropped block goes
        ''' with it. For "one_x_(s) two" with the span 3 to 5, the token is removed, "(s)" now
        ''' starts at 3 and is removed too, giving "one two".
        ''' </summary>
        Private Function removeBraceOrToken(ByVal text As String, ByVal opening As Integer, ByVal closing As Integer) As String
            text = text.Remove(opening, closing - opening + 1)
            If opening < text.Length - 1 AndAlso text.Chars(opening) = "(" Then
                closing = text.IndexOf(")"c, opening)
                ' A "(" without a later ")" removes everything through the end of the text.
                If closing = -1 Then closing = text.Length - 1
                text = text.Remove(opening, closing - opening + 1)
            End If
            If opening > 0 AndAlso text.Chars(opening - 1) = ")" Then
                closing = opening - 1
                opening = text.LastIndexOf("("c, closing)
                ' A ")" with no "(" before it removes everything from the start.
                If opening = -1 Then opening = 0
                text = text.Remove(opening, closing - opening + 1)
            End If
            Return text
        End Function

        ''' <summary>
        ''' Replaces every occurrence of token with the trimmed value and, unless ignoreBraces is
        ''' set, removes the braces of the block around the first occurrence so processBrackets
        ''' keeps that block. An empty token, an empty value or an absent token leaves the template
        ''' untouched, so its block stays braced and is dropped later. Example: "{_h_ hundred}" with
        ''' "_h_" and "two" becomes "two hundred".
        ''' </summary>
        Private Function templateSub(ByVal template As String, ByVal token As String, ByVal value As String, Optional ByVal ignoreBraces As Boolean = False) As String
            If String.IsNullOrEmpty(token) OrElse String.IsNullOrEmpty(value) Then Return template
            Dim index As Integer = template.IndexOf(token)
            If index = -1 Then Return template

            value = value.Trim()
            value = value.Replace("("c, leftParenProxy).Replace(")"c, rightParenProxy)

            If ignoreBraces = False Then
                ' The nearest brace before and the nearest brace after the token decide whether it
                ' sits inside a block: a "}" before it or a "{" after it means it does not.
                Dim index1 As Integer = template.LastIndexOfAny("{}".ToCharArray(), index)
                Dim index2 As Integer = template.IndexOfAny("{}".ToCharArray(), index)

                If index1 <> -1 AndAlso template.Chars(index1) = "}" Then index1 = -1
                If index2 <> -1 AndAlso template.Chars(index2) = "{" Then index2 = -1
                If index1 = -1 Xor index2 = -1 Then
                    If index1 = -1 Then index1 = 0
                    If index2 = -1 Then index2 = template.Length - 1
                End If
                ' The later brace is removed first so the earlier index stays valid.
                If index1 <> -1 Then template = template.Remove(index2, 1).Remove(index1, 1)
            End If

            Return template.Replace(token, value)
        End Function

        ''' <summary>
        ''' Cleans a filled template in two stages. First every "{...}" block and every "_..._"
        ''' token still present is removed, together with any parenthesised group attached to it;
        ''' then the remaining parentheses are deleted and the proxy characters become real
        ''' parentheses. Next "[...]" spans are dropped when they start the whole result or end the
        ''' string, and leftover square brackets are removed so their inner text stays.
        ''' currentLength is the length of words produced before this piece.
        ''' </summary>
        Private Function processBrackets(ByVal ip As String, Optional ByVal currentLength As Integer = 0) As String
            Dim t As Integer
            Dim opening As Integer
            Dim closing As Integer

            'process {}
            Do
                ' The first "{" or "_" decides the kind of span: a brace block closes at the first
                ' "}", a token at the next "_".
                t = ip.IndexOfAny("{_".ToCharArray())
                If t = -1 OrElse ip.Chars(t) = "{" Then
                    closing = ip.IndexOf("}"c)
                ElseIf t < ip.Length - 1 Then
                    closing = ip.IndexOf("_", t + 1)
                Else
                    closing = t
                End If

                ' A stray closing mark with no opening removes from the start; an unclosed opening
                ' removes to the end; the loop stops only when neither kind of mark remains.
                If t = -1 Then
                    If closing = -1 Then Exit Do
                    t = 0
                ElseIf closing = -1 Then
                    closing = ip.Length - 1
                ElseIf t > closing Then
                    t = 0
                End If
                ip = removeBraceOrToken(ip, t, closing)
            Loop

            ip = ip.Replace(")", "").Replace("(", "")
            ip = ip.Replace(leftParenProxy, "("c).Replace(rightParenProxy, ")"c)

            'process []
            Dim noSubstitution As Boolean
            ' Repeats while a pass removed something, because removing one span can bring another
            ' to an edge.
            Do
                noSubstitution = False
                Dim i As Integer = 0
                ' Inner pass over the string; spans in the middle are kept by moving i past them.
                Do While i < ip.Length
                    opening = ip.IndexOf("["c, i)
                    closing = ip.IndexOf("]"c, i)
                    If opening = -1 Then
                        If closing = -1 Then Exit Do
                        opening = 0
                    ElseIf closing = -1 Then
                        closing = ip.Length - 1
                    ElseIf opening > closing Then
                        opening = 0
                    End If
                    ' A span at the very start is removed only when nothing was produced before
                    ' this piece, and a span ending at the last character is always removed.
                    ' Example: "[and ]five" becomes "five" when currentLength is 0, but "and five"
                    ' once earlier words exist.
                    If opening = 0 AndAlso currentLength = 0 Then
                    ElseIf closing < ip.Length - 1 Then
                        i = closing + 1
                        Continue Do
                    End If
                    ip = ip.Remove(opening, closing - opening + 1)
                    noSubstitution = True
                Loop
            Loop While noSubstitution

            ' Brackets of kept spans are removed, leaving their text.
            ip = ip.Replace("[", "")
            ip = ip.Replace("]", "")

            Return ip
        End Function

        ''' <summary>
        ''' The pattern that matched and its extracted value; value is Nothing when no pattern
        ''' matched.
        ''' </summary>
        Private Structure scanResult
            Public np As numberPattern
            Public value As String
        End Structure

        ''' <summary>
        ''' Tries the patterns in order and returns the first non-Nothing value. An entry with a
        ''' type but no pattern includes another type's list: without a token the included result is
        ''' taken whole, with a token only its value is taken so this entry's token and template
        ''' apply. number and matchIndex are ByRef because a successful Match can cut characters
        ''' from number and moves matchIndex.
        ''' </summary>
        Private Function scanPatterns(ByRef number As String, ByVal type As enConstructType, ByRef matchIndex As Integer, ByVal patterns As List(Of numberPattern)) As scanResult
            Dim result As scanResult

            result.value = Nothing
            result.np = Nothing

            ' A type with no pattern list yields no match.
            If patterns Is Nothing Then Return result

            For Each result.np In patterns
                If result.np.pattern Is Nothing AndAlso result.np.type <> enConstructType.None Then
                    'this is either a recursive call to scanPatterns or an include of numberPattern
                    If String.IsNullOrEmpty(result.np.token) = True Then
                        'recursively call scanPatterns
                        result = scanPatterns(number, type, matchIndex, findNumberPatternsList(result.np.type))
                    Else
                        result.value = scanPatterns(number, type, matchIndex, findNumberPatternsList(result.np.type)).value
                    End If

                Else
                    result.value = result.np.Match(number, type, matchIndex, Me)
                End If
                If Not result.value Is Nothing Then Exit For
            Next

            Return result
        End Function

        ''' <summary>
        ''' Converts one reversed digit string into words, scanning from the highest index, the
        ''' leading digit of the original number. Each step asks scanPatterns for a value at
        ''' matchIndex; a value starting with a digit is a sub-group converted recursively with the
        ''' pattern's type, scale token and template, and other values are substituted into the
        ''' template or appended. A template copy is flushed into words once its token comes round
        ''' again or its pattern accumulates, and parentToken and parentValue, the caller's scale
        ''' token and factor, are filled into a copy that received a value.
        ''' </summary>
        Private Function numberGroupToString(ByVal number As String, ByVal type As enConstructType, ByVal verbosity As ParserControl, Optional ByVal parentToken As String = Nothing, Optional ByVal parentValue As String = Nothing, Optional ByVal words As String = "", Optional ByVal parentTemplate As String = Nothing) As String
            Dim patterns As List(Of numberPattern) = findNumberPatternsList(type)
            If patterns Is Nothing Then patterns = findNumberPatternsList(enConstructType.Int)   'default to int patterns if patterns for this type have not been defined

            ' A pattern's own template overrides the type's template for this group; an empty
            ' result becomes "" so string searches on it work.
            Dim template As String = parentTemplate
            If String.IsNullOrEmpty(parentTemplate) Then
                template = getTemplate(type)
                If template Is Nothing Then template = ""
            End If

            Dim currentHasValue As Boolean = False
            Dim accumulated As Boolean = False
            Dim tempword As String = template

            Dim matchIndex As Integer = number.Length - 1
            While matchIndex >= 0
                Dim sr As scanResult = scanPatterns(number, type, matchIndex, patterns)

                If Not sr.value Is Nothing Then
                    ' A value that starts with a digit is a digit group that still needs its own
                    ' conversion.
                    If sr.value.Length > 0 AndAlso Char.IsDigit(sr.value.Chars(0)) Then
                        Dim withintype As enConstructType = sr.np.type
                        ' Pattern entries without a type convert their groups as Int.
                        If withintype = enConstructType.None Then withintype = enConstructType.Int

                        Dim pfx As String
                        ' Once a pattern has accumulated, the words built so far are passed down
                        ' as the recursion's starting words.
                        If accumulated = False Then
                            pfx = ""
                            accumulated = sr.np.accumulate
                        Else
                            pfx = words
                        End If

                        ' Restores reading order before handing the group to ParsePart with a
                        ' fresh buffer, since ParsePart expects text as written.
                        If withintype = enConstructType.Reparse Then
                            Dim output As New clsOutput(verbosity)
                            'Returns to ParsePart
                            Dim ca() As Char = sr.value.ToCharArray()
                            System.Array.Reverse(ca)
                            ParsePart(New String(ca), 0, sr.value.Length - 1, verbosity, -1, Nothing, output)
                            sr.value = output.ToString
                        Else
                            sr.value = numberGroupToString(sr.value, withintype, verbosity, sr.np.scaleToken, sr.np.scaleFactor, pfx, sr.np.template)
                        End If
                    ElseIf sr.value.Length = 1 AndAlso Not Char.IsLetter(sr.value.Chars(0)) Then
                        ' A single non-letter character is replaced by its symbol name.
                        Dim output As New clsOutput(verbosity)
                        UnicodeToWords(sr.value, 0, 0, -1, verbosity, output)
                        sr.value = output.ToString
                    End If

                    'if there is no token to replace in the template
                    'then simply append the value
                    If String.IsNullOrEmpty(sr.np.token) Then
                        words += sr.value
                    Else
                        ' The token was already filled in this template copy, so the copy is
                        ' complete: the parent scale token is filled, the copy is cleaned and
                        ' appended to words, and a new copy starts.
                        If tempword.IndexOf(sr.np.token) = -1 AndAlso template.IndexOf(sr.np.token) <> -1 Then
                            If currentHasValue AndAlso parentToken IsNot Nothing Then
                                tempword = templateSub(tempword, parentToken, parentValue)
                            End If
                            tempword = processBrackets(tempword, words.Length)
                            words += tempword
                            tempword = template
                            currentHasValue = False
                        End If

                        tempword = templateSub(tempword, sr.np.token, sr.value)
                        ' The scale token is filled only for a non-empty value, so an empty group
                        ' leaves it in place for processBrackets to drop.
                        If String.IsNullOrEmpty(sr.np.scaleToken) = False AndAlso String.IsNullOrEmpty(sr.value) = False Then
                            tempword = templateSub(tempword, sr.np.scaleToken, sr.np.scaleFactor)
                        End If
                        If sr.value <> "" Then currentHasValue = True

                        ' An accumulating pattern flushes its copy immediately, and from then on
                        ' the final copy is added after words instead of standing alone.
                        If sr.np.accumulate Then
                            If currentHasValue AndAlso parentToken IsNot Nothing Then
                                tempword = templateSub(tempword, parentToken, parentValue)
                            End If
                            tempword = processBrackets(tempword, words.Length)
                            words += tempword
                            tempword = template
                            currentHasValue = False
                            accumulated = True
                        End If
                    End If
                Else
                    If matchIndex = number.Length - 1 AndAlso type <> enConstructType.Digits AndAlso Char.IsDigit(number.Chars(matchIndex)) Then
                        'if the last character is a digit and it's not supposed to be then use
                        'less strict digits patterns
                        type = enConstructType.Digits
                        patterns = findNumberPatternsList(enConstructType.Digits)
                        template = getTemplate(enConstructType.Digits)
                        tempword = template
                    Else
                        ' Any unmatched character that does not trigger the Digits retry is
                        ' skipped one position at a time; the retry itself keeps matchIndex so
                        ' Digits patterns get the same leading character.
                        matchIndex -= 1
                    End If
                End If
            End While

            ' Finishes the last template copy.
            If currentHasValue AndAlso String.IsNullOrEmpty(parentToken) = False Then tempword = templateSub(tempword, parentToken, parentValue)
            tempword = processBrackets(tempword, words.Length)
            ' words is included only when a pattern accumulated or there is no template; otherwise
            ' the filled template copy alone is returned.
            If accumulated OrElse String.IsNullOrEmpty(template) Then tempword = words + tempword
            Return tempword
        End Function

        ''' <summary>
        ''' Reverses the value so index 0 holds the last digit, matching the reversed patterns, and
        ''' outputs the converted text; "42" is converted as "24". Multi-character Digits and
        ''' NumberAsDigits results are output as Digits, so clsOutput puts a digit pause after them
        ''' when pauses are allowed.
        ''' </summary>
        Private Sub NumberToWords(ByVal value As String, ByVal type As enConstructType, ByVal verbosity As ParserControl, ByVal op As clsOutput)
            Dim outputType As enOutputType
            Dim ca() As Char = value.ToCharArray()
            System.Array.Reverse(ca)
            value = New String(ca)

            If (type = enConstructType.Digits OrElse type = enConstructType.NumberAsDigits) AndAlso value.Length > 1 Then
                outputType = enOutputType.Digits
            Else
                outputType = enOutputType.NumberAsWords
            End If

            op.output(numberGroupToString(value, type, verbosity), outputType)
        End Sub

        ''' <summary>
        ''' Kind of each output piece; clsOutput uses the previous and the current kind to choose a
        ''' space, a pause or no separator.
        ''' </summary>
        Private Enum enOutputType
            None = 0
            NumberAsWords
            NumberPart
            Digits
            SymbolName
            Text
            Spell
            DictionaryEntry
            Prosody
            Spacing
            Terminate
        End Enum

        ''' <summary>
        ''' Whether a punctuation character opens, closes, or may do either.
        ''' </summary>
        Friend Enum enProsodicPosition
            None = 0
            Opening
            Closing
            Either
        End Enum

        ''' <summary>
        ''' Example: "(" is Opening, "." is Closing, the double quote and "-" are Either, and
        ''' letters are None.
        ''' </summary>
        Private Function IsProsodic(ByVal c As Char) As enProsodicPosition
            Dim hasOpening As Boolean = prosodicOpeningCharacters.IndexOf(c) <> -1
            Dim hasClosing As Boolean = prosodicClosingCharacters.IndexOf(c) <> -1
            If hasOpening And hasClosing = False Then Return enProsodicPosition.Opening
            If hasClosing And hasOpening = False Then Return enProsodicPosition.Closing
            If hasOpening And hasClosing Then Return enProsodicPosition.Either
            Return enProsodicPosition.None
        End Function

        ''' <summary>
        ''' Speaks a range as symbol names from the table. With a spell position only that character
        ''' is named, if it lies in the range. Otherwise runs of one character are named once with
        ''' their count, and when pauses are allowed, opening punctuation and closing punctuation
        ''' inside the first word are held back and emitted before the next ordinary character, as
        ''' raw characters for prosody plus their names.
        ''' </summary>
        Private Sub UnicodeToWords(ByVal text As String, ByVal startIndex As Integer, ByVal lastIndex As Integer, ByVal spellIndex As Integer, ByVal parserControlData As ParserControl, ByVal op As clsOutput, Optional ByVal brlCuID As Pronto.BrailleCoding.BrailleCultureID = Nothing, Optional ByVal dictLookup As Boolean = True)
            If spellIndex >= 0 Then
                If spellIndex >= startIndex AndAlso spellIndex <= lastIndex Then
                    Dim prosodic As enProsodicPosition = enProsodicPosition.None
                    op.output(Table.GetName(text, spellIndex, parserControlData.verbosity, prosodic, 1, Dictionary), enOutputType.SymbolName)
                End If
            Else
                Dim openingProsody As String = ""
                Dim closingProsody As String = ""
                Dim inFirstWord As Boolean = True
                Dim closingOutput As New clsOutput(parserControlData)
                Dim openingOutput As New clsOutput(parserControlData)

                For index As Integer = startIndex To lastIndex
                    Dim ch As Char = text.Chars(index)
                    Dim count As Integer = 1
                    ' A run of equal characters is named once: "---" gives one name with count 3,
                    ' and index moves to the last of them.
                    While index < lastIndex AndAlso text.Chars(index + 1) = ch
                        index += 1
                        count += 1
                    End While

                    Dim position As enProsodicPosition = IsProsodic(ch)
                    Dim name As String = Table.GetName(text, index, parserControlData.verbosity, position, count, Dictionary)

                    If parserControlData.allowPauses Then
                        ' An Either character counts as opening at index 0 of the text or after
                        ' the first whitespace in this range, and as closing before that.
                        If position = enProsodicPosition.Either Then
                            If index = 0 OrElse inFirstWord = False Then
                                position = enProsodicPosition.Opening
                            Else
                                position = enProsodicPosition.Closing
                            End If
                        End If
                        ' Closing marks are held only while still in the first word; later ones
                        ' are spoken where they stand.
                        If position = enProsodicPosition.Closing Then
                            If inFirstWord Then
                                closingOutput.output(name, enOutputType.SymbolName)
                                closingProsody &= ch
                                Continue For
                            End If
                        End If
                        ' Opening marks are always held until the next ordinary character.
                        If position = enProsodicPosition.Opening Then
                            openingProsody &= ch
                            openingOutput.output(name, enOutputType.SymbolName)
                            Continue For
                        End If
                    End If

                    ' Held closing marks go out first as prosody characters, then as their names.
                    If String.IsNullOrEmpty(closingProsody) = False Then
                        op.output(closingProsody, enOutputType.Prosody)
                        op.output(closingOutput, enOutputType.SymbolName)
                        closingProsody = ""
                        closingOutput.clear(parserControlData)
                    End If
                    ' Held opening marks go out as names, then a space and the characters, so the
                    ' prosody attaches to the text that follows.
                    If String.IsNullOrEmpty(openingProsody) = False Then
                        op.output(openingOutput, enOutputType.SymbolName)
                        op.output(" " & openingProsody, enOutputType.Prosody)
                        openingOutput.clear(parserControlData)
                        openingProsody = ""
                    End If

                    ' An empty name becomes a spacing piece, so the words on either side stay
                    ' apart.
                    If String.IsNullOrEmpty(name) Then
                        op.output("", enOutputType.Spacing)
                    Else
                        op.output(name, enOutputType.SymbolName)
                    End If

                    ' The first whitespace ends the first word, after which closing marks are no
                    ' longer held.
                    If Char.IsWhiteSpace(ch) Then inFirstWord = False
                Next

                ' Flushes whatever is still held. Example: for ") (" the ")" is held and flushed
                ' at the space, then "(" is held and flushed here as its name followed by " (".
                If String.IsNullOrEmpty(closingProsody) = False Then
                    op.output(closingProsody, enOutputType.Prosody)
                    op.output(closingOutput, enOutputType.SymbolName)
                End If
                If String.IsNullOrEmpty(openingProsody) = False Then
                    op.output(openingOutput, enOutputType.SymbolName)
                    op.output(" " & openingProsody, enOutputType.Prosody)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds one numberPattern from a NumberPattern element, starting from the section's type;
        ''' an unknown child element throws with the element's XML, which GetData logs. Values or
        ''' Value is a semicolon list, Accumulate only needs to be present, and a RemoveSep
        ''' attribute deletes that string from the pattern text.
        ''' </summary>
        Private Function parseNumberPattern(ByVal n As XmlNode, ByVal type As enConstructType) As numberPattern
            Dim np As numberPattern = Nothing
            Try
                Dim child As XmlNode = n.FirstChild
                Dim pattern As String = Nothing
                Dim values As String = Nothing
                Dim token As String = Nothing
                Dim scaleToken As String = Nothing
                Dim scaleFactor As String = Nothing
                Dim template As String = Nothing
                Dim accumulate As Boolean = False

                While child IsNot Nothing
                    If child.NodeType = XmlNodeType.Element Then
                        Select Case child.Name
                            Case "Pattern"
                                pattern = child.InnerText
                                If child.Attributes IsNot Nothing AndAlso child.Attributes.Count > 0 Then
                                    Dim removeSep As XmlAttribute = child.Attributes("RemoveSep")
                                    If removeSep IsNot Nothing AndAlso removeSep.InnerText IsNot Nothing Then
                                        pattern = pattern.Replace(removeSep.InnerText, "")
                                    End If
                                End If
                            Case "Values", "Value"
                                values = child.InnerText
                            Case "Token"
                                token = child.InnerText
                            Case "ScaleToken"
                                scaleToken = child.InnerText
                            Case "ScaleFactor"
                                scaleFactor = child.InnerText
                            Case "Type"
                                type = CType([Enum].Parse(GetType(enConstructType), child.InnerText, False), enConstructType)
                            Case "Template"
                                template = child.InnerText
                            Case "Accumulate"
                                accumulate = True
                            Case Else
                                Throw New Exception("Invalid tag, " & child.Name & " in: " & n.OuterXml)
                        End Select
                    End If
                    child = child.NextSibling
                End While

                np = New numberPattern(pattern, values, token, scaleToken, scaleFactor, type, template, accumulate)
            Catch ex As Exception
                Throw ex
            End Try
            Return np
        End Function

        ''' <summary>
        ''' Builds one ParseEx and appends it to expList. The type comes from the default, a Type
        ''' attribute or a Type child, later ones winning; a bare text child is taken as the
        ''' expression but needs a type already. Verbosity fills the verbosity exception, and
        ''' Extends sets the extent: empty gives -1 (to the end of the range), a number gives that
        ''' many characters, and absent leaves 0 (the current word).
        ''' </summary>
        Private Sub parseExpressionItem(ByVal m As XmlNode, ByVal expList As List(Of ParseEx), ByVal defaultType As enConstructType)
            Try
                Dim type As enConstructType = defaultType
                If m.Attributes IsNot Nothing AndAlso m.Attributes.Count > 0 Then
                    Dim typeAttribute As XmlAttribute = m.Attributes("Type")
                    If typeAttribute IsNot Nothing AndAlso typeAttribute.InnerText IsNot Nothing Then
                        type = CType([Enum].Parse(GetType(enConstructType), typeAttribute.InnerText, False), enConstructType)
                    End If
                End If

                m = m.FirstChild
                Dim expression As String = Nothing
                Dim key As String = Nothing
                Dim verbosityException As enVerbosity = enVerbosity.None
                Dim verbosityRestriction As enVerbosity = enVerbosity.None
                Dim csvExceptions As String = Nothing
                Dim removeSep As String = Nothing
                Dim extent As Integer = 0

                While m IsNot Nothing
                    Select Case m.Name
                        Case "Type"
                            type = CType([Enum].Parse(GetType(enConstructType), m.InnerText, False), enConstructType)
                        Case "Expression", "#text"
                            If m.Name = "#text" AndAlso type = enConstructType.None Then Throw New Exception("Regular expression has no type")
                            expression = m.InnerText
                        Case "Key"
                            key = m.InnerText
                        Case "#comment"
                        Case "Verbosity"
                            verbosityException = CType([Enum].Parse(GetType(enVerbosity), m.InnerText, False), enVerbosity)
                        Case "VerbosityRestriction"
                            verbosityRestriction = CType([Enum].Parse(GetType(enVerbosity), m.InnerText, False), enVerbosity)
                        Case "csvExceptions"
                            csvExceptions = m.InnerText
                        Case "RemoveSep"
                            removeSep = m.InnerText
                        Case "Extends"
                            If m.InnerText = "" Then
                                extent = -1
                            Else
                                extent = Integer.Parse(m.InnerText)
                            End If
                        Case Else
                            Throw New Exception("Invalid tag, " & m.Name & " in: " & m.OuterXml)
                    End Select
                    m = m.NextSibling
                End While

                ' An entry that still has no type is rejected.
                If type = enConstructType.None Then Throw New Exception("")

                Dim item As New ParseEx(expression, key, type, verbosityException, verbosityRestriction, csvExceptions, removeSep, extent)
                expList.Add(item)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads one Parser section child by child. An error in a child is logged with the language
        ''' and the next child is still read, so one bad entry does not drop the rest. Expression
        ''' lists grow with each section, while templates and number pattern lists are replaced per
        ''' type.
        ''' </summary>
        Private Sub GetData(ByVal n As XmlNode, ByVal parserLanguage As Integer)
            n = n.FirstChild
            While n IsNot Nothing
                Try
                    If n.NodeType = XmlNodeType.Element Then
                        Select Case n.Name
                            Case "Words"
                                parseExpressionItem(n, alphaMatches, enConstructType.AlphaWord)
                            Case "NumberAsWords"
                                ' NumberAsWords entries must name their own type.
                                parseExpressionItem(n, numberMatches, enConstructType.None)
                            Case "NumberAsDigits"
                                parseExpressionItem(n, digitsMatches, enConstructType.NumberAsDigits)
                            ' A Template section sets, redirects or removes one type's template;
                            ' the type may be an attribute or a child, and the text a Template
                            ' child or bare text.
                            Case "Template"
                                Try
                                    Dim type As enConstructType = enConstructType.None
                                    If n.Attributes IsNot Nothing AndAlso n.Attributes.Count > 0 Then
                                        Dim typeAttribute As XmlAttribute = n.Attributes("Type")
                                        If typeAttribute IsNot Nothing AndAlso typeAttribute.InnerText IsNot Nothing Then
                                            type = CType([Enum].Parse(GetType(enConstructType), typeAttribute.InnerText, False), enConstructType)
                                        End If
                                    End If

                                    Dim child As XmlNode = n.FirstChild
                                    Dim template As String = Nothing
                                    Dim templateSameAs As enConstructType = enConstructType.None
                                    While child IsNot Nothing
                                        Select Case child.Name
                                            Case "Type"
                                                type = CType([Enum].Parse(GetType(enConstructType), child.InnerText, False), enConstructType)
                                            Case "Template", "#text"
                                                template = child.InnerText
                                            Case "TemplateSameAs"
                                                templateSameAs = CType([Enum].Parse(GetType(enConstructType), child.InnerText, False), enConstructType)
                                            Case "#comment"
                                            Case Else
                                                Throw New Exception("Invalid tag in Template section: " & child.Name)
                                        End Select
                                        child = child.NextSibling
                                    End While
                                    addTemplate(type, template, templateSameAs)
                                Catch ex As Exception
                                    Throw ex
                                End Try
                            ' A SymbolTable needs a FileName and a VerbosityLevel, checked by
                            ' Validate before the entry is kept.
                            Case "SymbolTable"
                                Try
                                    Dim child As XmlNode = n.FirstChild
                                    Dim ti As New tableInfo()
                                    While child IsNot Nothing
                                        If child.NodeType = XmlNodeType.Element Then
                                            Select Case child.Name
                                                Case "FileName"
                                                    ti.filename = child.InnerText
                                                Case "VerbosityLevel"
                                                    ti.verbosity = CType([Enum].Parse(GetType(enVerbosity), child.InnerText, False), enVerbosity)
                                                Case "UserVerbosityName"
                                                    ti.userVerbosityName = child.InnerText
                                                Case Else
                                                    Throw New Exception("Invalid tag in SymbolTable section: " & child.Name)
                                            End Select
                                        End If
                                        child = child.NextSibling
                                    End While
                                    ti.Validate()
                                    TablesToLoad.Add(ti)
                                Catch ex As Exception
                                    Throw ex
                                End Try
                            Case "SystemSpeechDictionary"
                                SystemSpeechDictionaryFilename = n.InnerText
                            Case "ParserLanguageName"
                                ParserLanguageName = n.InnerText
                            Case "UserSpeechDictionary"
                                UserSpeechDictionaryFilename = n.InnerText
                            Case "RegularExpression"
                                parseExpressionItem(n, RegExList, enConstructType.None)
                            ' NumberData needs a Type attribute; its patterns replace any earlier
                            ' list for that type, and a template is stored only when one is given.
                            Case "NumberData"
                                Dim type As enConstructType = enConstructType.None
                                If n.Attributes IsNot Nothing AndAlso n.Attributes.Count > 0 Then
                                    Dim typeAttribute As XmlAttribute = n.Attributes("Type")
                                    If typeAttribute IsNot Nothing AndAlso typeAttribute.InnerText IsNot Nothing Then
                                        type = CType([Enum].Parse(GetType(enConstructType), typeAttribute.InnerText, False), enConstructType)
                                    End If
                                End If
                                If type = enConstructType.None Then Throw New Exception("Type attribute missing from NumberData section")

                                Dim template As String = Nothing
                                Dim templateSameAs As enConstructType = enConstructType.None
                                Dim patternList As New List(Of numberPattern)
                                Try
                                    Dim child As XmlNode = n.FirstChild
                                    While child IsNot Nothing
                                        If child.NodeType = XmlNodeType.Element Then
                                            Select Case child.Name
                                                Case "NumberPattern"
                                                    patternList.Add(parseNumberPattern(child, type))
                                                Case "Template"
                                                    template = child.InnerText
                                                Case "TemplateSameAs"
                                                    templateSameAs = CType([Enum].Parse(GetType(enConstructType), child.InnerText, False), enConstructType)
                                                Case Else
                                                    Throw New Exception("Invalid tag")
                                            End Select
                                        End If
                                        child = child.NextSibling
                                    End While
                                    addNumberPatternsList(type, patternList)
                                    If template IsNot Nothing OrElse templateSameAs <> enConstructType.None Then
                                        addTemplate(type, template, templateSameAs)
                                    End If
                                Catch ex As Exception
                                    Throw New Exception(ex.Message & " in NumberData section: " & n.Name)
                                End Try
                            Case Else
                                Throw New Exception("Invalid tag, " & n.Name & " in: " & n.OuterXml)
                        End Select
                    End If
                Catch ex As Exception
                    Globals.err_file.write("Error in " & parserLanguage.ToString() & " speech parser data: " & ex.Message, True)
                End Try
                n = n.NextSibling
            End While
        End Sub

        ''' <summary>
        ''' Adds a default expression only when the list has no entry of that type, so data-file
        ''' expressions take precedence.
        ''' </summary>
        Private Sub checkExistance(ByVal list As List(Of ParseEx), ByVal reg As String, ByVal type As enConstructType, Optional ByVal extent As Integer = -1)
            For Each pe As ParseEx In list
                If pe.type = type Then Return
            Next
            list.Add(New ParseEx(reg, Nothing, type, enVerbosity.None, enVerbosity.None, Nothing, Nothing, extent))
        End Sub

        ''' <summary>
        ''' Lets the speech dictionary load its files with this parser as context.
        ''' </summary>
        Friend Sub LoadDictionaries()
            Dictionary.LoadDictionaries(Me)
        End Sub

        ''' <summary>
        ''' Runs after every GetData call, because it reads the gathered templates, tables and
        ''' filenames. It adds default helper expressions, builds the symbol table from three
        ''' character templates plus carriage-return, period and colon entries, reads each symbol
        ''' table, resolves the dictionary paths and loads the dictionaries.
        ''' </summary>
        Private Sub Setup(ByVal synthPath As String)
            checkExistance(RegExList, "\S+", enConstructType.WholeWord, -1)
            checkExistance(RegExList, "(?<=[\p{Ps}\p{Pi}""]+).+?(?=[\p{Pe}\p{Pf}""]+)", enConstructType.StripPunctuation, 0)
            ' Letters and digits below U+0100, or braille patterns, mark where a word's letter or
            ' number part starts.
            checkExistance(RegExList, "[\p{L}\p{Nd}-[\u0100-\uffff]]|\p{IsBraillePatterns}", enConstructType.NextWordOrNum, 0)
            checkExistance(alphaMatches, "-?'?[\p{L}-[\u0100-\uffff]]+('[\p{L}-[\u0100-\uffff]]+)*((?<=s)')?", enConstructType.AlphaWord, 0)

            ' The templates may be Nothing when the data defines none for these types.
            Table = New UnicodeTable(getTemplate(enConstructType.PluralCharacterNoPluralName), getTemplate(enConstructType.CharacterNumber), getTemplate(enConstructType.PluralCharacter))
            Table.Add(New UnicodeCREntry())
            Table.Add(New UnicodePeriodEntry("."c))
            Table.Add(New UnicodePeriodEntry(":"c))

            ' Tables are read in file order, each at its own verbosity, from the localization
            ' folder.
            For Each ti As tableInfo In TablesToLoad
                Table.Read(Strings.Pathes.SpeechParser(LocalizationLanguage) & "\" & ti.filename, ti.verbosity)
            Next

            If String.IsNullOrEmpty(SystemSpeechDictionaryFilename) = False Then
                SystemSpeechDictionaryFilename = Strings.Pathes.SpeechParser(LocalizationLanguage) & "\" & SystemSpeechDictionaryFilename
            End If
            If String.IsNullOrEmpty(UserSpeechDictionaryFilename) Then
                UserSpeechDictionaryFilename = ParserLanguageName & ".xml"
            End If
            UserSpeechDictionaryFilename = Strings.Pathes.User & "\" & UserSpeechDictionaryFilename

            Dim synthDictionaryFilename As String = Nothing
            ' The synthesizer dictionary is looked for in a subfolder named after the parser LCID;
            ' with no synthesizer path it is Nothing.
            If String.IsNullOrEmpty(synthPath) = False Then
                synthDictionaryFilename = synthPath & "\" & Language.ToString() & "\dictionary.xml"
            End If

            Dictionary = New SpeechDictionary(SystemSpeechDictionaryFilename, synthDictionaryFilename, UserSpeechDictionaryFilename, Language)
            LoadDictionaries()
        End Sub

        ''' <summary>
        ''' Builds a fresh parser for parserLanguage from SpeechParse.xml in the localization
        ''' folder. Every Parser section whose Language is the requested LCID or its neutral parent,
        ''' or that lacks a usable Language while the device language matches, is merged into one
        ''' instance in document order. The first matching section removes cached parsers for that
        ''' LCID and registers the new one; errors are logged, and whatever was read still goes
        ''' through Setup. Returns Nothing when the culture is unsupported, the file is missing, the
        ''' root is wrong or no section matched.
        ''' </summary>
        Private Shared Function Load(ByVal parserLanguage As Integer, ByVal localizationLanguage As Integer, ByVal synthPath As String) As Parser
            Dim ci As CultureInfo = Nothing
            Dim neutralLanguage As Integer = parserLanguage
            Try
                ci = New CultureInfo(parserLanguage)
            Catch ex As Exception
                Globals.err_file.write("Culture not supported: " & parserLanguage.ToString(), False)
                Return Nothing
            End Try
            If ci.IsNeutralCulture = False Then neutralLanguage = ci.Parent.LCID

            Dim p As Parser = Nothing
            Dim filename As String = Strings.Pathes.SpeechParser(localizationLanguage) & "\SpeechParse.xml"
            ' A missing data file returns Nothing without logging.
            If File.Exists(filename) = False Then Return Nothing

            Try
                If Globals.err_file Is Nothing Then Globals.err_file = New clsErrorFile("errorlog.txt")

                Dim doc As New XmlDocument()
                ' With no resolver the document loads without fetching external DTDs or entities.
                doc.XmlResolver = Nothing
                doc.Load(filename)
                Dim node As XmlNode = doc.FirstChild
                ' Skips the declaration and any comments before the root element.
                While node.NodeType <> XmlNodeType.Element
                    node = node.NextSibling
                End While

                If node.Name <> "SpeechParserData" Then
                    Globals.err_file.write("Error in: " & filename & ". SpeechParserData tag not found", True)
                    Return Nothing
                End If

                node = node.FirstChild
                While node IsNot Nothing
                    If node.Name = "Parser" Then
                        Dim languageAttribute As XmlAttribute = Nothing
                        Dim nodeLanguage As Integer = -1
                        Try
                            If node.Attributes IsNot Nothing Then
                                languageAttribute = node.Attributes("Language")
                                If languageAttribute IsNot Nothing AndAlso languageAttribute.InnerText IsNot Nothing Then
                                    nodeLanguage = Integer.Parse(languageAttribute.InnerText)
                                End If
                            End If
                        Catch ex As Exception
                            Globals.err_file.write("Error in: " & filename & " " & ex.Message, True)
                        End Try
                        ' A missing or unreadable Language attribute makes the section apply to
                        ' the device language.
                        If nodeLanguage = -1 Then nodeLanguage = Config.DeviceLanguage

                        If nodeLanguage = parserLanguage OrElse nodeLanguage = neutralLanguage Then
                            If p Is Nothing Then
                                For k As Integer = parsers.Count - 1 To 0 Step -1
                                    If parsers(k).Language = parserLanguage Then parsers.RemoveAt(k)
                                Next
                                p = New Parser(parserLanguage, localizationLanguage)
                                parsers.Add(p)
                            End If
                            p.GetData(node, parserLanguage)
                        End If
                    End If
                    node = node.NextSibling
                End While
            Catch ex As Exception
                Globals.err_file.write("Error in: " & filename & " " & ex.Message, True)
            End Try

            ' Setup runs even after a logged error, using whatever sections were read.
            If p IsNot Nothing Then p.Setup(synthPath)
            Return p
        End Function

        Public Overrides Function ToString() As String
            Return ParserLanguageName
        End Function

        ''' <summary>
        ''' One construct type with its list of number patterns.
        ''' </summary>
        Private Class numberPatternsList
            Public Sub New(ByVal type As enConstructType, ByVal patternList As List(Of numberPattern))
                Me.Type = type
                Me.PatternList = patternList
            End Sub
            Public Type As enConstructType
            Public PatternList As List(Of numberPattern)
        End Class

        ''' <summary>
        ''' One pattern line. The pattern text is stored reversed to line up with reversed numbers.
        ''' x and y take digits, c takes any character and C a non-digit as a key into values, z any
        ''' character, n a digit that indexes values, ?, # and % are consumed without output, |
        ''' needs a non-digit, and any other character must match literally.
        ''' </summary>
        Private Class numberPattern
            Friend pattern As String
            Friend values As List(Of String)
            Friend token, scaleToken, scaleFactor As String
            Friend suffixPattern, prefixPattern, rightAlign, nonDigitEnd As Boolean
            Friend type As enConstructType
            Friend template As String
            Friend accumulate As Boolean

            Public Sub New(ByVal pattern As String, _
                           ByVal csvValues As String, _
                           ByVal token As String, _
                           ByVal scaleToken As String, _
                           ByVal scaleFactor As String, _
                           ByVal type As enConstructType, _
                           ByVal template As String, _
                           ByVal accumulate As Boolean)

                Me.suffixPattern = False
                Me.prefixPattern = False
                Me.rightAlign = False
                Me.nonDigitEnd = False

                If pattern IsNot Nothing Then
                    ' Marker characters are stripped from both ends in any combination: a leading
                    ' "*" sets suffixPattern, a trailing "*" prefixPattern, a leading "|"
                    ' rightAlign and a trailing "|" nonDigitEnd.
                    Do
                        If pattern.StartsWith("*") Then
                            Me.suffixPattern = True
                            pattern = pattern.Substring(1)
                        ElseIf pattern.EndsWith("*") Then
                            Me.prefixPattern = True
                            pattern = pattern.Substring(0, pattern.Length - 1)
                        ElseIf pattern.StartsWith("|") Then
                            Me.rightAlign = True
                            pattern = pattern.Substring(1)
                        ElseIf pattern.EndsWith("|") Then
                            Me.nonDigitEnd = True
                            pattern = pattern.Substring(0, pattern.Length - 1)
                        Else
                            Exit Do
                        End If
                    Loop

                    Dim ca() As Char = pattern.ToCharArray()
                    System.Array.Reverse(ca)
                    Me.pattern = New String(ca)
                Else
                    Me.pattern = Nothing
                End If

                If csvValues IsNot Nothing Then
                    Me.values = New List(Of String)
                    ' Values are split on semicolons and kept in order so n can index them by
                    ' digit value.
                    For Each value As String In csvValues.Split(";".ToCharArray())
                        Me.values.Add(value)
                    Next
                End If

                Me.token = token
                Me.scaleToken = scaleToken
                Me.scaleFactor = scaleFactor
                Me.type = type
                Me.template = template
                Me.accumulate = accumulate
            End Sub

            ''' <summary>
            ''' Returns the text after "key=" from the first entry that starts with it, or Nothing.
            ''' </summary>
            Private Function keyMatch(ByVal key As String, ByVal csv As List(Of String)) As String
                Dim withKey As String = key & "="
                For Each t As String In csv
                    If t.StartsWith(withKey) Then Return t.Substring(withKey.Length)
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Tries this pattern against the reversed number and returns the extracted value or
            ''' Nothing. By default it compares from index 0, the last digit, upward and must use up
            ''' the whole number unless suffixPattern or nonDigitEnd allows a remainder. rightAlign
            ''' compares from the top end downward, and prefixPattern does so from matchIndex when
            ''' matchIndex is at least the pattern length. Only positions at or below matchIndex
            ''' produce output, and a match that produced output moves matchIndex to where the
            ''' caller continues.
            ''' </summary>
            Friend Function Match(ByRef number As String, ByVal type As enConstructType, ByRef matchIndex As Integer, ByVal theParser As Parser) As String
                Dim reverse As Boolean = False
                Dim patternIndex As Integer = 0
                Dim numberIndex As Integer = 0
                Dim firstNumeralMatched As Integer = Integer.MinValue
                Dim incrementN1 As Integer
                Dim incrementP1 As Integer

                If Me.rightAlign Then
                    ' A pattern longer than the number cannot right-align.
                    If pattern.Length > number.Length Then Return Nothing

                    'if right align, check to see pattern exactly matches number in the rightmost positions
                    reverse = True
                    patternIndex = pattern.Length - 1
                    numberIndex = number.Length - 1
                Else
                    If Me.prefixPattern AndAlso matchIndex >= pattern.Length Then
                        reverse = True
                        If matchIndex < pattern.Length - 1 Then Return Nothing
                        patternIndex = pattern.Length - 1
                        numberIndex = matchIndex
                    End If
                End If

                Dim outputValue As String = Nothing
                Dim lastOutputPatternType As Char = Nothing
                Dim firstCharacterIndex As Integer = -1
                Dim lastCharacterIndex As Integer = -1

                While True
                    If reverse Then
                        incrementN1 = -1
                        incrementP1 = -1
                        ' Downward scan: when the pattern is used up, scanning must have got below
                        ' matchIndex, and nonDigitEnd also needs the next lower character to be a
                        ' non-digit; running out of number with more than one pattern character
                        ' left fails.
                        If patternIndex < 0 Then
                            If matchIndex <= numberIndex Then Return Nothing
                            If nonDigitEnd AndAlso numberIndex >= 0 AndAlso Char.IsDigit(number.Chars(numberIndex)) Then Return Nothing
                            Exit While
                        End If
                        If numberIndex < 0 Then
                            If patternIndex > 0 Then Return Nothing
                            Exit While
                        End If
                    Else
                        incrementN1 = 1
                        incrementP1 = 1
                        ' Upward scan: when the pattern is used up, it must have passed
                        ' matchIndex; leftover number is allowed only with nonDigitEnd and a
                        ' non-digit next, or with suffixPattern.
                        If patternIndex >= pattern.Length Then
                            If matchIndex >= numberIndex Then Return Nothing
                            If numberIndex < number.Length Then
                                If nonDigitEnd Then
                                    If Char.IsDigit(number.Chars(numberIndex)) Then Return Nothing
                                    Exit While
                                ElseIf suffixPattern = False Then
                                    Return Nothing
                                Else
                                    Exit While
                                End If
                            End If
                        End If
                        ' Once the number is used up, remaining x and c pattern characters are
                        ' skipped as optional and any other remaining character fails.
                        If numberIndex >= number.Length Then
                            If patternIndex < pattern.Length Then
                                If "xc".IndexOf(pattern.Chars(patternIndex)) <> -1 Then
                                    patternIndex += 1
                                    Continue While
                                Else
                                    Return Nothing
                                End If
                            End If
                            Exit While
                        End If
                    End If

                    Dim numeral As Char = number.Chars(numberIndex)
                    Dim patternChar As Char = pattern.Chars(patternIndex)
                    Dim specialMatchedNotFound As Boolean = False

                    Select Case patternChar
                        ' "?" matches any character, "#" a digit and "%" a digit or nothing; none
                        ' of them may fall on matchIndex.
                        Case "?"c, "#"c, "%"c
                            If numberIndex = matchIndex Then Return Nothing

                            ' For a non-digit only the pattern moves on, so "%" then matches
                            ' nothing; a digit makes it behave as "#".
                            If patternChar = "%" Then
                                If Char.IsDigit(numeral) = False Then
                                    incrementP1 = 0
                                Else
                                    patternChar = "#"c
                                End If
                            End If

                            ' With another digit next in the scan direction the pattern position
                            ' is held, so one "#" takes the whole run of digits.
                            If patternChar = "#" Then
                                If Char.IsDigit(numeral) = False Then Return Nothing
                                If numberIndex + incrementP1 >= 0 AndAlso numberIndex + incrementP1 < number.Length AndAlso Char.IsDigit(number.Chars(numberIndex + incrementP1)) Then
                                    incrementN1 = 0
                                End If
                            End If
                            specialMatchedNotFound = True
                        Case "|"c
                            If Char.IsDigit(numeral) Then Return Nothing
                        Case "n"c
                            ' "n" must sit at or below matchIndex; the digit's value indexes
                            ' values, so with "zero;one;two" the digit 2 gives "two", and a
                            ' missing entry gives "".
                            If numberIndex > matchIndex Then Return Nothing
                            If Char.IsDigit(numeral) Then
                                Dim ix As Integer = Integer.Parse(CStr(numeral))
                                If values IsNot Nothing AndAlso ix >= 0 AndAlso ix < values.Count Then
                                    outputValue = values(ix)
                                Else
                                    outputValue = ""
                                End If
                                lastOutputPatternType = patternChar
                            Else
                                Return Nothing
                            End If
                        ' A literal character; the first one at or below matchIndex marks the
                        ' match as found even when nothing is output.
                        Case numeral
                            If numberIndex <= matchIndex AndAlso lastOutputPatternType = Nothing Then
                                lastOutputPatternType = patternChar
                            End If
                        Case "x"c, "c"c, "y"c, "C"c, "z"c
                            If patternChar = "x" OrElse patternChar = "y" Then
                                If Char.IsDigit(numeral) = False Then Return Nothing
                            End If

                            ' "C" records the first and last index of its span so the key
                            ' characters can be cut from number on success.
                            If patternChar = "C" Then
                                If Char.IsDigit(numeral) Then Return Nothing
                                If reverse Then
                                    firstCharacterIndex = numberIndex
                                    If lastCharacterIndex = -1 Then
                                        lastCharacterIndex = numberIndex
                                    End If
                                Else
                                    If firstCharacterIndex = -1 Then
                                        firstCharacterIndex = numberIndex
                                    End If
                                    lastCharacterIndex = numberIndex
                                End If
                            End If

                            ' Output characters build the value in reading order for c and C, and
                            ' in reversed-number order for x, y and z whichever way the scan runs,
                            ' so digit groups go straight back into numberGroupToString. "cc"
                            ' against "24" yields "42".
                            If numberIndex <= matchIndex Then
                                lastOutputPatternType = patternChar
                                If outputValue Is Nothing Then
                                    outputValue = numeral
                                Else
                                    If reverse Xor (lastOutputPatternType = "c" OrElse lastOutputPatternType = "C") Then
                                        outputValue = numeral & outputValue
                                    Else
                                        outputValue = outputValue & numeral
                                    End If
                                End If
                            End If
                            ' "y" is held on a digit run like "#", but its digits are output.
                            If patternChar = "y" AndAlso numberIndex + incrementP1 >= 0 AndAlso numberIndex + incrementP1 < number.Length Then
                                Dim numeral1 As Char = number.Chars(numberIndex + incrementP1)
                                If Char.IsDigit(numeral1) Then incrementN1 = 0
                            End If
                        Case Else
                            Return Nothing
                    End Select

                    ' Records where the caller resumes: on a downward scan, one below the latest
                    ' literal or output position; on an upward scan, one below the first such
                    ' position, later replaced by any ?, # or % position below matchIndex.
                    If reverse Then
                        If lastOutputPatternType <> Nothing AndAlso specialMatchedNotFound = False Then firstNumeralMatched = numberIndex - 1
                    Else
                        If firstNumeralMatched = Integer.MinValue AndAlso lastOutputPatternType <> Nothing AndAlso specialMatchedNotFound = False Then
                            firstNumeralMatched = numberIndex - 1
                        Else
                            If specialMatchedNotFound And numberIndex < matchIndex Then firstNumeralMatched = numberIndex
                        End If
                    End If

                    numberIndex += incrementP1
                    patternIndex += incrementN1
                End While

                If lastOutputPatternType <> Nothing Then
                    ' A value identical to the whole number for the same type is refused, since
                    ' numberGroupToString would otherwise feed the group back into itself
                    ' unchanged.
                    If outputValue = number AndAlso Me.type = type Then Return Nothing
                    ' Only literals matched: the first values entry, or "", stands for the match.
                    If outputValue Is Nothing Then
                        If values IsNot Nothing AndAlso values.Count > 0 Then
                            outputValue = values(0)
                        Else
                            outputValue = ""
                        End If
                    ElseIf lastOutputPatternType = "c" OrElse lastOutputPatternType = "C" Then
                        ' c and C values are keys: "42" selects the values entry starting with
                        ' "42=", such as "42=forty-two", and returns "forty-two". A missing key
                        ' gives "" for c but fails for C; a found C key has its characters cut
                        ' from number.
                        Dim rawValue As String = outputValue & "="
                        outputValue = Nothing
                        If values IsNot Nothing Then
                            For Each v As String In values
                                If v.StartsWith(rawValue) Then
                                    outputValue = v.Substring(rawValue.Length)
                                    Exit For
                                End If
                            Next
                        End If
                        If lastOutputPatternType = "C" Then
                            If outputValue Is Nothing Then
                                Return Nothing
                            Else
                                number = number.Remove(firstCharacterIndex, lastCharacterIndex - firstCharacterIndex + 1)
                            End If
                        ElseIf outputValue Is Nothing Then
                            outputValue = ""
                        End If
                    End If

                    matchIndex = firstNumeralMatched
                End If

                Return outputValue
            End Function
        End Class

        ''' <summary>
        ''' One expression entry with its compiled regular expression and the options ParsePart
        ''' reads: key, type, verbosity exception and restriction, exceptions list, separators to
        ''' remove and extent.
        ''' </summary>
        Private Class ParseEx
            Implements IEquatable(Of ParseEx)

            Public reg As System.Text.RegularExpressions.Regex
            Public key As String
            Public type As enConstructType
            Public verbosityException, VerbosityRestriction As enVerbosity
            Public csvExceptions As String
            Public removeSep As String
            Public extent As Integer

            Public Sub New(ByVal pattern As String, ByVal key As String, ByVal type As enConstructType, Optional ByVal verbosityException As enVerbosity = enVerbosity.None, Optional ByVal verbosityRestriction As enVerbosity = enVerbosity.None, Optional ByVal csvExceptions As String = Nothing, Optional ByVal removeSep As String = Nothing, Optional ByVal extent As Integer = 0)
                ' Throws when the pattern is empty or the type is None, so neither
                ' parseExpressionItem nor checkExistance can add such entries.
                If String.IsNullOrEmpty(pattern) OrElse type = enConstructType.None Then Throw New Exception("Regular Expression or type not specified")
                reg = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                Me.key = key
                Me.type = type
                Me.verbosityException = verbosityException
                Me.VerbosityRestriction = verbosityRestriction
                Me.csvExceptions = csvExceptions
                Me.removeSep = removeSep
                Me.extent = extent
            End Sub

            Public Overloads Function Match(ByVal text As String, ByVal startIndex As Integer) As System.Text.RegularExpressions.Match
                Return reg.Match(text, startIndex)
            End Function

            ''' <summary>
            ''' Converts the inclusive end index to the length argument Regex.Match needs.
            ''' </summary>
            Public Overloads Function Match(ByVal text As String, ByVal startIndex As Integer, ByVal endIndex As Integer) As System.Text.RegularExpressions.Match
                Return reg.Match(text, startIndex, endIndex - startIndex + 1)
            End Function

            ''' <summary>
            ''' Equality compares only type, so list searches such as Contains or Remove treat any
            ''' two entries of the same type as equal.
            ''' </summary>
            Public Overloads Function Equals(ByVal other As ParseEx) As Boolean Implements System.IEquatable(Of ParseEx).Equals
                Return Me.type = other.type
            End Function

        End Class

        ''' <summary>
        ''' Template text for a type, or a redirection to another type's template; the constructor
        ''' rejects a None type and an entry with neither text nor redirection.
        ''' </summary>
        Private Class TemplateItem
            Public type As enConstructType
            Public template As String
            Public redirectedType As enConstructType

            Public Sub New(ByVal type As enConstructType, ByVal template As String, ByVal redirectedType As enConstructType)
                If String.IsNullOrEmpty(template) AndAlso redirectedType = enConstructType.None Then Throw New Exception("Template or type not specified")
                If type = enConstructType.None Then Throw New Exception("Template or type not specified")
                Me.type = type
                Me.template = template
                Me.redirectedType = redirectedType
            End Sub
        End Class

        ''' <summary>
        ''' One symbol table entry; ToString returns the user-visible name, which the listbox shows.
        ''' </summary>
        Friend Class tableInfo
            Public filename As String
            Public verbosity As enVerbosity
            Public userVerbosityName As String

            Public Sub New()
                filename = Nothing
                verbosity = enVerbosity.None
                userVerbosityName = ""
            End Sub

            ''' <summary>
            ''' A filename and a verbosity are the minimum; GetData logs the thrown error and drops
            ''' the entry.
            ''' </summary>
            Public Sub Validate()
                If filename Is Nothing OrElse verbosity = enVerbosity.None Then Throw New Exception("Symbol table must include at least a filename and verbosity type")
            End Sub

            Public Overrides Function ToString() As String
                Return Me.userVerbosityName
            End Function
        End Class

        ''' <summary>
        ''' Accumulates spoken text and chooses separators from the previous and current piece
        ''' kinds: no space between adjacent Text pieces or between Text and Prosody, a space after
        ''' most others, and pause strings after spelled letters, digit groups and symbol names when
        ''' pauses are allowed. Nested conversions use their own instances, merged with
        ''' output(clsOutput). MarkWord reports the span produced since the previous mark to the
        ''' word marker callback.
        ''' </summary>
        Private Class clsOutput
            Private op As String
            Private lastType, firstType As enOutputType
            ''' <summary>
            ''' Pause strings; digitsPause and symbolNamePause pass through the character map,
            ''' spellPause does not.
            ''' </summary>
            Private Shared spellPause As String = ","
            Private Shared digitsPause As String = ") "
            Private Shared symbolNamePause As String = ") "
            Private parserControlData As ParserControl
            Private wordMarkerCallback As Parser.WordMarker
            Private characterMap As Dictionary(Of Char, String)
            Private RemoveLeadingProsody As Boolean
            ''' <summary>
            ''' Start in op of the text not yet reported by MarkWord.
            ''' </summary>
            Private begWordIndex As Integer

            ''' <summary>
            ''' RemoveLeadingProsody is off here, so nested buffers keep their leading punctuation.
            ''' </summary>
            Sub New(ByVal parserControlData As ParserControl)
                clear(parserControlData, False)
            End Sub

            Sub clear(ByVal parserControlData As ParserControl, _
                      Optional ByVal RemoveLeadingProsody As Boolean = True, _
                      Optional ByVal characterMap As Dictionary(Of Char, String) = Nothing, _
                      Optional ByVal wordMarkerCallback As Parser.WordMarker = Nothing)
                op = ""
                begWordIndex = 0
                lastType = enOutputType.None
                firstType = enOutputType.None
                Me.parserControlData = parserControlData
                Me.RemoveLeadingProsody = RemoveLeadingProsody
                Me.characterMap = characterMap
                Me.wordMarkerCallback = wordMarkerCallback
            End Sub

            ''' <summary>
            ''' Merges another buffer: its text goes in with its first piece's kind, then its last
            ''' kind is adopted so the next separator follows what it ended with; an empty buffer
            ''' adds nothing.
            ''' </summary>
            Sub output(ByVal s As clsOutput, ByVal type As enOutputType)
                If s.lastType <> enOutputType.None Then
                    output(s.ToString, s.firstType)
                    lastType = s.lastType
                End If
            End Sub

            ''' <summary>
            ''' Replaces each character found in characterMap with its mapped string; TryGetValue
            ''' sets r to Nothing for an absent key, so unmapped characters pass through.
            ''' </summary>
            Private Function map(ByVal s As String) As String
                If characterMap Is Nothing Then Return s
                Dim result As New StringBuilder()

                Dim r As String = Nothing
                For Each c As Char In s
                    characterMap.TryGetValue(c, r)
                    If r Is Nothing Then
                        result.Append(c)
                    Else
                        result.Append(r)
                    End If
                Next

                Return result.ToString()
            End Function

            Sub output(ByVal s As String, ByVal type As enOutputType)
                If s Is Nothing Then s = ""
                ' The first piece records its kind and, when RemoveLeadingProsody is set, loses
                ' one leading punctuation character.
                If op = "" Then
                    firstType = type
                    If RemoveLeadingProsody AndAlso s.Length > 0 AndAlso ".,;:?!".IndexOf(s.Chars(0)) >= 0 Then s = s.Substring(1)
                End If

                ' Terminate appends only the pause owed by the last piece and nothing else.
                If type = enOutputType.Terminate Then
                    If lastType = enOutputType.Spell Then
                        If parserControlData.allowPauses Then op += spellPause
                    ElseIf lastType = enOutputType.Digits Then
                        If parserControlData.allowPauses Then op += map(digitsPause)
                    End If
                    Exit Sub
                Else
                    s = s.Trim(" "c)
                    ' Empty symbol names are dropped; any other empty piece becomes spacing.
                    If s = "" Then
                        If type = enOutputType.SymbolName Then Exit Sub
                        type = enOutputType.Spacing
                    End If
                End If

                ' Spacing appends nothing: after Text or Prosody it only records itself so the
                ' next piece gets a space, and after a symbol name it adds a pause only at All
                ' verbosity. "hello" Text, "," Prosody, "" Spacing, "world" Text gives "hello,
                ' world".
                If type = enOutputType.Spacing Then
                    If lastType = enOutputType.Text OrElse lastType = enOutputType.Prosody Then
                        lastType = enOutputType.Spacing
                    ElseIf lastType = enOutputType.SymbolName Then
                        If parserControlData.allowPauses AndAlso parserControlData.verbosity = enVerbosity.All Then op += map(symbolNamePause)
                    End If
                ElseIf (type = enOutputType.Prosody AndAlso lastType = enOutputType.Text) OrElse (lastType = enOutputType.Prosody AndAlso type = enOutputType.Text) Then
                    ' Prosody touching Text is joined with no space.
                    op += map(s)
                    lastType = type
                Else
                    If lastType = enOutputType.Spell Then
                        op += " "
                    ElseIf lastType = enOutputType.Digits Then
                        ' After a digit group the separator is the pause string when pauses are
                        ' allowed, else a space.
                        If parserControlData.allowPauses Then op += map(digitsPause) Else op += " "
                    ElseIf lastType = enOutputType.SymbolName Then
                        op += " "
                    ElseIf lastType = enOutputType.Text AndAlso type = enOutputType.Text Then
                    Else
                        If lastType <> enOutputType.None Then op += " "
                    End If
                    op += map(s)
                    lastType = type
                End If
            End Sub

            ''' <summary>
            ''' Sends the start and length of the output since the last mark plus the source length,
            ''' then moves the mark; without a callback nothing happens.
            ''' </summary>
            Friend Sub MarkWord(ByVal originalLength As Integer)
                If wordMarkerCallback IsNot Nothing Then
                    wordMarkerCallback(begWordIndex, op.Length - begWordIndex, originalLength)
                    begWordIndex = op.Length
                End If
            End Sub

            Public ReadOnly Property Length() As Integer
                Get
                    Return op.Length
                End Get
            End Property

            Public Overrides Function ToString() As String
                Return op
            End Function
        End Class
    End Class
End Namespace
