' Describes one braille code and builds it from an XML fragment made of sibling elements. Create
' parses names, culture, dot width, table paths, default markers and favourite markers, rejects
' incomplete results, and registers the new object in the shared BrailleServices collections.
' Translation work goes to optional delegates passed to Create; the capability flags come from
' which delegates exist. The public methods dispatch to those delegates and fall back to
' table-based or pass-through behaviour when they are absent. Print/braille position arrays come
' from the indexed delegates or, failing those, from a word-by-word alignment. Equality is by
' translator name, and ordering is by language with the system language first.
Imports System.Globalization
Imports System.Xml

Namespace BrailleCoding
''' <summary>
''' Instances only come from the shared Create function, because the constructor is private. Every
''' field is set during creation and exposed read-only afterwards.
''' </summary>
Public Class BrailleCodeObject
    Implements IBrailleString, IComparable(Of BrailleCodeObject)

    ''' <summary>
    ''' Keys for the default Suitability property. The two plain kinds are derived from the
    ''' contract/decontract capability, and the two technical kinds come from XML flags or from
    ''' print context.
    ''' </summary>
    Public Enum enSuitabilities
        forReading
        forWriting
        forTechReading
        forTechWriting
    End Enum

    Private _TranslatorName As BrailleString
    Private _BrailleCodeName As BrailleString
    Private _FriendlyName As BrailleString
    ''' <summary>
    ''' Taken verbatim from the ComputerBraillePrefix and ComputerBraillePostfix elements. They stay
    ''' Nothing when the XML has no such element.
    ''' </summary>
    Private _ComputerBraillePrefix As String
    Private _ComputerBraillePostfix As String
    Private _CultureName As BrailleString
    Private _BrlCuID As BrailleCultureID
    Private _CanContract As Boolean
    Private _CanDecontract As Boolean
    Private _DoesIndexes As Boolean
    ''' <summary>
    ''' Paths of custom computer braille tables, braille-to-unicode and unicode-to-braille. They are
    ''' left Nothing when the XML asks for Default tables, and G0Contract and SetG0Tables then take
    ''' their fallback branches.
    ''' </summary>
    Private G0TableB2U As String
    Private G0TableU2B As String
    Private _DotWidth As enDotWidths
    ''' <summary>
    ''' Technical suitability flags. They are set by the SuitableTech elements and forced on for
    ''' print-context codes.
    ''' </summary>
    Private TechReading As Boolean
    Private TechWriting As Boolean
    ''' <summary>
    ''' Starts True in Create and is cleared only by a NotSuitableForWriting element. It still needs
    ''' CanDecontract to make IsSuitableForWriting true.
    ''' </summary>
    Private SuitableForWriting As Boolean
    Public ReadOnly Property TranslatorName() As BrailleString
        Get
            Return _TranslatorName
        End Get
    End Property
    Public ReadOnly Property BrailleCodeName() As BrailleString
        Get
            Return _BrailleCodeName
        End Get
    End Property
    Public ReadOnly Property FriendlyName() As BrailleString
        Get
            ' FriendlyName is optional in the XML, so without it callers get the braille code name
            ' instead.
            If _FriendlyName Is Nothing Then Return Me.BrailleCodeName
            Return _FriendlyName
        End Get
    End Property
    Public ReadOnly Property ComputerBraillePrefix() As String
        Get
            Return _ComputerBraillePrefix
        End Get
    End Property
    Public ReadOnly Property ComputerBraillePostfix() As String
        Get
            Return _ComputerBraillePostfix
        End Get
    End Property
    Public ReadOnly Property CultureName() As BrailleString
        Get
            Return _CultureName
        End Get
    End Property
    Public ReadOnly Property BrlCuID() As BrailleCultureID
        Get
            Return _BrlCuID
        End Get
    End Property
    ''' <summary>
    ''' LCID and Context read through BrlCuID. Create refuses to return an object whose BrlCuID is
    ''' Nothing, so these are usable on any instance it hands out.
    ''' </summary>
    Public ReadOnly Property LCID() As Integer
        Get
            Return BrlCuID.LCID
        End Get
    End Property
    Public ReadOnly Property Context() As enContext
        Get
            Return BrlCuID.Context
        End Get
    End Property
    Public ReadOnly Property CanContract() As Boolean
        Get
            Return _CanContract
        End Get
    End Property
    Public ReadOnly Property CanDecontract() As Boolean
        Get
            Return _CanDecontract
        End Get
    End Property
    Public ReadOnly Property DoesIndexes() As Boolean
        Get
            Return _DoesIndexes
        End Get
    End Property
    ''' <summary>
    ''' The default indexer lets callers write code(enSuitabilities.forWriting). Any value outside
    ''' the four cases yields False.
    ''' </summary>
    Default Public ReadOnly Property Suitability(ByVal s As enSuitabilities) As Boolean
        Get
            Select Case s
                Case enSuitabilities.forReading
                    Return IsSuitableForReading()
                Case enSuitabilities.forWriting
                    Return IsSuitableForWriting()
                Case enSuitabilities.forTechReading
                    Return TechReading
                Case enSuitabilities.forTechWriting
                    Return TechWriting
            End Select
            Return False
        End Get
    End Property
    Public ReadOnly Property DotWidth() As enDotWidths
        Get
            Return _DotWidth
        End Get
    End Property
    ''' <summary>
    ''' True when no custom unicode-to-braille table path is held, as happens when the XML named
    ''' Default tables.
    ''' </summary>
    Public ReadOnly Property UsingFixedG0Tables() As Boolean
        Get
            Return G0TableU2B = Nothing
        End Get
    End Property
