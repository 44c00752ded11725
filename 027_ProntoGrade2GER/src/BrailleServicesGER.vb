' Registers a German contracted-braille translator with Pronto and supplies its conversion
' delegates. Init first fills two lookup tables between the ASCII braille code and Unicode braille
' patterns. It then creates the spellings list and adds one BrailleCodeObject whose delegates are
' the methods below. BScontract and BSdecontract wrap KurzschriftD, converting between the ASCII
' code it works in and the Unicode braille used outside. The static tables and spellingsList are
' shared by all delegates, so Init must run before any of them is called.
Imports System.Text
Imports Pronto
Imports Pronto.BrailleCoding

Friend Class BrailleServicesGER

#Region " Public interface "

    ''' <summary>
    ''' Holds the single translator object built by Init; it stays Nothing until Init runs.
    ''' </summary>
    Friend Shared MyBrlTranslators As List(Of BrailleCodeObject)

    ''' <summary>
    ''' Tables are built first because the delegates registered below index them on every call.
    ''' </summary>
    Friend Shared Sub Init()
        ' Initialization: build some translation tables, and init the SpellingsList object
        buildConvTables()
        spellingsList = New BrailleServices.BrailleSpellings("Kurzschrift.btb", &H407, "")
        Dim CuID As New BrailleCultureID(1031, enBrailleCodes.grade2)
        MyBrlTranslators = New List(Of BrailleCodeObject)
        MyBrlTranslators.Add( _
            BrailleCodeObject.Create( _
                "<TranslatorName Language=""1031"">Kurzschrift Deutsch</TranslatorName>" & _
                "<TranslatorName Language=""1033"">German Kurzschrift</TranslatorName>" & _
                "<BrailleCodeName Language=""1031"">Kurzschrift</BrailleCodeName>" & _
                "<CultureName Language=""1031"">Deutsch</CultureName>" & _
                "<CultureName Language=""1033"">German</CultureName>" & _
                "<ComputerBraillePrefix>&#x2820;&#x2828;</ComputerBraillePrefix>" & _
                "<ComputerBraillePostfix/>" & _
                "<Width>6-dot</Width>" & _
                "<Favourite>" & _
                    "<Machine>de</Machine>" & _
                    "<Name Language=""1031"">Kurzschrift</Name>" & _
                "</Favourite>" & _
                "<Favourite>" & _
                    "<Machine>de</Machine>" & _
                    "<Name Language=""1031"">Kurzschrift (nur lesen)</Name>" & _
                    "<WritingTranslator>Computer braille</WritingTranslator>" & _
                "</Favourite>", _
                CuID, _
                AddressOf BScontract, _
                AddressOf BSdecontract, _
                Nothing, _
                Nothing, _
                AddressOf spellBraille, _
                AddressOf EuroBrailleToUnicodeBraille, _
                AddressOf UnicodeBrailleToEuroBraille, _
                Nothing, _
                Nothing, _
                AddressOf Translators.ParseBeforeContract, _
                AddressOf CorrectNumericString, _
                AddressOf CorrectAutocapitalString _
            ) _
        )
    End Sub

#End Region

