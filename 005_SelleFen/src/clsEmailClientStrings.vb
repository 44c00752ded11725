''' <summary>
''' Holds the user-visible texts of the email client as public instance String fields, each starting
''' with an English default, so code holding an instance reads a text by field name instead of
''' embedding literals. No field is Const, Shared or ReadOnly. Every new instance therefore starts
''' from these defaults, and any holder can overwrite a text at run time. Many entries are fragments
''' meant to be joined, which is why some carry deliberate leading or trailing spaces. A few are
''' composite format strings with numbered placeholders.
''' </summary>
Public Class clsEmailClientStrings
    ''' <summary>
    ''' Display names of the five standard folders; SentItems_Alias and DeletedItems_Alias contain
    ''' an inner space, which matters wherever an alias is reused as a folder name.
    ''' </summary>
    Public Inbox_Alias As String = "Inbox"
    Public Outbox_Alias As String = "Outbox"
    Public Drafts_Alias As String = "Drafts"
    Public SentItems_Alias As String = "Sent Items"
    Public DeletedItems_Alias As String = "Deleted Items"

    ''' <summary>
    ''' Feedback texts for creating, deleting and renaming folders;
    ''' msg_FolderIsNotEmptyAreYouSureYouWantToDeleteIt is worded as a yes/no question, so it suits
    ''' a confirmation prompt rather than a plain notice.
    ''' </summary>
    Public msg_UnableToCreateFolder As String = "Unable to create folder. Check folder name."
	Public msg_FolderAlreadyExists As String = "Folder already exists."
	Public msg_UnableToDeleteFolder As String = "Unable to delete selected folder."
	Public msg_UnableToRenameFodler As String = "Unable to rename selected folder."
    Public msg_YouAreNotAllowedToRenameOrDeleteThisFolder As String = "You are not allowed to rename or delete this folder"
    Public msg_FolderIsNotEmptyAreYouSureYouWantToDeleteIt As String = "Folder is not empty. Are you sure you want to delete it?"
	Public msg_OperationFailed As String = "Operation failed."

    Public msg_NoAccountsDefined As String = "No account defined"
    ''' <summary>
    ''' Separator lines placed above the original text when replying or forwarding; each is a single
    ''' line with no newline, so the line breaks come from whoever builds the body.
    ''' </summary>
    Public msg_OriginalText As String = "----- Original Text -----"
    Public msg_ForwardedText As String = "----- Forwarded Text -----"

    ''' <summary>
    ''' Starts with a space so it can be appended directly to an account name, giving for example
    ''' "Work (default)".
    ''' </summary>
    Public msg_Default As String = " (default)"
    Public msg_NoMessages As String = "No messages"
    ''' <summary>
    ''' Ends with a space so a folder name can follow directly.
    ''' </summary>
    Public msg_NoMessagesIn As String = "No messages in "
    Public msg_Folder As String = "Folder"
    ''' <summary>
    ''' Space-padded connectors: msg_Message &amp; "3" &amp; msg_Of &amp; "10" gives "Message 3 of
    ''' 10". "5" &amp; msg_Messages &amp; msg_In &amp; "Inbox" gives "5 messages  in Inbox" with two
    ''' spaces, because both fragments carry their own padding.
    ''' </summary>
    Public msg_Message As String = "Message "
    Public msg_Messages As String = " messages "
    Public msg_Of As String = " of "
    Public msg_In As String = " in "
    Public msg_And As String = " and "
    Public msg_Account As String = "Account"

    ''' <summary>
    ''' Subject prefixes include the colon but no trailing space, so "RE:" placed directly before
    ''' the subject "Hi" reads "RE:Hi" unless the caller inserts a separator.
    ''' </summary>
    Public msg_ReplySubjectString As String = "RE:"
    Public msg_ForwardSubjectString As String = "FW:"
    ''' <summary>
    ''' Header field labels that combine with msg_TextField and msg_ErrorIn; msg_ErrorIn &amp;
    ''' msg_ToFieldNameString &amp; msg_TextField yields "Error in To field".
    ''' </summary>
    Public msg_ToFieldNameString As String = "To"
    Public msg_FromFieldNameString As String = "From"
    Public msg_CcFieldnameString As String = "Cc"
    Public msg_BCcFieldnameString As String = "BCc"
    ''' <summary>
    ''' Quote marker put before each line of quoted text; the trailing space separates the marker
    ''' from the text, so "Hello" becomes "&gt; Hello".
    ''' </summary>
    Public msg_LineTag As String = "> "
    Public msg_TextField As String = " field"
    Public msg_ErrorIn As String = "Error in "

    Public msg_PleaseEnterSomeText As String = "Please enter some text"
    ''' <summary>
    ''' Starts in lower case because it is a fragment: after msg_ErrorIn it reads "Error in saving
    ''' message in the Outbox folder".
    ''' </summary>
    Public msg_SavingMessage As String = "saving message in the Outbox folder"
    Public msg_EmailAddressField As String = "Email address"
	''' <summary>
	''' Ends with a space so the rejected address can be appended after it.
	''' </summary>
	Public msg_TheEmailAddressIsNotValid As String = "The email adddress is not valid "
    Public msg_OneOfTheEmailAddressesIsNotValid As String = "One of the email addresses is not valid. The correct email address formats can be: name@example.com or ""Full Name"" <name@example.com> or <name@example.com>. Multiple addresses must be separed by semicolon (;) or comma (,)"
	Public msg_MessagesSent As String = "Messages were sent"
    Public msg_MessagesReceived As String = " messages received"
	Public msg_NoNewMessagesReceived As String = "No new messages received"
	''' <summary>
	''' Both end with a space so a name or count can follow directly.
	''' </summary>
	Public msg_Sending As String = "Sending "
	Public msg_Receiving As String = "Receiving "
	Public msg_SendAndReceive As String = "Send and receive"
	Public msg_PleaseEnterATextInTheSubjectField As String = "Please enter a text in the Subject field"
	Public msg_PleaseEnterATextInTheBodyField As String = "Please enter a text in the Body field"
	Public msg_OperationNotPermitedOnNewCreatedEmails As String = "Operation not permited on new created emails"
	''' <summary>
	''' Ends with a space for a field label; with msg_SMTPport it reads "Not a valid port number in
	''' SMTP port".
	''' </summary>
	Public msg_NotAValidPortNumberIn As String = "Not a valid port number in "

	''' <summary>
	''' Status flags come in pairs: a one-character code and the full word describing it.
	''' msg_AnsweredLetter "A" and msg_HasAttachmentsLetter "a" differ only by case, so they stay
	''' distinct only where comparison and display respect case.
	''' </summary>
	Public msg_ReadLetter As String = "R"
	Public msg_Read As String = "Read"
	Public msg_UnreadLetter As String = "U"
	Public msg_Unread As String = "Unread"
	Public msg_MarkedLetter As String = "X"
	Public msg_Marked As String = "Marked"
	Public msg_AnsweredLetter As String = "A"
	Public msg_Answered As String = "Answered"
	Public msg_HasAttachmentsLetter As String = "a"
	Public msg_HasAttachments As String = "Has attachments"
	Public msg_ForwardedLetter As String = "F"
	Public msg_Forwarded As String = "Forwarded"
	Public msg_HeaderOnlyLetter As String = "H"
	Public msg_HeaderOnly As String = "Header only"

	Public msg_FeatureNotImplementedYet As String = "Feature not implemented yet."
	Public msg_ReceiveOperationCanceled As String = "Receive operation was canceled."

	Public msg_CancelOperation As String = "Cancelling operation. Please wait"
	''' <summary>
	''' Ends with a space so the account name follows; the storage-card texts after it are complete
	''' sentences.
	''' </summary>
	Public msg_NotEnoughAvailableSpaceOnTheStorageMediaForSavingTheEmailsFromAccount As String = "Not enough available space on the storage media for saving the emails from account "
    Public msg_EmailClientError_NoStorageCardFound_PleaseInsertTheStorageCardIfYouWantToUseTheEmailClient As String = "Email Client Error: No Storage Card found, please insert the Storage Card if you want to use the Email Client"
	Public msg_EmailClientError_TheStorageMediaIsReadOnly As String = "Email Client Error: The storage media is read only"
    Public msg_WouldYouLikeToUseTheCurrentStorageCardForEmailData As String = "Would you like to use the current Storage Card for email data?"

    Public msg_PleaseWait_LoadingEmails As String = "Please wait. Loading email messages."

    ''' <summary>
    ''' Delete confirmations are questions for a yes/no prompt. The "completely" wordings are
    ''' separate texts from the plain ones, and the caller chooses between the singular "it" and
    ''' plural "them" forms.
    ''' </summary>
    Public msg_YouWantToDeleteTheCurrentMessage As String = "You want to delete the current message ?"
    Public msg_YouWantToCompletelyDeleteTheCurrentMessage As String = "You want to completely delete the current message ?"
    Public msg_YouWantToDeleteIt As String = "You want to delete it ?"
    Public msg_YouWantToDeleteThem As String = "You want to delete them ?"
    Public msg_YouWantToCompletelyDeleteThem As String = "You want to completely delete them ?"
    Public msg_DoYouWantToSaveTheChanges As String = "Do you want to save the changes"


    ''' <summary>
    ''' The three port labels below double as field names for msg_NotAValidPortNumberIn.
    ''' </summary>
    Public msg_YourPasswordsDidNotMatch As String = "Passwords: Your passwords do not match"
    Public msg_POP3port As String = "POP port"
    Public msg_IMAPport As String = "IMAP port"
    Public msg_SMTPport As String = "SMTP port"

    Public msg_UnableToPerformThisOperation_PleaseSwitchToEmailList As String = "Unable to perform this operation. Please switch to email list."
    Public msg_NoSMTPAccountsEnabled As String = "No SMTP accounts enabled"
    Public msg_NoPOP3AccountsEnabled As String = "No POP3 accounts enabled"
    Public msg_NewMessage As String = "New Message"
    Public msg_NoSubject As String = "No subject"
    ''' <summary>
    ''' The 1.5 MB size figure is fixed inside the literal text; nothing in this class ties it to a
    ''' numeric setting, so the wording must be edited by hand if the limit changes.
    ''' </summary>
    Public msg_MessageExceedsTheOneAndAHalfMBLimit As String = "The maximum size of e-mail messages handled by Pronto Email Client is 1.5 MB. This messages exceedes the 1.5 MB limit so it was not downloaded."

    Public msg_SaveAttachment As String = "Save attachment"
    Public msg_OpenAttachment As String = "Open attachment"
    Public msg_DeleteAttachment As String = "Delete attachment"
    ''' <summary>
    ''' Ends with a space so the attachment name follows; msg_MissingAttachment is a lower-case word
    ''' meant to be appended to an attachment entry.
    ''' </summary>
    Public msg_DoYouWantToDeleteTheAttachment As String = "Do you want to delete the attachment "
    Public msg_MissingAttachment As String = "missing"

    Public msg_UnableToAttachTheFile As String = "Unable to attach the file."
    Public msg_TheMaximumSizeLimitForMessagesThatCanBeSentIsOneAndAHalfMB As String = "The maximum size of e-mail messages that can be sent by Pronto Email Client is 1.5 megabytes."
    ''' <summary>
    ''' Ends with a space so the size value follows, which msg_KiloBytes or msg_KiloBytesSymbol can
    ''' then label.
    ''' </summary>
    Public msg_TheAttachmentFileSizeInKBIs As String = "The size in kilobytes of the file you want to attach is "
    Public msg_NotEnoughAvailableSpaceOnTheStorageMediaForSavingTheAttachmentFile As String = "Not enough available space on the storage media for saving the attachment file."
    Public msg_FileSaved As String = "File saved"
    Public msg_FilesSaved As String = "Files saved"
    Public msg_PhysicalAttachmentDeleteOperationFailed As String = "Physical attachment delete operation failed."
    Public msg_PhysicalAttachmentAddOperationFailed As String = "Physical attachment add operation failed."
    Public msg_FailedToDecodeTheMessageBody As String = "Failed to decode the message body. Original content is presented below."
    Public msg_FileAlreadyExistsOverwriteIt As String = "File already exists, do you want to overwrite it?"
    Public msg_ThisFileFormatCannotBeOpenDirectly As String = "This file format cannot be open directly. Please save it and open it via the file manager."
    ''' <summary>
    ''' The 32000-character figure is literal text, like the size limits above.
    ''' </summary>
    Public msg_MessageBodyIsTruncatedBecauseItExcedesCharacters As String = "The message body is truncated because it exceeds 32000 characters."

    Public msg_Subject As String = "Subject"
    Public msg_Date As String = "Date"

    ''' <summary>
    ''' Start with a space to be appended to an account name, like msg_Default.
    ''' </summary>
    Public msg_POP As String = " (POP)"
    Public msg_IMAP As String = " (IMAP)"
    Public msg_IMAPOperation As String = "IMAP operation"

    Public msg_PleaseWait As String = "Please wait!"
    Public msg_DownloadingMessage As String = "Downloading message..."
    Public msg_DownloadingMessagesListForTheFolder As String = "Downloading messages list from the folder"
    Public msg_DownloadingTheImapFoldersList As String = "Downloading the IMAP folders list"
    Public msg_LoadMoreMessages As String = "Load more messages..."
    Public msg_LoadingMoreMessages As String = "Loading more messages..."

    Public msg_AuthenticationFailedCheckTheIMAPAccountSettings As String = "Authentication failed. Check the IMAP account settings"
    Public msg_UnknownHostCheckTheInternetConnectionAndTheIMAPServerAddress As String = "Unknown host. Check the Internet connection and the IMAP server address"
    Public msg_UnableToDownloadMessagesInfo As String = "Unable to download the message(s) info"
    Public msg_UnableToDownloadTheMessage As String = "Unable to download the message"
    Public msg_UnableToAddMessages As String = "Unable to add message(s)"
    Public msg_UnableToCopyMessages As String = "Unable to copy message(s)"
    Public msg_UnableToMoveMessages As String = "Unable to move message(s)"
    Public msg_UnableToDeleteMessages As String = "Unable to delete message(s)"

    Public msg_UnableToFetchIMAPFoldersList As String = "Unable to fetch IMAP folders list"
    Public msg_SomeOfTheIMAPFoldersAreNotAvailable As String = "Some of the IMAP folders are not available"
    Public msg_CopyMessages As String = "Copy IMAP message(s)"
    Public msg_MoveMessages As String = "Move IMAP message(s)"
    Public msg_DeleteMessages As String = "Delete IMAP message(s)"

    Public msg_NoPOP3OrIMAPAccountsDefinedOrEnabled As String = "No POP3 or IMAP accounts defined or enabled"

    Public msg_CreatingIMAPFolder As String = "Creating IMAP folder"
    Public msg_DeletingIMAPFolder As String = "Deleting IMAP folder"
    Public msg_RenamingIMAPFolder As String = "Renaming IMAP folder"

    ''' <summary>
    ''' Lower-case words meant to sit after a number in a folder count.
    ''' </summary>
    Public msg_TotalMessages As String = "total"
    Public msg_LoadedMessages As String = "loaded"
    Public msg_PleaseSetTheIMAPFoldersWhereToSaveTheSentDraftAndDeletedMessages As String = "Please set the IMAP folders where to save the received, sent, draft and deleted messages"

    Public msg_NotEnoughAvailableMemory As String = "Not enough available memory"
    Public msg_UploadingMessageInTheDraftsFolder As String = "Uploading message in the drafts folder"

    Public msg_PleaseEnterTheUserName As String = "Please enter the user name"

    Public msg_LocalFolders As String = "Local folders"

    Public msg_ThisSettingsAreAvailableOnlyAfterYouSaveTheAccountsList As String = "This settings are available only after you save the accounts list."

    Public msg_OperationNotPermitted As String = "Operation not permitted"
    Public msg_OperationCompleted As String = "Operation completed"
    Public msg_Converting As String = "Converting"
    Public msg_Converted As String = "converted"

    ''' <summary>
    ''' Long yes/no question offering to convert messages in the old storage format; msg_Converting
    ''' and msg_Converted above are the matching short progress words.
    ''' </summary>
    Public msg_YouHaveEmailMessagesStoredOnProntoDeviceInTheOldFormat_ThisMessagesNeedToBeConvertedInOrderToViewThemWithThisVersionOfEmailClient_DoYouWishToConvertThem As String = "You have email messages stored on the Pronto device in the old format, this messages need to be converted in order to view them with this version of Email Client. Do you wish to convert this email messages ?"
    Public msg_ConvertingTheEmailMessagesFromTheOldFormat As String = "Converting the local email messages from the old format."
    Public msg_NoIMAPFoldersAvailableForThisAccount As String = "No IMAP folders available for this account."


    ''' <summary>
    ''' Units come as a word and a symbol, so a size can be shown spelled out or abbreviated.
    ''' </summary>
    Public msg_KiloBytes As String = "kilobytes"
    Public msg_KiloBytesSymbol As String = "KB"
    Public msg_MegaBytes As String = "megabytes"
    Public msg_MegaBytesSymbol As String = "MB"

    Public msg_AnAccountIsAlreadyDefinedForTheProvidedEmailAddress As String = "An account is already defined for the provided email address"
    Public msg_NotEnoughAvailableSpaceOnTheStorageMedia As String = "Not enough available space on the storage media."
    Public msg_YouCannotAsignTheSameFolderForTwoLocations As String = "You cannot assign the same folder for two locations"
    Public msg_NoInternetConnectionAvailable As String = "No Internet connection available"
    Public msg_CreatingDefaultMailboxes As String = "Creating default mailboxes."
    Public msg_MessageWasSavedInTheLocalDraftsFolder As String = "The message was saved in the local drafts folder."
    ''' <summary>
    ''' The limit of 1000 messages per folder is literal text here as well.
    ''' </summary>
    Public msg_TheMaximumLimitOf1000MessagesPerFolderIsAlreadyExceededOrWillBeExceededAfterThisOperation As String = "The maximum limit of 1000 messages per folder is already exceeded or it will be exceeded after this operation."
    Public msg_PleaseCheckTheAttachmentsList As String = "Please check the attachments list."

    Public msg_Error_ApplicationCannotStart_PleseCheckTheStorageMedia As String = "Error: Application cannot start. Please check the storage media."
    Public msg_Error_NotAValidFolderName As String = "Error: Not a valid folder name"
    Public msg_OperationInProgress As String = "Operation in progress."
    ''' <summary>
    ''' These two sentences stop without a value or period; the caller appends the size, for example
    ''' with msg_MegaBytesSymbol.
    ''' </summary>
    Public msg_MessageExceedsTheMaximumSizeOf As String = "The maximum size of an e-mail message that can be handled by Pronto Email Client is"
    Public msg_AttachmentsExceedTheMaximumSizeOf As String = "The total size of the attachments contained in a new e-mail message is"
    ''' <summary>
    ''' Starts in lower case without a number; the count goes in front, giving "3 corrupted messages
    ''' were found and deleted."
    ''' </summary>
    Public msg_NCorruptedMessagesWereFoundAndWereDeleted As String = "corrupted messages were found and deleted."

    Public msg_LocalFoldersWillBeUsedForTheDraftsAndSentEmailMessages As String = "Local folders will be used for the drafts and sent email messages."
    Public msg_NoValidDestinationFoldersAvailable As String = "No valid destination folders found."

    ''' <summary>
    ''' Composite format string for String.Format: {0} is the match count and {1} the folder name,
    ''' so 7 and "Inbox" give "7 messages found in folder Inbox that are matching your criteria."
    ''' Passing fewer than two arguments throws FormatException.
    ''' </summary>
    Public msg_NMessagesFound As String = "{0} messages found in folder {1} that are matching your criteria."
    ''' <summary>
    ''' Lower-case flag letter in the same style as the status letters above.
    ''' </summary>
    Public msg_SearchResultLetter As String = "s"
    Public msg_SearchResult As String = "Search result"

    Public msg_InvalidDate As String = "Invalid date format"
    Public msg_SearchOperationFailed As String = "Search operation failed."

    Public msg_TheStorageMediaIsNotAvailable As String = "The storage media is not available."

    Public msg_DoYouWantToCloseTheMessageWithoutSavingIt As String = "Do you want to close the message without saving it ?"

    Public msg_AuthenticationFailedCheckTheAccountSettings As String = "Authentication failed. Check the account settings"
    Public msg_UnknownHostCheckTheInternetConnectionAndTheServerAddress As String = "Unknown host. Check the Internet connection and the server address"
    Public msg_OperationNotPermittedForIncompleteEmailMessages As String = "Operation not permitted for incomplete messages."

    ''' <summary>
    ''' Search criterion keywords kept as bare upper-case tokens with no padding; ON, BEFORE and
    ''' AFTER name date criteria, and msg_InvalidDate covers a badly formed date.
    ''' </summary>
    Public search_FROM As String = "FROM"
    Public search_TO As String = "TO"
    Public search_CC As String = "CC"
    Public search_SUBJECT As String = "SUBJECT"
    Public search_ON_DATE As String = "ON"
    Public search_BEFORE_DATE As String = "BEFORE"
    Public search_AFTER_DATE As String = "AFTER"

    Public msg_PleaseEnterThePassword As String = "Please enter the password"

#Region "DirectMailClient Strings"

	''' <summary>
	''' Failure texts for transfer problems: connection, unreadable stored message, data not
	''' accepted, invalid sender, invalid recipient and failed login. Each is a complete sentence
	''' that names its own remedy.
	''' </summary>
	Public msg_CommuncationFailure As String = "Communcation failure, check Internet connection and try again."
	Public msg_ErrorReadingEmailData_EmailMessageMightBeCorrupted As String = "Email data is not available. Message might be corrupted."
	Public msg_ErrorSendingEmailData As String = "Email data could not be sent. The storage space on the server might not be enough."
	Public msg_SenderAddressIsNotVaild As String = "Sender address is not valid. Check the email address of the account."
	Public msg_AtLeastOneRecipientAddressIsNotVaild As String = "At least one recipient address is not valid. Open email and check recipients."
	Public msg_AuthenticationFailed_UsernameOrPasswordAreInvalid As String = "Authentication failed. The username or the password is invalid."

