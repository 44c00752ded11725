' Fills the reader's file list box from three sources: a local directory, a virtual folder inside
' a ZIP archive, or an FTP folder tree. Each source builds a list of clsFileProps, sorts it with
' the shared clsFileProps.FileSorting setting and replaces the box's items between BeginUpdate and
' EndUpdate. FTP commands first fill shared FTP_ state: the account, the folder shown before the
' command, the name to reselect, the main command and the counters. They then start a request or
' push work onto FTP_cmdData and hand control to an interruptable status box, which polls a ready
' flag and ends in FTP_Finished. FTP_Finished refills the list, reselects an item, raises
' ContentChanged and reports either success or the error code that FTP_ParseError chose.
Imports System.IO
Imports Evvelio.Net.Storage

Partial Public Class FormReader
    Partial Public Class clsFileListBox

        ''' <summary>
        ''' Lists the folder's subfolders first and its files second, keeping only entries that
        ''' FileFilter.ShowThis accepts, and adds the FTP account folders at the root. It returns
        ''' False without changing FileList when the folder is missing or cannot be listed, and
        ''' returns True after the list is reloaded.
        ''' </summary>
        Private Function fill_filelist(Optional ByVal di_path As String = "", Optional ByVal SetFocus As Boolean = True) As Boolean
            Dim di As System.IO.DirectoryInfo
            Dim dirs() As System.IO.DirectoryInfo
            Dim subdir As System.IO.DirectoryInfo
            Dim dircount As Integer
            Dim itms() As System.IO.FileInfo
            Dim entries As List(Of clsFileProps) = New List(Of clsFileProps)
            Dim maxItr As Integer
            Dim fli As System.IO.FileInfo
            Dim currFilelistItem As clsFileProps

            ' An empty path means the box's current folder as returned by DI_actualpath.
            If di_path = "" Then di_path = DI_actualpath()
            If Not SuppressBusyBeep Then Braille.Busy.startPercent(Strings.FilelistboxControl.H_LoadingFilelist, 0)

            di = New IO.DirectoryInfo(di_path)

            If (Not di.Exists) Then
                Audio.BusyBeep_Stop(False)
                Return False
            End If
            ' currentParent is replaced before listing is tried, so if a listing step below fails
            ' it already points at the new folder while FileList still shows the old entries.
            currentParent = New clsFileProps(di)

            ' GetDirectories throws for unreadable folders; the exception is swallowed and turned
            ' into a False result.
            Try
                dirs = di.GetDirectories()
            Catch ex As Exception
                Audio.BusyBeep_Stop(False)
                Return False
            End Try

            If dirs Is Nothing Then
                Audio.BusyBeep_Stop(False)
                Return False
            End If

            Try
                itms = di.GetFiles()
            Catch ex As Exception
                Audio.BusyBeep_Stop(False)
                Return False
            End Try
            If itms Is Nothing Then
                Audio.BusyBeep_Stop(False)
                Return False
            End If

            ' The total counts every entry, including those the filter hides, so the percentage
            ' reaches 100 on the last file. With 3 folders and 7 files it is 10, and after the
            ' fourth entry 100*4\10 gives 40. When the total is 0 neither loop runs, so no
            ' division by zero occurs.
            maxItr = dirs.GetLength(0) + itms.GetLength(0)
            dircount = 0
            For Each subdir In dirs
                If FileFilter.ShowThis(subdir) Then
                    entries.Add(New clsFileProps(subdir))
                End If
                ' The counter is shared by both loops, which keeps the percentage continuous from
                ' folders into files.
                dircount += 1
                Braille.Busy.updatePercent(100 * dircount \ maxItr)
            Next

            For Each fli In itms
                If FileFilter.ShowThis(fli) Then
                    entries.Add(New clsFileProps(fli))
                End If
                dircount += 1
                Braille.Busy.updatePercent(100 * dircount \ maxItr)
            Next

            'Show the list of FTP entries if FTP is demanded and the path is the root
            If FileFilter.ShowFTPFolders And di_path = "\" Then
                ' FTP account folders appear only when the path is exactly "\" and the filter asks
                ' for them. They are sorted together with the local entries.
                entries.AddRange(Tools.FTP.GetFolderList)
            End If

            ' FileSorting is shared by every clsFileProps and is read by its comparison, so it
            ' must be set before Sort. It also affects later sorts elsewhere.
            clsFileProps.FileSorting = FileSorting
            entries.Sort()

            ' Repainting is suspended while the items are cleared and re-added, so the list is not
            ' redrawn once per item.
            FileList.BeginUpdate()
            FileList.Items.Clear()

            For Each currFilelistItem In entries
                FileList.Items.Add(currFilelistItem)
            Next
            FileList.EndUpdate()
            ' Focus and selection of the first item happen only when the caller asks for them and
            ' the box is visible. Otherwise nothing is selected after the Clear.
            If (SetFocus AndAlso FileList.Visible) Then
                FileList.Focus()
                If FileList.Items.Count > 0 Then FileList.SelectedIndex = 0
            End If
            Braille.Busy.stop()
            Return True

        End Function


        ''' <summary>
        ''' Public wrapper that swallows any exception from the search. If no item matches, the
        ''' current selection stays as it is.
        ''' </summary>
        Public Sub SelectItem(ByVal itemname As String)
            Try
                filelist_selectName(itemname)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Linear search over the list. The first item whose name matches wins, so with duplicate
        ''' names later items are never selected.
        ''' </summary>
        Private Sub filelist_selectName(ByVal name As String)
            Dim listItm As clsFileProps

            For Each listItm In FileList.Items
                If listItm.name = name Then
                    FileList.SelectedItem = listItm
                    Exit For
                End If
            Next

        End Sub

        ''' <summary>
        ''' Lists the archive entries under VirtPath. Unlike fill_filelist, it leaves currentParent
        ''' alone. An empty result keeps the old list and returns False, and a successful fill
        ''' always takes focus and selects the first item.
        ''' </summary>
        Private Function ZIP_FillFilelist(ByVal Zipfile As String, ByVal VirtPath As String) As Boolean
            If Not SuppressBusyBeep Then _
                         Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
            Dim Items As New List(Of clsFileProps)
            Dim item As Tools.Zip.ZipArchive_Item
            Dim ZipList As ArrayList = Tools.Zip.ZipArchive_GetItems(Zipfile, VirtPath)
            Dim FilelistItem As clsFileProps

            For Each item In ZipList
                Items.Add(New clsFileProps(item))
            Next item
            If Items.Count > 0 Then
                clsFileProps.FileSorting = Me.FileSorting
                Items.Sort()
                Me.FileList.BeginUpdate()
                Me.FileList.Items.Clear()
                For Each FilelistItem In Items
                    FileList.Items.Add(FilelistItem)
                Next
                Me.FileList.EndUpdate()

                FileList.Focus()
                If Me.FileList.Items.Count > 0 Then Me.FileList.SelectedIndex = 0

                Audio.BusyBeep_Stop(False)
                Return True
            Else
                Audio.BusyBeep_Stop(False)
                Return False
            End If

        End Function
        ''' <summary>
        ''' For a virtual parent, joins vi.Directory with the parent's name wrapped in backslashes;
        ''' a name of "" or "/" adds nothing. For example, Directory "\acct" and name "docs" give
        ''' "\acct\docs\". A local parent yields "".
        ''' </summary>
        Public Function FTP_GetVirtualPath() As String
            If ParentFolder_IsVirtual() Then
                Dim rel_path As String = Me.currentParent.vi.Directory
                If Me.currentParent.name <> "" And Me.currentParent.name <> "/" Then _
                    rel_path &= "\" & Me.currentParent.name & "\"
                FTP_GetVirtualPath = rel_path
            Else
                FTP_GetVirtualPath = ""
            End If
        End Function

