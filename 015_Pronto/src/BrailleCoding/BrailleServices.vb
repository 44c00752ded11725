' Central static entry point for braille translation: it keeps a registry of every braille code
' object plus four default lists (reading, writing, technical reading, technical writing), and
' picks the code object to use for a language, purpose and direction. init must run before any
' lookup: it fills the registry from an XML list of computer braille tables, or switches to fixed
' G0 mode when that list is empty, then adds translators loaded by reflection from DLLs, sorts the
' registry and records its languages. FindGeneralDefault walks a fallback chain of contexts, while
' FindSpecificDefault looks up one exact culture ID; the Contract, Decontract, spelling and
' correction helpers all go through these two. The file also reads braille spelling tables and
' holds the default BRF document parameters.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports System.Resources
Imports System.Reflection
Imports System.Collections.Generic

Namespace BrailleCoding

    Public Class BrailleServices
        ''' <summary>
        ''' The starting value comes from the UI style, so screen-reader style starts in fixed G0
        ''' mode; init later overwrites it depending on whether the computer braille XML produced
        ''' any tables.
        ''' </summary>
        Private Shared _UsingFixedG0System As Boolean = (Config.UI_Style = Config.enUI_Style.screenreader)

        ''' <summary>
        ''' When True, PrepareUnicodeForBrailleDisplay hands text back unchanged instead of passing
        ''' it through the unicode-code translator of the chosen language.
        ''' </summary>
        Friend Shared Property UsingFixedG0System() As Boolean
            Get
                Return _UsingFixedG0System
            End Get
            Set(ByVal Value As Boolean)
                _UsingFixedG0System = Value
            End Set
        End Property

#Region "Braille Code Objects"

        ''' <summary>
        ''' Set by init from the device culture: the parent culture's LCID when the culture is
        ''' specific, or its own LCID when it is already neutral. It stays 0 until init runs.
        ''' </summary>
        Private Shared _NeutralSystemLCID As Integer
        ''' <summary>
        ''' Created lazily by the DefaultBRFparameters getter; it stays Nothing until that property
        ''' is first read or set.
        ''' </summary>
        Private Shared _DefaultBRFparameters As BRFparameters
        ''' <summary>
        ''' Master registry filled and sorted by init. Both FindGeneralDefault and
        ''' FindSpecificDefault fall back to it after the default lists find nothing.
        ''' </summary>
        Private Shared _AllBrailleCodes As New BrailleCodeList("all")
        ''' <summary>
        ''' Reading and writing lists serve the normal context, and the two technical lists serve
        ''' the technical context. Each list is built from a name and a suitability value, and
        ''' RestoreDefaults resets all four.
        ''' </summary>
        Friend Shared ReadingDefaultCodes As New BrailleCodeDefaults("ReadingDefs", BrailleCodeObject.enSuitabilities.forReading)
        Friend Shared WritingDefaultCodes As New BrailleCodeDefaults("WritingDefs", BrailleCodeObject.enSuitabilities.forWriting)
        Friend Shared TechnicalWritingDefaultCodes As New BrailleCodeDefaults("G0WritingDefs", BrailleCodeObject.enSuitabilities.forTechWriting)
        Friend Shared TechnicalReadingDefaultCodes As New BrailleCodeDefaults("G0ReadingDefs", BrailleCodeObject.enSuitabilities.forTechReading)
        Private Shared _Favourites As New FavouritesList
        Private Shared _BRFlcids As New BRFlcidList
        Private Shared _languages As New BrailleLanguages
        Public Shared ReadOnly Property AllBrailleCodes() As BrailleCodeList
            Get
                Return _AllBrailleCodes
            End Get
        End Property

        ' returns true if one or more BRFtranslators were found
        Public Shared Function getBRFCodes(ByRef lst As List(Of BrailleCodeObject), ByRef sel As Integer, ByVal SelectedName As String) As Boolean
            ' Builds the list of BRF-capable codes in two passes. The first pass adds codes whose
            ' translator name contains one of the preferred name fragments for the device
            ' language, in fragment order. The second pass adds every remaining BRF code in
            ' registry order. sel ends as the index of the code whose name equals SelectedName
            ' ignoring case, or -1 when none matches.
            lst.Clear()
            Dim codePref As String = ""
            ' For a device language not listed here codePref stays empty. Splitting it gives one
            ' empty fragment, and IndexOf of an empty string returns 0, so the first pass already
            ' adds every BRF code in registry order.
            Select Case Config.DeviceLanguage
                Case 1030
                    codePref = "Grade1 6dots DK,Grade2 6dots DK,Grade1 8dots DK,Grade2 8dots DK,English uncontracted, English contracted"
                Case 1031
                    codePref = "Kurzschrift, English uncontracted, English contracted"
                Case 1033
                    codePref = "English uncontracted, English contracted"
                Case 1036
                    codePref = "Grade2 French"
            End Select
            sel = -1
            ' Fragments match as substrings, so one fragment can match several translator names.
            ' Contains stops a code that matches two fragments from being added twice.
            For Each namepart As String In codePref.Split(","c)
                ' Trimming matters because some preference lists have a space after the comma, for
                ' example before "English contracted".
                namepart = namepart.Trim.ToLower
                For Each bc As BrailleCodeObject In AllBrailleCodes
                    If bc.SupportsBRF AndAlso bc.TranslatorName.content.ToLower.IndexOf(namepart) >= 0 AndAlso Not lst.Contains(bc) Then
                        lst.Add(bc)
                        If bc.TranslatorName.content.ToLower = SelectedName.ToLower Then
                            sel = lst.Count - 1
                        End If
                    End If
                Next bc
            Next namepart
            ' This pass appends the BRF codes that matched no fragment, so preferred codes always
            ' come first in lst.
            For Each bc As BrailleCodeObject In AllBrailleCodes
                If bc.SupportsBRF AndAlso Not lst.Contains(bc) Then
                    lst.Add(bc)
                    If bc.TranslatorName.content.ToLower = SelectedName.ToLower Then
                        sel = lst.Count - 1
                    End If
                End If
            Next bc
            Return lst.Count > 0
        End Function

        Public Shared ReadOnly Property Favourites() As FavouritesList
            Get
                Return _Favourites
            End Get
        End Property

        Public Shared ReadOnly Property BRFlcids() As BRFlcidList
            Get
                Return _BRFlcids
            End Get
        End Property

        ''' <summary>
        ''' Only the four default lists are reset; the master registry and favourites are left as
        ''' they are.
        ''' </summary>
        Friend Shared Sub RestoreDefaults()
            ReadingDefaultCodes.Restore()
            WritingDefaultCodes.Restore()
            TechnicalWritingDefaultCodes.Restore()
            TechnicalReadingDefaultCodes.Restore()
        End Sub

        ' returns the culture that is currently selected to output text to the screen
        Public Shared Function SystemCulture() As System.Globalization.CultureInfo
            ' A new CultureInfo is built from the device language on every call.
            Return New System.Globalization.CultureInfo(SystemLCID())
        End Function

        Public Shared Function SystemReadingCulture() As BrailleCodeObject
            ' Reading code for the device language in normal context and forward direction, with
            ' no source text for the suitability check.
            Return FindGeneralDefault(enBraillePurposes.forReading, SystemLCID(), Nothing, enBrailleContext.NormalContext, enTranslationDirection.forwards)
        End Function

        Public Shared Function NeutralSystemLCID() As Integer
            Return _NeutralSystemLCID
        End Function

        Public Shared Function SystemLCID() As Integer

            Return Config.DeviceLanguage
        End Function

        Public Shared Function ContentLCID() As Integer
            Return Audio.SpeakerContent.language
        End Function

        'returns the LCID of the language of the currently displayed contents.
        Public Shared Function NeutralContentLCID() As Integer
            Return Audio.SpeakerContent.neutralLanguage
        End Function

        Public Shared Function FindGeneralDefault(ByVal purpose As enBraillePurposes, ByVal LCID As Integer, Optional ByVal sourceStr As BrailleString = Nothing, Optional ByVal context As enBrailleContext = enBrailleContext.NormalContext, Optional ByVal direction As enTranslationDirection = enTranslationDirection.dontCare) As BrailleCodeObject
            ' Resolves a code by trying contexts in turn, each step falling to a broader one when
            ' it finds nothing. The order is: the normal reading or writing list, then the
            ' technical lists, then the grade 1 swap for uncontracted context, then the unicode
            ' computer braille code, then any suitable code in the registry. The last step creates
            ' a computer braille translator for LCID.
            Dim bc As BrailleCodeObject = Nothing
            ' The global computer braille switch overrides whatever context the caller passed, so
            ' the search goes straight to the unicode lookup.
            If Braille.BrailleSettings.MasterswitchComputerbraille Then
                context = enBrailleContext.ComputerBrailleContext
            End If
            ' Normal and uncontracted contexts both start here; only computer braille and
            ' technical context skip the default lists.
            If context <> enBrailleContext.ComputerBrailleContext AndAlso context <> enBrailleContext.TechnicalContext Then
                If purpose = enBraillePurposes.forReading Then
                    bc = ReadingDefaultCodes.FindSuitableCode(LCID, direction)
                Else
                    bc = WritingDefaultCodes.FindSuitableCode(LCID, direction)
                End If
                If bc Is Nothing Then
                    context = enBrailleContext.TechnicalContext
                Else
                    ' When the source is print text and the found code produces braille, that code
                    ' must accept the text, or the search moves on to the technical lists. For
                    ' example, a reading code found for LCID that rejects the string's content
                    ' leads on to TechnicalReadingDefaultCodes.
                    If sourceStr IsNot Nothing AndAlso sourceStr.Context = enContext.print AndAlso bc.Context = enContext.braille AndAlso Not bc.IsSuitableForString(sourceStr.content, purpose) Then
                        context = enBrailleContext.TechnicalContext
                    End If
                End If
            End If

            ' This step is reached either when the caller asked for technical context or when the
            ' normal step found nothing suitable.
            If context = enBrailleContext.TechnicalContext Then
                If purpose = enBraillePurposes.forReading Then
                    bc = TechnicalReadingDefaultCodes.FindSuitableCode(LCID, direction)
                Else
                    bc = TechnicalWritingDefaultCodes.FindSuitableCode(LCID, direction)
                End If
                If bc Is Nothing Then
                    context = enBrailleContext.ComputerBrailleContext
                End If
            End If

            ' In uncontracted context a grade 2 code is swapped for the grade 1 code of the same
            ' language, taking the LCID from the found code's own culture ID. When no grade 1 code
            ' exists, the search drops to computer braille.
            If context = enBrailleContext.UncontractedContext AndAlso bc.BrlCuID.Code = enBrailleCodes.grade2 Then
                Dim tmp As New BrailleCultureID(bc.BrlCuID.LCID, enBrailleCodes.grade1)
                Dim bc1grade As BrailleCodeObject = FindSpecificDefault(purpose, direction, tmp)
                If bc1grade Is Nothing Then
                    context = enBrailleContext.ComputerBrailleContext
                Else
                    bc = bc1grade
                End If
            End If

            If context = enBrailleContext.ComputerBrailleContext Then
                ' This replaces any earlier result with the unicode code for LCID. That code may
                ' be Nothing, and then the registry fallback below takes over.
                bc = FindSpecificDefault(purpose, direction, New BrailleCultureID(LCID, enBrailleCodes.unicode))
            End If
            If bc Is Nothing Then bc = AllBrailleCodes.FindSuitableCode(LCID, direction)
            If bc Is Nothing Then bc = BrailleCodeObject.CreateComputerBrailleTranslator(LCID)
            Return bc
        End Function

        Public Shared Function FindSpecificDefault(ByVal purpose As enBraillePurposes, ByVal direction As enTranslationDirection, ByVal BrlCuID As BrailleCultureID) As BrailleCodeObject
            ' Exact lookup of a culture ID, in this order: the normal default list for the
            ' purpose, the technical list for the purpose, then the master registry. Any purpose
            ' other than forReading, including forAnything, uses the writing lists. Only a
            ' print-context ID gets a new computer braille translator as a last resort. A
            ' braille-context ID can return Nothing, so callers check the result.
            Dim bc As BrailleCodeObject = Nothing

            If purpose = enBraillePurposes.forReading Then
                bc = ReadingDefaultCodes.FindSpecific(BrlCuID, direction)
            Else
                bc = WritingDefaultCodes.FindSpecific(BrlCuID, direction)
            End If
            If bc Is Nothing Then
                If purpose = enBraillePurposes.forReading Then
                    bc = TechnicalReadingDefaultCodes.FindSpecific(BrlCuID, direction)
                Else
                    bc = TechnicalWritingDefaultCodes.FindSpecific(BrlCuID, direction)
                End If
            End If
            If bc Is Nothing Then
                bc = AllBrailleCodes.FindSpecific(BrlCuID, direction)
            End If
            If bc Is Nothing AndAlso BrlCuID.Context = enContext.print Then
                bc = BrailleCodeObject.CreateComputerBrailleTranslator(BrlCuID.LCID)
            End If
            Return bc

        End Function

        Friend Overloads Shared Sub init()
            ' The neutral LCID is set first because it depends only on the device language and not
            ' on the registry.
            Dim ci As New CultureInfo(SystemLCID)
            If Not ci.IsNeutralCulture Then
                _NeutralSystemLCID = ci.Parent.LCID
            Else
                _NeutralSystemLCID = ci.LCID
            End If

            ' If the XML yields no tables, CreateComputerBrailleTranslator is called for each
            ' language already in LanguageList and fixed G0 mode is switched on. Otherwise the XML
            ' tables go into the registry and fixed G0 mode is switched off.
            Dim lst As List(Of BrailleCodeObject) = XMLcomputerBrailleTranslators()
            If lst Is Nothing OrElse lst.Count = 0 Then
                For Each langItem As languageItem In LanguageList
                    BrailleCodeObject.CreateComputerBrailleTranslator(langItem)
                Next langItem
                UsingFixedG0System = True
            Else
                AllBrailleCodes.AddRange(lst)
                UsingFixedG0System = False
            End If
            ' Translators from DLLs are added in both cases. The registry is then sorted, so later
            ' searches and the BRF list see the sorted order.
            AllBrailleCodes.AddRange(LoadTranslators())

            AllBrailleCodes.Sort()
            ' Each code adds its two-letter language code and major language name to LanguageList.
            ' The fixed G0 branch above reads LanguageList before this loop adds to it.
            For Each bc As BrailleCodeObject In AllBrailleCodes
                LanguageList.Add(bc.TwoLetterISOLanguageName, bc.MajorLanguageName)
            Next
        End Sub

        ' Contracts using the braille code for the purpose identified by LCID
        Public Overloads Shared Function Contract(ByVal purpose As enBraillePurposes, ByVal PrintText As String, ByVal LCID As Integer, ByVal ConvertG0 As Boolean) As BrailleString
            ' If no code that can contract is found, the print text comes back wrapped in a
            ' BrailleString with the unicode code of LCID, so callers always get a result.
            Dim bc As BrailleCodeObject = FindGeneralDefault(purpose, LCID, New BrailleString(PrintText, LCID), enBrailleContext.NormalContext, enTranslationDirection.forwards)
            If bc IsNot Nothing AndAlso bc.CanContract Then
                Return bc.Contract(PrintText, ConvertG0)
            Else
                Return New BrailleString(PrintText, New BrailleCultureID(LCID, enBrailleCodes.unicode))
            End If
        End Function

        ' Decontract
        Public Overloads Shared Function Decontract(ByVal purpose As enBraillePurposes, ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID) As BrailleString
            ' Looks up the exact culture in the back direction. If the code cannot decontract, the
            ' braille text comes back unchanged under the same culture ID.
            Dim bc As BrailleCodeObject = FindSpecificDefault(purpose, enTranslationDirection.back, BrlCuID)
            If bc IsNot Nothing AndAlso bc.CanDecontract Then
                Return bc.Decontract(BrailleText)
            Else
                Return New BrailleString(BrailleText, BrlCuID)
            End If
        End Function

        ' Overload of method above with position indexes added as parameters to be modified by the method
        Public Overloads Shared Function ContractWithIndexes(ByVal purpose As enBraillePurposes, ByVal PrintText As String, ByVal LCID As Integer, ByVal ConvertG0 As Boolean, _
                                                             Optional ByRef OutputPositions As Integer() = Nothing, _
                                                             Optional ByRef InputPositions As Integer() = Nothing, _
                                                             Optional ByRef CursorPosition As Integer = 0, _
                                                             Optional ByRef TypeForm As Byte() = Nothing, _
                                                             Optional ByVal Mode As Integer = 0) As BrailleString
            ' Selection works as in Contract. The ByRef position arrays and cursor go straight to
            ' the code object, so in the fallback branch they stay as the caller passed them.
            Dim bc As BrailleCodeObject = FindGeneralDefault(purpose, LCID, New BrailleString(PrintText, LCID), enBrailleContext.NormalContext, enTranslationDirection.forwards)
            If bc IsNot Nothing AndAlso bc.CanContract Then
                Return bc.ContractWithIndexes(PrintText, ConvertG0, OutputPositions, InputPositions, CursorPosition, TypeForm, Mode)
            Else
                Return New BrailleString(PrintText, New BrailleCultureID(LCID, enBrailleCodes.unicode))
            End If
        End Function

        ' Decontract overload with position indexes
        Public Overloads Shared Function DecontractWithIndexes(ByVal purpose As enBraillePurposes, ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID, _
                                                             Optional ByRef OutputPositions As Integer() = Nothing, _
                                                             Optional ByRef InputPositions As Integer() = Nothing, _
                                                             Optional ByRef CursorPosition As Integer = 0, _
                                                             Optional ByRef TypeForm As Byte() = Nothing, _
                                                             Optional ByVal Mode As Integer = 0) As BrailleString
            ' Selection works as in Decontract. When no code can decontract, the ByRef positions
            ' and cursor are left untouched.
            Dim bc As BrailleCodeObject = FindSpecificDefault(purpose, enTranslationDirection.back, BrlCuID)
            If bc IsNot Nothing AndAlso bc.CanDecontract Then
                Return bc.DecontractWithIndexes(BrailleText, BrlCuID, OutputPositions, InputPositions, CursorPosition, TypeForm, Mode)
            Else
                Return New BrailleString(BrailleText, BrlCuID)
            End If

        End Function

        ' Do not call in interactions with fixed G0 tables, use Contract(enBraillePurposes.forReading, .........) instead
        Public Overloads Shared Function Contract(ByVal PrintText As String, Optional ByVal NoCapitalSigns As Boolean = False, _
                                                  Optional ByVal UseReadingLanguage As Boolean = False, _
                                                  Optional ByVal LCID As Integer = 0, _
                                                  Optional ByRef IndexPos As Integer = -1) As String

            ' Empty text returns at once, before any code lookup.
            If PrintText = "" Then Return PrintText
            ' Hmm. This can be a problem: Grade2 translators are often not capable of contracting names, and
            ' the grade1 translator may not be the locally installed one since it is just available for embossing.
            ' Therefore use the locally installed brcode rather than the grade2 translator when displaying names and
            ' similar stuff referring to contents language.
            If LCID = 0 Then
                ' An LCID of 0 means the language is chosen here: the content language when
                ' UseReadingLanguage is set, the device language otherwise.
                If UseReadingLanguage Then
                    LCID = ContentLCID()
                Else
                    LCID = SystemLCID()
                End If
            End If
            Dim bc As BrailleCodeObject = FindGeneralDefault(enBraillePurposes.forReading, LCID, New BrailleString(PrintText, LCID), enBrailleContext.NormalContext, enTranslationDirection.forwards)    ' Ignore the BrailleString, it is required for other platforms
            ' IndexPos is set to -1 when the chosen code cannot track indexes. That sends the call
            ' to plain Contract below, and the caller's ByRef IndexPos reads -1 afterwards.
            If IndexPos >= 0 And Not bc.DoesIndexes Then IndexPos = -1
            ' Text is lower-cased only for codes that produce braille, so those codes see no
            ' capitals to mark.
            If NoCapitalSigns AndAlso bc.Context = enContext.braille Then
                PrintText = PrintText.ToLower
            End If
            If IndexPos < 0 Then
                Return bc.Contract(PrintText, True)
            Else
                ' IndexPos is passed ByRef as the cursor position, so whatever the code object
                ' writes there reaches the caller.
                Return bc.ContractWithIndexes(PrintText, True, Nothing, Nothing, IndexPos, Nothing, 0)
            End If
        End Function

        ' Called before text is handed over to the Unicode Braille display. All languages are based on the uncontracted B6 tables, so the local system language should be used.
        ' This generally serves for displaying printing on the screen. However, to support Grade0 Grade2 and possibly uncontracted 8dot, if such tables were implemented,
        ' the set of UnicodeCodeObjects should have an extra flag: braillecode. In this case the exact code should be used to match the presumable code for the next Braille input.
        Public Shared Function PrepareUnicodeForBrailleDisplay(ByVal contents As String, Optional ByVal UseContentLanguage As Boolean = False, Optional ByVal LCID As Integer = 0) As String
            ' In fixed G0 mode the text is returned untouched and no language lookup happens.
            If UsingFixedG0System Then
                Return contents
            End If
            If LCID = 0 Then
                If UseContentLanguage Then LCID = ContentLCID() Else LCID = SystemLCID()
            End If
            ' Uses the unicode-code culture of the chosen language, for reading and in the forward
            ' direction; with no such code the text passes through unchanged.
            Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.forwards, New BrailleCultureID(LCID, enBrailleCodes.unicode))
            If bc IsNot Nothing Then
                Return bc.Contract(contents, True)
            Else
                Return contents
            End If
        End Function

        ' Called when user wants to locate and navigate through printing and converts a word of Braille into Printing.
        ' Cursor points to the position in the word to display.
        ' The BrailleString returned contains the print context of the letter. 
        ' This may in some cases be a combination of letters joined together like ch, sch and similar stuff, which may be spoken as prefix forms.
        ' the IndexPos defaults to the rightmost character of the word.

        Public Shared Function SpellBraille(ByVal BrailleWord As String, ByVal BrlCuID As BrailleCultureID, ByVal Cursor As Integer, Optional ByVal level As Integer = 0) As BrailleString
            ' A missing culture ID gives Nothing rather than an exception.
            If BrlCuID Is Nothing Then
                Return Nothing
            End If
            If BrlCuID.Context = enContext.print Then
                ' Print context needs no translator: the single character at Cursor comes back
                ' under the print version of the culture. Cursor must lie inside BrailleWord, or
                ' Chars throws.
                Return New BrailleString(New String(BrailleWord.Chars(Cursor), 1), BrlCuID.PrintVersion)
            Else
                ' forAnything is not forReading, so FindSpecificDefault searches the writing lists
                ' before the registry.
                Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forAnything, enTranslationDirection.dontCare, BrlCuID)
                If bc Is Nothing Then
                    Return Nothing
                Else
                    Return bc.SpellBraille(BrailleWord, BrlCuID, Cursor)
                End If
            End If
        End Function

        ' Interpret AsciiString as ascii text in Braille Code Culture, and convert to BrailleString
        Public Shared Function AsciiBrailleToUnicodeBraille(ByVal AsciiString As String, ByVal BrlCuID As BrailleCultureID) As BrailleString
            ' These strings are always Braille in 6byte Unicode
            If BrlCuID.Context = enContext.print Then
                ' Print-context IDs give Nothing, since there is no braille to convert.
                Return Nothing

            Else
                ' The code object converts the ASCII braille, and the result is tagged with the
                ' caller's culture ID, not the code's.
                Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forAnything, enTranslationDirection.dontCare, BrlCuID)
                If bc Is Nothing Then
                    Return Nothing
                Else
                    Return New BrailleString(bc.AsciiBrailleToUnicodeBraille(AsciiString), BrlCuID)
                End If
            End If
        End Function

        ' checks the content of the string rendered braille, print or neutral context. If it is a brailleString or NeutralString using braille coding,
        ' It converts numbers to digits and may perform other best guess corrections.
        ' BrlStr is changed to the corrected binary braille code.
        Public Shared Function CorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
            ' Only braille-context strings go to the writing code; strings in print or neutral
            ' context return False unchanged.
            If BrlStr.BrlCuID.Context = enContext.braille Then
                Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.dontCare, BrlStr.BrlCuID)
                If bc Is Nothing Then Return False
                Return bc.CorrectNumericString(BrlStr)
            Else
                Return False
            End If
        End Function

        Public Shared Function CorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
            ' Unlike CorrectNumericString, this makes no context check. For a print-context ID,
            ' FindSpecificDefault can still create a computer braille translator to do the
            ' correction.
            Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.dontCare, BrlStr.BrlCuID)
            If bc Is Nothing Then
                Return False
            Else
                Return bc.CorrectAutocapitalString(BrlStr, capOption)
            End If
        End Function

        Public Shared Function FindBrailleCodeObjectByName(ByVal name As String) As BrailleCodeObject
            Return AllBrailleCodes.FindByName(name)
        End Function

        Public Shared Function FindBrailleCodeObjectByCodeName(ByVal name As String) As BrailleCodeObject
            Return AllBrailleCodes.FindByCodeName(name)
        End Function

        Friend Shared Sub SetDefaultG0Tables()
            ' Picks the writing code for the device language's unicode culture and has it set its
            ' G0 tables; if no code is found, nothing changes.
            Dim bc As BrailleCodeObject = FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.dontCare, New BrailleCultureID(SystemLCID(), enBrailleCodes.unicode))
            If bc Is Nothing Then Exit Sub
            bc.SetG0Tables()
        End Sub

        Private Shared Function XMLcomputerBrailleTranslators() As List(Of BrailleCodeObject)
            ' Reads computerbraille.xml from the localized path. It skips leading non-element
            ' nodes such as the XML declaration, requires a ComputerBraille root, and creates one
            ' code object from the inner XML of each child node.
            Dim CBcodeTables As New List(Of BrailleCodeObject)
            Try
                Dim n As XmlNode
                Dim Xdoc As New XmlDocument
                Xdoc.Load(Strings.Pathes.Localize(-1) & "\computerbraille.xml")
                ' Remove xml headers if present
                n = Xdoc.FirstChild
                Do While n.NodeType <> XmlNodeType.Element
                    n = n.NextSibling
                Loop
                If n.Name <> "ComputerBraille" Then
                    ' A wrong root returns Nothing rather than an empty list; init treats both
                    ' cases the same way.
                    Return Nothing
                End If
                n = n.FirstChild
                Do While n IsNot Nothing
                    Dim bco As BrailleCodeObject = BrailleCodeObject.Create(n.InnerXml, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                    CBcodeTables.Add(bco)
                    n = n.NextSibling
                Loop
            Catch ex As Exception
                ' Any failure, such as a missing file or a child that fails to parse, discards the
                ' tables already parsed, so the result is all or nothing.
                CBcodeTables.Clear()
            End Try
            Return CBcodeTables
        End Function

        Friend Shared Function LoadTranslators() As List(Of BrailleCodeObject)
            Dim Translators As New List(Of BrailleCodeObject)
            ' Searches only the local directory, without subdirectories, for DLL files that match
            ' the grade 2 translator file pattern.
            Dim libdir As New DirectoryInfo(Strings.Pathes.Local)
            LoadTransInDir(libdir, "ProntoGrade2*.dll", Translators)
            Return Translators
        End Function

        Private Shared Sub LoadTransInDir(ByVal di As DirectoryInfo, ByVal searchPattern As String, ByRef Translators As List(Of BrailleCodeObject))
            ' A missing directory simply adds no translators.
            If Not di.Exists Then
                Exit Sub
            End If
            Dim filesfound() As FileInfo = di.GetFiles(searchPattern)
            If filesfound.GetLength(0) > 0 Then
                For Each fi As FileInfo In filesfound
                    CallLoader(fi.FullName, Translators)
                Next
            End If
        End Sub

        Private Shared Sub CallLoader(ByVal fullName As String, ByRef Translators As List(Of BrailleCodeObject))
            Dim myAssembly As [Assembly]
            Dim myModule As [Module]
            Dim myType As Type
            Dim myObject As Object
            Dim myMethod As MethodInfo
            Try
                ' Loads the assembly and takes its first module. It expects a type named after the
                ' module file without its extension, plus ".Translators", that has a
                ' GetTranslators method. An instance is created from that type name and the method
                ' is called with no arguments. Its result is added only if the type name is List`1
                ' and it converts to List(Of BrailleCodeObject). Any exception skips this file and
                ' leaves the list as it was.
                myAssembly = [Assembly].LoadFrom(fullName)
                myModule = myAssembly.GetModules()(0)
                myType = myModule.GetType(Strings.Pathes.remove_ext(myModule.Name) & ".Translators")
                myMethod = myType.GetMethod("GetTranslators")
                If myMethod IsNot Nothing Then
                    myObject = myAssembly.CreateInstance(myType.ToString)
                    Dim translatorsArrayList As Object = myMethod.Invoke(myObject, Nothing)
                    If translatorsArrayList.GetType.Name = "List`1" Then
                        Translators.AddRange(CType(translatorsArrayList, List(Of BrailleCodeObject)))
                    End If
                End If
            Catch ex As Exception
                Exit Sub            'continue with next file
            End Try
        End Sub

#End Region

#Region "Unicode Braille"

        Public Shared Function isBrailleUnicode(ByVal c As Char) As Boolean
            ' True only for the 256 code points of the Unicode Braille Patterns block, U+2800 to
            ' U+28FF.
            Return (&H2800 <= AscW(c)) And (AscW(c) <= &H28FF)
        End Function

        ''' <summary>
        ''' Maps braille characters to spellings read from a key=value text file. Lookup is a linear
        ''' scan that returns the first match.
        ''' </summary>
        Public Class BrailleSpellings
            Private Structure brailleSpelling
                Dim brailleChar As Integer
                Dim spelling As String
                Public Sub New(c As Integer, s As String)
                    brailleChar = c
                    spelling = s
                End Sub
            End Structure

            Private list As List(Of brailleSpelling)

            ''' <summary>
            ''' Reads the file from the speech parser path for lcid. With an empty section name
            ''' every line counts. Otherwise only lines after the matching [section] header count,
            ''' and reading stops at the next bracketed header. Lines starting with # or - are
            ''' comments.
            ''' </summary>
            Public Sub New(ByVal fn As String, ByVal lcid As Integer, ByVal section As String)
                Dim sr As IO.StreamReader = Nothing
                list = New List(Of brailleSpelling)
                Try
                    sr = New IO.StreamReader(Strings.Pathes.SpeechParser(lcid) & "\" & fn)
                    Dim inBrailleSection As Boolean = String.IsNullOrEmpty(section)

                    Dim line As String = sr.ReadLine
                    Dim o As Integer
                    While line IsNot Nothing
                        ' o is the position of '='. It is forced to -1 for comments and headers so
                        ' those lines are never parsed as entries. A line that starts with '=' has
                        ' o = 0 and is skipped as well.
                        o = line.IndexOf("="c)
                        If line.StartsWith("#") OrElse line.StartsWith("-") Then
                            o = -1
                        ElseIf line.StartsWith("[") Then
                            Dim j As Integer = line.IndexOf("]")
                            ' A header needs at least one character between the brackets. "[]"
                            ' gives j = 1 and is then treated like an ordinary line.
                            If j > 1 Then
                                o = -1
                                If line.Substring(1, j - 1) = section Then
                                    inBrailleSection = True
                                ElseIf inBrailleSection Then
                                    Exit While
                                End If
                            End If
                        End If

                        Dim c As Integer = -1
                        If inBrailleSection AndAlso o > 0 Then
                            Dim charPart As String = line.Substring(0, o).Trim
                            Try
                                ' Keys are hex with a 0x prefix, or decimal. For example "0x2801"
                                ' parses to 10241, which is inside the accepted range.
                                If charPart.ToLower.StartsWith("0x") Then
                                    c = Integer.Parse(charPart.Substring(2), Globalization.NumberStyles.AllowHexSpecifier)
                                Else
                                    c = Integer.Parse(charPart)
                                End If
                            Catch ex As Exception
                                ' A bad key is logged and c stays -1, so the range check below
                                ' drops the line.
                                err_file.write("Error in braille code symbol table: " & fn & ". Line: " & line, False)
                            End Try
                            ' 10240 to 10495 is the same range as isBrailleUnicode (&H2800 to
                            ' &H28FF); values outside it are dropped without logging.
                            If 10240 <= c AndAlso c <= 10495 Then
                                Dim bs As New brailleSpelling()
                                bs.brailleChar = c
                                bs.spelling = line.Substring(o + 1).Trim
                                list.Add(bs)
                            End If
                        End If
                        line = sr.ReadLine
                    End While
                Catch ex As Exception
                    err_file.write("Error reading: " & fn & " " & ex.Message, False)
                End Try
                ' The reader is closed after both normal completion and a caught error, and
                ' entries read before an error are kept.
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Sub

            ''' <summary>
            ''' With duplicate keys the earliest entry wins; a character with no entry gives
            ''' Nothing.
            ''' </summary>
            Public Function findSpelling(ByVal c As Integer) As String
                For Each bs As brailleSpelling In list
                    If bs.brailleChar = c Then Return bs.spelling
                Next
                Return Nothing
            End Function

        End Class

#End Region

#Region "Language Support Information"

        Public Shared ReadOnly Property LanguageList() As BrailleLanguages
            Get
                Return _languages
            End Get
        End Property
#End Region

#Region "Default BRF document creation parameters"

        Public Shared Property DefaultBRFparameters() As BRFparameters
            Get
                ' The first read creates a BRFdefaults instance.
                If _DefaultBRFparameters Is Nothing Then _DefaultBRFparameters = New BRFdefaults
                Return _DefaultBRFparameters
            End Get
            Set(ByVal value As BRFparameters)
                ' Setting stores the value and also writes it to BrailleCodes.xml under
                ' BRFparameters.
                _DefaultBRFparameters = value
                FormReader.WriteUserData(_DefaultBRFparameters, "BrailleCodes.xml", "BRFparameters")
            End Set
        End Property

        ''' <summary>
        ''' Language entry that is ordered and compared for equality by two-letter code only, so two
        ''' items with the same code but different names count as equal. ToString shows the name.
        ''' </summary>
        Friend Class languageItem
            Implements IComparable, IEquatable(Of languageItem)
            Public ReadOnly languageName As String
            Public ReadOnly twoLetterCode As String

            Public Sub New(ByVal twoLetterCode As String, ByVal languageName As String)
                Me.languageName = languageName
                Me.twoLetterCode = twoLetterCode
            End Sub

            Public Overrides Function ToString() As String
                Return languageName
            End Function


            Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
                If TypeOf obj Is languageItem Then
                    Return Me.twoLetterCode.CompareTo(DirectCast(obj, languageItem).twoLetterCode)
                Else
                    Throw New ArgumentException("Object is not a languageItem")
                End If
            End Function

            ''' <summary>
            ''' TypeOf is False for Nothing, so a Nothing argument throws ArgumentException instead
            ''' of returning False.
            ''' </summary>
            Public Overloads Function Equals(other As languageItem) As Boolean Implements IEquatable(Of languageItem).Equals
                If TypeOf other Is languageItem Then
                    Return Me.twoLetterCode = DirectCast(other, languageItem).twoLetterCode
                Else
                    Throw New ArgumentException("Object is not a languageItem")
                End If
            End Function
        End Class

        ''' <summary>
        ''' BRF parameters whose setToDefaults first applies built-in values and then reads the user
        ''' data saved by the DefaultBRFparameters setter.
        ''' </summary>
        Friend Class BRFdefaults
            Inherits BRFparameters
            Public Sub New()
            End Sub

            Public Overrides Sub setToDefaults()
                formatOnSave = True
                stripFormatOnOpen = True
                stripPageNumbers = True
                stripPageBreaks = True
                usesUpperCaseCodes = True
                usesUpperExtCodes = True
                includePageBreaks = True
                includePageNumbers = True
                minSpacesBeforePageNumber = 3
                lineWidth = 40
                pageLength = 26
                ' This read comes last so that saved user values replace the built-in ones set
                ' above.
                FormReader.ReadUserData(Me, "BrailleCodes.xml", "BRFparameters")
            End Sub
        End Class
#End Region

    End Class
End Namespace
