' Runs a queue of remote-storage and local-disk file operations, one step for each poll. Each call
' waits on the running operation, reports progress, or pulls the next command and acts on it.
' Folder-level commands don't do the work themselves. They push further commands that later polls
' run: change directory, enter, create, transfer or delete each item, then change back.
' Synchronous steps clear FTP_cmdData.current at once, while asynchronous ones leave it set and
' pass FTP_stack_cb as the completion callback. FTP_Err is shared state: 400 pauses polling while
' a dialog is open, and any other nonzero value empties the queue.
Imports Pronto.Tools.FTP
Imports Pronto.StandardDialogs

Partial Public Class FormReader

	Partial Public Class clsFileListBox

		''' <summary>
		''' Returns True only when no command is left to pull; otherwise False. The Static locals
		''' survive between calls: the last started item name and its kind feed the progress output,
		''' and the timestamp throttles the second message channel.
		''' </summary>
		Private Overloads Function FTP_stack_Poll() As Boolean
			Static itemname As String = ""
			Static itemcmd As FTP_cmdData.enCmd = FTP_cmdData.enCmd.none
			Static LastSpeechoutTime As System.DateTime = System.DateTime.Now

			' 400 means a dialog is open, so polling stays idle until something changes FTP_Err.
			If FTP_Err = 400 Then
				Return False
			End If

			' Progress is reported on each poll while an item is known, including the poll on
			' which its operation has just finished, before the name is cleared below.
			If itemname <> "" Then FTP_stack_Poll_DoOutput(itemcmd, itemname, LastSpeechoutTime)

			' An operation started earlier is still running; nothing new is pulled until current
			' is cleared.
			If FTP_cmdData.current IsNot Nothing Then Return False
			itemname = ""
			itemcmd = FTP_cmdData.enCmd.none

			Dim cmd As FTP_cmdData = FTP_cmdData.Pull
			If cmd Is Nothing Then
				StatusBox.KeepFocused = True
				Return True
			End If
			' The current folder is read again on each pull, so GetAllData and DeleteAllItems act
			' on whatever folder the ChDir before them entered.
			Dim w As Evvelio.Net.Storage.Entry = FTP_account.CurrentFolder

			Select Case cmd.cmd
				Case FTP_cmdData.enCmd.ChDir
					FTP_account.ChangeDir(cmd.ftp_item, AddressOf FTP_stack_cb, FTP_Err)

				Case FTP_cmdData.enCmd.JumpIn
					FTP_stack_Poll_JumpIn(cmd, w)

				Case FTP_cmdData.enCmd.GetFolderData
					' An empty loaded folder only adds to the folder count. Otherwise the last
					' push runs first, so the sequence is: enter the folder, tally its contents,
					' return to w.
					If cmd.ftp_item.Loaded And (cmd.ftp_item.Children Is Nothing OrElse cmd.ftp_item.Children.Count = 0) Then
						FTP_FoldersToBeTransferred += 1
						FTP_cmdData.current = Nothing
					Else
						FTP_FoldersToBeTransferred += 1
						FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, w, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.GetAllData, Nothing, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, cmd.ftp_item, Nothing, "")
						FTP_cmdData.current = Nothing
					End If

				Case FTP_cmdData.enCmd.GetAllData
					' This counting pass feeds the confirmation dialog. Subfolders are queued for
					' their own tally, and files add to the totals used in its _FILES_ and _BYTES_
					' placeholders.
					If w IsNot Nothing AndAlso w.Children IsNot Nothing Then
						For Each scan As Evvelio.Net.Storage.Entry In w.Children
							If scan.IsFolder Then
								FTP_cmdData.Push(FTP_cmdData.enCmd.GetFolderData, scan, Nothing, "")
							Else
								FTP_FilesToBeTransferred += 1
								FTP_BytesToBeTransferred += scan.Size
							End If
						Next
					End If
					FTP_cmdData.current = Nothing

				Case FTP_cmdData.enCmd.UploadFile, FTP_cmdData.enCmd.CopyDropboxFile
					FTP_stack_Poll_UploadCopy(cmd, w, itemname, itemcmd)

				Case FTP_cmdData.enCmd.UploadFolder

					' Pulled last-first, this runs CreateFolder and JumpIn for the local folder,
					' then its subfolders (each expands the same way), then its files, and finally
					' ChDir back to w so the next sibling starts from the right folder.
					FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, w, Nothing, "")
					For Each fi As IO.FileInfo In cmd.fsys_item.di.GetFiles
						FTP_cmdData.Push(FTP_cmdData.enCmd.UploadFile, Nothing, New clsFileProps(fi), "")
					Next
					For Each di As IO.DirectoryInfo In cmd.fsys_item.di.GetDirectories
						FTP_cmdData.Push(FTP_cmdData.enCmd.UploadFolder, Nothing, New clsFileProps(di), "")
					Next
					FTP_cmdData.Push(FTP_cmdData.enCmd.JumpIn, Nothing, cmd.fsys_item, "")
					FTP_cmdData.Push(FTP_cmdData.enCmd.CreateFolder, Nothing, cmd.fsys_item, "")

					FTP_cmdData.current = Nothing

				Case FTP_cmdData.enCmd.CopyDropboxFolder

					' Same expansion as UploadFolder, but it is driven by the remote entry's
					' children and passes the folder name as text for CreateFolder and JumpIn.
					FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, w, Nothing, "")
					If cmd.ftp_item IsNot Nothing AndAlso cmd.ftp_item.Children IsNot Nothing Then
						For Each scan As Evvelio.Net.Storage.Entry In cmd.ftp_item.Children
							If scan.IsFolder Then
								FTP_cmdData.Push(FTP_cmdData.enCmd.CopyDropboxFolder, scan, Nothing, "")
							Else
								FTP_cmdData.Push(FTP_cmdData.enCmd.CopyDropboxFile, scan, Nothing, "")
							End If
						Next
					End If
					Dim sname As String = cmd.ftp_item.ToString
					FTP_cmdData.Push(FTP_cmdData.enCmd.JumpIn, Nothing, Nothing, sname)
					FTP_cmdData.Push(FTP_cmdData.enCmd.CreateFolder, Nothing, Nothing, sname)

					FTP_cmdData.current = Nothing

				Case FTP_cmdData.enCmd.DownloadFile
					FTP_stack_Poll_DownloadFile(cmd, w, itemname, itemcmd)

				Case FTP_cmdData.enCmd.DownloadFolder

					' A remote name such as ".." or one containing a slash would point outside the
					' target folder, so it is counted as discarded and skipped.
					If Not FTP_IsPlainEntryName(cmd.ftp_item.ToString) Then
						FTP_FoldersDiscarded += 1
						FTP_cmdData.current = Nothing
						Exit Select
					End If
					Dim dirname As String = cmd.FolderName & "\" & cmd.ftp_item.ToString
					Dim created_OK As Boolean = False

					' An existing local folder counts as discarded but is still entered, so its
					' files still go through the per-file overwrite rules.
					If Not IO.Directory.Exists(dirname) Then
						Try
							IO.Directory.CreateDirectory(dirname)
							FTP_transferredFolders += 1
							created_OK = True
						Catch ex As Exception
							' This nonzero code makes the end of this poll clear the whole queue.
							FTP_Err = 20
						End Try
					Else
						FTP_FoldersDiscarded += 1
					End If
					' The ChDir into the folder starts directly instead of being queued. After it
					' completes, DownloadAllItems lists this folder into dirname, then the ChDir
					' to the parent restores the remote position.
					If FTP_Err = 0 Then
						FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, cmd.ftp_item.Parent, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.DownloadAllItems, cmd.ftp_item, Nothing, dirname)
						FTP_account.ChangeDir(cmd.ftp_item, AddressOf FTP_stack_cb, FTP_Err)
						' Only a newly created folder is reported in the progress output.
						If created_OK Then
							itemname = cmd.ftp_item.ToString
							itemcmd = FTP_cmdData.enCmd.CreateFolder
						End If
					End If


				Case FTP_cmdData.enCmd.DownloadAllItems
					' This uses the command's own entry, not w; each child carries the local
					' target folder in FolderName.
					If cmd.ftp_item IsNot Nothing AndAlso cmd.ftp_item.Children IsNot Nothing Then
						For Each scan As Evvelio.Net.Storage.Entry In cmd.ftp_item.Children
							If scan.IsFolder Then
								FTP_cmdData.Push(FTP_cmdData.enCmd.DownloadFolder, scan, Nothing, cmd.FolderName)
							Else
								FTP_cmdData.Push(FTP_cmdData.enCmd.DownloadFile, scan, Nothing, cmd.FolderName)
							End If
						Next
					End If
					FTP_cmdData.current = Nothing

				Case FTP_cmdData.enCmd.CreateFolder
					' The name comes from the FolderName text (remote copies) or from the local
					' item (uploads). An existing remote item of that name is counted as
					' discarded, and no folder is created.
					Dim foldername As String = cmd.FolderName
					If foldername = "" Then
						If cmd.fsys_item IsNot Nothing AndAlso cmd.fsys_item.name <> "" Then
							foldername = cmd.fsys_item.name
						Else
							foldername = ""
						End If
					End If
					If FTP_account.ItemExists(foldername) Then
						FTP_FoldersDiscarded += 1
						FTP_cmdData.current = Nothing
					Else
						FTP_account.CreateFolder(foldername, AddressOf FTP_stack_cb, FTP_Err)
						itemname = foldername
						itemcmd = FTP_cmdData.enCmd.CreateFolder
					End If

				Case FTP_cmdData.enCmd.RenameItem
					Dim vi As VirtualItem = cmd.fsys_item.vi
					' Without a virtual item, error 112 is set, which empties the queue at the end
					' of this poll.
					If vi IsNot Nothing Then
						vi.Rename(cmd.FolderName, AddressOf FTP_stack_cb, FTP_Err)
					Else
						FTP_cmdData.current = Nothing
						FTP_Err = 112
					End If

				Case FTP_cmdData.enCmd.GetLink
					Dim vi As VirtualItem = cmd.fsys_item.vi
					If vi IsNot Nothing Then
						vi.GetLink(AddressOf FTP_stack_cb, FTP_Err)
					Else
						FTP_cmdData.current = Nothing
						FTP_Err = 112
					End If

				Case FTP_cmdData.enCmd.DeleteFile
					' The size of the entry being removed counts as in-progress work for the
					' percentage built in FTP_stack_Poll_DoOutput.
					FTP_transferredBytesInProgress = cmd.ftp_item.Size
					FTP_account.DeleteEntry(cmd.ftp_item, AddressOf FTP_stack_cb, FTP_Err)
					itemname = cmd.ftp_item.ToString
					itemcmd = FTP_cmdData.enCmd.DeleteFile

				Case FTP_cmdData.enCmd.DeleteFolder
					' A folder that is not loaded, or not empty, is emptied first. Pulled
					' last-first, the pushes enter it, queue a delete for each child, return to w
					' and try this DeleteFolder again.
					If cmd.ftp_item.Loaded And (cmd.ftp_item.Children Is Nothing OrElse cmd.ftp_item.Children.Count = 0) Then
						' -1 means no byte count; FTP_stack_Poll_DoOutput treats a negative value
						' as zero.
						FTP_transferredBytesInProgress = -1
						FTP_account.DeleteEntry(cmd.ftp_item, AddressOf FTP_stack_cb, FTP_Err)
						itemname = cmd.ftp_item.ToString
						itemcmd = FTP_cmdData.enCmd.DeleteFolder
					Else
						FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFolder, cmd.ftp_item, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, w, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteAllItems, Nothing, Nothing, "")
						FTP_cmdData.Push(FTP_cmdData.enCmd.ChDir, cmd.ftp_item, Nothing, "")
						FTP_cmdData.current = Nothing
					End If

				Case FTP_cmdData.enCmd.DeleteAllItems
					If w IsNot Nothing AndAlso w.Children IsNot Nothing Then
						For Each scan As Evvelio.Net.Storage.Entry In w.Children
							If scan.IsFolder Then
								FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFolder, scan, Nothing, "")
							Else
								FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFile, scan, Nothing, "")
							End If
						Next
					End If
					FTP_cmdData.current = Nothing

				Case FTP_cmdData.enCmd.AskUpload, FTP_cmdData.enCmd.AskDownload, FTP_cmdData.enCmd.AskCopy, FTP_cmdData.enCmd.AskDelete
					' Setting 400 before showing the dialog makes later polls return early;
					' FTP_cbAskUploadDownloadDelete receives the answer.
					FTP_Err = 400
					Dim msg As String = ""
					Select Case cmd.cmd
						Case FTP_cmdData.enCmd.AskUpload
							msg = Strings.FilelistboxControl.FTP_AskUpload
						Case FTP_cmdData.enCmd.AskDownload
							msg = Strings.FilelistboxControl.FTP_AskDownload
						Case FTP_cmdData.enCmd.AskCopy
							msg = Strings.FilelistboxControl.FTP_AskCopy
						Case FTP_cmdData.enCmd.AskDelete
							msg = Strings.FilelistboxControl.FTP_AskDelete
					End Select
					' The placeholders take the totals gathered by the earlier GetFolderData and
					' GetAllData passes.
					msg = msg.Replace("_FILES_", FTP_FilesToBeTransferred.ToString).Replace("_FOLDERS_", FTP_FoldersToBeTransferred.ToString)
					msg = msg.Replace("_BYTES_", FTP_BytesToBeTransferred.ToString)

					MsgBox.Show(msg, MsgBox.enButtons.OKCancel, MsgBox.enDefaultBt.BtOK, AddressOf FTP_cbAskUploadDownloadDelete)

			End Select

			' 0 and 400 keep the queue. Any other code, such as 20 from a failed local folder
			' creation or 112 from a missing virtual item, drops all pending commands.
			Select Case FTP_Err
				Case 0, 400
					'we wait
				Case Else
					FTP_cmdData.Clear()
			End Select

			Return False

		End Function

		''' <summary>
		''' Enters the subfolder of w whose name matches, ignoring case, the command's FolderName or
		''' the local item's name. If none matches, the command finishes at once and the following
		''' commands run in w.
		''' </summary>
		Private Sub FTP_stack_Poll_JumpIn(ByVal cmd As FTP_cmdData, ByVal w As Evvelio.Net.Storage.Entry)
			Dim foldername As String = cmd.FolderName
			If foldername = "" Then
				If cmd.fsys_item IsNot Nothing AndAlso cmd.fsys_item.name <> "" Then
					foldername = cmd.fsys_item.name
				Else
					foldername = ""
				End If
			End If

			Dim CDir_done As Boolean = False
			If w IsNot Nothing AndAlso w.Children IsNot Nothing Then
				For Each scan As Evvelio.Net.Storage.Entry In w.Children
					If scan.IsFolder AndAlso scan.ToString.ToLower = foldername.ToLower Then
						FTP_account.ChangeDir(scan, AddressOf FTP_stack_cb, FTP_Err)
						CDir_done = True
						Exit For
					End If
				Next
			End If
			If Not CDir_done Then
				FTP_cmdData.current = Nothing
			End If
		End Sub


		''' <summary>
		''' Decides, for one upload or remote copy, whether to transfer, skip, replace or ask, from
		''' the FileExists result and the overwrite settings. The ret codes are: 0 skip, 1 transfer,
		''' 2 delete the remote file then retry, 3 ask about overwrite, 4 ask for the completion
		''' mode. itemname and itemcmd are ByRef so the caller's Static progress state learns what
		''' started.
		''' </summary>
		Private Sub FTP_stack_Poll_UploadCopy(ByVal cmd As FTP_cmdData, ByVal w As Evvelio.Net.Storage.Entry, ByRef itemname As String, ByRef itemcmd As FTP_cmdData.enCmd)
			Dim ret As Integer = -1
			Dim ret_ftpitem As Evvelio.Net.Storage.Entry = Nothing
			Dim item_name As String = ""
			Dim item_size As Long = 0
			Dim item_cmd As FTP_cmdData.enCmd = FTP_cmdData.enCmd.none
			If cmd.cmd = FTP_cmdData.enCmd.UploadFile Then
				item_name = cmd.fsys_item.name
				item_size = cmd.fsys_item.fi.Length
				item_cmd = FTP_cmdData.enCmd.UploadFile
			Else
				item_name = cmd.ftp_item.ToString
				item_size = cmd.ftp_item.Size
				item_cmd = FTP_cmdData.enCmd.CopyDropboxFile
			End If
			' Zero means no remote file of that name. In by-content mode a result of 1 leads to
			' replacement, and any other nonzero result leads to skipping.
			Dim exists As Integer = FTP_account.FileExists(item_name, item_size, ret_ftpitem)
			If exists = 0 Then
				ret = 1
			Else
				' A per-file or all-files overwrite flag wins over the completion mode.
				If FTP_overwriteThis OrElse FTP_overwriteAll Then
					ret = 2
				Else
					Select Case FTP_modeComplete
						Case 0 'no set completion mode -> ask completion mode
							ret = 4
						Case 1 'bycontent
							If exists = 1 Then
								ret = 2
							Else
								ret = 0
							End If
						Case Else 'all files
							ret = 3
					End Select
				End If
			End If

			Select Case ret
				Case 0 'don't overwrite
					FTP_cmdData.current = Nothing
					FTP_FilesDiscarded += 1
					FTP_BytesDiscarded += item_size
					itemname = item_name
					itemcmd = item_cmd
				Case 1 'u/d
					' The single-file permission is used up here, so the next conflict is judged
					' again.
					FTP_overwriteThis = False
					If cmd.cmd = FTP_cmdData.enCmd.UploadFile Then
						FTP_account.upload(cmd.fsys_item.fi.FullName, AddressOf FTP_stack_cb, FTP_Err, False)
					Else
						FTP_transferredBytesInProgress = item_size
						FTP_account.copy(cmd.ftp_item, AddressOf FTP_stack_cb, FTP_Err)
					End If
					itemname = item_name
					itemcmd = item_cmd
				Case 2 'delete file
					' The current command goes back on the queue and the delete is pushed above
					' it. The delete runs first, then the retried command gets 0 from FileExists
					' and transfers.
					FTP_cmdData.PushBack()
					FTP_cmdData.Push(FTP_cmdData.enCmd.DeleteFile, ret_ftpitem, Nothing, "")
				Case 3 'ask overwrite
					FTP_Err = 400
					' The command is re-queued so the same file is judged again after the dialog
					' callback has run.
					FTP_cmdData.PushBack()
					Dim msg As String = Strings.FilelistboxControl.FTP_AskOverwrite
					msg = msg.Replace("_FILE_", item_name)
					MsgBox.Show(msg, MsgBox.enButtons.YesAllNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf FTP_cbOverwrite)
				Case 4 'ask completion
					FTP_Err = 400
					FTP_cmdData.PushBack()
					Dim msg As String = Strings.FilelistboxControl.FTP_AskCompletionMode
					MsgBox.Show(msg, MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf FTP_cbModeComplete)
			End Select

		End Sub

		''' <summary>
		''' Accepts a single name part only: null, empty, ".", ".." and anything containing a
		''' backslash, slash or colon are rejected. For example "a.txt" passes, while "..\a.txt" and
		''' "C:x" fail.
		''' </summary>
		Private Shared Function FTP_IsPlainEntryName(ByVal name As String) As Boolean
			If name Is Nothing OrElse name = "" OrElse name = "." OrElse name = ".." Then Return False
			Return name.IndexOfAny(New Char() {"\"c, "/"c, ":"c}) < 0
		End Function

		''' <summary>
		''' Local counterpart of FTP_stack_Poll_UploadCopy for one remote file. It uses the same ret
		''' codes, but checks existence and size on the local disk, and replacing deletes the local
		''' file before downloading.
		''' </summary>
		Private Sub FTP_stack_Poll_DownloadFile(ByVal cmd As FTP_cmdData, ByVal w As Evvelio.Net.Storage.Entry, ByRef itemname As String, ByRef itemcmd As FTP_cmdData.enCmd)
			If Not FTP_IsPlainEntryName(cmd.ftp_item.ToString) Then
				FTP_FilesDiscarded += 1
				FTP_BytesDiscarded += cmd.ftp_item.Size
				FTP_cmdData.current = Nothing
				Exit Sub
			End If
			Dim ret As Integer = -1
			' Windows accepts "/" as a path separator, so this joins the local folder and the
			' checked name.
			Dim file_name As String = cmd.FolderName & "/" & cmd.ftp_item.ToString
			If Not IO.File.Exists(file_name) Then
				ret = 1
			Else
				If FTP_overwriteThis OrElse FTP_overwriteAll Then
					ret = 2
				Else
					Select Case FTP_modeComplete
						Case 0 'no set completion mode -> ask completion mode
							ret = 4
						Case 1 'bycontent
							Dim finfo As New IO.FileInfo(file_name)
							' By-content mode compares only lengths. A 1200-byte remote file
							' replaces a 1000-byte local one, and equal sizes are skipped.
							If cmd.ftp_item.Size <> finfo.Length Then
								ret = 2
							Else
								ret = 0
							End If
						Case Else 'all files
							ret = 3
					End Select
				End If
			End If

			Select Case ret
				Case 0 'don't overwrite
					FTP_FilesDiscarded += 1
					FTP_BytesDiscarded += cmd.ftp_item.Size
					FTP_cmdData.current = Nothing

				Case 1, 2 'u/d or delete file
					FTP_overwriteThis = False
					If ret = 2 Then
						' Deletion errors are ignored; the download starts either way.
						Try
							IO.File.Delete(file_name)
						Catch ex As Exception
						End Try
					End If
					FTP_account.DownloadEntry(cmd.ftp_item, cmd.FolderName, AddressOf FTP_stack_cb, FTP_Err, False)
					itemname = cmd.ftp_item.ToString
					itemcmd = FTP_cmdData.enCmd.DownloadFile
				Case 3 'ask overwrite
					FTP_Err = 400
					FTP_cmdData.PushBack()
					Dim msg As String = Strings.FilelistboxControl.FTP_AskOverwrite
					msg = msg.Replace("_FILE_", cmd.ftp_item.ToString)
					MsgBox.Show(msg, MsgBox.enButtons.YesAllNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf FTP_cbOverwrite)
				Case 4 'ask completion
					FTP_Err = 400
					FTP_cmdData.PushBack()
					Dim msg As String = Strings.FilelistboxControl.FTP_AskCompletionMode
					MsgBox.Show(msg, MsgBox.enButtons.YesNoCancel, MsgBox.enDefaultBt.BtYes, AddressOf FTP_cbModeComplete)
			End Select

		End Sub

		''' <summary>
		''' Builds a status message with an overall percentage for the item last started, and passes
		''' a copy as the second argument at most every 10 seconds. It runs only for the four
		''' single-item main commands; folder steps appear through the CreateFolder and DeleteFolder
		''' item kinds.
		''' </summary>
		Private Sub FTP_stack_Poll_DoOutput(ByVal itemcmd As FTP_cmdData.enCmd, ByVal itemname As String, ByRef LastSpeechoutTime As System.DateTime)
			Select Case FTP_mainCmd
				Case FTP_cmdData.enCmd.UploadFile, FTP_cmdData.enCmd.DownloadFile, FTP_cmdData.enCmd.CopyDropboxFile, FTP_cmdData.enCmd.DeleteFile
					Dim percentage As Long = 0
					' With nothing counted the percentage is 100, which also avoids dividing by
					' zero.
					If FTP_BytesToBeTransferred + FTP_FoldersToBeTransferred <= 0 Then
						percentage = 100
					Else
						Dim done_bytesInProgress As Long = FTP_transferredBytesInProgress
						If done_bytesInProgress < 0 Then done_bytesInProgress = 0
						' Each folder counts as one unit alongside the bytes. Example: totals of
						' 3000 bytes and 2 folders give 3002; with 1000 bytes done, 500 in
						' progress and 1 folder created, (1000+500+1)*100\3002 = 50.
						percentage = (FTP_transferredBytes + done_bytesInProgress + FTP_BytesDiscarded + FTP_transferredFolders + FTP_FoldersDiscarded) * 100 \ (FTP_BytesToBeTransferred + FTP_FoldersToBeTransferred)
					End If

					Dim msg As String = ""
					Select Case FTP_mainCmd
						Case FTP_cmdData.enCmd.UploadFile
							If itemcmd = FTP_cmdData.enCmd.CreateFolder Then
								msg = Strings.FilelistboxControl.FTP_MsgUploadCreateFolder
							Else
								msg = Strings.FilelistboxControl.FTP_MsgUpload
							End If
						Case FTP_cmdData.enCmd.DownloadFile
							If itemcmd = FTP_cmdData.enCmd.CreateFolder Then
								msg = Strings.FilelistboxControl.FTP_MsgDownloadCreateFolder
							Else
								msg = Strings.FilelistboxControl.FTP_MsgDownload
							End If
						Case FTP_cmdData.enCmd.CopyDropboxFile
							If itemcmd = FTP_cmdData.enCmd.CreateFolder Then
								msg = Strings.FilelistboxControl.FTP_MsgCopyCreateFolder
							Else
								msg = Strings.FilelistboxControl.FTP_MsgCopy
							End If
						Case FTP_cmdData.enCmd.DeleteFile
							If itemcmd = FTP_cmdData.enCmd.DeleteFolder Then
								msg = Strings.FilelistboxControl.FTP_MsgDeleteFolder
							Else
								msg = Strings.FilelistboxControl.FTP_MsgDeleteFile
							End If
					End Select
					' All three placeholders are filled, whichever ones the chosen template
					' contains.
					msg = msg.Replace("_FILE_", itemname).Replace("_FOLDER_", itemname).Replace("_PERCENT_", percentage.ToString)

					Dim currtime As System.DateTime = System.DateTime.Now
					Dim spmsg As String = ""
					' After a gap of over 15 s the stamp is set to 8 s before now, so the check
					' below fails this time and the copy resumes about 2 s later. Gaps of 10 to 15
					' s pass it at once. Example: stamp at 0 s and a poll at 20 s set the stamp to
					' 12 s, so only a poll after 22 s passes.
					If currtime > LastSpeechoutTime.AddSeconds(15) Then LastSpeechoutTime = currtime.AddSeconds(-8)
					If currtime > LastSpeechoutTime.AddSeconds(10) Then
						spmsg = msg
						LastSpeechoutTime = currtime
					End If
					' Each message is logged together with the copy for the second channel, which
					' stays empty when throttled.
					Log_FTP("brl: " & msg & "  sp: " & spmsg)
					StatusBox.SetNewMessage(msg, spmsg)
			End Select

		End Sub

	End Class

End Class
