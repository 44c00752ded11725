' Second part of Strings: init fills the nested text classes from the localization file, collects
' placeholders and builds MyCultureInfo. Until it runs, the fields keep their English defaults and
' MyCultureInfo is Nothing. LoadCultureInfo runs after General has been processed because it reads
' General.CultureInfo, and DateTimeSettings receives the culture only once it is built. The word
' helpers locate words around a cursor position using one shared set of break characters. read_int
' parses a run of digits while advancing the caller's index, and ConvertToArray and
' ConvertToWordList split delimited lists.
Partial Public Class Strings
    ''' <summary>
    ''' Nothing until LoadCultureInfo runs inside init. Afterwards it carries any day, month and
    ''' pattern overrides read from CultureInfo.XML.
    ''' </summary>
    Public Shared MyCultureInfo As System.Globalization.CultureInfo

    ''' <summary>
    ''' Every nested text class, including the empty ButtonControl, is handed to
    ''' LocalizeStrings_Shared with the same file name. Pathes is not, so its values stay as
    ''' declared.
    ''' </summary>
    Friend Shared Sub init()

        FormReader.LocalizeStrings_Shared(New General, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New Buttons, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New DateTime, Strings.XMLFilename, "", Nothing)

        FormReader.LocalizeStrings_Shared(New ButtonControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New CheckboxControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New TextboxControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New RichtextboxControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New ListboxControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New FilelistboxControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New MenuControl, Strings.XMLFilename, "", Nothing)
        FormReader.LocalizeStrings_Shared(New Localization, Strings.XMLFilename, "", Nothing)
        ' Placeholders are read from the same file after all field passes, replacing any list left
        ' by an earlier init.
        Localization.LoadPlaceholders(Strings.XMLFilename)

        ' Runs after the General pass, so it uses whatever General.CultureInfo holds at that
        ' point.
        LoadCultureInfo()
        ' MyCultureInfo is passed only after LoadCultureInfo has filled it, so the default values
        ' are derived from the overridden names and patterns.
        Global.Pronto.DateTime.DateTimeSettings.initDefaultValues(MyCultureInfo)
    End Sub

#Region "Convert to Array and Word List"
    ' Strings should be localizable, too. Therefore, we don't create arrays any longer
    Public Shared Function ConvertToArray(ByVal str As String, ByVal mincnt As Integer, _
        ByVal defaultstr As String) As String()
        ' The fallback is used as is: defaultstr is not checked against mincnt and may also give
        ' fewer items. With mincnt of 0 or less, the fallback is never used.
        Dim items As String()

        ' Splits on both ',' and ';' and keeps empty entries, so ",z,v,v" gives four items with
        ' the first blank. Fewer than mincnt items, as in "a,b;c" with mincnt 4, makes it split
        ' defaultstr instead.
        items = str.Split(",;".ToCharArray)
        If items.Length < mincnt Then
            items = defaultstr.Split(",;".ToCharArray)
        End If
        Return items
    End Function

    ' this takes the comma delimited WordString and creates an ArrayList with all
    ' words from this string
    Public Shared Function ConvertToWordList(ByVal WordString As String) As ArrayList
        ' Splits on ',' and ':', not ';' as ConvertToArray does, without trimming or dropping
        ' empties. So "a, b" yields "a" and " b", and "" yields a list holding one empty string.
        Dim WordList As New ArrayList
        Dim FileWords() As String
        Dim xword As String
        FileWords = WordString.Split(",:".ToCharArray())
        For Each xword In FileWords
            WordList.Add(xword)
        Next
        Return WordList
    End Function

#End Region


#Region "text operations with words (field value and strings)"
    ' returns a string which contains the word in s starting at position pos.
    Friend Shared Function get_word(ByVal s As String, ByVal pos As Integer) As String
        ' Discards the start and length from the four-argument overload, so the text includes any
        ' breaks that follow the word.
        Dim start As Integer, len As Integer
        Return get_word(s, pos, start, len)
    End Function


    ''' <summary>
    ''' Returns the word that the character before pos belongs to, or that starts right after it,
    ''' without surrounding breaks, and reports its start and length. pos must not exceed s.Length,
    ''' or LastIndexOfAny throws. For "ab  cd", pos 2 gives "ab" with start 0 and pos 4 gives "cd"
    ''' with start 4. pos 3, between two breaks, gives "" with start 3.
    ''' </summary>
    Friend Shared Function get_word_only(ByVal s As String, ByVal pos As Integer, _
                                   ByRef start As Integer, ByRef len As Integer) As String
        Dim p As Integer
        Dim p_end As Integer = 0
        start = 0
        Dim ret As String = ""
        Dim word_breaks As Char() = word_break_chars.ToCharArray

        If s.Length = 0 Then GoTo exit_func

        p = pos - 1
        If p < 0 Then
            start = 0
        Else
            p = s.LastIndexOfAny(word_breaks, p)
            If p < 0 Then
                start = 0
            Else
                start = p + 1
                ' The break was the last character, so no word follows; the result is "" with
                ' start equal to s.Length.
                If start >= s.Length Then GoTo exit_func
            End If
        End If

        ' The word ends just before the next break at or after start, or at the end of s when none
        ' follows.
        p = s.IndexOfAny(word_breaks, start)
        If p < 0 Then
            p_end = s.Length - 1

        Else
            p_end = p - 1
            ' This happens only when start is 0 and s begins with a break. A break at a later
            ' start gives p_end = start - 1, which the Substring below turns into an empty result.
            If p_end < 0 Then GoTo exit_func
        End If

        ret = s.Substring(start, p_end - start + 1)

exit_func:
        ' len is the length of whatever is returned, so it is 0 for every empty result.
        len = ret.Length
        Return ret
    End Function


    ''' <summary>
    ''' Unlike get_word_only, this keeps the breaks that follow the word and treats a position
    ''' inside a gap as part of the word before it. pos past the end is clamped to the last
    ''' character; a negative pos throws on s(p). For "ab  cd", pos 1 and pos 2 both give "ab  "
    ''' with start 0 and len 4, and pos 5 gives "cd". For "  ab", pos 0 gives "  ".
    ''' </summary>
    Friend Shared Function get_word(ByVal s As String, ByVal pos As Integer, _
                                  ByRef start As Integer, ByRef len As Integer) As String
        Dim p As Integer
        Dim ret As String
        If s.Length = 0 Then
            start = 0
            len = 0
            Return ""
        End If
        If pos >= s.Length Then pos = s.Length - 1

        p = pos
        ' Steps back out of a gap onto the last character of the preceding word. It stops at index
        ' 0, so leading breaks stay in the result.
        While is_word_break(s(p)) AndAlso p > 0
            p -= 1
        End While

        While p > 0 AndAlso Not is_word_break(s(p - 1))
            p -= 1
        End While
        start = p
        p = pos
        ' The length check stops p at the last index, so it never leaves the string.
        While Not is_word_break(s(p)) AndAlso s.Length > p + 1
            p += 1
        End While
        While p + 1 < s.Length AndAlso is_word_break(s(p + 1))
            p += 1
        End While
        len = p - start + 1
        ret = s.Substring(start, len)
        Return ret
    End Function

    ' reads the number at s.Chars(p) and returns it. p is incremented
    Public Shared Function read_int(ByRef s As String, ByRef p As Integer) As Integer
        Const digits As String = "0123456789"
        Dim pos As Integer
        Dim ret As Integer
        ret = 0
        Try
            While p < s.Length
                pos = digits.IndexOf(s.Chars(p))
                If pos < 0 Then Exit While
                ret = 10 * ret + pos
                p += 1
            End While
        Catch ex As Exception
            ret = 0
        End Try
        Return ret
    End Function

    ' reads the number at the first digit in s and returns it
    Public Shared Function read_int(ByRef s As String) As Integer
        ' Starts at index 0, not at the first digit found: "42abc" gives 42, "x12" gives 0.
        Dim i As Integer = 0
        Dim ret As Integer = read_int(s, i)
        Return ret
    End Function

    ' look for shortcut-letter "old&tName", "name (&n)","name (ALT+&n)"
    Public Shared Function get_shortcut_char(ByVal name As String) As String
        Dim shortcut As Integer
        ' Only the first "&" is examined, and the character after it is returned lower-cased. So
        ' "name (ALT+&N)" gives "n", a trailing "&" gives "", and "&&x" gives "&".
        shortcut = name.IndexOf("&"c)
        If shortcut >= 0 AndAlso name.Length > shortcut + 1 Then
            Return name.Chars(shortcut + 1).ToString.ToLower
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Holds the same character codes that is_word_break tests: 4, 9 to 13, and 32. get_word_only
    ''' searches with this string while get_word calls is_word_break, so both must change together
    ''' to keep the two word functions in agreement.
    ''' </summary>
    Public Shared Function word_break_chars() As String
        Const word_breaks As String = Chr(4) & Chr(9) & Chr(10) & Chr(11) & Chr(12) & Chr(13) & " "
        Dim wordbreaks2 As String = word_breaks
        Return wordbreaks2
    End Function

    Public Shared Function is_word_break(ByVal c As Char) As Boolean
        Select Case AscW(c)
            Case 4, _
                9 To 13, _
                32
                Return True
            Case Else
                Return False
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Builds MyCultureInfo from General.CultureInfo, logging through err_file and falling back to
    ''' CultureInfo.CurrentCulture when the name is rejected. If CultureInfo.XML exists in the
    ''' folder from Pathes.Localize(-1), it then overwrites day names, month names, patterns and
    ''' separators from that file. Each key falls back to the culture's current value; without the
    ''' file, the culture is left as constructed.
    ''' </summary>
    Private Shared Sub LoadCultureInfo()
        Dim AbbreviatedDayNames As String()
        Dim DayNames As String()
        Dim AbbreviatedMonthNames As String()
        Dim MonthNames As String()
        Dim cultureFilename As String
        Try
            MyCultureInfo = New System.Globalization.CultureInfo(General.CultureInfo)
        Catch ex As Exception
            err_file.write(General.CultureInfo & " not valid", True)
            MyCultureInfo = System.Globalization.CultureInfo.CurrentCulture
        End Try

        ' With -1, the folder follows Config.DeviceLanguage, so a separate file is looked up for
        ' each device language.
        cultureFilename = Pathes.Localize(-1) & "\CultureInfo.XML"
        ' Seven day slots and thirteen month slots, because DateTimeFormatInfo accepts arrays of
        ' only those lengths. The thirteenth month slot, read under "Month13", is for calendars
        ' with a thirteenth month.
        ReDim DayNames(6)
        ReDim AbbreviatedDayNames(6)
        ReDim MonthNames(12)
        ReDim AbbreviatedMonthNames(12)

        If System.IO.File.Exists(cultureFilename) Then
            Dim CultureCfgFile As clsXMLCfgFile = New clsXMLCfgFile
            CultureCfgFile.OpenConfigInfo(cultureFilename)

            ' Keys are English day and month names whatever the culture. Index 0 is Sunday and
            ' January, matching the order of the DateTimeFormatInfo arrays used as defaults.
            With MyCultureInfo
                ' Abbreviated Day Names
                AbbreviatedDayNames(0) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Sunday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(0))
                AbbreviatedDayNames(1) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Monday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(1))
                AbbreviatedDayNames(2) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Tuesday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(2))
                AbbreviatedDayNames(3) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Wednesday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(3))
                AbbreviatedDayNames(4) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Thursday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(4))
                AbbreviatedDayNames(5) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Friday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(5))
                AbbreviatedDayNames(6) = CultureCfgFile.GetConfigInfoStr("AbbreviatedDayNames", "Saturday", _
                                                                        .DateTimeFormat.AbbreviatedDayNames(6))
                ' The new array is assigned as a whole because the property getters return copies,
                ' so changing their elements would not alter the culture.
                .DateTimeFormat.AbbreviatedDayNames = AbbreviatedDayNames

                ' Day Names
                DayNames(0) = CultureCfgFile.GetConfigInfoStr("DayNames", "Sunday", _
                                                             .DateTimeFormat.DayNames(0))
                DayNames(1) = CultureCfgFile.GetConfigInfoStr("DayNames", "Monday", _
                                                             .DateTimeFormat.DayNames(1))
                DayNames(2) = CultureCfgFile.GetConfigInfoStr("DayNames", "Tuesday", _
                                                             .DateTimeFormat.DayNames(2))
                DayNames(3) = CultureCfgFile.GetConfigInfoStr("DayNames", "Wednesday", _
                                                             .DateTimeFormat.DayNames(3))
                DayNames(4) = CultureCfgFile.GetConfigInfoStr("DayNames", "Thursday", _
                                                             .DateTimeFormat.DayNames(4))
                DayNames(5) = CultureCfgFile.GetConfigInfoStr("DayNames", "Friday", _
                                                             .DateTimeFormat.DayNames(5))
                DayNames(6) = CultureCfgFile.GetConfigInfoStr("DayNames", "Saturday", _
                                                             .DateTimeFormat.DayNames(6))
                .DateTimeFormat.DayNames = DayNames

                ' Abbreviated Month Names
                AbbreviatedMonthNames(0) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "January", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(0))
                AbbreviatedMonthNames(1) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "February", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(1))
                AbbreviatedMonthNames(2) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "March", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(2))
                AbbreviatedMonthNames(3) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "April", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(3))
                AbbreviatedMonthNames(4) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "May", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(4))
                AbbreviatedMonthNames(5) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "June", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(5))
                AbbreviatedMonthNames(6) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "July", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(6))
                AbbreviatedMonthNames(7) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "August", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(7))
                AbbreviatedMonthNames(8) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "September", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(8))
                AbbreviatedMonthNames(9) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "October", _
                                                                          .DateTimeFormat.AbbreviatedMonthNames(9))
                AbbreviatedMonthNames(10) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "November", _
                                                                           .DateTimeFormat.AbbreviatedMonthNames(10))
                AbbreviatedMonthNames(11) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "December", _
                                                                           .DateTimeFormat.AbbreviatedMonthNames(11))
                AbbreviatedMonthNames(12) = CultureCfgFile.GetConfigInfoStr("AbbreviatedMonthNames", "Month13", _
                                                                           .DateTimeFormat.AbbreviatedMonthNames(12))
                .DateTimeFormat.AbbreviatedMonthNames = AbbreviatedMonthNames

                ' Month Names
                MonthNames(0) = CultureCfgFile.GetConfigInfoStr("MonthNames", "January", _
                                                               .DateTimeFormat.MonthNames(0))
                MonthNames(1) = CultureCfgFile.GetConfigInfoStr("MonthNames", "February", _
                                                               .DateTimeFormat.MonthNames(1))
                MonthNames(2) = CultureCfgFile.GetConfigInfoStr("MonthNames", "March", _
                                                               .DateTimeFormat.MonthNames(2))
                MonthNames(3) = CultureCfgFile.GetConfigInfoStr("MonthNames", "April", _
                                                               .DateTimeFormat.MonthNames(3))
                MonthNames(4) = CultureCfgFile.GetConfigInfoStr("MonthNames", "May", _
                                                               .DateTimeFormat.MonthNames(4))
                MonthNames(5) = CultureCfgFile.GetConfigInfoStr("MonthNames", "June", _
                                                               .DateTimeFormat.MonthNames(5))
                MonthNames(6) = CultureCfgFile.GetConfigInfoStr("MonthNames", "July", _
                                                               .DateTimeFormat.MonthNames(6))
                MonthNames(7) = CultureCfgFile.GetConfigInfoStr("MonthNames", "August", _
                                                               .DateTimeFormat.MonthNames(7))
                MonthNames(8) = CultureCfgFile.GetConfigInfoStr("MonthNames", "September", _
                                                               .DateTimeFormat.MonthNames(8))
                MonthNames(9) = CultureCfgFile.GetConfigInfoStr("MonthNames", "October", _
                                                               .DateTimeFormat.MonthNames(9))
                MonthNames(10) = CultureCfgFile.GetConfigInfoStr("MonthNames", "November", _
                                                                .DateTimeFormat.MonthNames(10))
                MonthNames(11) = CultureCfgFile.GetConfigInfoStr("MonthNames", "December", _
                                                                .DateTimeFormat.MonthNames(11))
                MonthNames(12) = CultureCfgFile.GetConfigInfoStr("MonthNames", "Month13", _
                                                                .DateTimeFormat.MonthNames(12))
                .DateTimeFormat.MonthNames = MonthNames

                'DateTime Patterns
                .DateTimeFormat.ShortDatePattern = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                                  "ShortDate", _
                                                                                  .DateTimeFormat.ShortDatePattern)
                .DateTimeFormat.LongDatePattern = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                                 "LongDate", _
                                                                                 .DateTimeFormat.LongDatePattern)
                .DateTimeFormat.ShortTimePattern = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                                  "ShortTime", _
                                                                                  .DateTimeFormat.ShortTimePattern)
                .DateTimeFormat.LongTimePattern = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                                 "LongTime", _
                                                                                 .DateTimeFormat.LongTimePattern)
                .DateTimeFormat.DateSeparator = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                               "DateSeparator", _
                                                                               .DateTimeFormat.DateSeparator)
                .DateTimeFormat.TimeSeparator = CultureCfgFile.GetConfigInfoStr("DateTimePatterns", _
                                                                               "TimeSeparator", _
                                                                               .DateTimeFormat.TimeSeparator)
            End With
        End If

    End Sub


End Class