#Region "Instantiation"
    ''' <summary>
    ''' Private so that the validation and registration in Create cannot be skipped.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Builds a computer braille code for one language. It marks the code as reading, writing and
    ''' technical default for that two-letter code, but each marker only counts when
    ''' CultureApplicableToMachine matches it against the device language. For example, "de" on an
    ''' "en-GB" device registers no defaults. A favourite entry is added only for the system
    ''' culture's language.
    ''' </summary>
    Friend Shared Function CreateComputerBrailleTranslator(ByVal languageInfo As BrailleServices.languageItem) As BrailleCodeObject
        Dim transDetails As String = "<WriteDef>" & languageInfo.twoLetterCode & "</WriteDef>" & _
                                     "<ReadDef>" & languageInfo.twoLetterCode & "</ReadDef>" & _
                                     "<G0WriteDef>" & languageInfo.twoLetterCode & "</G0WriteDef>" & _
                                     "<G0ReadDef>" & languageInfo.twoLetterCode & "</G0ReadDef>"
        ' The favourite carries a Machine element with the same code, so it must also pass the
        ' device-language check inside Create.
        If languageInfo.twoLetterCode = BrailleServices.SystemCulture().TwoLetterISOLanguageName Then
            transDetails &= "<Favourite><Machine>" & languageInfo.twoLetterCode & "</Machine><Name Language=""" & _
                Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</Name></Favourite>"
        End If
        Dim xlator As BrailleCodeObject = Create("<TranslatorName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & " (" & languageInfo.languageName & ")</TranslatorName>" & _
                                       "<BrailleCodeName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</BrailleCodeName>" & _
                                       "<CultureName Language=""" & Config.DeviceLanguage.ToString & """>" & languageInfo.languageName & "</CultureName>" & _
                                       "<ISOlanguage>" & languageInfo.twoLetterCode & "</ISOlanguage><Width>8-dot</Width><TableU2B>Default</TableU2B><TableB2U>Default</TableB2U>" & _
                                       transDetails)
        ' Create returns Nothing when validation fails, and then nothing is registered.
        If xlator IsNot Nothing Then
            BrailleServices.AllBrailleCodes.Add(xlator)
        End If
        Return xlator
    End Function
    ''' <summary>
    ''' Builds a computer braille code from a locale ID. The XML carries no default or favourite
    ''' markers, so the code only joins the code list and the language list. Because the XML
    ''' contains an ISOlanguage element, Create replaces the passed culture ID with one built from
    ''' the two-letter name.
    ''' </summary>
    Friend Shared Function CreateComputerBrailleTranslator(ByVal LCID As Integer) As BrailleCodeObject
        Dim ipBrlCuID As New BrailleCultureID(LCID, enBrailleCodes.unicode)

        Dim xlator As BrailleCodeObject = Create("<TranslatorName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & " (" & ipBrlCuID.MajorLanguageName & ")</TranslatorName>" & _
                                       "<BrailleCodeName Language=""" & Config.DeviceLanguage.ToString & """>" & Strings.General.BrailleCodeName_ComputerBraille & "</BrailleCodeName>" & _
                                       "<CultureName Language=""" & Config.DeviceLanguage.ToString & """>" & ipBrlCuID.MajorLanguageName & "</CultureName>" & _
                                       "<ISOlanguage>" & ipBrlCuID.TwoLetterISOLanguageName & "</ISOlanguage><Width>8-dot</Width><TableU2B>Default</TableU2B><TableB2U>Default</TableB2U>", ipBrlCuID)
        If xlator IsNot Nothing Then
            BrailleServices.AllBrailleCodes.Add(xlator)
            ' The list is re-sorted with CompareTo, so the new code lands among those of its
            ' language and the system language stays first.
            BrailleServices.AllBrailleCodes.Sort()
            ' The language list is keyed by the two-letter name, with the major language name as
            ' the value.
            BrailleServices.LanguageList.Add(xlator.TwoLetterISOLanguageName, xlator.MajorLanguageName)
        End If
        Return xlator
    End Function
    ''' <summary>
    ''' Picks one of several localized names for the same field. A name in the neutral system
    ''' language always wins. Otherwise an English name replaces the current one unless the current
    ''' one is already in the system language, and otherwise the first name seen is kept. For
    ''' example, a French name, then an English one, then a German one leaves the English one.
    ''' </summary>
    Private Shared Sub xlatorSetName(ByRef name As BrailleString, ByVal n As XmlNode)
        Dim newName As New BrailleString(n.InnerText, Helpers.getLanguageAttribute(n))
        If name Is Nothing OrElse newName.LCID = BrailleServices.NeutralSystemLCID() Then
            name = newName
        ElseIf name.LCID <> BrailleServices.NeutralSystemLCID() AndAlso newName.BrlCuID.TwoLetterISOLanguageName = "en" Then
            name = newName
        End If
    End Sub
    'Instantiate a new BrailleCodeObject from the specified XML data
    Public Shared Function Create(ByVal TransDetails As String, Optional ByVal ipBrlCuID As BrailleCultureID = Nothing, _
                Optional ByVal FN_Contract As fnContract = Nothing, _
                Optional ByVal FN_Decontract As fnDecontract = Nothing, _
                Optional ByVal FN_ContractWithIndexes As fnContractWithIndexes = Nothing, _
                Optional ByVal FN_DecontractWithIndexes As fnDecontractWithIndexes = Nothing, _
                Optional ByVal FN_SpellBraille As fnSpellBraille = Nothing, _
                Optional ByVal FN_AsciiBrailleToUnicodeBraille As fnAsciiBrailleToUnicodeBraille = Nothing, _
                Optional ByVal FN_UnicodeBrailleToAsciiBraille As fnUnicodeBrailleToAsciiBraille = Nothing, _
                Optional ByVal FN_CanContractString As fnCanContractString = Nothing, _
                Optional ByVal FN_IsSentenceEnd As fnIsSentenceEnd = Nothing, _
                Optional ByVal FN_ParseBeforeContract As fnParseBeforeContract = Nothing, _
                Optional ByVal FN_CorrectNumericString As fnCorrectNumericString = Nothing, _
                Optional ByVal FN_CorrectAutocapitalString As fnCorrectAutocapitalString = Nothing _
                ) As BrailleCodeObject
        ' Defaults set here hold unless XML elements override them: 8-dot, not technical, suitable
        ' for writing.
        Dim xlator As New BrailleCodeObject
        If ipBrlCuID Is Nothing Then
            xlator._BrlCuID = Nothing
        Else
            ' The caller's culture ID is cloned, so later changes to it do not reach this code.
            xlator._BrlCuID = ipBrlCuID.clone
        End If
        xlator._DotWidth = enDotWidths.Dots8
        xlator.TechReading = False
        xlator.TechWriting = False
        xlator.SuitableForWriting = True
        Dim isReadingDefault As Boolean = False
        Dim isWritingDefault As Boolean = False
        Dim isTechReadingDefault As Boolean = False
        Dim isTechWritingDefault As Boolean = False

        Dim newFavourites As New List(Of FavouritesItem)
        Dim useDefaultTablePaths As Boolean = False
        Try
            Dim xmlDoc As New XmlDocument
            ' Wrapping the fragment in one root element lets callers pass several top-level
            ' elements without a root of their own.
            xmlDoc.LoadXml("<BC>" + TransDetails + "</BC>")
            Dim n1 As XmlNode = xmlDoc.FirstChild
            n1 = n1.FirstChild
            While n1 IsNot Nothing
                ' Elements are handled in document order and unknown names are ignored. A
                ' Favourite that names Computer braille reads xlator.LCID, so the culture must
                ' already be known from ipBrlCuID or an earlier ISOlanguage element.
                Select Case n1.Name
                    Case "ReadDef"
                        ' A default marker only counts when its culture applies to this device.
                        ' See CultureApplicableToMachine.
                        If CultureApplicableToMachine(n1) Then isReadingDefault = True
                    Case "WriteDef"
                        If CultureApplicableToMachine(n1) Then isWritingDefault = True
                    Case "G0ReadDef"
                        If CultureApplicableToMachine(n1) Then isTechReadingDefault = True
                    Case "G0WriteDef"
                        If CultureApplicableToMachine(n1) Then isTechWritingDefault = True
                    Case "TranslatorName"
                        xlatorSetName(xlator._TranslatorName, n1)
                    Case "CultureName"
                        xlatorSetName(xlator._CultureName, n1)
                    Case "BrailleCodeName"
                        xlatorSetName(xlator._BrailleCodeName, n1)
                    Case "FriendlyName"
                        xlatorSetName(xlator._FriendlyName, n1)
                    Case "ComputerBraillePrefix"
                        xlator._ComputerBraillePrefix = n1.InnerText
                    Case "ComputerBraillePostfix"
                        xlator._ComputerBraillePostfix = n1.InnerText
                    Case "ISOlanguage"
                        ' An unrecognized culture name throws here, which ends parsing at this
                        ' element. This element also replaces any culture ID passed by the caller.
                        Dim objCultureInfo As New CultureInfo(n1.InnerText)
                        xlator._BrlCuID = New BrailleCultureID(objCultureInfo.LCID, enBrailleCodes.unicode)
                    Case "Width"
                        ' Any width text other than "6-dot" leaves the 8-dot default in place.
                        If n1.InnerText = "6-dot" Then xlator._DotWidth = enDotWidths.Dots6
                    Case "NotSuitableForWriting"
                        xlator.SuitableForWriting = False
                    Case "SuitableTechReading"
                        xlator.TechReading = True
                    Case "SuitableTechWriting"
                        xlator.TechWriting = True
                    ' The two table elements share one flag, so whichever comes last decides. A
                    ' custom TableU2B followed by TableB2U Default means default tables, and the
                    ' custom path is then cleared for print-context codes.
                    Case "TableU2B"
                        If n1.InnerText = "Default" Then
                            useDefaultTablePaths = True
                        Else
                            xlator.G0TableU2B = n1.InnerText
                            useDefaultTablePaths = False
                        End If
                    Case "TableB2U"
                        If n1.InnerText = "Default" Then
                            useDefaultTablePaths = True
                        Else
                            xlator.G0TableB2U = n1.InnerText
                            useDefaultTablePaths = False
                        End If
                    ' Both spellings are accepted. A new favourite pairs this code with itself
                    ' until WritingTranslator or ReadingTranslator elements name other codes.
                    Case "Favourite", "Favorite"
                        Dim NewItem As New FavouritesItem
                        NewItem.readingBrailleCode = xlator
                        NewItem.writingBrailleCode = xlator
                        Dim suitableForMachine As Boolean = True
                        Dim nP As XmlNode = n1.FirstChild
                        While nP IsNot Nothing
                            Select Case nP.Name
                                Case "Machine"
                                    ' With no Machine element the favourite applies to every
                                    ' device.
                                    suitableForMachine = CultureApplicableToMachine(nP)
                                Case "Name"
                                    NewItem.name = nP.InnerText
                                    NewItem.nameLang = Helpers.getLanguageAttribute(nP)
                                Case "WritingTranslator"
                                    Dim newWriter As BrailleCodeObject = Nothing
                                    ' The literal "Computer braille" stands for the writing
                                    ' default of this code's own language, not for a code looked
                                    ' up by name.
                                    If nP.InnerText = "Computer braille" Then
                                        'Find the appropriate computer braille code for this translator
                                        newWriter = BrailleServices.FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.dontCare, New BrailleCultureID(xlator.LCID, enBrailleCodes.unicode))
                                    Else
                                        newWriter = BrailleServices.FindBrailleCodeObjectByName(nP.InnerText)
                                    End If
                                    ' If the lookup finds nothing, the favourite keeps this code
                                    ' for that role.
                                    If newWriter IsNot Nothing Then NewItem.writingBrailleCode = newWriter
                                Case "ReadingTranslator"
                                    Dim newReader As BrailleCodeObject = Nothing
                                    If nP.InnerText = "Computer braille" Then
                                        'Find the appropriate computer braille code for this translator
                                        newReader = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.dontCare, New BrailleCultureID(xlator.LCID, enBrailleCodes.unicode))
                                    Else
                                        newReader = BrailleServices.FindBrailleCodeObjectByName(nP.InnerText)
                                    End If
                                    If newReader IsNot Nothing Then NewItem.readingBrailleCode = newReader
                            End Select
                            nP = nP.NextSibling
                        End While
                        ' Favourites without a Name element are dropped. They are collected here
                        ' and only registered after validation succeeds.
                        If suitableForMachine AndAlso NewItem.name IsNot Nothing Then newFavourites.Add(NewItem)
                End Select
                n1 = n1.NextSibling
            End While
        Catch ex As Exception
            ' A parse failure is logged and swallowed. Whatever was read before the failing
            ' element then goes through the checks below, which decide whether an object is
            ' returned.
            Globals.err_file.write("Exception in Braille Translator XML", False)
        End Try

        ' Translator name, culture name, braille code name and culture ID are all mandatory.
        ' Missing any of them gives Nothing, and nothing is registered in the shared collections.
        If xlator.TranslatorName Is Nothing Then
            Globals.err_file.write("Braille Translator error: Attempt to create unnamed Braille Translator", False)
            Return Nothing
        End If
        If xlator.CultureName Is Nothing OrElse xlator.BrailleCodeName Is Nothing Then
            Globals.err_file.write("Braille Translator error: No Culture Name or Braille Code Name specified for " & xlator.TranslatorName.content, False)
            Return Nothing
        End If
        If xlator.BrlCuID Is Nothing Then
            Globals.err_file.write("Braille Translator error: No Braille Culture specified for " & xlator.TranslatorName.content, False)
            Return Nothing
        End If
        ' Print-context codes use character tables rather than contraction delegates. They are
        ' treated as able to contract, decontract, index and serve technical use whether or not
        ' delegates were passed.
        If xlator.Context = enContext.print Then
            If useDefaultTablePaths Then
                xlator.G0TableU2B = Nothing
                xlator.G0TableB2U = Nothing
            ElseIf Not Braille.Tables.ValidateTableFiles(xlator.G0TableU2B, xlator.G0TableB2U) Then
                Globals.err_file.write("Braille Translator error: Computer braille table(s) not found for " & xlator.TranslatorName.content, False)
                Return Nothing
            End If
            xlator._CanContract = True
            xlator._CanDecontract = True
            xlator._DoesIndexes = True
            xlator.TechReading = True
            xlator.TechWriting = True
        Else
            ' Non-print codes need at least one of the four translation delegates. The capability
            ' flags then record exactly which ones exist.
            If FN_Contract Is Nothing AndAlso FN_Decontract Is Nothing AndAlso FN_ContractWithIndexes Is Nothing AndAlso FN_DecontractWithIndexes Is Nothing Then
                Globals.err_file.write("Braille Translator error: " & xlator.TranslatorName.content & " does not provide any translation functions", False)
                Return Nothing
            End If
            xlator._CanContract = (FN_Contract IsNot Nothing)
            xlator._CanDecontract = (FN_Decontract IsNot Nothing)
            ' Indexing needs both directions, so a contract-only index delegate leaves DoesIndexes
            ' False.
            xlator._DoesIndexes = (FN_ContractWithIndexes IsNot Nothing AndAlso FN_DecontractWithIndexes IsNot Nothing)
        End If
        ' Delegates are stored for print-context codes too, and the dispatch methods prefer them
        ' over table conversion.
        xlator._Contract = FN_Contract
        xlator._Decontract = FN_Decontract
        xlator._ContractWithIndexes = FN_ContractWithIndexes
        xlator._DecontractWithIndexes = FN_DecontractWithIndexes
        xlator._SpellBraille = FN_SpellBraille
        xlator._AsciiBrailleToUnicodeBraille = FN_AsciiBrailleToUnicodeBraille
        xlator._UnicodeBrailleToAsciiBraille = FN_UnicodeBrailleToAsciiBraille
        xlator._CanContractString = FN_CanContractString
        xlator._IsSentenceEnd = FN_IsSentenceEnd
        xlator._ParseBeforeContract = FN_ParseBeforeContract
        xlator._CorrectNumericString = FN_CorrectNumericString
        xlator._CorrectAutocapitalString = FN_CorrectAutocapitalString

        'link into the other globals
        If isReadingDefault Then BrailleServices.ReadingDefaultCodes.Add(xlator.TwoLetterISOLanguageName, xlator)
        ' Default codes are keyed by two-letter language name, so regional variants of one
        ' language compete for the same key.
        If isWritingDefault Then BrailleServices.WritingDefaultCodes.Add(xlator.TwoLetterISOLanguageName, xlator)
        If isTechReadingDefault Then BrailleServices.TechnicalReadingDefaultCodes.Add(xlator.TwoLetterISOLanguageName, xlator)
        If isTechWritingDefault Then BrailleServices.TechnicalWritingDefaultCodes.Add(xlator.TwoLetterISOLanguageName, xlator)

        For Each NewItem As FavouritesItem In newFavourites
            BrailleServices.Favourites.Add(NewItem)
        Next

        ' The BRF condition matches SupportsBRF, and the two must be changed together.
        If xlator.Context = enContext.braille AndAlso xlator._CanContract AndAlso xlator._CanDecontract AndAlso xlator._AsciiBrailleToUnicodeBraille IsNot Nothing AndAlso xlator._UnicodeBrailleToAsciiBraille IsNot Nothing Then
            BrailleServices.BRFlcids.Add(xlator.LCID)
        End If

        Return xlator
    End Function
    ''' <summary>
    ''' Decides whether an element's culture applies to this device. The text "all" becomes the
    ''' invariant culture, whose LCID 127 always matches. A neutral culture such as "en" is compared
    ''' with the parent of a specific device language such as "en-GB", so the two match. An
    ''' AllExcept attribute that is true, or whose text is missing, inverts the test. Any exception,
    ''' such as an unknown culture name, gives False.
    ''' </summary>
    Private Shared Function CultureApplicableToMachine(ByVal n As XmlNode) As Boolean
        Dim suitable As Boolean = False
        Try
            Dim allExcept As Boolean = False
            Dim allExceptXmlAtt As XmlAttribute = Nothing
            If n.Attributes IsNot Nothing Then allExceptXmlAtt = n.Attributes.Item("AllExcept")
            If allExceptXmlAtt IsNot Nothing Then
                If allExceptXmlAtt.InnerText Is Nothing OrElse allExceptXmlAtt.InnerText.ToLower = "true" Then
                    allExcept = True
                End If
            End If
            Dim strLang1 As String = n.InnerText
            If strLang1 = "all" Then strLang1 = ""
            Dim ciLang1 As New CultureInfo(strLang1)
            Dim LCID1 As Integer = ciLang1.LCID
            'convert devicelanguage to neutral language
            Dim ciDeviceLanguage As New CultureInfo(Config.DeviceLanguage)
            Dim LCID2 As Integer
            If ciLang1.IsNeutralCulture And Not ciDeviceLanguage.IsNeutralCulture Then
                LCID2 = ciDeviceLanguage.Parent.LCID
            Else
                LCID2 = ciDeviceLanguage.LCID
            End If
            ' And binds tighter than OrElse, so this reads as invariant, or a plain match, or a
            ' mismatch under AllExcept.
            If LCID1 = 127 OrElse Not allExcept And LCID1 = LCID2 OrElse allExcept And LCID1 <> LCID2 Then
                suitable = True
            End If
        Catch ex As Exception
        End Try
        Return suitable
    End Function
