' Composes outgoing email in a form that works beside the Pronto editor. NewEmail builds a new,
' reply or forward message through the Create* functions; each opens or creates an editor file and
' wraps it, together with the message, in a util.OpenEmailInfo. Show stores that info in
' openEmailData, which the handlers below then read and update, while the LostFocus handlers and
' the account list write header changes back and set the modified flags. Recipients can also
' arrive from the contact connection through OnContactData. SendEmail checks the storage media,
' the fields and the attachment limit, then copies the editor text into the body and raises
' OnNewEmailToSend for the form's owner.
Imports ProntoLib
Imports System.IO

#If WindowsCE Then
Imports Microsoft.WindowsCE.Forms
#End If

''' <summary>
''' Show replaces openEmailData and refills every field, so one instance can serve message after
''' message; ShowMe and HideMe keep frmDirectEmailClient.listofShownForms in step with the form's
''' visibility.
''' </summary>
<CLSCompliant(False)> Public Class frmNewEmail
    ''' <summary>
    ''' Created in MyNew for this form; it makes btnSend the default button and btnClose the cancel
    ''' button, and it loads the localized control texts.
    ''' </summary>
    Private WithEvents oFR As Pronto.FormReader

    ''' <summary>
    ''' Localized texts for message boxes, subject prefixes and the quoted header block; only the
    ''' parameterized constructor supplies them.
    ''' </summary>
    Private oEmailClientStrings As clsEmailClientStrings

    ''' <summary>
    ''' Root path of the storage media; CheckIfStorageMediaIsReadOnly writes its probe file directly
    ''' below it.
    ''' </summary>
    Private sCurrentStorageMediaName As String

    ''' <summary>
    ''' Shared attachments form; its UpdatedAttachmentsList event replaces the message's attachment
    ''' list.
    ''' </summary>
    Private WithEvents fAttachments As frmAttachments

    ''' <summary>
    ''' The storage name is stored before MyNew runs, and the strings and attachments form are
    ''' assigned after it, which works because MyNew uses neither.
    ''' </summary>
    Sub New(ByVal oMailClientStrings As clsEmailClientStrings, _
            ByVal sStorageMediaName As String, _
            ByVal formAttachments As frmAttachments)
        sCurrentStorageMediaName = sStorageMediaName
        InitializeComponent()
        MyNew("EmailClientLoc.xml")

        oEmailClientStrings = oMailClientStrings
        fAttachments = formAttachments

    End Sub

    ''' <summary>
    ''' Sets NonLiteraryContext on the three address boxes, lets the FormReader bind the default and
    ''' cancel buttons and localize the controls from sLocFile, then registers the contact callback.
    ''' </summary>
    Public Sub MyNew(ByVal sLocFile As String)
        txtTo.NonLiteraryContext = True
        txtCc.NonLiteraryContext = True
        txtBCc.NonLiteraryContext = True

        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(btnSend)
        oFR.SetCancelButton(btnClose)
        oFR.LocalizeControls(sLocFile, Nothing)

        Try
            ' Any exception from registration is swallowed, so the form still opens, just without
            ' the contact callback in place.
            Pronto.Applications.Connection.AppConnectionContactData.RegisterContactData(m_delegate_contactdata)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Chooses RTF over plain text for the editor files CreateNewEmail makes. NewEmail sets it from
    ''' its argument and FillDataFields sets it to True for RTF messages; nothing in this form sets
    ''' it back to False.
    ''' </summary>
    Public UseRTFFormatForNewEmails As Boolean = False
    ''' <summary>
    ''' The message being edited, with its editor file and modified flags; Show sets it, and the
    ''' handlers below assume Show has run before they touch it.
    ''' </summary>
    Public openEmailData As util.OpenEmailInfo

