' Drives a file-manager window that browses local folders, zip contents and remote accounts
' through a clsFileListBox wrapper (FL_ifc). It runs the menu and key commands for opening,
' deleting, cut/copy/paste, marking, bookmarks, zipping and unzipping. Menu and key handlers call
' Do* routines, which either act at once or open a reusable dialog whose done callback finishes
' the work. Pasting is a resumable loop: paste() arms PendingCommand, and PasteNextFileOrFolder
' moves one item at a time from CutCopyList into PasteList. Any overwrite or password prompt
' pauses that loop until CheckForPendingCommands runs again, which also happens after each
' FormReader key cycle. Background zip work reports through oZip events into ZipProgressData,
' which the progress dialog reads through ZipProgressCallback.
Imports System.Threading
Imports Pronto.FormReader
Imports Pronto.AppManager
Imports Pronto.Tools
Imports Pronto.StandardDialogs.MsgBox
Imports Pronto.Applications
Imports Pronto.Audio

Public Class FileManager

#Region "Declarations"

	''' <summary>
	''' Dialogs bound with WithEvents are created once in MyNew and reused for every command, so
	''' their done events always come back to the handlers below. The two properties dialogs are the
	''' exception and are created on first use in EditProperties.
	''' </summary>
	Private WithEvents FormReader As Pronto.FormReader
	Private WithEvents AppManager As Pronto.AppManager
	Private WithEvents frmDProperties As DirProperties
	Private WithEvents frmFProperties As FileProperties
	''' <summary>
	''' Shared, so every FileManager instance and other code in the assembly use one dialog object.
	''' It is not declared WithEvents, so its result comes back through the callback passed to Show
	''' in DoNewFolder.
	''' </summary>
	Friend Shared frmNewDir As Pronto.NewDirectory
	Private WithEvents frmFilter As FileFilter
	Private WithEvents frmSorting As Sorting
	Private WithEvents frmProgress As Progress
	Private WithEvents frmZip As ZipDlg
	Private WithEvents frmUnzip As Unzip
	Private WithEvents frmPassword As PasswordDlg
    Private WithEvents frmSearch As Search
    Private WithEvents frmFtpProps As FtpProperties
	''' <summary>
	''' Shared string table created in MyNew and then overwritten by LocalizeStrings from
	''' FileManager.xml. Messages are built from it by String.Replace on placeholder tokens such as
	''' _X_ or _FILENAME_.
	''' </summary>
	Friend Shared str As FileManager_Strings

	''' <summary>
	''' Wrapper returned by FormReader.InitFileListBox around FileList. It holds the current folder
	''' (actualpath, ending in a backslash), the filter, sorting, markings and all remote-account
	''' operations, so most commands go through it rather than through FileList.
	''' </summary>
	Private WithEvents FL_ifc As clsFileListBox

    ''' <summary>
    ''' State of the resumable paste loop. While it is paste, every CheckForPendingCommands call
    ''' takes the next item; none ends the loop and lets the busy sound stop.
    ''' </summary>
    Private Enum enPendingCommand
        none = 0
        paste = 1
    End Enum
	Private PendingCommand As enPendingCommand = enPendingCommand.none

#End Region

#Region "New"

	''' <summary>
	''' InitializeComponent must run before MyNew, because MyNew hands FileList to FormReader and
	''' the menu items are touched later.
	''' </summary>
	Public Sub New()
		MyBase.New()

		InitializeComponent()
		MyNew()
	End Sub

	Private Sub MyNew()

		' Starts as a copy, so a paste before any cut or copy command behaves as a copy of an
		' empty list.
		lastcmdCOPY = True

		' Both lists must exist before the first command, because fill_CutCopyList and paste clear
		' them without a null check.
		CutCopyList = New List(Of clsFileListBox.clsFileProps)
		PasteList = New List(Of clsFileListBox.clsFileProps)

        ' Created before LocalizeStrings, which fills this object's fields in place.
        str = New FileManager_Strings()
		AppManager = New Pronto.AppManager(Me)
		AppManager.AddMenuItem("Files", Pronto.AppManager.MenuSection.main, 1001)

		FormReader = New Pronto.FormReader(Me, False)
		With FormReader
			.LocalizeControls("FileManager.xml", Nothing)
			.LocalizeStrings(str, "FileManager.xml", "")

			' FL_ifc is only available from this point on; LoadUserSettings and the filter calls
			' below read it, so they must follow.
			FL_ifc = .InitFileListBox(FileList)
		End With

		' User filter and sorting are read first, and SetProntoDefaultSettings is applied on top
		' of them afterwards. frmFilter_done keeps the same order by saving before it reapplies
		' the defaults.
		LoadUserSettings()
		FL_ifc.FileFilter.SetProntoDefaultSettings()
		FL_ifc.RefreshOnFilelistChange = True
        FL_ifc.FileFilter.ShowFTPFolders = True

		' Shared event through which other code opens the file manager, optionally at a given
		' folder; API_Show handles it.
		AddHandler Pronto.Applications.FileManager.evShow, AddressOf API_Show

		frmFilter = New FileFilter
		frmSorting = New Sorting
		frmNewDir = New Pronto.NewDirectory
		frmProgress = New Progress

		frmZip = New ZipDlg
		frmUnzip = New Unzip
		frmPassword = New PasswordDlg
        frmSearch = New Search
        frmFtpProps = New FtpProperties
    End Sub
	''' <summary>
	''' Clears API_IsSpawned, which also disables Exit. When the window is opened through the shared
	''' event, API_Show sets the flag again right after this call, so only that kind of opening
	''' offers Exit.
	''' </summary>
	Private Sub ShowMe()
		API_IsSpawned = False
		If Not Visible Then Show()
		BringToFront()

        UpdateMenuVisibility()
	End Sub
	''' <summary>
	''' Each time the window loses activation, Zip.Flush_CachedItems is called.
	''' </summary>
	Private Sub FileManager_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
		Zip.Flush_CachedItems()
	End Sub
#End Region