#Region "FTP"


        ''' <summary>
        ''' Clears the command stack and resets the error code, the cancel counter, the overwrite
        ''' choices and all planned, transferred and discarded counters. Callers set FTP_account,
        ''' FTP_CurrentFolder, FTP_SelectItem and FTP_mainCmd around this call, because it does not
        ''' touch them.
        ''' </summary>
        Private Sub FTP_InitVariables()
            FTP_cmdData.Clear()
            FTP_Err = enFTPerror.Success
            FTP_CancelledByUser = 0
            FTP_modeComplete = 0
            FTP_overwriteThis = False
            FTP_overwriteAll = False
            FTP_FoldersToBeTransferred = 0
            FTP_FilesToBeTransferred = 0
            FTP_BytesToBeTransferred = 0
            FTP_transferredFolders = 0
            FTP_transferredFiles = 0
            FTP_transferredBytes = 0
            FTP_transferredBytesInProgress = 0
            FTP_FoldersDiscarded = 0
            FTP_FilesDiscarded = 0
            FTP_BytesDiscarded = 0
        End Sub

        ''' <summary>
        ''' Wraps the folder and each of its children in a VirtualItem bound to the account, and
        ''' makes the folder the new currentParent. It does not set focus or selection; FTP_Finished
        ''' does that afterwards.
        ''' </summary>
        Private Sub FTP_FillList(ByVal folderEntry As Entry, ByVal account As Pronto.Tools.FTP.FTP_Account)
            Tools.FTP.Log_FTP("FTP_FillList()")
            Dim item As Entry
            Dim FTP_Items As New List(Of clsFileProps)
            Dim virtItem, parentVirtItem As Tools.FTP.VirtualItem
            Dim FilelistItem As clsFileProps

            parentVirtItem = New Tools.FTP.VirtualItem(account, folderEntry)
            Me.currentParent = New clsFileProps(parentVirtItem)

            For Each item In folderEntry.Children
                virtItem = New Tools.FTP.VirtualItem(account, item)
                FilelistItem = New clsFileProps(virtItem)
                FTP_Items.Add(FilelistItem)
            Next

            clsFileProps.FileSorting = FileSorting
            FTP_Items.Sort()

            FileList.BeginUpdate()
            FileList.Items.Clear()
            For Each FilelistItem In FTP_Items
                Me.FileList.Items.Add(FilelistItem)
            Next
            FileList.EndUpdate()
            Tools.FTP.Log_FTP("FTP_FillList().End")
        End Sub


        ''' <summary>
        ''' Runs when the status box closes, or is called directly when a command cannot start; the
        ''' dialog result is not read. If the connection is lost or any link from the account down
        ''' to the folder's children is missing, the list returns to the local root "\" with the
        ''' account entry preselected. The client is then disconnected if still connected and
        ''' dropped, so the next navigation finds no client.
        ''' </summary>
        Private Sub FTP_Finished(ByVal result As DialogResult)
            If (FTP_Err = enFTPerror.FTPconnectionLost OrElse FTP_account Is Nothing OrElse FTP_account.client Is Nothing OrElse
                 FTP_account.client.CurrentFolder Is Nothing OrElse FTP_account.client.CurrentFolder.Children Is Nothing) Then
                fill_filelist("\")
                If FTP_account IsNot Nothing Then FTP_SelectItem = FTP_account.Name
                If FTP_account IsNot Nothing AndAlso FTP_account.client IsNot Nothing Then
                    If FTP_account.client.State = StorageProviderState.Connected Then
                        FTP_account.client.Disconnect()
                    End If
                    FTP_account.client = Nothing
                End If

            Else

                ' After a download the local folder is reloaded, since files were written into
                ' actualpath.
                If FTP_mainCmd = FTP_cmdData.enCmd.DownloadFile Then
                    fill_filelist()
                ElseIf FTP_Err <> 0 AndAlso FTP_CurrentFolder IsNot Nothing Then
                    FTP_FillList(FTP_CurrentFolder, FTP_account)
                Else
                    FTP_FillList(FTP_account.CurrentFolder, FTP_account)
                End If

                'fill the listbox
            End If
            FileList.Focus()
            ' Reselects the name the command chose, such as the new name after a rename or the
            ' folder just left after stepping out.
            If FTP_SelectItem <> "" Then filelist_selectName(FTP_SelectItem)
            RaiseEvent ContentChanged()
            If FTP_Err = enFTPerror.Success Then
                FTP_ShowSucccess()
            Else
                FTP_ShowError()
            End If

        End Sub

        ''' <summary>
        ''' Maps a storage library failure to an enFTPerror according to the operation that failed.
        ''' A user cancel overrides whatever error was reported, and events that carry no error
        ''' details count as CopyFilesFailed.
        ''' </summary>
        Private Sub FTP_ParseError(ByVal args As Evvelio.Net.Storage.OperationEventArgs)
            If FTP_CancelledByUser > 0 Then
                FTP_Err = enFTPerror.UserAborted
                Exit Sub
            End If
            If Not (TypeOf args Is OperationErrorEventArgs) Then
                FTP_Err = enFTPerror.CopyFilesFailed
                Exit Sub
            End If

            Dim errmsg As String = "", errType As Evvelio.Net.Storage.Error = CType(0, [Error])
            errmsg = CType(args, OperationErrorEventArgs).Message
            errType = CType(args, OperationErrorEventArgs).Error

            Try
                If args.Operation = Operation.ChangeFolder OrElse args.Operation = Operation.Connect Then
                    Select Case errType
                        Case [Error].PathNotFound
                            FTP_Err = enFTPerror.FolderNotFound
                        Case [Error].OpenDataConnectionFailed
                            FTP_Err = enFTPerror.NoDataConn
                        Case [Error].BadTokenType, [Error].FileActionNotTaken, [Error].PageTypeUnknown
                            FTP_Err = enFTPerror.LoginFailed
                        Case [Error].NotLoggedIn
                            FTP_Err = enFTPerror.LoginWithParamFailed
                            ' The library's own message is kept so FTP_ShowError can show it for
                            ' this case.
                            FTP_ErrMsg = Strings.FilelistboxControl.FTP_ConnectionError & " " & errmsg
                        ' These codes, like every unlisted one, end as FolderNotFound, so any
                        ' failed connect or folder change other than the four cases above is
                        ' reported as a missing folder.
                        Case [Error].NoError, [Error].HostNotAvailable, [Error].TransferAborted _
                                , [Error].ActionAborted, [Error].UserOverQuota, [Error].FileUnavailable _
                                , [Error].FilenameNotAllowed, [Error].BadRequest, [Error].BadCommand _
                                , [Error].Timeout, [Error].Forbidden, [Error].ServiceShuttingDown
                            FTP_Err = enFTPerror.FolderNotFound

                        Case Else
                            FTP_Err = enFTPerror.FolderNotFound
                    End Select
                ElseIf args.Operation = Operation.CreateFolder Then
                    If errType = [Error].FilenameNotAllowed Then
                        FTP_Err = enFTPerror.BadFolderName

                    ElseIf errType = [Error].AlreadyExists Then
                        FTP_Err = enFTPerror.FolderAlreadyExists
                    Else
                        FTP_Err = enFTPerror.CreateFolderFailed
                    End If
                ElseIf args.Operation = Operation.Download Then
                    If errType = [Error].OpenDataConnectionFailed Then
                        FTP_Err = enFTPerror.NoDataConn
                    Else
                        FTP_Err = enFTPerror.DownloadFailed
                    End If
                ElseIf args.Operation = Operation.Upload Then
                    Select Case errType
                        ' An aborted action during upload is reported the same way as lack of
                        ' space.
                        Case [Error].NotEnoughSpace, [Error].UserOverQuota, [Error].ActionAborted
                            FTP_Err = enFTPerror.NotEnoughFreeSpace
                        Case Else
                            FTP_Err = enFTPerror.UploadFailed
                    End Select
                ElseIf args.Operation = Operation.CopyEntry Then
                    FTP_Err = enFTPerror.CopyFileFailed
                Else
                    FTP_Err = enFTPerror.CopyFilesFailed
                End If

            Catch ex As Exception
                ' Any exception while reading or casting the event data falls back to the generic
                ' failure.
                FTP_Err = enFTPerror.CopyFilesFailed
            End Try
        End Sub

        ''' <summary>
        ''' Turns FTP_Err into a localized message; several codes share one text. Unknown codes show
        ''' the connection error text followed by the enum name. A user abort is spoken as a hint
        ''' only, every other message opens an error box, and an empty message shows nothing.
        ''' </summary>
        Private Sub FTP_ShowError()
            Dim ErrMsg As String = ""
            Select Case FTP_Err
                Case enFTPerror.Success
                    ErrMsg = ""
                Case enFTPerror.NetworkNotAvailable
                    ErrMsg = Strings.FilelistboxControl.FTP_ServerNotFound
                Case enFTPerror.ServerNotFound
                    ErrMsg = Strings.FilelistboxControl.FTP_LostConnection
                Case enFTPerror.LoginFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_AuthenticationFailed
                Case enFTPerror.ServerNotResponding, enFTPerror.AccessDenied, enFTPerror.FolderNotFound
                    ErrMsg = Strings.FilelistboxControl.FTP_ServerNotFound
                Case enFTPerror.NoDataConn
                    ErrMsg = Strings.FilelistboxControl.FTP_NoDataConn

                Case enFTPerror.Busy
                    ErrMsg = Strings.FilelistboxControl.FTP_Busy

                Case enFTPerror.ConnectionError, enFTPerror.UnknownError
                    ErrMsg = Strings.FilelistboxControl.FTP_ConnectionError

                Case enFTPerror.CreateFolderFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_CreateFolderFailed

                Case enFTPerror.FolderAlreadyExists
                    ErrMsg = Strings.FilelistboxControl.FTP_FolderAlreadyExists

                Case enFTPerror.BadFolderName
                    ErrMsg = Strings.FilelistboxControl.FTP_BadFolderName

                Case enFTPerror.ListFolderFailed, enFTPerror.ChangeFolderFailed, enFTPerror.DeleteFolderFailed, enFTPerror.CopyFolderFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_ConnectionError
                Case enFTPerror.CopyFileFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_CopyFileFailed
                Case enFTPerror.UploadFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_UploadFailed

                Case enFTPerror.DeleteFileFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_DeleteFailed

                Case enFTPerror.DownloadFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_DownloadFailed

                Case enFTPerror.RenameFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_RenameFailed

                Case enFTPerror.InvalidDestination
                    ErrMsg = Strings.FilelistboxControl.FTP_InvalidDestination

                Case enFTPerror.NotEnoughFreeSpace
                    ErrMsg = Strings.FilelistboxControl.FTP_NotEnoughSpace

                Case enFTPerror.CopyFilesFailed
                    ErrMsg = Strings.FilelistboxControl.FTP_ConnectionError

                Case enFTPerror.UserAborted
                    ErrMsg = Strings.FilelistboxControl.FTP_UserAborted
                Case enFTPerror.LoginWithParamFailed
                    ' Uses the text stored by FTP_ParseError, which includes the server's message.
                    ErrMsg = FTP_ErrMsg
                Case enFTPerror.FTPconnectionLost
                    ErrMsg = Strings.FilelistboxControl.FTP_ServerNotFound
                Case Else
                    ErrMsg = Strings.FilelistboxControl.FTP_ConnectionError & " " & FTP_Err.ToString
            End Select
            If ErrMsg.Length > 0 Then
                If FTP_Err = enFTPerror.UserAborted Then
                    StandardDialogs.MsgBox.ShowMessage(ErrMsg, StandardDialogs.MsgBox.enMessageType.hint_speechonly)
                Else
                    Pronto.StandardDialogs.MsgBox.ShowMessage(ErrMsg, StandardDialogs.MsgBox.enMessageType.[error])
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only upload, download, copy, delete and get-link announce success; navigation, rename
        ''' and folder creation stay silent. The placeholders _FILES_, _BYTES_ and _FOLDERS_ are
        ''' replaced with the transferred counters, so 3 files and 2048 bytes turn "_FILES_ files,
        ''' _BYTES_ bytes" into "3 files, 2048 bytes".
        ''' </summary>
        Private Sub FTP_ShowSucccess()
            Dim ErrMsg As String = ""
            Select Case FTP_mainCmd
                Case FTP_cmdData.enCmd.UploadFile
                    ErrMsg = Strings.FilelistboxControl.FTP_UploadFinished
                Case FTP_cmdData.enCmd.DownloadFile
                    ErrMsg = Strings.FilelistboxControl.FTP_DownloadFinished
                Case FTP_cmdData.enCmd.CopyDropboxFile
                    ErrMsg = Strings.FilelistboxControl.FTP_CopyFinished
                Case FTP_cmdData.enCmd.DeleteFile
                    ErrMsg = Strings.FilelistboxControl.FTP_DeleteFinished
                Case FTP_cmdData.enCmd.GetLink
                    ErrMsg = Strings.FilelistboxControl.FTP_LinkCreated
                Case Else
                    ErrMsg = ""
            End Select

            If ErrMsg.Length > 0 Then
                ErrMsg = ErrMsg.Replace("_FILES_", FTP_transferredFiles.ToString).Replace("_BYTES_", FTP_transferredBytes.ToString)
                ErrMsg = ErrMsg.Replace("_FOLDERS_", FTP_transferredFolders.ToString)
                Pronto.StandardDialogs.MsgBox.ShowMessage(ErrMsg, StandardDialogs.MsgBox.enMessageType.hint)
            End If
        End Sub


        ''' <summary>
        ''' Starts an asynchronous step into, out of or to a folder, or a refresh, for the given
        ''' virtual item. It remembers the folder shown now so that FTP_Finished can return to it on
        ''' error. A navigation still pending sets Busy, and the request is skipped.
        ''' </summary>
        Private Sub FTP_DoNavigate(ByVal vi As Tools.FTP.VirtualItem, ByVal cmd As enFTPCmd)

            FTP_account = vi.account
            If currentParent.vi Is Nothing Then
                FTP_CurrentFolder = Nothing
            Else
                FTP_CurrentFolder = currentParent.vi.GetEntry
            End If
            FTP_SelectItem = ""
            FTP_InitVariables()

            If Not FTP_Nav_ready Then
                Tools.FTP.Log_FTP("FTP_DoNavigate: busy")
                FTP_Err = enFTPerror.Busy
            End If

            ' Opening an account root skips the connection check, so StepIn runs even when the
            ' client is not connected. Every other command needs a connected client.
            If cmd = enFTPCmd.open And vi.IsRoot Then
                'do not navigate only set path
            ElseIf FTP_account.client Is Nothing OrElse FTP_account.client.State <> StorageProviderState.Connected Then
                FTP_Err = enFTPerror.FTPconnectionLost
            End If

            If FTP_Err = enFTPerror.Success Then
                FTP_Nav_ready = False
                Select Case cmd
                    Case enFTPCmd.open
                        FTP_mainCmd = FTP_cmdData.enCmd.step_in
                        ' FTP_Err is passed into the call. If it comes back with an error, the
                        ' ready flag is restored below.
                        vi.StepIn(AddressOf FTP_Nav_Callback, FTP_Err)

                    Case enFTPCmd.step_out
                        FTP_mainCmd = FTP_cmdData.enCmd.step_out
                        ' After stepping out, the folder just left is reselected by name.
                        FTP_SelectItem = vi.parentName()
                        vi.StepOut(AddressOf FTP_Nav_Callback, FTP_Err)

                    Case enFTPCmd.step_to
                        FTP_mainCmd = FTP_cmdData.enCmd.step_to
                        FTP_SelectItem = vi.name()
                        vi.StepTo(AddressOf FTP_Nav_Callback, FTP_Err)
                    Case enFTPCmd.refresh
                        FTP_mainCmd = FTP_cmdData.enCmd.ChDir
                        FTP_SelectItem = vi.name()
                        ' A refresh re-reads the folder through the account and keeps the same
                        ' item selected.
                        FTP_account.Refresh(AddressOf FTP_Nav_Callback, FTP_Err)
                End Select
                If FTP_Err <> enFTPerror.Success Then FTP_Nav_ready = True
            End If
            ' FTP_Nav_ready is cleared before the request, whose answer may come at once on its own
            ' thread, and set again when it could not start. The status box polls FTP_Nav_Poll until
            ' FTP_Nav_Callback or the third interrupt sets the flag again, and then calls FTP_Finished.
            If FTP_Err = enFTPerror.Success Then
                StandardDialogs.StatusBox.ShowInterruptable(Strings.FilelistboxControl.FTP_ConnectingToServer, Strings.FilelistboxControl.FTP_ConnectingToServer, Nothing, vi,
                   AddressOf FTP_Nav_InterruptWork, AddressOf FTP_Nav_Poll, AddressOf FTP_Finished, 0, 1000, 50)
            Else
                ' Failures found before starting skip the status box and go straight to
                ' FTP_Finished. For FTPconnectionLost, that returns the list to the local root.
                FTP_Finished(Windows.Forms.DialogResult.Abort)
            End If
        End Sub

        ''' <summary>
        ''' Receives library events. Status 1 is progress, and it cancels the operation once the
        ''' user has interrupted. Status 2 is an error, which is parsed before the flag is released.
        ''' Status 3 is an abort and 0 is completion. Other values are ignored, and the result is
        ''' always False.
        ''' </summary>
        Private Function FTP_Nav_Callback(ByVal status As Integer, ByVal args As Evvelio.Net.Storage.OperationEventArgs, ByVal account As Tools.FTP.FTP_Account) As Boolean
            Select Case status
                Case 1
                    If FTP_CancelledByUser > 0 AndAlso TypeOf args Is Evvelio.Net.Storage.OperationProgressEventArgs Then
                        Dim eventarg As Evvelio.Net.Storage.OperationProgressEventArgs = CType(args, Evvelio.Net.Storage.OperationProgressEventArgs)
                        eventarg.Cancel = True
                    End If
                Case 2
                    FTP_ParseError(args)
                    FTP_Nav_ready = True
                Case 3
                    FTP_Err = enFTPerror.UserAborted
                    FTP_Nav_ready = True
                Case 0
                    FTP_Nav_ready = True
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Each interrupt raises the counter. The first two only let the progress callback cancel
        ''' the running operation, while the third forces UserAborted and releases the poll without
        ''' waiting for the library. For example, counts 1 and 2 just request cancellation, and
        ''' count 3 ends the wait.
        ''' </summary>
        Private Sub FTP_Nav_InterruptWork()
            Tools.FTP.Log_FTP("FTP_DoCmd_InterruptWork")
            FTP_CancelledByUser += 1
            If FTP_CancelledByUser >= 3 Then
                FTP_Err = enFTPerror.UserAborted
                FTP_Nav_ready = True
            End If
        End Sub

        ''' <summary>
        ''' The status box keeps waiting while this returns False.
        ''' </summary>
        Private Function FTP_Nav_Poll() As Boolean
            Return FTP_Nav_ready
        End Function


        ''' <summary>
        ''' Queues a download of the selected items into the local folder. The commands are pushed
        ''' in this order: one download per item, then AskDownload, then one GetFolderData per
        ''' folder. Selected files are counted here, so two files of 100 and 250 bytes give 2 files
        ''' and 350 bytes. Folder contents are counted by GetFolderData.
        ''' </summary>
        Public Sub FTP_Download(ByVal items As List(Of clsFileProps))
            ' An empty selection returns before any shared state is changed.
            If items.Count <= 0 Then Exit Sub

            ' The first item's account is used for the whole batch.
            FTP_account = items.Item(0).vi.account
            ' With no remembered folder and DownloadFile as the main command, FTP_Finished reloads
            ' the local folder afterwards.
            FTP_CurrentFolder = Nothing
            FTP_SelectItem = items.Item(0).name
            FTP_mainCmd = FTP_cmdData.enCmd.DownloadFile
            FTP_InitVariables()
            Dim actitem As clsFileProps

            For Each actitem In items
                If actitem.isFolder Then
                    ' Trailing slashes are trimmed from the target, so "\Books\" becomes "\Books".
                    FTP_cmdData.Push(FTP_cmdData.enCmd.DownloadFolder, actitem.vi.GetEntry, Nothing, actualpath.TrimEnd("\/".ToCharArray))
                Else
                    FTP_cmdData.Push(FTP_cmdData.enCmd.DownloadFile, actitem.vi.GetEntry, Nothing, actualpath.TrimEnd("\/".ToCharArray))
                End If
            Next

            FTP_cmdData.Push(FTP_cmdData.enCmd.AskDownload, Nothing, Nothing, "")

            For Each actitem In items
                If actitem.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.GetFolderData, actitem.vi.GetEntry, Nothing, actualpath.TrimEnd("\/".ToCharArray))
                Else
                    FTP_FilesToBeTransferred += 1
                    FTP_BytesToBeTransferred += actitem.vi.GetEntry.Size
                End If
            Next
            Dim msg As String, msgShort As String

            msg = Strings.FilelistboxControl.FTP_CountingFilesAndFolders
            msgShort = msg
            ' The focus setting is changed here and is not restored by this method.
            StandardDialogs.StatusBox.KeepFocused = False
            StandardDialogs.StatusBox.ShowInterruptable(msg, msgShort, Nothing, Nothing,
             AddressOf FTP_stack_InterruptWork, AddressOf FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)
        End Sub

