' Shared helpers for a mail client: debug output to the device's serial debug channel, registered
' window-message ids, error and operation codes, rewriting of .eml files to drop Bcc headers, name
' sanitising, disk and RAM checks, IMAP modified UTF-7 and date formatting, a connectivity probe,
' XML persistence of IMAP data and time-zone bias calculations. The UWM_ fields are shared state
' that RegisterCustomWindowsMessages must fill before anything posts or compares them. A queued
' message runs through ReadAddressesAndRemoveBCCFromEmlFile, which calls ReadHeaderData,
' ReadAddressesAndReplaceBCCFromHeaderData (using SplitByLine) and ExtractAddressesFromEmailLine
' in that order. Bias output flows from BiasAsHMString through TotalBias and IsDST down to
' TransitionDate, and HasInternetConnection chains PingSite and CheckSiteResponse.
Imports System.Collections.Generic
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports OpenNETCF.Net.NetworkInformation

<CLSCompliant(False)>
Public Module util

    ''' <summary>
    ''' NKDbgPrintfW treats its argument as a printf-style format string, so both wrappers below
    ''' double every '%': "50% done" is sent as "50%% done" and prints as "50% done" instead of
    ''' being read as a format specifier.
    ''' </summary>
    <DllImport("coredll.dll", EntryPoint:="NKDbgPrintfW", SetLastError:=True)>
    Private Sub NKDbgPrintfW(ByVal str As String)
    End Sub

    Public Sub SerialDebugWrite(ByVal value As String)
        NKDbgPrintfW(value.Replace("%", "%%"))
    End Sub

    Public Sub SerialDebugWriteLine(ByVal value As String)
        ' The CRLF is added before escaping, so the whole line goes out in one call and ends with
        ' a line break.
        NKDbgPrintfW((value & vbCrLf).Replace("%", "%%"))
    End Sub

    ''' <summary>
    ''' WM_SETTEXT and WM_COPYDATA are the fixed Win32 message numbers; unlike the UWM_ fields below
    ''' they need no registration.
    ''' </summary>
    Public Const WM_SETTEXT As Integer = &HC
    Public Const WM_COPYDATA As Integer = &H4A

    ''' <summary>
    ''' Every UWM_ field stays 0 until RegisterCustomWindowsMessages runs, so a comparison against
    ''' one of them before that call is a comparison against 0.
    ''' </summary>
    Public UWM_MA_EXITED As Integer
    Public UWM_MA_STARTED As Integer
    Public UWM_MA_SHOULD_CLOSE As Integer
    Public UWM_MA_SERVER_HWND As Integer
    Public UWM_MA_OPERATION_STOP As Integer

    Public UWM_MC_CONVERSION_STARTED As Integer
    Public UWM_MC_CONVERSION_COMPLETED As Integer
    Public UWM_MC_CONVERSION_ERROR As Integer
    Public UWM_MC_CONVERSION_PROGRESS As Integer

    Public UWM_MA_POP_SERVER_CONNECTED As Integer
    Public UWM_MA_POP_DOWNLOAD_PROGRESS As Integer
    Public UWM_MA_POP_DOWNLOAD_COMPLETE As Integer
    Public UWM_MA_POP_ERROR As Integer

    Public UWM_MA_IMAP_SERVER_CONNECTED As Integer
    Public UWM_MA_IMAP_ERROR As Integer

    Public UWM_MA_SMTP_SENDING_MESSAGE As Integer
    Public UWM_MA_SMTP_MESSAGE_SENT As Integer
    Public UWM_MA_SMTP_SERVER_CONNECTED As Integer
    Public UWM_MA_SMTP_SEND_PROGRESS As Integer
    Public UWM_MA_SMTP_SEND_COMPLETE As Integer
    Public UWM_MA_SMTP_ERROR As Integer
    Public UWM_MA_LOCAL_ERROR As Integer

    Public UWM_MA_PROCESS_MESSAGES As Integer

    Public Const P2PQUEUENAME As String = "maP2PDQ"
    Public Const IMAP As String = "_IMAP"

    ''' <summary>
    ''' Apart from NO_ERROR each code is ERR_START_VALUE plus an index, so the codes run from 50001
    ''' (DATA_UNAVAILABLE) to 50039 (OPERATION_STOP) in declaration order.
    ''' </summary>
    Private Const ERR_START_VALUE As Integer = 50000
    Public Enum eMailClientErrors As Integer
        NO_ERROR = 0
        DATA_UNAVAILABLE = ERR_START_VALUE + 1
        BAD_OPERATION = ERR_START_VALUE + 2
        BAD_ACCOUNT = ERR_START_VALUE + 3
        UNABLE_TO_START_QUEUE = ERR_START_VALUE + 4
        UNABLE_TO_START_MAILAGENT = ERR_START_VALUE + 5
        QUEUE_FAILED = ERR_START_VALUE + 6
        CONNECT_FAILED = ERR_START_VALUE + 7
        DISCONNECT_FAILED = ERR_START_VALUE + 8
        AUTHENTICATION_FAILED = ERR_START_VALUE + 9
        MAILBOX_UNAVAILABLE = ERR_START_VALUE + 10
        CONNECTION_LOST = ERR_START_VALUE + 11
        OPERATION_FAILED = ERR_START_VALUE + 12
        NOT_ENOUGH_LOCAL_STORAGE = ERR_START_VALUE + 13
        OUT_OF_MEMORY = ERR_START_VALUE + 14
        FILE_ALREADY_EXISTS = ERR_START_VALUE + 15
        OPERATION_MANUALLY_CANCELED = ERR_START_VALUE + 16
        NO_INTERNET_CONNECTION = ERR_START_VALUE + 17
        COMMUNICATION_FAILURE = ERR_START_VALUE + 18
        ERROR_RECEIVING_EMAILS = ERR_START_VALUE + 19
        MESSAGE_EXCEEDS_THE_LIMIT = ERR_START_VALUE + 20
        APPENDING_MESSAGE_TO_FOLDER_FAILED = ERR_START_VALUE + 21
        COPYING_MESSAGES_FAILED = ERR_START_VALUE + 22
        MOVING_MESSAGES_FAILED = ERR_START_VALUE + 23
        DELETING_MESSAGES_FAILED = ERR_START_VALUE + 24
        FETCHING_FOLDERS_LIST_FAILED = ERR_START_VALUE + 25
        FETCHING_FOLDERS_LIST_PARTIALY_RECEIVED = ERR_START_VALUE + 26
        FETCHING_MESSAGE_INFO_FAILED = ERR_START_VALUE + 27
        FETCHING_COMPLETE_MESSAGE_FAILED = ERR_START_VALUE + 28
        CREATING_FOLDER_FAILED = ERR_START_VALUE + 29
        CREATING_DEFAULT_FOLDERS_FAILED = ERR_START_VALUE + 30
        RENAMING_FOLDER_FAILED = ERR_START_VALUE + 31
        DELETING_FOLDER_FAILED = ERR_START_VALUE + 32
        SEARCHING_FOR_MESSAGES_FAILED = ERR_START_VALUE + 33
        SETTINGS_MESSAGE_FLAGS = ERR_START_VALUE + 34
        SENDING_EMAIL_DATA_FAILED = ERR_START_VALUE + 35
        MAIL_FROM_INVALID = ERR_START_VALUE + 36
        RCPT_TO_INVALID = ERR_START_VALUE + 37
        BAD_USERNAME_OR_PASSWORD = ERR_START_VALUE + 38
        OPERATION_STOP = ERR_START_VALUE + 39
    End Enum

    'constants for the email lines split
    Public Const MESSAGE_ID_HEADER As String = "Message-ID: "
    ''' <summary>
    ''' ReadAddressesAndReplaceBCCFromHeaderData searches for these prefixes case-insensitively
    ''' anywhere in a header line, and the trailing space is part of each pattern.
    ''' </summary>
    Public Const DATE_HEADER As String = "Date: "
    Public Const FROM_HEADER As String = "From: "
    Public Const TO_HEADER As String = "To: "
    ''' <summary>
    ''' CC_HEADER is contained in BCC_HEADER, so a search for it also hits Bcc lines; that is why
    ''' BCC_HEADER has to be tested first.
    ''' </summary>
    Public Const CC_HEADER As String = "CC: "
    Public Const BCC_HEADER As String = "BCC: "
    Public Const SUBJECT_HEADER As String = "Subject: "
    Public Const X_MAILER_HEADER As String = "X-Mailer: "

    ''' <summary>
    ''' Powers of two, so ONE_MB_IN_BYTES is 1048576 and ONE_KB_IN_BYTES 1024.
    ''' </summary>
    Public Const ONE_MB_IN_BYTES As Integer = 1024 * 1024
    Public Const ONE_KB_IN_BYTES As Integer = 1024

    ''' <summary>
    ''' Tracks which address header the previous line opened, so continuation lines without ": " are
    ''' added to that header's text; FormField is the state for the From header.
    ''' </summary>
    Public Enum ExtractState As Byte
        None = 0
        FormField = 1
        ToField = 2
        CCField = 3
        BCCField = 4
    End Enum

    Public Enum eMailOperationMode
        SMTP
        POP
        IMAP
        LOCAL
        [STATUS]
    End Enum

    Public Enum eSMTPOperations
        SEND_LOCAL_MESSAGE
        SEND_IMAP_MESSAGE
    End Enum

    Public Enum eIMAPOperations
        LIST_MAILBOXES
        FETCH_FIRST_MESSAGES_INFO
        FETCH_MESSAGE_TEXT
        FETCH_MESSAGE_ATTACHMENT
        FETCH_COMPLETE_ENCODED_MESSAGE
        APPEND_TO_FOLDER
        DELETE_MESSAGE
        COPY_MESSAGE
        MOVE_MESSAGE
        CREATE_FOLDER
        DELETE_FOLDER
        RENAME_FOLDER
        FETCH_MORE_MESSAGES_INFO
        FETCH_EXISTING_MESSAGES_INFO
        CREATE_DEFAULT_MAILBOXES
        SEARCH_IN_FOLDER
        SET_MESSAGE_FLAGS
        FETCH_UNSEEN_MESSAGES_INFO
    End Enum

    Public Enum eLOCALOperations
        CONVERT_MESSAGES
        COPY_CURRENT_MESSAGE
        COPY_ALL_MESSAGES
        MOVE_CURRENT_MESSAGE
        MOVE_ALL_MESSAGES
        DELETE_CURRENT_MESSAGE
        DELETE_ALL_MESSAGES
        ENCODE_MESSAGE
        DECODE_MESSAGE
        SAVE_ATTACHMENT
        SAVE_ALL_ATTACHMENTS
    End Enum

    Public Enum eUSEROperations
        NONE
        OPEN
        REPLY
        [REPLY_TO_ALL]
        [REPLY_ONLY_TO_SENDER]
        FORWARD
    End Enum

    ''' <summary>
    ''' Tags the sender of a WM_COPYDATA in WParam: the receiver reads an IMAPFolderInfoStruct for 1.
    ''' </summary>
    Public Enum eMyMailClient
        Pronto = 1
    End Enum

    Public Enum eMessageFormats
        TXT
        RTF
        HTML
        MULTIPART
    End Enum

    ''' <summary>
    ''' LPTR asks for fixed, zero-filled memory. bufsize is 102400 bytes, which IsRamFree counts as
    ''' 100 KB per chunk.
    ''' </summary>
    Private Const LMEM_FIXED As Integer = &H0
    Private Const LMEM_MOVEABLE As Integer = &H2
    Private Const LMEM_ZEROINIT As Integer = &H40
    Private Const LPTR As Integer = (LMEM_FIXED Or LMEM_ZEROINIT)
    Private Const bufsize As Integer = 1024 * 100    ' Allocate 100KB chunks

    ''' <summary>
    ''' LocalAlloc gives IntPtr.Zero when the allocation fails, and IsRamFree uses that as its stop
    ''' signal.
    ''' </summary>
    Private Declare Function LocalAlloc Lib "CoreDLL.DLL" Alias "LocalAlloc" (ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
    Private Declare Function LocalFree Lib "CoreDLL.DLL" Alias "LocalFree" (ByVal hMem As IntPtr) As IntPtr

    ''' <summary>
    ''' RegisterWindowMessage gives the same id for the same string in every process of the session,
    ''' which is how the separately running processes agree on the UWM_ numbers.
    ''' </summary>
    Public Declare Function RegisterWindowMessage Lib "coredll" Alias "RegisterWindowMessage" (ByVal MessageName As String) As Integer

    Public Const EC_LOC_XML_FILE_NAME As String = "EmailClientLoc.xml"
    Public Const ACCOUNTS_DATA_AND_SETTINGS_FILE_NAME As String = "EmailAccountsDataAndSettings.xml"
    Public Const EC_MAIL_FOLDERS_DESCRIPTION_DATA As String = "EmailClientMailFoldersDescriptionData.xml"
    Public Const EC_NAME_COUNTER As String = "EmailNameCounter.xml"
    Public Const EC_ATTACHMENTS_REFERENCES As String = "AttachmentsReferences.xml"

    ''' <summary>
    ''' Built anew on each read by combining Pronto.Strings.Pathes.User with the fixed file name, so
    ''' it follows any change to that folder.
    ''' </summary>
    Public ReadOnly Property EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH() As String
        Get
            Return System.IO.Path.Combine(Pronto.Strings.Pathes.User, ACCOUNTS_DATA_AND_SETTINGS_FILE_NAME)
        End Get
    End Property

    ''' <summary>
    ''' Same combination as above, using EC_APP_SETTINGS_FILE_NAME_WITHOUT_PATH, which is declared
    ''' further down.
    ''' </summary>
    Public ReadOnly Property EC_APP_SETTINGS_FILE_NAME_WITH_PATH() As String
        Get
            Return System.IO.Path.Combine(Pronto.Strings.Pathes.User, EC_APP_SETTINGS_FILE_NAME_WITHOUT_PATH)
        End Get
    End Property

    Public Const EC_DATA_ROOT_FOLDER_NAME As String = "Mail"

    Public Const EC_IMAP_PARTIAL_FILENAME As String = "IMAPFOLDERSFOR_"
    ''' <summary>
    ''' Starts with a backslash, so it names a file at the root of the file system rather than one
    ''' under the user folder; CreateMarkedMessageInfoFile writes to it as it stands.
    ''' </summary>
    Public Const EC_IMAP_MARKED_MESSAGES_LIST_FILENAME_AND_PATH As String = "\MarkedMessagesList.xml"
    Public Const EC_APP_SETTINGS_FILE_NAME_WITHOUT_PATH As String = "EmailClientAppSettings.xml"

    ''' <summary>
    ''' Fills every UWM_ field from a fixed name. It must run in each process before those fields
    ''' are used, and calling it again simply gets the same ids back.
    ''' </summary>
    Public Sub RegisterCustomWindowsMessages()
        UWM_MA_STARTED = RegisterWindowMessage("MAILAGENT_STARTED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_EXITED = RegisterWindowMessage("MAILAGENT_EXITED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SHOULD_CLOSE = RegisterWindowMessage("MAILAGENT_SHOULD_CLOSE_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SERVER_HWND = RegisterWindowMessage("MAILAGENT_HWND_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_OPERATION_STOP = RegisterWindowMessage("MAILAGENT_OPERATION_STOP_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")

        UWM_MC_CONVERSION_STARTED = RegisterWindowMessage("CONVERSION_STARTED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MC_CONVERSION_COMPLETED = RegisterWindowMessage("CONVERSION_COMPLETED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MC_CONVERSION_PROGRESS = RegisterWindowMessage("CONVERSION_PROGRESS_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MC_CONVERSION_ERROR = RegisterWindowMessage("CONVERSION_ERROR_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")

        UWM_MA_POP_SERVER_CONNECTED = RegisterWindowMessage("MAILAGENT_POP_SERVER_CONNECTED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_POP_DOWNLOAD_PROGRESS = RegisterWindowMessage("MAILAGENT_POP_DOWNLOAD_PROGRESS_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_POP_DOWNLOAD_COMPLETE = RegisterWindowMessage("MAILAGENT_POP_DOWNLOAD_COMPLETE_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_POP_ERROR = RegisterWindowMessage("MAILAGENT_POP_ERROR_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")

        UWM_MA_IMAP_SERVER_CONNECTED = RegisterWindowMessage("MAILAGENT_IMAP_SERVER_CONNECTED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_IMAP_ERROR = RegisterWindowMessage("MAILAGENT_IMAP_ERROR_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")

        UWM_MA_SMTP_SERVER_CONNECTED = RegisterWindowMessage("MAILAGENT_SMTP_SERVER_CONNECTED_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SMTP_SEND_PROGRESS = RegisterWindowMessage("MAILAGENT_SMTP_SEND_PROGRESS_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SMTP_SEND_COMPLETE = RegisterWindowMessage("MAILAGENT_SMTP_SEND_COMPLETE_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SMTP_ERROR = RegisterWindowMessage("MAILAGENT_SMTP_ERROR_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SMTP_SENDING_MESSAGE = RegisterWindowMessage("MAILAGENT_SMTP_SENDING_MESSAGE_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_SMTP_MESSAGE_SENT = RegisterWindowMessage("MAILAGENT_SMTP_MESSAGE_SENT_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")

        UWM_MA_LOCAL_ERROR = RegisterWindowMessage("MAILAGENT_LOCAL_ERROR_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
        UWM_MA_PROCESS_MESSAGES = RegisterWindowMessage("MAILAGENT_PROCESS_MESSAGES_{1C9E8A1E-652B-49c6-83EA-D2F12F474867}")
    End Sub

    ''' <summary>
    ''' Turns one header value into Evvelio addresses. It gives Nothing for a null or empty line or
    ''' when DecodingAndEncodingHelper.SplitEmailLine gives Nothing; otherwise each parsed address
    ''' is split at its first '@' into a mailbox name and a host.
    ''' </summary>
    Private Function ExtractAddressesFromEmailLine(ByVal emailLine As String) As Evvelio.Net.Mail.AddressCollection
        If String.IsNullOrEmpty(emailLine) Then Return Nothing
        Dim returnAddresses As New Evvelio.Net.Mail.AddressCollection
        Dim addressesList As List(Of clsEmailAddress) = DecodingAndEncodingHelper.SplitEmailLine(emailLine)
        If addressesList Is Nothing Then Return Nothing
        For Each address As clsEmailAddress In addressesList
            Dim tempAddress As New Evvelio.Net.Mail.Address()
            tempAddress.MailboxName = address.EmailAddress.Substring(0, address.EmailAddress.IndexOf("@"))
            tempAddress.Host = address.EmailAddress.Substring(address.EmailAddress.IndexOf("@") + 1)
            returnAddresses.Add(tempAddress)
        Next
        Return returnAddresses
    End Function

    ''' <summary>
    ''' Gathers the addresses of several header values into one collection, skipping values that
    ''' give Nothing; an empty array gives an empty collection, never Nothing.
    ''' </summary>
    Private Function ExtractAddressesFromEmailLines(ByVal emailLines() As String) As Evvelio.Net.Mail.AddressCollection
        Dim returnAddresses As New Evvelio.Net.Mail.AddressCollection

        For Each emailLine As String In emailLines
            Dim tempCollection As Evvelio.Net.Mail.AddressCollection = ExtractAddressesFromEmailLine(emailLine)
            If Not tempCollection Is Nothing Then returnAddresses.AddRange(tempCollection)
        Next
        Return returnAddresses
    End Function

    ''' <summary>
    ''' Reads the file in 4096-character blocks until a blank line (CRLF CRLF) has been seen and
    ''' returns the text before it. It gives Nothing if the file cannot be opened or read, if no
    ''' blank line exists, or if the file starts with one.
    ''' </summary>
    Private Function ReadHeaderData(ByVal emlFileWithPath As String) As String
        Dim sbHeaderData As New StringBuilder
        Dim sReadData As String = Nothing
        Dim oReader As StreamReader = Nothing
        Dim oFileStream As FileStream = Nothing

        Try
            oFileStream = New FileStream(emlFileWithPath, FileMode.Open)
            oReader = New StreamReader(oFileStream, Encoding.Default)

            Dim cBuffer(4095) As Char
            Dim iCharsReaded As Integer = 0
            Dim lEndOfHeaderFound As Boolean = False

            iCharsReaded = 0
            While Not oReader.EndOfStream
                iCharsReaded = oReader.ReadBlock(cBuffer, 0, cBuffer.Length)
                sbHeaderData.Append(cBuffer, 0, iCharsReaded)

                ' The test runs over the whole accumulated text, not just the newest block, so a
                ' CRLF CRLF split across two blocks is still found.
                If sbHeaderData.ToString.Contains(ControlChars.CrLf & ControlChars.CrLf) Then
                    lEndOfHeaderFound = True
                    Exit While
                End If
            End While

            ' The position is where the blank line starts, so the returned header ends with its
            ' last header line and no trailing CRLF. With "A: 1\r\nB: 2\r\n\r\nbody" the position
            ' is 10 and the result is "A: 1\r\nB: 2".
            Dim iHeaderEndPosition As Integer = sbHeaderData.ToString.IndexOf(ControlChars.CrLf & ControlChars.CrLf)
            If iHeaderEndPosition > 0 AndAlso
                    sbHeaderData.Length > iHeaderEndPosition Then
                sReadData = sbHeaderData.ToString.Substring(0, iHeaderEndPosition)
            End If
        Catch ex As Exception
        End Try

        ' Reader and stream are closed in separate Try blocks, so a failure in one close does not
        ' skip the other; closing the reader already closes the stream, so the second close does
        ' nothing harmful.
        Try
            If oReader IsNot Nothing Then oReader.Close()
        Catch ex As Exception
        End Try

        Try
            If oFileStream IsNot Nothing Then oFileStream.Close()
        Catch ex As Exception
        End Try

        Return sReadData
    End Function

    ''' <summary>
    ''' Splits only on CRLF and keeps the CRLF at the end of each piece; a lone LF does not split.
    ''' "A\r\nB\nC" gives {"A\r\n", "B\nC"}, and joining the pieces gives back the exact input.
    ''' </summary>
    Private Function SplitByLine(ByVal stringToSplit As String) As String()
        Dim resultList As New List(Of String)
        Dim tempString As New StringBuilder
        For i As Integer = 0 To stringToSplit.Length - 1
            tempString.Append(stringToSplit.Chars(i))
            If stringToSplit.Chars(i) = vbLf AndAlso i - 1 >= 0 AndAlso stringToSplit.Chars(i - 1) = vbCr Then
                resultList.Add(tempString.ToString)
                tempString = New StringBuilder
            End If
        Next
        If tempString.Length > 0 Then resultList.Add(tempString.ToString)
        Return resultList.ToArray
    End Function

    ''' <summary>
    ''' Walks the header lines as a small state machine: From, To, Bcc and Cc lines start capturing
    ''' their value, other "name: value" lines stop capturing, and lines without ": " are
    ''' continuations of the current field. It rebuilds the header without the Bcc field and reports
    ''' failure unless a header, a From value and a To value were all found.
    ''' </summary>
    Private Function ReadAddressesAndReplaceBCCFromHeaderData(ByRef header As String, ByRef fromLine As String, ByRef toLine As String, ByRef ccLine As String, ByRef bccLine As String) As eMailClientErrors
        Dim returnHeader As New StringBuilder
        Dim tempFromLine As New StringBuilder
        Dim tempToLine As New StringBuilder
        Dim tempCCLine As New StringBuilder
        Dim tempBCCLine As New StringBuilder
        Dim currentState As ExtractState = ExtractState.None

        Dim headerLines() As String = SplitByLine(header)

        For iIndex As Integer = 0 To headerLines.Length - 1
            ' The order of tests matters: Bcc comes before Cc because "BCC: " contains "CC: ", so
            ' with the tests swapped a Bcc line would be captured as Cc and kept in the header.
            If headerLines(iIndex).IndexOf(FROM_HEADER, StringComparison.OrdinalIgnoreCase) > -1 Then
                currentState = ExtractState.FormField
                tempFromLine.AppendLine(headerLines(iIndex).Substring(headerLines(iIndex).IndexOf(FROM_HEADER, StringComparison.OrdinalIgnoreCase) + FROM_HEADER.Length))
            ElseIf headerLines(iIndex).IndexOf(TO_HEADER, StringComparison.OrdinalIgnoreCase) > -1 Then
                currentState = ExtractState.ToField
                tempToLine.AppendLine(headerLines(iIndex).Substring(headerLines(iIndex).IndexOf(TO_HEADER, StringComparison.OrdinalIgnoreCase) + TO_HEADER.Length))
            ElseIf headerLines(iIndex).IndexOf(BCC_HEADER, StringComparison.OrdinalIgnoreCase) > -1 Then
                currentState = ExtractState.BCCField
                tempBCCLine.AppendLine(headerLines(iIndex).Substring(headerLines(iIndex).IndexOf(BCC_HEADER, StringComparison.OrdinalIgnoreCase) + BCC_HEADER.Length))
            ElseIf headerLines(iIndex).IndexOf(CC_HEADER, StringComparison.OrdinalIgnoreCase) > -1 Then
                currentState = ExtractState.CCField
                tempCCLine.AppendLine(headerLines(iIndex).Substring(headerLines(iIndex).IndexOf(CC_HEADER, StringComparison.OrdinalIgnoreCase) + CC_HEADER.Length))
            ElseIf headerLines(iIndex).IndexOf(": ") > -1 Then
                currentState = ExtractState.None
            Else
                Select Case currentState
                    Case ExtractState.FormField
                        tempFromLine.AppendLine(headerLines(iIndex))
                    Case ExtractState.ToField
                        tempToLine.AppendLine(headerLines(iIndex))
                    Case ExtractState.CCField
                        tempCCLine.AppendLine(headerLines(iIndex))
                    Case ExtractState.BCCField
                        tempBCCLine.AppendLine(headerLines(iIndex))
                End Select
            End If

            ' The state is updated before this test, so the "Bcc: " line and all its continuation
            ' lines are left out; the next line containing ": " resets the state to None and is
            ' kept again.
            If currentState <> ExtractState.BCCField Then returnHeader.Append(headerLines(iIndex))
        Next

        ' Each ByRef output is replaced only when something was collected, so a caller's value,
        ' such as the "" set by ReadAddressesAndRemoveBCCFromEmlFile, survives when that header is
        ' absent.
        If returnHeader.Length > 0 Then header = returnHeader.ToString
        If tempFromLine.Length > 0 Then fromLine = tempFromLine.ToString
        If tempToLine.Length > 0 Then toLine = tempToLine.ToString
        If tempCCLine.Length > 0 Then ccLine = tempCCLine.ToString
        If tempBCCLine.Length > 0 Then bccLine = tempBCCLine.ToString

        If returnHeader.Length > 0 AndAlso tempFromLine.Length > 0 AndAlso tempToLine.Length > 0 Then
            Return eMailClientErrors.NO_ERROR
        Else
            Return eMailClientErrors.OPERATION_FAILED
        End If
    End Function

    ''' <summary>
    ''' Rewrites the .eml file in place with its Bcc header removed and returns the sender and every
    ''' recipient, including Bcc ones, so the message can still be delivered to them.
    ''' sendToAddresses must already hold a collection, because addresses are added to it rather
    ''' than assigned. DATA_UNAVAILABLE means no header was found; OPERATION_FAILED means the header
    ''' lacked From or To or the rewrite failed.
    ''' </summary>
    Public Function ReadAddressesAndRemoveBCCFromEmlFile(ByVal emlFileName As String, ByVal emlFilePath As String, ByRef fromAddress As Evvelio.Net.Mail.Address, ByRef sendToAddresses As Evvelio.Net.Mail.AddressCollection) As eMailClientErrors
        Dim emlFileWithPath As String = emlFilePath & emlFileName
        ' Both paths are plain concatenations, so emlFilePath must already end with a separator.
        ' The temporary file gets a hyphen-free GUID name in the same folder, so the later move
        ' stays within one volume.
        Dim tempFileNameWithPath As String = emlFilePath & Guid.NewGuid.ToString("N")
        Dim initialHeader As String = ReadHeaderData(emlFileWithPath)

        If String.IsNullOrEmpty(initialHeader) Then Return eMailClientErrors.DATA_UNAVAILABLE
        ' Taken before the header is rewritten, so it marks where the original header text ended
        ' in the file.
        Dim headerEndedOn As Integer = initialHeader.Length
        Dim sFromLine As String = ""
        Dim sToLine As String = ""
        Dim sCCLine As String = ""
        Dim sBCCLine As String = ""
        Dim ereturnedMailClientResult As eMailClientErrors = ReadAddressesAndReplaceBCCFromHeaderData(initialHeader, sFromLine, sToLine, sCCLine, sBCCLine)
        If ereturnedMailClientResult <> eMailClientErrors.NO_ERROR Then Return ereturnedMailClientResult

        Try
            Dim oMainFileReader As StreamReader = Nothing
            Dim oTempFileWriter As StreamWriter = Nothing
            Dim oMainFileStream As FileStream = Nothing
            Dim oTempFileStream As FileStream = Nothing
            Dim cBuffer(65535) As Char
            Dim iCharsReaded As Integer = 0

            oMainFileStream = New FileStream(emlFileWithPath, FileMode.Open)
            ' Copying resumes right after the original header, so the copied rest starts with the
            ' CRLF CRLF that ReadHeaderData cut off. The rewritten header's last line therefore
            ' still gets its line break and the blank separator before the body.
            oMainFileStream.Position = headerEndedOn
            oMainFileReader = New StreamReader(oMainFileStream, Encoding.Default)
            oTempFileStream = New FileStream(tempFileNameWithPath, FileMode.Create)
            ' Encoding.Default without a byte-order mark (Mono's UTF-8 has one): the file must
            ' start with its first header line.
            oTempFileWriter = New StreamWriter(oTempFileStream, If(Encoding.Default.GetPreamble().Length > 0, New UTF8Encoding(False), Encoding.Default))

            'Add the header to the new file first
            oTempFileWriter.Write(initialHeader)
            oTempFileWriter.Flush()

            iCharsReaded = 0
            ' Copies the body in 65536-character blocks after the rewritten header.
            While Not oMainFileReader.EndOfStream
                iCharsReaded = oMainFileReader.ReadBlock(cBuffer, 0, cBuffer.Length)
                oTempFileWriter.Write(cBuffer, 0, iCharsReaded)
            End While
            oTempFileWriter.Flush()

            oTempFileWriter.Close()
            oTempFileWriter = Nothing
            oMainFileReader.Close()
            oMainFileReader = Nothing

            ' The original is deleted only after the whole copy has been written and closed; if
            ' anything before this throws, the original file stays as it was.
            File.Delete(emlFileWithPath)
            File.Move(tempFileNameWithPath, emlFileWithPath)
        Catch ex As Exception
            Return eMailClientErrors.OPERATION_FAILED
        End Try

        ' From keeps only its first address. To, Cc and Bcc are all appended to sendToAddresses,
        ' so a name appearing in several fields is appended once for each.
        Dim tempCollection As Evvelio.Net.Mail.AddressCollection
        tempCollection = New Evvelio.Net.Mail.AddressCollection()
        tempCollection = ExtractAddressesFromEmailLine(sFromLine)
        If Not tempCollection Is Nothing AndAlso tempCollection.Count > 0 Then fromAddress = tempCollection(0)
        tempCollection = ExtractAddressesFromEmailLine(sToLine)
        If Not tempCollection Is Nothing AndAlso tempCollection.Count > 0 Then sendToAddresses.AddRange(tempCollection)
        tempCollection = ExtractAddressesFromEmailLine(sCCLine)
        If Not tempCollection Is Nothing AndAlso tempCollection.Count > 0 Then sendToAddresses.AddRange(tempCollection)
        tempCollection = ExtractAddressesFromEmailLine(sBCCLine)
        If Not tempCollection Is Nothing AndAlso tempCollection.Count > 0 Then sendToAddresses.AddRange(tempCollection)
        Return eMailClientErrors.NO_ERROR
    End Function

    ''' <summary>
    ''' Keeps the text before the first '@' (or all of it when there is none) and removes '.', '-'
    ''' and '#'; "1a.2b-3#4@host" gives "1a2b34".
    ''' </summary>
    Public Function LegacyExtractTheUIDPartFromNetUID(ByVal completeNetUID As String) As String
        Dim indexOfAddress As Integer = completeNetUID.IndexOf("@"c)
        Dim returnedString As String = ""
        If indexOfAddress = -1 Then
            returnedString = completeNetUID
        Else
            returnedString = completeNetUID.Substring(0, indexOfAddress)
        End If
        returnedString = returnedString.Replace(".", "")
        returnedString = returnedString.Replace("-", "")
        returnedString = returnedString.Replace("#", "")
        Return returnedString
    End Function

    ''' <summary>
    ''' Drops every '@', '.', '_', '-', '#', '&lt;', '&gt;', '/' and '\' and keeps all other
    ''' characters; "&lt;a.b@c-d&gt;" gives "abcd". Null or empty input gives "".
    ''' </summary>
    Public Function ConvertStringToValidFileName(fileNameString As String) As String
        If String.IsNullOrEmpty(fileNameString) Then Return ""
        Dim correctFileName As New StringBuilder
        For Each character As Char In fileNameString
            Select Case character
                Case "@"c
                Case "."c
                Case "_"c
                Case "-"c
                Case "#"c
                Case "<"c
                Case ">"c
                Case "/"c
                Case "\"c
                Case Else
                    correctFileName.Append(character)
            End Select
        Next
        Return correctFileName.ToString
    End Function

    ''' <summary>
    ''' Rejects any name containing a bracket, parenthesis, brace, slash, colon, double quote, '*',
    ''' '?', '&lt;', '&gt;' or '|'; an empty name passes.
    ''' </summary>
    Public Function IsValidFolderName(ByVal filename As String) As Boolean
        Dim invalidChars() As Char = {"["c, "]"c, "("c, ")"c, "{"c, "}"c, "\"c, "/"c, ":"c, Chr(34), "*"c, "?"c, "<"c, ">"c, "|"c}
        If filename.IndexOfAny(invalidChars) > -1 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Removes leading backslashes unless the path is exactly "\", so "\Storage\Mail" becomes
    ''' "Storage\Mail". Any failure to read the drive gives 0, which callers treat as no space.
    ''' </summary>
    Public Function ReturnFreeDiskSpace(ByVal path As String) As Long 'return the value in bytes
        If path = "\" Then
        Else
            path = path.TrimStart("\"c)
        End If
        Dim oStorageInformationEx As OpenNETCF.IO.DriveInfo
        Dim lReturnedFreeSpace As Long
        Try
            oStorageInformationEx = New OpenNETCF.IO.DriveInfo(path)
            lReturnedFreeSpace = oStorageInformationEx.AvailableFreeSpace
        Catch ex As Exception
            lReturnedFreeSpace = 0
        End Try
        Return lReturnedFreeSpace
    End Function

    Private Function AllocHLocal(ByVal cb As Integer) As IntPtr
        Return LocalAlloc(LPTR, cb)
    End Function

    Private Sub FreeHLocal(ByVal hlocal As IntPtr)
        ' Skips handles that were never allocated, so IntPtr.Zero is never passed to LocalFree.
        If Not hlocal.Equals(IntPtr.Zero) Then
            LocalFree(hlocal)
        End If
    End Sub

    ''' <summary>
    ''' Allowed only when the account exists, does not reject the size, and the drive holding path
    ''' has at least twice the message size free; a 3 MB message needs 6 MB free.
    ''' </summary>
    Public Function IsMessageDownloadableOrSendable(ByVal messageSize As Integer, ByVal oAcc As Email.Tools.Account, ByVal path As String) As Boolean 'messageSize should be reported in bytes
        If oAcc Is Nothing OrElse oAcc.IsMessageLimitExceeded(messageSize) Then
            Return False
        End If
        If ReturnFreeDiskSpace(path) < messageSize * 2 Then Return False
        Return True
    End Function

    'added for testing RAM
    Public Function IsRamFree(ByVal kiloBytes As Integer) As Boolean
        ' Probes free RAM by allocating 100 KB chunks until the requested amount is reached or an
        ' allocation fails, then frees every chunk. For kiloBytes = 250 it takes three chunks
        ' (counts 100, 200, 300) and returns True; if the second allocation fails, the count stays
        ' at 100 and it returns False.
        Dim hPointers As New ArrayList
        Dim hCurrentPointer As IntPtr
        Dim lAllocatedBytesCount As Integer = 0
        Do
            hCurrentPointer = AllocHLocal(bufsize)
            If hCurrentPointer.Equals(IntPtr.Zero) Then     'If we can't allocate 100KB from the memory
                Exit Do
            Else    'if the allocation worked we register this
                hPointers.Add(hCurrentPointer)
                lAllocatedBytesCount += 100
                If lAllocatedBytesCount >= kiloBytes Then     'if the memory is all allocated to the desired level we exit the procedure
                    Exit Do
                End If
            End If
        Loop
        ' Every chunk is freed before returning, whatever the result, so the probe holds no memory
        ' afterwards.
        For Each aHandler As IntPtr In hPointers
            FreeHLocal(aHandler)
        Next
        hPointers.Clear()
        ' A request of 0 or less is met by the first chunk, because the count 100 is already at
        ' least the request.
        If lAllocatedBytesCount >= kiloBytes Then     'if the memory is all allocated to the desired level we exit the procedure
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Moves the reference date back by iNbrOfDays days and formats it in the current culture, so
    ''' month names follow the device language, unlike FormatDateForIMAP.
    ''' </summary>
    Public Function ReturnPastFormatedDateFromReferenceDate(ByVal iNbrOfDays As Integer, Optional ByVal dReferenceDate As DateTime = Nothing) As String
        dReferenceDate = dReferenceDate.AddDays(0 - iNbrOfDays)
        Dim sFormat As String = "dd-MMM-yyyy"
        Return dReferenceDate.ToString(sFormat)
    End Function

    ''' <summary>
    ''' Uses the invariant culture so the month is always an English three-letter abbreviation in
    ''' the day-month-year form that IMAP search dates use.
    ''' </summary>
    Public Function FormatDateForIMAP(ByVal dDate As DateTime) As String
        Dim sFormat As String = "dd-MMM-yyyy"
        Return dDate.ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Encoding.ASCII replaces every character above 127 with '?', so the round trip matches the
    ''' input only when every character is ASCII.
    ''' </summary>
    Public Function IsAscii(ByVal strText As String) As Boolean
        Dim asciiEncoding As Encoding = Encoding.ASCII
        Dim testBytes As Byte() = asciiEncoding.GetBytes(strText)
        Dim arrayBackString As String = asciiEncoding.GetString(testBytes, 0, testBytes.Length)
        If arrayBackString = strText Then   ' If the string is convertible to ASCII, returns true
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Rewrites IMAP modified UTF-7 into standard UTF-7 and decodes it: an '&amp;' that opens an
    ''' encoded run becomes '+', a ',' inside a run becomes '/', and "&amp;-" stands for a literal
    ''' '&amp;'. Empty input gives Nothing.
    ''' </summary>
    Public Function ConvertModifiedUTF7ToUnicode(ByVal str As String) As String ' from  UTF7 modified (RFC 2060) to Unicode
        If String.IsNullOrEmpty(str) Then Return Nothing
        Dim result As String = ""
        Dim bShift As Boolean = False
        Dim last_char As Char = ControlChars.NullChar
        Dim ncbuf As New System.Text.StringBuilder

        For Each c As Char In str
            Select Case c
                Case "&"c
                    If Not bShift Then
                        bShift = True
                        ncbuf.Append("+"c)
                    Else
                        ncbuf.Append("&"c)
                    End If
                Case "-"c
                    ' last_char tells the escape "&-" apart from a '-' that ends an encoded run;
                    ' both end shift mode.
                    If bShift And last_char = "&"c Then
                        ncbuf.Append("&"c)
                    Else
                        ncbuf.Append("-"c)
                    End If
                    bShift = False
                Case ","c
                    ncbuf.Append(IIf(bShift, "/"c, ","c))
                Case Else
                    ncbuf.Append(c)
            End Select
            last_char = c
        Next

        ' The rewritten text is turned into bytes and given to the standard UTF-7 decoder, which
        ' turns the '+' runs into Unicode characters.
        Dim by As Byte() = System.Text.Encoding.Default.GetBytes(ncbuf.ToString)
        result = System.Text.Encoding.UTF7.GetString(by, 0, by.Length)

        Return result
    End Function

    ''' <summary>
    ''' Encodes with standard UTF-7 and then maps it onto the modified form used for IMAP folder
    ''' names. When the hierarchy separator is not '/', each '/' in the name is first turned into
    ''' ','.
    ''' </summary>
    Public Function ConvertUnicodeToModifiedUTF7(ByVal str As String, Optional ByVal hierarchySeparator As Char = "/"c) As String
        If hierarchySeparator <> "/"c Then str = str.Replace("/"c, ","c)

        Dim strResult As String
        Dim b As Byte() = System.Text.Encoding.UTF7.GetBytes(str)
        strResult = System.Text.Encoding.Default.GetString(b, 0, b.Length)
        ' Literal '&' characters are escaped as "&-" before '+' becomes '&'; in the reverse order
        ' the run openers would also be escaped.
        strResult = strResult.Replace("&", "&-")
        strResult = strResult.Replace("+", "&")
        Return strResult
    End Function

    ''' <summary>
    ''' Tries Date.Parse first and shifts the result by the device's daylight bias. If that fails it
    ''' matches the "Day, dd Mon yyyy hh:mm:ss zone" shape, and if that fails too, or the input is
    ''' empty, it returns the current local clock time rather than throwing.
    ''' </summary>
    Public Function ParseEmailDateString(ByVal dateString As String) As DateTime
        If String.IsNullOrEmpty(dateString) Then Return ProntoLib.Clock.LocalTime
        Dim returnedDate As DateTime
        Try
            returnedDate = Date.Parse(dateString)
            ' Only this first path is adjusted for daylight time; a date built by the regular
            ' expression below is returned unadjusted.
            returnedDate = AdjustParsedDateTimeToCurrentTimeZone(returnedDate)
            Return returnedDate
        Catch ex As Exception
        End Try
        Try
            Dim oParserMatches As System.Text.RegularExpressions.Match
            Dim oParserRegularExpression As System.Text.RegularExpressions.Regex
            ' The day name and month must be three letters and the year four digits; the zone text
            ' is captured but never used, so the fallback result keeps the header's wall-clock
            ' time.
            oParserRegularExpression = New System.Text.RegularExpressions.Regex(
            "^(?<day_name>[a-z]{3}), (?<day_no>\d+) (?<month>[a-z]{3}) (?<year>\d{4}) (?<hour>\d{1,2}):(?<minute>\d{1,2}):(?<second>\d{1,2}) (?<timezone_info>.+)",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase Or
            System.Text.RegularExpressions.RegexOptions.Compiled)
            oParserMatches = oParserRegularExpression.Match(dateString)

            If oParserMatches.Success Then
                ' The month is read by parsing the three-letter abbreviation with a fixed day and
                ' year and keeping only its Month; a name that cannot be parsed throws and is
                ' caught below.
                Dim currentMonth As Integer = CDate(oParserMatches.Groups("month").Value.ToString & "/1/2000").Month
                If currentMonth > 12 Or currentMonth <= 0 Then
                    Return ProntoLib.Clock.LocalTime
                End If
                returnedDate = New DateTime(CInt(oParserMatches.Groups("year").Value), currentMonth, CInt(oParserMatches.Groups("day_no").Value), CInt(oParserMatches.Groups("hour").Value), CInt(oParserMatches.Groups("minute").Value), CInt(oParserMatches.Groups("second").Value))
            Else
                returnedDate = ProntoLib.Clock.LocalTime
            End If
        Catch ex As Exception
            returnedDate = ProntoLib.Clock.LocalTime
        End Try
        Return returnedDate
    End Function

    Public Function StringToPtr(ByVal sUniText As String) As IntPtr
    End Function

    <CLSCompliant(False)>
    Public Function MessageSequenceFromFile(ByVal sFileName As String) As Evvelio.Net.Mail.Imap.MessageSequence
        ' Gives Nothing when the file is missing, when opening it raises an IOException, or
        ' when it does not deserialise. The file is opened for reading only.
        Dim oMessageSequence As Evvelio.Net.Mail.Imap.MessageSequence = Nothing
        Dim fileStream As System.IO.Stream = Nothing

        If File.Exists(sFileName) Then
            Try
                fileStream = File.Open(sFileName, FileMode.Open, FileAccess.Read)
            Catch e As System.IO.IOException
                Return oMessageSequence
            End Try
        Else
            Return Nothing
        End If

        Try
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(Evvelio.Net.Mail.Imap.MessageSequence))
            oMessageSequence = TryCast(xmlSerializer.Deserialize(fileStream), Evvelio.Net.Mail.Imap.MessageSequence)
        Catch ex As Exception
        End Try
        ' Reached after a swallowed deserialisation error too, so the file is closed either way.
        fileStream.Close()

        Return oMessageSequence
    End Function

    <CLSCompliant(False)>
    Public Function MessageSequenceToFile(ByVal sFileName As String, ByVal oMessageSequence As Evvelio.Net.Mail.Imap.MessageSequence) As Boolean
        Dim fileStream As System.IO.Stream = Nothing
        Try
            fileStream = File.Open(sFileName, FileMode.Create, FileAccess.ReadWrite)
        Catch e As System.IO.IOException
            Return False
        End Try

        Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(Evvelio.Net.Mail.Imap.MessageSequence))
        Try
            xmlSerializer.Serialize(fileStream, oMessageSequence)
        Finally
            fileStream.Close()
        End Try
        Return True
    End Function

    <CLSCompliant(False)>
    Public Function SearchCriteriaFromFile(ByVal sFileName As String) As SearchCriteriaList
        Dim oSearchCriteriaList As SearchCriteriaList = Nothing
        Dim fileStream As System.IO.Stream = Nothing

        If File.Exists(sFileName) Then
            Try
                fileStream = File.Open(sFileName, FileMode.Open, FileAccess.Read)
            Catch e As System.IO.IOException
                Return oSearchCriteriaList
            End Try
        Else
            Return Nothing
        End If

        Try
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(SearchCriteriaList))
            oSearchCriteriaList = TryCast(xmlSerializer.Deserialize(fileStream), SearchCriteriaList)
        Catch ex As Exception
        Finally
            fileStream.Close()
        End Try
        Return oSearchCriteriaList
    End Function

    <CLSCompliant(False)>
    Public Function SearchCriteriaToFile(ByVal sFileName As String, ByVal oSearchCriteria As SearchCriteriaList) As Boolean
        Dim fileStream As System.IO.Stream = Nothing
        Dim bAllOK As Boolean = True
        Try
            fileStream = File.Open(sFileName, FileMode.Create, FileAccess.ReadWrite)
        Catch e As System.IO.IOException
            Return False
        End Try

        Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(SearchCriteriaList))
        Try
            xmlSerializer.Serialize(fileStream, oSearchCriteria)
        Catch ex As Exception
            bAllOK = False
        Finally
            fileStream.Close()
        End Try
        Return bAllOK
    End Function

    ''' <summary>
    ''' Sends one ping with a 3000 ms timeout. It gives 0 on success, the native error code when a
    ''' PingException wraps a Win32Exception, and -1 for any other non-success status; other
    ''' exception types are not caught.
    ''' </summary>
    Private Function PingSite(ByVal IPAddress As String) As Integer
        Dim pingSender As New Ping()
        Dim reply As PingReply

        Try
            reply = pingSender.Send(IPAddress, 3000)
            If reply.Status = IPStatus.Success Then
                Return 0
            End If
        Catch ex As PingException
            Dim winEx As System.ComponentModel.Win32Exception
            winEx = TryCast(ex.InnerException, System.ComponentModel.Win32Exception)
            If winEx IsNot Nothing Then
                Return winEx.NativeErrorCode
            End If
        End Try

        Return -1
    End Function

    Private Function CheckSiteResponse(ByVal webAddress As String) As Integer
        Try
            Dim httpRequest As HttpWebRequest = TryCast(WebRequest.Create(CType(IIf(webAddress.StartsWith("http"), webAddress, "http://" + webAddress), String)), HttpWebRequest)

            httpRequest.Credentials = CredentialCache.DefaultCredentials
            httpRequest.Timeout = 3000

            Dim webResponse As HttpWebResponse = TryCast(httpRequest.GetResponse(), HttpWebResponse)

            If Not webResponse Is Nothing AndAlso webResponse.StatusCode = HttpStatusCode.OK Then
                webResponse.Close()
                webResponse = Nothing
                Return 0
            End If

        Catch ex As Exception
            ' an exception occurred, meaning some error code was returned

        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Compared with the native error code that PingSite returns, which selects the HTTP fallback.
    ''' </summary>
    Private Const PING_REQUEST_TIMED_OUT As Integer = 11010
    Private Const TEST_URL1 As String = "www.bing.com"
    Private Const TEST_URL2 As String = "www.bahn.de"

    ''' <summary>
    ''' Pings the first host, then the second if the first gives -1. Only a timed-out native code
    ''' moves on to HTTP checks, first host then second. A ping answer from either host gives True.
    ''' Any other native error code falls through to False without an HTTP check. A first ping that
    ''' times out skips the second ping and goes straight to HTTP.
    ''' </summary>
    Public Function HasInternetConnection() As Boolean
        Dim iReturnCode As Integer = 0

        iReturnCode = PingSite(TEST_URL1) ' Bing.com - Uses PING method to connect


        If iReturnCode = -1 Then
            iReturnCode = PingSite(TEST_URL2) ' Bahn.de - Uses PING method to connect
        ElseIf iReturnCode = 0 Then
            Return True
        End If

        ' Example: ping to the first host gives -1, to the second gives the timed-out code, HTTP
        ' to the first gives -1 and HTTP to the second gives 0, so the result is True.
        If iReturnCode = 0 Then
            Return True
        ElseIf iReturnCode = PING_REQUEST_TIMED_OUT Then ' VC method must have been used, so try test again.
            iReturnCode = CheckSiteResponse(TEST_URL1) ' Bing.com - Uses HTTP method to connect
        End If


        If iReturnCode = -1 Then
            iReturnCode = CheckSiteResponse(TEST_URL2) ' Bahn.de - Uses HTTP method to connect
        ElseIf iReturnCode = 0 Then
            Return True
        End If

        If iReturnCode = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets read and replied from the Seen and Answered flags, clearing both first so stale values
    ''' go away. forwarded is only ever set to True here, never cleared, so an earlier True stays.
    ''' </summary>
    Public Sub ProcessMessageFlags(ByVal eMessageFlags As Evvelio.Net.Mail.Imap.Flags, ByRef oMailMessageInfo As MailMessage)
        oMailMessageInfo.read = False
        oMailMessageInfo.replied = False
        If (eMessageFlags And Evvelio.Net.Mail.Imap.Flags.Seen) = Evvelio.Net.Mail.Imap.Flags.Seen Then
            oMailMessageInfo.read = True
        End If
        If (eMessageFlags And Evvelio.Net.Mail.Imap.Flags.Answered) = Evvelio.Net.Mail.Imap.Flags.Answered Then
            oMailMessageInfo.replied = True
        End If
        If (eMessageFlags And Evvelio.Net.Mail.Imap.Flags.Forwarded) = Evvelio.Net.Mail.Imap.Flags.Forwarded Then
            oMailMessageInfo.forwarded = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a new list holding just this message's ID and sequence number and writes it to the
    ''' fixed marked-messages path. Nothing or any exception gives False.
    ''' </summary>
    Public Function CreateMarkedMessageInfoFile(ByVal oMailMessage As MailMessage) As Boolean
        If oMailMessage Is Nothing Then Return False
        Dim bReturn As Boolean = False
        Try
            Dim oMarkedMessagesInfo As New MarkedMessagesInfo
            oMarkedMessagesInfo.Add(New MarkedMessageInfo(oMailMessage.messageID, oMailMessage.sequenceNumber))
            bReturn = oMarkedMessagesInfo.ToFile(EC_IMAP_MARKED_MESSAGES_LIST_FILENAME_AND_PATH)
        Catch ex As Exception
            bReturn = False
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Joins the trimmed entries with ", ", so {" a@x ", "b@y"} gives "a@x, b@y". A null or empty
    ''' array gives Nothing.
    ''' </summary>
    Public Function EmailsListToSingleString(emails As String()) As String
        If emails Is Nothing OrElse emails.Length = 0 Then
            Return Nothing
        End If

        Dim resultList As New StringBuilder

        For i As Integer = 0 To emails.Count - 1
            resultList.Append(emails(i).Trim())
            If i < emails.Count - 1 Then
                resultList.Append(", ")
            End If
        Next
        Return resultList.ToString
    End Function

#Region "Display Timezone information"

    Private ReadOnly Property HasDST(ByVal tz As ProntoLib.TimeZoneInformation) As Boolean
        Get
            ' In Windows time-zone data a DaylightDate month of 0 means the zone has no daylight
            ' saving time.
            Return tz.DaylightDate.wMonth <> 0
        End Get
    End Property

    ''' <summary>
    ''' Puts both transitions in refDate's year. When daylight time starts before standard time
    ''' (northern pattern), refDate is in DST between them; otherwise DST wraps the year end. With
    ''' starts in month 10 and ends in month 4, dates before the April change or on or after the
    ''' October change count as DST.
    ''' </summary>
    Private ReadOnly Property IsDST(ByVal tz As ProntoLib.TimeZoneInformation, ByVal refDate As DateTime) As Boolean
        Get

            If Not HasDST(tz) Then
                Return False
            End If

            Dim d As ProntoLib.NativeStructures.SYSTIME
            d = tz.DaylightDate

            Dim dstStart As DateTime
            ' Both transitions are placed in refDate's year.
            dstStart = TransitionDate(refDate.Year, d)

            d = tz.StandardDate

            Dim stdStart As DateTime
            stdStart = TransitionDate(refDate.Year, d)

            If dstStart < stdStart Then
                If refDate >= dstStart AndAlso refDate < stdStart Then
                    Return True
                End If
            Else
                If refDate < stdStart OrElse refDate >= dstStart Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' With wYear 0, the usual recurring form, wDay is the week of the month (1 to 5, 5 the last) of the
    ''' weekday wDayOfWeek; otherwise wDay is the day of the month.
    ''' </summary>
    Private Function TransitionDate(ByVal year As Integer, ByVal d As ProntoLib.NativeStructures.SYSTIME) As DateTime
        Dim day As Integer = d.wDay
        If d.wYear = 0 Then
            ' (target weekday − weekday of the 1st + 7) Mod 7 gives the first matching day. With
            ' the 1st on a Friday (5) and Sunday (0) wanted, week 2 gives 1 + 2 + 7 = 10. Week 5
            ' gives 31; in a 30-day month 7 is taken off, giving 24, the last Sunday.
            day = 1 + (d.wDayOfWeek - New DateTime(year, d.wMonth, 1).DayOfWeek + 7) Mod 7 + 7 * (d.wDay - 1)
            If day > DateTime.DaysInMonth(year, d.wMonth) Then day -= 7
        End If
        Return New DateTime(year, d.wMonth, day, d.wHour, d.wMinute, d.wSecond, d.wMilliseconds)
    End Function

    ''' <summary>
    ''' Bias values are minutes added to local time to get UTC, so the daylight or standard extra
    ''' bias is added to the base bias depending on the date.
    ''' </summary>
    Private Function TotalBias(ByVal tz As ProntoLib.TimeZoneInformation, ByVal dt As DateTime) As Integer
        If IsDST(tz, dt) Then
            Return tz.Bias + tz.DaylightBias
        Else
            Return tz.Bias + tz.StandardBias
        End If
    End Function

    ''' <summary>
    ''' Flips the sign because bias is UTC minus local time: a bias of -60 gives "+0100" and 300
    ''' gives "-0500". For -330, -330 \ 60 is -5 and -330 Mod 60 is -30, giving "+0530".
    ''' </summary>
    Public Function BiasAsHMString(ByVal dt As DateTime) As String
        Dim b As New StringBuilder()
        Dim bias As Integer = TotalBias(ProntoLib.Clock.TimeZone, dt)

        If bias <= 0 Then
            b.Append("+")
        Else
            b.Append("-")
        End If

        b.Append(String.Format("{0:00}{1:00}", Math.Abs(bias \ 60), Math.Abs(bias Mod 60)))
        Return b.ToString
    End Function

    ''' <summary>
    ''' During daylight time it subtracts DaylightBias minutes, so a DaylightBias of -60 moves the
    ''' time forward by 60 minutes; outside DST the value is returned unchanged.
    ''' </summary>
    Public Function AdjustParsedDateTimeToCurrentTimeZone(ByVal dt As DateTime) As DateTime
        If IsDST(ProntoLib.Clock.TimeZone, dt) Then
            dt = dt.AddMinutes(0 - ProntoLib.Clock.TimeZone.DaylightBias)
        End If
        Return dt
    End Function

#End Region
    ''' <summary>
    ''' Field layout of the Win32 COPYDATASTRUCT sent with WM_COPYDATA: a caller-defined value, the
    ''' byte count, then a pointer to the data.
    ''' </summary>
    Public Structure COPYDATASTRUCT
        Public dwData As Integer
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    ''' <summary>
    ''' Explicit layout makes the fields overlap: the Integer at offset 0 shares the first four
    ''' bytes of i and the one at offset 4 shares the last four, so writing either half changes i.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Public Structure unionInt64
        <FieldOffset(0)> Public i As Long
        <FieldOffset(0)> Public high As Integer
        <FieldOffset(4)> Public low As Integer
    End Structure

    ''' <summary>
    ''' Every string is ByValTStr with a fixed SizeConst, so the structure marshals as one
    ''' fixed-size inline block and longer strings are cut to fit their field. The three
    ''' 131072-character address fields make up most of that size.
    ''' </summary>
    <CLSCompliant(False)>
    Public Structure IMAPMessageEntryStruct
        Public eMessageFormat As eMessageFormats
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public sMessageUID As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public sMessageFlags As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public sCurrentAccountMailAddress As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public sMessageDate As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public sEncodedMessageSubject As String
        Public iMessageNumber As Integer
        Public iMessageSize As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public sEncodedMessageFrom As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=131072)> Public sEncodedMessageTo As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=131072)> Public sEncodedCC As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=131072)> Public sEncodedBCC As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=2048)> Public sEncodedReplyTo As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public sEncodedDeliveryNotificationTo As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> Public sReadReceiptTo As String

        ''' <summary>
        ''' A default-constructed structure has Nothing in its string fields; Init gives every field
        ''' a defined empty or zero value before it is filled.
        ''' </summary>
        Public Sub Init()
            Me.eMessageFormat = eMessageFormats.TXT
            Me.sMessageUID = ""
            Me.sMessageFlags = ""
            Me.sCurrentAccountMailAddress = ""
            Me.sMessageDate = ""
            Me.sEncodedMessageSubject = ""
            Me.iMessageNumber = 0
            Me.iMessageSize = 0
            Me.sEncodedMessageFrom = ""
            Me.sEncodedMessageTo = ""
            Me.sEncodedCC = ""
            Me.sEncodedBCC = ""
            Me.sEncodedReplyTo = ""
            Me.sEncodedDeliveryNotificationTo = ""
            Me.sReadReceiptTo = ""
        End Sub
    End Structure

    Public Enum FolderType
        IMAP
        LOCAL
    End Enum

    ''' <summary>
    ''' Fixed-size inline strings, as in IMAPMessageEntryStruct, give this structure a constant
    ''' marshalled size, so it can be copied as a single block of bytes.
    ''' </summary>
    Public Structure IMAPFolderInfoStruct
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)> Public sFolderName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> Public sAccountUID As String
        Public iMessagesCount As Integer
        Public iRecentMessages As Integer
    End Structure

End Module
