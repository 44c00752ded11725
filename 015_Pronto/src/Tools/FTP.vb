Imports Evvelio.Net.Storage

Namespace Tools
''' <summary>
''' Keeps one shared, lazily loaded list of storage accounts for the whole program. Plain FTP
''' accounts come from the user XML file. Dropbox accounts are rebuilt from key files in the user
''' folder each time the folder list is requested. Every shared member works on the same Accounts
''' list, so it must be loaded, via GetFolderList or AddAccount, before UpdateAccount or
''' RemoveAccount run.
''' </summary>
Public Class FTP

    ''' <summary>
    ''' Nothing means not yet loaded; the first GetFolderList or AddAccount creates it and fills it
    ''' from XML. UpdateAccount and RemoveAccount use it directly and would throw while it is still
    ''' Nothing.
    ''' </summary>
    Private Shared Accounts As List(Of FTP_Account) = Nothing
    Private Shared XMLFileName As String = "FTP_Accounts.xml"

    Public Shared Sub Log_FTP(ByVal message As String)
    End Sub


    ''' <summary>
    ''' Dropbox key files are found by the pattern built from these two parts, prefix then "*." then
    ''' extension, in the user folder.
    ''' </summary>
    Private Shared DropBoxKey_Filename As String = "ProntoDropbox_"
    Private Shared DropBoxKey_FileExt As String = "pkey"
    ''' <summary>
    ''' Remembers the content of each key file seen on earlier scans, so UpdateDropboxKeyData can
    ''' tell unchanged, changed, new and deleted files apart.
    ''' </summary>
    Private Shared DropBoxKeyData As List(Of clsDBK_data) = New List(Of clsDBK_data)

    ''' <summary>
    ''' Loads accounts on first use, then syncs the Dropbox accounts with the key files on disk. It
    ''' returns one list-box item per account, each wrapping a VirtualItem with no entry, which
    ''' makes it the account's root.
    ''' </summary>
    Public Shared Function GetFolderList() As List(Of FormReader.clsFileListBox.clsFileProps)
        If Accounts Is Nothing Then
            Accounts = New List(Of FTP_Account)
            LoadAccounts()
        End If

        ' Runs on every call, so key files added, changed or deleted since the last listing are
        ' reflected in Accounts before the list is built.
        UpdateDropboxKeyData()

        Dim l As New List(Of FormReader.clsFileListBox.clsFileProps)
        For Each acc In Accounts
            Dim vi As VirtualItem = New VirtualItem(acc, Nothing)
            Dim fp As FormReader.clsFileListBox.clsFileProps = New FormReader.clsFileListBox.clsFileProps(vi)
            l.Add(fp)
        Next
        Return l
    End Function

    Public Shared Sub AddAccount(acc As FTP_Account)
        If Accounts Is Nothing Then
            Accounts = New List(Of FTP_Account)
            LoadAccounts()
        End If
        ' Saving happens right away, and SaveAccounts writes only non-Dropbox accounts, so a
        ' Dropbox account added here is kept in memory only.
        Accounts.Add(acc)
        SaveAccounts()

    End Sub

    ''' <summary>
    ''' The lookup uses the list's Remove, which for this class (it has no Equals override) matches
    ''' the same instance. The new account is appended at the end, so its FTP_n slot can change on
    ''' the next save.
    ''' </summary>
    Public Shared Sub UpdateAccount(old_acc As FTP_Account, new_acc As FTP_Account)
        Accounts.Remove(old_acc)
        Accounts.Add(new_acc)
        SaveAccounts()
    End Sub

    Public Shared Sub RemoveAccount(acc As FTP_Account)
        Accounts.Remove(acc)
        SaveAccounts()
    End Sub

    ''' <summary>
    ''' Reads FTP_1, FTP_2 and so on until a slot yields no Name. The stored slots must therefore be
    ''' numbered without gaps, which SaveAccounts keeps true.
    ''' </summary>
    Private Shared Sub LoadAccounts()
        Accounts.Clear()
        Dim idx As Int32 = 1
        Do
            Dim account As FTP_Account = New FTP_Account()
            ' The name is cleared first, so a missing slot shows up as an empty name and not as a
            ' leftover value.
            account.Name = Nothing
            FormReader.ReadUserData(account, XMLFileName, "FTP_" + idx.ToString)
            idx += 1
            ' In VB, comparing a string with Nothing treats Nothing as "". An account saved with
            ' an empty name therefore also ends the loop, and any slots after it are not read.
            If account.Name <> Nothing Then
                Accounts.Add(account)
            Else
                Exit Do
            End If
        Loop While True


    End Sub

    ''' <summary>
    ''' Writes the non-Dropbox accounts to consecutive slots starting at FTP_1, then deletes the
    ''' slots after them. For example, if 3 accounts were stored and 2 remain, FTP_1 and FTP_2 are
    ''' written, FTP_3 is removed, and the loop stops when removing FTP_4 returns False.
    ''' </summary>
    Private Shared Sub SaveAccounts()
        Dim idx As Int32 = 1
        For Each acc As FTP_Account In Accounts

            ' Dropbox accounts are skipped because they come back from their key files through
            ' UpdateDropboxKeyData, not from XML. idx only advances for written accounts, so there
            ' are no gaps.
            If Not acc.IsDropbox Then
                FormReader.WriteUserData(acc, XMLFileName, "FTP_" + idx.ToString)
                idx += 1
            End If
        Next
        ' A blank account is passed only to name the data type for RemoveUserData. The loop
        ' removes stale higher slots so that LoadAccounts will not read them back later.
        Dim account As FTP_Account = New FTP_Account()
        Do While (FormReader.RemoveUserData(account, XMLFileName, "FTP_" + idx.ToString))
            idx += 1
        Loop

    End Sub

    ''' <summary>
    ''' A three-step sync. First, all known key data is marked unchecked. Next, every key file on
    ''' disk is marked similar, different or new. Data still unchecked belongs to deleted files and
    ''' is dropped. Finally, Accounts is rebuilt from the result.
    ''' </summary>
    Private Shared Sub UpdateDropboxKeyData()
        ' Resetting every status first is what lets the later filter find files that have
        ' disappeared since the last scan.
        For Each data As clsDBK_data In DropBoxKeyData
            data.status = clsDBK_data.enStat.unchecked
        Next

        Dim dir As IO.DirectoryInfo = New IO.DirectoryInfo(Strings.Pathes.User)
        Dim files As IO.FileInfo() = dir.GetFiles(DropBoxKey_Filename & "*." & DropBoxKey_FileExt)
        For Each file As IO.FileInfo In files
            ' The whole file is read as text. Its first line is the account name and the rest is
            ' the encrypted block that CreateAccount decodes.
            Dim reader As IO.StreamReader = New IO.StreamReader(file.FullName)
            Dim content As String = reader.ReadToEnd()
            reader.Close()
            Dim found As Boolean = False
            For Each data As clsDBK_data In DropBoxKeyData
                If data.XmlPath = file.FullName Then
                    found = True
                    ' Unchanged content is marked similar, so the existing account object, with
                    ' any open client, is kept. Changed content is marked different, so a fresh
                    ' account is built from it.
                    If data.content = content Then
                        data.status = clsDBK_data.enStat.similar
                    Else
                        data.content = content
                        data.status = clsDBK_data.enStat.different
                    End If
                    Exit For
                End If
            Next
            ' A file not seen before counts as changed, so on the first call every key file
            ' produces a new account.
            If Not found Then
                Dim data = New clsDBK_data()
                data.XmlPath = file.FullName
                data.content = content
                data.status = clsDBK_data.enStat.different
                DropBoxKeyData.Add(data)
            End If
        Next

        ' Entries still unchecked were not found on disk this time. Leaving them out makes the
        ' Dropbox accounts built from them disappear below as well.
        Dim tmp As List(Of clsDBK_data) = New List(Of clsDBK_data)
        For Each data As clsDBK_data In DropBoxKeyData
            If data.status <> clsDBK_data.enStat.unchecked Then
                tmp.Add(data)
            End If
        Next
        DropBoxKeyData = tmp


        Dim tmp2 As List(Of FTP_Account) = New List(Of FTP_Account)
        For Each acc As FTP_Account In Accounts

            ' Non-Dropbox accounts pass through untouched. A Dropbox account is kept only if the
            ' data for its key-file path is still present and unchanged.
            If Not acc.IsDropbox Then
                tmp2.Add(acc)
            Else
                Dim data As clsDBK_data = Nothing
                For Each data2 In DropBoxKeyData
                    If data2.XmlPath = acc.Dropbox_KeyfilePath Then
                        data = data2
                        Exit For
                    End If
                Next
                If data IsNot Nothing Then
                    ' A key file marked different is not kept here. The loop below adds a new
                    ' account for it instead, so there are no duplicates.
                    If data.status = clsDBK_data.enStat.similar Then
                        tmp2.Add(acc)
                    End If
                End If
            End If
        Next


        ' Builds accounts from new or changed key files. A file that fails to decode or validate
        ' gives Nothing and is left out, although its data stays cached.
        For Each data As clsDBK_data In DropBoxKeyData
            If data.status = clsDBK_data.enStat.different Then
                Dim acc As FTP_Account = data.CreateAccount()
                If acc IsNot Nothing Then
                    tmp2.Add(acc)
                End If
            End If

        Next


        ' Accounts is replaced by a new list. Unchanged accounts keep their place, and accounts
        ' rebuilt from key files are appended at the end.
        Accounts = tmp2

    End Sub

    ''' <summary>
    ''' Holds one key file's path, its last read content and its status from the latest
    ''' UpdateDropboxKeyData scan.
    ''' </summary>
    Private Class clsDBK_data
        Public XmlPath As String = ""
        Public content As String
        Public status As enStat = enStat.unchecked
        Enum enStat
            unchecked
            similar
            different
        End Enum

        Private Const C_PASSWORD = "YOUR_KEYFILE_PASSWORD"

        ''' <summary>
        ''' Turns key-file text into a Dropbox account. For example, content "Work" + CRLF + base64
        ''' gives idx 4 and the name "Work". The base64 part must decrypt to exactly four lines: the
        ''' "VALID_KEYFILE" marker, the app key, the app secret and the user.
        ''' </summary>
        Public Function CreateAccount() As FTP_Account
            Dim idx As Int32 = content.IndexOf(vbNewLine)
            If idx < 0 Then
                Return Nothing
            End If
            ' Requires a few characters after the line break. With "Work" + CRLF + "ABC", the
            ' length is 9 and 4 + 5 = 9, which passes; with one character fewer it returns
            ' Nothing.
            If idx + 5 > content.Length Then
                Return Nothing
            End If
            Dim account_name As String = content.Substring(0, idx)
            ' Skips two characters, which matches the CRLF of vbNewLine found by IndexOf.
            Dim enc As String = content.Substring(idx + 2)
            Dim dec As String = AESDecrypt(enc)
            ' CRLF is turned into CR so that files with either CRLF or bare CR line ends split
            ' into the same lines.
            Dim dat As String() = dec.Replace(vbNewLine, vbCr).Split(vbCr.ToCharArray)
            ' Split always returns at least one element, so dat(0) is safe. A failed decryption
            ' returns "", which fails this marker test.
            If dat(0) <> "VALID_KEYFILE" Then
                Return Nothing
            End If
            If dat.Length <> 4 Then
                Return Nothing
            End If
            Dim account As FTP_Account = New FTP_Account()
            ' The password and server are left empty. IsDropbox holds because of the key-file
            ' path, so JumpToRoot uses the Dropbox credentials taken from this file.
            account.Server = ""
            account.Dropbox_KeyfilePath = XmlPath
            account.Name = account_name.Trim()
            account.Dropbox_AppKey = dat(1).Trim
            account.Dropbox_AppSecret = dat(2).Trim
            account.User = dat(3).Trim
            account.Password = ""
            Return account
        End Function


        ''' <summary>
        ''' The input is base64, and its first 16 decoded bytes are the IV. The key is the 16-byte
        ''' MD5 hash of the class constant. Any failure, such as bad base64, a wrong key or bad
        ''' padding, makes it return "".
        ''' </summary>
        Private Function AESDecrypt(ByVal strEncryptionText As String) As String


            Dim cryptStreamData As Security.Cryptography.CryptoStream
            Dim memStreamData As Byte()
            Dim bytData As Byte()
            Dim numBytesDecrypted As Integer
            Dim strDecryptionText As String

            Try
                ' We use Rijndael in stead of DES
                Dim rdmCrypto As New Security.Cryptography.RijndaelManaged
                Dim intKeyAndIVSize As Integer = 16
                'The Rijndael is a aes and is a 128 bit algorithm
                ' We get the key by using MD5 of the Password string
                Dim md5CryptoProvider As New Security.Cryptography.MD5CryptoServiceProvider
                Dim bytKeyAndIV = md5CryptoProvider.ComputeHash(Text.Encoding.UTF8.GetBytes(C_PASSWORD))
                md5CryptoProvider.Clear()

                ' The input text is a based 64 encoded so we decode it
                memStreamData = Convert.FromBase64String(strEncryptionText)

                ' RijndaelManaged 's CreateDecrytor function needs a stream to work with.
                ' So we fill the stream with the input text.
                Dim memoryStream As New IO.MemoryStream(memStreamData)


                ' bytIV(15) gives 16 bytes, matching intKeyAndIVSize and the AES block size.
                Dim bytIV(15) As Byte
                ' The first 16 bites from out input text is the IV information
                memoryStream.Read(bytIV, 0, intKeyAndIVSize)

                ' Now we fill in the IV and Key in our RijndaelManaged object 
                rdmCrypto.IV = bytIV
                ' MD5 yields 16 bytes, which sets a 128-bit AES key.
                rdmCrypto.Key = bytKeyAndIV

                ' We initialise the cryptstream to decrypt with RijndaelManaged from our input Stream
                cryptStreamData = New System.Security.Cryptography.CryptoStream(memoryStream, rdmCrypto.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Read)

                ' and let the cryptstream decrypt the data and put it in the output bytData
                ReDim bytData(CInt(memoryStream.Length - intKeyAndIVSize))
                ' The buffer has one more byte than the ciphertext, enough to hold the output.
                ' Read returns the real count, which excludes the padding the decryptor strips,
                ' and only that many bytes are decoded.
                numBytesDecrypted = cryptStreamData.Read(bytData, 0, CInt(bytData.Length))

                ' We now write the decrypted bytes to the output
                strDecryptionText = Text.Encoding.UTF8.GetString(bytData, 0, numBytesDecrypted)

                ' close open streams
                cryptStreamData.Close()
                rdmCrypto.Clear()

                Return strDecryptionText

            Catch exc As Exception
                Return ""
            End Try

        End Function
    End Class

    ''' <summary>
    ''' Holds one account's settings and its lazily created storage client. It turns the client's
    ''' events into calls to a single callback, which is cleared once an operation finishes, fails
    ''' or is canceled.
    ''' </summary>
    Public Class FTP_Account
        ''' <summary>A command that cannot start because its source is gone (codes as the callers' "invalid name" 1).</summary>
        Public Enum enStatus
            SrcNotFound = 1
        End Enum
        ''' <summary>
        ''' These defaults are replaced from the key file for accounts built by CreateAccount.
        ''' </summary>
        Friend Dropbox_AppKey As String = "YOUR_DROPBOX_APP_KEY"
        Friend Dropbox_AppSecret As String = "YOUR_DROPBOX_APP_SECRET"
        Friend Dropbox_KeyfilePath As String = ""

        Public Name As String
        Public Server As String = ""
        Public User As String
        Public Password As String
        ''' <summary>
        ''' WithEvents binds the client_* handlers below, so every new client assigned here reports
        ''' through this account's callback.
        ''' </summary>
        Friend WithEvents client As IStorageProvider = Nothing
        ''' <summary>
        ''' Set by each operation before it starts. Because only one callback is held, a later
        ''' operation replaces the target for events of an earlier one.
        ''' </summary>
        Private fncb As fnCallback

        ''' <summary>
        ''' A key-file path always makes the account a Dropbox account. With includeTestAccounts, a
        ''' server named "dropbox" (case and spaces ignored) also counts.
        ''' </summary>
        Public Function IsDropbox(Optional includeTestAccounts As Boolean = True) As Boolean
            If Dropbox_KeyfilePath <> "" Then
                Return True
            End If
            If includeTestAccounts Then
                If Server.ToLower.Trim() = "dropbox" Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Errors from Disconnect are ignored. The client is dropped either way, so the next
        ''' JumpToRoot creates a new provider.
        ''' </summary>
        Public Sub kill()
            If client IsNot Nothing Then
                Try
                    client.Disconnect()
                Catch exc As Exception
                End Try
                client = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Returns 0 when the request was issued, 101 when connecting threw, 2 on a lost
        ''' connection, 102 on another JumpToRoot error, and 11 while an operation is pending. When
        ''' the client is idle it only connects; it does not jump.
        ''' </summary>
        Public Function JumpToRoot() As Int32
            JumpToRoot = 0
            If client Is Nothing Then

                If IsDropbox() Then
                    Log_FTP("client=GetProvider(dropbox)")
                    ' The provider type is chosen once, when the client is created. Changing the
                    ' account's Server or key file later does not change it until kill clears the
                    ' client.
                    client = StorageProviderFactory.GetProvider(Evvelio.Net.Storage.StorageProviderType.Dropbox)
                Else
                    Log_FTP("client=GetProvider(ftp)")
                    client = StorageProviderFactory.GetProvider(Evvelio.Net.Storage.StorageProviderType.Ftp)
                End If
            End If
            Select Case client.State
                Case StorageProviderState.Idle
                    Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
                    Try
                        Log_FTP("client.Connect()")
                        Dim cred As IStorageProviderCredentials
                        If IsDropbox() Then
                            cred = StorageProviderCredentialsFactory.GetDropboxCredentials(Dropbox_AppKey, Dropbox_AppSecret, User, MyCultureInfo)
                        Else
                            ' Server may hold "host:port". For "ftp.example:2121", serv is
                            ' "ftp.example" and read_int parses from just after the colon. A port
                            ' result of 0 falls back to 21. A colon at position 0 is not treated
                            ' as a separator.
                            Dim port As Int32 = 21
                            Dim cidx As Int32
                            Dim serv As String = Server
                            cidx = Server.IndexOf(":"c)
                            If cidx > 0 Then
                                serv = Server.Substring(0, cidx)
                                cidx += 1
                                port = read_int(Server, cidx)
                                If port = 0 Then
                                    port = 21
                                End If
                            End If

                            cred = StorageProviderCredentialsFactory.GetFTPCredentials(serv, port, User, Password)
                        End If
                        client.Connect(cred)

                    Catch ex As Exception
                        Log_FTP("ERROR: client.connect(" + ex.Message + ")")
                        Log_FTP("client.Connect(): exc. " + ex.Message)
                        Log_FTP("client set to nothing")
                        JumpToRoot = 101
                    End Try
                    ' The busy beep stops whether or not Connect threw, because the Try above
                    ' catches everything.
                    Audio.BusyBeep_Stop(False)
                Case StorageProviderState.Connected
                    Try
                        Log_FTP("client.JumpToRoot()")
                        client.JumpToRoot()
                    Catch ex As Exception
                        Log_FTP("ERROR: client.JumpToRoot(" + ex.Message + ")")
                        Log_FTP("client.JumpToRoot(): exc. " + ex.Message)
                        If TypeOf ex Is ConectionLostException Then
                            JumpToRoot = 2
                        Else
                            JumpToRoot = 102
                        End If
                    End Try
                Case StorageProviderState.OperationPending
                    JumpToRoot = 11
            End Select
        End Function

        ''' <summary>
        ''' The status is 0 for complete, 1 for progress, 2 for error, 3 for canceled and 4 for an
        ''' internal up- or download error. The return value is only used for status 4: False asks
        ''' for an automatic retry.
        ''' </summary>
        Public Delegate Function fnCallback(status As Int32, args As OperationEventArgs, account As FTP_Account) As Boolean

        Public Sub SetCallback(fnCallback As fnCallback)
            Me.fncb = fnCallback
        End Sub

        ''' <summary>
        ''' err is 10 when idle, 0 when connected and 11 when an operation is pending. When there is
        ''' no client it returns False without touching err.
        ''' </summary>
        Public Function IsConnected(ByRef err As Int32) As Boolean
            If client Is Nothing Then
                Return False
            End If
            Select Case client.State
                Case StorageProviderState.Idle
                    err = 10
                    Return False
                Case StorageProviderState.Connected
                    err = 0
                    Return True
                Case StorageProviderState.OperationPending
                    err = 11
                    Return False
            End Select
            Return False
        End Function


        Private Sub client_OperationCanceled(ByVal sender As Object, ByVal args As OperationEventArgs) Handles client.OperationCanceled
            Log_FTP("client.OperationCanceled()" & args.Operation.ToString)
            If fncb IsNot Nothing Then
                fncb.Invoke(3, args, Me)
                ' The callback is cleared after the final event, so later events from the same
                ' client are not delivered to a finished caller.
                fncb = Nothing
            End If
        End Sub

        Private Sub client_OperationComplete(ByVal sender As Object, ByVal args As OperationEventArgs) Handles client.OperationComplete
            Log_FTP("client.OperationComplete()" & args.Operation.ToString)
            If fncb IsNot Nothing Then
                fncb.Invoke(0, args, Me)
                fncb = Nothing
            End If
        End Sub

        ''' <summary>
        ''' For internal errors during a download or upload, the callback first gets status 4. If it
        ''' returns False and a retry starts, the handler exits and keeps the callback for the
        ''' retried transfer. Otherwise the error is logged and reported as status 2.
        ''' </summary>
        Private Sub client_OperationError(ByVal sender As Object, ByVal args As OperationEventArgs) Handles client.OperationError
            Dim txt As String = args.Operation.ToString
            If TypeOf args Is OperationErrorEventArgs Then
                Dim heargs As OperationErrorEventArgs = CType(args, OperationErrorEventArgs)
                txt += " " + heargs.Message
                If heargs.Operation = Operation.Download Then
                    If heargs.Error = [Error].InternalError Then
                        If fncb IsNot Nothing Then
                            If fncb.Invoke(4, args, Me) = False Then
                                ' DownloadEntry_Retry returns False once its 15 retries are used
                                ' up or the client is not connected. That falls through to the
                                ' final error report.
                                If DownloadEntry_Retry() Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If

                If heargs.Operation = Operation.Upload Then
                    If heargs.Error = [Error].InternalError Then
                        If fncb IsNot Nothing Then
                            If fncb.Invoke(4, args, Me) = False Then
                                If Upload_Retry() Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If


            End If
            Log_FTP("ERROR: client.OperationError (" + txt + ")")
            If fncb IsNot Nothing Then
                fncb.Invoke(2, args, Me)
                fncb = Nothing
            End If
        End Sub


        Private Sub client_OperationProgress(ByVal sender As Object, ByVal args As OperationEventArgs) Handles client.OperationProgress
            Dim bytes As Int64 = -1L
            If TypeOf args Is OperationProgressEventArgs Then
                bytes = CType(args, OperationProgressEventArgs).Bytes
            End If
            Log_FTP("client.OperationProgress()" & args.Operation.ToString & "bytes: " & bytes.ToString)
            ' Progress keeps the callback, unlike the final events, so the same caller gets every
            ' progress step and then the final status.
            If fncb IsNot Nothing Then
                fncb.Invoke(1, args, Me)
            End If
        End Sub


        Public Function CurrentFolder() As Entry
            If client Is Nothing Then Return Nothing

            Return client.CurrentFolder
        End Function

        ''' <summary>
        ''' Returns 1 only when newDir is Nothing, and 2 otherwise. Problems are reported through
        ''' err: IsConnected codes, 2 on a lost connection, or 103.
        ''' </summary>
        Public Function ChangeDir(newDir As Entry, fnCallback As fnCallback, ByRef err As Int32) As Int32
            err = 0
            If newDir Is Nothing Then
                Return 1
            End If
            Try
                Log_FTP("client.ChangeFolder(" + newDir.Path + ")")
                If IsConnected(err) Then
                    SetCallback(fnCallback)
                    client.ChangeFolder(newDir)

                End If
            Catch ex As Exception
                Log_FTP("ERROR: client.ChangeFolder (" + ex.Message + ")")
                Log_FTP("client.ChangeFolder(): err" + ex.Message)
                If TypeOf ex Is ConectionLostException Then
                    err = 2
                Else
                    err = 103
                End If
            End Try
            Return 2 'cognize the error and remove extra confirmation
        End Function

        ''' <summary>
        ''' Re-sends the path stored by the last normal upload call on this account. The empty
        ''' arguments are not used on the retry path.
        ''' </summary>
        Private Function Upload_Retry() As Boolean
            Return upload("", Nothing, 0, True)
        End Function


        ''' <summary>
        ''' Static locals in an instance method are kept per account instance. They hold the path
        ''' and the remaining retry count, which is reset to 15 by each new, non-retry upload.
        ''' </summary>
        Public Function upload(localPath As String, fnCallback As fnCallback, ByRef err As Int32, Optional ByVal IsRetry As Boolean = False) As Boolean
            Static uploadRetries As Int32 = 0
            Static uploadLocalPath As String = ""

            If IsRetry Then
                If uploadRetries <= 0 Then Return False
                Dim lerr As Int32
                If Not IsConnected(lerr) Then Return False

                ' The counter drops before the attempt, so a retry that throws still uses up one
                ' of the 15 tries.
                uploadRetries -= 1
                Try
                    client.UploadFile(uploadLocalPath)
                Catch ex As Exception
                    Return False 'let the error proc run
                End Try

            Else
                err = 0
                uploadLocalPath = localPath
                uploadRetries = 15
                Try
                    Log_FTP("client.UploadFile(" + localPath + ")")
                    If IsConnected(err) Then
                        SetCallback(fnCallback)
                        client.UploadFile(localPath)
                    End If
                Catch ex As Exception
                    Log_FTP("ERROR: client.UploadFile (" + ex.Message + ")")
                    Log_FTP("client.UploadFile(): err " + ex.Message)
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    Else
                        err = 108
                    End If
                    err = 2 'cognize the error and remove extra confirmation
                End Try
            End If

            Return True
        End Function


        ''' <summary>
        ''' Dropbox only. It copies source into the client's current folder. Error 100 covers a
        ''' missing source, a source with no parent, no client, or a non-Dropbox account.
        ''' </summary>
        Public Sub copy(source As Entry, fnCallback As fnCallback, ByRef err As Int32)
            err = 0
            If source Is Nothing Then err = 100 : Exit Sub
            If source.Parent Is Nothing Then err = 100 : Exit Sub
            If client Is Nothing Then err = 100 : Exit Sub
            If Not IsDropbox() Then err = 100 : Exit Sub

            Try

                If IsConnected(err) Then
                    SetCallback(fnCallback)
                    client.CopyEntry(source, client.CurrentFolder)
                End If
            Catch ex As Exception
                Log_FTP("ERROR: FTP.Copy (" + ex.Message + ")")
                If TypeOf ex Is ConectionLostException Then
                    err = 2
                Else
                    err = 107
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Compares each child's display name with itemname, ignoring case. It uses the folder list
        ''' the client already holds and does not refresh it. Both files and folders match.
        ''' </summary>
        Public Function ItemExists(itemname As String) As Boolean
            If client.CurrentFolder Is Nothing Then Return False
            If client.CurrentFolder.Children Is Nothing Then Return False

            For Each e As Entry In client.CurrentFolder.Children
                If e.ToString.ToLower = itemname.ToLower Then
                    Return True
                End If
            Next
            Return False
        End Function

        '0 = does not exist
        '1 = name exists
        '2 = name+size exist
        Public Function FileExists(fname As String, fsize As Int64, ByRef fileEntry As Entry) As Int32
            If client.CurrentFolder Is Nothing Then Return 0
            If client.CurrentFolder.Children Is Nothing Then Return 0

            ' Only files are checked, and the first name match decides. For example, a name match
            ' with a different size returns 1. fileEntry is set for results 1 and 2 and left
            ' unchanged for 0.
            For Each e As Entry In client.CurrentFolder.Children
                If e.IsFolder = False Then
                    If e.ToString.ToLower = fname.ToLower Then
                        fileEntry = e
                        If e.Size = fsize Then
                            Return 2
                        Else
                            Return 1
                        End If
                    End If
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' No connection check is made. Any exception from Refresh is ignored, so err is set only
        ''' when there is no client.
        ''' </summary>
        Public Sub Refresh(fnCallback As fnCallback, ByRef err As Int32)
            If client Is Nothing Then
                err = 100
                Exit Sub
            End If
            Try
                SetCallback(fnCallback)
                client.Refresh()
            Catch ex As Exception
            End Try
        End Sub

        Public Sub CreateFolder(folderName As String, fnCallback As fnCallback, ByRef err As Int32)
            err = 0
            Try
                Log_FTP("client.CreateFolder(" + folderName + ")")
                If IsConnected(err) Then
                    SetCallback(fnCallback)
                    client.CreateFolder(folderName)
                End If
            Catch ex As Exception
                Log_FTP("ERROR: client.CreateFolder (" + ex.Message + ")")
                Log_FTP("client.CreateFolder() err: " + ex.Message)
                If TypeOf ex Is ConectionLostException Then
                    err = 2
                Else
                    err = 106
                End If
            End Try
        End Sub

        Public Sub DeleteEntry(entry As Entry, fnCallback As fnCallback, ByRef err As Int32)
            err = 0
            Try
                Log_FTP("client.DeleteEntry(" + entry.Path + ")")
                If IsConnected(err) Then
                    SetCallback(fnCallback)
                    client.DeleteEntry(entry)
                End If
            Catch ex As Exception
                Log_FTP("ERROR: client.DeleteEntry (" + ex.Message + ")")
                Log_FTP("client.DeleteEntry() err: " + ex.Message)
                If TypeOf ex Is ConectionLostException Then
                    err = 2
                Else
                    err = 109
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Repeats the entry and local path stored by the last normal DownloadEntry call on this
        ''' account.
        ''' </summary>
        Private Function DownloadEntry_Retry() As Boolean
            Return DownloadEntry(Nothing, "", Nothing, 0, True)
        End Function

        ''' <summary>
        ''' Returns False only for a missing entry or client, or when starting the download throws.
        ''' When not connected it returns True, with err holding the IsConnected code.
        ''' </summary>
        Public Function DownloadEntry(entry As Entry, localPath As String, fnCallback As fnCallback, ByRef err As Int32, Optional ByVal IsRetry As Boolean = False) As Boolean
            Static DownloadRetries As Int32 = 0
            Static dwEntry As Entry
            Static dwLocalPath As String = ""

            If IsRetry Then
                If DownloadRetries <= 0 Then Return False
                Dim lerr As Int32
                If Not IsConnected(lerr) Then Return False

                DownloadRetries -= 1
                Try
                    client.DownloadFile(dwEntry, dwLocalPath)
                Catch ex As Exception
                    Return False 'let the error proc run
                End Try
            Else
                err = 0
                ' The target is stored before the null check below, so a later retry uses whatever
                ' the most recent normal call supplied.
                dwEntry = entry
                dwLocalPath = localPath
                DownloadRetries = 15
                If entry Is Nothing OrElse client Is Nothing Then err = 107 : Return False
                Try
                    If IsConnected(err) Then
                        SetCallback(fnCallback)
                        client.DownloadFile(entry, localPath)
                    End If
                Catch ex As Exception
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    ElseIf ex.Message = "localPath is null or empty" Then
                        err = 113
                    Else
                        err = 110
                    End If
                    Return False
                End Try
            End If

            Return True
        End Function


    End Class

    ''' <summary>
    ''' One row in the file browser. With no entry it stands for an account's root, named after the
    ''' account. Otherwise it wraps a storage entry from that account's client.
    ''' </summary>
    Public Class VirtualItem
        Private entry As Entry = Nothing
        Public account As FTP_Account
        Public Attributes As IO.FileAttributes = IO.FileAttributes.Archive

        Friend Function GetEntry() As Entry
            Return entry
        End Function


        Public ReadOnly Property IsFolder() As Boolean
            Get
                If entry Is Nothing Then Return True
                Return entry.IsFolder
            End Get
        End Property

        Public Function Directory() As String
            If entry IsNot Nothing Then
                ' Any root spelling gives "". Other paths go through GetDirectoryName, which on
                ' Windows returns "\docs" for "/docs/a.txt" and "\" for "/a.txt". The "\" result
                ' is then turned into "".
                If entry.Path Is Nothing OrElse entry.Path = "/" OrElse entry.Path = "\" OrElse entry.Path = "" Then
                    Return ""
                Else
                    Dim p As String = IO.Path.GetDirectoryName(entry.Path)
                    If p = "\" Then p = ""
                    Return p
                End If
            ElseIf account IsNot Nothing Then
                Return account.Name
            End If
            Return ""
        End Function

        Public Function IsRoot() As Boolean
            Return entry Is Nothing
        End Function

        ''' <summary>
        ''' True for an entry directly under the storage root: it has a parent, but that parent has
        ''' none.
        ''' </summary>
        Public Function IsRootChild() As Boolean
            If entry Is Nothing Then Return False
            If entry.Parent Is Nothing Then Return False
            If entry.Parent.Parent Is Nothing Then Return True
            Return False
        End Function


        Public Function LastWriteTime() As Date
            If entry IsNot Nothing AndAlso entry.Date.HasValue Then
                Return entry.Date.Value
            End If
            ' Entries without a date and account roots report DateTime.GetLocalTime, not a stored
            ' time.
            Return DateTime.GetLocalTime
        End Function

        Public Function name() As String
            Dim s As String = ""
            ' Any exception from the entry's ToString is ignored. A Nothing result becomes "", so
            ' callers always get a string.
            Try
                If entry IsNot Nothing Then
                    s = entry.ToString
                ElseIf account IsNot Nothing Then
                    s = account.Name
                End If
            Catch
            End Try
            If s = Nothing Then s = ""
            Return s
        End Function


        Public Function parentName() As String
            If entry IsNot Nothing AndAlso entry.Parent IsNot Nothing Then
                Return entry.Parent.ToString()
            End If
            Return ""
        End Function

        Public Function accountName() As String
            If account IsNot Nothing Then
                Return account.Name
            End If
            Return ""
        End Function

        Public Function Size() As Long
            If entry Is Nothing Then Return 0
            Return entry.Size
        End Function

        Public Sub New(account As FTP_Account, entry As Entry)
            Me.entry = entry
            Me.account = account
        End Sub


        ''' <summary>
        ''' The callback is set before acting, because JumpToRoot reports through it. Any nonzero
        ''' err then clears it, so a caller that saw a failure gets no stray events.
        ''' </summary>
        Public Sub StepIn(fnCallback As FTP_Account.fnCallback, ByRef err As Int32)
            account.SetCallback(fnCallback)
            If entry Is Nothing Then
                err = account.JumpToRoot()
            ElseIf entry.IsFolder Then
                Try
                    If account.IsConnected(err) Then
                        account.client.ChangeFolder(entry)

                    End If
                Catch ex As Exception
                    Log_FTP("ERROR: vi.StepIn (" + ex.Message + ")")
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    Else
                        err = 103
                    End If
                End Try
            Else
                ' A file entry cannot be entered and gets error 100.
                err = 100
            End If
            If err <> 0 Then
                account.SetCallback(Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Error 100 unless the entry has a grandparent, so the root and its direct children cannot
        ''' step out. It calls the client's JumpToParent, which acts on the client's current folder,
        ''' not on this entry's path.
        ''' </summary>
        Public Sub StepOut(fnCallback As FTP_Account.fnCallback, ByRef err As Int32)
            If entry Is Nothing Then err = 100 : Exit Sub
            If entry.Parent Is Nothing Then err = 100 : Exit Sub
            If entry.Parent.Parent Is Nothing Then err = 100 : Exit Sub

            Try
                If account.IsConnected(err) Then
                    account.SetCallback(fnCallback)
                    account.client.JumpToParent()


                End If
            Catch ex As Exception
                Log_FTP("ERROR: vi.StepOut (" + ex.Message + ")")
                If TypeOf ex Is ConectionLostException Then
                    err = 2
                Else
                    err = 111
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Opens the folder that contains this entry. An account root or an entry without a parent
        ''' gets 100.
        ''' </summary>
        Public Sub StepTo(fnCallback As FTP_Account.fnCallback, ByRef err As Int32)
            If entry Is Nothing Then
                err = 100
            ElseIf entry.Parent Is Nothing Then
                err = 100
            Else
                Try
                    If account.IsConnected(err) Then
                        account.SetCallback(fnCallback)
                        account.client.ChangeFolder(entry.Parent)
                    End If
                Catch ex As Exception
                    Log_FTP("ERROR: vi.StepTo (" + ex.Message + ")")
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    Else
                        err = 103
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The callback is set only when connected. When not connected, err keeps the IsConnected
        ''' code and no rename is requested.
        ''' </summary>
        Public Sub Rename(NewName As String, fnCallback As FTP_Account.fnCallback, ByRef err As Int32)
            If entry Is Nothing Then
                err = 100
            Else
                Try
                    If account.IsConnected(err) Then
                        account.SetCallback(fnCallback)
                        account.client.RenameEntry(entry, NewName)
                    End If
                Catch ex As Exception
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    Else
                        err = 111
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Asks the client for a share link to the entry. The result reaches the caller only
        ''' through the callback's event arguments.
        ''' </summary>
        Public Sub GetLink(fnCallback As FTP_Account.fnCallback, ByRef err As Int32)
            If entry Is Nothing Then
                err = 100
            Else
                Try
                    If account.IsConnected(err) Then
                        account.SetCallback(fnCallback)
                        account.client.ShareLink(entry)
                    End If
                Catch ex As Exception
                    If TypeOf ex Is ConectionLostException Then
                        err = 2
                    Else
                        err = 111
                    End If
                End Try
            End If
        End Sub


    End Class

End Class
End Namespace