#End Region
#Region "Standard Interface"
    ''' <summary>
    ''' Plain contraction takes print text and returns braille for the requested culture.
    ''' </summary>
    Delegate Function fnContract(ByVal PrintText As String, ByVal RequestedBrlCuID As BrailleCultureID) As BrailleString
    Private _Contract As fnContract
    ''' <summary>
    ''' The order of preference is the plain delegate, then the indexed path, then the table-based
    ''' G0 conversion. ConvertG0 only matters on the last two routes.
    ''' </summary>
    Public Function Contract(ByVal PrintText As String, ByVal ConvertG0 As Boolean) As BrailleString
        If _Contract IsNot Nothing Then
            Return _Contract(PrintText, BrlCuID)
        ElseIf _ContractWithIndexes IsNot Nothing Then
            Return ContractWithIndexes(PrintText, ConvertG0)
        Else
            Return G0Contract(PrintText, BrlCuID, ConvertG0)
        End If
    End Function
    Delegate Function fnDecontract(ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID) As BrailleString
    Private _Decontract As fnDecontract
    ''' <summary>
    ''' Without any decontraction delegate, the braille text comes back unchanged and tagged with
    ''' this code's culture.
    ''' </summary>
    Public Function Decontract(ByVal BrailleText As String) As BrailleString
        If _Decontract IsNot Nothing Then
            Return _Decontract(BrailleText, BrlCuID)
        ElseIf _DecontractWithIndexes IsNot Nothing Then
            Return DecontractWithIndexes(BrailleText, BrlCuID)
        Else
            Return New BrailleString(BrailleText, BrlCuID)
        End If
    End Function
    ' OutputPositions must be thought of as the offset from - not the position in - each input string character to the corresponding output string character position
    ' The last item in OutputPositions should always be the output string length
    ' There should always be an output position item for every character in the input string as well as an output position one greater than the input string length
    Delegate Function fnContractWithIndexes(ByVal PrintText As String, ByVal RequestedBrlCuID As BrailleCultureID, ByVal typeform() As Byte, ByRef outputPos() As Integer, ByRef inputPos() As Integer, ByRef cursorPos As Integer, ByVal mode As Integer) As BrailleString
    ''' <summary>
    ''' Indexed contraction also reports position maps and moves the cursor; typeform and mode are
    ''' passed through untouched.
    ''' </summary>
    Private _ContractWithIndexes As fnContractWithIndexes
    Delegate Function fnDecontractWithIndexes(ByVal BrailleText As String, ByVal BrlCuID As BrailleCultureID, ByRef typeform() As Byte, ByRef outputPos() As Integer, ByRef inputPos() As Integer, ByRef cursorPos As Integer, ByVal mode As Integer) As BrailleString
    Private _DecontractWithIndexes As fnDecontractWithIndexes

    ''' <summary>
    ''' Aligns two strings word by word and returns one position per input character, plus a final
    ''' slot. Every character of a word maps to the start of its output word, and spaces line up
    ''' with output spaces. For input "ab cd" and output "xy z" the result is 0,0,2,3,3,4, where the
    ''' last value is the output length. An empty input gives Nothing, and an empty output gives all
    ''' zeros.
    ''' </summary>
    Private Shared Function fillPosArray(ByVal inputString As String, ByVal outputString As String) As Integer()
        If String.IsNullOrEmpty(inputString) Then Return Nothing
        Dim pos(inputString.Length) As Integer
        If String.IsNullOrEmpty(outputString) Then Return pos
        'we do a character by character approach note that the last position has a value which takes into account whether or not the last character in the input string is represented by a space in the output string i.e. pos(inputString.Length) <= outputString.Length
        Dim h As Integer = 0
        Dim p As Integer = 0
        Do
            ' h walks the input and p walks the output. p only moves at word boundaries, so
            ' characters inside a word share the word's start.
            pos(h) = p
            h += 1
            'if both strings contain two adjacent space characters then we ignore the second of them
            If h <= inputString.Length Then
                If h < inputString.Length AndAlso inputString.Chars(h) = " "c Then
                    ' At an input space, p skips the rest of the current output word so that it
                    ' rests on the matching output space.
                    If p < outputString.Length AndAlso outputString.Chars(p) <> " "c Then
                        While p < outputString.Length AndAlso outputString.Chars(p) <> " "c
                            p += 1
                        End While
                    Else
                        If p + 1 < outputString.Length AndAlso outputString.Chars(p + 1) = " "c Then
                            p += 1
                        End If
                    End If
                ElseIf h >= inputString.Length Then
                    ' The final slot always receives the full output length.
                    p = outputString.Length
                Else
                    ' At an input character that is not a space, p skips output spaces so the new
                    ' word starts on its first output character.
                    While p < outputString.Length AndAlso outputString.Chars(p) = " "c
                        p += 1
                    End While
                End If
            Else
                Exit Do
            End If
        Loop
        Return pos
    End Function
    ''' <summary>
    ''' When only a plain contraction delegate exists, the position maps are rebuilt by word
    ''' alignment of parsed print text against the braille result. CursorPosition must then lie
    ''' between 0 and the parsed text length. The table-only route returns without touching the
    ''' ByRef arguments.
    ''' </summary>
    Public Function ContractWithIndexes(ByVal PrintText As String, ByVal ConvertG0 As Boolean, _
        Optional ByRef OutputPositions() As Integer = Nothing, _
        Optional ByRef InputPositions() As Integer = Nothing, _
        Optional ByRef CursorPosition As Integer = Nothing, _
        Optional ByVal TypeForm() As Byte = Nothing, _
        Optional ByVal Mode As Integer = Nothing) As BrailleString
        If _ContractWithIndexes Is Nothing Then
            If _Contract Is Nothing Then
                Return G0Contract(PrintText, BrlCuID, ConvertG0)
            Else
                Dim rVal As BrailleString = _Contract(PrintText, BrlCuID)
                Dim parsedText As String
                If _ParseBeforeContract IsNot Nothing Then
                    ' The maps are measured against the text after the pre-contraction parse step,
                    ' because that is the text whose words line up with the contracted result.
                    parsedText = _ParseBeforeContract(PrintText)
                Else
                    parsedText = PrintText
                End If
                OutputPositions = fillPosArray(parsedText, rVal.content)
                InputPositions = fillPosArray(rVal.content, parsedText)
                If OutputPositions IsNot Nothing Then
                    ' The cursor is moved from print coordinates to braille coordinates through
                    ' the forward map.
                    CursorPosition = OutputPositions(CursorPosition)
                End If
                Return rVal
            End If
        Else
            Return _ContractWithIndexes(PrintText, BrlCuID, TypeForm, OutputPositions, InputPositions, CursorPosition, Mode)
        End If
    End Function
    ''' <summary>
    ''' This mirrors ContractWithIndexes for braille input. Here OutputPositions maps braille
    ''' characters to print positions and InputPositions maps the other way. The culture ID is taken
    ''' from the caller rather than from this code.
    ''' </summary>
    Public Function DecontractWithIndexes(ByVal BrailleText As String, ByVal BrlID As BrailleCultureID, _
                Optional ByRef OutputPositions() As Integer = Nothing, _
                Optional ByRef InputPositions() As Integer = Nothing, _
                Optional ByRef CursorPosition As Integer = Nothing, _
                Optional ByRef TypeForm() As Byte = Nothing, _
                Optional ByVal Mode As Integer = Nothing) As BrailleString
        If _DecontractWithIndexes Is Nothing Then
            If _Decontract Is Nothing Then
                Return New BrailleString(BrailleText, BrlID)
            Else
                Dim rVal As BrailleString = _Decontract(BrailleText, BrlID)
                Dim parsedText As String
                If _ParseBeforeContract IsNot Nothing Then
                    ' The parse step is applied to the decontracted print text, so the maps are
                    ' measured against the parsed print.
                    parsedText = _ParseBeforeContract(rVal.content)
                Else
                    parsedText = rVal.content
                End If
                OutputPositions = fillPosArray(BrailleText, parsedText)
                InputPositions = fillPosArray(parsedText, BrailleText)
                If OutputPositions IsNot Nothing Then
                    CursorPosition = OutputPositions(CursorPosition)
                End If
                Return rVal
            End If
        Else
            Return _DecontractWithIndexes(BrailleText, BrlID, TypeForm, OutputPositions, InputPositions, CursorPosition, Mode)
        End If
    End Function
    ''' <summary>
    ''' Table conversion happens only when it is requested and a custom unicode-to-braille table
    ''' exists; otherwise the print text is returned unchanged. The result is always tagged with the
    ''' print version of the requested culture, and the 6-dot flag tells the table converter which
    ''' width to produce.
    ''' </summary>
    Private Function G0Contract(ByVal PrintText As String, ByVal RequestedBrlID As BrailleCultureID, ByVal ConvertG0 As Boolean) As BrailleString
        If ConvertG0 AndAlso G0TableU2B IsNot Nothing Then
            'convert standard characters to braille unicode string with g0 style charaters ie unicode characters 2800 - 28ff
            Return New BrailleString(Braille.Tables.UnicodeStringToBrailleUnicodeString(PrintText, G0TableU2B, G0TableB2U, DotWidth = enDotWidths.Dots6), RequestedBrlID.PrintVersion)
        Else
            Return New BrailleString(PrintText, RequestedBrlID.PrintVersion)
        End If
    End Function
    ''' <summary>
    ''' Writing means braille input that is decontracted to print, so it needs CanDecontract and no
    ''' NotSuitableForWriting element.
    ''' </summary>
    Public Function IsSuitableForWriting() As Boolean
        Return CanDecontract AndAlso SuitableForWriting
    End Function
    Public Function IsSuitableForReading() As Boolean
        Return CanContract
    End Function
#End Region
    Delegate Function fnSpellBraille(ByVal BrailleWord As String, ByVal BrlCuID As BrailleCultureID, ByVal cursor As Integer) As BrailleString
    Private _SpellBraille As fnSpellBraille
    ''' <summary>
    ''' Returns Nothing when no spelling delegate was supplied, so callers must handle a missing
    ''' result.
    ''' </summary>
    Public Function SpellBraille(ByVal BrailleWord As String, ByVal BrlCuID As BrailleCultureID, ByVal Cursor As Integer) As BrailleString
        If _SpellBraille Is Nothing Then
            Return Nothing
        Else
            Return _SpellBraille(BrailleWord, BrlCuID, Cursor)
        End If
    End Function
    Delegate Function fnAsciiBrailleToUnicodeBraille(ByVal AbString As String, ByVal BrlCuID As BrailleCultureID) As String
    Private _AsciiBrailleToUnicodeBraille As fnAsciiBrailleToUnicodeBraille
    ''' <summary>
    ''' Without a delegate, the ASCII and Unicode conversions return their input unchanged.
    ''' </summary>
    Public Function AsciiBrailleToUnicodeBraille(ByVal AsciiString As String) As String
        If _AsciiBrailleToUnicodeBraille Is Nothing Then
            Return AsciiString
        Else
            Return _AsciiBrailleToUnicodeBraille(AsciiString, BrlCuID)
        End If
    End Function
    Delegate Function fnUnicodeBrailleToAsciiBraille(ByVal unicodeString As String, ByVal BrlCuID As BrailleCultureID, ByVal upperCase As Boolean, ByVal uppercaseExt As Boolean) As String
    Private _UnicodeBrailleToAsciiBraille As fnUnicodeBrailleToAsciiBraille
    ''' <summary>
    ''' Only the two uppercase options of the BRF settings reach the delegate.
    ''' </summary>
    Public Function UnicodeBrailleToAsciiBraille(ByVal UnicodeString As String, ByVal settings As BRFparameters) As String
        If _UnicodeBrailleToAsciiBraille Is Nothing Then
            Return UnicodeString
        Else
            Return _UnicodeBrailleToAsciiBraille(UnicodeString, BrlCuID, settings.usesUpperCaseCodes, settings.usesUpperExtCodes)
        End If
    End Function
    ''' <summary>
    ''' A code supports BRF only in braille context, with both translation directions and both
    ''' ASCII/Unicode conversions available.
    ''' </summary>
    Public Function SupportsBRF() As Boolean
        Return Context = enContext.braille AndAlso CanContract AndAlso CanDecontract AndAlso _UnicodeBrailleToAsciiBraille IsNot Nothing AndAlso _AsciiBrailleToUnicodeBraille IsNot Nothing
    End Function

    Delegate Function fnCanContractString(ByVal AbString As String, ByVal BrlCuID As BrailleCultureID, ByVal purpose As enBraillePurposes) As Boolean
    Private _CanContractString As fnCanContractString
    Delegate Function fnIsSentenceEnd(ByVal word As String) As Integer
    Private _IsSentenceEnd As fnIsSentenceEnd
    ''' <summary>
    ''' Hands out the sentence-end delegate itself, which may be Nothing, so the caller can call it
    ''' directly.
    ''' </summary>
    Friend Function GetIsSentenceEndFunction() As fnIsSentenceEnd
        Return _IsSentenceEnd
    End Function
    Delegate Function fnParseBeforeContract(ByVal UncontractedText As String) As String
    Private _ParseBeforeContract As fnParseBeforeContract
    Delegate Function fnCorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
    Private _CorrectNumericString As fnCorrectNumericString
    Delegate Function fnCorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
    Private _CorrectAutocapitalString As fnCorrectAutocapitalString

    ''' <summary>
    ''' Without a checker delegate, every string counts as suitable.
    ''' </summary>
    Public Function IsSuitableForString(ByVal str As String, ByVal purpose As enBraillePurposes) As Boolean
        If _CanContractString Is Nothing Then
            Return True
        Else
            Return _CanContractString(str, BrlCuID, purpose)
        End If
    End Function
    ''' <summary>
    ''' Loads either the built-in tables or this code's custom table pair. Tables are chosen here
    ''' rather than in G0Contract, so this should run before table-based conversion for this code.
    ''' </summary>
    Friend Sub SetG0Tables()
        If G0TableU2B Is Nothing Then
            Braille.UpdateTables(False)
        Else
            Braille.Tables.init(G0TableU2B, G0TableB2U, False)
        End If
    End Sub
    ''' <summary>
    ''' Both correction hooks return False when no delegate was supplied.
    ''' </summary>
    Public Function CorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
        If _CorrectNumericString IsNot Nothing Then
            Return _CorrectNumericString(BrlStr)
        End If
        Return False
    End Function
    Public Function CorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
        If _CorrectAutocapitalString IsNot Nothing Then
            Return _CorrectAutocapitalString(BrlStr, capOption)
        End If
        Return False
    End Function
    ''' <summary>
    ''' The text form is the translator name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return TranslatorName
    End Function
    Public ReadOnly Property TwoLetterISOLanguageName() As String
        Get
            Return BrlCuID.TwoLetterISOLanguageName
        End Get
    End Property
    Public ReadOnly Property MajorLanguageName() As String
        Get
            Return BrlCuID.MajorLanguageName
        End Get
    End Property
    Public ReadOnly Property IsInvariantCulture() As Boolean
        Get
            Return BrlCuID.IsInvariantCulture
        End Get
    End Property
    ''' <summary>
    ''' Equality compares translator name text only, and uses Is for the Nothing checks so the
    ''' operator does not call itself. Two Nothing references are equal. A side whose name is
    ''' missing is never equal to anything, not even to itself.
    ''' </summary>
    Public Shared Operator =(ByVal t1 As BrailleCodeObject, ByVal t2 As BrailleCodeObject) As Boolean
        If t1 Is Nothing AndAlso t2 IsNot Nothing Then Return False
        If t1 IsNot Nothing AndAlso t2 Is Nothing Then Return False
        If t1 Is Nothing AndAlso t2 Is Nothing Then Return True
        If t1.TranslatorName Is Nothing OrElse t1.TranslatorName.content Is Nothing OrElse _
            t2.TranslatorName Is Nothing OrElse t2.TranslatorName.content Is Nothing Then Return False
        Return t1.TranslatorName.content = t2.TranslatorName.content
    End Operator
    Public Shared Operator <>(ByVal t1 As BrailleCodeObject, ByVal t2 As BrailleCodeObject) As Boolean
        Return Not (t1 = t2)
    End Operator
    ''' <summary>
    ''' Implements ToBrailleString with a copy of the translator name, so callers cannot change the
    ''' stored name. The forSpeech flag is ignored.
    ''' </summary>
    Private ReadOnly Property Content(ByVal forSpeech As Boolean) As BrailleString Implements IBrailleString.ToBrailleString
        Get
            Return _TranslatorName.clone
        End Get
    End Property

    Public ReadOnly Property IsSystemText() As Boolean Implements IBrailleString.IsSystemText
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property RetainCase() As Boolean Implements IBrailleString.RetainCase
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Codes of the same two-letter language sort by LCID, then by translator name. Between
    ''' languages, the system culture's language comes first and the rest are alphabetical by code.
    ''' With an "en" system culture, "en" codes precede "de" codes, which precede "fr" codes.
    ''' Nothing sorts before any instance.
    ''' </summary>
    Public Function CompareTo(ByVal other As BrailleCodeObject) As Integer Implements IComparable(Of BrailleCodeObject).CompareTo
        If other Is Nothing Then Return 1
        If other.TwoLetterISOLanguageName = TwoLetterISOLanguageName Then
            If LCID <> other.LCID Then Return LCID.CompareTo(other.LCID)
            Return TranslatorName.CompareTo(other.TranslatorName)
        Else
            If TwoLetterISOLanguageName = BrailleServices.SystemCulture().TwoLetterISOLanguageName Then Return -1
            If other.TwoLetterISOLanguageName = BrailleServices.SystemCulture().TwoLetterISOLanguageName Then Return 1
            Return TwoLetterISOLanguageName.CompareTo(other.TwoLetterISOLanguageName)
        End If
    End Function
End Class
End Namespace