#End Region

        ''' <summary>
        ''' Queues creation of a folder inside the displayed FTP folder, selects the new name
        ''' afterwards and shows a status box with the folder name put into the message.
        ''' </summary>
        Public Sub FTP_NewFolder(ByVal fullname As String)

            If currentParent Is Nothing Then Exit Sub

            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            Dim actDropboxFolder As Entry = currentParent.vi.GetEntry
            FTP_SelectItem = fullname
            FTP_mainCmd = FTP_cmdData.enCmd.CreateFolder
            FTP_InitVariables()

            ' If the client's current folder differs from the one shown, a ChDir is pushed first
            ' so the folder is created where the user sees it.
            If actDropboxFolder.Path <> FTP_account.CurrentFolder.Path Then
                FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, actDropboxFolder, Nothing, "")
            End If
            FTP_cmdData.Push(FTP_cmdData.enCmd.CreateFolder, Nothing, Nothing, fullname)
            Dim msg As String = Strings.FilelistboxControl.FTP_CreatingFolder
            msg = msg.Replace("_FOLDER_", fullname)
            Dim msgShort As String = msg

            StandardDialogs.StatusBox.ShowInterruptable(msg, msgShort, Nothing, Nothing,
            AddressOf FTP_stack_InterruptWork, AddressOf FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)

        End Sub

        ''' <summary>
        ''' Queues a rename of the item at currentPosition and selects the new name afterwards. It
        ''' returns SrcNotFound only when there is no parent; otherwise it returns 0 once the status
        ''' box has been shown. That 0 does not mean the rename worked, because its outcome is
        ''' reported through FTP_Finished.
        ''' </summary>
        Public Function FTP_rename(ByVal NewName As String) As Integer
            If currentParent Is Nothing Then Return Tools.FTP.FTP_Account.enStatus.SrcNotFound
            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            FTP_SelectItem = NewName
            FTP_mainCmd = FTP_cmdData.enCmd.RenameItem
            FTP_InitVariables()
            FTP_cmdData.Push(FTP_cmdData.enCmd.RenameItem, Nothing, currentPosition, NewName)
            Dim msg As String = Strings.FilelistboxControl.FTP_Renaming
            Dim msgShort As String = msg

            StandardDialogs.StatusBox.ShowInterruptable(msg, msgShort, Nothing, Nothing,
            AddressOf FTP_stack_InterruptWork, AddressOf FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)
            FTP_rename = 0
        End Function

    End Class

End Class
