Imports System.Globalization

''' <summary>
''' State of the calculation line: cleared, being edited, or showing a calculation with its result.
''' </summary>
Public Enum ENUM_STATUS_CALCULATIONLINE_TYP
    INIT = 0
    CALCULATION = 1
    RESULT = 2
End Enum

''' <summary>
''' The line calculator's engine: evaluates a calculation line, keeps the calculations list, the
''' memory list and the user constants x, y and z, makes a line speakable, and reads and writes
''' the settings (APPLINECALCULATOR_SETTING.XML in the user folder).
''' </summary>
Public Class clsLineCalculator

    ''' <summary>
    ''' Read by ReadLineCalculatorSettings, held whole in the shared structLineCalculatorSettings
    ''' and written back key by key under the same field names.
    ''' </summary>
    Public Structure SETTING_LINECALCULATOR_STRUCT
        ''' <summary>
        ''' Number of decimal places Calculate rounds to; it defaults to 8 when not stored and is
        ''' clamped to 0 to 15 before rounding.
        ''' </summary>
        Public intPostDecimalPositions As Integer
        Public intOnCalculationSpeakResultOnly As Integer
        Public intOutputCommaInPlaceOfPoint As Integer
    End Structure

    ''' <summary>
    ''' Selects the formula GetConversionLine wraps around an expression; DEGEREE_IN_RADIANS is
    ''' handled by that method's Case Else.
    ''' </summary>
    Public Enum ENUM_MATHCONVERSION_TYP
        FAHRENHEIT_IN_CELSIUS
        CELSIUS_IN_FAHRENHEIT
        INCH_IN_CENTIMETERE
        CENTIMETERE_IN_INCH
        FEET_IN_METER
        METER_IN_FEET
        OZ_IN_KG
        KG_IN_OZ
        GALLON_IN_LITER
        LITER_IN_GALLON
        RADIANS_IN_DEGREE
        DEGEREE_IN_RADIANS
    End Enum

    ''' <summary>
    ''' Shared, so every instance reads and writes one copy; until MyPostInit runs it holds zeros,
    ''' which makes Calculate round to whole numbers.
    ''' </summary>
    Public Shared structLineCalculatorSettings As SETTING_LINECALCULATOR_STRUCT

    ''' <summary>Texts of the calculator (section LINECALCULATOR_SPEECH_MESSAGES).</summary>
    Public Class clsLineCalculatorStrings
        Public strIDEqual As String = "="
        Public strSpeachMessageClearCalculatorLine As String = "calculator line cleared"
        Public strSpeachMessageClearCharacter As String = "deleted"
        Public strSpeachMessageClearListWithCalculationAndResult As String = "calculations list cleared"
        Public strSpeachMessageInsertMemoryEntry As String = "added to memory list"
        Public strSpeachMessageClearMemoryList As String = "memory list cleared"
        Public strSpeachMessageLastMemoryEntry As String = "last memory entry"
        Public strSpeachMessageSetAndCleared As String = "inserted and cleared"
        Public strSpeachMessageCopyResultIntoClipboard As String = "copied into clipboard"
        Public strSpeachMessageInsertInReplaceVar As String = "stored in"
        Public strSpeachMessageEmpty As String = "empty"
        ''' <summary>
        ''' The parser matches x, y and z by these fixed letters whatever this array holds, and maps
        ''' them to m_strReplaceVar indexes 1 to 3.
        ''' </summary>
        Public strReplaceVarNames() As String = {"x", "y", "z"}
    End Class

    ''' <summary>Error texts of the calculation (section LINECALCULATOR_ERROR_MESSAGES).</summary>
    Public Class clsLineCalculatorErrorMessages
        Public strErrorSyntax As String = "syntax error"
        Public strErrorBrackets As String = "brackets do not match"
        Public strErrorDivisionByZero As String = "division by zero"
        Public strErrorUnknownName As String = "unknown function or constant"
        Public strErrorInvalidArgument As String = "invalid argument or overflow"
        Public strErrorReplaceVarEmpty As String = "the constant has no value"
    End Class

    ''' <summary>Operations found in a line and their spoken forms, kept in step by index.</summary>
    Public Class clsLineCalculatorOperations
        ''' <summary>
        ''' The Parser uses its own fixed names, so replacing this array through localization
        ''' changes only what Make_SpeakStringCaclulationLine recognizes.
        ''' </summary>
        Public strOperation() As String
    End Class

    ''' <summary>
    ''' These values are returned as Calculate's Integer result, so 0 means success and any other
    ''' number selects a message in GetErrorMessage.
    ''' </summary>
    Private Enum ENUM_ERROR
        NO_ERROR = 0
        SYNTAX = 1
        BRACKETS = 2
        DIVISION_BY_ZERO = 3
        UNKNOWN_NAME = 4
        INVALID_ARGUMENT = 5
        REPLACEVAR_EMPTY = 6
    End Enum

    ''' <summary>
    ''' Carries the error kind out of any depth of the recursive Parser straight to Calculate's
    ''' Catch, where it is turned into a message.
    ''' </summary>
    Private Class CalculationException
        Inherits Exception
        Public enError As ENUM_ERROR
        Public Sub New(ByVal enErrorPara As ENUM_ERROR)
            enError = enErrorPara
        End Sub
    End Class

    Private m_FormReader As Pronto.FormReader
    Private m_Strings As New clsLineCalculatorStrings
    Private m_ErrorMessages As New clsLineCalculatorErrorMessages
    Private m_Operations As New clsLineCalculatorOperations
    Private m_OperationsSpeaking As New clsLineCalculatorOperations

    ''' <summary>
    ''' Each list index equals Count right after an add, standing behind the newest entry, as
    ''' StepList expects.
    ''' </summary>
    Private m_ListWithCalculationAndResult As New List(Of String)
    Private m_intListWithCalculationAndResultIndex As Integer = 0
    Private m_MemoryList As New List(Of String)
    Private m_intMemoryListIndex As Integer = 0
    ''' <summary>Values of the user constants x, y, z (index 1 to 3).</summary>
    Private m_strReplaceVar() As String = {"", "", "", ""}

    ''' <summary>
    ''' The two arrays are matched by position, so "sqrt" at index 0 is spoken as "square root of";
    ''' an entry added to one must go at the same place in the other.
    ''' </summary>
    Public Sub New()
        m_Operations.strOperation = New String() {"sqrt", "pow", "exp", "ln", "log", "mod", _
            "sin", "sinr", "sinh", "asin", "cos", "cosr", "cosh", "acos", "tan", "tanr", "tanh", "atan", "pi", _
            "+", "-", "*", "/", "%", "(", ")", "="}
        m_OperationsSpeaking.strOperation = New String() {"square root of", "to the power of", "exponential of", _
            "natural logarithm of", "logarithm to base 10 of", "modulo", _
            "sine of", "sine radians of", "hyperbolic sine of", "arcus sine of", _
            "cosine of", "cosine radians of", "hyperbolic cosine of", "arcus cosine of", _
            "tangent of", "tangent radians of", "hyperbolic tangent of", "arcus tangent of", "pi", _
            "plus", "minus", "times", "divided by", "percent", "open bracket", "close bracket", "equals"}
    End Sub