#Region "API"

	''' <summary>
	''' The setter also drives MI_Exit.Enabled, so the Exit item and the spawned state can never
	''' disagree.
	''' </summary>
	Private Property API_IsSpawned() As Boolean
		Get
			Return _IsSpawned
		End Get
		Set(ByVal Value As Boolean)
			MI_Exit.Enabled = Value
			_IsSpawned = Value
		End Set
	End Property
	Private _IsSpawned As Boolean = False
	''' <summary>
	''' Folder shown before API_Show switched folders; MI_Exit_Click restores it.
	''' </summary>
	Private API_OldActualPath As String = ""

	''' <summary>
	''' Remembers the previous folder and, for a non-empty path, jumps there. A missing trailing
	''' backslash is added first, because FL_ifc joins actualpath and item names directly: "\Music"
	''' becomes "\Music\".
	''' </summary>
	Private Sub API_Show(ByVal path As String)
		ShowMe()

		API_IsSpawned = True
		API_OldActualPath = FL_ifc.actualpath

		If path <> "" Then
			If Not path.EndsWith("\") Then path &= "\"
			FL_ifc.actualpath = path
			FL_ifc.refresh(False, False)
		End If
	End Sub

#End Region

#Region "Menu"

#Region "File"

	Private Sub MenuFileNewFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_NewFolder.Click
		DoNewFolder()
    End Sub
    ''' <summary>
    ''' The FTP properties dialog reports back through frmFtpProps_done_FTP, which refreshes the
    ''' list and selects the new item by name.
    ''' </summary>
    Private Sub MI_NewFTP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_NewFTP.Click
        Me.frmFtpProps.Show()
    End Sub
	Private Sub MenuFileOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileOpen.Click
		DoOpen()
	End Sub
	Private Sub MenuFileDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileDelete.Click
		DoDelete()
	End Sub
    ''' <summary>
    ''' Asks FL_ifc for a share link only for a remote item whose account passes IsDropbox(True).
    ''' UpdateMenuVisibility enables this item in the same case and additionally excludes account
    ''' roots and folders.
    ''' </summary>
    Private Sub MI_ShareLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ShareLink.Click
        Dim fp As clsFileListBox.clsFileProps = FileList.SelectedItem
        If fp.isVirtualItem AndAlso fp.vi.account.IsDropbox(True) Then FL_ifc.FTP_GetLink()
    End Sub
    Private Sub MenuFileRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileRename.Click
        EditProperties(True)
    End Sub
	Private Sub MenuFileProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileProperties.Click
		EditProperties(False)
	End Sub
	''' <summary>
	''' Puts back the folder saved by API_Show before hiding, so the next normal opening does not
	''' land in the folder the caller asked for.
	''' </summary>
	Private Sub MI_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Exit.Click
		FL_ifc.actualpath = API_OldActualPath
		Hide()
	End Sub

#End Region

#Region "Edit"

	Private Sub MenuEditCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Cut.Click
		DoCut()
	End Sub
	Private Sub MenuEditCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Copy.Click
		DoCopy()
	End Sub
	Private Sub MenuEditPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Paste.Click
		DoPaste()
	End Sub
	Private Sub MenuEditMark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Mark.Click
		DoMark()
	End Sub
	Private Sub MenuEditMarkAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MarkAll.Click
		DoMarkAll()
	End Sub
	Private Sub MenuEditInvertMarking_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InvertMarking.Click
		DoInvertMarking()
	End Sub
	''' <summary>
	''' The search dialog receives the live filter settings; a chosen hit comes back in
	''' frmSearch_done, which navigates to it.
	''' </summary>
	Private Sub MI_Find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Find.Click
        Me.frmSearch.Show(FL_ifc.FileFilter)
	End Sub
	Private Sub MI_SetBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_SetBookmark.Click
		FL_ifc.SetBookmark()
	End Sub
	Private Sub MI_JumpBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_JumpBookmark.Click
		FL_ifc.JumpBookmark()
	End Sub
	Private Sub MI_ToggleBookmark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ToggleBookmark.Click
		FL_ifc.ToggleBookmark()
	End Sub
	''' <summary>
	''' Only one zip job may run at a time. A busy Zip refuses a new one here, and MI_Unzip and the
	''' suspend request check it the same way.
	''' </summary>
	Private Sub MI_Zip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Zip.Click
		If Zip.Busy Then
			Pronto.StandardDialogs.MsgBox.ShowMessage(str.Msg_ZipIsBusy, Pronto.StandardDialogs.MsgBox.enMessageType.error)
			Exit Sub
		End If

		Dim fp As clsFileListBox.clsFileProps = FileList.SelectedItem
		frmZip.Show(fp)
	End Sub
	''' <summary>
	''' Passes the full path of the selected local file. UpdateMenuVisibility enables this item only
	''' for local non-folder items ending in .zip, so fp.fi is set.
	''' </summary>
	Private Sub MI_Unzip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Unzip.Click
		If Zip.Busy Then
			Pronto.StandardDialogs.MsgBox.ShowMessage(str.Msg_ZipIsBusy, Pronto.StandardDialogs.MsgBox.enMessageType.error)
			Exit Sub
		End If

		Dim fp As clsFileListBox.clsFileProps = FileList.SelectedItem
		frmUnzip.Show(fp.fi.FullName)
	End Sub

#End Region

#Region "View"

	Private Sub MI_FileFiler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_FileFiler.Click
		frmFilter.Show(FL_ifc.FileFilter, True)
	End Sub
	Private Sub MI_Sorting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Sorting.Click
		frmSorting.Show(FL_ifc.FileSorting)
	End Sub
	''' <summary>
	''' Refreshes only with a focused list and a selection. UpdateMenuVisibility enables the item
	''' only for remote items.
	''' </summary>
	Private Sub MI_Refresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Refresh.Click
		If FileList.Focused AndAlso FileList.SelectedItem IsNot Nothing Then
			FL_ifc.refreshView()
		End If
	End Sub

#End Region

#Region "Extras"

	Private Sub MenuExMemory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
		DoMemory()
	End Sub
    Private Sub MI_MarkedObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_MarkedObjects.Click
        DoMarkedObjects()
    End Sub

	''' <summary>
	''' Reopens the progress dialog on the running or last zip job; it reads its text through
	''' ZipProgressCallback.
	''' </summary>
	Private Sub MI_ZipProgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_ZipProgress.Click
		frmProgress.Show(AddressOf ZipProgressCallback)
	End Sub

#End Region

#End Region

#Region "Actions"

	''' <summary>
	''' Searches forward from the selection for the next name starting with c, ignoring case and
	''' wrapping to the top. Example: with 5 items, item 3 selected and c = "b", it checks items 4,
	''' 0, 1 and 2, then stops without a change when it returns to 3.
	''' </summary>
	Private Sub filelist_selectChar(ByVal c As Char)
		Dim ID As Integer = FileList.SelectedIndex
		Dim Cnt As Integer = FileList.Items.Count
		If Cnt < 1 Then Exit Sub

		Do
			ID += 1
			Dim fp As clsFileListBox.clsFileProps
			If ID >= Cnt Then ID = 0
			If ID = FileList.SelectedIndex Then Exit Sub

			fp = CType(FileList.Items.Item(ID), clsFileListBox.clsFileProps)
			If Char.ToLower(fp.name(0)) = Char.ToLower(c) Then
				FileList.SelectedIndex = ID
				Exit Sub
			End If
		Loop
	End Sub
	''' <summary>
	''' Drives the paste loop. PasteNextFileOrFolder handles one item, and PasteFile and PasteFolder
	''' call back here after each item that needed no prompt, so a run without conflicts pastes the
	''' whole list. Once a step has left PendingCommand at none, the busy sound started by DoPaste
	''' is stopped.
	''' </summary>
	Private Sub CheckForPendingCommands()
		If PendingCommand = enPendingCommand.paste Then
			PasteNextFileOrFolder()
		End If

		If PendingCommand = enPendingCommand.none Then
			BusyBeep_Stop(False)
		End If
	End Sub

	''' <summary>
	''' Filter and sorting are read in place into the objects that FL_ifc uses, both from
	''' FileManager.xml.
	''' </summary>
	Private Sub LoadUserSettings()
		Dim user_filter As clsFileListBox.FilterSettings = FL_ifc.FileFilter
		Dim user_sorting As clsFileListBox.FileSortSettings = FL_ifc.FileSorting

		ReadUserData(user_filter, "FileManager.xml", "")
		user_sorting.ReadUserData("FileManager.xml")
	End Sub
	''' <summary>
	''' Writes the same two objects back to FileManager.xml; a missing object is skipped rather than
	''' written.
	''' </summary>
	Private Sub SaveUserSettings()
        Dim user_filter As clsFileListBox.FilterSettings = FL_ifc.FileFilter
		Dim user_sorting As clsFileListBox.FileSortSettings = FL_ifc.FileSorting

        If user_filter IsNot Nothing Then WriteUserData(user_filter, "FileManager.xml", "")
		If user_sorting IsNot Nothing Then user_sorting.WriteUserData("FileManager.xml")
	End Sub

	''' <summary>
	''' In a remote folder the dialog gets the remote path and a callback that creates the folder
	''' through FTP. Locally it gets actualpath and a callback that only refreshes and selects,
	''' because the local folder is created by the dialog itself.
	''' </summary>
	Private Sub DoNewFolder()
        If FL_ifc.ParentFolder_IsVirtual Then
            frmNewDir.Show(FL_ifc.FTP_GetVirtualPath(), True, AddressOf frmNewDir_done_FTP, True)
        Else
            frmNewDir.Show(FL_ifc.actualpath, True, AddressOf frmNewDir_done, False)
        End If
    End Sub
    ''' <summary>
    ''' A file is first offered to other applications. Only when DoActivate reports that nobody took
    ''' it, or that the selection is a folder, does the list step into the item.
    ''' </summary>
    Private Sub DoOpen()
		If Not DoActivate() Then FL_ifc.step_in()
	End Sub
	''' <summary>
	''' An account root opens the account dialog instead of file properties. A write-protected item
	''' refuses a rename, but its properties can still be viewed, with the protect flag passed on so
	''' the dialog can respect it.
	''' </summary>
	Private Sub EditProperties(ByVal renameOnly As Boolean)
		If FileList.SelectedItem Is Nothing Then Exit Sub

		Dim fp As clsFileListBox.clsFileProps = FileList.SelectedItem
        If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
            frmFtpProps.Show(fp)
        Else
            Dim protect As Boolean = fp.IsProtected
            If protect And renameOnly Then
                ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
            Else
                If fp.isFolder Then
                    If frmDProperties Is Nothing Then frmDProperties = New DirProperties
                    frmDProperties.Show(fp, FL_ifc, renameOnly, True, protect)
                Else
                    If frmFProperties Is Nothing Then frmFProperties = New FileProperties
                    frmFProperties.init(fp, FL_ifc, renameOnly, True, protect)
                    With frmFProperties
                        .Show()
                    End With
                End If
            End If
        End If
	End Sub
	''' <summary>
	''' The current folder is probed for writing first, since every local deletion happens below it.
	''' </summary>
	Private Sub DoDelete()
        If IsWriteProtected(FL_ifc.actualpath) Then
            ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
            Exit Sub
        End If

		Dim dircnt As Integer, filecnt As Integer
		Dim size As Long
		DeleteList = GetDeleteList(size, filecnt, dircnt)

        ' No deletable items were collected but an account root is selected. The Delete command
        ' then means removing the account, which is asked for separately and handled in
        ' frmAskDelFTP_done.
        If DeleteList.Count = 0 AndAlso FL_ifc.SelectedItem IsNot Nothing Then
            Dim fp As clsFileListBox.clsFileProps = FL_ifc.SelectedItem
            If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
                Dim msg As String = str.Msg_FTPAskDeleteAccount.Replace("_FTP_ACCOUNT_", fp.vi.accountName)
                Pronto.StandardDialogs.MsgBox.Show(msg, enButtons.YesNo, enDefaultBt.btNO, AddressOf frmAskDelFTP_done)

                Exit Sub
            End If
        End If

		' With read-only files present, a three-button dialog is shown; frmAskDelete_done treats
		' an OK answer as "clear read-only, then delete".
		Dim readonlycnt As Integer = GetReadonlyCnt(DeleteList)
		If readonlycnt > 0 Then
			Dim msg As String = str.MsgBoxAskDeleteReadonly
			msg = msg.Replace("_FILES_", filecnt.ToString).Replace("_DIRS_", dircnt.ToString).Replace("_BYTES_", size.ToString)
			msg = msg.Replace("_READONLY_", readonlycnt.ToString)

			Pronto.StandardDialogs.MsgBox.Show(msg, enButtons.YesNoCancel, enDefaultBt.btNO, AddressOf frmAskDelete_done)
		Else
			' Remote lists are passed straight to the deletion callback as a Yes answer, without a
			' confirmation dialog.
			If IsVirtual(DeleteList) Then
				frmAskDelete_done(DialogResult.Yes)
				Exit Sub
			End If

			' An empty list, for example when the selection is not deletable, ends the command
			' without any dialog.
			If DeleteList.Count > 0 Then
				Dim msg As String = str.MsgBoxAskDelete
				msg = msg.Replace("_FILES_", filecnt.ToString).Replace("_DIRS_", dircnt.ToString).Replace("_BYTES_", size.ToString)
				Pronto.StandardDialogs.MsgBox.Show(msg, enButtons.YesNo, enDefaultBt.btNO, AddressOf frmAskDelete_done)
			End If
		End If
	End Sub
	''' <summary>
	''' Counts read-only entries. A FileInfo counts when its ReadOnly bit is set, a clsFileProps
	''' counts only when it is remote and has that bit, and a DirectoryInfo is never counted.
	''' </summary>
	Private Function GetReadonlyCnt(ByVal DeleteList As ArrayList) As Integer
		Dim cnt As Integer = 0
		For Each obj As Object In DeleteList
			Select Case obj.GetType.Name
				Case "clsFileProps"
					Dim fp As clsFileListBox.clsFileProps = obj
					If fp.isVirtualItem AndAlso (fp.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
						cnt += 1
					End If

				Case "FileInfo"
					Dim fi As IO.FileInfo = obj
					If (fi.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
						cnt += 1
					End If

				Case "DirectoryInfo"

			End Select
		Next

		Return cnt
	End Function
    ''' <summary>
    ''' Marked items take precedence: when any item is marked, even one that cannot be deleted, the
    ''' selection is ignored. Remote items are listed as clsFileProps, and local ones as FileInfo
    ''' and DirectoryInfo with their folders expanded. Example: a marked local folder A holding
    ''' subfolder B with two 100-byte files gives the list f1, f2, B, A with dircnt 2, filecnt 2 and
    ''' size 200.
    ''' </summary>
    Private Function GetDeleteList(ByRef size As Long, ByRef filecnt As Integer, ByRef dircnt As Integer) As ArrayList
        Dim retVal As New ArrayList
        size = 0
        filecnt = 0
        dircnt = 0

        Dim fp As clsFileListBox.clsFileProps
        Dim containsMarkedItems As Boolean = False

        For Each fp In FileList.Items
            If fp.isMarked Then containsMarkedItems = True

            If fp.isMarked AndAlso fp.isDeletable Then
                If fp.isVirtualItem Then
                    ' Account roots are never listed here, so an account can only be removed
                    ' through the separate question in DoDelete.
                    If Not fp.vi.IsRoot Then
                        retVal.Add(fp)
                        If fp.isFolder Then
                            dircnt += 1
                        Else
                            filecnt += 1
                            size += fp.vi.Size
                        End If
                    End If
                Else
                    ' Contents are added before the folder itself, so DelFilesInList, which
                    ' deletes in list order, empties each folder before trying to delete it.
                    If fp.isFolder Then
                        GetDeleteListRecursive(fp.di, retVal, size, filecnt, dircnt)
                        retVal.Add((fp.di))
                        dircnt += 1
                    Else
                        retVal.Add((fp.fi))
                        size += fp.fi.Length
                        filecnt += 1
                    End If
                End If
            End If
        Next

        If containsMarkedItems Then Return retVal
        ' Guards against an out-of-range selection before FileList.SelectedItem is read below.
        If FileList.SelectedIndex < 0 OrElse FileList.SelectedIndex >= FileList.Items.Count Then Return retVal

        fp = FileList.SelectedItem
        If Not fp.isDeletable Then Return retVal

        If fp.isVirtualItem Then
            If fp.vi.IsRoot Then
            Else
                retVal.Add(fp)
                If fp.isFolder Then
                    dircnt += 1
                Else
                    filecnt += 1
                    size += fp.vi.Size
                End If
            End If
        ElseIf fp.isFolder Then
            GetDeleteListRecursive(fp.di, retVal, size, filecnt, dircnt) : retVal.Add(fp.di) : dircnt += 1
        Else
            retVal.Add(fp.fi) : size += fp.fi.Length : filecnt += 1
        End If

        Return retVal
    End Function
	''' <summary>
	''' Adds only what the current filter shows, children before their parent, and adds up counts
	''' and sizes through the ByRef arguments. Items hidden by the filter stay on disk, so their
	''' folder cannot be deleted afterwards; that is reported as MsgCouldntDelete.
	''' </summary>
	Private Sub GetDeleteListRecursive(ByVal dir As IO.DirectoryInfo, ByVal dl As ArrayList, ByRef size As Long, ByRef filecnt As Integer, ByRef dircnt As Integer)
		Dim d As IO.DirectoryInfo
        For Each d In dir.GetDirectories
            If Me.FL_ifc.FileFilter.ShowThis(d) Then
                dircnt = dircnt + 1
                GetDeleteListRecursive(d, dl, size, filecnt, dircnt)
                dl.Add(d)
            End If
        Next

		Dim f As IO.FileInfo
        For Each f In dir.GetFiles
            If Me.FL_ifc.FileFilter.ShowThis(f) Then
                filecnt += 1
                size += f.Length
                dl.Add(f)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes each local entry in list order and plays the busy sound meanwhile. A failure does
    ''' not stop the loop; it only makes the result False. Remote clsFileProps entries are ignored
    ''' here, since they go through FL_ifc.FTP_delete.
    ''' </summary>
    Private Function DelFilesInList(ByVal DeleteList As ArrayList) As Boolean
        Dim Itm As Object
        Dim retVal As Boolean = True

        ' Started and stopped inside this method, so the sound never outlives a local deletion.
        Pronto.Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)

        For Each Itm In DeleteList
            Select Case Itm.GetType.Name
                Case "FileInfo"
                    Try
                        CType(Itm, IO.FileInfo).Delete()
                    Catch ex As Exception
                        retVal = False
                    End Try
                Case "DirectoryInfo"
                    Try
                        ' DirectoryInfo.Delete without arguments removes only empty folders, which
                        ' is why GetDeleteList puts every folder after its contents.
                        CType(Itm, IO.DirectoryInfo).Delete()
                    Catch ex As Exception
                        retVal = False
                    End Try
            End Select

        Next

        BusyBeep_Stop(False)

        Return retVal
    End Function
    ''' <summary>
    ''' Clears the ReadOnly bit on each FileInfo so the following delete can succeed. Folders are
    ''' left unchanged.
    ''' </summary>
    Private Sub DeleteReadonlyAttributes(ByVal Deletelist As ArrayList)
        Dim cnt As Integer = 0
        For Each obj As Object In Deletelist
            Select Case obj.GetType.Name
                Case "FileInfo"
                    Dim fi As IO.FileInfo = obj
                    If (fi.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        fi.Attributes = fi.Attributes And (Not IO.FileAttributes.ReadOnly)
                    End If

                Case "DirectoryInfo"

            End Select
        Next
    End Sub

	Private Sub DoMark()
        FL_ifc.toggle_marking(clsFileListBox.enItemGroup.selected)
    End Sub
    ''' <summary>
    ''' Marks every item and announces how many are marked now, for example "12 objects marked" with
    ''' the default text.
    ''' </summary>
    Private Sub DoMarkAll()
        Dim MarkCnt As Integer = FL_ifc.set_marking(clsFileListBox.enItemGroup.all, True)
        SpeakerSystem.speak(str.MsgXObjectsMarked.Replace("_X_", MarkCnt.ToString), Nothing, False)
	End Sub
	Private Sub DoInvertMarking()
		FL_ifc.toggle_marking(clsFileListBox.enItemGroup.all)
	End Sub

	''' <summary>
	''' A cut removes its sources, so the current folder has to be writable.
	''' </summary>
	Private Sub DoCut()
        If IsWriteProtected(FL_ifc.actualpath) Then
            ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
            Exit Sub
        End If

        ' Passing False keeps only deletable items, and lastcmdCOPY is cleared afterwards so the
        ' paste moves instead of copying.
        fill_CutCopyList(False)

		lastcmdCOPY = False
		Dim msg As String = str.MsgItemsPreparedForCutting.Replace("_X_", CutCopyList.Count.ToString)
        FormReader.SpeechOut(msg, True, Nothing, False)
    End Sub
	Private Sub DoCopy()
		' Passing True collects marked items whether deletable or not, and the spoken count is the
		' size of the new list.
		fill_CutCopyList(True)

		lastcmdCOPY = True
		Dim msg As String = str.MsgItemsPreparedForCopying.Replace("_X_", CutCopyList.Count.ToString)
        FormReader.SpeechOut(msg, True, Nothing, False)
    End Sub
    ''' <summary>
    ''' Accounts that are not connected are dropped first. The paste then goes one of three ways: a
    ''' direct cloud copy, an FTP transfer when either side is remote, or the local paste loop.
    ''' </summary>
    Private Sub DoPaste()
        CutCopyList_RemoveUnavailableItems()
        If FL_ifc.IsDropboxCopy(Me.CutCopyList) Then
            'do Dropbox to Dropbox copy
            FL_ifc.FTP_DropboxCopy(CutCopyList)
        ElseIf FL_ifc.ParentFolder_IsVirtual OrElse IsVirtual(CutCopyList) Then
            DoPaste_FTP()
        ElseIf IsWriteProtected(FL_ifc.actualpath) Then
            ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
        Else
            ' Refuses to paste a folder into itself or into one of its subfolders. Example:
            ' copying "\Data\A" while in "\Data\A\B\" is refused, whereas "\Data\AB\" is allowed.
            If CutCopyList_IsPathInsideFolder(FL_ifc.actualpath) Then
                ShowMessage(str.MsgCannotCopyFolderIntoItself, enMessageType.hint)
            Else
                ' The local loop starts here: the sound plays until CheckForPendingCommands sees
                ' the loop finished or stopped. The synchronous zip password is reset, so each
                ' paste begins with an empty password.
                Pronto.Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)
                ZipPasswordSync = ""
                paste()
                CheckForPendingCommands()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Remote to remote is refused; those transfers go through IsDropboxCopy in DoPaste or not at
    ''' all. Local to remote uploads everything except zip items, and remote to local downloads
    ''' after checking that the local folder is writable.
    ''' </summary>
    Private Sub DoPaste_FTP()
        If FL_ifc.ParentFolder_IsVirtual AndAlso IsVirtual(CutCopyList) Then
            ShowMessage(str.Msg_FTPCannotCopy, enMessageType.hint)
            Exit Sub
        End If

        If FL_ifc.ParentFolder_IsVirtual Then
            If IsZipItem(CutCopyList) Then
                ShowMessage(str.Msg_FTPCannotUploadZipItem, enMessageType.hint)
                Exit Sub
            End If

            FL_ifc.FTP_upload(CutCopyList)
        Else
            If IsWriteProtected(FL_ifc.actualpath) Then
                ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
                Exit Sub
            End If

            FL_ifc.FTP_Download(CutCopyList)
        End If
    End Sub

#Region "Paste Helpers"

#Region "Public Helpers"
    ''' <summary>
    ''' Checks writability by creating and deleting a probe file. Path must end with a separator,
    ''' because the probe name is appended directly. The first free name WriteProtectionTest_1.tmp,
    ''' _2.tmp and so on is used, so an existing file is never touched. Any exception while writing
    ''' or deleting is reported as write-protected.
    ''' </summary>
    Private Function IsWriteProtected(ByVal Path As String) As Boolean
        Dim cnt As Integer = 0
        Dim fullname As String = ""
        ' A path that is only a separator is emptied, so the probe name carries no folder part.
        If Path = IO.Path.DirectorySeparatorChar Then Path = ""

        Dim Filter As String = Path & "WriteProtectionTest_"

        Try
            Do
                cnt = cnt + 1
                fullname = Filter & cnt.ToString & ".tmp"
            Loop While IO.File.Exists(fullname)

            Dim fs As New IO.FileStream(fullname, IO.FileMode.Append)
            Dim sw As New IO.StreamWriter(fs, System.Text.Encoding.Unicode)
            sw.Write("WriteProtectionTest".ToCharArray)
            sw.Close()
            fs.Close()
            IO.File.Delete(fullname)
            Return False

        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' True as soon as any item is remote. The ArrayList overload further down looks at the first
    ''' entry only.
    ''' </summary>
    Private Function IsVirtual(ByVal itemlist As List(Of clsFileListBox.clsFileProps)) As Boolean
        Dim retVal As Boolean = False

        For Each fp As clsFileListBox.clsFileProps In itemlist
            If fp.isVirtualItem Then Return True
        Next

        Return retVal
    End Function
    ''' <summary>
    ''' True as soon as any item lives inside a zip file; such items cannot be uploaded.
    ''' </summary>
    Private Function IsZipItem(ByVal itemlist As List(Of clsFileListBox.clsFileProps)) As Boolean
        Dim retVal As Boolean = False

        For Each fp As clsFileListBox.clsFileProps In itemlist
            If fp.isZipItem Then Return True
        Next

        Return retVal
    End Function
#End Region

#Region "DoActivate"
    ''' <summary>
    ''' Returns True when the selection has been dealt with, so DoOpen must not step into it.
    ''' Folders and items without FileInfo return False. A file that has vanished refreshes the list
    ''' and returns True. Otherwise the result is whatever AppManager.OfferFile reports through
    ''' retVal.
    ''' </summary>
    Private Function DoActivate() As Boolean
        Dim retVal As Boolean = False

        If FileList.SelectedIndex < 0 OrElse FileList.SelectedIndex >= FileList.Items.Count Then Return False

        Dim fp As clsFileListBox.clsFileProps = Me.FileList.SelectedItem
        If fp.isFolder OrElse fp.fi Is Nothing Then Return False

        If IO.File.Exists(CType(fp.fi, IO.FileInfo).FullName) Then
            AppManager.OfferFile((fp.fi.FullName), GetMarkedFiles(), retVal)
        Else
            FL_ifc.refresh(True, False)
            Return True
        End If

        Return retVal
    End Function
    ''' <summary>
    ''' Full paths of marked files, without folders, handed to OfferFile along with the opened file.
    ''' </summary>
    Private Function GetMarkedFiles() As ArrayList
        Dim retVal As New ArrayList
        For Each fp As clsFileListBox.clsFileProps In Me.FileList.Items
            If fp.isMarked Then
                If fp.isFolder Then Continue For
                retVal.Add(fp.fi.FullName)
            End If
        Next
        Return retVal
    End Function
#End Region

#Region "Cut/Copy/Paste"
	''' <summary>
	''' Filled by DoDelete and kept until the confirmation callback runs, because the question is
	''' answered asynchronously.
	''' </summary>
	Private DeleteList As New ArrayList
	''' <summary>
	''' True when the pending paste copies and False when it moves. It also decides whether a paste
	''' into the source folder makes a "copy of" name or does nothing.
	''' </summary>
	Private lastcmdCOPY As Boolean
	''' <summary>
	''' Target path and source item of the overwrite prompt that is currently open;
	''' frmAskOverwrite_done reads both back.
	''' </summary>
	Private lastFullname As String
	Private lastFp As clsFileListBox.clsFileProps
    ''' <summary>
    ''' Items still to be pasted. The loop always takes the item at index 0, and a failed item is
    ''' reinserted there.
    ''' </summary>
    Private CutCopyList As List(Of clsFileListBox.clsFileProps)
	''' <summary>
	''' Items already taken by the running paste. After a copy finishes they become the new
	''' CutCopyList, so the same copy can be pasted again.
	''' </summary>
	Private PasteList As List(Of clsFileListBox.clsFileProps)
	''' <summary>
	''' Answers of "overwrite all" kind. paste() clears them, so they hold only for one paste run.
	''' </summary>
	Private overwrite_all_files As Boolean
	Private overwrite_protected_files As Boolean

    ''' <summary>
    ''' Rebuilds the clipboard from the marked items, or from the selection when nothing is marked.
    ''' Account roots are never taken. For a cut, items that cannot be deleted are left out.
    ''' </summary>
    Private Sub fill_CutCopyList(ByVal isCopy As Boolean)
        Dim fp As clsFileListBox.clsFileProps

        CutCopyList.Clear()
        PasteList.Clear()
        Dim containsMarkedItems As Boolean = False

        For Each fp In FileList.Items
            If fp.isMarked Then containsMarkedItems = True

            If fp.isMarked AndAlso (isCopy Or fp.isDeletable) Then
                If fp.isVirtualItem AndAlso fp.vi.IsRoot Then Continue For
                CutCopyList.Add(fp)
            End If
        Next

        If containsMarkedItems Then Exit Sub
        If FileList.SelectedIndex < 0 OrElse FileList.SelectedIndex >= FileList.Items.Count Then Exit Sub

        fp = FileList.SelectedItem
        If fp.isVirtualItem AndAlso fp.vi.IsRoot Then Exit Sub

        CutCopyList.Add(fp)
    End Sub
    ''' <summary>
    ''' Arms the loop without pasting anything. DoPaste calls CheckForPendingCommands right after,
    ''' which takes the first item.
    ''' </summary>
    Private Sub paste()
        overwrite_all_files = False
        overwrite_protected_files = False
        overwrite_all_folders = False

        PendingCommand = enPendingCommand.paste
        PasteList.Clear()
        PasteCount = 0

        CutCopyList_ResetZipItems()
    End Sub
    ''' <summary>
    ''' Sets each zip item's UnzipFolder_LastIndex back to 0, so every paste extracts zip folders
    ''' from their first entry. PasteFolder uses a value above 0 to recognise a resumed extraction.
    ''' </summary>
    Private Sub CutCopyList_ResetZipItems()
        For Each fp As clsFileListBox.clsFileProps In CutCopyList
            If fp.isZipItem Then fp.zi.UnzipFolder_LastIndex = 0
        Next
    End Sub
    Private Function CutCopyList_IsPathInsideFolder(ByVal path As String) As Boolean
        For Each fp As clsFileListBox.clsFileProps In CutCopyList
            If fp.isVirtualItem Then Continue For
            If Not fp.isFolder Then Continue For

            Dim folderPath As String = fp.di.FullName
            ' The separator is appended so that a folder is matched only as a whole path
            ' component.
            If Not folderPath.EndsWith("\") Then folderPath &= "\"
            If path.StartsWith(folderPath) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' A remote item whose account is not connected is dropped. Local items are always kept. The
    ''' list is replaced rather than edited while it is being iterated.
    ''' </summary>
    Private Sub CutCopyList_RemoveUnavailableItems()
        Dim newList As New List(Of clsFileListBox.clsFileProps)
        For Each fp As clsFileListBox.clsFileProps In CutCopyList
            Dim available As Boolean = True
            Dim ConnectionState As Integer = 0

            If fp.isVirtualItem AndAlso Not fp.vi.account.IsConnected(ConnectionState) Then available = False
            If available Then newList.Add(fp)
        Next

        CutCopyList = newList
    End Sub
#End Region

#Region "Dir-Overwrite"
    ''' <summary>
    ''' Merges dir1 into dir2. Missing subfolders are created and given the source attributes; an
    ''' error while setting attributes is ignored. Existing files are replaced only when overwrite
    ''' is True, and a failure on one file is swallowed so the rest are still copied.
    ''' </summary>
    Private Sub DirCopyRecursive(ByVal dir1 As IO.DirectoryInfo, ByVal dir2 As IO.DirectoryInfo, ByVal overwrite As Boolean)
        Dim d1, d2 As IO.DirectoryInfo
        For Each d1 In dir1.GetDirectories
            d2 = New IO.DirectoryInfo(dir2.FullName & "\" & d1.Name)

            If Not d2.Exists Then
                d2.Create()
                Try
                    d2.Attributes = d1.Attributes
                Catch ex As Exception
                End Try
            End If

            DirCopyRecursive(d1, d2, overwrite)
        Next

        Dim f1 As IO.FileInfo, f2 As String
        For Each f1 In dir1.GetFiles
            f2 = dir2.FullName & "\" & f1.Name
            If IO.File.Exists(f2) Then
                If overwrite Then
                    Try
                        IO.File.Delete(f2)
                        f1.CopyTo(f2)
                    Catch ex As Exception
                    End Try
                End If
            Else
                Try
                    f1.CopyTo(f2)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same merge as DirCopyRecursive, but it moves files and removes each source subfolder after
    ''' its contents have been moved.
    ''' </summary>
    Private Sub DirMoveRecursive(ByVal dir1 As IO.DirectoryInfo, ByVal dir2 As IO.DirectoryInfo, ByVal overwrite As Boolean)
        Dim d1, d2 As IO.DirectoryInfo
        Dim dirs As IO.DirectoryInfo() = dir1.GetDirectories
        For Each d1 In dirs
            d2 = New IO.DirectoryInfo(dir2.FullName & "\" & d1.Name)
            If Not d2.Exists Then
                d2.Create()
                d2 = New IO.DirectoryInfo(dir2.FullName & "\" & d1.Name)
                Try
                    d2.Attributes = d1.Attributes
                Catch ex As Exception
                End Try
            End If

            DirMoveRecursive(d1, d2, overwrite)
        Next

        ' Source subfolders are deleted after the recursion, from last to first. A deletion that
        ' fails, for example on a folder that still holds a file, is ignored, and the folder stays
        ' in place.
        For i As Integer = dirs.Length - 1 To 0 Step -1
            Try
                dirs(i).Delete()
            Catch ex As Exception
            End Try
        Next

        Dim f1 As IO.FileInfo, f2 As String
        For Each f1 In dir1.GetFiles
            f2 = dir2.FullName & "\" & f1.Name
            If IO.File.Exists(f2) Then
                If overwrite Then
                    Try
                        IO.File.Delete(f2)
                        f1.MoveTo(f2)
                    Catch ex As Exception
                    End Try
                End If
            Else
                Try
                    f1.MoveTo(f2)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
#End Region

#Region "Paste 1"
    ''' <summary>
    ''' One step of the paste loop. An empty list finishes: the state is reset, the list is
    ''' refreshed and the number of pasted items is spoken. Otherwise the first item is moved to
    ''' PasteList before pasting, so a failure path can take it back with RemoveAt on PasteList's
    ''' last entry.
    ''' </summary>
    Private Sub PasteNextFileOrFolder()
        Dim fp As clsFileListBox.clsFileProps

        If CutCopyList.Count < 1 Then
            'finished
            PendingCommand = enPendingCommand.none
            If lastcmdCOPY Then
                CutCopyList = PasteList
                PasteList = New List(Of clsFileListBox.clsFileProps)
            End If

            FL_ifc.refresh(False, False)
            BusyBeep_Stop(False)

            Dim msg As String = str.MsgItemsPasted.Replace("_X_", PasteCount.ToString)
            Me.FormReader.SpeechOut(msg, True, Nothing, False)
        Else
            fp = CutCopyList.Item(0)
            CutCopyList.RemoveAt(0)
            PasteList.Add(fp)

            If fp.isFolder Then
                PasteFolder(fp)
            Else
                PasteFile(fp)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Target is the current folder plus the source name. Without a conflict the file is pasted and
    ''' the loop goes on at once. With a conflict the loop either overwrites automatically or stops
    ''' and waits for a prompt, depending on the overwrite flags and on whether the existing target
    ''' is read-only.
    ''' </summary>
    Private Sub PasteFile(ByVal fp As clsFileListBox.clsFileProps)
        Dim newname As String = FL_ifc.actualpath & fp.name
        ' Only local files can coincide with their target. A copy then gets a free "copy of" name,
        ' while a cut into the same folder drops the rest of the list. The loop then ends at the
        ' next CheckForPendingCommands, because PendingCommand is still paste.
        If Not fp.isZipItem AndAlso Not fp.isVirtualItem AndAlso newname = fp.fi.FullName Then
            'same source and destination directory
            If lastcmdCOPY Then
                newname = Me.find_copyname(FL_ifc.actualpath, fp.name, False)
            Else
                CutCopyList.Clear()
                Exit Sub
            End If
        End If

        If IO.File.Exists(newname) Then
            'Failure: File already exists

            Dim prot As Boolean = IsProtected(newname)

            ' Four cases: an unprotected target with "overwrite all" set is replaced silently, and
            ' an unprotected target without it prompts. A protected target is replaced silently
            ' only when both flags are set; otherwise the protected-file prompt is shown.
            If Not prot And overwrite_all_files Then
                'automatic overwrite
                Try
                    IO.File.Delete(newname)
                    Me.PasteFile2(fp, newname)
                Catch ex As Exception

                End Try

                Me.CheckForPendingCommands()

            ElseIf Not prot Then
                'ask: overwrite?
                lastFullname = newname
                lastFp = fp

                ' The sound stops while the dialog waits. frmAskOverwrite_done restarts it and
                ' pastes this one item, and the loop continues through the next
                ' CheckForPendingCommands call.
                Pronto.Audio.BusyBeep_Stop(False)
                Pronto.StandardDialogs.MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", newname), enButtons.YesNoCancel, enDefaultBt.btNO, AddressOf frmAskOverwrite_done)
                'redirected to frmAskOverwrite_done(...)

            ElseIf overwrite_all_files And overwrite_protected_files Then
                'automatic overwrite
                Try
                    ClearProtection(newname)
                    IO.File.Delete(newname)
                    Me.PasteFile2(fp, newname)
                Catch ex As Exception

                End Try

                Me.CheckForPendingCommands()

            Else
                'ask: overwrite protected?
                lastFullname = newname
                lastFp = fp

                Pronto.Audio.BusyBeep_Stop(False)
                Pronto.StandardDialogs.MsgBox.Show(str.MsgBoxAskOverwriteProtectedFile.Replace("_FILENAME_", newname), enButtons.YesNoCancel, enDefaultBt.btNO, AddressOf frmAskOverwrite_done)
                'redirected to frmAskOverwrite_done(...)

            End If
        Else
            Me.PasteFile2(fp, newname)
            Me.CheckForPendingCommands()
        End If
    End Sub

	''' <summary>
	''' True when the file exists and has its ReadOnly bit set. A missing file gives the Boolean
	''' default False, since no Return is reached.
	''' </summary>
	Private Function IsProtected(ByVal fullname As String) As Boolean
		If IO.File.Exists(fullname) Then
			Dim fi As New IO.FileInfo(fullname)
			Return (fi.Attributes And IO.FileAttributes.ReadOnly) <> 0
		End If
	End Function
	''' <summary>
	''' Clears only the ReadOnly bit. A failure is ignored, and the delete that follows will then
	''' fail instead.
	''' </summary>
	Private Sub ClearProtection(ByVal fullname As String)
		If Not IO.File.Exists(fullname) Then Exit Sub

		Dim fi As New IO.FileInfo(fullname)
		Try
			fi.Attributes = fi.Attributes And (Not IO.FileAttributes.ReadOnly)
		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Builds a free name from the copy_X_of text. With the default text, path "\Docs\" and name
	''' "a.txt" give "\Docs\copy of a.txt"; if that exists, "\Docs\copy (2) of a.txt", then (3) and
	''' so on. Folders are checked with Directory.Exists and files with File.Exists.
	''' </summary>
	Private Function find_copyname(ByVal path As String, ByVal name As String, ByVal isFolder As Boolean) As String
		Dim cnt As Integer = 1
		Dim retVal As String = path & str.copy_X_of.Replace("_X_", " ") + " " & name
		If isFolder Then
			Do While IO.Directory.Exists(retVal)
				cnt += 1
				retVal = path & str.copy_X_of.Replace("_X_", " (" & cnt.ToString & ") ") + " " & name
			Loop
		Else
			Do While IO.File.Exists(retVal)
				cnt += 1
				retVal = path & str.copy_X_of.Replace("_X_", " (" & cnt.ToString & ") ") + " " & name
			Loop
		End If

		Return retVal
	End Function
    ''' <summary>
    ''' Number of items successfully pasted in the current run, spoken when the loop finishes.
    ''' </summary>
    Private PasteCount As Integer = 0
    ''' <summary>
    ''' Copies, moves or extracts one file to fullname. On success it increments PasteCount. On
    ''' failure it undoes the step of PasteNextFileOrFolder by moving fp back to the front of
    ''' CutCopyList, and stops the loop so a later paste retries the same item.
    ''' </summary>
    Private Sub PasteFile2(ByVal fp As clsFileListBox.clsFileProps, ByVal fullname As String)
        Dim FailureMemory As Boolean = False

        ' An existing target returns without pasting, counting or reporting a failure. Callers
        ' delete the old file first when overwriting.
        If IO.File.Exists(fullname) Then Exit Sub

        If fp.isZipItem Then
            If lastcmdCOPY Then
                Try
                    ' A non-zero result is a failure. 1024 or 512 shows the memory message, 4096
                    ' deletes any partial output and asks for a password, and every other code
                    ' shows the general zip error.
                    Dim res As Integer = Pronto.Tools.Zip.UnzipItem(fp.zi, fullname, Me.ZipPasswordSync, True)
                    If res = 0 Then
                    Else
                        FailureMemory = True    'if not enough memory or file is corrupt, of password is wrong: 
                        Select Case res
                            Case 0

                                'ok

                            Case 1024, 512
                                'not enough memory

                                ShowMessage(str.Msg_ZipErrorMemory, enMessageType.error)

                            Case 4096
                                'wrong password
                                If IO.File.Exists(fullname) Then
                                    Try
                                        IO.File.Delete(fullname)
                                    Catch ex As Exception

                                    End Try
                                End If

                                ' No cookie is passed, so frmPassword_done treats the answer as
                                ' part of this synchronous paste.
                                Me.frmPassword.Show(IO.Path.GetFileName(fp.zi.Name), Nothing)

                            Case Else

                                'file corrupt or file of unsupported type
                                ShowMessage(str.Msg_ZipError, enMessageType.error)
                        End Select
                    End If
                Catch ex As Exception
                    FailureMemory = True    'if not enough memory or file is corrupt
                End Try
            End If
        Else
            ' Leaves a margin of 4096 bytes. Example: a 10,000-byte file needs at least 14,097
            ' bytes free, and with exactly 14,096 free the paste fails.
            If fp.fi.Length + 4096 >= Pronto.Tools.Memory.GetFreeDiskSpace(IO.Path.GetDirectoryName(fullname)) Then
                FailureMemory = True
                ShowMessage(Pronto.Strings.General.Msg_OutOfMemory, enMessageType.error)
            End If

            If Not FailureMemory Then
                Try
                    If lastcmdCOPY Then
                        fp.fi.CopyTo(fullname)
                    Else
                        fp.fi.MoveTo(fullname)
                    End If
                Catch ex As Exception
                    FailureMemory = True    'if not enough memory
                End Try
            End If
        End If

        If FailureMemory Then
            PasteList.RemoveAt(PasteList.Count - 1)
            CutCopyList.Insert(0, fp)
            BusyBeep_Stop(False)
            PendingCommand = enPendingCommand.none
        Else
            PasteCount += 1
        End If
    End Sub
#End Region

#Region "Paste Folder"
    ''' <summary>
    ''' Set by an OK answer to a folder prompt, so later existing target folders are merged without
    ''' asking; paste() clears it again.
    ''' </summary>
    Private overwrite_all_folders As Boolean
    ''' <summary>
    ''' Same pattern as PasteFile, for folders. An existing target folder is merged without asking
    ''' when "overwrite all folders" is set or when a zip folder is being resumed; otherwise the
    ''' loop stops for a prompt.
    ''' </summary>
    Private Sub PasteFolder(ByVal fp As clsFileListBox.clsFileProps)
        Dim newname As String = FL_ifc.actualpath & fp.name
        If Not fp.isZipItem AndAlso newname = fp.di.FullName Then
            'same source and destination directory
            If lastcmdCOPY Then
                newname = Me.find_copyname(FL_ifc.actualpath, fp.name, True)
            Else
                CutCopyList.Clear()
                Exit Sub
            End If
        End If

        Dim di_target As New IO.DirectoryInfo(newname)
        If di_target.Exists Then
            ' A zip folder with UnzipFolder_LastIndex above 0 was partly extracted before, for
            ' example before a password prompt, so its target is expected to exist.
            If overwrite_all_folders OrElse (fp.isZipItem AndAlso fp.zi.UnzipFolder_LastIndex > 0) Then
                'automatic overwrite
                PasteFolder2(fp, di_target, True)
                Me.CheckForPendingCommands()
            Else
                'ask: overwrite folder?
                lastFullname = newname
                lastFp = fp

                BusyBeep_Stop(False)
                Pronto.StandardDialogs.MsgBox.Show(str.MsgBoxAskOverwriteFolder.Replace("_FOLDERNAME_", newname), enButtons.YesNoCancel, enDefaultBt.btNO, AddressOf frmAskOverwrite_done)
                'redirected to frmAskOverwrite_done(...)
            End If
        Else
            PasteFolder2(fp, di_target, True)
            Me.CheckForPendingCommands()
        End If
    End Sub
    ''' <summary>
    ''' Both callers pass True for overwr.
    ''' </summary>
    Private Sub PasteFolder2(ByVal fp As clsFileListBox.clsFileProps, ByVal di_target As IO.DirectoryInfo, ByVal overwr As Boolean)
        ' Failure handling matches PasteFile2: the item goes back to the front of CutCopyList and
        ' the loop stops.
        Dim FailureMemory As Boolean = False

        If fp.isZipItem Then
            If lastcmdCOPY Then
                Try
                    Dim res As Integer = Pronto.Tools.Zip.UnzipItem(fp.zi, di_target.FullName, Me.ZipPasswordSync, overwr)
                    If res = 0 Then
                    Else
                        FailureMemory = True    'if not enough memory or file is corrupt, of password is wrong: 
                        Select Case res
                            Case 0

                                'ok

                            Case 1024, 512
                                'not enough memory

                                ShowMessage(str.Msg_ZipErrorMemory, enMessageType.error)

                            Case 4096
                                'wrong password
                                If IO.File.Exists(fp.zi.UnzipFolder_LastFile) Then
                                    Try
                                        IO.File.Delete(fp.zi.UnzipFolder_LastFile)
                                    Catch ex As Exception

                                    End Try
                                End If

                                Me.frmPassword.Show(IO.Path.GetFileName(fp.zi.UnzipFolder_LastFile), Nothing)

                            Case Else

                                'file corrupt or file of unsupported type
                                ShowMessage(str.Msg_ZipError, enMessageType.error)
                        End Select
                    End If
                Catch ex As Exception
                    'File not found, or file corrupt
                    FailureMemory = True
                    ShowMessage(str.Msg_ZipError, enMessageType.error)
                End Try
            End If
        Else
            ' The target is created first and given the source attributes. A failure to create it
            ' is reported as lack of memory, while a failure on the attributes is ignored.
            If Not di_target.Exists Then
                Try
                    di_target.Create()
                Catch ex As Exception
                    ShowMessage(Pronto.Strings.General.Msg_OutOfMemory, enMessageType.error)
                    FailureMemory = True    'if not enough memory
                End Try

                If Not FailureMemory Then
                    Try
                        di_target.Attributes = fp.di.Attributes
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' Compares the source folder size, as reported by GetDirSize, with the free space at
            ' the target; equal values count as too little.
            If Not FailureMemory AndAlso Pronto.Tools.Memory.GetDirSize(fp.di, False) >= Pronto.Tools.Memory.GetFreeDiskSpace(di_target.FullName) Then
                FailureMemory = True
                ShowMessage(Pronto.Strings.General.Msg_OutOfMemory, enMessageType.error)
            End If

            If Not FailureMemory Then
                Try
                    If lastcmdCOPY Then
                        DirCopyRecursive(fp.di, di_target, overwr)
                    Else
                        DirMoveRecursive(fp.di, di_target, overwr)
                        ' After the move the source folder should be empty. If anything is left,
                        ' Delete throws and the paste of this folder is reported as a failure.
                        fp.di.Delete()
                    End If
                Catch ex As Exception
                    'Exception occured -> Maybe Out of Memory
                    ShowMessage(Pronto.Strings.General.Msg_OutOfMemory, enMessageType.error)
                    FailureMemory = True
                End Try
            End If
        End If

        If FailureMemory Then
            PasteList.RemoveAt(PasteList.Count - 1)
            CutCopyList.Insert(0, fp)
            PendingCommand = enPendingCommand.none
            BusyBeep_Stop(False)
        Else
            PasteCount += 1
        End If
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Shows free RAM in kilobytes in a plain message box.
    ''' </summary>
    Private Sub DoMemory()
        Dim msg As String = str.AvailableMemory.Replace("_X_", Pronto.Tools.Memory.FreeRamInKb.ToString)
        Pronto.StandardDialogs.MsgBox.Show(msg, enButtons.OK, enDefaultBt.btOK, Nothing)
    End Sub
    ''' <summary>
    ''' Adds both counts returned by GetMarkingsCount and shows the total.
    ''' </summary>
    Private Sub DoMarkedObjects()
        Dim vcnt As Integer, fcnt As Integer
        FL_ifc.GetMarkingsCount(fcnt, vcnt)
        Dim msg As String = str.MsgXObjectsMarked.Replace("_X_", (vcnt + fcnt).ToString)
        Pronto.StandardDialogs.MsgBox.Show(msg, enButtons.OK, enDefaultBt.btOK, Nothing)
    End Sub

	Private Sub frmDProperties_done() Handles frmDProperties.done
		FL_ifc.refresh(True, False)
	End Sub
	Private Sub frmFProperties_done() Handles frmFProperties.done
		FL_ifc.refresh(True, False)
	End Sub
    ''' <summary>
    ''' Refreshes regardless of the result and selects the entry named like the new folder.
    ''' </summary>
    Private Sub frmNewDir_done(ByVal result As Windows.Forms.DialogResult, ByVal NewDirFullname As String)
        BringToFront()
        FL_ifc.refresh(False, False)
        FL_ifc.SelectItem(IO.Path.GetFileName(NewDirFullname))
    End Sub
    ''' <summary>
    ''' The remote folder is created only when the dialog answer is OK.
    ''' </summary>
    Private Sub frmNewDir_done_FTP(ByVal result As Windows.Forms.DialogResult, ByVal NewDirFullname As String)
        BringToFront()
        If result = Windows.Forms.DialogResult.OK Then FL_ifc.FTP_NewFolder(NewDirFullname)
    End Sub
    Private Sub frmFtpProps_done_FTP(ByVal result As Windows.Forms.DialogResult, ByVal itemname As String) Handles frmFtpProps.done
        BringToFront()
        FL_ifc.refresh(False, False)
        FL_ifc.SelectItem(itemname)
    End Sub
    ''' <summary>
    ''' Answer to an overwrite prompt from the paste loop. Yes replaces this item; OK also sets the
    ''' matching "all" flag; No skips it, leaving it in PasteList; Cancel empties CutCopyList. The
    ''' loop itself is not restarted here: PendingCommand is still paste, so the next
    ''' CheckForPendingCommands takes the next item or finishes.
    ''' </summary>
    Private Sub frmAskOverwrite_done(ByVal result As Windows.Forms.DialogResult)
        Dim apply As Boolean = False
        Dim continue_paste As Boolean = True
        BringToFront()

        Select Case result
            Case Windows.Forms.DialogResult.Yes
                apply = True
            ' OK on a file sets "overwrite all files", and sets the protected flag too only if
            ' this target is read-only. After OK on an unprotected file, later read-only targets
            ' therefore still prompt.
            Case Windows.Forms.DialogResult.OK
                apply = True
                If lastFp.isFolder Then

                    overwrite_all_folders = True
                Else
                    overwrite_all_files = True

                    If Me.IsProtected(lastFullname) Then
                        overwrite_protected_files = True
                    End If
                End If
            Case Windows.Forms.DialogResult.No
                apply = False
            Case Windows.Forms.DialogResult.Cancel
                CutCopyList.Clear()
                continue_paste = False
        End Select

        ' The sound is restarted for the rest of the loop unless the paste was cancelled.
        If continue_paste Then BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)

        If apply Then

            If lastFp.isFolder Then
                Dim di_target As New IO.DirectoryInfo(lastFullname)
                Me.PasteFolder2(lastFp, di_target, True)
            Else

                ' The same prompt is used for read-only targets, so their protection is cleared
                ' here before the old file is deleted.
                If Me.IsProtected(lastFullname) Then Me.ClearProtection(lastFullname)
                Try
                    IO.File.Delete(lastFullname)
                    Me.PasteFile2(lastFp, lastFullname)
                Catch ex As Exception

                End Try
            End If

        End If
    End Sub
    ''' <summary>
    ''' OK first clears the read-only bits and then continues as Yes. Remote lists are converted to
    ''' clsFileProps and handed to FTP_delete. Local lists are deleted one by one and then
    ''' refreshed, with an error message if any deletion failed. All other answers do nothing.
    ''' </summary>
    Private Sub frmAskDelete_done(ByVal result As Windows.Forms.DialogResult)
        BringToFront()
        If result = Windows.Forms.DialogResult.OK Then
            DeleteReadonlyAttributes(DeleteList)
            result = Windows.Forms.DialogResult.Yes
        End If

        Select Case result
            Case Windows.Forms.DialogResult.Yes
                If IsVirtual(DeleteList) Then
                    Dim list As New List(Of clsFileListBox.clsFileProps)
                    For Each obj As Object In DeleteList
                        list.Add(CType(obj, clsFileListBox.clsFileProps))
                    Next
                    FL_ifc.FTP_delete(list)
                Else
                    Dim success As Boolean = DelFilesInList(DeleteList)
                    FL_ifc.refresh(True, False)
                    If Not success Then
                        Pronto.StandardDialogs.MsgBox.Show(str.MsgCouldntDelete, enButtons.OK, enDefaultBt.btOK, AddressOf frmDelErr_done)
                    End If
                End If

            Case Windows.Forms.DialogResult.No
            Case Windows.Forms.DialogResult.Cancel
            Case Windows.Forms.DialogResult.Abort
            Case Windows.Forms.DialogResult.Retry
            Case Windows.Forms.DialogResult.Ignore
        End Select
    End Sub
    Private Sub frmAskDelFTP_done(ByVal result As Windows.Forms.DialogResult)
        BringToFront()
        ' The selection is checked again, because it may have changed while the question was open.
        If result = Windows.Forms.DialogResult.Yes AndAlso Me.FL_ifc.SelectedItem IsNot Nothing Then
            Dim fp As clsFileListBox.clsFileProps = FL_ifc.SelectedItem
            If fp.isVirtualItem AndAlso fp.vi.IsRoot Then
                FTP.RemoveAccount(fp.vi.account)
                FL_ifc.refresh(True, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks at the first entry only: a list from GetDeleteList holds only clsFileProps entries
    ''' when the current folder is remote.
    ''' </summary>
    Private Function IsVirtual(ByVal DeleteList As ArrayList) As Boolean
        If DeleteList.Count <= 0 Then Return False

        Dim o As Object = DeleteList.Item(0)
        If o.GetType.Name = "clsFileProps" AndAlso CType(o, clsFileListBox.clsFileProps).isVirtualItem Then Return True
        Return False
    End Function
    Private Sub frmDelErr_done(ByVal result As Windows.Forms.DialogResult)
        BringToFront()
    End Sub
	''' <summary>
	''' Changed values are saved before SetProntoDefaultSettings is applied again, the same order as
	''' LoadUserSettings and SetProntoDefaultSettings in MyNew.
	''' </summary>
	Private Sub frmFilter_done(ByVal ValuesChanged As Boolean) Handles frmFilter.done
		If ValuesChanged Then
			SaveUserSettings()
            FL_ifc.FileFilter.SetProntoDefaultSettings()
		End If

		BringToFront()
		FL_ifc.refresh(False, False)
    End Sub
    Private Sub frmSearch_done(ByVal result As Windows.Forms.DialogResult, ByVal item As Search.clsMyItem) Handles frmSearch.done
        ' Cancelled searches, empty results and hits that are plain strings are ignored. Only hits
        ' carrying a path and a name navigate.
        If result <> Windows.Forms.DialogResult.OK OrElse item Is Nothing OrElse item.IsString Then Exit Sub
        Dim Path As String = item.GetPath
        Dim name As String = item.GetName
        ' An empty path stays empty; any other path gets the trailing backslash that actualpath
        ' needs.
        If Path <> "" AndAlso Not Path.EndsWith("\") Then Path &= "\"

        FL_ifc.actualpath = Path
        FL_ifc.refresh(False, False)

        Dim fp As clsFileListBox.clsFileProps
        ' The first item with exactly the same name is selected. A failing selection is ignored
        ' and leaves the view on the folder.
        For Each fp In FileList.Items
            If fp.name = name Then
                Try
                    FileList.SelectedItem = fp
                Catch ex As Exception

                End Try
                Exit For
            End If
        Next
    End Sub
	Private Sub frmSorting_done(ByVal ValuesChanged As Boolean) Handles frmSorting.done
		If ValuesChanged Then
			SaveUserSettings()
		End If

		BringToFront()
		FL_ifc.refresh(False, False)
	End Sub


	''' <summary>
	''' Opening from the application menu always refreshes the list first, so changes made elsewhere
	''' are shown.
	''' </summary>
	Private Sub AppManager_On_MenuItemClick(ByVal mi As MenuItem) Handles AppManager.On_MenuItemClick
		FL_ifc.refresh(True, False)

		ShowMe()
	End Sub
	''' <summary>
	''' While a zip job runs, the user is told so whenever a suspend is requested.
	''' </summary>
	Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend
		If Zip.Busy Then
			Pronto.StandardDialogs.MsgBox.ShowMessage(str.Msg_ZipIsBusy, Pronto.StandardDialogs.MsgBox.enMessageType.error)
		End If
	End Sub

	''' <summary>
	''' Resumes a paste loop that a dialog had paused, once FormReader has finished handling a key.
	''' </summary>
	Private Sub FormReader_ON_EndOfKeyProcessing() Handles FormReader.ON_EndOfKeyProcessing
		CheckForPendingCommands()
	End Sub
	''' <summary>
	''' Keys on the file list are claimed first and given back unless they are handled here, so
	''' FormReader keeps its default handling for them.
	''' </summary>
	Private Sub FormReader_ON_Key(ByVal C As clsControl, ByVal e As Pronto.Keyboard.clsPS2Keys) Handles FormReader.ON_Key
		If e.Handled Then Exit Sub

		If C.C Is FileList Then
			e.Handled = True

			Select Case e.KeyData
				Case Keys.Delete
					' Acts only on the make code, the key press, so one keystroke triggers a
					' single delete.
					If e.IsMakeCode Then DoDelete()
				Case Else
					e.Handled = False
			End Select
		End If
	End Sub
	''' <summary>
	''' The file list is announced with a "Filemanager:" prefix only on focus messages. Speech for
	''' every other control is suppressed by clearing content and label.
	''' </summary>
	Private Sub FormReader_ON_SpeechOut(ByVal C As clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles FormReader.ON_SpeechOut
		If C.C Is FileList Then
			If FormReader.IsFocusedElementMessage Then SpeakerSystem.speak(str.Sp_Filemanager & ": ", Nothing, False)
		Else
			content = ""
			label = ""
		End If
	End Sub

    ''' <summary>
    ''' Set when a zip job ends while the list is not focused, so the refresh happens the next time
    ''' it gets focus.
    ''' </summary>
    Private FileList_RefreshOnGotFocus As Boolean = False
    Private Sub FileList_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileList.GotFocus
        If Me.FileList_RefreshOnGotFocus = True Then
            FL_ifc.refresh(True, False)
            Me.FileList_RefreshOnGotFocus = False
        End If
    End Sub
    Private Sub FileList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileList.SelectedIndexChanged
        UpdateMenuVisibility()
    End Sub
    ''' <summary>
    ''' Runs only with a focused list and a selection, so menu states reflect the last focused
    ''' selection. Zip contents block most editing, and account roots block copy and marking.
    ''' Examples: New FTP needs the root folder "\" and a local item or account root; Zip excludes
    ''' .zip files and remote items.
    ''' </summary>
    Private Sub UpdateMenuVisibility()
        If Not Me.FileList.Focused OrElse Me.FileList.SelectedItem Is Nothing Then Exit Sub

        Dim fp As clsFileListBox.clsFileProps = Me.FileList.SelectedItem

        Dim vDirInVDir As Boolean = fp.isVirtualItem AndAlso fp.vi.IsRoot()

        MI_NewFolder.Enabled = Not fp.isZipItem()
        MI_NewFTP.Enabled = FL_ifc.actualpath = "\" And Not fp.isZipItem And (Not fp.isVirtualItem OrElse fp.vi.IsRoot)
        MI_FileOpen.Enabled = Not fp.isZipItem AndAlso Not (fp.isVirtualItem AndAlso Not fp.vi.IsFolder)
        MI_FileDelete.Enabled = fp.isDeletable
        MI_ShareLink.Enabled = (fp.isVirtualItem AndAlso fp.vi.account.IsDropbox(True) AndAlso Not fp.vi.IsRoot AndAlso Not fp.isFolder)
        MI_FileRename.Enabled = Not fp.IsProtected AndAlso Not (vDirInVDir AndAlso fp.vi.account.IsDropbox(False))
        MI_FileProperties.Enabled = True
        MI_Cut.Enabled = Not fp.isZipItem AndAlso Not fp.isVirtualItem AndAlso fp.isDeletable
        MI_Copy.Enabled = Not vDirInVDir
        MI_Paste.Enabled = Not fp.isZipItem
        MI_Mark.Enabled = Not vDirInVDir
        MI_MarkAll.Enabled = Not vDirInVDir
        MI_InvertMarking.Enabled = True
        MI_Find.Enabled = Not fp.isZipItem AndAlso Not (fp.isVirtualItem AndAlso Not vDirInVDir)
        MI_SetBookmark.Enabled = True
        MI_JumpBookmark.Enabled = True
        MI_ToggleBookmark.Enabled = True
        MI_Zip.Enabled = Not fp.isZipItem AndAlso IO.Path.GetExtension(fp.name).ToLower <> ".zip" AndAlso Not fp.isVirtualItem
        MI_Unzip.Enabled = Not fp.isZipItem AndAlso Not fp.isVirtualItem AndAlso Not fp.isFolder AndAlso IO.Path.GetExtension(fp.name).ToLower = ".zip"
        MI_Refresh.Enabled = fp.isVirtualItem
    End Sub

    ''' <summary>
    ''' A file activated in the list is offered to other applications together with the marked
    ''' files; consumed reports whether one took it.
    ''' </summary>
    Private Sub FL_ifc_File_Activated(ByVal fp As clsFileListBox.clsFileProps, ByRef consumed As Boolean) Handles FL_ifc.File_Activated
        Me.AppManager.OfferFile(fp.fi.FullName, Me.GetMarkedFiles(), consumed)
    End Sub

#End Region

#Region "Zip"

    ''' <summary>
    ''' Runs the background zip jobs; its events update ZipProgress and open the follow-up dialogs.
    ''' </summary>
    Private WithEvents oZip As New Pronto.Tools.Zip
    Private Sub oZip_OnStart(ByVal Operation As Pronto.Tools.Zip.PZipOperation) Handles oZip.OnStart
    End Sub
    ''' <summary>
    ''' Ignores reports without a total and entries without a file name, such as a folder entry
    ''' "docs\", which returns an empty file name.
    ''' </summary>
    Private Sub oZip_OnProgress(ByVal Filename As String, ByVal FileNumber As Integer, ByVal TotalNumberOfFiles As Integer, ByVal Operation As Pronto.Tools.Zip.PZipOperation) Handles oZip.OnProgress
        If TotalNumberOfFiles <= 0 Then Exit Sub
        If IO.Path.GetFileName(Filename) = "" Then Exit Sub

        ZipProgress.State = ZipProgressData.enState.running
        ZipProgress.CurrentFilename = Filename
        ZipProgress.CurrentFileNumber = FileNumber
        ZipProgress.TotalFileCnt = TotalNumberOfFiles
        ZipProgress.Operation = Operation
    End Sub
    ''' <summary>
    ''' Records the time for the "finished" text. The list is refreshed now if it has focus, or on
    ''' its next focus otherwise.
    ''' </summary>
    Private Sub oZip_OnEnd(ByVal Operation As Pronto.Tools.Zip.PZipOperation, ByVal ElapsedTime As Double) Handles oZip.OnEnd
        ZipProgress.State = ZipProgressData.enState.free
        ZipProgress.TotalTime = ElapsedTime
        If FileList.Focused Then
            FL_ifc.refresh(True, False)
        Else
            'refresh on GotFocus
            FileList_RefreshOnGotFocus = True
        End If
        frmProgress.ShowEnd()
    End Sub
    ''' <summary>
    ''' Error and corrupt-file events free the job state, report the problem and close the progress
    ''' dialog.
    ''' </summary>
    Private Sub oZip_OnError(ByVal ErrorDFZ As Pronto.Tools.Zip.PZipError, ByVal Source As String) Handles oZip.OnError
        ZipProgress.State = ZipProgressData.enState.free
        ShowMessage(str.Msg_ZipError, enMessageType.error)
        frmProgress.Hide()
    End Sub
    Private Sub oZip_OnCorrupt(ByVal source As String) Handles oZip.OnCorrupt
        ZipProgress.State = ZipProgressData.enState.free
        ShowMessage(str.Msg_ZipCorrupt, enMessageType.error)
        frmProgress.Hide()
    End Sub
    ''' <summary>
    ''' Frees the job, refreshes now or on focus because some files may already be written, and
    ''' reports lack of space.
    ''' </summary>
    Private Sub oZip_OnNotEnoughSpace(ByVal FreeSpace As Long, ByVal RequiredSpace As Long) Handles oZip.OnNotEnoughSpace
        ZipProgress.State = ZipProgressData.enState.free
        If FileList.Focused Then
            FL_ifc.refresh(True, False)
        Else
            'refresh on GotFocus
            FileList_RefreshOnGotFocus = True
        End If

        ShowMessage(str.Msg_ZipErrorMemory, enMessageType.error)
        frmProgress.Hide()
    End Sub
    ''' <summary>
    ''' Packs everything needed to resume the job into a ZipDlgData and passes it as the password
    ''' dialog's cookie. frmPassword_done uses it to tell this background case from the synchronous
    ''' paste, which passes Nothing.
    ''' </summary>
    Private Sub oZip_OnWrongPassword(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As Pronto.Tools.Zip.PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal overwrite As Pronto.Tools.Zip.PZipOverwrite) Handles oZip.OnWrongPassword
        Dim dat As ZipDlgData = New ZipDlgData
        dat.Destination = Dest
        dat.Zipfile = Source
        dat.CurrentFile = FileName
        dat.operation = operation
        dat.TotalNumber = TotalNumber
        dat.CurrentIndex = index
        dat.overwrite = overwrite

        frmPassword.Show(FileName, dat)
    End Sub
    ''' <summary>
    ''' Stores the resume point in the shared AskOverwriteAsyncDlgData; the answer is handled in
    ''' AskOverwriteUnzipAsync_done.
    ''' </summary>
    Private Sub oZip_OnExistingFile(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As Pronto.Tools.Zip.PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal Password As String) Handles oZip.OnExistingFile
        With AskOverwriteAsyncDlgData
            .Destination = Dest
            .Zipfile = Source
            .CurrentFile = FileName
            .operation = operation
            .TotalNumber = TotalNumber
            .CurrentIndex = index
            .password = Password
        End With

        Pronto.StandardDialogs.MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", FileName), enButtons.YesNoCancel, enDefaultBt.btNO, AddressOf AskOverwriteUnzipAsync_done)
    End Sub

    ''' <summary>
    ''' State needed to resume an interrupted unzip or to finish a pending zip overwrite: archive,
    ''' destination, position, total, overwrite mode and password.
    ''' </summary>
    Private Class ZipDlgData
        Public Destination As String
        Public Zipfile As String
        Public CurrentFile As String
        Public CurrentIndex As Integer
        Public operation As Pronto.Tools.Zip.PZipOperation
        Public TotalNumber As Integer
        Public overwrite As Pronto.Tools.Zip.PZipOverwrite = Pronto.Tools.Zip.PZipOverwrite.None
        Public password As String = ""
    End Class
    ''' <summary>
    ''' Snapshot of the current zip job. Start* sets initiated, OnProgress sets running, and end,
    ''' error, space and cancel events set free.
    ''' </summary>
    Private Class ZipProgressData
        Public State As enState = enState.free
        Public ZipFilename As String = ""
        Public Operation As Pronto.Tools.Zip.PZipOperation
        Public CurrentFilename As String = ""
        Public CurrentFileNumber As Integer = 0
        Public TotalFileCnt As Integer = 0
        Public TotalTime As Double = 0

        Public Enum enState
            initiated
            running
            free
        End Enum
    End Class
    ''' <summary>
    ''' One shared instance used both by the zip overwrite question and by the unzip existing-file
    ''' question, so only one of these can be pending at a time.
    ''' </summary>
    Private AskOverwriteAsyncDlgData As New ZipDlgData
    ''' <summary>
    ''' Password used when zip items are pasted synchronously. DoPaste clears it, and the password
    ''' dialog sets it before the loop resumes.
    ''' </summary>
    Private ZipPasswordSync As String = ""
    Private ZipProgress As New ZipProgressData
    ''' <summary>
    ''' Supplies the progress dialog's three texts from ZipProgress. While running it reports
    ''' completed files: file number 3 of 10 gives "2 of 10 done." with the default text, and a
    ''' number of 0 is clamped to 0 done.
    ''' </summary>
    Private Sub ZipProgressCallback(ByRef Zipfile As String, ByRef CurrentFile As String, ByRef Progress As String)
        Zipfile = ZipProgress.ZipFilename
        Select Case ZipProgress.State
            Case ZipProgressData.enState.free
                CurrentFile = ""
                Progress = str.Msg_ZipFinished.Replace("_X_", ZipProgress.TotalTime.ToString)
            Case ZipProgressData.enState.initiated
                CurrentFile = ""
                Progress = str.Msg_ZipStarted
            Case ZipProgressData.enState.running
                CurrentFile = IO.Path.GetFileName(ZipProgress.CurrentFilename)
                Dim cnt As Integer = ZipProgress.CurrentFileNumber - 1
                If cnt < 0 Then cnt = 0

                Progress = str.Msg_ZipProgress.Replace("_X_", cnt.ToString).Replace("_Y_", ZipProgress.TotalFileCnt.ToString)
        End Select
    End Sub
    ''' <summary>
    ''' Marks the job as initiated before starting it, so the progress dialog opened right after
    ''' shows "started" until the first progress event arrives.
    ''' </summary>
    Private Sub StartZip(ByVal fpSource As clsFileListBox.clsFileProps, ByVal Destination As String, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        ZipProgress.ZipFilename = Destination
        If fpSource.isFolder Then
            oZip.ZipDir(fpSource.di.FullName, Destination, Password)
        Else
            oZip.ZipFile(fpSource.fi.FullName, Destination, Password)
        End If
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub
    ''' <summary>
    ''' Starts from the beginning of the archive with no overwrite mode. StartUnzip passes 0 and -1
    ''' where ResumeUnzip passes the stored total and index.
    ''' </summary>
    Private Sub StartUnzip(ByVal Zipfile As String, ByVal Destination As String, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        ZipProgress.ZipFilename = Zipfile
        oZip.Unzip(Zipfile, Destination, Password, 0, -1, Pronto.Tools.Zip.PZipOverwrite.None)
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub
    ''' <summary>
    ''' Continues an interrupted unzip at the stored index, with the stored total and overwrite mode
    ''' and the newly entered password.
    ''' </summary>
    Private Sub ResumeUnzip(ByVal pd As ZipDlgData, ByVal Password As String)
        ZipProgress.State = ZipProgressData.enState.initiated
        oZip.Unzip(pd.Zipfile, pd.Destination, Password, pd.TotalNumber, pd.CurrentIndex, pd.overwrite)
        frmProgress.Show(AddressOf ZipProgressCallback)
    End Sub

    ''' <summary>
    ''' The chosen destination gets a trailing separator only for the write probe; "\Music" is
    ''' probed as "\Music\". Cancelling the dialog just refreshes the list.
    ''' </summary>
    Private Sub frmUnzip_done(ByVal Zipfile As String, ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String) Handles frmUnzip.done
        If result = Windows.Forms.DialogResult.OK Then
            Dim path As String = fullname
            If path <> IO.Path.DirectorySeparatorChar Then path &= IO.Path.DirectorySeparatorChar

            If Me.IsWriteProtected(path) Then
                ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
            Else
                StartUnzip(Zipfile, fullname, "")
            End If
        Else
            FL_ifc.refresh(True, False)
        End If
    End Sub
    ''' <summary>
    ''' Without a cookie, the password belongs to the synchronous paste. OK retries the failed item
    ''' with the new password, Ignore skips that item, and Cancel stops the loop. With a ZipDlgData
    ''' cookie, OK resumes the background unzip at the same index, Ignore resumes one index later,
    ''' and anything else cancels the job.
    ''' </summary>
    Private Sub frmPassword_done(ByVal result As System.Windows.Forms.DialogResult, ByVal Password As String, ByVal cookie As Object) Handles frmPassword.done
        If cookie Is Nothing Then
            Select Case result
                Case Windows.Forms.DialogResult.OK
                    ' PasteFile2 had put the failed item back at the front of CutCopyList, so
                    ' re-arming the loop retries it at the next CheckForPendingCommands.
                    Me.PendingCommand = enPendingCommand.paste
                    Me.ZipPasswordSync = Password
                Case Windows.Forms.DialogResult.Ignore
                    ' Moves the failed item to PasteList, so the resumed loop starts with the next
                    ' one.
                    Me.PasteList.Add(Me.CutCopyList(0))
                    Me.CutCopyList.RemoveAt(0)
                    Me.ZipPasswordSync = Password
                    Me.PendingCommand = enPendingCommand.paste
                Case Windows.Forms.DialogResult.Cancel
                    ' Appends the items already taken by this run back onto CutCopyList and stops
                    ' the loop.
                    Me.CutCopyList.AddRange(Me.PasteList)
                    Me.PendingCommand = enPendingCommand.none
            End Select
        ElseIf cookie.GetType.Name = "ZipDlgData" Then
            Dim dat As ZipDlgData = cookie
            Select Case result
                Case Windows.Forms.DialogResult.OK
                    Me.ResumeUnzip(dat, Password)
                    Exit Sub
                Case Windows.Forms.DialogResult.Ignore
                    dat.CurrentIndex += 1
                    Me.ResumeUnzip(dat, Password)
                    Exit Sub
            End Select

            Me.Zip_Cancel()
        End If
    End Sub
    ''' <summary>
    ''' Forces a .zip extension and probes the target folder for writing. Example: "\Docs\report"
    ''' becomes "\Docs\report.zip" and is probed in "\Docs\". A target at the root keeps "\" as its
    ''' folder instead of getting "\\". An existing archive is first confirmed through
    ''' AskOverwriteZipAsync_done.
    ''' </summary>
    Private Sub frmZip_done(ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String, ByVal Password As String) Handles frmZip.done
        If result = Windows.Forms.DialogResult.OK Then
            fullname = IO.Path.ChangeExtension(fullname, ".zip")
            Dim path As String = IO.Path.GetDirectoryName(fullname)
            If path <> IO.Path.DirectorySeparatorChar Then path &= IO.Path.DirectorySeparatorChar

            If Me.IsWriteProtected(path) Then
                ShowMessage(Pronto.Strings.General.Msg_StorageMediaIsWriteprotected, enMessageType.hint)
            ElseIf IO.File.Exists(fullname) Then
                With Me.AskOverwriteAsyncDlgData
                    .Zipfile = fullname
                    .password = Password
                End With
                Pronto.StandardDialogs.MsgBox.Show(str.MsgBoxAskOverwriteFile.Replace("_FILENAME_", fullname), enButtons.OKCancel, enDefaultBt.btOK, AddressOf AskOverwriteZipAsync_done)
            Else
                Dim fpSource As clsFileListBox.clsFileProps = FileList.SelectedItem
                StartZip(fpSource, fullname, Password)
            End If
        Else
            FL_ifc.refresh(True, False)
        End If
    End Sub
    ''' <summary>
    ''' Zips the currently selected item, not the one chosen when the dialog opened, so the
    ''' selection must not change while the question is open.
    ''' </summary>
    Private Sub AskOverwriteZipAsync_done(ByVal result As System.Windows.Forms.DialogResult)
        If result = Windows.Forms.DialogResult.OK Then
            With Me.AskOverwriteAsyncDlgData
                Dim fpSource As clsFileListBox.clsFileProps = FileList.SelectedItem
                StartZip(fpSource, .Zipfile, .password)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Maps the answer onto the overwrite mode: Yes for this file, OK for all, No to skip. Cancel
    ''' ends the job, while any other answer resumes only an unzip at the stored index.
    ''' </summary>
    Private Sub AskOverwriteUnzipAsync_done(ByVal result As System.Windows.Forms.DialogResult)
        With AskOverwriteAsyncDlgData
            Select Case result
                Case Windows.Forms.DialogResult.Yes
                    .overwrite = Pronto.Tools.Zip.PZipOverwrite.OverWriteThis
                Case Windows.Forms.DialogResult.OK
                    .overwrite = Pronto.Tools.Zip.PZipOverwrite.OverWriteAll
                Case Windows.Forms.DialogResult.No
                    'skip
                    .overwrite = Pronto.Tools.Zip.PZipOverwrite.Skip
            End Select
            If result = Windows.Forms.DialogResult.Cancel Then
                Zip_Cancel()
            ElseIf .operation = Pronto.Tools.Zip.PZipOperation.unzip Then
                oZip.Unzip(.Zipfile, .Destination, .password, .TotalNumber, .CurrentIndex, .overwrite)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Frees the job state, refreshes the list to show partial output and closes the progress
    ''' dialog.
    ''' </summary>
    Private Sub Zip_Cancel()
        ZipProgress.State = ZipProgressData.enState.free
        FL_ifc.refresh(True, False)
        frmProgress.Hide()
    End Sub

#End Region

#Region "Strings"

    ''' <summary>
    ''' Default texts, replaced field by field by LocalizeStrings from FileManager.xml. Translations
    ''' must keep placeholder tokens such as _X_, _Y_, _FILES_ or _FILENAME_ unchanged, because the
    ''' code substitutes them with String.Replace.
    ''' </summary>
    Friend Class FileManager_Strings
        Public copy_X_of As String = "copy_X_of"
        Public MsgBoxAskOverwriteFile As String = "overwrite file _FILENAME_ ?"
        Public MsgBoxAskOverwriteProtectedFile As String = "overwrite protected file _FILENAME_ ?"
        Public MsgBoxAskOverwriteFolder As String = "Folder _FOLDERNAME_ already exists. Files with same name will be overwritten. Overwrite?"
        Public MsgBoxAskDelete As String = "delete? _FILES_ files in _DIRS_ dirs, _BYTES_ bytes"
        Public MsgBoxAskDeleteReadonly As String = "delete? _FILES_ files in _DIRS_ dirs, _BYTES_ bytes, _READONLY_ files readonly"
        Public MsgXObjectsMarked As String = "_X_ objects marked"
        Public MsgCouldntDelete As String = "Could't delete all because of hidden/internal files"
        Public MsgCannotCopyFolderIntoItself As String = "Cannot copy folder into itself."

        Public MsgItemsPreparedForCutting As String = "_X_ items prepared for cutting"
        Public MsgItemsPreparedForCopying As String = "_X_ items prepared for copying"
        Public MsgItemsPasted As String = "_X_ items pasted"

        Public MsgInvalidDirName As String = "invalid directoryname"
        Public MsgInvalidFileName As String = "invalid filename"
        Public MsgFileAlreadyExists As String = "file already exists"
        Public MsgInvalidAttributes As String = "invalid attributes"

        Public AvailableMemory As String = "available memory _X_ kilobyte"

        Public Sp_Filemanager As String = "Filemanager"

        Public Msg_ZipIsBusy As String = "Zip- function is busy. Try again after completion of current zip-process!"
        Public Msg_ZipError As String = "Zip-error. File not found."
        Public Msg_ZipCorrupt As String = "Zip-error. File is corrupt or of unknown format."
        Public Msg_ZipErrorMemory As String = "Zip-error. Not enough memory."
        Public Msg_ZipStarted As String = "started..."
        Public Msg_ZipFinished As String = "Finished in _X_ seconds."
        Public Msg_ZipProgress As String = "_X_ of _Y_ done."

        Public Msg_FTPAskDeleteAccount As String = "really want to delete the FTP-account _FTP_ACCOUNT_?"
        Public Msg_FTPCannotCopy As String = "FTP doesn't support copying"
        Public Msg_FTPCannotUploadZipItem As String = "Cannot upload zip-item to FTP!"
    End Class

#End Region

End Class
