' Reads saved MIME message files into a plain-text body plus a list of attachments, writes those
' attachments back out of the same files, and saves an outgoing message as a header block followed
' by a MIME-encoded body. Decoding walks the BribeNex Mime parts recursively. DecodeAll and
' SaveAttachmentsLoop re-decode each nested multipart from its part text and a rebuilt
' Content-Type header, and IsAttachment decides which parts are files. Text parts go through
' charset repair and HTML-to-text conversion. Each attachment record keeps the source file path,
' which is how SaveAttachments reopens the message later. Saving encodes the body first (in
' memory, or to a temporary file when memory runs out), then creates the file with the headers,
' then appends the body, so those steps must run in that order.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text
Imports Evvelio.Util
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports nsoftware

''' <summary>
''' This class contains the functionality to encode and decode emails from and to files and other components
''' Most of this code is taken from another project named Pronto_ASP.NET.
''' I did not want to boild the ocean and minimalized the code to be portable enough so I could use it here as well.
''' And I wanted to have all my email handing code at one place, so I can concentrate on it later if I want to.
''' </summary>
''' <remarks></remarks>
<CLSCompliantAttribute(False)>
Public Class DecodingAndEncodingHelper

    ''' <summary>
    ''' Every BribeNex component in this class is constructed with this value. All members are
    ''' Shared and keep no state between calls.
    ''' </summary>
    Public Const sCode As String = "YOUR_BRIBENEX_RUNTIME_LICENSE"

    ''' <summary>
    ''' Function turns Html to an other format -> Plain text
    ''' </summary>
    ''' <param name="HTMLText">String containing Html text</param>
    ''' <returns>String containing plain text</returns>
    ''' <remarks></remarks>
    Public Shared Function HTMLtoPlainText(ByVal HTMLText As String) As String
        ' Assigning MessageHTML and then reading MessageText makes the component produce the text
        ' form. Callers append the result with +=, where a Nothing result counts as an empty
        ' string.
        Dim newHtmlBody As New BribeNex.Htmlmailer(sCode)
        newHtmlBody.MessageHTML = HTMLText
        ' Character references left in the converted text, such as &amp;, are decoded here, so an
        ' empty conversion comes back as Nothing rather than "".
        Return DecodeXMLTags(newHtmlBody.MessageText)
    End Function

    ''' <summary>
    ''' Empty and Nothing input both return Nothing, so HtmlDecode only ever sees non-empty text.
    ''' </summary>
    Private Shared Function DecodeXMLTags(ByVal message As String) As String

        If (String.IsNullOrEmpty(message)) Then Return Nothing

        Return ProntoLib.WebUtility.HtmlDecode(message)

    End Function

    ''' <summary>
    ''' Decode the body of a provided message and collect the list of its attachments.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function InternalDecodeMessageBody(ByVal preferedMessageFormat As util.eMessageFormats, ByRef attachmentsList As MailAttachments, ByRef decodedMessageBody As String, ByVal sFileNameWithPath As String, ByVal bDecodeFromFile As Boolean, ByVal messageHeaders As String, ByVal messageBody As String) As Boolean

        ' Returns False only when DecodeAll throws out to here. DecodeAll catches its own decoding
        ' errors and returns whatever it gathered, so a damaged file can still give True with a
        ' partial or empty body.
        Dim bSuccessful As Boolean = True
        Dim sDecodedString As String = ""
        ' The ByRef output is cleared first, so text from an earlier call cannot carry into this
        ' result.
        decodedMessageBody = ""

        Try
            ' Decoding always starts at the file level. attachmentsList must already exist: a
            ' Nothing list makes the first Add throw inside DecodeAll's Try, which ends the walk
            ' with the text gathered so far.
            decodedMessageBody += DecodeAll(Nothing, Nothing, preferedMessageFormat, attachmentsList, sFileNameWithPath, True, False)

        Catch ex As Exception
            bSuccessful = False
        End Try

        Return (bSuccessful)

    End Function

    ''' <summary>
    ''' Turns one MIME level into body text and appends each attachment it meets to attachmentsList,
    ''' recursing into nested multiparts. The file level reads sFileNameWithPath; nested levels get
    ''' a rebuilt Content-Type header plus the part's decoded text. isParentAlternative tells a
    ''' nested level that it holds the contents of a multipart/alternative. There the format
    ''' branches are skipped and the fallback after the loop picks a single part, so the
    ''' alternatives are not joined together.
    ''' </summary>
    Private Shared Function DecodeAll(ByVal specialHeader As String, ByVal multipartMessageBody As String, ByVal preferredMessageFormat As util.eMessageFormats, ByRef attachmentsList As MailAttachments, ByVal sFileNameWithPath As String, ByVal bDecodeFromFile As Boolean, ByVal isParentAlternative As Boolean) As String
        Dim decodedMessageBody As String = ""
        Dim bHaveFoundContent As Boolean = False
        ' Each level gets its own component, so a nested call cannot disturb the part arrays that
        ' the parent loop is still indexing.
        Dim mime As New BribeNex.Mime(sCode)
        mime.ResetData()
        ' The file level points Message at the path. Nested levels set the headers as well, so the
        ' rebuilt Content-Type and its attributes control how the part text is split.
        If bDecodeFromFile Then
            mime.Message = sFileNameWithPath
        Else
            mime.MessageHeaders = specialHeader
            mime.Message = multipartMessageBody
        End If
        Try
            If (bDecodeFromFile) Then
                mime.DecodeFromFile()
                ' Marks a top-level alternative message. At this level the text branches ignore
                ' the flag because bDecodeFromFile is True, so here the flag only turns on the
                ' fallback when no preferred part was found.
                If mime.ContentType.Trim.StartsWith("multipart/alternative") Then isParentAlternative = True
            Else
                mime.DecodeFromString()
            End If
            For index As Integer = 0 To mime.PartCount - 1
                ' The attachment test runs before any content-type test, so image, audio and
                ' application parts never reach the body branches.
                If (IsAttachment(mime, index)) Then 'attachment found
                    Dim mailAttachment As New MailAttachment
                    mailAttachment.FileName = GetAttachementFileNameFromPart(mime, index, True)
                    ' Size is the decoded byte count stored as text; a 2048-byte file gives
                    ' "2048".
                    mailAttachment.SizeInBytes = mime.PartDecodedStringB(index).Length.ToString
                    ' Records the source message path; SaveAttachments reopens this file to find
                    ' the part again.
                    mailAttachment.EMLFileName = sFileNameWithPath
                    attachmentsList.Add(mailAttachment)
                Else 'no attachment, so try to decode it to body message
                    ' A nested alternative is re-decoded from a header rebuilt from its type and
                    ' attributes. The call is flagged so that only one alternative adds text.
                    If mime.PartContentType.Item(index).Trim.StartsWith("multipart/alternative") Then
                        Dim strCT As String = "Content-Type: " & "multipart/alternative"
                        strCT += "; " & mime.PartContentTypeAttr.Item(index)
                        decodedMessageBody += DecodeAll(strCT, mime.PartDecodedString(index), preferredMessageFormat, attachmentsList, sFileNameWithPath, False, True)
                        ' everything else is handled here 
                    ElseIf mime.PartContentType.Item(index).Trim.StartsWith("multipart") Then
                        ' Other multipart kinds recurse without the alternative flag, so every
                        ' text part inside them can add text.
                        Dim strCT As String = "Content-Type: " & mime.PartContentType.Item(index)
                        strCT += "; " & mime.PartContentTypeAttr.Item(index)
                        decodedMessageBody += DecodeAll(strCT, mime.PartDecodedString(index), preferredMessageFormat, attachmentsList, sFileNameWithPath, False, False)
                    ElseIf (mime.PartContentType.Item(index).Trim.StartsWith("text/html")) Then
                        ' At a nested level an HTML part counts only outside an alternative and
                        ' only when HTML is preferred. Inside an alternative, the fallback after
                        ' the loop chooses instead.
                        If (bDecodeFromFile = False) Then
                            ' we are not decoding an alternative now but, the contentType of current part is Html 
                            If Not isParentAlternative Then ' do not decode html if decoded from an alternative
                                If (preferredMessageFormat = util.eMessageFormats.HTML) Then

                                    bHaveFoundContent = True
                                    Dim strHtmlBody As String = ""
                                    ' The charset comes from the part's attributes
                                    ' (charset="UTF-8" gives utf-8). The repaired HTML is then
                                    ' flattened, so the body is plain text even when HTML is
                                    ' preferred.
                                    strHtmlBody = DecodeTextUsingCharset(mime.PartDecodedString(index), ResturnCharSetName(mime.PartContentTypeAttr.Item(index)))
                                    decodedMessageBody += HTMLtoPlainText(strHtmlBody)
                                End If
                            End If
                        Else
                            ' we are decoded an alternative and the current contentType is Html
                            If (preferredMessageFormat = util.eMessageFormats.HTML) Then

                                ' At the file level, HTML parts are taken whenever HTML is
                                ' preferred, even when the message itself is an alternative.
                                bHaveFoundContent = True
                                Dim strHtmlBody As String = ""
                                strHtmlBody = DecodeTextUsingCharset(mime.PartDecodedString(index), ResturnCharSetName(mime.PartContentTypeAttr.Item(index)))
                                decodedMessageBody += HTMLtoPlainText(strHtmlBody)
                            End If
                        End If
                    ElseIf mime.PartContentType.Item(index).Trim.StartsWith("text/plain") Or mime.PartContentType.Item(index).Trim.StartsWith("text/rtf") Then
                        ' text/plain and text/rtf follow one rule: they are taken for a TXT or RTF
                        ' preference and appended after charset repair, without HTML conversion. A
                        ' MULTIPART preference takes neither kind here.
                        If (bDecodeFromFile = False) Then
                            ' we are not decoding an alternative right now, but current part contentType is Text or RTF
                            If Not isParentAlternative Then
                                If (preferredMessageFormat = util.eMessageFormats.TXT Or preferredMessageFormat = util.eMessageFormats.RTF) Then
                                    bHaveFoundContent = True
                                    decodedMessageBody += DecodeTextUsingCharset(mime.PartDecodedString(index), ResturnCharSetName(mime.PartContentTypeAttr.Item(index)))
                                End If
                            End If
                        Else
                            ' At the file level, plain and RTF parts are taken whenever TXT or RTF
                            ' is preferred, whatever isParentAlternative says.
                            If (preferredMessageFormat = util.eMessageFormats.TXT Or preferredMessageFormat = util.eMessageFormats.RTF) Then
                                bHaveFoundContent = True
                                decodedMessageBody += DecodeTextUsingCharset(mime.PartDecodedString(index), ResturnCharSetName(mime.PartContentTypeAttr.Item(index)))
                            End If
                        End If
                    End If
                    ' end  check against different types
                End If
            Next
            ' loop throu every part
            If isParentAlternative And bHaveFoundContent = False Then
                ' Fallback for an alternative with no part in the preferred format: the first
                ' non-attachment part decides. Any text type is charset-repaired and run through
                ' the HTML converter, plain text included. A non-text first part adds nothing,
                ' because Exit For still ends the search. Example: a nested alternative holding
                ' text/plain then text/html, with MULTIPART preferred, matches no branch, so the
                ' text/plain part is returned.
                Dim j As Integer
                For j = 0 To mime.PartCount - 1
                    If Not IsAttachment(mime, j) Then
                        If mime.PartContentType.Item(j).Trim.StartsWith("text") Then
                            Dim sString As String =
                                DecodeTextUsingCharset(mime.PartDecodedString(j), ResturnCharSetName(mime.PartContentTypeAttr.Item(j)))
                            decodedMessageBody += HTMLtoPlainText(sString)
                        End If
                        Exit For
                    End If
                Next 'loop every part
            End If
        Catch exc As Exception

        End Try
        ' Component errors end the walk without a message; text and attachments gathered before
        ' the failure are kept.
        Return decodedMessageBody
    End Function

    ''' <summary>
    ''' Public entry for reading a saved message. decodedMessageBody receives the text, and
    ''' attachmentsList gains one record per attachment, including those inside nested multiparts.
    ''' </summary>
    Public Shared Function DecodeMessageBodyFromFile(ByVal sFileNameWithPath As String, ByVal preferedMessageFormat As util.eMessageFormats, ByRef attachmentsList As MailAttachments, ByRef decodedMessageBody As String) As Boolean
        Return InternalDecodeMessageBody(preferedMessageFormat, attachmentsList, decodedMessageBody, sFileNameWithPath, True, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Derives a part's file name. It tries the component's filename first, then a quoted name=
    ''' value in the Content-Type attributes. Only when bGenerateFileName is True does it fall back
    ''' to a name built from the part position. IsAttachment passes False, so a generated name never
    ''' makes a part look named.
    ''' </summary>
    Private Shared Function GetAttachementFileNameFromPart(ByVal oMime As BribeNex.Mime, ByVal iPartCount As Integer, ByVal bGenerateFileName As Boolean) As String
        '   'STEP 1 - EXTRACT FILE NAME
        Dim sFileName As String = oMime.PartFilename.Item(iPartCount)

        ' IF NO FILE NAME CAN BE EXTRACTED FROM PART ATTRIBUTES THEN
        If (String.IsNullOrEmpty(sFileName)) Then
            Try
                ' Captures the text between the quotes of name="...". The pattern also matches the
                ' end of a longer attribute such as filename=. A Nothing attribute string makes
                ' Regex.Match throw ArgumentNullException, which this ArgumentException handler
                ' catches. No match gives an empty group value.
                sFileName = Regex.Match(oMime.PartContentTypeAttr.Item(iPartCount), "name=[""]{1}(?<name>[^""]+)""+").Groups("name").Value
            Catch ex As ArgumentException
                sFileName = ""
            End Try
        End If

        If (Not String.IsNullOrEmpty(sFileName)) Then
            ' Found names go through DecodeTextSafe, which returns its input unchanged if decoding
            ' fails.
            sFileName = DecodeTextSafe(sFileName)

        Else
            If (bGenerateFileName) Then
                ' Example: index 2 with content type image/png gives "3.png"; an unmapped type
                ' gives "3.txt".
                sFileName = (iPartCount + 1).ToString + GetFileExtensionByContentType(oMime.PartContentType(iPartCount))

            End If
        End If

        Return (sFileName)
    End Function

    ''' <summary>
    ''' Sorts a part into file or body text in three tiers: an explicit attachment disposition, then
    ''' binary-looking content types, then inline parts. Because AndAlso binds tighter than OrElse,
    ''' the inline test reads: inline AND ((not text AND not message/rfc822) OR has a real name).
    ''' Example: an inline text/plain part with name="a.txt" is an attachment, while the same part
    ''' without a name is body text.
    ''' </summary>
    Private Shared Function IsAttachment(ByVal oMime As BribeNex.Mime, ByVal iPartCount As Integer) As Boolean
        ' The disposition must equal "attachment" exactly, with no trimming; other spellings fall
        ' through to the content-type tests.
        If (oMime.PartContentDisposition.Item(iPartCount) = "attachment") Then
            Return (True)
        Else
            ' Any image, application or audio type is an attachment whatever its disposition, so
            ' an inline picture is collected as a file and never read as text.
            If oMime.PartContentType.Item(iPartCount).Trim.StartsWith("image") _
            Or oMime.PartContentType.Item(iPartCount).Trim.StartsWith("application") _
            Or oMime.PartContentType.Item(iPartCount).Trim.StartsWith("audio") Then
                Return (True)

            Else
                ' The name check passes False, so only a filename or name= value counts, never a
                ' generated name.
                If oMime.PartContentDisposition.Item(iPartCount).Trim.StartsWith("inline") _
                AndAlso (Not oMime.PartContentType.Item(iPartCount).Trim.StartsWith("text") _
                AndAlso Not oMime.PartContentType.Item(iPartCount).StartsWith("message/rfc822") _
                OrElse Not String.IsNullOrEmpty(GetAttachementFileNameFromPart(oMime, iPartCount, False))) Then
                    Return (True)

                Else
                    Return (False)
                End If 'is not text or has filename 
            End If ' is image, audio or application
        End If ' has ContentDisposition = attachment 
    End Function

    ''' <summary>
    ''' Writes attachments out of the message file named by the first list item. With
    ''' bSaveAllAttachments True, every attachment part (nested ones too) goes to destinationPath.
    ''' With False, only the part whose derived name equals the first item's FileName is saved. True
    ''' means the walk returned 1; 0 (nothing matched) and -1 (a failure) both give False. An empty
    ''' or Nothing list returns False without touching the disk.
    ''' </summary>
    Public Shared Function SaveAttachments(ByVal attachmentsList As MailAttachments, ByVal destinationPath As String, Optional ByVal bSaveAllAttachments As Boolean = False) As Boolean
        Dim i As Integer
        Dim bSuccessful As Boolean = True
        If (attachmentsList Is Nothing OrElse attachmentsList.Count = 0) Then Return (False)
        If bSaveAllAttachments Then
            ' Only the first item's EMLFileName is read, so every item in the list must come from
            ' the same message file.
            i = SaveAttachmentsLoop(Nothing, attachmentsList.Item(0).EMLFileName, Nothing, destinationPath, bSaveAllAttachments, True)
        Else
            i = SaveAttachmentsLoop(Nothing, attachmentsList.Item(0).EMLFileName, attachmentsList.Item(0).FileName, destinationPath, bSaveAllAttachments, True)
        End If
        If Not (i = 1) Then
            bSuccessful = False
        End If
        Return (bSuccessful)
    End Function

    ''' <summary>
    ''' Walks one MIME level like DecodeAll but writes attachments instead of reading text. It
    ''' returns 1 when at least one file was written, 0 when none was, and -1 on a write or decoding
    ''' failure. Nested multiparts are re-decoded from their part text with a rebuilt Content-Type
    ''' header.
    ''' </summary>
    Private Shared Function SaveAttachmentsLoop(ByVal messageHeader As String, ByVal partDecodedString As String, ByVal fileName As String, ByVal filePath As String, ByVal bSaveAll As Boolean, ByVal bDecodeFromFile As Boolean) As Integer
        Dim iReturnValue As Integer = 0
        Dim bHasSavedAtLeastOneAttachment As Boolean = False
        Dim mime As New BribeNex.Mime(sCode)
        mime.ResetData()
        ' At the file level Message holds the path; nested levels get the part text here and the
        ' header on the next line.
        mime.Message = partDecodedString
        If (bDecodeFromFile = False) Then mime.MessageHeaders = messageHeader
        Try
            If bDecodeFromFile = True Then
                mime.DecodeFromFile()
            Else
                mime.DecodeFromString()
            End If
            If (bSaveAll) Then ' save all attachments
                For index As Integer = 0 To mime.PartCount - 1
                    If (IsAttachment(mime, index)) Then
                        ' Each attachment is written under its derived name, generated names
                        ' included ("3.png" for an unnamed PNG at index 2). The first failed write
                        ' returns -1 at once.
                        If SaveIndividualAttachment(GetAttachementFileNameFromPart(mime, index, True), filePath, mime.PartDecodedStringB.Item(index), mime.PartDecodedStringB.Item(index).Length) Then
                            iReturnValue = 1
                        Else
                            Return (-1)
                        End If
                    Else
                        If mime.PartContentType.Item(index).Trim.StartsWith("multipart") Then
                            Dim strCT As String = "Content-Type: " & mime.PartContentType.Item(index)
                            strCT += "; " & mime.PartContentTypeAttr.Item(index)
                            Dim _iReturnValue As Integer = _
                                SaveAttachmentsLoop(strCT, mime.PartDecodedString(index), fileName, filePath, bSaveAll, False)
                            ' A nested 0 leaves an earlier 1 in place, while a nested 1 or -1
                            ' replaces the running value; -1 also stops this level's loop.
                            If _iReturnValue <> 0 Then iReturnValue = _iReturnValue
                            If iReturnValue = -1 Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else 'save one parituclar attachment
                Dim j As Integer
                For j = 0 To mime.PartCount - 1
                    If IsAttachment(mime, j) Then
                        ' The derived name is compared exactly, so the requested FileName must be
                        ' the same string DecodeAll stored. Several parts with that name are all
                        ' written to one target, and the last one wins because an existing file is
                        ' deleted before each write.
                        If (fileName.Equals(GetAttachementFileNameFromPart(mime, j, True))) Then
                            If SaveIndividualAttachment(fileName, filePath, mime.PartDecodedStringB.Item(j), mime.PartDecodedStringB.Item(j).Length) Then
                                iReturnValue = 1
                            Else
                                Return (-1)
                            End If
                        End If
                    Else
                        If mime.PartContentType.Item(j).Trim.StartsWith("multipart") Then
                            Dim strCT As String = "Content-Type: " & mime.PartContentType.Item(j)
                            strCT += "; " & mime.PartContentTypeAttr.Item(j)
                            ' Any non-zero nested result ends the search: 1 means the requested
                            ' file was found and written lower down, -1 means a failure.
                            iReturnValue = _
                                SaveAttachmentsLoop(strCT, mime.PartDecodedString(j), fileName, filePath, bSaveAll, False)
                            If iReturnValue <> 0 Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Catch exc As Exception
            ' Exceptions from the component or from name handling are reported as -1.
            iReturnValue = -1
        End Try
        Return (iReturnValue)
    End Function

    ''' <summary>
    ''' filePath may be a folder or a full target path. For an existing folder,
    ''' Path.GetFileName(fileName) is appended, which drops any folder part in the attachment name;
    ''' a name "a\b.pdf" writes b.pdf there. Otherwise filePath itself is the target and fileName is
    ''' not used.
    ''' </summary>
    Private Shared Function SaveIndividualAttachment(ByVal fileName As String, ByVal filePath As String, ByRef fileBytes As Byte(), ByVal fileLength As Integer) As Boolean
        Dim strFeedback As String
        Dim bSuccessful As Boolean = False
        strFeedback = filePath

        If (Directory.Exists(filePath)) Then 'maybe it is just path
            strFeedback = Path.Combine(filePath, Path.GetFileName(fileName))
        End If

        Try
            If (File.Exists(strFeedback)) Then
                ' An existing target is deleted first, so the file is replaced rather than added
                ' to.
                File.Delete(strFeedback)
            End If

            Dim fileStream As Stream = File.Create(strFeedback)
            ' Writes fileLength bytes from offset 0; callers pass the array length, so the whole
            ' decoded part is written.
            fileStream.Write(fileBytes, 0, fileLength)
            fileStream.Close()
            bSuccessful = True

        Catch Exc As Exception
            ' IO errors such as a missing folder or a locked file return False, which the caller
            ' turns into -1.
            bSuccessful = False
        End Try

        Return (bSuccessful)
    End Function

    ''' <summary>
    ''' Collects attachment records from an already decoded component at one level only, without
    ''' going into nested multiparts. Records get sEmlFileName, which is empty when omitted. Returns
    ''' False if anything throws, possibly after some records were already added.
    ''' </summary>
    Private Shared Function GetAttachmentsList(ByRef attachmentsList As MailAttachments, ByVal oMime As BribeNex.Mime, Optional ByVal sEmlFileName As String = "") As Boolean
        Try
            For index As Integer = 0 To oMime.PartCount - 1
                If (IsAttachment(oMime, index)) Then 'attachment found
                    Dim mailAttachment As New MailAttachment
                    mailAttachment.FileName = GetAttachementFileNameFromPart(oMime, index, True)
                    mailAttachment.SizeInBytes = oMime.PartDecodedStringB(index).Length.ToString
                    mailAttachment.EMLFileName = sEmlFileName
                    attachmentsList.Add(mailAttachment)
                End If
            Next
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

#Region "encoding and stuff"

    ''' <summary>
    ''' Maps a format choice to the exact content-type string the alternative search compares
    ''' against; MULTIPART and unknown values fall back to text/plain.
    ''' </summary>
    Private Shared Function ReturnRequestedContentType(ByVal RequestedMessageFormat As util.eMessageFormats) As String
        Dim strReturnValue As String = "text/plain"
        Select Case RequestedMessageFormat
            Case util.eMessageFormats.HTML
                strReturnValue = "text/html"
            Case util.eMessageFormats.MULTIPART
                strReturnValue = "text/plain"
            Case util.eMessageFormats.RTF
                strReturnValue = "text/rtf"
            Case util.eMessageFormats.TXT
                strReturnValue = "text/plain"
            Case Else
                strReturnValue = "text/plain"
        End Select
        Return (strReturnValue)
    End Function

    ''' <summary>
    ''' Re-decodes one multipart/alternative part from its rebuilt header and text with a fresh
    ''' component, and returns the chosen alternative. Any failure gives "". The component is
    ''' disposed in both cases, because the Catch handles every exception.
    ''' </summary>
    Private Shared Function DecodeAlternativeBody(ByVal SpecialHeader As String, ByVal SpecialBody As String, ByVal RequestedMessageFormat As util.eMessageFormats) As String
        Dim reutrnBody As String = ""
        Dim mime As New BribeNex.Mime(sCode)
        mime.ResetData()
        mime.MessageHeaders = SpecialHeader
        mime.Message = SpecialBody
        Try
            mime.DecodeFromString()
            reutrnBody = ExtractMessageBodyFromMultiAlternative(mime, RequestedMessageFormat)
        Catch ex As Exception

        End Try
        mime.Dispose()
        Return (reutrnBody)
    End Function

    ''' <summary>
    ''' Same pattern for multipart/related; the related walk asks any nested alternative for TXT on
    ''' its own.
    ''' </summary>
    Private Shared Function DecodeRelatedBody(ByVal SpecialHeader As String, ByVal SpecialBody As String, ByVal RequestedMessageFormat As util.eMessageFormats) As String
        Dim reutrnBody As String = ""
        Dim mime As New BribeNex.Mime(sCode)
        mime.ResetData()
        mime.MessageHeaders = SpecialHeader
        mime.Message = SpecialBody
        Try
            mime.DecodeFromString()
            reutrnBody = ExtractMessageBodyFromMultipartRelated(mime)
        Catch ex As Exception

        End Try
        mime.Dispose()
        Return (reutrnBody)
    End Function

    ''' <summary>
    ''' Same pattern for multipart/mixed, passing the requested format down to nested alternatives.
    ''' </summary>
    Private Shared Function DecodeMixedBody(ByVal SpecialHeader As String, ByVal SpecialBody As String, ByVal RequestedMessageFormat As util.eMessageFormats) As String
        Dim reutrnBody As String = ""
        Dim mime As New BribeNex.Mime(sCode)
        mime.ResetData()
        mime.MessageHeaders = SpecialHeader
        mime.Message = SpecialBody
        Try
            mime.DecodeFromString()
            reutrnBody = ExtractMessageBodyFromMultipartMixed(RequestedMessageFormat, mime)
        Catch ex As Exception

        End Try
        mime.Dispose()
        Return (reutrnBody)
    End Function

    ''' <summary>
    ''' Pulls the charset out of a Content-Type attribute string. Example: charset="UTF-8";
    ''' format=flowed splits into two items. The first lowercases to charset="utf-8", the text after
    ''' = is "utf-8" with quotes, and trimming leaves utf-8. Returns "" when no item starts with
    ''' charset; if several do, the last wins. The input must not be Nothing, because Split is
    ''' called on it directly.
    ''' </summary>
    Private Shared Function ResturnCharSetName(ByVal ContentTypeAttributes As String) As String
        Dim strReturnValue As String = ""

        Dim arrStr() As String
        Dim strWork As String

        arrStr = ContentTypeAttributes.Split(New Char() {";"c})

        If arrStr.Length > 0 Then
            For Each str As String In arrStr
                strWork = str.Trim.ToLower
                If strWork.StartsWith("charset") Then
                    strReturnValue = strWork.Substring(strWork.IndexOf("="c) + 1)
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(strReturnValue) Then
            strReturnValue = strReturnValue.Trim
            ' Spaces are trimmed on both sides of the quote trim, so a value written as charset=
            ' "utf-8" also comes out bare.
            strReturnValue = strReturnValue.Trim(New Char() {""""c})
            strReturnValue = strReturnValue.Trim
        End If

        Return (strReturnValue)
    End Function

    ''' <summary>
    ''' Builds the body from every non-attachment part of a mixed level, in order. Alternatives add
    ''' one chosen part, related parts add their text, and an exact text/html match is flattened.
    ''' Any other part, other multipart kinds included, is appended as text after charset repair.
    ''' The text/html test is exact and untrimmed, unlike the StartsWith tests above it.
    ''' </summary>
    Private Shared Function ExtractMessageBodyFromMultipartMixed(ByVal requestedMessageFormat As util.eMessageFormats, ByVal oMime As BribeNex.Mime) As String
        Dim decodedMessageBody As String = ""

        For i As Integer = 0 To oMime.PartCount - 1
            'STEP 2 - FIND THE FIRST PART THAT MATCHES REQUESTED CONTENT TYPE

            If (Not IsAttachment(oMime, i)) Then
                If oMime.PartContentType.Item(i).Trim.StartsWith("multipart/alternative") Then
                    Dim strCT As String = "Content-Type: " & "multipart/alternative"
                    strCT += "; " & oMime.PartContentTypeAttr.Item(i)
                    decodedMessageBody += DecodeAlternativeBody(strCT, oMime.PartDecodedString(i), requestedMessageFormat)
                ElseIf oMime.PartContentType.Item(i).Trim.StartsWith("multipart/related") Then
                    Dim strCT As String = "Content-Type: " & "multipart/related"
                    strCT += "; " & oMime.PartContentTypeAttr.Item(i)
                    decodedMessageBody += DecodeRelatedBody(strCT, oMime.PartDecodedString(i), requestedMessageFormat)
                ElseIf oMime.PartContentType.Item(i) = "text/html" Then 'text/html
                    Dim strHtmlBody As String =
                        DecodeTextUsingCharset(oMime.PartDecodedString(i), ResturnCharSetName(oMime.PartContentTypeAttr.Item(i)))
                    decodedMessageBody += HTMLtoPlainText(strHtmlBody)
                Else 'plain text
                    decodedMessageBody +=
                            DecodeTextUsingCharset(oMime.PartDecodedString(i), ResturnCharSetName(oMime.PartContentTypeAttr.Item(i)))
                End If
            End If 'is not attachment
        Next
        Return (decodedMessageBody)
    End Function

    ''' <summary>
    ''' Related level: every non-attachment part adds text in order. HTML is flattened, and anything
    ''' that is neither an alternative nor exact text/html is appended as text.
    ''' </summary>
    Private Shared Function ExtractMessageBodyFromMultipartRelated(ByVal oMime As BribeNex.Mime) As String
        Dim decodedMessageBody As String = ""
        For i As Integer = 0 To oMime.PartCount - 1
            If Not (IsAttachment(oMime, i)) Then
                If oMime.PartContentType.Item(i).Trim.StartsWith("multipart/alternative") Then
                    Dim strCT As String = "Content-Type: " & "multipart/alternative"
                    strCT += "; " & oMime.PartContentTypeAttr.Item(i)
                    ' Alternatives inside a related part are always asked for plain text, whatever
                    ' the caller wanted.
                    decodedMessageBody += DecodeAlternativeBody(strCT, oMime.PartDecodedString(i), util.eMessageFormats.TXT)
                ElseIf oMime.PartContentType(i) = "text/html" Then 'text/html
                    Dim sHtmlBody As String =
                        DecodeTextUsingCharset(oMime.PartDecodedString(i), ResturnCharSetName(oMime.PartContentTypeAttr.Item(i)))
                    decodedMessageBody += HTMLtoPlainText(sHtmlBody)

                Else 'text/plain
                    decodedMessageBody +=
                        DecodeTextUsingCharset(oMime.PartDecodedString(i), ResturnCharSetName(oMime.PartContentTypeAttr.Item(i)))
                End If
            End If
        Next
        Return (decodedMessageBody)
    End Function

    ''' <summary>
    ''' Chooses one alternative: the first non-attachment part whose content type equals the
    ''' requested type, or else the first non-attachment part of any type. HTML is always flattened
    ''' to text. Example: asking for HTML from parts text/plain then text/html returns the converted
    ''' second part. Asking for RTF finds no text/rtf, so the fallback returns the text/plain part.
    ''' </summary>
    Private Shared Function ExtractMessageBodyFromMultiAlternative(ByVal oUsedMime As BribeNex.Mime, ByVal RequestedMessageFormat As util.eMessageFormats) As String
        Dim decodedMessageBody As String = ""

        Dim bFound As Boolean = False
        'STEP 2 - FIND THE FIRST PART THAT MATCHES REQUESTED CONTENT TYPE
        For i As Integer = 0 To oUsedMime.PartCount - 1
            If (Not IsAttachment(oUsedMime, i)) Then
                ' The comparison is exact with no trimming, so a part type that carries extra
                ' characters is only reached by the fallback.
                If oUsedMime.PartContentType.Item(i) = ReturnRequestedContentType(RequestedMessageFormat) Then
                    bFound = True
                    If RequestedMessageFormat = util.eMessageFormats.HTML Then 'text/html
                        Dim htmlBody As String =
                                    DecodeTextUsingCharset(oUsedMime.PartDecodedString(i), ResturnCharSetName(oUsedMime.PartContentTypeAttr.Item(i)))
                        decodedMessageBody += HTMLtoPlainText(htmlBody)
                    Else 'plain text
                        ' Assigning here has the same effect as appending, because nothing was
                        ' added before and the loop exits after the first match.
                        decodedMessageBody =
                        DecodeTextUsingCharset(oUsedMime.PartDecodedString(i), ResturnCharSetName(oUsedMime.PartContentTypeAttr.Item(i)))
                    End If ' does contain requested message format 
                    Exit For
                End If
            End If
        Next

        If Not bFound Then
            For i As Integer = 0 To oUsedMime.PartCount - 1
                If Not IsAttachment(oUsedMime, i) Then 'its email body
                    If oUsedMime.PartContentType.Item(i).Trim.StartsWith("text/html") Then
                        Dim htmlBody As String = _
                            DecodeTextUsingCharset(oUsedMime.PartDecodedString(i), ResturnCharSetName(oUsedMime.PartContentTypeAttr.Item(i)))
                        decodedMessageBody += HTMLtoPlainText(htmlBody)
                    Else
                        ' A non-HTML first part is returned through the charset step as its
                        ' decoded string, whatever its type.
                        decodedMessageBody = _
                            DecodeTextUsingCharset(oUsedMime.PartDecodedString(i), ResturnCharSetName(oUsedMime.PartContentTypeAttr.Item(i)))
                    End If
                    Exit For
                End If
            Next
        End If
        Return (decodedMessageBody)
    End Function

    ''' <summary>
    ''' Creates or truncates the target file and writes the header block. It must run before
    ''' WriteEncodedBodyToFile, which appends the body to this file. Lines end in CRLF, and the
    ''' bytes use the default code page. Non-ASCII subject and display names have already become
    ''' Q-encoded words, so those values reach the file as ASCII.
    ''' </summary>
    Private Shared Function WriteHeaderDataToEmailFile(ByVal oMailMessage As MailMessage, ByVal fileNameWithPath As String) As Boolean
        Try
            Dim binaryWriter As BinaryWriter
            Dim fileWrite As FileStream
            Dim sbHeader As New StringBuilder


            sbHeader.AppendLine("Message-ID: " & oMailMessage.messageID)
            ' Day and month names use the invariant culture, so the header reads the same on any
            ' locale; the offset text from util.BiasAsHMString follows the trailing space.
            sbHeader.AppendLine("Date: " & oMailMessage.dateMsg.ToString("ddd, dd MMM yyyy HH':'mm':'ss ", System.Globalization.CultureInfo.InvariantCulture) & util.BiasAsHMString(oMailMessage.dateMsg))
            ' A Nothing or empty address field gives an empty header value, because VB compares
            ' Nothing as equal to "" in EncodeEmailAddresses.
            sbHeader.AppendLine("From: " & EncodeEmailAddresses(oMailMessage.from))
            sbHeader.AppendLine("To: " & EncodeEmailAddresses(oMailMessage.toField))
            sbHeader.AppendLine("CC: " & EncodeEmailAddresses(oMailMessage.cc))
            sbHeader.AppendLine("BCC: " & EncodeEmailAddresses(oMailMessage.bcc))
            sbHeader.AppendLine("Subject: " & EncodeSingleText(oMailMessage.subject))
            ' Get the version of the executing assembly (that is, this assembly).
            Dim assInfo As System.Version = _
               System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            If assInfo IsNot Nothing Then sbHeader.AppendLine("X-Mailer: Pronto Email Client " & assInfo.Major & "." & assInfo.Minor)

            fileWrite = New FileStream(fileNameWithPath, FileMode.Create)
            binaryWriter = New BinaryWriter(fileWrite, Encoding.Default)
            binaryWriter.BaseStream.Position = 0
            ' AppendLine ends lines with Environment.NewLine, and this Replace makes every line
            ' end in CRLF.
            binaryWriter.Write(System.Text.Encoding.Default.GetBytes(sbHeader.ToString.Replace(Environment.NewLine, vbCrLf)))
            binaryWriter.Flush()
            binaryWriter.Close()
            fileWrite.Close()

        Catch ex As Exception
            ' On failure the partly written file is removed, so no header-only message is left
            ' behind.
            If File.Exists(fileNameWithPath) Then
                File.Delete(fileNameWithPath)
            End If
            Return (False)
        End Try
        Return (True)
    End Function

    ''' <summary>
    ''' Appends the encoded body by default, or creates the file when bAppend is False. The body
    ''' comes from encodedBodyData, or, when bReadFromFile is True, from the temporary file left by
    ''' file-mode encoding, which is deleted after copying.
    ''' </summary>
    Private Shared Function WriteEncodedBodyToFile(ByVal destinationFileWithPath As String, ByRef encodedBodyData() As Byte, ByVal tempBodyFileWithPath As String, Optional ByVal bReadFromFile As Boolean = False, Optional ByVal bAppend As Boolean = True) As Boolean
        Try
            Dim fileWrite As FileStream
            Dim binaryWriter As BinaryWriter

            If bAppend = True Then
                fileWrite = New FileStream(destinationFileWithPath, FileMode.Append)
            Else
                fileWrite = New FileStream(destinationFileWithPath, FileMode.Create)
            End If

            binaryWriter = New BinaryWriter(fileWrite, Encoding.Default)

            If (bReadFromFile) Then
                ' A missing temporary file writes nothing and still returns True.
                If File.Exists(tempBodyFileWithPath) Then
                    Dim fileRead As FileStream
                    Dim str As String
                    Dim streamReader As StreamReader

                    fileRead = New FileStream(tempBodyFileWithPath, FileMode.Open)
                    streamReader = New StreamReader(fileRead, Encoding.Default)
                    streamReader.BaseStream.Position = 0

                    ' Copies line by line. ReadLine strips CR, LF or CRLF endings, and each line
                    ' is written back with CRLF, so endings are normalized and a final CRLF is
                    ' always added; "a\nb" becomes "a\r\nb\r\n".
                    While Not streamReader.EndOfStream
                        str = streamReader.ReadLine()
                        binaryWriter.Write(System.Text.Encoding.Default.GetBytes(str & vbCrLf))
                    End While

                    streamReader.Close()
                    streamReader = Nothing

                    fileRead.Close()
                    fileRead = Nothing

                    File.Delete(tempBodyFileWithPath)
                End If
            Else
                ' In-memory mode writes the byte array as it is.
                binaryWriter.Write(encodedBodyData)
            End If

            binaryWriter.Flush()
            binaryWriter.Close()
            binaryWriter = Nothing

            fileWrite.Close()
            fileWrite = Nothing

        Catch ex As Exception
            ' Errors return False; the caller then deletes the destination file.
            Return (False)
        End Try
        Return (True)
    End Function

    ''' <summary>
    ''' Sets up a component without encoding it. Part 0 holds the message as UTF-8 quoted-printable
    ''' text, and there is one part per attachment read from disk. Returns Nothing for a Nothing
    ''' message or any setup error; otherwise the caller owns the returned component.
    ''' </summary>
    Private Shared Function AddBodyDataToMime(ByVal oMailMessage As MailMessage) As BribeNex.Mime
        Dim oUsedMime As New BribeNex.Mime(sCode)

        If oUsedMime Is Nothing Or oMailMessage Is Nothing Then Return Nothing

        Try
            'STEP 1 - WRITE OUT THE MIME HEADERS TO TEMPORARY EML FILE
            oUsedMime.ResetData()
            oUsedMime.Config("IncludeHeaders=True")
            ' Part 0 is the body and attachments take indexes 1 to Count, hence the i - 1 lookups
            ' below; two attachments give PartCount 3.
            oUsedMime.PartCount = 1 '1 for message part 
            If (Not oMailMessage.attachmentsList Is Nothing AndAlso oMailMessage.attachmentsList.Count > 0) Then
                oUsedMime.PartCount += oMailMessage.attachmentsList.Count
            End If
            ' A new GUID string per message serves as the part boundary.
            oUsedMime.Boundary = Guid.NewGuid().ToString()

            ' The body is stored as UTF-8 bytes, matching the charset=utf-8 attribute set below.
            oUsedMime.PartDecodedStringB(0) = System.Text.Encoding.UTF8.GetBytes(oMailMessage.MessageBody)
            oUsedMime.PartEncoding(0) = BribeNex.MimePartEncodings.peQuotedPrintable
            oUsedMime.PartContentType(0) = "text/plain"
            oUsedMime.PartContentTypeAttr(0) = "charset=utf-8"

            If (Not oMailMessage.attachmentsList Is Nothing AndAlso oMailMessage.attachmentsList.Count > 0) Then
                For i As Integer = 1 To oMailMessage.attachmentsList.Count
                    ' Joins folder and name with a backslash unless FilePath already ends in one;
                    ' a folder given without the trailing backslash plus a.pdf still gives
                    ' folder\a.pdf.
                    If oMailMessage.attachmentsList.Item(i - 1).FilePath.EndsWith("\") Then
                        oUsedMime.PartDecodedFile(i) = oMailMessage.attachmentsList.Item(i - 1).FilePath & oMailMessage.attachmentsList.Item(i - 1).FileName
                    Else
                        oUsedMime.PartDecodedFile(i) = oMailMessage.attachmentsList.Item(i - 1).FilePath & "\" & oMailMessage.attachmentsList.Item(i - 1).FileName
                    End If

                    ' The content type comes from the extension: a.pdf gives application/pdf, and
                    ' an unknown extension gives application/octet-stream.
                    oUsedMime.PartContentType(i) = GetContentTypeFromFileName(oMailMessage.attachmentsList.Item(i - 1).FileName)
                    oUsedMime.PartContentTypeAttr(i) = "name=""" & EncodeSingleText(oMailMessage.attachmentsList.Item(i - 1).FileName) & """"
                    ' message/ types and HTML types (text/html contains /htm) use 8-bit encoding;
                    ' everything else, text/plain attachments included, uses Base64.
                    If oUsedMime.PartContentType(i).Contains("message/") OrElse oUsedMime.PartContentType(i).Contains("/htm") Then
                        oUsedMime.PartEncoding(i) = BribeNex.MimePartEncodings.pe8Bit
                    Else
                        oUsedMime.PartEncoding(i) = BribeNex.MimePartEncodings.peBase64
                    End If
                    oUsedMime.PartContentDisposition(i) = "attachment"
                    ' The name and filename attributes use the same Q-encoded form, so non-ASCII
                    ' file names stay ASCII in the headers.
                    oUsedMime.PartContentDispositionAttr(i) = "filename=""" & EncodeSingleText(oMailMessage.attachmentsList.Item(i - 1).FileName) & """"
                Next
            End If
        Catch ex As Exception
            Return (Nothing)
        End Try

        Return (oUsedMime)

    End Function

    ''' <summary>
    ''' Encodes the same part layout as AddBodyDataToMime, either into encodedBodyBytes or into the
    ''' file at bodyFileWithPath. Only an OutOfMemoryException in memory mode sets bOutOFMemoryFail,
    ''' which the caller uses to retry with a file; this method never clears the flag. The Finally
    ''' block resets and disposes the component on every path.
    ''' </summary>
    Private Shared Function EncodeBodyData(ByVal oMailMessage As MailMessage, ByRef encodedBodyBytes As Byte(), ByVal bodyFileWithPath As String, ByRef bOutOFMemoryFail As Boolean, Optional ByVal bEncodeToFile As Boolean = False) As Boolean
        If oMailMessage Is Nothing Then Return (False)

        Dim oCurrentMimeObject As New BribeNex.Mime(sCode)
        If oCurrentMimeObject Is Nothing Then Return (False)

        Dim bEncodingSuccess As Boolean = True
        Try
            oCurrentMimeObject.Config("IncludeHeaders=True")
            oCurrentMimeObject.Message = ""
            oCurrentMimeObject.PartCount = 1 '1 for message part 
            If (Not oMailMessage.attachmentsList Is Nothing AndAlso oMailMessage.attachmentsList.Count > 0) Then
                oCurrentMimeObject.PartCount += oMailMessage.attachmentsList.Count
            End If
            oCurrentMimeObject.Boundary = Guid.NewGuid().ToString()
            oCurrentMimeObject.PartDecodedStringB(0) = System.Text.Encoding.UTF8.GetBytes(oMailMessage.MessageBody)

            oCurrentMimeObject.PartEncoding(0) = BribeNex.MimePartEncodings.peQuotedPrintable
            oCurrentMimeObject.PartContentType(0) = "text/plain"
            oCurrentMimeObject.PartContentTypeAttr(0) = "charset=utf-8"

            If (Not oMailMessage.attachmentsList Is Nothing AndAlso oMailMessage.attachmentsList.Count > 0) Then
                For i As Integer = 1 To oMailMessage.attachmentsList.Count
                    If oMailMessage.attachmentsList.Item(i - 1).FilePath.EndsWith("\") Then
                        oCurrentMimeObject.PartDecodedFile(i) = oMailMessage.attachmentsList.Item(i - 1).FilePath & oMailMessage.attachmentsList.Item(i - 1).FileName
                    Else
                        oCurrentMimeObject.PartDecodedFile(i) = oMailMessage.attachmentsList.Item(i - 1).FilePath & "\" & oMailMessage.attachmentsList.Item(i - 1).FileName
                    End If

                    oCurrentMimeObject.PartContentType(i) = GetContentTypeFromFileName(oMailMessage.attachmentsList.Item(i - 1).FileName)
                    oCurrentMimeObject.PartContentTypeAttr(i) = "name=""" & EncodeSingleText(oMailMessage.attachmentsList.Item(i - 1).FileName) & """"
                    If oCurrentMimeObject.PartContentType(i).Contains("message/") OrElse oCurrentMimeObject.PartContentType(i).Contains("/htm") Then
                        oCurrentMimeObject.PartEncoding(i) = BribeNex.MimePartEncodings.pe8Bit
                    Else
                        oCurrentMimeObject.PartEncoding(i) = BribeNex.MimePartEncodings.peBase64
                    End If
                    oCurrentMimeObject.PartContentDisposition(i) = "attachment"
                    oCurrentMimeObject.PartContentDispositionAttr(i) = "filename=""" & EncodeSingleText(oMailMessage.attachmentsList.Item(i - 1).FileName) & """"
                Next
            End If
            If bEncodingSuccess = False Then
                oCurrentMimeObject.Dispose()
                Return (bEncodingSuccess)
            End If
            If (bEncodeToFile) Then
                ' In file mode Message names the output path before EncodeToFile writes to it.
                oCurrentMimeObject.Message = bodyFileWithPath
                oCurrentMimeObject.EncodeToFile()
            Else
                oCurrentMimeObject.EncodeToString()
                ' In memory mode MessageB holds the encoded result, which replaces the caller's
                ' array.
                encodedBodyBytes = oCurrentMimeObject.MessageB
            End If
        Catch oEx As OutOfMemoryException
            If (Not bEncodeToFile) Then
                bOutOFMemoryFail = True 'then we can try from file
            End If
            bEncodingSuccess = False
        Catch ex As Exception
            bEncodingSuccess = False
        Finally
            If bEncodingSuccess = False Then
                ' A failed file-mode attempt removes its partly written temporary file.
                If (bEncodeToFile AndAlso Not String.IsNullOrEmpty(bodyFileWithPath)) Then
                    If File.Exists(bodyFileWithPath) Then File.Delete(bodyFileWithPath)
                End If
            End If
            If Not oCurrentMimeObject Is Nothing Then
                oCurrentMimeObject.ResetData()
                oCurrentMimeObject.Dispose()
                oCurrentMimeObject = Nothing
            End If
        End Try
        Return (bEncodingSuccess)
    End Function


    ''' <summary>
    ''' Saves a message as a complete file at fileNameWithPath: the body is encoded first, the
    ''' headers are written next (creating the file), and the body is appended last. rootDirPath is
    ''' joined to the temporary name by plain concatenation, so it needs a trailing separator. Any
    ''' failed step returns False.
    ''' </summary>
    Public Shared Function EncodeMailMessageToFile(ByVal oMailMessage As MailMessage, ByVal rootDirPath As String, ByVal fileNameWithPath As String, ByRef outOfMemoryFail As Boolean) As Boolean
        If oMailMessage Is Nothing Then
            Return False
        End If

        ' The temporary name is rootDirPath, then 32 hex digits from the GUID "N" format, then
        ' .tmp. It is only used if in-memory encoding runs out of memory.
        Dim tempFileForBody As String = rootDirPath & Guid.NewGuid().ToString("N") & ".tmp"
        ' This 11-byte array is replaced by the encoded bytes on success and is not read in file
        ' mode.
        Dim encodedBodyBytes() As Byte = New Byte(0 To 10) {}
        Dim fallbackToFileEncoding As Boolean = False
        Dim bodyEncodingSuccess As Boolean = False 'first to memory

        ' The fallback relies on outOfMemoryFail coming in as False, because EncodeBodyData only
        ' ever sets it to True.
        bodyEncodingSuccess = EncodeBodyData(oMailMessage, encodedBodyBytes, Nothing, outOfMemoryFail)

        'check for outofmemory error and at least we first tried it in memory
        If bodyEncodingSuccess = False AndAlso outOfMemoryFail Then
            ' The second attempt writes to the temporary file; the byte array is not needed
            ' because file mode never assigns it.
            bodyEncodingSuccess = EncodeBodyData(oMailMessage, Nothing, tempFileForBody, outOfMemoryFail, True)
            'we need to know this so we can fill binary writer from file 
            fallbackToFileEncoding = True
        End If

        'if the body is not encoded succesfully, we will not save it
        If bodyEncodingSuccess = False Then Return (bodyEncodingSuccess)

        ' Headers must come before the body, because this call creates or truncates the file and
        ' the body step appends to it.
        If WriteHeaderDataToEmailFile(oMailMessage, fileNameWithPath) = False Then
            Return (False)
        End If

        ' fallbackToFileEncoding switches from writing the byte array to copying the temporary
        ' file, and that copy deletes the temporary file afterwards.
        If WriteEncodedBodyToFile(fileNameWithPath, encodedBodyBytes, tempFileForBody, fallbackToFileEncoding) = False Then
            ' A failed body write deletes the half-written message; errors from that delete are
            ' ignored, so False is still returned.
            If File.Exists(fileNameWithPath) Then
                Try
                    File.Delete(fileNameWithPath)
                Catch ex As Exception

                End Try
            End If
            Return (False)
        End If

        Return (True)
    End Function

#End Region

#Region "Utility methods?"

    ''' <summary>
    ''' Returns the text from the last dot onward, dot included, or "" when there is no dot or
    ''' nothing follows it. Examples: "report.final.pdf" gives ".pdf", "name." gives "", and
    ''' "README" gives "". A Nothing name throws.
    ''' </summary>
    Private Shared Function GetFileExtension(ByVal sFileName As String) As String
        Dim iPosition As Integer
        Dim sFileExtension As String = ""

        iPosition = sFileName.LastIndexOf(".")
        If iPosition > -1 AndAlso sFileName.Length > iPosition + 1 Then
            sFileExtension = sFileName.Substring(iPosition, sFileName.Length - iPosition)
        End If

        Return sFileExtension
    End Function

    ''' <summary>
    ''' Reverse mapping used for generated attachment names; unmapped types give ".txt".
    ''' application/octet-stream maps to ".exe", so an unnamed generic binary part at index 1 is
    ''' named "2.exe".
    ''' </summary>
    Public Shared Function GetFileExtensionByContentType(ByVal sContentType As String) As String
        Dim sFileExtension As String = "txt"

        Select Case sContentType
            Case "text/plain"
                sFileExtension = ".txt"

            Case "text/richtext"
                sFileExtension = ".rtf"

            Case "application/msword"
                sFileExtension = ".doc"

            Case "text/html"
                sFileExtension = ".htm"

            Case "text/xml"
                sFileExtension = ".xml"

            Case "audio/x-mpeg-3"
                sFileExtension = ".mp3"

            Case "audio/x-wav"
                sFileExtension = ".wav"

            Case "image/gif"
                sFileExtension = ".gif"

            Case "image/jpeg"
                sFileExtension = ".jpg"

            Case "image/png"
                sFileExtension = ".png"

            Case "application/pdf"
                sFileExtension = ".pdf"

            Case "application/octet-stream"
                sFileExtension = ".exe"

            Case "application/x-zip-compressed"
                sFileExtension = ".zip"

            Case "message/rfc822"
                sFileExtension = ".eml"

            Case Else
                sFileExtension = ".txt"
        End Select

        Return sFileExtension
    End Function

    ''' <summary>
    ''' Maps a file name to a content type by its extension, using GetFileExtension, so only the
    ''' text after the last dot decides; "a.tar.zip" gives application/x-zip-compressed.
    ''' </summary>
    Public Shared Function GetContentTypeFromFileName(ByVal sFileName As String) As String
        Dim sFileMIME As String = "application/octet-stream"
        Dim sFileExtension As String = GetFileExtension(sFileName)

        Select Case sFileExtension
            Case ".txt"
                sFileMIME = "text/plain"

            Case ".rtf"
                sFileMIME = "text/richtext"

            Case ".doc", ".dot"
                sFileMIME = "application/msword"

            Case ".html", ".htm"
                sFileMIME = "text/html"

            Case ".xml"
                sFileMIME = "text/xml"

            Case ".mp3"
                sFileMIME = "audio/x-mpeg-3"

            Case ".wav"
                sFileMIME = "audio/x-wav"

            Case ".gif"
                sFileMIME = "image/gif"

            Case ".jpg", ".jpeg"
                sFileMIME = "image/jpeg"

            Case ".png"
                sFileMIME = "image/png"

            Case ".pdf"
                sFileMIME = "application/pdf"

            Case ".exe"
                sFileMIME = "application/octet-stream"

                'Note: for most extensions, this is the actual Content-Type property which comes from the registry:
                '.avi	video/avi
                '.hlp	application/octet-stream
                '.mpg	video/mpeg
                '.mpeg	video/mpeg
                '.qt	    video/quicktime
                '.tif	image/tiff
                '.tiff	image/tiff
                '.vsd	application/vsd
                '.vss	application/vsd
                '.bat	application/bat
                '.bin	application/bin
                '.wps	application/vnd.ms-works

                'but we have decided to simplify this to octet-stream also for now
            Case ".zip"
                sFileMIME = "application/x-zip-compressed"

            Case ".eml", ".emlx", ".mht", ".mhtml", ".mim", ".mime", ".mail"
                ' Message-type extensions map to message/rfc822, which the encoders then write as
                ' 8-bit rather than Base64.
                sFileMIME = "message/rfc822"

            Case ".", ""
                ' GetFileExtension returns "" for both a missing extension and a trailing dot, so
                ' both land here as text/plain.
                sFileMIME = "text/plain"

            Case Else
                sFileMIME = "application/octet-stream"
        End Select

        Return sFileMIME
    End Function


    ''' <summary>
    ''' This takes the provided string, converts it to a byte array using the default code page and reads it back using the named charset.
    ''' </summary>
    ''' <param name="sOriginalString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function DecodeTextUsingCharset(ByVal sOriginalString As String, ByVal sCharsetName As String) As String
        ' No conversion is done when no charset is named or it matches the default encoding's web
        ' name, compared without case.
        If String.IsNullOrEmpty(sCharsetName) Or String.Compare(sCharsetName.ToLower, Encoding.Default.WebName.ToString.ToLower) = 0 Then
            Return sOriginalString
        End If

        Try
            Dim oEncoding As Encoding
            Dim bString() As Byte

            ' Rebuilds bytes by re-encoding the string with the default encoding, then reads them
            ' with the named charset. This restores the text when the part string holds each
            ' original byte as one default-code-page character. An unknown charset name makes
            ' GetEncoding throw, and the original string is returned.
            bString = System.Text.Encoding.Default.GetBytes(sOriginalString)
            oEncoding = Encoding.GetEncoding(sCharsetName)

            If oEncoding IsNot Nothing Then
                Return (oEncoding.GetString(bString, 0, bString.Length))
            End If

        Catch ex As Exception
            'just return original string
            Return (sOriginalString)
        End Try

        Return (sOriginalString)
    End Function

    ''' <summary>
    ''' Wraps Tools.DecodeText so a failed decode never reaches the caller. A DecodeException or any
    ''' other error is logged together with the input, and the input is returned unchanged; Nothing
    ''' and "" come back as they are.
    ''' </summary>
    Public Shared Function DecodeTextSafe(ByVal encodedText As String) As String
        If String.IsNullOrEmpty(encodedText) Then
            Return encodedText
        End If
        Dim decodedText As String
        Try 'to decode
            decodedText = Evvelio.Util.Tools.DecodeText(encodedText)
        Catch nonDecodeException As DecodeException
            LogEC.LogIt(nonDecodeException.Message, " TEXT TO DECODE:", encodedText)
            Return encodedText 'return original
        Catch ex As Exception
            LogEC.LogIt(ex.Message, " DecodeTextSafe called with: ", encodedText)
            Return encodedText 'return original
        End Try
        Return decodedText
    End Function

#End Region

#Region "MIME Headers"

    ''' <summary>
    ''' Splits text at each "=" followed by CRLF (Chr(61) is "=") and drops those three characters.
    ''' Example: "ab=\r\ncd=\r\nef" gives "ab", "cd", "ef"; the text after the last separator is
    ''' added when that separator is reached. A separator at index 0 adds nothing but is skipped.
    ''' Text with no usable separator comes back as a one-element array.
    ''' </summary>
    Private Shared Function MyStringSplit(ByVal sText As String) As String()
        Dim splitedTextList As New List(Of String)
        Dim iLocation As Integer = -1
        Dim iSplitLocation As Integer = 0

        Do While sText.IndexOf(Chr(61) & vbCrLf, iSplitLocation) >= 0
            iLocation = sText.IndexOf(Chr(61) & vbCrLf, iSplitLocation)


            If iLocation > 0 Then
                ' Add First part to the list
                Dim str As String = sText.Substring(iSplitLocation, iLocation - iSplitLocation)
                splitedTextList.Add(str)

                If sText.LastIndexOf(Chr(61) & vbCrLf) = iLocation Then

                    ' Add 2nd part to the list
                    str = sText.Substring(iLocation + 3, sText.Length - (iLocation + 3))
                    splitedTextList.Add(str)
                End If
            End If
            ' Moves past the three separator characters, so the next search starts after them.
            iSplitLocation = iLocation + 3
        Loop

        If splitedTextList.ToArray.Length <= 0 Then
            splitedTextList.Add(sText)
        End If

        Return (splitedTextList.ToArray)

    End Function

    ''' <summary>
    ''' This method takes the current text that is in utf-8  format and converts to a format that would be
    ''' compatible with the Quoted-Printable encoding method written according to the RFC 2047. It will be converted to several
    ''' encoded words where every single  line will not be more than 76 characters considering the "=?UTF-8?Q?" and "?=" at the sides
    ''' and it will contain as many characters as possible so the 76 characters limited is not exceeded. Be careful not to split
    ''' characters in two or more pieces. Every character is encoded in UTF-8 so it can really take more than one byte. Never
    ''' break the character in two pieces.  Only after the conversion has been done, do the necessary replacement of the spaces
    ''' and the underscores.
    ''' </summary>
    ''' <param name="sText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EncodeUTF8TextToQuotedPrintable(ByVal sText As String) As String()
        ' Cuts the text into chunks and quoted-printable encodes each one, giving one array item
        ' per chunk for EncodeSingleText to wrap. A chunk closes once its UTF-8 byte count times
        ' 3, the worst-case encoded size, exceeds 64, or at the last character. Example: two-byte
        ' characters close a chunk at 11 characters (22 x 3 = 66). Three-byte characters close at
        ' 8 (24 x 3 = 72), because 7 gives only 63.
        Dim textBytes() As Byte
        Dim iByteCount As Integer = 0
        Dim ii As Integer = 0
        Dim sWork As String = ""
        Dim encodedStringList As New List(Of String)
        Dim oNetcodeObject As New BribeNex.Netcode(sCode)

        While ii <= sText.Length - 1
            ' Measures one UTF-16 char at a time; its UTF-8 length is 1 to 3 bytes, and each char
            ' is added to the chunk whole.
            textBytes = System.Text.Encoding.UTF8.GetBytes(sText(ii))
            sWork += sText(ii)
            'get the byte size
            iByteCount += textBytes.Length
            If iByteCount * 3 > 64 Or ii = sText.Length - 1 Then
                Dim encodedTextBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(sWork.ToString)
                oNetcodeObject.DecodedData = Encoding.Default.GetString(encodedTextBytes, 0, encodedTextBytes.Length)
                oNetcodeObject.Format = BribeNex.NetcodeFormats.fmtQP ' quoted printable
                oNetcodeObject.EncodeToString()
                Dim sEncodedString As String = oNetcodeObject.EncodedData
                If sEncodedString.EndsWith("=") Then sEncodedString = sEncodedString.Remove(sEncodedString.LastIndexOf("="c), 1)

                encodedStringList.Add(oNetcodeObject.EncodedData)
                ' Clearing the chunk text and byte count starts the next encoded word.
                sWork = ""
                iByteCount = 0
            End If
            ii += 1
        End While

        Return encodedStringList.ToArray

    End Function

    ''' <summary>
    ''' Normalizes an address list into a comma-separated header value. SplitEmailLine parses the
    ''' entries, entries without an address are dropped, and each remaining entry becomes an
    ''' optional quoted display name followed by the address in angle brackets. Example: a named
    ''' entry and a bare address separated by ";" come out as "Name" &lt;address&gt;,
    ''' &lt;address&gt;. Nothing and "" are returned unchanged.
    ''' </summary>
    Public Shared Function EncodeEmailAddresses(ByVal sEmailLine As String) As String


        If sEmailLine = "" Then Return (sEmailLine)

        ' Every semicolon becomes a comma, including any inside quoted display names.
        sEmailLine = sEmailLine.Replace(";"c, ","c)

        Dim sEmailParts As List(Of clsEmailAddress)
        Dim sRet As String = ""

        sEmailParts = SplitEmailLine(sEmailLine)
        For Each oEmailAddressObj As clsEmailAddress In sEmailParts
            If Not oEmailAddressObj.EmailAddress = "" Then
                If sRet <> "" Then sRet &= ", "

                If Not oEmailAddressObj.DisplayName = "" Then
                    ' The display name is Q-encoded only when it is not ASCII; the surrounding
                    ' quotes are added either way.
                    sRet &= Chr(34) & EncodeSingleText(oEmailAddressObj.DisplayName) & Chr(34) & " "
                End If

                sRet &= "<" & oEmailAddressObj.EmailAddress & ">"
            End If
        Next

        Return sRet
    End Function

    ''' <summary>
    ''' ASCII or empty text is returned unchanged. Other text becomes one or more =?utf-8?Q?...?=
    ''' words, one per chunk from EncodeUTF8TextToQuotedPrintable, joined by CRLF plus a space so
    ''' that each further word starts a folded header line.
    ''' </summary>
    Public Shared Function EncodeSingleText(ByVal sText As String) As String
        If String.IsNullOrEmpty(sText) OrElse util.IsAscii(sText) Then Return (sText)

        Dim strTemp As String = "=?{0}?{1}?{2}?="

        Dim sEncodedText As String = ""
        ' Encoding.UTF8.WebName is "utf-8", which becomes the charset label inside each word.
        Dim sEncoding As String = Encoding.UTF8.WebName
        Dim arrText() As String = EncodeUTF8TextToQuotedPrintable(sText)

        For Each iPiece As String In arrText
            ' Underscores and question marks are escaped before spaces turn into underscores. In
            ' the other order a literal underscore would read back as a space, and a raw ? would
            ' end the word early.
            iPiece = iPiece.Replace("_", "=5F")
            iPiece = iPiece.Replace("?", "=3F")
            iPiece = iPiece.Replace(" "c, "_"c)

            If sEncodedText = "" Then
                sEncodedText = String.Format(strTemp, sEncoding, "Q", iPiece)
            Else
                sEncodedText &= vbCrLf & " " & String.Format(strTemp, sEncoding, "Q", iPiece)
            End If
        Next

        Return sEncodedText
    End Function

    ''' <summary>
    ''' Parses an address list one character at a time. Double and single quotes toggle a quoted
    ''' state and are dropped. "&lt;" turns the text gathered so far into the display name, and
    ''' "&gt;" is dropped. An "@" outside quotes is counted, and a comma or semicolon outside quotes
    ''' ends an entry. An entry is kept only with exactly one "@" and no space in its address.
    ''' Returns Nothing for empty input.
    ''' </summary>
    Public Shared Function SplitEmailLine(ByVal EmailLine As String) As List(Of clsEmailAddress)
        If String.IsNullOrEmpty(EmailLine) Then Return Nothing

        ' We should now have a string that is in the following RFC822 format
        ' [Display Name] <emailAddress>
        Dim bInsideQuotes As Boolean = False

        Dim oEmailAddressObj As clsEmailAddress
        Dim emailWork As New StringBuilder
        Dim emailAddressList As List(Of clsEmailAddress)
        Dim iAtCount As Integer = 0

        emailAddressList = New List(Of clsEmailAddress)
        oEmailAddressObj = New clsEmailAddress
        iAtCount = 0

        For i As Int32 = 0 To EmailLine.Length - 1
            Select Case EmailLine.Chars(i)
                Case """"c, "'"c
                    ' An apostrophe toggles the same state as a double quote, so a single
                    ' apostrophe in a name leaves the rest of the line quoted, and later
                    ' separators are kept as text.
                    bInsideQuotes = (bInsideQuotes = False)

                Case "<"c
                    If emailWork.Length > 0 Then
                        ' Text before "<" becomes the trimmed display name, and the address is
                        ' gathered after it.
                        oEmailAddressObj.DisplayName = emailWork.ToString.Trim
                        emailWork = New StringBuilder
                    End If

                Case ">"c
                    ' Do Nothing

                Case "@"c
                    If Not (bInsideQuotes) Then
                        iAtCount += 1
                    End If

                    emailWork.Append(EmailLine.Chars(i))

                Case ","c, ";"c
                    ' Inside quotes a separator is kept as text, so a quoted name that contains a
                    ' comma stays a single entry.
                    If Not (bInsideQuotes) Then
                        If emailWork.Length > 0 Then
                            If (iAtCount = 1) Then
                                ' Save The Email Address
                                oEmailAddressObj.EmailAddress = emailWork.ToString.Trim

                                ' Make sure there are no spaces in the Email Address.
                                ' If there are then it is most likely a display name without any Quotes
                                If oEmailAddressObj.EmailAddress.IndexOf(" ") = -1 Then
                                    ' An unbracketed name followed by its address keeps the space
                                    ' in the gathered text, so the whole entry is dropped rather
                                    ' than stored as an address.
                                    emailAddressList.Add(oEmailAddressObj)
                                End If
                            End If

                            ' Init the next Object
                            oEmailAddressObj = New clsEmailAddress
                            ' A new object and counter are needed per entry, because the previous
                            ' object may already be in the list.
                            emailWork = New StringBuilder
                            iAtCount = 0
                        End If
                    Else
                        emailWork.Append(EmailLine.Chars(i))
                    End If

                Case Else
                    emailWork.Append(EmailLine.Chars(i))
            End Select
        Next

        ' Capture the last Email Address (if there is one)
        If emailWork.Length > 0 Then
            ' The last entry has no closing separator, so the same rules are applied to it after
            ' the loop.
            If (iAtCount = 1) Then
                ' Save The Email Address
                oEmailAddressObj.EmailAddress = emailWork.ToString.Trim

                ' Make sure there are no spaces in the Email Address.
                ' If there are then it is most likely a display name without any Quotes
                If oEmailAddressObj.EmailAddress.IndexOf(" ") = -1 Then
                    emailAddressList.Add(oEmailAddressObj)
                End If
            End If
        End If

        Return (emailAddressList)
    End Function

#End Region

End Class