#Region " Init "

    ''' <summary>
    ''' Each LocalizeStrings call overwrites one object's fields from one section of the
    ''' calculator's XML. All four share one Try, so if one throws, the later sections are skipped
    ''' and keep the English defaults given above.
    ''' </summary>
    Public Sub MyInit(ByVal objFormReader As Pronto.FormReader)
        m_FormReader = objFormReader
        Try
            m_FormReader.LocalizeStrings(m_Strings, clsGlobalVS.C_LINECALCULATOR_XML, frmLineCalculator.C_SECTION_LINECALCULATOR_SPEECHMESSAGES)
            m_FormReader.LocalizeStrings(m_ErrorMessages, clsGlobalVS.C_LINECALCULATOR_XML, frmLineCalculator.C_SECTION_LINECALCULATOR_ERROR_MESSAGES)
            m_FormReader.LocalizeStrings(m_Operations, clsGlobalVS.C_LINECALCULATOR_XML, frmLineCalculator.C_SECTION_LINECALCULATOR_OPERATIONS)
            m_FormReader.LocalizeStrings(m_OperationsSpeaking, clsGlobalVS.C_LINECALCULATOR_XML, frmLineCalculator.C_SECTION_LINECALCULATOR_OPERATION_SPEAKING)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Calling this after MyInit and before the first Calculate gives the stored decimal places
    ''' instead of the zero of an unset structure.
    ''' </summary>
    Public Sub MyPostInit()
        ReadLineCalculatorSettings()
    End Sub

    Public ReadOnly Property Get_LineCalculator_Strings() As clsLineCalculatorStrings
        Get
            Return m_Strings
        End Get
    End Property

#End Region

#Region " Settings "

    ''' <summary>
    ''' A local copy is filled and assigned at the end, so the shared structure changes in one step
    ''' with all three values.
    ''' </summary>
    Private Sub ReadLineCalculatorSettings()
        Dim s As SETTING_LINECALCULATOR_STRUCT
        s.intPostDecimalPositions = ReadSetting("intPostDecimalPositions", 8)
        s.intOnCalculationSpeakResultOnly = ReadSetting("intOnCalculationSpeakResultOnly", 0)
        s.intOutputCommaInPlaceOfPoint = ReadSetting("intOutputCommaInPlaceOfPoint", 0)
        structLineCalculatorSettings = s
    End Sub

    ''' <summary>
    ''' Any failure to read or convert, such as text CInt cannot turn into a number, yields
    ''' intDefault instead of an exception.
    ''' </summary>
    Private Function ReadSetting(ByVal strKey As String, ByVal intDefault As Integer) As Integer
        Try
            Return CInt(Pronto.FormReader.ReadUserData(frmLineCalculator.C_SETTINGFILE_LINECALCULATOR, frmLineCalculator.C_SECTION_LINECALCULATORSETTINGS_SETTINGS, strKey, intDefault.ToString))
        Catch ex As Exception
            Return intDefault
        End Try
    End Function

    ''' <summary>
    ''' The shared structure is updated before the writes, so the new values are in effect even if a
    ''' write throws partway.
    ''' </summary>
    Public Sub WriteLineCalculatorSettings(ByVal structLineCalculatorSettingsPara As SETTING_LINECALCULATOR_STRUCT)
        structLineCalculatorSettings = structLineCalculatorSettingsPara
        With structLineCalculatorSettingsPara
            WriteSetting("intPostDecimalPositions", .intPostDecimalPositions)
            WriteSetting("intOnCalculationSpeakResultOnly", .intOnCalculationSpeakResultOnly)
            WriteSetting("intOutputCommaInPlaceOfPoint", .intOutputCommaInPlaceOfPoint)
        End With
    End Sub

    Private Sub WriteSetting(ByVal strKey As String, ByVal intValue As Integer)
        Pronto.FormReader.WriteUserData(frmLineCalculator.C_SETTINGFILE_LINECALCULATOR, frmLineCalculator.C_SECTION_LINECALCULATORSETTINGS_SETTINGS, strKey, intValue.ToString)
    End Sub

#End Region

#Region " Calculate "

    ''' <summary>
    ''' Evaluates the line. Returns 0 and the result (rounded to the decimal places set, with a
    ''' point) in strResult, or an error number and its message.
    ''' </summary>
    Public Function Calculate(ByVal strCalculationLine As String, ByRef strResult As String) As Integer
        Dim dblValue As Double
        Dim intDecimals As Integer
        Try
            ' A fresh Parser per call carries no cursor state between lines; it reports every
            ' detected error, including errors inside x, y or z, as CalculationException.
            dblValue = New Parser(Me, strCalculationLine).Evaluate()
            ' Math.Round accepts only 0 to 15 digits and throws outside that range, so the setting
            ' is clamped first: 20 becomes 15 and -1 becomes 0.
            intDecimals = Math.Min(Math.Max(structLineCalculatorSettings.intPostDecimalPositions, 0), 15)
            ' AwayFromZero rounds halves outward: 2.5 with 0 decimals gives 3 and -2.5 gives -3,
            ' where the default to-even rounding gives 2 and -2.
            dblValue = Math.Round(dblValue, intDecimals, MidpointRounding.AwayFromZero)
            ' Negative zero compares equal to 0, so this replaces it, e.g. from rounding
            ' -0.000000001 to 8 places, and the text never reads "-0".
            If dblValue = 0 Then dblValue = 0
            ' Invariant culture writes a point as decimal mark; G15 switches to exponent form for
            ' large values, e.g. 1E+20.
            strResult = dblValue.ToString("G15", CultureInfo.InvariantCulture)
            Return ENUM_ERROR.NO_ERROR
        Catch ex As CalculationException
            strResult = GetErrorMessage(ex.enError)
            Return ex.enError
        End Try
    End Function

    ''' <summary>
    ''' NO_ERROR and SYNTAX both fall to Case Else.
    ''' </summary>
    Private Function GetErrorMessage(ByVal enError As ENUM_ERROR) As String
        Select Case enError
            Case ENUM_ERROR.BRACKETS : Return m_ErrorMessages.strErrorBrackets
            Case ENUM_ERROR.DIVISION_BY_ZERO : Return m_ErrorMessages.strErrorDivisionByZero
            Case ENUM_ERROR.UNKNOWN_NAME : Return m_ErrorMessages.strErrorUnknownName
            Case ENUM_ERROR.INVALID_ARGUMENT : Return m_ErrorMessages.strErrorInvalidArgument
            Case ENUM_ERROR.REPLACEVAR_EMPTY : Return m_ErrorMessages.strErrorReplaceVarEmpty
            Case Else : Return m_ErrorMessages.strErrorSyntax
        End Select
    End Function

    ''' <summary>
    ''' The line with the conversion applied to the given expression, ready to be calculated.
    ''' </summary>
    Public Function GetConversionLine(ByVal enConversion As ENUM_MATHCONVERSION_TYP, ByVal strExpression As String) As String
        Dim strFormat As String
        Select Case enConversion
            ' The expression is inserted as text: 212 gives "(212-32)*5/9", which evaluates to
            ' 100.
            Case ENUM_MATHCONVERSION_TYP.FAHRENHEIT_IN_CELSIUS : strFormat = "({0}-32)*5/9"
            Case ENUM_MATHCONVERSION_TYP.CELSIUS_IN_FAHRENHEIT : strFormat = "({0})*9/5+32"
            Case ENUM_MATHCONVERSION_TYP.INCH_IN_CENTIMETERE : strFormat = "({0})*2.54"
            Case ENUM_MATHCONVERSION_TYP.CENTIMETERE_IN_INCH : strFormat = "({0})/2.54"
            Case ENUM_MATHCONVERSION_TYP.FEET_IN_METER : strFormat = "({0})*0.3048"
            Case ENUM_MATHCONVERSION_TYP.METER_IN_FEET : strFormat = "({0})/0.3048"
            Case ENUM_MATHCONVERSION_TYP.OZ_IN_KG : strFormat = "({0})*0.028349523125"
            Case ENUM_MATHCONVERSION_TYP.KG_IN_OZ : strFormat = "({0})/0.028349523125"
            Case ENUM_MATHCONVERSION_TYP.GALLON_IN_LITER : strFormat = "({0})*3.785411784"
            Case ENUM_MATHCONVERSION_TYP.LITER_IN_GALLON : strFormat = "({0})/3.785411784"
            Case ENUM_MATHCONVERSION_TYP.RADIANS_IN_DEGREE : strFormat = "({0})*180/pi"
            ' Only DEGEREE_IN_RADIANS is left for Case Else, so 180 gives "(180)*pi/180", pi
            ' rounded to the decimal places set.
            Case Else : strFormat = "({0})*pi/180"
        End Select
        ' The result is only text; errors in the expression surface when Calculate parses it.
        Return String.Format(strFormat, strExpression)
    End Function

    ''' <summary>
    ''' Recursive descent over one line. Precedence from low to high: + -; * / mod; unary sign;
    ''' pow (right associative); postfix %; numbers, constants, brackets and functions.
    ''' </summary>
    Private Class Parser
        Private m_Calc As clsLineCalculator
        Private m_strLine As String
        ''' <summary>
        ''' Cursor shared by all Parse methods; each moves it past exactly what it consumed, and the
        ''' next method continues from there.
        ''' </summary>
        Private m_intPos As Integer

        Public Sub New(ByVal objCalc As clsLineCalculator, ByVal strLine As String)
            m_Calc = objCalc
            ' A Nothing line is treated as empty, which ends in SYNTAX from ParsePrimary.
            m_strLine = If(strLine, "")
        End Sub

        Public Function Evaluate() As Double
            Dim dblValue As Double = ParseSum()
            SkipSpaces()
            ' Anything left after the top-level sum is an error: "2)" gives BRACKETS, while "2 3"
            ' or "2x" give SYNTAX, since a number followed by a name is not read as a product.
            If m_intPos < m_strLine.Length Then
                If m_strLine(m_intPos) = ")"c Then Throw New CalculationException(ENUM_ERROR.BRACKETS)
                Throw New CalculationException(ENUM_ERROR.SYNTAX)
            End If
            ' This final check catches overflow no earlier step tested, e.g. 1e308+1e308 becoming
            ' infinity.
            Return Checked(dblValue)
        End Function

        Private Sub SkipSpaces()
            ' Whitespace is allowed between tokens but not inside a number, so "1 000" ends as
            ' SYNTAX.
            Do While m_intPos < m_strLine.Length AndAlso Char.IsWhiteSpace(m_strLine(m_intPos))
                m_intPos += 1
            Loop
        End Sub

        Private Function TakeChar(ByVal c As Char) As Boolean
            SkipSpaces()
            If m_intPos < m_strLine.Length AndAlso m_strLine(m_intPos) = c Then
                m_intPos += 1
                Return True
            End If
            Return False
        End Function

        Private Function TakeWord(ByVal strWord As String) As Boolean
            SkipSpaces()
            ' The length test keeps the word inside the line and the letter test requires a whole
            ' word: "mod" in "modx" is not taken, but "pow" in "2pow3" is, since a digit follows.
            ' Case is ignored, so "MOD" works.
            If String.Compare(m_strLine, m_intPos, strWord, 0, strWord.Length, True, CultureInfo.InvariantCulture) = 0 _
               AndAlso m_intPos + strWord.Length <= m_strLine.Length _
               AndAlso (m_intPos + strWord.Length = m_strLine.Length OrElse Not Char.IsLetter(m_strLine(m_intPos + strWord.Length))) Then
                m_intPos += strWord.Length
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Left associative: "10-3-2" is (10-3)-2 = 5.
        ''' </summary>
        Private Function ParseSum() As Double
            Dim dblValue As Double = ParseProduct()
            Do
                If TakeChar("+"c) Then
                    dblValue += ParseProduct()
                ElseIf TakeChar("-"c) Then
                    dblValue -= ParseProduct()
                Else
                    Return dblValue
                End If
            Loop
        End Function

        ''' <summary>
        ''' A divisor of exactly 0 is refused before dividing; both operands come from ParseSign, so
        ''' "2*-3" is -6.
        ''' </summary>
        Private Function ParseProduct() As Double
            Dim dblValue As Double = ParseSign()
            Dim dblDivisor As Double
            Do
                If TakeChar("*"c) Then
                    dblValue *= ParseSign()
                ElseIf TakeChar("/"c) Then
                    dblDivisor = ParseSign()
                    If dblDivisor = 0 Then Throw New CalculationException(ENUM_ERROR.DIVISION_BY_ZERO)
                    dblValue /= dblDivisor
                ElseIf TakeWord("mod") Then
                    dblDivisor = ParseSign()
                    If dblDivisor = 0 Then Throw New CalculationException(ENUM_ERROR.DIVISION_BY_ZERO)
                    ' Mod on doubles keeps the sign of the left operand: -7 mod 3 gives -1, and
                    ' 7.5 mod 2 gives 1.5.
                    dblValue = dblValue Mod dblDivisor
                Else
                    Return dblValue
                End If
            Loop
        End Function

        ''' <summary>
        ''' Sign binds looser than pow: "-2 pow 2" is -(2 pow 2) = -4. Signs stack, so "--2" is 2
        ''' and "2--3" is 5.
        ''' </summary>
        Private Function ParseSign() As Double
            If TakeChar("-"c) Then Return -ParseSign()
            If TakeChar("+"c) Then Return ParseSign()
            Return ParsePower()
        End Function

        ''' <summary>
        ''' The right operand comes from ParseSign, which leads back here, so pow groups to the
        ''' right: "2 pow 3 pow 2" is 2 pow 9 = 512, and "2 pow -1" is 0.5.
        ''' </summary>
        Private Function ParsePower() As Double
            Dim dblValue As Double = ParsePercent()
            If TakeWord("pow") Then dblValue = Checked(Math.Pow(dblValue, ParseSign()))
            Return dblValue
        End Function

        ''' <summary>
        ''' Each % divides its single operand by 100: "50%" is 0.5, "200%%" is 0.02, and "100+10%"
        ''' is 100.1.
        ''' </summary>
        Private Function ParsePercent() As Double
            Dim dblValue As Double = ParsePrimary()
            Do While TakeChar("%"c)
                dblValue /= 100
            Loop
            Return dblValue
        End Function

        Private Function ParsePrimary() As Double
            Dim intStart As Integer
            Dim dblValue As Double
            SkipSpaces()
            ' Reached when an operand is missing, as in "" or "2+".
            If m_intPos >= m_strLine.Length Then Throw New CalculationException(ENUM_ERROR.SYNTAX)
            If TakeChar("("c) Then
                dblValue = ParseSum()
                If Not TakeChar(")"c) Then Throw New CalculationException(ENUM_ERROR.BRACKETS)
                Return dblValue
            End If
            intStart = m_intPos
            ' A leading point or comma starts a number, so ".5" and ",5" both give 0.5.
            If Char.IsDigit(m_strLine(m_intPos)) OrElse m_strLine(m_intPos) = "."c OrElse m_strLine(m_intPos) = ","c Then
                Return ParseNumber()
            End If
            ' Only letters form a name, so "log10" splits into log applied to 10, giving 1, and
            ' "sinr" stays whole instead of matching "sin".
            Do While m_intPos < m_strLine.Length AndAlso Char.IsLetter(m_strLine(m_intPos))
                m_intPos += 1
            Loop
            ' A character that is no bracket, digit, mark or letter, such as "#" or a stray "*",
            ' ends here.
            If m_intPos = intStart Then Throw New CalculationException(ENUM_ERROR.SYNTAX)
            ' Lower-casing lets "PI", "Sqrt" and "X" match the names in ParseName.
            Return ParseName(m_strLine.Substring(intStart, m_intPos - intStart).ToLowerInvariant())
        End Function

        ''' <summary>Digits with a point or a comma as decimal mark, optionally E and an exponent.</summary>
        Private Function ParseNumber() As Double
            Dim intStart As Integer = m_intPos
            ' Only the first point or comma counts; in "1.2.3" the number ends at "1.2" and the
            ' rest leads to SYNTAX in Evaluate.
            Dim boMark As Boolean = False
            Dim strNumber As String
            Do While m_intPos < m_strLine.Length
                Dim c As Char = m_strLine(m_intPos)
                If Char.IsDigit(c) Then
                    m_intPos += 1
                ElseIf (c = "."c OrElse c = ","c) AndAlso Not boMark Then
                    boMark = True
                    m_intPos += 1
                Else
                    Exit Do
                End If
            Loop
            ' An exponent needs a character after the E; with digits following, after an optional
            ' sign, it is consumed, so "2e3" is 2000, while in "2e" or "2e+" the E stays unread
            ' and the line ends as SYNTAX.
            If m_intPos < m_strLine.Length - 1 AndAlso Char.ToUpperInvariant(m_strLine(m_intPos)) = "E"c Then
                Dim intExp As Integer = m_intPos + 1
                If (m_strLine(intExp) = "+"c OrElse m_strLine(intExp) = "-"c) Then intExp += 1
                If intExp < m_strLine.Length AndAlso Char.IsDigit(m_strLine(intExp)) Then
                    m_intPos = intExp
                    Do While m_intPos < m_strLine.Length AndAlso Char.IsDigit(m_strLine(m_intPos))
                        m_intPos += 1
                    Loop
                End If
            End If
            ' The comma becomes a point so the invariant-culture parse reads "1,5" as 1.5.
            strNumber = m_strLine.Substring(intStart, m_intPos - intStart).Replace(","c, "."c)
            ' A lone "." or "," has no digits and is not a number.
            If strNumber = "." Then Throw New CalculationException(ENUM_ERROR.SYNTAX)
            Try
                ' An oversized literal such as "1e400" ends as INVALID_ARGUMENT, whether
                ' Double.Parse throws OverflowException or returns infinity to Checked.
                Return Checked(Double.Parse(strNumber, NumberStyles.Float, CultureInfo.InvariantCulture))
            Catch ex As OverflowException
                Throw New CalculationException(ENUM_ERROR.INVALID_ARGUMENT)
            End Try
        End Function

        ''' <summary>
        ''' Constants return at once; each function reads its argument with ParsePercent, so it
        ''' binds tighter than pow and arithmetic: "sin 30 + 1" is 1.5 and "sqrt 4 pow 2" is 4. A
        ''' negative argument needs brackets, since "sqrt -4" is SYNTAX.
        ''' </summary>
        Private Function ParseName(ByVal strName As String) As Double
            Dim d As Double
            Select Case strName
                Case "pi" : Return Math.PI
                Case "e" : Return Math.E
                ' x, y and z evaluate the constant's stored text anew on every use, through
                ' GetReplaceVarValue.
                Case "x" : Return m_Calc.GetReplaceVarValue(1)
                Case "y" : Return m_Calc.GetReplaceVarValue(2)
                Case "z" : Return m_Calc.GetReplaceVarValue(3)
                Case "sqrt", "exp", "ln", "log", "sin", "sinr", "sinh", "asin", "cos", "cosr", "cosh", "acos", _
                     "tan", "tanr", "tanh", "atan"
                    ' The argument is a bracket, number, constant or function, with its percent.
                    d = ParsePercent()
                Case Else
                    Throw New CalculationException(ENUM_ERROR.UNKNOWN_NAME)
            End Select
            ' sin, cos and tan take degrees and asin, acos and atan return degrees, while the r
            ' variants work in radians: "sin 30" is 0.5 and "asin 1" is 90.
            Const DEG As Double = Math.PI / 180
            Select Case strName
                Case "sqrt" : d = Math.Sqrt(d)
                Case "exp" : d = Math.Exp(d)
                Case "ln" : d = Math.Log(d)
                Case "log" : d = Math.Log10(d)
                Case "sin" : d = Math.Sin(d * DEG)
                Case "sinr" : d = Math.Sin(d)
                Case "sinh" : d = Math.Sinh(d)
                Case "asin" : d = Math.Asin(d) / DEG
                Case "cos" : d = Math.Cos(d * DEG)
                Case "cosr" : d = Math.Cos(d)
                Case "cosh" : d = Math.Cosh(d)
                Case "acos" : d = Math.Acos(d) / DEG
                Case "tan" : d = Math.Tan(d * DEG)
                Case "tanr" : d = Math.Tan(d)
                Case "tanh" : d = Math.Tanh(d)
                Case "atan" : d = Math.Atan(d) / DEG
            End Select
            ' Results outside a function's domain fail here: "ln 0" gives negative infinity and
            ' "sqrt(-1)" gives NaN, both reported as INVALID_ARGUMENT.
            Return Checked(d)
        End Function

        ''' <summary>
        ''' Turns NaN and infinities into INVALID_ARGUMENT, so neither reaches the result text.
        ''' </summary>
        Private Shared Function Checked(ByVal d As Double) As Double
            If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Throw New CalculationException(ENUM_ERROR.INVALID_ARGUMENT)
            Return d
        End Function
    End Class

#End Region

#Region " User constants x, y, z "

    ''' <summary>
    ''' Numbers 1 to 3 stand for x, y and z; the parser never reads element 0.
    ''' </summary>
    Public Function GetReplaceVar(ByVal intNumber As Integer) As String
        Return m_strReplaceVar(intNumber)
    End Function

    Public Sub SetReplaceVar(ByVal intNumber As Integer, ByVal strValue As String)
        m_strReplaceVar(intNumber) = strValue
    End Sub

    Private Function GetReplaceVarValue(ByVal intNumber As Integer) As Double
        If m_strReplaceVar(intNumber).Length = 0 Then Throw New CalculationException(ENUM_ERROR.REPLACEVAR_EMPTY)
        ' The stored text is parsed unrounded in its own Parser, so x may hold an expression such
        ' as "2*pi"; any error inside it, including an empty constant it uses, propagates to the
        ' line being calculated.
        Return New Parser(Me, m_strReplaceVar(intNumber)).Evaluate()
    End Function

