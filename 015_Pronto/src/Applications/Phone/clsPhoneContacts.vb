' Looks up a display name for a caller's phone number in the Pocket Outlook contacts by trying a
' fixed sequence of rewritten forms of the number until one matches. The search routine builds
' each candidate string and runs it through DoRestrict, which leaves the filtered contacts in the
' shared TheContacts field. CheckRestrict then reads that field and writes the name, so DoRestrict
' must come before every CheckRestrict call. When intSearchSort is greater than 1, a further pass
' compares the trailing digits of every contact's home, business and mobile number instead of
' using exact filters. Exceptions end the search silently, and strName stays empty unless a match
' was already found.
Imports System.Runtime.InteropServices
Imports InTheHand.WindowsMobile.PocketOutlook

Imports System

Namespace Applications.Phone
''' <summary>
''' Every member is Shared, and the methods pass intermediate results to each other through shared
''' fields rather than through parameters.
''' </summary>
Public Class clsPhoneContacts

    Private Const C_PLUS As String = "+"
    Private Const C_NULL As String = "0"
    Private Const C_NULLNULL As String = "00"
    Private Const C_SPACE As String = " "
    Private Const C_EMPTY As String = ""
    Private Const C_BRACKET_OPEN As String = "("
    Private Const C_BRACKET_CLOSE As String = ")"
    Private Const C_OUTLOOKFORMAT_STARTAREA As String = " ("
    Private Const C_OUTLOOKFORMAT_STARTAREAWITHZERO As String = " (0"
    Private Const C_OUTLOOKFORMAT_ENDAREA As String = ") "
    Private Const C_COUNTRYCODE_US As String = "+1"
    Private Const C_COUNTRYCODE_RUSSIA As String = "+7"
    ''' <summary>
    ''' Length of a "+" followed by a two-digit country code, e.g. the "+49" cut from "+4930123456"
    ''' before a trunk 0 is put in front, giving "030123456".
    ''' </summary>
    Private Const C_COUNTRYCODE_LENGTH_NORMAL As Integer = 3
    Private Const C_AREACODE_MIN As Integer = 1
    ''' <summary>
    ''' Longest area code, in digits, that CheckOutlookContactPhoneNoFormat tries to enclose in
    ''' brackets.
    ''' </summary>
    Private Const C_AREACODE_MAX As Integer = 4
    ''' <summary>
    ''' Number of trailing digits compared in the per-contact pass, and the suffix length below
    ''' which the dropping loop stops for longer numbers.
    ''' </summary>
    Private Const C_PHONENO_EXAMIN_MIN As Integer = 5

    ''' <summary>
    ''' The getter reads Outlook.OutlookSession on every access rather than caching it; DoRestrict
    ''' and ExaminEachContactPhoneNo reach the contact items through it.
    ''' </summary>
    Private Shared ReadOnly Property OL_App() As OutlookSession
        Get
            Return Outlook.OutlookSession

        End Get
    End Property
    ''' <summary>
    ''' Loop variable of the For Each loops in CheckRestrict and ExaminEachContactPhoneNo;
    ''' GetContactName reads the current contact from here.
    ''' </summary>
    Private Shared TheContact As Contact
    ''' <summary>
    ''' Set by DoRestrict or ExaminEachContactPhoneNo to either a filtered set or all contact items;
    ''' CheckRestrict counts and walks whatever was left here last.
    ''' </summary>
    Private Shared TheContacts As ContactCollection


    ''' <summary>
    ''' strName receives the found name or stays empty. With intSearchSort below 1 only the exact
    ''' number is tried; with 1 the rewritten forms, bracketed formats and shortened suffixes are
    ''' tried as well; above 1 the trailing-digit comparison of every contact is added.
    ''' </summary>
    Public Shared Sub Search_NameForCallPhoneNo(ByVal strCallPhoneNo As String, _
                                                ByVal intSearchSort As Integer, _
                                                ByRef strName As String)
        Try
            Search_NameForCallPhoneNoOutlook(strCallPhoneNo, intSearchSort, strName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Candidates are tried in this order, stopping at the first whose filter returns at least one
    ''' contact: the number as given, three rewrites for a leading "+", bracketed Outlook layouts,
    ''' two rewrites for a leading "00", the trailing-digit pass, then ever shorter suffixes.
    ''' </summary>
    Private Shared Sub Search_NameForCallPhoneNoOutlook(ByVal strCallPhoneNo As String, _
                                                        ByVal intSearchSort As Integer, _
                                                        ByRef strName As String)
        Try
            Dim strSearchPhoneNo As String
            ' ** BEGIN LOCALIZATION

            Dim intNoCirclesDone As Integer = 0
            Dim boDone As Boolean = False
            ' Cleared first so that a search which finds nothing, or ends in an exception, returns
            ' an empty name.
            strName = C_EMPTY
            ' A Nothing number throws at Length, and the Catch below absorbs it.
            If strCallPhoneNo.Length = 0 Then
                Exit Sub
            Else
                strSearchPhoneNo = strCallPhoneNo
            End If
            ' ** END LOCALIZATION

            ' With number as entered in the record field
            If (DoRestrict(strSearchPhoneNo)) Then
                ' A non-zero count means CheckRestrict has already written a name, so the search
                ' ends.
                intNoCirclesDone = CheckRestrict(strName)
                If intNoCirclesDone <> 0 Then Exit Sub
            End If

            ' Zero or less limits the search to the number exactly as given.
            If intSearchSort < 1 Then
                Exit Sub
            End If

            ' With translated number
            If strCallPhoneNo.StartsWith(C_PLUS) Then
                ' + -> 00
                strSearchPhoneNo = strCallPhoneNo.Remove(0, C_PLUS.Length)
                ' E.g. "+4930123456" becomes "004930123456"; this always differs from the input,
                ' so the comparison below never skips it.
                strSearchPhoneNo = strSearchPhoneNo.Insert(0, C_NULLNULL)
                If (String.Compare(strCallPhoneNo, strSearchPhoneNo) <> 0) Then
                    If DoRestrict(strSearchPhoneNo) Then
                        intNoCirclesDone = CheckRestrict(strName)
                        If intNoCirclesDone <> 0 Then Exit Sub
                    End If
                End If

                ' remove country code and put 0
                strSearchPhoneNo = strCallPhoneNo.Remove(0, C_COUNTRYCODE_LENGTH_NORMAL)
                ' E.g. "+4930123456" gives "030123456". A number shorter than three characters
                ' throws at Remove and ends the search through the Catch.
                strSearchPhoneNo = strSearchPhoneNo.Insert(0, C_NULL)
                If (String.Compare(strCallPhoneNo, strSearchPhoneNo) <> 0) Then
                    If DoRestrict(strSearchPhoneNo) Then
                        intNoCirclesDone = CheckRestrict(strName)
                        If intNoCirclesDone <> 0 Then Exit Sub
                    End If
                End If

                ' remove one-digit country code and put 0
                strSearchPhoneNo = strCallPhoneNo.Remove(0, C_PLUS.Length + 1)
                ' One-digit country code, e.g. "+15551234" becomes "05551234".
                strSearchPhoneNo = strSearchPhoneNo.Insert(0, C_NULL)
                If (String.Compare(strCallPhoneNo, strSearchPhoneNo) <> 0) Then
                    If DoRestrict(strSearchPhoneNo) Then
                        intNoCirclesDone = CheckRestrict(strName)
                        If intNoCirclesDone <> 0 Then Exit Sub
                    End If
                End If
            End If

            ' with number formated in Outlook
            Call CheckOutlookContactPhoneNoFormat(strCallPhoneNo, strName, boDone)
            ' boDone is set only when a bracketed layout matched, and CheckRestrict has then
            ' already written strName.
            If boDone Then Exit Sub

            ' with translated number
            If strCallPhoneNo.StartsWith(C_NULLNULL) Then
                ' Drops "00" and one country-code digit, e.g. "0015551234" becomes "05551234".
                strSearchPhoneNo = strCallPhoneNo.Remove(0, C_NULLNULL.Length + 1)
                strSearchPhoneNo = strSearchPhoneNo.Insert(0, C_NULL)
                If (String.Compare(strCallPhoneNo, strSearchPhoneNo) <> 0) Then
                    If DoRestrict(strSearchPhoneNo) Then
                        intNoCirclesDone = CheckRestrict(strName)
                        If intNoCirclesDone <> 0 Then Exit Sub
                    End If
                End If

                ' 0049 -> 49 -> 49 incl. area zero
                strSearchPhoneNo = strCallPhoneNo.Remove(0, 4)
                ' Drops "00" and two country-code digits, e.g. "004930123456" becomes "030123456".
                strSearchPhoneNo = strSearchPhoneNo.Insert(0, C_NULL)
                If (String.Compare(strCallPhoneNo, strSearchPhoneNo) <> 0) Then
                    If DoRestrict(strSearchPhoneNo) Then
                        intNoCirclesDone = CheckRestrict(strName)
                        If intNoCirclesDone <> 0 Then Exit Sub
                    End If
                End If
            End If

            ' The pass works through the shared structPhoneNoExamin, which carries the number in
            ' and the name and found flag out.
            If intSearchSort > 1 Then
                ' every contacts phone number
                structPhoneNoExamin.strCallPhoneNo = strCallPhoneNo
                structPhoneNoExamin.boFound = False
                Call ExaminEachContactPhoneNo(structPhoneNoExamin)
                If structPhoneNoExamin.boFound Then
                    strName = structPhoneNoExamin.strName
                    Exit Sub
                End If
            End If

            ' with dropping preceeding number(s)
            While strSearchPhoneNo.Length > 0
                ' Drops one leading character per round, starting from the last candidate built
                ' above, or from the input itself if it began with neither "+" nor "00". For
                ' inputs longer than 5 characters, "030123456" tries "30123456" down to "3456" and
                ' stops after querying that 4-character suffix; shorter inputs continue until the
                ' string is empty, which DoRestrict rejects.
                strSearchPhoneNo = strSearchPhoneNo.Substring(1)
                If DoRestrict(strSearchPhoneNo) Then
                    intNoCirclesDone = CheckRestrict(strName)
                    If intNoCirclesDone <> 0 Then Exit Sub
                End If
                If strCallPhoneNo.Length > C_PHONENO_EXAMIN_MIN Then
                    If strSearchPhoneNo.Length < C_PHONENO_EXAMIN_MIN Then
                        Exit Sub
                    End If
                End If
            End While
        Catch exc As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Tries the number in the "+CC (area) rest" layout, closing the bracket after 1 to 4 area
    ''' digits, first without and then with a 0 after the opening bracket. boFound is set only on a
    ''' match and is left untouched otherwise.
    ''' </summary>
    Private Shared Sub CheckOutlookContactPhoneNoFormat(ByVal strCallPhoneNo As String, _
                                                        ByRef strName As String, _
                                                        ByRef boFound As Boolean)
        Dim intCutPosition As Integer = 3
        Dim intCheckAreaBegin As Integer
        Dim intNoCirclesDone As Integer
        Dim strOutlookFormatPhoneNo As String
        ' check different formats of recordnumber

        If strCallPhoneNo.StartsWith(C_NULLNULL) Then
            ' A leading "00" is rewritten as "+" because every generated layout starts with a plus
            ' and the country code.
            strCallPhoneNo = strCallPhoneNo.Remove(0, C_NULLNULL.Length)
            strCallPhoneNo = strCallPhoneNo.Insert(0, C_PLUS)
        End If

        ' The country code is taken as "+" plus two digits unless the number starts with "+1" or
        ' "+7", which are cut after one digit.
        If strCallPhoneNo.StartsWith(C_COUNTRYCODE_US) Then
            intCutPosition = C_COUNTRYCODE_US.Length
        End If

        If strCallPhoneNo.StartsWith(C_COUNTRYCODE_RUSSIA) Then
            intCutPosition = C_COUNTRYCODE_RUSSIA.Length
        End If

        ' E.g. "+4930123456" becomes "+49 (30123456"; the loop then inserts ") " at positions 6 to
        ' 9, giving "+49 (3) 0123456" through "+49 (3012) 3456".
        Dim strFormatHelp As String = strCallPhoneNo.Insert(intCutPosition, C_OUTLOOKFORMAT_STARTAREA)
        intCheckAreaBegin = 1 + intCutPosition + C_OUTLOOKFORMAT_STARTAREA.Length
        While intCheckAreaBegin <= (intCutPosition + C_AREACODE_MAX + C_OUTLOOKFORMAT_STARTAREA.Length)
            ' Insert throws when the number is too short for the bracket position, and the empty
            ' Catch skips just that position.
            Try
                strOutlookFormatPhoneNo = strFormatHelp.Insert(intCheckAreaBegin, C_OUTLOOKFORMAT_ENDAREA)
                If (DoRestrict(strOutlookFormatPhoneNo)) Then
                    intNoCirclesDone = CheckRestrict(strName)
                    If intNoCirclesDone <> 0 Then
                        boFound = True
                        Exit Sub
                    End If
                End If
            Catch
            End Try
            intCheckAreaBegin += 1
        End While

        ' with preceeding number(s)
        strFormatHelp = strCallPhoneNo.Insert(intCutPosition, C_OUTLOOKFORMAT_STARTAREAWITHZERO)
        ' Same scan with " (0": "+4930123456" becomes "+49 (030123456" and is tried as "+49 (03)
        ' 0123456" through "+49 (03012) 3456".
        intCheckAreaBegin = 1 + intCutPosition + C_OUTLOOKFORMAT_STARTAREAWITHZERO.Length
        While intCheckAreaBegin <= (intCutPosition + C_AREACODE_MAX + C_OUTLOOKFORMAT_STARTAREAWITHZERO.Length)
            Try
                strOutlookFormatPhoneNo = strFormatHelp.Insert(intCheckAreaBegin, C_OUTLOOKFORMAT_ENDAREA)
                If (DoRestrict(strOutlookFormatPhoneNo)) Then
                    intNoCirclesDone = CheckRestrict(strName)
                    If intNoCirclesDone <> 0 Then
                        boFound = True
                        Exit Sub
                    End If
                End If
            Catch
            End Try
            intCheckAreaBegin += 1
        End While
    End Sub

    ''' <summary>
    ''' Returns the size of the set DoRestrict left in TheContacts. When the set is not empty,
    ''' strName is overwritten once per contact, so the name returned is that of the last contact in
    ''' the set; an empty set leaves strName unchanged.
    ''' </summary>
    Private Shared Function CheckRestrict(ByRef strName As String) As Integer
        ' ** BEGIN LOCALIZATION

        If TheContacts.Count = 0 Then
            Return TheContacts.Count
        End If
        ' ** END LOCALIZATION

        For Each TheContact In TheContacts
            GetContactName(TheContact, strName)
        Next

        ' ** BEGIN LOCALIZATION

        Return TheContacts.Count
        ' ** END LOCALIZATION
    End Function

    ''' <summary>
    ''' Matches contacts whose home, business or mobile number equals the candidate string as
    ''' written, including spaces and brackets. Returns True when the filter ran, with TheContacts
    ''' holding the result, or all items if Restrict gave Nothing. An empty candidate or a throwing
    ''' Restrict also resets TheContacts to all items but returns False, so callers skip
    ''' CheckRestrict.
    ''' </summary>
    Private Shared Function DoRestrict(ByVal strCallPhoneNo As String) As Boolean
        Dim strRestrict As String
        Dim e As Exception

        ' optimize restrict by start-characters-combination
        strRestrict = "[HomeTelephoneNumber] = """ + strCallPhoneNo + _
                      """ or [BusinessTelephoneNumber] = """ + strCallPhoneNo + _
                      """ or [MobileTelephoneNumber] = """ + strCallPhoneNo + _
                      """"

        If Not strCallPhoneNo = C_EMPTY Then
            Try
                TheContacts = OL_App.Contacts.Items.Restrict(strRestrict)
                If TheContacts Is Nothing Then
                    TheContacts = OL_App.Contacts.Items
                End If
            Catch e
                TheContacts = OL_App.Contacts.Items
                Return False
            End Try
        Else
            ' nothing here
            TheContacts = OL_App.Contacts.Items
            Return False
        End If

        ' ** BEGIN LOCALIZATION

        Return True
        ' ** END LOCALIZATION
    End Function
    ''' <summary>
    ''' Scratch buffer for ExaminContactPhoneNo that holds the last digits of the contact number
    ''' being compared.
    ''' </summary>
    Private Shared strExamine As String
    ''' <summary>
    ''' State of one trailing-digit pass: the call number, its last five characters or fewer and
    ''' their count, and the name and flag it returns.
    ''' </summary>
    Private Structure PHONENO_EXAMIN_STRUCT
        Dim strCallPhoneNo As String
        Dim strCallPhoneNoMinNo As String
        Dim intCallPhoneNoMinNo As Integer
        Dim strName As String
        Dim boFound As Boolean
    End Structure
    ''' <summary>
    ''' Filled by Search_NameForCallPhoneNoOutlook and passed ByRef, so the "00" to "+" rewrite made
    ''' inside the pass remains in it afterwards.
    ''' </summary>
    Private Shared structPhoneNoExamin As PHONENO_EXAMIN_STRUCT
    ''' <summary>
    ''' Checks home, business and mobile numbers in that order for each contact and stops at the
    ''' first number ExaminContactPhoneNo accepts. The parameter shadows the shared field of the
    ''' same name.
    ''' </summary>
    Private Shared Sub ExaminEachContactPhoneNo(ByRef structPhoneNoExamin As PHONENO_EXAMIN_STRUCT)
        Try
            Dim boFoundPara As Boolean = False

            ' Replaces any filtered set left by earlier DoRestrict calls with all items.
            TheContacts = OL_App.Contacts.Items
            If (TheContacts Is Nothing) Then
                Exit Sub
            Else
                If (TheContacts.Count = 0) Then
                    Exit Sub
                End If
            End If
            If structPhoneNoExamin.strCallPhoneNo.StartsWith(C_NULLNULL) Then
                structPhoneNoExamin.strCallPhoneNo = structPhoneNoExamin.strCallPhoneNo.Remove(0, C_NULLNULL.Length)
                structPhoneNoExamin.strCallPhoneNo = structPhoneNoExamin.strCallPhoneNo.Insert(0, C_PLUS)
            End If

            If structPhoneNoExamin.strCallPhoneNo.Length < C_PHONENO_EXAMIN_MIN Then
                structPhoneNoExamin.intCallPhoneNoMinNo = structPhoneNoExamin.strCallPhoneNo.Length
            Else
                structPhoneNoExamin.intCallPhoneNoMinNo = C_PHONENO_EXAMIN_MIN
            End If
            ' E.g. "+4930123456" gives a count of 5 and the key "23456"; a 3-character number uses
            ' all 3 characters as the key.
            structPhoneNoExamin.strCallPhoneNoMinNo = structPhoneNoExamin.strCallPhoneNo.Substring(structPhoneNoExamin.strCallPhoneNo.Length - structPhoneNoExamin.intCallPhoneNoMinNo)

            For Each TheContact In TheContacts
                If Not TheContact.HomeTelephoneNumber.Length = 0 Then
                    Call ExaminContactPhoneNo(structPhoneNoExamin, TheContact.HomeTelephoneNumber, boFoundPara)
                    If boFoundPara Then
                        Call GetContactName(TheContact, structPhoneNoExamin.strName)
                        structPhoneNoExamin.boFound = boFoundPara
                        Exit Sub
                    End If
                End If

                If Not TheContact.BusinessTelephoneNumber.Length = 0 Then
                    Call ExaminContactPhoneNo(structPhoneNoExamin, TheContact.BusinessTelephoneNumber, boFoundPara)
                    If boFoundPara Then
                        Call GetContactName(TheContact, structPhoneNoExamin.strName)
                        structPhoneNoExamin.boFound = boFoundPara
                        Exit Sub
                    End If
                End If

                If Not TheContact.MobileTelephoneNumber.Length = 0 Then
                    Call ExaminContactPhoneNo(structPhoneNoExamin, TheContact.MobileTelephoneNumber, boFoundPara)
                    If boFoundPara Then
                        Call GetContactName(TheContact, structPhoneNoExamin.strName)
                        structPhoneNoExamin.boFound = boFoundPara
                        Exit Sub
                    End If
                End If
            Next
        Catch exc As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' A contact number matches when its last intCallPhoneNoMinNo digits, ignoring other
    ''' characters, equal the key, and a backward walk over both strings then reaches one of the
    ''' accepted ends. The walk accepts a mismatch only where the call number has reached its "+",
    ''' or the contact shows a trunk 0 or its own leading "+".
    ''' </summary>
    Private Shared Sub ExaminContactPhoneNo(ByRef structPhoneNoExamin As PHONENO_EXAMIN_STRUCT, _
                                            ByVal strContactPhoneNumber As String, _
                                            ByRef boFoundPara As Boolean)
        Dim intContactNoCursor As Integer
        Dim intCallNoCursor As Integer
        ' Too few characters to contain the key.
        If strContactPhoneNumber.Length < structPhoneNoExamin.intCallPhoneNoMinNo Then
            ' short number
            boFoundPara = False
            Exit Sub
        End If

        intContactNoCursor = strContactPhoneNumber.Length - 1

        ' take numbers out of contact's number
        strExamine = C_EMPTY
        ' E.g. contact "+49 (30) 123456" yields "23456" after reading its last five digits; the
        ' loop ends as soon as enough digits are collected.
        While intContactNoCursor >= 0
            If Char.IsNumber(strContactPhoneNumber.Chars(intContactNoCursor)) Then
                strExamine = strExamine.Insert(0, strContactPhoneNumber.Chars(intContactNoCursor))
            End If
            ' decrement
            intContactNoCursor = intContactNoCursor - 1

            ' check completed
            If (strExamine.Length = structPhoneNoExamin.intCallPhoneNoMinNo) Then
                ' make loop end
                intContactNoCursor = -1
            End If
        End While

        ' check complete
        If String.Compare(structPhoneNoExamin.strCallPhoneNoMinNo, strExamine) <> 0 Then
            ' not the end
            boFoundPara = False
            Exit Sub
        End If

        ' The second walk compares raw characters, so only the contact cursor skips separators;
        ' the call cursor moves only on equal characters.
        intCallNoCursor = structPhoneNoExamin.strCallPhoneNo.Length - 1
        intContactNoCursor = strContactPhoneNumber.Length - 1
        While intContactNoCursor >= 0
            If (strContactPhoneNumber.Chars(intContactNoCursor) = structPhoneNoExamin.strCallPhoneNo.Chars(intCallNoCursor)) Then
                intContactNoCursor = intContactNoCursor - 1
                intCallNoCursor = intCallNoCursor - 1
            Else
                ' E.g. call "+4930123456" against contact "0049 30123456": after "49" the call
                ' reaches "+" while the contact shows "0", and this counts as a match.
                If (structPhoneNoExamin.strCallPhoneNo.Chars(intCallNoCursor) = C_PLUS.Chars(0)) Then
                    boFoundPara = True
                    Exit Sub
                End If
                If Char.IsNumber(strContactPhoneNumber.Chars(intContactNoCursor)) Then
                    ' zero
                    If strContactPhoneNumber.Chars(intContactNoCursor) = C_NULL.Chars(0) Then
                        ' The 0 must lie further back than the last five characters to count as a
                        ' trunk 0; a 0 inside them is an ordinary mismatch.
                        If strContactPhoneNumber.Length - intContactNoCursor <= C_PHONENO_EXAMIN_MIN Then
                            ' trunk code must consist of more than 5 digits
                            boFoundPara = False
                            Exit Sub
                        Else
                            ' E.g. contact "030123456" against "+4930123456": the walk stops at
                            ' the leading 0 with the call cursor on "9" and counts it as a match.
                            If intContactNoCursor = 0 Then
                                ' short
                                boFoundPara = True
                                Exit Sub
                            Else
                                ' E.g. contact "+49 (030) 123456" against "+4930123456": the 0
                                ' right after "(" is accepted as a trunk 0.
                                If strContactPhoneNumber.Chars(intContactNoCursor - 1) = C_BRACKET_OPEN.Chars(0) Then
                                    ' ( 0
                                    boFoundPara = True
                                    Exit Sub
                                Else
                                    ' A 0 after a space or after another 0 is skipped without
                                    ' moving the call cursor, and the next round looks at the
                                    ' character before it.
                                    If strContactPhoneNumber.Chars(intContactNoCursor - 1) = C_SPACE.Chars(0) Then
                                        ' space
                                        intContactNoCursor = intContactNoCursor - 1
                                    Else
                                        If strContactPhoneNumber.Chars(intContactNoCursor - 1) = C_NULL.Chars(0) Then
                                            ' zero
                                            intContactNoCursor = intContactNoCursor - 1
                                        Else
                                            ' not
                                            boFoundPara = False
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' not
                        boFoundPara = False
                        Exit Sub
                    End If
                Else
                    ' not number
                    If strContactPhoneNumber.Chars(intContactNoCursor) = C_PLUS.Chars(0) Then
                        ' country code
                        If intContactNoCursor > 1 Then
                            intContactNoCursor = intContactNoCursor - 1
                        Else
                            boFoundPara = True
                            Exit Sub
                        End If
                    Else
                        ' unknown
                        intContactNoCursor = intContactNoCursor - 1
                    End If
                End If
            End If

            ' phone number check completed
            If intCallNoCursor < 0 Then
                ' end
                boFoundPara = True
                Exit Sub
            End If
        End While
        ' The contact number ran out before a mismatch decided the result, which also counts as a
        ' match.
        boFoundPara = True
    End Sub

    ''' <summary>
    ''' Joins first name, last name, body text and company with spaces, e.g. "A", "B", empty Body
    ''' and "C" give "A B C". It reads the shared TheContact, which the calling loops have set to
    ''' the same contact they pass in.
    ''' </summary>
    Private Shared Sub GetContactName(ByRef TheContactPara As Contact, ByRef strName As String)
        ' Because this starts as a single space, strNameHelp is never empty below. A non-empty
        ' Body is therefore always appended, and an empty first name with last name "B" gives "
        ' B".
        Dim strNameHelp As String = C_SPACE
        If TheContact.FirstName.Length <> 0 Then
            strNameHelp = TheContact.FirstName
        End If
        If TheContact.LastName.Length <> 0 Then
            If strNameHelp.Length <> 0 Then
                strNameHelp += C_SPACE
            End If
            strNameHelp += TheContact.LastName
        End If
        If Not strNameHelp.Length = 0 Then
            If TheContact.Body.Length <> 0 Then
                If strNameHelp.Length <> 0 Then
                    strNameHelp += C_SPACE
                End If
                strNameHelp += TheContact.Body
            End If
        End If
        If TheContact.CompanyName.Length <> 0 Then
            If strNameHelp.Length <> 0 Then
                strNameHelp += C_SPACE
            End If
            strNameHelp += TheContact.CompanyName
        End If
        strName = strNameHelp
    End Sub

End Class
End Namespace