#Region "Events"
    ''' <summary>
    ''' Raised by NewEmail once the info is complete, new Message-ID included, and before the form
    ''' or the editor file is shown.
    ''' </summary>
    Public Event OnNewEmailToEdit(ByVal oOpenedEmailData As util.OpenEmailInfo)
    ''' <summary>
    ''' Raised by SendEmail after validation and body capture; btnSendLater passes True for
    ''' bSendLater and btnSend passes False.
    ''' </summary>
    Public Event OnNewEmailToSend(ByVal oOpenedEmailData As util.OpenEmailInfo, ByVal bSendLater As Boolean)
    Public Event OnEmailClose(ByVal oOpenedEmailData As util.OpenEmailInfo)
    ''' <summary>
    ''' Raised when the Body button gets focus outside of Show, after the form has been hidden.
    ''' </summary>
    Public Event OnEmailShowBody(ByVal oOpenedEmailData As util.OpenEmailInfo)

    ''' <summary>
    ''' Meant for braille and speech output; each raise in this form passes the same text for both.
    ''' </summary>
    Public Event OnShowMessageBox(ByVal sMessageForBraille As String, _
                                  ByVal sMessageForSpeech As String)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Opens the stored message as an editor file and returns its FileParameters, or Nothing if the
    ''' editor call throws. The file format follows the message's own format. The file name comes
    ''' from util.GenerateFileName on the subject, or on the localized new-message text when the
    ''' subject is empty. CreateReplyMessage and CreateForwardMessage use the result only as the
    ''' source for CreateAnswerFile and close it afterwards.
    ''' </summary>
    Private Function OpenExistingEmailInEditor(ByVal oEmailMessage As DirectMailClient.MailMessage, _
                                               Optional ByVal bReadOnly As Boolean = True) As Pronto.Editor.API.FileParameters

        Dim eFormat As Pronto.Editor.API.FileFormat

        If oEmailMessage.messageFormat = DirectMailClient.util.eMessageFormats.RTF Then
            eFormat = Pronto.Editor.API.FileFormat.RTF
        Else
            eFormat = Pronto.Editor.API.FileFormat.Txt
        End If

        Dim sSubject As String = oEmailMessage.subject
        If sSubject = "" Then
            sSubject = oEmailClientStrings.msg_NewMessage
        End If
        Dim sFileName As String = util.GenerateFileName(sSubject)
        Try
            Dim sNewBody As String
            ' Example: a 40000-character body passes only its first 32000 characters, while a body
            ' of exactly 32000 passes whole.
            If oEmailMessage.MessageBody.Length > 32000 Then
                Dim sNewText As String = oEmailMessage.MessageBody.Substring(0, 32000)
                sNewBody = sNewText
            Else
                sNewBody = oEmailMessage.MessageBody
            End If
            OpenExistingEmailInEditor = Pronto.Editor.API.NewFile(sFileName, eFormat, sNewBody, True, True)
        Catch ex As Exception
            OpenExistingEmailInEditor = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the info for a brand-new message. The given MailMessage is used as is, or a new one
    ''' is made, and its body seeds a new editor file named with the localized new-message text.
    ''' With bUseCurrentTextFromEditor, the editor's foreground file is taken over instead, so the
    ''' passed body is not used and the text already open there becomes the message body.
    ''' </summary>
    Private Function CreateNewEmail(Optional ByVal oMailMessage As DirectMailClient.MailMessage = Nothing, _
                            Optional ByVal bUseCurrentTextFromEditor As Boolean = False) As util.OpenEmailInfo
        Dim openEmailParameters As Pronto.Editor.API.FileParameters

        Dim oEmailToReadFromXML As DirectMailClient.MailMessage
        If oMailMessage Is Nothing Then
            oEmailToReadFromXML = New DirectMailClient.MailMessage
        Else
            oEmailToReadFromXML = oMailMessage
        End If

        Dim eFormat As Pronto.Editor.API.FileFormat
        If UseRTFFormatForNewEmails Then
            eFormat = Pronto.Editor.API.FileFormat.RTF
        Else
            eFormat = Pronto.Editor.API.FileFormat.Txt
        End If

        If bUseCurrentTextFromEditor = False Then
            openEmailParameters = Pronto.Editor.API.NewFile(oEmailClientStrings.msg_NewMessage, eFormat, oEmailToReadFromXML.MessageBody, False, False)
        Else
            Pronto.Editor.API.OccupyForegroundFile()
            openEmailParameters = Pronto.Editor.API.GetForegroundFile()
        End If

        CreateNewEmail = New util.OpenEmailInfo
        CreateNewEmail.Editor_OpenMailParams = openEmailParameters
        CreateNewEmail.Editor_PreviousStatus = openEmailParameters.Status
        CreateNewEmail.isNewEmail = True
        CreateNewEmail.openEmailMessage = oEmailToReadFromXML
    End Function

    ''' <summary>
    ''' Builds a new MailMessage for the reply header plus an editor answer file. The reply is
    ''' marked read, keeps the original account address and IMAP flag, is dated with the local time
    ''' and gets the localized reply prefix before the subject. Recipients start as the original
    ''' sender, with Cc and Bcc empty. Returns Nothing when the original cannot be opened in the
    ''' editor.
    ''' </summary>
    Private Function CreateReplyMessage(ByVal oEmailMessage As DirectMailClient.MailMessage, _
                                        Optional ByVal ReplyMode As util.eReply = util.eReply.ToAll) As util.OpenEmailInfo
        Dim sBody As String
        Dim replyOnEmailToEdit As New DirectMailClient.MailMessage
        CreateReplyMessage = New util.OpenEmailInfo

        replyOnEmailToEdit.read = True
        replyOnEmailToEdit.sCurrentAccountMailAddress = oEmailMessage.sCurrentAccountMailAddress
        replyOnEmailToEdit.imapMessage = oEmailMessage.imapMessage
        replyOnEmailToEdit.dateMsg = Clock.LocalTime

        replyOnEmailToEdit.cc = ""
        replyOnEmailToEdit.bcc = ""
        replyOnEmailToEdit.subject = oEmailClientStrings.msg_ReplySubjectString & oEmailMessage.subject
        replyOnEmailToEdit.toField = oEmailMessage.from

        ' Any ReplyMode other than the two handled leaves only the sender in To and keeps Cc and
        ' Bcc empty.
        Select Case ReplyMode
            ' Answers the Reply-To address instead of the sender, but only when it is non-empty
            ' and util.IsValidEmailLine accepts it; otherwise the sender set above stays.
            Case util.eReply.OnlyTo_ReplyTo
                If Not String.IsNullOrEmpty(oEmailMessage.replyTo) AndAlso util.IsValidEmailLine(oEmailMessage.replyTo) Then
                    replyOnEmailToEdit.toField = oEmailMessage.replyTo
                End If

            ' Reply to all: the original To, Cc and Bcc lines are each stripped of the current
            ' account's own address, and the rest of To is appended to the sender. Example: sender
            ' s@x and original To "me@y, o@z" on account me@y give sAddress "o@z", so To becomes
            ' the sender, a comma and o@z.
            Case util.eReply.ToAll
                Dim sAddress As String = ExtractCurrentAccountAddressFromTheEmailLine(oEmailMessage.toField, _
                                                                                      oEmailMessage.sCurrentAccountMailAddress)

                ' The comma goes in only when both sides hold text, so an original whose To held
                ' just this account's address adds no separator.
                If (Not String.IsNullOrEmpty(replyOnEmailToEdit.toField)) AndAlso _
                    (Not String.IsNullOrEmpty(sAddress)) Then

                    replyOnEmailToEdit.toField = replyOnEmailToEdit.toField & ", "
                End If
                replyOnEmailToEdit.toField = replyOnEmailToEdit.toField & " " & sAddress

                sAddress = ExtractCurrentAccountAddressFromTheEmailLine(oEmailMessage.cc, _
                                                                        oEmailMessage.sCurrentAccountMailAddress)

                replyOnEmailToEdit.cc = sAddress

                sAddress = ExtractCurrentAccountAddressFromTheEmailLine(oEmailMessage.bcc, _
                                                                        oEmailMessage.sCurrentAccountMailAddress)

                replyOnEmailToEdit.bcc = sAddress

        End Select

        ' The original is opened only as source text for CreateAnswerFile; if that fails the whole
        ' reply fails, and NewEmail returns False.
        Dim oOpenMailParams As Pronto.Editor.API.FileParameters = OpenExistingEmailInEditor(oEmailMessage)
        If oOpenMailParams Is Nothing Then
            CreateReplyMessage = Nothing
        Else
            ' Quoted header block with each line ended by a carriage return: the localized
            ' original-message marker, then Subject, Date with date and time, From and To, and Cc
            ' only when the original had one.
            sBody = ControlChars.Cr & oEmailClientStrings.msg_OriginalText & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_Subject & ": " & oEmailMessage.subject & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_Date & ": " & Pronto.DateTime.Date2Str(oEmailMessage.dateMsg) & " " & Pronto.DateTime.Time2HMSStr(oEmailMessage.dateMsg) & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_FromFieldNameString & ": " & oEmailMessage.from & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_ToFieldNameString & ": " & oEmailMessage.toField & ControlChars.Cr

            If Not String.IsNullOrEmpty(oEmailMessage.cc) Then
                sBody = sBody & oEmailClientStrings.msg_CcFieldnameString & ": " & oEmailMessage.cc & ControlChars.Cr
            End If

            Dim openEmailParameters As Pronto.Editor.API.FileParameters = Pronto.Editor.API.CreateAnswerFile(oOpenMailParams, oEmailClientStrings.msg_ReplySubjectString & oOpenMailParams.FullName, sBody & ControlChars.Cr, oEmailClientStrings.msg_LineTag, 60)

            CreateReplyMessage.Editor_OpenMailParams = openEmailParameters
            CreateReplyMessage.Editor_PreviousStatus = openEmailParameters.Status
            CreateReplyMessage.isNewEmail = True
            CreateReplyMessage.openEmailMessage = replyOnEmailToEdit

            ' Closing the source file after CreateAnswerFile leaves only the answer file open for
            ' this message.
            Pronto.Editor.API.CloseFile(oOpenMailParams)
        End If

    End Function

    ''' <summary>
    ''' Follows the same flow as CreateReplyMessage but uses the forward prefix and marker, clears
    ''' To and Reply-To, and copies the original's attachments. Returns Nothing when the original
    ''' cannot be opened in the editor.
    ''' </summary>
    Private Function CreateForwardMessage(ByVal oEmailMessage As DirectMailClient.MailMessage) As util.OpenEmailInfo
        Dim sBody As String
        Dim forwardOnEmailToEdit As New DirectMailClient.MailMessage
        CreateForwardMessage = New util.OpenEmailInfo

        forwardOnEmailToEdit.read = True
        forwardOnEmailToEdit.sCurrentAccountMailAddress = oEmailMessage.sCurrentAccountMailAddress
        forwardOnEmailToEdit.imapMessage = oEmailMessage.imapMessage
        forwardOnEmailToEdit.dateMsg = Clock.LocalTime

        forwardOnEmailToEdit.subject = oEmailClientStrings.msg_ForwardSubjectString & oEmailMessage.subject
        forwardOnEmailToEdit.toField = ""
        forwardOnEmailToEdit.replyTo = ""

        'Attachments
        For Each oAttachment As DirectMailClient.MailAttachment In oEmailMessage.attachmentsList
            ' The busy indicator is started and stopped around each attachment's file check.
            Pronto.Braille.Busy.start("")
            ' An attachment is carried over only if a file of that name exists in the Temporary
            ' folder below the client's root directory; others are dropped without a message. The
            ' copy points at that folder, with its EML file and folder names cleared.
            If File.Exists(DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\" & oAttachment.FileName) Then

                Dim forwardAttachment As New DirectMailClient.MailAttachment
                forwardAttachment.EMLFileName = ""
                forwardAttachment.EMLFolderName = ""
                forwardAttachment.FilePath = DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath & "Temporary\"
                forwardAttachment.SizeInBytes = oAttachment.SizeInBytes
                forwardAttachment.FileName = oAttachment.FileName

                forwardOnEmailToEdit.attachmentsList.Add(forwardAttachment)
            End If
            Pronto.Braille.Busy.stop()
        Next

        Dim oOpenMailParams As Pronto.Editor.API.FileParameters = OpenExistingEmailInEditor(oEmailMessage)
        If oOpenMailParams Is Nothing Then
            CreateForwardMessage = Nothing
        Else
            sBody = ControlChars.Cr & oEmailClientStrings.msg_ForwardedText & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_Subject & ": " & oEmailMessage.subject & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_Date & ": " & Pronto.DateTime.Date2Str(oEmailMessage.dateMsg) & " " & Pronto.DateTime.Time2HMSStr(oEmailMessage.dateMsg) & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_FromFieldNameString & ": " & oEmailMessage.from & ControlChars.Cr
            sBody = sBody & oEmailClientStrings.msg_ToFieldNameString & ": " & oEmailMessage.toField & ControlChars.Cr

            If Not String.IsNullOrEmpty(oEmailMessage.cc) Then
                sBody = sBody & oEmailClientStrings.msg_CcFieldnameString & ": " & oEmailMessage.cc & ControlChars.Cr
            End If

            Dim openEmailParameters As Pronto.Editor.API.FileParameters = Pronto.Editor.API.CreateAnswerFile(oOpenMailParams, oEmailClientStrings.msg_ForwardSubjectString & oOpenMailParams.FullName, sBody & ControlChars.Cr, oEmailClientStrings.msg_LineTag, 60)

            CreateForwardMessage.Editor_OpenMailParams = openEmailParameters
            CreateForwardMessage.Editor_PreviousStatus = openEmailParameters.Status
            CreateForwardMessage.isNewEmail = True
            CreateForwardMessage.openEmailMessage = forwardOnEmailToEdit

            Pronto.Editor.API.CloseFile(oOpenMailParams)
        End If

    End Function

    ''' <summary>
    ''' Turns an address line into a comma-separated list without the current account's address.
    ''' SplitEmailLine splits the line; each other address is written as "Name" &lt;address&gt; when
    ''' it has a display name, and bare otherwise. Example: "Me &lt;me@y&gt;, Other &lt;o@z&gt;,
    ''' b@w" for account me@y gives "Other" &lt;o@z&gt;, b@w. An empty line, or a split that returns
    ''' Nothing, gives an empty string.
    ''' </summary>
    Private Function ExtractCurrentAccountAddressFromTheEmailLine(ByVal sEmailLine As String, _
                                                                  ByVal sCurrentAccountEmailAddress As String) As String
        Dim sResult As String = ""

        If String.IsNullOrEmpty(sEmailLine) Then Return sResult

        Dim lstAddresses As Generic.List(Of DirectMailClient.clsEmailAddress) = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(sEmailLine)
        If lstAddresses Is Nothing Then Return sResult

        For Each oAddress As DirectMailClient.clsEmailAddress In lstAddresses
            ' Evaluates as (EmailAddress = account address) = False, so it holds for every address
            ' that differs from the account's.
            If oAddress.EmailAddress = sCurrentAccountEmailAddress = False Then
                Dim sFinalAddress As String = ""
                If oAddress.DisplayName <> "" Then
                    sFinalAddress = """" & oAddress.DisplayName & """ <" & oAddress.EmailAddress & ">"
                Else
                    sFinalAddress = oAddress.EmailAddress
                End If
                If sResult <> "" Then sResult = sResult & ", "
                sResult = sResult & sFinalAddress
            End If
        Next
        Return sResult
    End Function

    ''' <summary>
    ''' Entry point for composing. It refuses to start on read-only media, builds the info for the
    ''' chosen type, gives the message a fresh Message-ID and raises OnNewEmailToEdit. It then shows
    ''' either this form, for new and forwarded messages, or just the editor file, for replies.
    ''' Returns False when the media check fails or when a reply or forward cannot open the
    ''' original.
    ''' </summary>
    Public Function NewEmail(ByVal oEmailMessage As DirectMailClient.MailMessage, _
                             ByVal oCurrentAccount As DirectMailClient.Email.Tools.Account, _
                             ByVal oAccounts As DirectMailClient.Email.Tools.Accounts, _
                             ByVal newEmailType As util.eNewEmailType, _
                             Optional ByVal replyMode As util.eReply = util.eReply.ToAll, _
                             Optional ByVal bUseRTFFormatForEmails As Boolean = False, _
                             Optional ByVal bUseCurrentTextFromEditor As Boolean = False) As Boolean
        Dim oOpenEmailInfo As util.OpenEmailInfo

        If CheckIfStorageMediaIsReadOnly() = True Then
            Dim msg As String = oEmailClientStrings.msg_OperationFailed & " " & _
                                oEmailClientStrings.msg_EmailClientError_TheStorageMediaIsReadOnly

            RaiseEvent OnShowMessageBox(msg, msg)

            NewEmail = False
            Exit Function
        End If

        ' Stored before CreateNewEmail runs, because that function reads this field to pick the
        ' editor file format.
        UseRTFFormatForNewEmails = bUseRTFFormatForEmails

        Dim bCompose As Boolean = False
        oOpenEmailInfo = Nothing
        Select Case newEmailType
            Case util.eNewEmailType.NewEmail
                oOpenEmailInfo = CreateNewEmail(oEmailMessage, bUseCurrentTextFromEditor)
                ' Without an account, the new message keeps whatever account address and IMAP flag
                ' the passed MailMessage already had.
                If Not oCurrentAccount Is Nothing Then
                    oOpenEmailInfo.openEmailMessage.sCurrentAccountMailAddress = oCurrentAccount.sEmailAddress
                    oOpenEmailInfo.openEmailMessage.imapMessage = oCurrentAccount.oIMAPSettings.bActive
                End If
                bCompose = True
            Case util.eNewEmailType.Reply
                oOpenEmailInfo = CreateReplyMessage(oEmailMessage, replyMode)
                If oOpenEmailInfo Is Nothing Then
                    NewEmail = False
                    Exit Function
                End If

                ' The original is kept in the info, marked read and saved through PECDBHandler
                ' before editing starts, so the read mark is stored even if the reply is never
                ' sent.
                oOpenEmailInfo.originalEmailMessage = oEmailMessage
                oEmailMessage.read = True
                DirectMailClient.PECDBHandler.Instance.UpdateMessageData(oEmailMessage)

                oOpenEmailInfo.bReplied = True
            Case util.eNewEmailType.Forward
                oOpenEmailInfo = CreateForwardMessage(oEmailMessage)
                If oOpenEmailInfo Is Nothing Then
                    NewEmail = False
                    Exit Function
                End If
                bCompose = True

                oOpenEmailInfo.originalEmailMessage = oEmailMessage
                oEmailMessage.read = True
                DirectMailClient.PECDBHandler.Instance.UpdateMessageData(oEmailMessage)

                oOpenEmailInfo.bForwarded = True
        End Select

        ' Every new message gets a fresh ID: 32 hex digits without hyphens, "@" and the host name
        ' (a Message-ID without "@" is dropped by IMAP servers), inside angle brackets.
        oOpenEmailInfo.openEmailMessage.messageID = "<" & Guid.NewGuid.ToString("N") & "@" & System.Net.Dns.GetHostName() & ">"
        oOpenEmailInfo.isNewEmail = True

        RaiseEvent OnNewEmailToEdit(oOpenEmailInfo)

        ' A reply opens straight in the editor with its quoted text; the header form appears only
        ' for new and forwarded messages.
        If bCompose Then
            Show(oOpenEmailInfo, False, oAccounts)
        Else
            oOpenEmailInfo.Editor_OpenMailParams.Show()
        End If

        NewEmail = True
    End Function


#Region "Connection"

    ''' <summary>
    ''' Builds a display name from the contact's show text. With at least one ';', the first two
    ''' parts are joined by a space; otherwise the text comes back unchanged. Example:
    ''' "First;Last;Extra" gives "First Last".
    ''' </summary>
    Private Function ReturnFullNameFromContactInfo(ByVal strShow As String) As String
        Dim strToParams() As String
        strToParams = strShow.Split(New Char() {";"c})

        If (strToParams.Length <= 1) Then
            Return strShow
        Else
            Return strToParams(0) & " " & strToParams(1)
        End If

    End Function

    Private Function CheckAddressAlreadyExists(ByVal strContactDataEmail As String) As Boolean
        ' Each field is split into its addresses, and only a whole address equal to the new one
        ' counts as present.
        If (txtTo.Text.Length > 0 AndAlso FieldContainsAddress(txtTo.Text, strContactDataEmail)) Then
            Return True
        ElseIf (txtCc.Text.Length > 0 AndAlso FieldContainsAddress(txtCc.Text, strContactDataEmail)) Then
            Return True
        ElseIf (txtBCc.Text.Length > 0 AndAlso FieldContainsAddress(txtBCc.Text, strContactDataEmail)) Then
            Return True
        End If

        Return False

    End Function

    Private Function FieldContainsAddress(ByVal sField As String, ByVal sAddress As String) As Boolean
        Dim lstAddresses As Generic.List(Of DirectMailClient.clsEmailAddress) = DirectMailClient.DecodingAndEncodingHelper.SplitEmailLine(sField)
        If lstAddresses Is Nothing Then Return False
        For Each oAddress As DirectMailClient.clsEmailAddress In lstAddresses
            If String.Equals(oAddress.EmailAddress, sAddress) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Created as a field initializer, so the delegate already exists when MyNew registers it.
    ''' </summary>
    Private m_delegate_contactdata As New Pronto.Applications.Connection.Del_ContactData(AddressOf OnContactData)

    Private Sub OnContactData(ByVal strContactDataPara As String, _
                              ByVal strShow As String, _
                              ByVal ConnectionDataTyp As Integer, _
                              ByRef intProcessState As Integer)
        If strContactDataPara = "TO" OrElse _
           strContactDataPara = "CC" OrElse _
           strContactDataPara = "BCC" Then
            Exit Sub
        End If

        Dim msg As String = ""

        With oEmailClientStrings

            If String.IsNullOrEmpty(strContactDataPara) Then
                If Not String.IsNullOrEmpty(strShow) Then
                    msg = .msg_OperationFailed

                    Me.ShowMe()
                    RaiseEvent OnShowMessageBox(msg, msg)
                End If

                Me.ShowMe()
                Exit Sub
            End If

            strContactDataPara = strContactDataPara.Replace(";"c, ","c)

            Dim recipientsArray() As String = strContactDataPara.Split(New Char() {","c})

            For Each recipient As String In recipientsArray
                recipient = recipient.Trim()

                If String.IsNullOrEmpty(recipient) Then Continue For

                If util.IsValidEmailAddress(recipient) Then
                    ParseContactData(recipient, strShow, ConnectionDataTyp, intProcessState)
                Else
                    msg = .msg_TheEmailAddressIsNotValid & ": " & recipient

                    Me.ShowMe()
                    RaiseEvent OnShowMessageBox(msg, msg)
                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' Appends one address to the field chosen by ConnectionDataTyp: 1 is To, 2 is Cc and 3 is Bcc.
    ''' The field's LostFocus handler is then called directly to copy the box into the message.
    ''' intProcessState reports 1 once the form is shown, 0 for an unknown type and 3 when anything
    ''' throws.
    ''' </summary>
    Public Sub ParseContactData(ByVal strContactDataPara As String, _
                                ByVal strShow As String, _
                                ByVal ConnectionDataTyp As Integer, _
                                ByRef intProcessState As Integer)

        Try
            Dim bSetFocus As Boolean = True
            ' An empty or already present address adds nothing, but bSetFocus stays True, so the
            ' form is still shown and 1 is reported.
            If (strContactDataPara.Length > 0) AndAlso (Not CheckAddressAlreadyExists(strContactDataPara)) Then
                ' Example: To holding "x@y", show text "First;Last" and address a@b give x@y,
                ' "First Last" <a@b>.
                If ConnectionDataTyp = 1 Then
                    'new/edit event
                    If txtTo.Text.Length > 0 Then
                        txtTo.Text &= ", "
                    End If
                    If strShow.Length > 0 Then
                        txtTo.Text &= """" & ReturnFullNameFromContactInfo(strShow) & """"
                    End If
                    txtTo.Text &= " <" & strContactDataPara & ">"

                    ' Called with Nothing because the handler reads only the text box and
                    ' openEmailData, not its arguments.
                    txtTo_LostFocus(Nothing, Nothing)
                ElseIf ConnectionDataTyp = 2 Then
                    If txtCc.Text.Length > 0 Then
                        txtCc.Text &= ", "
                    End If
                    If strShow.Length > 0 Then
                        txtCc.Text &= """" & ReturnFullNameFromContactInfo(strShow) & """"
                    End If
                    txtCc.Text &= " <" & strContactDataPara & ">"

                    txtCc_LostFocus(Nothing, Nothing)
                ElseIf ConnectionDataTyp = 3 Then

                    If txtBCc.Text.Length > 0 Then
                        txtBCc.Text &= ", "
                    End If
                    If strShow.Length > 0 Then
                        txtBCc.Text &= """" & ReturnFullNameFromContactInfo(strShow) & """"
                    End If
                    txtBCc.Text &= " <" & strContactDataPara & ">"
                    txtBCc_LostFocus(Nothing, Nothing)
                Else
                    bSetFocus = False
                End If
            End If
            If (bSetFocus) Then
                'this version is for e-mail client only
                ShowMe()
                intProcessState = 1
            Else
                intProcessState = 0
            End If
        Catch ex As Exception
            intProcessState = 3
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Loads openEmail into the form. The account list is filled before FillDataFields because that
    ''' routine selects the message's account from the list. avoid_GotFocus is raised before showing
    ''' so that focus landing on the Body button does not hide the form again. Focus goes to the
    ''' attachments button or the subject when bSetFocusToSubject is set and the message has or
    ''' lacks attachments, to To otherwise, and always to the subject when bForceFocusOnSubject is
    ''' set.
    ''' </summary>
    Public Overloads Sub Show(ByRef openEmail As util.OpenEmailInfo, _
                    ByVal bSetFocusToSubject As Boolean, _
                    ByVal oAccounts As DirectMailClient.Email.Tools.Accounts, _
                    Optional ByVal bOnlyToTestTheChanges As Boolean = False, _
                    Optional ByVal bForceFocusOnSubject As Boolean = False)

        Pronto.Audio.ShutUp()

        Me.openEmailData = openEmail

        ClearText()

        FillAccountsListbox(oAccounts)

        'Catches the filling of the data fields and the data from the editor part
        FillDataFields()

        avoid_GotFocus = True 'To avoid to get LostFocus during showing the screen for the first time (it caused the destruction of the subject field)
        ' The form is shown before the focus is set: a hidden form's controls can't take the focus,
        ' and the form would come back with its last focused control (Body) active.
        If Not bOnlyToTestTheChanges Then
            ShowMe()
        End If
        If bForceFocusOnSubject = False Then
            If bSetFocusToSubject Then
                If Me.openEmailData.openEmailMessage.attachmentsList.Count > 0 Then
                    btnAttachments.Focus()
                Else
                    txtSubject.Focus()
                End If
            Else
                txtTo.Focus()
            End If
        Else
            txtSubject.Focus()
        End If

        ' With bOnlyToTestTheChanges the fields and the message are filled, but the form stays
        ' hidden. This is reset only after ShowMe, so focus set during showing is also suppressed.
        avoid_GotFocus = False
    End Sub

    Private Sub ClearText()
        txtTo.Text = ""
        txtCc.Text = ""
        txtBCc.Text = ""
        txtSubject.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the editor text into the body just before sending. The body is cleared first, so it
    ''' stays empty when there is no editor file or its Show returns False. The text is fetched in
    ''' the message's own format, not by UseRTFFormatForNewEmails.
    ''' </summary>
    Private Sub AddBodyDataToMessage()
        If openEmailData Is Nothing Then Exit Sub

        Dim oMailMessage As DirectMailClient.MailMessage = openEmailData.openEmailMessage

        oMailMessage.MessageBody = ""
        If Not openEmailData.Editor_OpenMailParams Is Nothing Then
            If openEmailData.Editor_OpenMailParams.Show() Then
                Dim sText As String
                If oMailMessage.messageFormat = DirectMailClient.util.eMessageFormats.RTF Then
                    sText = openEmailData.Editor_OpenMailParams.GetText(Pronto.Editor.API.FileFormat.RTF)
                Else
                    sText = openEmailData.Editor_OpenMailParams.GetText(Pronto.Editor.API.FileFormat.Txt)
                End If
                oMailMessage.MessageBody = sText
            End If
        End If
        oMailMessage = Nothing
    End Sub

    ''' <summary>
    ''' Lists only accounts whose SMTP settings are active. If none qualifies, the localized
    ''' no-accounts string becomes the only item, and the TryCast checks elsewhere then treat the
    ''' selection as no account. A Nothing or empty collection leaves the list empty.
    ''' </summary>
    Private Sub FillAccountsListbox(ByVal oAccounts As DirectMailClient.Email.Tools.Accounts)
        lstFrom.Items.Clear()
        If (oAccounts Is Nothing) OrElse (oAccounts.Items.Count <= 0) Then Exit Sub

        For iIndex As Integer = 0 To oAccounts.Items.Count - 1
            If oAccounts.Items(iIndex).oSMTPSettings.bActive Then
                lstFrom.Items.Add(oAccounts.Items(iIndex))
            End If
        Next
        If lstFrom.Items.Count < 1 Then
            lstFrom.Items.Add(oEmailClientStrings.msg_NoAccountsDefined)
        End If
    End Sub

    ''' <summary>
    ''' Copies To, Subject, Cc and Bcc into the boxes and selects the entry whose address matches
    ''' the message's account, falling back to the first entry. A list item that is not an account
    ''' makes the loop's cast throw, and the empty Catch then skips that fallback.
    ''' </summary>
    Private Sub FillDataFields()

        Dim oMailMessage As DirectMailClient.MailMessage = openEmailData.openEmailMessage

        txtTo.Text = oMailMessage.toField
        txtSubject.Text = oMailMessage.subject
        txtCc.Text = oMailMessage.cc
        txtBCc.Text = oMailMessage.bcc

        Try
            Dim oAccount As DirectMailClient.Email.Tools.Account
            For Each oAccount In lstFrom.Items
                If oAccount.sEmailAddress = oMailMessage.sCurrentAccountMailAddress Then
                    ' Selecting an entry fires lstFrom_SelectedIndexChanged, which can rewrite the
                    ' message's account, IMAP flag and From, and set bHeaderDataModified.
                    lstFrom.SelectedItem = oAccount
                    Exit For
                End If
            Next
            If lstFrom.SelectedIndex < 0 Then lstFrom.SelectedIndex = 0
        Catch ex As Exception
        End Try

        ' An RTF message switches later CreateNewEmail calls to RTF; plain text leaves the flag as
        ' it was.
        If oMailMessage.messageFormat = DirectMailClient.util.eMessageFormats.RTF Then
            UseRTFFormatForNewEmails = True
        End If

        oMailMessage = Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the attachments exceed the account's byte limit, after showing the
    ''' attachments form and an error message. Missing info, no attachments or no account count as
    ''' not exceeded. Example: a 10 MB limit with 12 MB of attachments gives True, while exactly 10
    ''' MB gives False because the check uses &gt;=.
    ''' </summary>
    Public Function IsAttachmentsSizeExceeded(ByVal oAccount As DirectMailClient.Email.Tools.Account) As Boolean
        If openEmailData Is Nothing Then
            Return False 'not exceeded!!
        End If
        If openEmailData.openEmailMessage Is Nothing Then
            Return False 'not exceeded!!
        End If
        If Not openEmailData.openEmailMessage.hasAttachments Then
            Return False
        End If
        If oAccount Is Nothing Then
            Return False
        End If

        If oAccount.MaximumSizeOfAttachmentsInBytes >= _
            openEmailData.openEmailMessage.attachmentsList.GetAllAttachmentsSizeInBytes Then

            Return False 'not exceeded!!
        End If

        'present attachments dialog
        fAttachments.Show(openEmailData, _
                          oAccount, _
                          oEmailClientStrings)

        Dim sMessage As String
        With oEmailClientStrings
            ' Filled in order with the account name, its limit in MB and the attachments' total in
            ' MB.
            sMessage = String.Format(.msg_TheTotalSizeOfAttachmentsAllowedForAccountIsXMB_ThisMessageContainsXMBOfAttachments, _
                                     oAccount.sAccountName, _
                                     oAccount.MaximumSizeOfAttachmentsInMB, _
                                     openEmailData.openEmailMessage.attachmentsList.GetAllAttachmentsSizeInMegaBytes _
                                     )

            Pronto.StandardDialogs.MsgBox.ShowMessage(sMessage, _
                                                      sMessage, _
                                                      Pronto.StandardDialogs.MsgBox.enMessageType.[error])
        End With

        Return True
    End Function

    ''' <summary>
    ''' Checks the header in a fixed order and stops at the first problem: an actual account
    ''' selected, a valid To line, Cc and Bcc valid when non-empty, and a non-empty subject. The
    ''' failing field gets the focus, and on failure the form is shown and the message is raised.
    ''' </summary>
    Private Function IsEmailDataValid() As Boolean
        Dim sMessage As String = ""
        Dim bShowMsgBox As Boolean = False

        With oEmailClientStrings
            ' TryCast also catches the placeholder string that FillAccountsListbox adds when no
            ' account has SMTP active.
            If lstFrom.Items.Count < 1 OrElse TryCast(lstFrom.SelectedItem, DirectMailClient.Email.Tools.Account) Is Nothing Then
                sMessage = oEmailClientStrings.msg_NoAccountsDefined
                bShowMsgBox = True
            ElseIf util.IsValidEmailLine(txtTo.Text) = False Then
                txtTo.Focus()
                sMessage = .msg_ErrorIn & .msg_ToFieldNameString & .msg_TextField & " " & _
                           .msg_OneOfTheEmailAddressesIsNotValid
                bShowMsgBox = True
            ElseIf txtCc.Text <> "" AndAlso util.IsValidEmailLine(txtCc.Text) = False Then
                txtCc.Focus()
                sMessage = .msg_ErrorIn & .msg_CcFieldnameString & .msg_TextField & " " & _
                           .msg_OneOfTheEmailAddressesIsNotValid
                bShowMsgBox = True
            ElseIf txtBCc.Text <> "" AndAlso util.IsValidEmailLine(txtBCc.Text) = False Then
                sMessage = .msg_ErrorIn & .msg_BCcFieldnameString & .msg_TextField & " " & _
                           .msg_OneOfTheEmailAddressesIsNotValid
                txtBCc.Focus()
                bShowMsgBox = True
            ElseIf txtSubject.Text = "" Then
                sMessage = oEmailClientStrings.msg_PleaseEnterATextInTheSubjectField
                txtSubject.Focus()
                bShowMsgBox = True
            End If
        End With

        If bShowMsgBox Then
            ShowMe()
            If Not String.IsNullOrEmpty(sMessage) Then
                RaiseEvent OnShowMessageBox(sMessage, sMessage)
            End If

            IsEmailDataValid = False
        Else
            IsEmailDataValid = True
        End If

    End Function

    ''' <summary>
    ''' Probes writability by creating a file with a new GUID name and a .tst extension under the
    ''' storage root. Only an IOException marks the media as read-only, and the probe file is
    ''' deleted afterwards whether or not the open succeeded.
    ''' </summary>
    Private Function CheckIfStorageMediaIsReadOnly() As Boolean
        CheckIfStorageMediaIsReadOnly = False
        Dim st As Stream = Nothing
        Dim sFileName As String = Guid.NewGuid.ToString("N") & ".tst"

        Try
            st = IO.File.Open(sCurrentStorageMediaName & "\" & sFileName, _
                              FileMode.Create, _
                              IO.FileAccess.ReadWrite)
            st.Close()
        Catch ex As IOException
            CheckIfStorageMediaIsReadOnly = True
        End Try

        If IO.File.Exists(sCurrentStorageMediaName & "\" & sFileName) Then
            IO.File.Delete(sCurrentStorageMediaName & "\" & sFileName)
        End If
    End Function

    ''' <summary>
    ''' Runs four steps, each stopping on failure: the media check, field validation, the attachment
    ''' size check, and finally body capture, hiding the form and raising OnNewEmailToSend.
    ''' bShouldAppearWhenErrorFound affects only the read-only case, since validation and size
    ''' failures show their own messages regardless.
    ''' </summary>
    Public Function SendEmail(ByVal bSendLater As Boolean, _
                              Optional ByVal bShouldAppearWhenErrorFound As Boolean = False) As Boolean
        If CheckIfStorageMediaIsReadOnly() = True Then
            Dim msg As String = oEmailClientStrings.msg_OperationFailed & " " & _
                                oEmailClientStrings.msg_EmailClientError_TheStorageMediaIsReadOnly

            If bShouldAppearWhenErrorFound Then
                ShowMe()
                RaiseEvent OnShowMessageBox(msg, msg)
            End If

            SendEmail = False
            Exit Function
        End If

        'may show an error message
        If Not IsEmailDataValid() Then
            SendEmail = False
            Exit Function
        End If


        If IsAttachmentsSizeExceeded(TryCast(lstFrom.SelectedItem, DirectMailClient.Email.Tools.Account)) Then
            SendEmail = False
        Else
            ' The body is read from the editor before the event is raised, because the handler
            ' receives openEmailData as the message to send.
            AddBodyDataToMessage()

            Me.HideMe()
            RaiseEvent OnNewEmailToSend(openEmailData, bSendLater)
            SendEmail = True
        End If
    End Function


#End Region

    ''' <summary>
    ''' Both send buttons pass False, so a read-only media failure started from them shows no
    ''' message.
    ''' </summary>
    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click
        SendEmail(False, False)
    End Sub

    Private Sub btnSendLater_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSendLater.Click
        SendEmail(True, False)
    End Sub

    ''' <summary>
    ''' Closing is blocked while the attachments exceed the selected account's limit; otherwise the
    ''' form hides and OnEmailClose hands the message to the owner.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'may show an error message
        If IsAttachmentsSizeExceeded(TryCast(lstFrom.SelectedItem, DirectMailClient.Email.Tools.Account)) Then
            Exit Sub
        End If
        HideMe()
        RaiseEvent OnEmailClose(openEmailData)
    End Sub

    ''' <summary>
    ''' Raised to True only while Show runs, so btnBody_GotFocus ignores focus changes caused by
    ''' showing the form.
    ''' </summary>
    Dim avoid_GotFocus As Boolean = False

    ''' <summary>
    ''' Focus on the Body button is the switch to the message text: the form hides and
    ''' OnEmailShowBody is raised, but only when an editor file exists.
    ''' </summary>
    Private Sub btnBody_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBody.GotFocus
        If avoid_GotFocus Then Exit Sub 'if it is set to avoid gotfocus the body button
        If Not Me.openEmailData.Editor_OpenMailParams Is Nothing Then
            HideMe()

            RaiseEvent OnEmailShowBody(Me.openEmailData)
        End If
    End Sub

    ''' <summary>
    ''' Each header LostFocus handler copies its box into the message only when the text differs,
    ''' then sets bHeaderDataModified; ParseContactData also calls these handlers directly.
    ''' </summary>
    Private Sub txtTo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTo.LostFocus
        If String.Compare(openEmailData.openEmailMessage.toField, txtTo.Text) <> 0 Then
            openEmailData.openEmailMessage.toField = txtTo.Text
            openEmailData.bHeaderDataModified = True
        End If
    End Sub

    Private Sub txtCc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCc.LostFocus
        If String.Compare(openEmailData.openEmailMessage.cc, txtCc.Text) <> 0 Then
            openEmailData.openEmailMessage.cc = txtCc.Text
            openEmailData.bHeaderDataModified = True
        End If
    End Sub

    Private Sub txtBCc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBCc.LostFocus
        If String.Compare(openEmailData.openEmailMessage.bcc, txtBCc.Text) <> 0 Then
            openEmailData.openEmailMessage.bcc = txtBCc.Text
            openEmailData.bHeaderDataModified = True
        End If
    End Sub

    Private Sub txtSubject_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.LostFocus
        If String.Compare(openEmailData.openEmailMessage.subject, txtSubject.Text) <> 0 Then
            openEmailData.openEmailMessage.subject = txtSubject.Text
            openEmailData.bHeaderDataModified = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the message in step with the chosen account. Picking another account changes the
    ''' address and the IMAP flag, and From becomes the account's YourNameAndAddress whenever it
    ''' lacks that address. Example: From "a@x" with account b@y selected is replaced by b@y's name
    ''' and address. The placeholder string is not an account, so selecting it changes nothing.
    ''' </summary>
    Private Sub lstFrom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFrom.SelectedIndexChanged
        Dim oAccount As DirectMailClient.Email.Tools.Account = TryCast(lstFrom.SelectedItem, DirectMailClient.Email.Tools.Account)
        If oAccount Is Nothing Then
            Exit Sub
        End If

        If String.Compare(openEmailData.openEmailMessage.sCurrentAccountMailAddress, oAccount.sEmailAddress) <> 0 Then
            openEmailData.openEmailMessage.sCurrentAccountMailAddress = oAccount.sEmailAddress
            openEmailData.openEmailMessage.imapMessage = oAccount.oIMAPSettings.bActive
            openEmailData.bHeaderDataModified = True
        End If

        If Not openEmailData.openEmailMessage.from.Contains(oAccount.sEmailAddress) Then
            'it's a new account
            openEmailData.openEmailMessage.from = oAccount.YourNameAndAddress()

            openEmailData.bHeaderDataModified = True
        End If

    End Sub

    ''' <summary>
    ''' Requests a To recipient from the contact connection with key "TO" and type 0; OnContactData
    ''' ignores a callback that carries just that key.
    ''' </summary>
    Private Sub btnTO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTO.Click
        Dim iProcessState As Integer = 3
        Pronto.Applications.Connection.AppConnectionContactData.ContactData("TO", "", 0, iProcessState)
    End Sub

    Private Sub btnCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCC.Click
        Dim iProcessState As Integer = 3
        Pronto.Applications.Connection.AppConnectionContactData.ContactData("CC", "", 0, iProcessState)
    End Sub

    Private Sub btnBCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBCC.Click
        Dim iProcessState As Integer = 3
        Pronto.Applications.Connection.AppConnectionContactData.ContactData("BCC", "", 0, iProcessState)
    End Sub

    ''' <summary>
    ''' Opens the attachments form with the selected account; nothing happens while only the
    ''' placeholder is listed.
    ''' </summary>
    Private Sub btnAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttachments.Click

        Dim oAccount As DirectMailClient.Email.Tools.Account = TryCast(lstFrom.SelectedItem, DirectMailClient.Email.Tools.Account)
        If oAccount Is Nothing Then
            Exit Sub
        End If
        fAttachments.Show(openEmailData, oAccount, oEmailClientStrings)

    End Sub

    ''' <summary>
    ''' The attachments form's list replaces the message's list outright, and bAttachmentsModified
    ''' is set.
    ''' </summary>
    Private Sub fAttachments_UpdatedAttachmentsList(ByVal attachmentsList As DirectMailClient.MailAttachments) Handles fAttachments.UpdatedAttachmentsList
        openEmailData.openEmailMessage.attachmentsList = attachmentsList
        openEmailData.bAttachmentsModified = True
    End Sub

    ''' <summary>
    ''' Removes every entry with this form's name from the shared list and adds one at the end, so
    ''' the name appears once, as the latest shown form.
    ''' </summary>
    Public Sub ShowMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) (item.CompareTo(Me.Name) = 0))
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
        ' Show alone leaves a form that is already shown behind the Editor.
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' The name leaves the shared list before the form hides.
    ''' </summary>
    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) (item.CompareTo(Me.Name) = 0))
        End If
        Me.Hide()
    End Sub

    ''' <summary>
    ''' True between the form's Activated and Deactivate events.
    ''' </summary>
    Public bFormActive As Boolean = False
    Private Sub frmNewEmail_Activated(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles Me.Activated
        bFormActive = True
    End Sub

    Private Sub frmNewEmail_Deactivate(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) Handles Me.Deactivate
        bFormActive = False
    End Sub


    ''' <summary>
    ''' Designer constructor: only InitializeComponent runs, so the localized strings, storage media
    ''' name, attachments form and MyNew setup all stay unset.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