#End Region

#Region " Speak "

    ''' <summary>
    ''' The line with every operation replaced by its spoken form. With boCharacterwise the other
    ''' characters are spoken one by one.
    ''' </summary>
    Public Function Make_SpeakStringCaclulationLine(ByVal strLine As String, ByVal boCharacterwise As Boolean) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        Dim k As Integer
        Dim intFound As Integer
        Dim strOp As String
        Do While i < strLine.Length
            intFound = -1
            ' The bound uses the shorter array, so localized lists of different lengths never
            ' index past either one.
            For k = 0 To Math.Min(m_Operations.strOperation.Length, m_OperationsSpeaking.strOperation.Length) - 1
                strOp = m_Operations.strOperation(k)
                ' Every operation is compared at position i, ignoring case; only a strictly longer
                ' match replaces an earlier one, so "sinr" wins over "sin" and among equal lengths
                ' the first listed stays. Empty entries are skipped because they would match
                ' without moving i forward.
                If strOp.Length > 0 AndAlso i + strOp.Length <= strLine.Length _
                   AndAlso String.Compare(strLine, i, strOp, 0, strOp.Length, True, CultureInfo.InvariantCulture) = 0 _
                   AndAlso (intFound < 0 OrElse strOp.Length > m_Operations.strOperation(intFound).Length) Then
                    intFound = k
                End If
            Next
            If intFound >= 0 Then
                ' Spaces around the spoken form keep it apart from neighbouring characters; the
                ' final join removes the doubles.
                sb.Append(" "c).Append(m_OperationsSpeaking.strOperation(intFound)).Append(" "c)
                i += m_Operations.strOperation(intFound).Length
            Else
                sb.Append(strLine(i))
                ' Characterwise, "12" becomes "1 2"; otherwise digits stay together as "12".
                If boCharacterwise Then sb.Append(" "c)
                i += 1
            End If
        Loop
        ' Splitting on spaces and joining with one collapses runs and trims both ends: "sqrt(2)"
        ' gives "square root of open bracket 2 close bracket".
        Return String.Join(" ", sb.ToString.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

#End Region

#Region " List with calculation and result "

    ''' <summary>
    ''' Setting the index to Count leaves it behind the newest entry, so the next "previous" returns
    ''' that entry.
    ''' </summary>
    Public Sub SetListWithCalculationAndResultLast(ByVal strLine As String)
        m_ListWithCalculationAndResult.Add(strLine)
        m_intListWithCalculationAndResultIndex = m_ListWithCalculationAndResult.Count
    End Sub

    Public Function GetListWithCalculationAndResultLast() As String
        ' Integer.MaxValue marks a jump to the last entry and is tested before any addition, so
        ' intIndex + intStep cannot overflow.
        Return StepList(m_ListWithCalculationAndResult, m_intListWithCalculationAndResultIndex, Integer.MaxValue)
    End Function

    Public Function GetListWithCalculationAndResultNext() As String
        Return StepList(m_ListWithCalculationAndResult, m_intListWithCalculationAndResultIndex, 1)
    End Function

    Public Function GetListWithCalculationAndResultPrevious() As String
        Return StepList(m_ListWithCalculationAndResult, m_intListWithCalculationAndResultIndex, -1)
    End Function

    Public Sub ClearListWithCalculationAndResult()
        m_ListWithCalculationAndResult.Clear()
        m_intListWithCalculationAndResultIndex = 0
    End Sub

    ''' <summary>
    ''' Moves the index by intStep and returns that entry; the index stops at the first and the
    ''' last entry. After an entry is added the index stands behind the last one, so "previous"
    ''' gives the newest entry. An empty list gives "".
    ''' </summary>
    Private Shared Function StepList(ByVal lst As List(Of String), ByRef intIndex As Integer, ByVal intStep As Integer) As String
        If lst.Count = 0 Then Return ""
        If intStep = Integer.MaxValue Then
            intIndex = lst.Count - 1
        Else
            ' With [a, b, c] and index 3 after adding c: -1 gives c, -1 again gives b, +1 gives c,
            ' and +1 once more stays on c.
            intIndex = Math.Max(0, Math.Min(lst.Count - 1, intIndex + intStep))
        End If
        Return lst(intIndex)
    End Function

#End Region

#Region " Memory list "

    Public Sub SetMemoryListLast(ByVal strLine As String)
        m_MemoryList.Add(strLine)
        ' Same rule as the calculations list: the index stands behind the newest entry.
        m_intMemoryListIndex = m_MemoryList.Count
    End Sub

    Public Function GetMemoryListLast() As String
        Return StepList(m_MemoryList, m_intMemoryListIndex, Integer.MaxValue)
    End Function

    Public Function GetMemoryListNext() As String
        Return StepList(m_MemoryList, m_intMemoryListIndex, 1)
    End Function

    Public Function GetMemoryListPrevious() As String
        Return StepList(m_MemoryList, m_intMemoryListIndex, -1)
    End Function

    ''' <summary>Returns the last memory entry and removes it from the list.</summary>
    Public Function GetMemoryListLastAndClear() As String
        ' On an empty list this returns "" and removes nothing; afterwards the index stands behind
        ' the new last entry, so "previous" gives the entry that is now last.
        Dim strLast As String = GetMemoryListLast()
        If m_MemoryList.Count > 0 Then m_MemoryList.RemoveAt(m_MemoryList.Count - 1)
        m_intMemoryListIndex = m_MemoryList.Count
        Return strLast
    End Function

    Public Sub ClearMemoryList()
        m_MemoryList.Clear()
        m_intMemoryListIndex = 0
    End Sub

#End Region

End Class