#End Region

#Region "DirectMailClient Downloader"

    Public msg_TheContentsOfTheMessageWasNotDownloadAsItExceededTheDefinedMessageSizeLimit As String = "The message was not download as it exceeded the defined message size limit."
    ''' <summary>
    ''' {0} is the account and {1} the attachment size; "MB" is already in the text, so the argument
    ''' should be a bare number.
    ''' </summary>
    Public msg_TheMessageSizeLimitSetForAccountXIsDependentOfTheAttachmentsSizeYMB As String = "The message size limit set for account {0} is dependent of the attachments size {1}MB"

    ''' <summary>
    ''' Three placeholders: {0} account, {1} allowed MB, {2} actual MB. Account "home" with 2 and 3
    ''' reads "...for account home is 2MB. This ... contains 3MB of attachments." The next text
    ''' reports the total after adding the file being attached.
    ''' </summary>
    Public msg_TheTotalSizeOfAttachmentsAllowedForAccountIsXMB_ThisMessageContainsXMBOfAttachments As String = "Error! The total size of the attachments allowed for account {0} is {1}MB. This mesasge contains {2}MB of attachments."
    Public msg_TheTotalSizeOfAttachmentsAllowedForAccountIsXMB_WithThisFileTheAttachmentsSizeIs As String = "The total size of the attachments allowed for account {0} is {1}MB. With this file the attachments size is {2}MB."

#End Region

End Class
