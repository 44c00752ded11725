' Queues remote-storage commands (share link, upload, delete, copy) on FTP_cmdData, then hands
' control to an interruptable status box. The box polls FTP_stack_Poll, sends cancel clicks to
' FTP_stack_InterruptWork and calls FTP_Finished at the end. Each public entry point first stores
' the account, current folder and main command in shared FTP_ fields and calls FTP_InitVariables.
' Only then does it push commands and open the dialog, so these fields are set before polling
' starts. FTP_stack_cb turns per-operation status codes into counters for files, folders and
' bytes, clears the command stack on errors, and stores a share URL.
#Region "imports"

Imports System.IO
Imports Pronto.ExtensionMethods
Imports Pronto.Tools
Imports Evvelio.Net.Storage
Imports IPCLib.MyIpc
Imports System.Collections.Generic
Imports Pronto.Dialogs

#End Region

Partial Public Class FormReader

    Partial Class clsFileListBox


#Region "dropbox"


        ''' <summary>
        ''' Returns 1 without doing anything when no parent folder is shown. Otherwise it queues one
        ''' GetLink command for currentPosition, opens the status box and returns 0 at once, without
        ''' waiting for the link.
        ''' </summary>
        Public Function FTP_GetLink() As Integer
            'get sharink url for current folder
            If currentParent Is Nothing Then
                ' FTP_stack_cb later stores the resulting URL in FTP_LinkURI and FTP_LinkExpires
                ' and puts it on the clipboard.
                Return 1
            End If
            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            FTP_mainCmd = FTP_cmdData.enCmd.GetLink
            FTP_InitVariables()
            FTP_cmdData.Push(FTP_cmdData.enCmd.GetLink, Nothing, currentPosition, "")
            Dim header = Strings.FilelistboxControl.FTP_CreateLink
            Pronto.StandardDialogs.StatusBox.ShowInterruptable(header, header, Nothing, Nothing, AddressOf Me.FTP_stack_InterruptWork, AddressOf Me.FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)
            Return 0
        End Function

        ''' <summary>
        ''' Expects a non-empty list and a set currentParent; src(0) names the item stored in
        ''' FTP_SelectItem.
        ''' </summary>
        Public Sub FTP_upload(ByVal src As List(Of clsFileListBox.clsFileProps))
            'upload files and folders from a local folder to an ftp account
            If src.Count <= 0 Then Exit Sub
            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            Dim uploadfromEntry = currentParent.vi.GetEntry
            FTP_SelectItem = src(0).name
            FTP_mainCmd = FTP_cmdData.enCmd.UploadFile
            FTP_InitVariables()
            ' Sizes are collected from the whole selection before any transfer command is pushed.
            FTP_Upload_GetSizes(src)

            'push transfer and confirm commands
            For Each item As clsFileProps In src
                If item.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.UploadFolder, uploadfromEntry, item, "")
                Else
                    FTP_cmdData.Push(FTP_cmdData.enCmd.UploadFile, uploadfromEntry, item, "")
                End If
            Next
            ' ChDir is queued only when the account's current folder differs from the displayed
            ' one. The confirmation command AskUpload is always pushed last.
            If uploadfromEntry.Path <> FTP_account.CurrentFolder.Path Then
                'push change directory command for the dropbox
                FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, uploadfromEntry, Nothing, "")
            End If
            FTP_cmdData.Push(FTP_cmdData.enCmd.AskUpload, Nothing, Nothing, "")
            StandardDialogs.StatusBox.KeepFocused = False
            ' The header and status text are empty here, unlike delete and copy.
            StandardDialogs.StatusBox.ShowInterruptable("", "", Nothing, Nothing, AddressOf Me.FTP_stack_InterruptWork, AddressOf Me.FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)
        End Sub

        ''' <summary>
        ''' Queues delete commands, then AskDelete, then folder scans, with an optional ChDir last.
        ''' </summary>
        Public Sub FTP_delete(ByVal src As List(Of clsFileListBox.clsFileProps))
            'deletes files and folders from an FTP account
            If src.Count <= 0 Then Exit Sub
            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            Dim deleteFromEntry = currentParent.vi.GetEntry
            If src.Count > 0 Then
                FTP_SelectItem = src(0).name
            Else
                FTP_SelectItem = Nothing
            End If

            FTP_mainCmd = FTP_cmdData.enCmd.DeleteFile
            FTP_InitVariables()

            For Each item As clsFileListBox.clsFileProps In src
                If item.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFolder, item.vi.GetEntry(), Nothing, "")
                Else
                    FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFile, item.vi.GetEntry(), Nothing, "")
                End If
            Next
            FTP_cmdData.Push(FTP_cmdData.enCmd.AskDelete, Nothing, Nothing, "")
            ' Plain files are added to the totals right away from their entry sizes. Folders get a
            ' GetFolderData command instead, so their contents are counted later. Trailing slashes
            ' and backslashes are trimmed from actualpath, so "C:\data\" becomes "C:\data".
            For Each item As clsFileProps In src
                If item.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.GetFolderData, item.vi.GetEntry, Nothing, actualpath.TrimEnd("\/".ToCharArray))
                Else
                    FTP_FilesToBeTransferred += 1
                    FTP_BytesToBeTransferred += item.vi.GetEntry.Size
                End If
            Next
            If deleteFromEntry.Path <> FTP_account.CurrentFolder.Path Then
                'push change directory command for the dropbox
                FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, deleteFromEntry, Nothing, "")
            End If

            ' Header and status show the same counting text, since the folder scans run first.
            Dim header = Strings.FilelistboxControl.FTP_CountingFilesAndFolders
            Dim status = Strings.FilelistboxControl.FTP_CountingFilesAndFolders
            StandardDialogs.StatusBox.KeepFocused = False
            StandardDialogs.StatusBox.ShowInterruptable(header, status, Nothing, Nothing, AddressOf Me.FTP_stack_InterruptWork, AddressOf Me.FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)


        End Sub

        ''' <summary>
        ''' Like FTP_delete, but each command also carries currentParent, and no ChDir is ever
        ''' queued.
        ''' </summary>
        Public Sub FTP_DropboxCopy(ByVal src As List(Of clsFileProps))
            'copies files and folder from the dropbox to a local directory
            If src.Count <= 0 Then Exit Sub
            FTP_account = currentParent.vi.account
            FTP_CurrentFolder = currentParent.vi.GetEntry
            Dim dropBoxEntry = currentParent.vi.GetEntry
            FTP_SelectItem = src(0).name
            FTP_mainCmd = FTP_cmdData.enCmd.CopyDropboxFile
            FTP_InitVariables()
            For Each item As clsFileListBox.clsFileProps In src
                If item.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.CopyDropboxFolder, item.vi.GetEntry(), Me.currentParent, "")
                Else
                    FTP_cmdData.Push(FTP_cmdData.enCmd.CopyDropboxFile, item.vi.GetEntry(), Me.currentParent, "")
                End If
            Next


            FTP_cmdData.Push(FTP_cmdData.enCmd.AskCopy, Nothing, Nothing, "")
            ' Totals are built the same way as in FTP_delete: files directly, folders through
            ' GetFolderData.
            For Each item As clsFileProps In src
                If item.isFolder Then
                    FTP_cmdData.Push(FTP_cmdData.enCmd.GetFolderData, item.vi.GetEntry, Nothing, actualpath.TrimEnd("\/".ToCharArray))
                Else
                    FTP_FilesToBeTransferred += 1
                    FTP_BytesToBeTransferred += item.vi.GetEntry.Size
                End If
            Next

            Dim header = Strings.FilelistboxControl.FTP_CountingFilesAndFolders
            Dim status = header
            StandardDialogs.StatusBox.KeepFocused = False
            StandardDialogs.StatusBox.ShowInterruptable(header, status, Nothing, Nothing, AddressOf Me.FTP_stack_InterruptWork, AddressOf Me.FTP_stack_Poll, AddressOf FTP_Finished, 0, 2000, 50)
        End Sub

        ''' <summary>
        ''' Returns True only for status 4 while the user has clicked cancel at least once; every
        ''' other path returns False.
        ''' </summary>
        Private Function FTP_stack_cb(ByVal status As Integer, ByVal args As Evvelio.Net.Storage.OperationEventArgs, ByVal account As Tools.FTP.FTP_Account) As Boolean
            '0 success
            '1 progress
            '2 error
            '3 no items
            '4 cancel

            If status = 1 Then
                If TypeOf args Is OperationProgressEventArgs Then
                    Dim lv = DirectCast(args, OperationProgressEventArgs)
                    ' A pending cancel click is passed on to the running operation through the
                    ' progress event.
                    If FTP_CancelledByUser > 0 Then lv.Cancel = True
                    If lv.Operation = Evvelio.Net.Storage.Operation.Download _
                        Or lv.Operation = Evvelio.Net.Storage.Operation.Upload Then
                        ' Holds the latest byte count of the current transfer; it is added to the
                        ' total only on success.
                        FTP_transferredBytesInProgress = lv.Bytes
                    End If
                End If
                Return False
            ElseIf status = 2 Then
                FTP_ParseError(args)
                ' Error 116 drops only the current command and resets FTP_Err, so the queued
                ' commands remain. Any other error empties the whole command stack.
                If FTP_Err = 116 Then
                    FTP_cmdData.current = Nothing
                    FTP_Err = 0
                Else

                    FTP_cmdData.Clear()
                End If


                Return False
            ElseIf status = 3 Then
                ' No items is handled like the abort in FTP_stack_InterruptWork: code 300 and an
                ' emptied stack.
                FTP_Err = 300
                FTP_cmdData.Clear()
            ElseIf status = 4 Then
                Return FTP_CancelledByUser > 0


            ElseIf status = 0 Then

                'success
                If args.Operation = Evvelio.Net.Storage.Operation.Download _
                    Or args.Operation = Evvelio.Net.Storage.Operation.Upload _
                    Or args.Operation = Evvelio.Net.Storage.Operation.Upload Then
                    ' If progress last reported 4096 bytes, FTP_transferredBytes grows by 4096,
                    ' the file count by one, and the in-progress value returns to 0.
                    FTP_transferredFiles += 1
                    FTP_transferredBytes += FTP_transferredBytesInProgress
                    FTP_transferredBytesInProgress = 0
                ElseIf args.Operation = Evvelio.Net.Storage.Operation.DeleteEntry Then
                    If FTP_mainCmd = FTP_cmdData.enCmd.DeleteFile _
                       Or FTP_mainCmd = FTP_cmdData.enCmd.DeleteFolder _
                       Or FTP_mainCmd = FTP_cmdData.enCmd.DeleteAllItems Then
                        ' A negative in-progress value marks a folder deletion, so it counts a
                        ' folder and adds no bytes.
                        If FTP_transferredBytesInProgress < 0 Then
                            FTP_transferredFolders += 1
                        Else
                            FTP_transferredBytes += FTP_transferredBytesInProgress
                            FTP_transferredFiles += 1
                        End If
                    End If

                    ' Reset for every delete result, even when the main command is not a delete.
                    FTP_transferredBytesInProgress = 0

                ElseIf args.Operation = Evvelio.Net.Storage.Operation.CreateFolder Then
                    FTP_transferredFolders += 1
                ElseIf args.Operation = Evvelio.Net.Storage.Operation.Share AndAlso TypeOf args Is OperationUrlEventArgs Then
                    Dim eargs = DirectCast(args, OperationUrlEventArgs)
                    FTP_LinkURI = eargs.Url
                    FTP_LinkExpires = eargs.ExpiryDate
                    Pronto.Tools.Clipboard.SetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT, eargs.Url)
                End If

                ' Each successful operation clears the current command, as error 116 does.
                FTP_cmdData.current = Nothing
            End If
            Return False


        End Function


        ''' <summary>
        ''' Counts cancel clicks. For uploads and downloads, the first two clicks only raise the
        ''' counter, which FTP_stack_cb uses to cancel the running transfer. For other main
        ''' commands, the first click sets 300 and calls ClearList. On the third click, the stack is
        ''' cleared in any mode and the account is killed.
        ''' </summary>
        Private Sub FTP_stack_InterruptWork()
            FTP_CancelledByUser += 1
            If FTP_CancelledByUser >= 3 Then

                FTP_Err = 300
                FTP_cmdData.Clear()
                If Not (FTP_account Is Nothing) Then FTP_account.kill()

            ElseIf FTP_mainCmd <> FTP_cmdData.enCmd.UploadFile And FTP_mainCmd <> FTP_cmdData.enCmd.DownloadFile Then
                'If UploadFile or DownloadFile, the first click will just affect the current file. Dropbox operations will be exited by the first click
                FTP_Err = 300
                FTP_cmdData.ClearList()
            End If

        End Sub

#End Region



    End Class

End Class
