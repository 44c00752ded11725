' Converts text into speakable text, either spelling characters one by one (from spell tables or
' braille services) or reading word by word with dictionary replacement and optional expansion of
' punctuation and digits. Reading reports every change in text length back to the caller through
' the WordMarker callback, so positions in the output can be mapped to the input. Parsers are
' cached per language in the shared Parsers list by GetParser, and each constructor loads its
' spell tables and SpeechDictionary from the language folder. The dic class lists these parsers,
' together with Parser instances, in a ListBox and maps the selected item back to a parser or
' dictionary.
Imports ProntoLib

Namespace SpeechParser
Public Class SimpleParser

    ''' <summary>
    ''' Used by Parse_Reading for whole-word and stripped-word replacement, and handed out by
    ''' dic.GetSelectedDictionary.
    ''' </summary>
    Friend Dictionary As SpeechDictionary


    '===============================================================================================================
    '==== Fields
    '===============================================================================================================

    Friend language As Integer = 0
    ''' <summary>
    ''' Taken from the .stb file name when one is found; it also names the base dictionary file and
    ''' the user dictionary file.
    ''' </summary>
    Friend ParserName As String = ""
    ''' <summary>
    ''' Short spell table loaded from the first .stb file; it supplies the default spelling of any
    ''' character and the fallback when other lookups return nothing.
    ''' </summary>
    Private tabSpell1 As clsLocalTexts
    ''' <summary>
    ''' Long spell table loaded from the first .ltb file, used for expanded spelling and the "dots"
    ''' label text.
    ''' </summary>
    Private tabSpell2 As clsLocalTexts
    Friend tabDic As clsLocalTexts
    ''' <summary>
    ''' Shared cache holding at most one parser per language, filled only through GetParser.
    ''' </summary>
    Friend Shared Parsers As New List(Of SimpleParser)

    '===============================================================================================================
    '==== Parser implementation
    '===============================================================================================================

    Public Function Parse(ByVal text As String, ByVal text_pcd As ParserControl, ByVal speaker_pcd As ParserControl, _
    ByVal spellIndex As Integer, ByVal brlCuID As BrailleCoding.BrailleCultureID, ByVal wordMarkerCallback As WordMarker) As String
        ' parses the text by using speech options from either the text controlling part
        ' or, if not given there, from the speaker.
        If text_pcd.verbosity = enVerbosity.DontParse Then Return text
        Dim pc As ParserControl
        ' Is compares references, so only the shared Normal instance defers entirely to the
        ' speaker; any other object is used and has its default options filled in place.
        If text_pcd Is ParserControl.Normal Then
            pc = speaker_pcd
        Else
            pc = text_pcd
            ' fill missing options from defaults (enVerbosity.normal, enNumbersOptions.defaultOption)
            ' by results of the speaker settings
            If pc.verbosity = enVerbosity.Normal Then pc.verbosity = speaker_pcd.verbosity
            If pc.numbersOption = enNumbersOption.defaultOption Then pc.numbersOption = speaker_pcd.numbersOption
        End If

        If pc.IsSpelling Then
            Dim res As String = ""

            ' An index of -1 spells the whole text, with each spelling followed by a space. For
            ' example, "ab" gives "<a> <b> ". Any other out-of-range index returns an empty
            ' string.
            If spellIndex = -1 Then
                For i As Integer = 0 To text.Length - 1
                    res &= Spell(text, i, brlCuID, pc.verbosity) & " "
                Next
            ElseIf spellIndex < text.Length And spellIndex >= 0 Then
                res = Spell(text, spellIndex, brlCuID, pc.verbosity)
            End If
            Return res
        Else
            ' not spelling:
            Return Parse_Reading(text, pc, wordMarkerCallback)
        End If

    End Function

    Private Function Parse_Reading(ByVal text As String, ByVal pcd As ParserControl, ByVal wordMarkerCallback As WordMarker) As String

        Dim streng As String

        '------------------------------------------------------------
        'Parsing eines Speechtexts
        '------------------------------------------------------------

        Dim ret_string As String = ""
        Dim separators As String = " " & vbTab & vbCrLf
        Dim input() As Char = separators.ToCharArray()
        Dim parsed_string, s, worttext As String
        Dim Words As String() = Nothing

        ' Splitting on single characters means a CR LF pair, or two adjacent spaces, produces
        ' empty words; each empty word still adds one separator space to the output.
        Words = text.Split(input)

        For Each word As String In Words
            streng = word
            parsed_string = ""
            'if dictionaries are on
            'look up the complete Word.
            '   If it is not found
            '      try to find satzzeichen  in the beginning
            '      or end of the Word, pass them as Words
            'if the complete word is not found and not replaced at all
            '   then look up words without satzzeichen
            '      pass the found words


            If pcd.dictionaryOn Then
                ' A hit on the whole word replaces it completely; emptying streng skips the
                ' punctuation and character steps for that word.
                worttext = Dictionary.lookup(streng)
                If worttext <> "" Then
                    parsed_string &= worttext
                    streng = ""
                End If
            End If

            ' Only one leading punctuation character is handled; with verbosity All it is spoken
            ' by its spell-table name, otherwise it is kept as is.
            If streng.Length > 0 AndAlso Char.IsPunctuation(streng, 0) Then
                'Clause or punctuation
                If pcd.verbosity = enVerbosity.All Then
                    parsed_string &= (" " & tabSpell1.get_spell(streng.Chars(0)) & " ")
                Else
                    parsed_string &= streng.Chars(0)
                End If
                streng = streng.Substring(1)
            End If

            If pcd.dictionaryOn Then
                s = streng.TrimEnd()
                ' Strips one trailing punctuation mark before the second lookup, but only if
                ' something remains. For example, "Hallo," is looked up as "Hallo", and on a hit
                ' streng keeps just ",".
                If s.Length > 1 AndAlso Char.IsPunctuation(s, s.Length - 1) Then
                    s = s.Substring(0, s.Length - 1)
                End If
                worttext = Dictionary.lookup(s)
                If worttext <> "" Then
                    parsed_string &= worttext
                    streng = streng.Substring(s.Length)
                End If
            End If

            Dim lastchar As Char, newchar As Char

            ' Character pass: with the digits option, each digit is spelled, and so is a '.' or
            ' ',' directly after a digit. For example, "3,5" becomes three spelled items. With
            ' verbosity All, every non-space character that is not a letter or digit is spelled.
            If pcd.numbersOption = enNumbersOption.digits OrElse pcd.verbosity = enVerbosity.All Then
                lastchar = " "c
                For Each newchar In streng
                    If pcd.numbersOption = enNumbersOption.digits And _
                    (Char.IsDigit(newchar) Or (Char.IsDigit(lastchar) And (newchar = "."c Or newchar = ","c))) Then
                        parsed_string &= (" " & tabSpell1.get_spell(newchar) & " ")
                    ElseIf pcd.verbosity = enVerbosity.All And Not Char.IsLetterOrDigit(newchar) _
                    And Not newchar = " "c Then
                        parsed_string &= (" " & tabSpell1.get_spell(newchar) & " ")
                    Else
                        parsed_string &= newchar
                    End If
                    lastchar = newchar
                Next
            Else
                parsed_string &= streng
            End If

            ' Puts a space after every hyphen so the parts of a compound are spoken separately;
            ' this changes the length, which the marker below then reports.
            parsed_string = parsed_string.Replace("-", "- ")

            ' The arguments are the start of this word's output within ret_string, its new length
            ' and the original word length. The call is made only when the lengths differ, and
            ' before the separator space is appended.
            If (word.Length <> parsed_string.Length) Then wordMarkerCallback.Invoke(ret_string.Length, parsed_string.Length, word.Length)
            ret_string &= parsed_string & " "
        Next

        If ret_string.Length > 0 Then ret_string = ret_string.Substring(0, ret_string.Length - 1)
        ' Swapping '!' for '.' and '?' for ',' keeps the length the same, so positions already
        ' reported stay valid.
        ret_string = ret_string.Replace("!"c, "."c)
        ret_string = ret_string.Replace("?"c, ","c)

        ' Since '?' and '!' are already replaced, only '.', ',', ';' or ':' can match here. A
        ' leading one is dropped and reported as one original character removed at position 0.
        If (ret_string.IndexOfAny(".,;:?!".ToCharArray) = 0) Then
            ret_string = ret_string.Substring(1)
            wordMarkerCallback.Invoke(0, 0, 1)
        End If

        ' The trailing space is reported as one new character at the end with no original length.
        ret_string &= " "
        wordMarkerCallback.Invoke(ret_string.Length - 1, 1, 0)
        Return ret_string

    End Function


    Private Function Spell(ByVal text As String, ByVal index As Integer, ByVal brlCuID As BrailleCoding.BrailleCultureID, ByVal verbosity As enVerbosity) As String
        ' The braille path is taken only when a braille culture with braille context is given and
        ' dot spelling is not requested.
        If verbosity <> enVerbosity.SpellDots AndAlso Not brlCuID Is Nothing AndAlso brlCuID.Context = BrailleCoding.enContext.braille Then
            Spell = BrailleCoding.BrailleServices.SpellBraille(text, brlCuID, index, 0).content
            ' When braille services yield no content, the original character is described by its
            ' dot pattern instead.
            If Spell Is Nothing Then
                Spell = GetSpellText(text.Chars(index), enVerbosity.SpellDots)
            ElseIf verbosity = enVerbosity.SpellExpanded AndAlso Spell.Length = 1 Then
                Spell = GetSpellText(Spell.Chars(0), verbosity)
            End If
        Else
            Spell = GetSpellText(text.Chars(index), verbosity)
        End If
    End Function

    Public Function GetSpellText(ByVal c As Char, ByVal verbosity As enVerbosity) As String
        Dim res As String = ""
        If verbosity = enVerbosity.SpellDots Then
            ' A space, or the blank braille cell U+2800, has no dots to name, so in dot mode it is
            ' spelled as an ordinary space.
            If c = " "c OrElse c = ChrW(&H2800) Then
                verbosity = enVerbosity.Spell
                c = " "c
            End If
        End If
        Select Case verbosity
            Case enVerbosity.SpellExpanded
                res = get_ltb(c)
            Case enVerbosity.SpellDots
                ' The label comes from the long table key "dots" with an empty default, followed
                ' by the character's dot string.
                res = get_ltb_text("dots", res)
                res &= " " & Braille.Tables.char_to_dotstring(c)
                If Config.EditLocalize Then res &= ". unicode " & AscW(c).ToString
            Case Else 'enVerbosity.Alternative, enVerbosity.Reading, enVerbosity.All
                res = get_stb(c)
        End Select
        ' Any empty or whitespace-only result falls back to the short table spelling.
        If res Is Nothing OrElse res.Trim() = "" Then res = get_stb(c)
        Return res
    End Function


    '===============================================================================================================
    '==== Constructor
    '===============================================================================================================

    Public Shared Function GetParser(ByVal parserLanguage As Integer) As SimpleParser
        ' Linear search of the cache; the first parser for the language is returned. Otherwise a
        ' new one is built, which reads its files from disk, and it is cached for later calls.
        For Each p As SimpleParser In Parsers
            If p.language = parserLanguage Then Return p
        Next
        Dim new_p As New SimpleParser(parserLanguage)
        Parsers.Add(new_p)
        Return new_p
    End Function


    Public Function get_stb(ByVal c As Char) As String
        get_stb = tabSpell1.get_spell(c)
    End Function

    Public Function get_ltb(ByVal c As Char) As String
        get_ltb = tabSpell2.get_spell(c)
    End Function
    Public Function get_ltb_text(ByVal key As String, ByVal defau As String) As String
        get_ltb_text = tabSpell2.get_text(key, defau)
    End Function

    Public Sub New(ByVal lang As Integer)
        Dim mypath As String

        language = lang

        ' FindFile returns "" and logs an error when no .stb file exists, in which case the name
        ' falls back to "Parser_" and the language number.
        mypath = FindFile(Strings.Pathes.SpeechParser(language), "*.stb")
        If mypath <> "" Then
            ParserName = System.IO.Path.GetFileNameWithoutExtension(mypath)
        Else
            ParserName = "Parser_" & lang.ToString()
        End If

        tabSpell1 = New clsLocalTexts(mypath)
        tabSpell2 = New clsLocalTexts(FindFile(Strings.Pathes.SpeechParser(language), "*.ltb"))
        tabDic = New clsLocalTexts(FindFile(Strings.Pathes.SpeechParser(language), "*.dic"))


        ' Both dictionary paths are built from ParserName, so renaming the .stb file changes which
        ' dictionary files are loaded.
        Dim dictionaryBaseFile As String = Strings.Pathes.SpeechParser(lang) & "\" & ParserName
        Dim userDictionaryFile As String = Strings.Pathes.User & "\" & ParserName & ".xml"
        Dim languageID As String = ""
        Dictionary = New SpeechDictionary(dictionaryBaseFile, languageID, userDictionaryFile, language)
        Dictionary.LoadDictionaries(Nothing)

    End Sub


    ''' <summary>
    ''' Returns the full path of the first file that GetFiles reports for the pattern, so with
    ''' several matches the file system's order decides. A missing folder or file is logged and
    ''' gives "".
    ''' </summary>
    Private Function FindFile(ByVal path As String, ByVal SearchPattern As String) As String

        Dim di As New System.IO.DirectoryInfo(path)
        If di.Exists Then
            Dim f() As System.IO.FileInfo = di.GetFiles(SearchPattern)
            If f.GetLength(0) > 0 Then
                Return CType(f(0), System.IO.FileSystemInfo).FullName
            End If
        End If
        Globals.err_file.write("File '" & path & "\" & SearchPattern & "' not found", False)
        Return ""
    End Function


    ''' <summary>
    ''' Signature used by Parse_Reading to report a span: the output position, the new length and
    ''' the replaced original length.
    ''' </summary>
    Public Delegate Sub WordMarker(ByVal newpos As Integer, ByVal newlength As Integer, ByVal oldlength As Integer)

End Class

Friend Class dic

    Friend Shared Function DicCount() As Integer
        ' Total of both parser kinds, matching the number of items FillLanguageList adds.
        Return Parser.parsers.Count + SimpleParser.Parsers.Count
    End Function

    Friend Shared Sub FillLanguageList(ByVal lb As ListBox)
        lb.BeginUpdate()
        lb.Items.Clear()
        Dim prs As Parser
        Dim pl As ParserLanguageItem
        ' Parser items are added first, then SimpleParser items. Each match on the device language
        ' overwrites the selection, so the last match wins; with no match, the first item is
        ' selected.
        For Each prs In Parser.parsers
            pl = New ParserLanguageItem(prs, Nothing)
            lb.Items.Add(pl)
            If prs.LocalizationLanguage = Config.DeviceLanguage Then
                lb.SelectedItem = pl
            End If
        Next
        Dim sp As SimpleParser
        For Each sp In SimpleParser.Parsers
            pl = New ParserLanguageItem(Nothing, sp)
            lb.Items.Add(pl)
            If sp.language = Config.DeviceLanguage Then
                lb.SelectedItem = pl
            End If
        Next
        If lb.SelectedItem Is Nothing AndAlso lb.Items.Count > 0 Then
            lb.SelectedIndex = 0
        End If
        lb.EndUpdate()
    End Sub

    ''' <summary>
    ''' Holds either a Parser or a SimpleParser; ToString supplies the text the ListBox displays.
    ''' </summary>
    Private Class ParserLanguageItem
        Public p As Parser
        Public sp As SimpleParser
        Public Sub New(ByVal p As Parser, ByVal sp As SimpleParser)
            Me.p = p
            Me.sp = sp
        End Sub
        Public Overrides Function ToString() As String
            If p IsNot Nothing Then
                Return p.ParserLanguageName
            ElseIf sp IsNot Nothing Then
                Return sp.ParserName
            Else
                Return "no name available"
            End If
        End Function
    End Class


    Friend Shared Function GetSelectedParser(ByVal lb As ListBox) As Parser
        If lb.SelectedItem Is Nothing Then Return Nothing
        Dim si As ParserLanguageItem = CType(lb.SelectedItem, ParserLanguageItem)
        ' Returns Nothing when the selected item wraps a SimpleParser.
        Return si.p
    End Function
    Friend Shared Function GetSelectedDictionary(ByVal lb As ListBox) As SpeechDictionary
        If lb.SelectedItem Is Nothing Then Return Nothing
        Dim si As ParserLanguageItem = CType(lb.SelectedItem, ParserLanguageItem)
        ' A Parser's dictionary is preferred; a SimpleParser's is used only when no Parser is set.
        If si.p IsNot Nothing Then Return si.p.Dictionary
        If si.sp IsNot Nothing Then Return si.sp.Dictionary
        Return Nothing
    End Function

End Class

End Namespace
