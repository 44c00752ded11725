' Shared helpers for a mail client: they check address lines, port numbers and dates, turn names
' into usable file names, and build a one-line summary of a message in its folder.
' IsValidEmailLine uses SplitEmailLine to cut a header line into entries without breaking quoted
' display names, then checks each address with IsValidEmailAddress. MessageInfoForBraille and
' MessageInfoForSpeech read localized text from frmDirectEmailClient.localization and emit the
' same fields in the same order. They differ only in which strings they use and in spacing.
' OpenEmailInfo and the enums carry the state and choices used when composing, replying and
' forwarding.
Imports System
Imports System.IO
Imports System.Globalization
Imports System.Xml
Imports DirectMailClient
Imports DirectMailClient.util


<CLSCompliant(False)> _
Public Module util
    Public Const MAXIMUM_NUMBER_OF_MESSAGES As Integer = 1000
    ''' <summary>
    ''' The path is computed once at module initialization from Pronto.Strings.Pathes.StorageCard.
    ''' It is a field rather than a constant, so it can be reassigned at run time.
    ''' </summary>
    Public EMAILCLIENT_DESCRIPTION_DATA_PATH As String = Pronto.Strings.Pathes.StorageCard & "\Mail\EmailClientMailFoldersDescriptionData.xml"

    ''' <summary>
    ''' Scans every character and counts matches, so an empty string gives 0. SplitEmailLine uses it
    ''' to count double quotes in each comma-separated piece.
    ''' </summary>
    Public Function CountChar(ByVal strLine As String, ByVal chrSpecificChar As Char) As Integer
        'Ôóíęöč˙, ęîňîđŕ˙ ďîńęîëüęó ń÷čňŕĺň ęîëč÷ĺńňâî ôčęńčđîâŕííűő ńčěâîëîâ ńňđîęč
        Dim intTempCount As Integer = 0
        For Each cCurrentChar As Char In strLine
            If cCurrentChar = chrSpecificChar Then
                intTempCount += 1
            End If
        Next
        Return intTempCount
    End Function

    Private Function SplitEmailLine(strEmailLine As String) As String()
        Dim bFlagSplit As Boolean = False
        Dim countDoubleQuotes As Integer
        Dim iprev As Integer
        Dim str() As String
        Dim strT As String = ""
        iprev = 0
        countDoubleQuotes = 0
        str = strEmailLine.Split(","c)
        Dim arr As New List(Of String)
        For Each iwStr As String In str
            countDoubleQuotes = util.CountChar(iwStr, """"c)
            If countDoubleQuotes Mod 2 <> 0 Then
                If bFlagSplit = True Then
                    If (countDoubleQuotes + iprev) Mod 2 <> 0 Then
                        strT = strT + "," + iwStr
                        iprev += countDoubleQuotes
                    Else
                        arr.Add(strT + "," + iwStr)
                        strT = ""
                        bFlagSplit = False
                    End If
                Else
                    iprev = countDoubleQuotes
                    bFlagSplit = True
                    strT = iwStr
                End If
            Else
                ' Pieces with an even number of quotes become entries of their own, unless a group
                ' is open; in that case they are appended to it with the comma put back.
                If bFlagSplit = False Then
                    arr.Add(iwStr)
                Else
                    strT = strT + "," + iwStr
                End If
            End If
        Next
        ' A group whose quote never closes is added as it stands, holding everything after the
        ' opening piece, rather than being dropped.
        If bFlagSplit = True Then
            arr.Add(strT)
        End If
        Return arr.ToArray
    End Function

    ''' <summary>
    ''' Returns True only if DateTime.Parse accepts the string under Pronto.Strings.MyCultureInfo.
    ''' Any exception, including those for Nothing or empty input, gives False.
    ''' </summary>
    Public Function IsProntoDate(strDateString As String) As Boolean
        Try
            DateTime.Parse(strDateString, Pronto.Strings.MyCultureInfo, DateTimeStyles.None)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Returns True only when every entry of the line passes IsValidEmailAddress. An empty line
    ''' gives False.
    ''' </summary>
    Public Function IsValidEmailLine(strEmailLine As String) As Boolean
        If strEmailLine = "" Then
            Return False
        End If

        ' Doubled quotes are collapsed before splitting so that quote counting sees single quote
        ' characters. Semicolons become commas so that both act as separators.
        strEmailLine = strEmailLine.Replace("""""", """")
        strEmailLine = strEmailLine.Replace(";"c, ","c)

        Dim str As String() = SplitEmailLine(strEmailLine)

        Dim indexTempChar As Integer
        For Each strTempEmail As String In str
            ' For a name-and-brackets entry, only the text between the first < and the next > is
            ' checked, so the display name may hold spaces, quotes or commas. An entry with < and
            ' no later > fails.
            indexTempChar = strTempEmail.IndexOf("<"c)
            If indexTempChar > -1 Then
                Dim indexClosingChar As Integer = strTempEmail.IndexOf(">"c, indexTempChar)
                If indexClosingChar = -1 Then
                    Return False
                End If
                Dim s As String = strTempEmail.Substring(indexTempChar + 1, indexClosingChar - indexTempChar - 1)
                If Not IsValidEmailAddress(s) Then
                    Return False
                End If
            Else
                If Not IsValidEmailAddress(strTempEmail) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Public Function IsValidEmailAddress(strEmailAddress As String) As Boolean
        strEmailAddress = strEmailAddress.TrimStart()

        Dim countOfAt As Integer = 0
        Dim countOfDots As Integer = 0

        ' Check @ and . in email address
        If strEmailAddress.StartsWith("@") Then
            Return False
        End If

        If strEmailAddress.EndsWith(".") = True Or strEmailAddress.EndsWith("@") = True Then
            Return False
        End If

        Dim i As Integer
        For i = 0 To strEmailAddress.Length - 1
            Select Case strEmailAddress.Chars(i)
                Case "@"c
                    countOfAt += 1
                Case "."c
                    countOfDots += 1
                ' These characters reject the address at once, so a bracketed or quoted form must
                ' be unwrapped by the caller before the check.
                Case " "c, """"c, ":"c, ";"c, "<"c, ">"c
                    Return False
            End Select
        Next

        If countOfAt <> 1 Then
            Return False
        ElseIf countOfDots < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Accepts numeric text whose integer value lies from 0 to 65535. Text too large for Integer
    ''' makes CInt throw; the exception is swallowed and the result stays False.
    ''' </summary>
    Public Function IsValidPortNumber(Text As String) As Boolean
        Dim flag As Boolean = False
        Try
            If IsNumeric(Text) AndAlso ((CInt(Text) > -1) And (CInt(Text) < 65536)) Then
                flag = True
            End If
        Catch ex As System.Exception
        End Try
        Return flag
    End Function

    ''' <summary>
    ''' Returns the name unchanged when it is already usable. Otherwise it removes invalid path
    ''' characters plus : * ? \ / and then cuts the result to 128 characters. Example: "Re: report?"
    ''' becomes "Re report". Nothing returns Nothing, and a name made only of removed characters
    ''' becomes an empty string.
    ''' </summary>
    Public Function GenerateFileName(strName As String) As String
        If strName Is Nothing Then
            Return Nothing
        End If

        Dim name As String = strName

        Dim invalidPathChars As Char() = System.IO.Path.GetInvalidPathChars()
        Dim invalidFileName As Char() = New Char() {":"c, "*"c, "?"c, "\"c, "/"c}

        ' This fast path skips building new strings for names that need no change.
        If name.IndexOfAny(invalidPathChars) = -1 AndAlso name.IndexOfAny(invalidFileName) = -1 AndAlso name.Length <= 128 Then
            Return name
        End If

        For Each ch As Char In invalidPathChars
            name = name.Replace(ch, "")
        Next
        For Each ch As Char In invalidFileName
            name = name.Replace(ch, "")
        Next
        If name.Length > 128 Then
            name = name.Substring(0, 128)
        End If

        Return name
    End Function

    Public Enum eReply
        ToAll
        OnlyToSender
        OnlyTo_ReplyTo
    End Enum

    Public Enum eNewEmailType
        ''' <summary>
        ''' Numbering starts at 1, so a variable left at its default 0 matches none of these
        ''' members.
        ''' </summary>
        NewEmail = 1
        Reply = 2
        Forward = 3
    End Enum

    ''' <summary>
    ''' Holds the state of one email open in the editor: the editor's file parameters and previous
    ''' status, the message objects, and flags for what changed and whether it was replied to or
    ''' forwarded. Editor_PreviousStatus starts as closed.
    ''' </summary>
    Public Class OpenEmailInfo
        Public Editor_OpenMailParams As Pronto.Editor.API.FileParameters = Nothing
        Public Editor_PreviousStatus As Pronto.Editor.API.FileParameters.enFileStatus = Pronto.Editor.API.FileParameters.enFileStatus.closed

        ' ďî÷ňŕ îňęđűňŕ â đĺäŕęňîđĺ â ňĺęóůčé ěîěĺíň
        Public openEmailMessage As MailMessage = Nothing
        Public originalEmailMessage As MailMessage = Nothing
        ' ďî÷ňŕ îňęđűňŕ äë˙ ńîçäŕíč˙ íîâîé
        Public isNewEmail As Boolean = False
        Public bAttachmentsModified As Boolean = False
        Public bHeaderDataModified As Boolean = False

        Public bReplied As Boolean = False
        Public bForwarded As Boolean = False
    End Class

    ''' <summary>
    ''' Builds the compact summary by joining status markers with no separator (marked, search
    ''' result, headers only, read or unread, forwarded, replied, attachments). The correspondent,
    ''' subject, date, time and size follow, separated by single spaces. Returns an empty string if
    ''' the message, folder or client is Nothing.
    ''' </summary>
    Public Function MessageInfoForBraille(oMailMessage As MailMessage, oFolder As MailFolder, ByVal oMailClient As MailClient) As String
        Dim strTDString As String = ""
        'ďđîâĺđęŕ
        If oMailMessage Is Nothing OrElse oFolder Is Nothing Then
            Return strTDString
        End If
        If oMailClient Is Nothing Then Return strTDString
        Dim strToEmailString As List(Of clsEmailAddress)
        Dim strEmailAddress As String
        Dim localization As clsEmailClientStrings = frmDirectEmailClient.localization
        If oMailMessage.marked = True Then
            strTDString = localization.msg_MarkedLetter
        End If

        If oFolder.filterMode = True Then
            strTDString = strTDString + localization.msg_SearchResultLetter
        End If

        If oMailMessage.headersOnly = True Then
            strTDString = strTDString + localization.msg_HeaderOnlyLetter
        End If
        If oMailMessage.read = True Then
            strTDString = strTDString + localization.msg_ReadLetter
        Else
            strTDString = strTDString + localization.msg_UnreadLetter
        End If

        If oMailMessage.forwarded = True Then
            strTDString = strTDString + localization.msg_ForwardedLetter
        End If

        If oMailMessage.replied = True Then
            strTDString = strTDString + localization.msg_AnsweredLetter
        End If

        If oMailMessage.hasAttachments = True Then
            strTDString = strTDString + localization.msg_HasAttachmentsLetter
        End If

        Dim oAccount As DirectMailClient.Email.Tools.Account
        ' The account is found from the address the message belongs to. For a LOCAL folder it is
        ' reset to Nothing before Drafts and Sent are looked up.
        oAccount = oMailClient.accounts.ReturnAccountBasedOnEmailAddress(oMailMessage.sCurrentAccountMailAddress)
        If oFolder.type = FolderType.LOCAL Then oAccount = Nothing

        ' Drafts, Outbox and Sent show the first recipient from toField; any other folder shows
        ' the first address parsed from the From field.
        If oFolder Is oMailClient.folders.Drafts(oAccount) OrElse oFolder Is oMailClient.folders.Outbox Then
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.toField)
        ElseIf oFolder Is oMailClient.folders.Sent(oAccount) Then
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.toField)
        Else
            '--Inbox
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.from)
        End If

        strEmailAddress = ""
        If Not strToEmailString Is Nothing AndAlso strToEmailString.Count > 0 Then
            ' The display name is preferred and the bare address is used when it is empty. With no
            ' parsed address the field stays empty.
            strEmailAddress = IIf(strToEmailString(0).DisplayName = "", strToEmailString(0).EmailAddress, strToEmailString(0).DisplayName)
        End If
        ' Sizes of 1048576 bytes or more are shown in megabytes and smaller ones in kilobytes,
        ' each with one decimal. For example, 1572864 bytes gives 1.5 with the megabyte symbol,
        ' 1536 bytes gives 1.5 with the kilobyte symbol, and 300 bytes gives 0.3. Number and
        ' symbol are written with no space between them.
        If oMailMessage.sizeInBytes >= 1048576 Then ' ĺńëč óíčöŕ_ďřĺę˙ ńîîáůĺíč˙ áîëüřĺ čëč đŕâíŕ 1 ěĺăŕáŕéňó, 
            strTDString = String.Format("{0} {1} {2} {3} {4} {5}{6}",
                                        strTDString,
                                        strEmailAddress,
                                        oMailMessage.subject,
                                        Pronto.DateTime.Date2Str(oMailMessage.dateMsg),
                                        Pronto.DateTime.Time2HMSStr(oMailMessage.dateMsg),
                                        (CDbl(oMailMessage.sizeInBytes) / 1048576).ToString("0.0"),
                                        localization.msg_MegaBytesSymbol
                                        )
        Else 'ĺńëč ýňî áŕéňîâîĺ čëč ęčëîáŕéňîâîĺ ďčńüěî
            strTDString = String.Format("{0} {1} {2} {3} {4} {5}{6}",
                                        strTDString,
                                        strEmailAddress,
                                        oMailMessage.subject,
                                        Pronto.DateTime.Date2Str(oMailMessage.dateMsg),
                                        Pronto.DateTime.Time2HMSStr(oMailMessage.dateMsg),
                                        (CDbl(oMailMessage.sizeInBytes) / 1024).ToString("0.0"),
                                        localization.msg_KiloBytesSymbol
                                        )
        End If

        localization = Nothing
        Return strTDString
    End Function

    ''' <summary>
    ''' Produces the same fields in the same order as MessageInfoForBraille but uses the spoken
    ''' strings. Each status word is followed by a space, and a space separates size and unit.
    ''' Returns an empty string on any Nothing argument.
    ''' </summary>
    Public Function MessageInfoForSpeech(oMailMessage As MailMessage, oFolder As MailFolder, ByVal oMailClient As MailClient) As String
        Dim strTDString As String = ""
        'ďđîâĺđęŕ
        If oMailMessage Is Nothing OrElse oFolder Is Nothing Then
            Return strTDString
        End If
        If oMailClient Is Nothing Then Return strTDString
        Dim strToEmailString As List(Of clsEmailAddress)
        Dim strEmailAddress As String
        Dim localization As clsEmailClientStrings = frmDirectEmailClient.localization

        Dim oAccount As DirectMailClient.Email.Tools.Account
        oAccount = oMailClient.accounts.ReturnAccountBasedOnEmailAddress(oMailMessage.sCurrentAccountMailAddress)
        If oFolder.type = FolderType.LOCAL Then oAccount = Nothing

        If oFolder Is oMailClient.folders.Drafts(oAccount) OrElse oFolder Is oMailClient.folders.Outbox Then
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.toField)
        ElseIf oFolder Is oMailClient.folders.Sent(oAccount) Then
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.toField)
        Else
            '--Inbox
            strToEmailString = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(oMailMessage.from)
        End If

        If oMailMessage.marked = True Then
            strTDString = localization.msg_Marked + " "
        End If

        If oFolder.filterMode = True Then
            strTDString = strTDString + localization.msg_SearchResult + " "
        End If

        If oMailMessage.headersOnly = True Then
            strTDString = strTDString + localization.msg_HeaderOnly + " "
        End If
        If oMailMessage.read = True Then
            strTDString = strTDString + localization.msg_Read + " "
        Else
            strTDString = strTDString + localization.msg_Unread + " "
        End If

        If oMailMessage.forwarded = True Then
            strTDString = strTDString + localization.msg_Forwarded + " "
        End If

        If oMailMessage.replied = True Then
            strTDString = strTDString + localization.msg_Answered + " "
        End If

        If oMailMessage.hasAttachments = True Then
            strTDString = strTDString + localization.msg_HasAttachments + " "
        End If

        strEmailAddress = ""
        If Not strToEmailString Is Nothing AndAlso strToEmailString.Count > 0 Then
            strEmailAddress = IIf(strToEmailString(0).DisplayName = "", strToEmailString(0).EmailAddress, strToEmailString(0).DisplayName)
        End If
        If oMailMessage.sizeInBytes >= 1048576 Then ' ĺńëč óíčöŕ_ďřĺę˙ ńîîáůĺíč˙ áîëüřĺ čëč đŕâíŕ 1 ěĺăŕáŕéňó, 
            ' There is no space after {0} because Read or Unread is always added, so the marker
            ' text is never empty and already ends with a space.
            strTDString = String.Format("{0}{1} {2} {3} {4} {5} {6}",
                                        strTDString,
                                        strEmailAddress,
                                        oMailMessage.subject,
                                        Pronto.DateTime.Date2Str(oMailMessage.dateMsg),
                                        Pronto.DateTime.Time2HMSStr(oMailMessage.dateMsg),
                                        (CDbl(oMailMessage.sizeInBytes) / 1048576).ToString("0.0"), localization.msg_MegaBytes
                                        )
        Else 'ĺńëč ýňî áŕéňîâîĺ čëč ęčëîáŕéňîâîĺ ďčńüěî
            strTDString = String.Format("{0}{1} {2} {3} {4} {5} {6}",
                                        strTDString,
                                        strEmailAddress,
                                        oMailMessage.subject,
                                        Pronto.DateTime.Date2Str(oMailMessage.dateMsg),
                                        Pronto.DateTime.Time2HMSStr(oMailMessage.dateMsg),
                                        (CDbl(oMailMessage.sizeInBytes) / 1024).ToString("0.0"), localization.msg_KiloBytes
                                        )
        End If

        localization = Nothing
        Return strTDString
    End Function

End Module