#Region " Private definitions "

    ''' <summary>
    ''' Indexed by ASCII code minus 32, so it covers the 96 characters from 32 to 127.
    ''' </summary>
    Private Shared EuroBrlToUnicodeBrl() As Char
    ''' <summary>
    ''' Indexed by a cell's offset from the blank pattern U+2800, so 64 slots cover every 6-dot
    ''' cell.
    ''' </summary>
    Private Shared UnicodeBrlToEuroBrl() As Char
    Private Shared spellingsList As BrailleServices.BrailleSpellings
    Private Const allowedAtStartOfNumber As String = "⠁⠃⠉⠙⠑⠋⠛⠓⠊⠚⠂"

    ''' <summary>
    ''' Leading and trailing whitespace is split off and put back around the contracted core, so the
    ''' contractor only sees the trimmed text; for example, "  Haus " keeps its two leading spaces
    ''' and its one trailing space.
    ''' </summary>
    Private Shared Function BScontract(ByVal text As String, ByVal RequestedBrlCuID As BrailleCultureID) As BrailleString

        ' Récupération des espaces initiaux et finaux
        Dim tempString1 As String = text.TrimStart()
        Dim InitialSpaces As String = text.Substring(0, text.Length - tempString1.Length)
        Dim tempString2 As String = tempString1.TrimEnd()
        Dim FinalSpaces As String = tempString1.Substring(tempString2.Length)

        Dim ContractedText As String = ""

        ' Contraction
        KurzschriftD.ContractText(tempString2, ContractedText)

        ' Ajout des espaces précédents/suivants
        ContractedText = InitialSpaces & ContractedText.Trim & FinalSpaces

        ' The contractor returns ASCII braille, which is mapped cell by cell to Unicode braille
        ' for the requested culture.
        Return New BrailleString(EuroBrailleToUnicodeBraille(ContractedText, RequestedBrlCuID), RequestedBrlCuID)
    End Function

    ''' <summary>
    ''' Mirrors BScontract: it keeps the outer whitespace and decontracts only the core.
    ''' </summary>
    Private Shared Function BSdecontract(ByVal text As String, ByVal BrlCuID As BrailleCultureID) As BrailleString

        ' Récupération des espaces initiaux et finaux
        Dim tempString1 As String = text.TrimStart()
        Dim InitialSpaces As String = text.Substring(0, text.Length - tempString1.Length)
        Dim tempString2 As String = tempString1.TrimEnd()
        Dim FinalSpaces As String = tempString1.Substring(tempString2.Length)

        ' Both case flags are False, so letters keep the lowercase form stored in the reverse
        ' table.
        tempString2 = UnicodeBrailleToEuroBraille(tempString2, BrlCuID, False, False)
        Dim DecontractedText As String = ""

        ' Décontraction
        KurzschriftD.DecontractText(tempString2, DecontractedText)

        ' Ajout des espaces précédents/suivants
        DecontractedText = InitialSpaces & DecontractedText.Trim & FinalSpaces

        ' The result is plain print text, so it is tagged with the print version of the culture.
        Return New BrailleString(DecontractedText, BrlCuID.PrintVersion())
    End Function

    ''' <summary>
    ''' The reverse table is derived from the forward one, so the two stay consistent with the same
    ''' table files.
    ''' </summary>
    Private Shared Sub buildConvTables()
        ' *** Braille conversion tables
        Dim Ubuilder As New StringBuilder(96)
        For It As Integer = 32 To 127
            Ubuilder.Append(ChrW(It))
        Next It

        ' All 96 ASCII characters go through the table files at once, giving one braille character
        ' per ASCII code.
        EuroBrlToUnicodeBrl = _
            Pronto.Braille.Tables.UnicodeStringToBrailleUnicodeString(Ubuilder.ToString, "europa.u2b", "europa.b2u", False).ToCharArray

        ReDim UnicodeBrlToEuroBrl(63)
        Dim BI As Integer, E As Char, U As Integer
        For BI = 0 To EuroBrlToUnicodeBrl.Length - 1
            E = EuroBrlToUnicodeBrl(BI)
            ' A space is mapped to offset 0, the blank cell, so spaces and empty cells round-trip.
            If E = " "c Then
                U = 0 ' ascII empty cell must have same decimal value than unicode ascii empty cell
            Else
                U = AscW(E) - AscW("⠀")
            End If
            ' Only 6-dot patterns are stored; a pattern using dot 7 or 8 has an offset of 64 or
            ' more and is skipped.
            If U < 64 Then
                ' bits &H80 et &H40 sont tj à 0 puisque U<64
                ' seul bit &H20 se transforme en la lettre majuscule/minuscule
                Dim C As Integer = BI + 32
                ' Codes 64 to 94 are turned into their lowercase counterparts, for example BI 33
                ' gives C 65 ("A"), which becomes 97 ("a"). When several ASCII codes give the same
                ' cell, the later one in the loop wins.
                If C >= 64 AndAlso C < 95 Then C = C Or 32 ' &H20 : for "`" & "}" braille keys
                UnicodeBrlToEuroBrl(U) = ChrW(C)
            End If
        Next BI
    End Sub

    ''' <summary>
    ''' Characters outside 32 to 127 are copied unchanged, so line breaks and non-ASCII text pass
    ''' through.
    ''' </summary>
    Private Shared Function EuroBrailleToUnicodeBraille(ByVal AbString As String, ByVal bid As BrailleCultureID) As String
        Dim result(AbString.Length - 1) As Char
        Dim a As Integer
        For ch As Integer = 0 To AbString.Length - 1
            a = AscW(AbString(ch))
            If a >= AscW(" ") AndAlso a <= 127 Then
                result(ch) = EuroBrlToUnicodeBrl(a - 32)
            Else
                result(ch) = ChrW(a)
            End If
        Next ch
        Return New String(result)
    End Function

    Private Shared Function UnicodeBrailleToEuroBraille(ByVal unicodeString As String, ByVal bid As BrailleCultureID, _
                                                        ByVal upperCase As Boolean, ByVal uppercaseExt As Boolean) As String
        Dim result(unicodeString.Length - 1) As Char
        Dim uc As Integer
        Dim ac As Char
        For i As Integer = 0 To unicodeString.Length - 1
            uc = AscW(unicodeString.Chars(i))
            ' Only characters in the Unicode braille block are converted; all others are copied as
            ' they are.
            If uc >= AscW("⠀") AndAlso uc <= AscW("⣿") Then
                If uc >= AscW("⡀") Then
                    ' Clearing bits &HC0 drops dots 7 and 8, so U+2841 becomes U+2801 and reads as
                    ' a 6-dot cell.
                    uc = uc And Not &HC0
                End If
                ac = UnicodeBrlToEuroBrl(uc - AscW("⠀"))
            Else
                ac = ChrW(uc)
            End If
            ' The case options apply to every output character, including those that were not
            ' braille.
            If upperCase AndAlso [Char].IsLower(ac) Then
                ac = [Char].ToUpper(ac)
            End If
            ' Clearing bit &H20 moves characters above "z" down by 32, for example "{" (123) to
            ' "[" (91).
            If uppercaseExt AndAlso ac > "z"c Then
                ac = ChrW(AscW(ac) And Not &H20)
            End If
            result(i) = ac
        Next
        Return New String(result)
    End Function

    ''' <summary>
    ''' Returns Nothing when the character at the cursor is not a 6-dot cell or the culture's code
    ''' is not grade2.
    ''' </summary>
    Private Shared Function spellBraille(ByVal word As String, ByVal ID As BrailleCultureID, ByVal cursor As Integer) As BrailleString
        Dim wheel As Integer
        wheel = AscW(word.Chars(cursor))
        ' A space is treated as the blank cell so that it can also be spelled.
        If wheel = AscW(" "c) Then wheel = AscW("⠀"c)
        If wheel < AscW("⠀"c) OrElse wheel > AscW("⠿"c) Then Return Nothing

        If ID.Code <> enBrailleCodes.grade2 Then Return Nothing ' feature restricted to computer braille at the moment
        Return New BrailleString(spellingsList.findSpelling(wheel), ID.PrintVersion())
    End Function

    Private Shared Function getNumberSign(ByVal ID As BrailleCultureID) As Char
        If ID.TwoLetterISOLanguageName <> "de" Then Return Nothing
        Return "⠼"c
    End Function

    Private Shared Function getCapitalSign(ByVal ID As BrailleCultureID) As Char
        Return Nothing
    End Function

    Private Shared Function CorrectNumericString(ByVal BrlStr As BrailleString) As Boolean
        Dim bid As BrailleCultureID = BrlStr.BrlCuID
        Dim numberSign As Char = getNumberSign(bid)
        ' The number sign is only added in braille context and only when the culture's language is
        ' "de".
        If bid.Context = enContext.braille AndAlso numberSign <> Nothing Then

            ' Content whose first cell is not in allowedAtStartOfNumber is left unchanged and
            ' reported as False.
            If allowedAtStartOfNumber.IndexOf(BrlStr.content.Chars(0)) = -1 Then Return False
            BrlStr.content = numberSign & BrlStr.content
            Return True
        End If
        Return False
    End Function

    Private Shared Function CorrectAutocapitalString(ByVal BrlStr As BrailleString, ByVal capOption As enCapitalizationOption) As Boolean
        Dim bid As BrailleCultureID = BrlStr.BrlCuID
        Dim capSign As Char = getCapitalSign(bid)
        ' getCapitalSign returns Nothing, so this guard fails and the content is left unchanged.
        If bid.Context = enContext.braille _
        AndAlso capSign <> Nothing _
        AndAlso BrlStr.content.Chars(0) <> capSign Then

            If capOption = enCapitalizationOption.Initial OrElse capOption = enCapitalizationOption.All Then
                ' All gets the capital sign twice, Initial once.
                If capOption = enCapitalizationOption.All Then
                    BrlStr.content = capSign & BrlStr.content
                End If
                BrlStr.content = capSign & BrlStr.content
            End If
        End If
        ' Every path returns False, whether or not signs were added.
        Return False
    End Function

#End Region

End Class
