' Runs a speech-and-braille text editor form that keeps each open document as a clsFParam in
' HistoryList, most recent first, with entry 0 as the foreground document that the TB and FParam
' properties read. Menu clicks go to Do* methods, which either act on TB directly or open a dialog
' or message box whose done handler finishes the job, so many operations span two methods joined
' by fields such as SaveAsData, DlgSearchData and RTB_AskIfDelete_Cookie. The nested API class
' lets other modules create, wrap, read and close documents through FileParameters handles linked
' to clsFParam.Cookie, and reports changes through shared events. Once Load has run, HistoryList
' is kept non-empty: removing the last document creates a fresh default one. Suspend requests
' first back up modified documents to timestamped temporary files.
Imports System.IO
Imports Pronto.Audio
Imports Pronto.Keyboard
Imports Pronto.Strings
Imports Pronto.StandardDialogs
Imports Pronto.StandardDialogs.MsgBox
Imports Pronto.BrailleCoding
Public Class Editor

	''' <summary>
	''' InitializeComponent must run before MyNew, because MyNew localizes the designer's controls
	''' and wraps TB_Editor, which only exist after it.
	''' </summary>
	Friend Sub New()
		MyBase.New()

		'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()

		MyNew()

	End Sub

#Region ":: GLOBALS"
	''' <summary>
	''' Shared gateway for other modules; every member reaches the form through MyInstance, and
	''' InsertMenuItem, GetForegroundFile and NewFile return False or Nothing while it is not set.
	''' </summary>
	Public Class API

#Region " foreground file change "

		Public Delegate Sub On_ForegroundFileChangedEventHandler(ByVal File As API.FileParameters)
		Public Shared Event On_ForegroundFileChanged As On_ForegroundFileChangedEventHandler

		''' <summary>
		''' Fires On_ForegroundFileChanged only when the foreground clsFParam differs by reference
		''' from the one seen at the last firing, unless always is True. While
		''' IgnoreForegroundFileChange is set, nothing is raised and the remembered file is not
		''' updated, so the next ordinary call after CreateFile's open still sees a change and
		''' fires. Handlers receive the foreground's Cookie, which is Nothing for a document no
		''' caller has wrapped.
		''' </summary>
		Friend Shared Sub RaiseEvent_ForegroundFileChanged(Optional ByVal always As Boolean = False)
			If IgnoreForegroundFileChange Then Return

			' A Static local in a Shared method keeps one remembered value for the whole process,
			' shared by every caller.
			Static myForegroundFile As clsFParam = Nothing
			Dim current As clsFParam = MyInstance.FParam
			' Example: two HistoryRefresh calls with the same foreground raise the event only
			' once; FreeFile and OccupyForegroundFile pass always=True to force a second one.
			If (current Is myForegroundFile) And Not always Then
				Return
			End If
			myForegroundFile = current

			RaiseEvent On_ForegroundFileChanged(GetForegroundFile())

		End Sub
#End Region

#Region " file closed "

		Public Delegate Sub On_FileClosedEventHandler(ByVal File As API.FileParameters)
		Public Shared Event On_FileClosed As On_FileClosedEventHandler

		Friend Shared Sub RaiseEvent_FileClosed(ByVal fp As API.FileParameters)
			RaiseEvent On_FileClosed(fp)

		End Sub

#End Region

#Region " user clicked 'file close' "

		''' <summary>
		''' Handled is ByRef so a subscriber can set it True and keep MenuFileClose_Click from
		''' running its own DoFileClose.
		''' </summary>
		Public Delegate Sub Menu_FileClose_ClickEventHandler(ByVal File As API.FileParameters, ByRef Handled As Boolean)
		Public Shared Event Menu_FileClose_Click As Menu_FileClose_ClickEventHandler

		Friend Shared Sub RaiseEvent_MI_FileClose_Click(ByVal fp As API.FileParameters, ByRef Handled As Boolean)
			RaiseEvent Menu_FileClose_Click(fp, Handled)

		End Sub

#End Region


#Region "Utilities"
		''' <summary>
		''' Appends a detached item to the Extras menu and localizes it from the given XML section.
		''' Returns False with no editor, a Nothing item, an item that already has a parent or is
		''' already in the menu, and when Add or localizing throws, because the empty Catch falls
		''' through to the function's default value.
		''' </summary>
		Public Shared Function InsertMenuItem(ByVal menuitem As MenuItem, ByVal XMLfileName As String, ByVal Sectionname As String) As Boolean
			If MyInstance Is Nothing Then Return False

			If menuitem Is Nothing OrElse menuitem.Parent IsNot Nothing Then Return False

			If MyInstance.MI_Extras.MenuItems.Contains(menuitem) Then Return False

			Try
				MyInstance.MI_Extras.MenuItems.Add(menuitem)
				MyInstance.FormReader.LocalizeAdditionalMenu(menuitem, XMLfileName, Sectionname)
				Return True
			Catch ex As Exception

			End Try

		End Function

		''' <summary>
		''' Relative names, so the temp files land in the process's current directory; each call
		''' that uses one creates and deletes it within the same call.
		''' </summary>
		Private Shared TempfileTXT As String = "__EditorTemp.txt"
		Private Shared TempfileRTF As String = "__EditorTemp.rtf"

		Public Enum FileFormat As Integer
			RTF = 0
			TXT = 1
		End Enum

		Public Shared Function GetForegroundFile() As API.FileParameters
			If MyInstance Is Nothing Then Return Nothing

			' Nothing when the foreground document has no API wrapper yet.
			Return MyInstance.FParam.Cookie

		End Function

		''' <summary>
		''' Writes text to a temp file of the chosen format, opens it under FullName through
		''' CreateFile and deletes the temp file again whether or not the open worked. Returns
		''' Nothing without an editor or when CreateFile reports failure; text must not be Nothing,
		''' since ToCharArray is called on it.
		''' </summary>
		Public Shared Function NewFile(ByVal FullName As String, ByVal format As FileFormat, ByVal text As String, ByVal OpenReadonly As Boolean, ByVal ForbidChanges As Boolean) As API.FileParameters
			If MyInstance Is Nothing Then Return Nothing

			Dim tmpFname As String = ""
			Select Case format
				Case FileFormat.RTF
					tmpFname = TempfileRTF
				Case FileFormat.TXT
					tmpFname = TempfileTXT
			End Select
			Dim fs As New System.IO.FileStream(tmpFname, System.IO.FileMode.Create)
			' Encoding.Unicode is UTF-16 little endian, and StreamWriter writes its byte order
			' mark at the start of the fresh stream.
			Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Unicode)
			sw.Write(text.ToCharArray())
			sw.Close()
			fs.Close()

			Dim fp As API.FileParameters = CreateFile(tmpFname, FullName, OpenReadonly, ForbidChanges)

			System.IO.File.Delete(tmpFname)

			Return fp

		End Function

		''' <summary>
		''' Copies OrigFile as RTF into a new document named FullName, then optionally wraps long
		''' lines and prefixes every line with LineTag, and finally puts Header at the top with the
		''' cursor at 0. OrigFile must still be open, because its Fparams.textbox is used directly.
		''' </summary>
		Public Shared Function CreateAnswerFile(ByVal OrigFile As API.FileParameters,
		ByVal FullName As String, ByVal Header As String,
		ByVal LineTag As String, ByVal MaxLineLength As Integer) As API.FileParameters

			' Removing any old temp file first matters: if save_file writes nothing, open_file
			' finds no file and returns, so CreateFile sees an unchanged foreground and returns
			' Nothing.
			If System.IO.File.Exists(TempfileRTF) Then System.IO.File.Delete(TempfileRTF)
			Dim err As Integer
			err = OrigFile.Fparams.textbox.save_file(TempfileRTF, New clsEditorFileType(enEditorFileType.RTF), Nothing, False, "", False)

			Dim fp As API.FileParameters = CreateFile(TempfileRTF, FullName, False, False)

			' Deleted before the Nothing check so the temp file is removed on both paths.
			System.IO.File.Delete(TempfileRTF)
			If fp Is Nothing Then Return Nothing

			Dim rich As clsRichEdit_SR = fp.Fparams.textbox
			Dim cursor As Integer = 0

			Dim cursor_org As Integer
			Dim eol As Integer
			Dim length_row As Integer
			Dim val As String

			' Walks the text line by line; TextLength is read on each pass because insertions make
			' the text grow. LineLimits returns the start and end of the line holding cursor, and
			' length_row treats eol as the line's last index.
			If MaxLineLength > 0 Or LineTag <> "" Then
				While cursor < rich.RichTextBox.TextLength
					rich.RichTextBox.LineLimits(cursor, cursor_org, eol)
					length_row = eol - cursor_org + 1
					' Wrapping example: MaxLineLength 10 and a line "hello wonderful world" give
					' val "hello wond"; if the space at index 5 is a break char, err becomes 6,
					' vbCr goes in at cursor_org+6 and cursor moves to cursor_org+7, the start of
					' "wonderful". Without a break char the line is cut hard at MaxLineLength.
					If MaxLineLength > 0 AndAlso length_row > MaxLineLength Then
						val = rich.RichTextBox.GetText(cursor_org, MaxLineLength)
						err = val.LastIndexOfAny(Strings.word_break_chars().ToCharArray())
						If err < 0 Then
							err = MaxLineLength
						Else
							err += 1
						End If
						rich.RichTextBox.Insert_Text(cursor_org + err, vbCr)
						cursor = cursor_org + err + 1
					Else
						cursor = eol + 1
					End If
					' The tag goes in after the wrap, so the wrap offset computed from cursor_org
					' stays valid; inserting it shifts the rest of the text, hence cursor +=
					' LineTag.Length. Tagged lines may therefore exceed MaxLineLength by the tag's
					' length.
					rich.RichTextBox.Insert_Text(cursor_org, LineTag)
					cursor += LineTag.Length
				End While
			End If

			' Inserted last so the header is neither wrapped nor tagged.
			rich.RichTextBox.Insert_Text(0, Header)

			rich.cursor = 0

			Return fp

		End Function

		''' <summary>
		''' Claims the foreground document for a caller when it has no wrapper yet: the constructor
		''' sets its Cookie before the forced event, so handlers calling GetForegroundFile already
		''' see the new handle. Returns Nothing when another wrapper already owns it.
		''' </summary>
		Public Shared Function OccupyForegroundFile() As API.FileParameters
			If GetForegroundFile() Is Nothing Then
				Dim fp As New API.FileParameters(MyInstance.FParam)
				RaiseEvent_ForegroundFileChanged(True)
				Return fp
			End If
			Return Nothing

		End Function

		''' <summary>
		''' Releases a handle without closing the document: the Cookie is cleared through Fparams
		''' before Fparams itself is dropped, since afterwards the link is gone. The caller's Status
		''' then reads closed, and the forced event tells listeners even though the foreground did
		''' not change.
		''' </summary>
		Public Shared Function FreeFile(ByVal EditedFile As API.FileParameters) As Boolean
			If EditedFile.Status = FileParameters.enFileStatus.closed Then Return False
			EditedFile.Fparams.Cookie = Nothing
			EditedFile.Fparams = Nothing
			RaiseEvent_ForegroundFileChanged(True)
			Return True
		End Function

		''' <summary>
		''' Closes through HistoryRemove without the save question DoFileClose asks and without
		''' speech; HistoryRemove then unlinks the handle and raises On_FileClosed.
		''' </summary>
		Public Shared Function CloseFile(ByVal EditedFile As API.FileParameters) As Boolean
			If EditedFile.Status = FileParameters.enFileStatus.closed Then Return False

			MyInstance.HistoryRemove(EditedFile.Fparams, False)
			Return True
		End Function


		''' <summary>
		''' Handle given to API callers; Fparams and clsFParam.Cookie point at each other, and
		''' Fparams becomes Nothing once the file is closed or freed, which Status reports as
		''' closed.
		''' </summary>
		Public Class FileParameters
			Friend Fparams As clsFParam
			Public Function FullName() As String
				If Fparams Is Nothing Then Return ""

				Return Fparams.fullname

			End Function

			''' <summary>
			''' Gets the text by saving the document to the TXT temp file in RTF or UnicodeText
			''' format and reading it back as UTF-16; the TXT temp name is used even for RTF output.
			''' Fparams must not be Nothing. Any read failure leaves the empty string.
			''' </summary>
			Public Function GetText(ByVal format As FileFormat) As String
				Dim ftype As clsEditorFileType
				If format = FileFormat.RTF Then
					ftype = New clsEditorFileType(enEditorFileType.RTF)
				Else
					ftype = New clsEditorFileType(enEditorFileType.UnicodeText)

				End If
				' Clearing an old copy first means a save that writes nothing makes the open
				' throw, so "" is returned rather than stale text.
				If System.IO.File.Exists(TempfileTXT) Then System.IO.File.Delete(TempfileTXT)
				Dim err As Integer
				err = Fparams.textbox.save_file(TempfileTXT, ftype, Nothing, False, "", False)

				Dim tmp As String = ""
				Try
					Dim fs As New System.IO.FileStream(TempfileTXT, FileMode.Open)
					Dim sr As New StreamReader(fs, System.Text.Encoding.Unicode)

					tmp = sr.ReadToEnd
					sr.Close()
					fs.Close()
					System.IO.File.Delete(TempfileTXT)

				Catch ex As Exception
				End Try

				Return tmp

			End Function

			Public Enum enFileStatus As Integer
				foreground = 0
				background = 1
				closed = 2
			End Enum

			Public ReadOnly Property Status() As enFileStatus
				Get
					If Fparams Is Nothing Then Return enFileStatus.closed

					' Reference comparison with HistoryList(0); every other open document counts
					' as background.
					If Fparams Is MyInstance.FParam Then
						Return enFileStatus.foreground
					Else
						Return enFileStatus.background
					End If

				End Get
			End Property

			''' <summary>
			''' Returns False only for a closed handle; a background document is first moved to the
			''' front by HistoryJump, which refreshes the view and may raise the foreground change
			''' event.
			''' </summary>
			Public Function Show() As Boolean
				Select Case Status
					Case enFileStatus.closed
						Return False
					Case enFileStatus.foreground
						MyInstance.Visible = True
						MyInstance.BringToFront()
						Return True
					Case enFileStatus.background

						MyInstance.HistoryJump(Fparams)
						MyInstance.Visible = True
						MyInstance.BringToFront()
						Return True
				End Select
			End Function

			Friend Sub New(ByVal fp As clsFParam)
				Fparams = fp
				' Overwrites any Cookie already stored on fp.
				fp.Cookie = Me
			End Sub

		End Class

		''' <summary>
		''' Set only around open_file in CreateFile, so the foreground change is announced later by
		''' HistoryRefresh, once the new document carries its final name, flags and wrapper.
		''' </summary>
		Private Shared IgnoreForegroundFileChange As Boolean = False
		''' <summary>
		''' Shows the editor and opens Sourcefile; success is judged only by whether HistoryList(0)
		''' changed, so a file that is missing or fails to read yields Nothing. Otherwise the
		''' document is renamed to NewName, wrapped, given ForbidChanges, has Save hidden and Close
		''' allowed, and the view is refreshed with the file name spoken.
		''' </summary>
		Private Shared Function CreateFile(ByVal Sourcefile As String, ByVal NewName As String, ByVal OpenReadonly As Boolean, ByVal ForbidChanges As Boolean) As API.FileParameters
			MyInstance.Visible = True
			MyInstance.BringToFront()

			Dim previous As clsFParam = MyInstance.FParam
			IgnoreForegroundFileChange = True
			MyInstance.open_file(Sourcefile, OpenReadonly, False, "")
			IgnoreForegroundFileChange = False
			If MyInstance.FParam Is previous Then Return Nothing

			MyInstance.FParam.fullname = NewName
			Dim fp As New API.FileParameters(MyInstance.FParam)
			fp.Fparams.ForbidChanges = ForbidChanges
			fp.Fparams.HideSaveFunction = True
			fp.Fparams.HideCloseFunction = False

			MyInstance.HistoryRefresh(True)

			Return fp
		End Function

#End Region

	End Class
#End Region


	''' <summary>
	''' Order matters: HistoryList must exist before anything reads TB or FParam; str and settings
	''' must exist before FormReader localizes into them. RTBifc wraps TB_Editor here and is
	''' re-pointed at the foreground textbox by HistoryRefresh and HistoryInsert. The first document
	''' is created later, in Load.
	''' </summary>
	Private Sub MyNew()
		HistoryList = New List(Of clsFParam)

		str = New Editor_Strings()
		settings = New EditorSettings

		BRF.init()

		AddHandler Braille.BrlDev_intern.NewData, AddressOf BrlMonitor

		AppManager = New AppManager(Me)
		With AppManager
			' Registers the editor in the main menu section at position 0;
			' AppManager_On_MenuItemClick shows the form when it is picked.
			.AddMenuItem("Editor t+B9B7B8", Pronto.AppManager.MenuSection.main, 0)
		End With

		FormReader = New FormReader(Me, False)

		With FormReader
			.LocalizeControls("Editor.xml", Nothing)
			.LocalizeStrings(str, "Editor.xml", "")

			RTBifc = .InitRichTextBox(TB_Editor)


			' Reads the user's stored values into settings after the strings and controls have
			' been localized.
			Pronto.FormReader.ReadUserData(settings, "Editor.xml", "")
		End With

		'Localisieren der Hilfsfenster
		frmSettGrade2 = New Grade2Settings()
		frmGrade2Input = New Grade2Input()
		DlgPosition = New Position()

		RichEdit.Init_IPC()
	End Sub

	Private WithEvents AppManager As AppManager
	Private WithEvents FormReader As FormReader

	Private WithEvents frmFileOpen As FileOpen
	Private WithEvents frmFileSaveOrNew As FileSaveOrNew
	Private WithEvents frmFileList As FileList
	Private WithEvents frmSearchReplace As SearchReplace
	Private WithEvents frmReplace As Replace
	Private WithEvents frmSettBrl As BrailleSettings
	Private WithEvents frmSettGrade2 As Grade2Settings
	Private WithEvents frmBRFSettings As BRF
	Private WithEvents frmGrade2Input As Grade2Input
	Private WithEvents DlgPosition As Position
	Private frmMiscSettings As MiscSettings
	''' <summary>
	''' Shared so the nested API class and the Shared DefaultEditPath can use them without an
	''' instance.
	''' </summary>
	Friend Shared settings As EditorSettings
	Friend Shared str As Editor_Strings
	Private DlgSearchData As clsDlgSearchData

	''' <summary>
	''' Single reference through which every API member reaches the form.
	''' </summary>
	Friend Shared MyInstance As Editor = Nothing

	''' <summary>
	''' Initializes the Grade 2 translators with a busy sound, then enables the Grade 2 menus and
	''' keeps the contracted reading and typing settings only for directions the translators
	''' support, so no setting asks for an unavailable conversion. createDefaultFile runs last so
	''' HistoryList holds an entry before TB or FParam are used.
	''' </summary>
	Private Sub clsAppEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
		clsGrade2Translator.init()
		BusyBeep_Stop(False)

		If clsGrade2Translator.AvailableTranslators.Count > 0 Then
			MI_Grade2.Enabled = True

			ProntoMenu.MI_BrlCursorGrade2.Enabled = True
			MI_Grade2Contract.Enabled = clsGrade2Translator.CanContract
			MI_Grade2Decontract.Enabled = clsGrade2Translator.CanDecontract
			If Not clsGrade2Translator.CanContract Then
				EditorSettings.ReadContracted = False
			End If
			If Not clsGrade2Translator.CanDecontract Then
				EditorSettings.TypeContracted = False
			End If

		Else
			MI_Grade2.Enabled = False

			ProntoMenu.MI_BrlCursorGrade2.Enabled = False
			EditorSettings.ReadContracted = False
			EditorSettings.TypeContracted = False
		End If

		MI_Memory.Enabled = Not RichEdit.SameProcess()


		createDefaultFile()

	End Sub

	Private Sub clsAppEdit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
		TB_Editor.Focus()

	End Sub

	''' <summary>
	''' Setting SuppressEditorMessage first stops the GotFocus caused by Show and BringToFront from
	''' speaking the editor message a second time; the message and file name are then spoken here
	''' once.
	''' </summary>
	Private Sub ShowMe()

		' this will suppress speech in the TextBox1.GotFocus
		SuppressEditorMessage = True

		If Not Me.Visible Then
			Me.Show()
		End If
		Me.BringToFront()

		speak_edit_msg()
		SpeakFilename()


	End Sub

	''' <summary>
	''' Mirrors braille output into Tb_BrailleMonitor and highlights either the marked range or the
	''' single cell at curpos. sellength holds an end index until it is clamped and turned into a
	''' length: txt of 40 chars, mstart 38 and mlength 5 give end 43, clamped to 40, so 2 chars are
	''' selected. A start outside the text leaves the selection unchanged.
	''' </summary>
	Private Sub BrlMonitor(ByVal txt As String, ByVal curpos As Integer, ByVal mstart As Integer, ByVal mlength As Integer)
		Tb_BrailleMonitor.Text = txt

		Dim selstart As Integer
		Dim sellength As Integer
		If mlength > 0 Then
			selstart = mstart
			sellength = mstart + mlength
		Else
			selstart = curpos
			sellength = curpos + 1
		End If
		If (selstart >= 0 AndAlso selstart < txt.Length) Then
			Tb_BrailleMonitor.SelectionStart = selstart
			If sellength > txt.Length Then sellength = txt.Length
			Tb_BrailleMonitor.SelectionLength = sellength - selstart
		End If

	End Sub

	''' <summary>
	''' SuppressEditorMessage is one-shot: when set, speech is skipped once and the flag is reset
	''' here. Redrawing only happens while a document exists.
	''' </summary>
	Private Sub AppEdit_GotFocus()
		If Not SuppressEditorMessage Then
			speak_edit_msg()
		Else
			SuppressEditorMessage = False
		End If
		If HistoryList.Count >= 1 Then
			TB.ShowText()
			TB_Editor.Focus()
		End If
	End Sub

	''' <summary>
	''' COR_stop(True) is also called before every history change and whenever a menu opens.
	''' </summary>
	Private Sub AppEdit_LostFocus()
		TB.COR_stop(True)
	End Sub

	Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Editor.GotFocus
		AppEdit_GotFocus()
	End Sub
	Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Editor.LostFocus
		AppEdit_LostFocus()
	End Sub


	''' <summary>
	''' Carries unit and direction from the delete question to frmMBAskIfDelete_done, because the
	''' message box answers later through a callback.
	''' </summary>
	Private Class clsRTB_AskIfDeleteData
		Public unit As enTextUnit
		Public dir As clsRichEdit_SR.enDir
		Public Sub New(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir)
			Me.unit = unit
			Me.dir = dir
		End Sub
	End Class

	Private Sub MenuFileNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileNew.Click
		DoFileNew()

	End Sub

	Private Sub MenuFileOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileOpen.Click
		DoFileOpen()

	End Sub

	''' <summary>
	''' Unwrapped documents close directly; for a wrapped one its owner gets the first chance
	''' through Menu_FileClose_Click, and DoFileClose runs only if no subscriber set Handled.
	''' Exceptions from subscribers or from DoFileClose are swallowed, leaving the file open.
	''' </summary>
	Private Sub MenuFileClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileClose.Click
		If FParam.Cookie Is Nothing Then
			DoFileClose()
		Else
			Try
				Dim fp As API.FileParameters = FParam.Cookie
				Dim Handled As Boolean = False
				API.RaiseEvent_MI_FileClose_Click(fp, Handled)
				If Not Handled Then
					DoFileClose()
				End If
			Catch ex As Exception

			End Try
		End If
	End Sub

	''' <summary>
	''' Falls back to Save As when forceSaveAs is set (ChangeFileType sets it) or the current type
	''' cannot be written; a plain save reuses the current path, name and type from
	''' GetSaveOrNewData(False) and may overwrite.
	''' </summary>
	Private Sub MenuFileSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileSave.Click
		Dim SaveAs As Boolean = False
		If FParam.forceSaveAs Then
			SaveAs = True
		ElseIf FParam.filetype.isReadOnly Then
			MsgBox.ShowMessage(str.MustSaveAsOtherType, MsgBox.enMessageType.hint_speechonly)
			SaveAs = True
		End If
		If SaveAs Then
			DoFileSaveAs()
		Else
			DoSaveFile()
			Me.Focus()
		End If
	End Sub

	Private Sub MenuFileSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_FileSaveAs.Click
		DoFileSaveAs()
	End Sub

	Private Sub MI_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Print.Click
		print()
	End Sub

	Private Sub MI_ProtectText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_ProtectText.Click
		DoProtectText()
	End Sub

	Private Sub MI_UnprotectText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_UnprotectText.Click
		DoUnprotectText()
	End Sub

	Private Sub MenuFileLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_PreviousFile.Click
		HistoryBack()

	End Sub

	Private Sub MenuFileList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_LoadedFiles.Click
		DoShowFileList()
	End Sub

	Private Sub MenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Cut.Click
		DoCut()
	End Sub

	Private Sub MenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Copy.Click
		DoCopy()
	End Sub

	Private Sub MI_Append_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Append.Click
		DoAppend()
	End Sub

	Private Sub MenuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Paste.Click
		DoPaste()
	End Sub

	Private Sub MenuEditDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_DeleteText.Click
		DoEditDelete()
	End Sub

	Private Sub MenuEditMarkChar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MarkChar.Click
		DoMarkChar()
	End Sub

	Private Sub MenuEditMarkAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MarkAll.Click
		DoMarkAll()
	End Sub

	Private Sub MenuSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Search.Click
		DoSearch()
	End Sub

	Private Sub MenuSearchAgain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SearchAgain.Click
		DoSearchAgain()
	End Sub

	Private Sub MenuReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Replace.Click
		DoReplace()
	End Sub

	Private Sub MI_SetBookmark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SetBookmark.Click
		DoSetBookmark()
	End Sub

	Private Sub MI_JumpBookmark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_JumpBookmark.Click
		DoJumpBookmark()
	End Sub

	Private Sub MenuInsertCR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InsertNewLine.Click
		DoInsertCR()
	End Sub

	Private Sub MenuInsertPar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InsertParagraph.Click
		DoInsertPar()
	End Sub

	Private Sub MenuInsertFF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InsertNewPage.Click
		DoInsertFF()
	End Sub

	Private Sub MenuInsertDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InsertDate.Click
		DoInsertDate()
	End Sub

	Private Sub MenuInsertTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_InsertTime.Click
		DoInsertTime()
	End Sub

	Private Sub MI_ReadFromCursor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_ReadFromCursor.Click
		TB.ReadFromCursor()
	End Sub

	Private Sub MI_SentenceActual_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SentenceActual.Click
		TB.sentence_actual()
	End Sub

	Private Sub MI_SentenceLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SentenceLeft.Click
		TB.sentence_left()
	End Sub

	Private Sub MI_SentenceRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SentenceRight.Click
		TB.sentence_right()
	End Sub

	''' <summary>
	''' The marked text is spoken with the content voice, followed by the system hint that it was
	''' marked.
	''' </summary>
	Private Sub MI_MarkedText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MarkedText.Click
		Dim txt As String = TB.GetMarkedText
		If txt <> "" Then
			SpeakerContent.speak(txt, Nothing, False)
			SpeakerSystem.speak(Strings.RichtextboxControl.Sp_Marked, Nothing, False)
		Else
			SpeakerSystem.speak(Strings.RichtextboxControl.Sp_NothingMarked, Nothing, False)
		End If

	End Sub

	''' <summary>
	''' Falls back to the word at the cursor when nothing is marked; nothing is looked up when both
	''' are empty.
	''' </summary>
	Private Sub MI_LookupWord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_LookupWord.Click
		Dim txt As String = TB.GetMarkedText
		If txt = "" Then
			txt = TB.GetCurrentWord
		End If
		If Not String.IsNullOrEmpty(txt) Then
			LookupWord.Show(txt)
		End If
	End Sub


	Private Sub MenuExtrasBraille_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Braille.Click
		DoExtrasBraille()
	End Sub

	Private Sub MenuGrade2Sett_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Grade2Settings.Click
		DoGrade2Settings()

	End Sub

	Private Sub MenuGrade2Contract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Grade2Contract.Click
		DoGrade2Contract()

	End Sub

	Private Sub MenuGrade2Decontract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Grade2Decontract.Click
		DoGrade2Decontract()

	End Sub
	Private Sub MI_Grade2_ToggleTypeContracted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
	Handles MI_Grade2_ToggleTypeContracted.Click
		DoChangeTypeContracted()
	End Sub

	Private Sub MI_Grade2_ToggleReadContracted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
	Handles MI_Grade2_ToggleReadContracted.Click
		DoChangeReadContracted()
	End Sub

	Private Sub MI_BrfSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_BrfSettings.Click
		DoBRFSettings()


	End Sub

	Private Sub MenuExtrasPosition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Position.Click
		DoShowPosition(False)

	End Sub

	''' <summary>
	''' Created on first use and reused afterwards; unlike the other dialogs it has no done handler
	''' in this form.
	''' </summary>
	Private Sub MI_MiscSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MiscSettings.Click
		If frmMiscSettings Is Nothing Then
			frmMiscSettings = New MiscSettings
		End If
		frmMiscSettings.Show()
	End Sub


	Private Sub MI_Memory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Memory.Click
		DoShowMemory()
	End Sub



	''' <summary>
	''' Relays events of the foreground textbox (delete question, Grade 2 word input, speech
	''' request); its RTB is re-pointed whenever HistoryList changes.
	''' </summary>
	Private WithEvents RTBifc As FormReader.clsRichTextBoxIfc
	''' <summary>
	''' Set before actions that hand focus back to the editor and consumed by the next
	''' AppEdit_GotFocus, which then skips the editor message.
	''' </summary>
	Friend Shared SuppressEditorMessage As Boolean = False

	''' <summary>
	''' TB and FParam both read HistoryList(0) and throw on an empty list, which is why
	''' HistoryRemove creates a default document when the last one goes.
	''' </summary>
	Private ReadOnly Property TB() As clsRichEdit_SR
		Get
			Return HistoryList(0).textbox
		End Get
	End Property
	Private ReadOnly Property FParam() As clsFParam
		Get
			Return HistoryList(0)
		End Get

	End Property
	''' <summary>
	''' Brings the view in line with HistoryList(0): title shows the full name, RTBifc retargets,
	''' text and menus are redrawn and the change event is requested, which fires only if the
	''' foreground really changed. SpkFileName False gives a silent refresh.
	''' </summary>
	Private Sub HistoryRefresh(Optional ByVal SpkFileName As Boolean = True)
		TB_Editor.Text = FParam.fullname
		RTBifc.RTB = TB

		TB.ShowText()
		TB.BringToFront()
		If SpkFileName Then
			SpeakFilename()
		End If
		UpdateMenuVisibility()
		API.RaiseEvent_ForegroundFileChanged()
	End Sub
	''' <summary>
	''' Swaps the first two entries, so repeated calls toggle between the two most recent documents:
	''' [A,B,C] becomes [B,A,C] and then [A,B,C] again. With a single document it only refreshes.
	''' </summary>
	Private Sub HistoryBack()
		TB.COR_stop(True)
		If HistoryList.Count >= 2 Then
			Dim fp = HistoryList(1)
			HistoryList.RemoveAt(1)
			HistoryList.Insert(0, fp)
		End If
		HistoryRefresh()
	End Sub

	''' <summary>
	''' Case-insensitive match on full names; the list is changed inside For Each but Return follows
	''' immediately, so enumeration never continues over the modified list.
	''' </summary>
	Private Function HistoryJump(ByVal fname As String) As Boolean
		TB.COR_stop(True)
		For Each p In HistoryList
			If p.fullname.ToLower = fname.ToLower Then
				HistoryList.Remove(p)
				HistoryList.Insert(0, p)
				HistoryRefresh()
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Reference match, used by FileParameters.Show and the file list.
	''' </summary>
	Private Function HistoryJump(ByVal fpar As clsFParam) As Boolean
		TB.COR_stop(True)
		For Each p In HistoryList
			If p Is fpar Then
				HistoryList.Remove(p)
				HistoryList.Insert(0, p)
				HistoryRefresh()
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Order matters: delete any suspend backup, drop the entry, create a default document if the
	''' list emptied so TB and FParam stay valid, refresh to the new foreground, then unlink the API
	''' handle and raise On_FileClosed with Fparams already Nothing, so handlers see Status closed.
	''' The removed textbox's control is disposed last. Unknown entries only stop COR.
	''' </summary>
	Private Sub HistoryRemove(ByVal FPar As clsFParam, Optional ByVal speak As Boolean = True)
		TB.COR_stop(True)
		If HistoryList.Contains(FPar) Then
			Tempfile_DeleteOnClose(FPar)
			HistoryList.Remove(FPar)
			If HistoryList.Count = 0 Then
				createDefaultFile()
			End If
			HistoryRefresh(speak)
			If FPar.Cookie Is Nothing Then
			Else
				Dim fp As API.FileParameters = FPar.Cookie
				FPar.Cookie = Nothing
				fp.Fparams = Nothing
				API.RaiseEvent_FileClosed(fp)
			End If
			FPar.textbox.RichTextBox.Dispose()
			FPar.textbox.RichTextBox = Nothing
		End If
	End Sub

	''' <summary>
	''' Most recently used first; index 0 is the foreground document.
	''' </summary>
	Private HistoryList As List(Of clsFParam)

	''' <summary>
	''' Neither redraws nor speaks; callers set name and type afterwards and finish with
	''' HistoryRefresh, whose event request is then normally a no-op because this call already
	''' announced the new foreground.
	''' </summary>
	Private Sub HistoryInsert(ByVal fp As clsFParam, Optional ByVal Position As Integer = 0)
		HistoryList.Insert(Position, fp)
		RTBifc.RTB = TB

		API.RaiseEvent_ForegroundFileChanged()
	End Sub

	Private RTB_AskIfDelete_Cookie As Object

	''' <summary>
	''' Maps the unit to its question and sets DoItImmediate False so the textbox does not delete
	''' yet; the answer arrives in frmMBAskIfDelete_done, which reads unit and direction from
	''' RTB_AskIfDelete_Cookie.
	''' </summary>
	Private Sub RTBifc_RTB_AskIfDelete(ByVal unit As enTextUnit, ByVal dir As clsRichEdit_SR.enDir, ByRef DoItImmediate As Boolean) Handles RTBifc.RTB_AskIfDelete
		Dim tx As String = ""
		Select Case unit
			Case enTextUnit.sentence
				tx = str.MBDeleteSentence
			Case enTextUnit.line
				tx = str.MBDeleteLine
			Case enTextUnit.paragraph
				tx = str.MBDeleteParagraph
			Case enTextUnit.page
				tx = str.MBDeletePage
			Case enTextUnit.block
				tx = str.MBDeleteBlock
		End Select
		RTB_AskIfDelete_Cookie = New clsRTB_AskIfDeleteData(unit, dir)
		MsgBox.Show(tx, enButtons.YesNoCancel, enDefaultBt.BtYes, AddressOf frmMBAskIfDelete_done)
		DoItImmediate = False

	End Sub

	Private Sub RTBifc_Grade2InputWord(ByVal txt As String, ByVal ptxt As Integer, ByVal cur As Integer, ByVal NewTxt As String) Handles RTBifc.Grade2InputWord
		frmGrade2Input.Show(txt, ptxt, cur, NewTxt)
	End Sub

	Private Sub RTBifc_SayOnSpeechMessage() Handles RTBifc.SayOnSpeechMessage
		speak_edit_msg()
		SpeakFilename()
		DoShowPosition(True)
		TB.line_actual()
	End Sub

	''' <summary>
	''' Replaces the old word with the new text without checking result, and puts the cursor after
	''' it. Example: old "abc" at 10 and new "xyz " replace 3 chars, set the cursor to 14 and,
	''' because of the trailing space, echo position 13.
	''' </summary>
	Private Sub frmGrade2Input_done(ByVal result As DialogResult, ByVal old_txt As String, ByVal old_ptxt As Integer, ByVal old_cursor As Integer, ByVal new_txt As String) Handles frmGrade2Input.done

		TB.replace(old_ptxt, old_txt.Length(), new_txt)
		TB.cursor = old_ptxt + new_txt.Length

		If new_txt.EndsWith(" ") OrElse new_txt.EndsWith(vbCr) Then
			TB.speak_with_keyboard_echo(TB.cursor - 1)
		End If
	End Sub

	Private Sub speak(ByVal text As String)
		SpeakerSystem.speak(text, Nothing, False)

	End Sub

	Private Sub speak_edit_msg()
		SpeakerSystem.speak(str.SpEditorMessage, Nothing, False)
	End Sub


	''' <summary>
	''' The type word goes to the system voice and the name without path to the content voice.
	''' </summary>
	Private Sub SpeakFilename()
		If HistoryList.Count > 0 Then
			If TB.ReadOnlyFlag Then
				SpeakerSystem.speak(str.ProtectedFile, Nothing, False)
			Else
				SpeakerSystem.speak(str.File, Nothing, False)
			End If
			SpeakerContent.speak(Strings.Pathes.filename(FParam.fullname), Nothing, False)
		Else
			SpeakerSystem.speak(str.NoFile, Nothing, False)
		End If
	End Sub
	''' <summary>
	''' Same wording as SpeakFilename as one string, prefixed by the editor message, for example
	''' "editor: file Document.txt" with the default English texts.
	''' </summary>
	Private Function Message_Filename() As String
		Dim txt As String = ""
		If HistoryList.Count > 0 Then
			If TB.ReadOnlyFlag Then
				txt = str.ProtectedFile
			Else
				txt = str.File
			End If
			txt &= " " & Strings.Pathes.filename(FParam.fullname)
		Else
			txt = str.NoFile
		End If

		Dim tmp As String = str.SpEditorMessage + ": " + txt
		Return tmp

	End Function

	Private Sub DoFileOpen()
		If frmFileOpen Is Nothing Then
			frmFileOpen = New FileOpen
		End If

		frmFileOpen.Show(True)

	End Sub

	''' <summary>
	''' With unsaved changes the question goes out and MBFileClose_done decides. Otherwise the name
	''' is captured before HistoryRemove, because FParam refers to the next document afterwards,
	''' then the closure and the new foreground are announced and the next focus message is
	''' suppressed.
	''' </summary>
	Private Sub DoFileClose()
		If TB.original_state = False Then
			MsgBox.Show(str.MBSaveBeforeClose, enButtons.YesNoCancel, enDefaultBt.BtYes, AddressOf MBFileClose_done)
		Else
			Dim tmp As String = Strings.Pathes.filename(FParam.fullname)
			HistoryRemove(FParam, False)
			MsgBox.ShowMessage(str.Msg_FILE_closed.Replace("_FILE_", tmp), MsgBox.enMessageType.hint_speechonly)
			MsgBox.ShowMessage(Message_Filename(), MsgBox.enMessageType.hint_speechonly)

			SuppressEditorMessage = True
		End If

	End Sub

	Private Sub DoFileNew()
		FileSaveOrNew(True, False)

	End Sub
	Private Sub DoFileSaveAs()
		FileSaveOrNew(False, False)

	End Sub

	''' <summary>
	''' closeAfterSaveAs is stored on the current document so frmFileSaveOrNew_done knows to close
	''' it after a successful Save As; New and Save As share one dialog.
	''' </summary>
	Private Sub FileSaveOrNew(ByVal TypeNewFile As Boolean, ByVal Closing As Boolean)
		If frmFileSaveOrNew Is Nothing Then
			frmFileSaveOrNew = New FileSaveOrNew
		End If
		FParam.closeAfterSaveAs = Closing
		frmFileSaveOrNew.Show(GetSaveOrNewData(TypeNewFile))
	End Sub

	Private Sub DoSaveFile()
		SaveFile(GetSaveOrNewData(False), True)

	End Sub

	''' <summary>
	''' New files start from the default path, name, type and content language. For saves the
	''' current full name is split: path keeps a trailing backslash, and a wrapped document without
	''' a folder (path "\") falls back to FilePath. Office-type names lose their extension so
	''' create_valid_filename supplies the target type's one; RTF and BRF names keep theirs in
	''' ext_info, which SaveFile appends again.
	''' </summary>
	Private Function GetSaveOrNewData(ByVal TypeNewFile As Boolean) As clsDlgSaveOrNew_data
		Dim data As clsDlgSaveOrNew_data
		If TypeNewFile Then
			data = New clsDlgSaveOrNew_data
			data.init(EditorSettings.FilePath, str.DefaultFilename, _
			EditorSettings.DefaultFileType, BrailleServices.ContentLCID())
		Else
			data = New clsDlgSaveOrNew_data
			With data
				.path = Strings.Pathes.parent_path(FParam.fullname) & "\"
				If Not FParam.Cookie Is Nothing Then
					If .path = "\" Then .path = EditorSettings.FilePath
				End If
				.fname = Strings.Pathes.filename(FParam.fullname)
				.filetype = FParam.filetype
				.brfSettings = FParam.BRFsettings
				Dim ext As String = Strings.Pathes.get_ext(.fname)

				If .filetype = enEditorFileType.Doc OrElse _
				   .filetype = enEditorFileType.Docx OrElse _
					.filetype = enEditorFileType.ppt OrElse _
				   .filetype = enEditorFileType.pptx OrElse _
					.filetype = enEditorFileType.pps OrElse _
				   .filetype = enEditorFileType.ppsx Then

					.ext_info = ""
					.fname = Strings.Pathes.remove_ext(.fname)
				ElseIf .filetype = enEditorFileType.RTF OrElse .filetype = enEditorFileType.BRF Then
					.ext_info = "." & ext
					.fname = Strings.Pathes.remove_ext(.fname)
				Else
					.ext_info = ""
				End If
			End With
		End If

		data.TypeNewFile = TypeNewFile

		Return data

	End Function

	''' <summary>
	''' The list passed is HistoryList itself, so index 0 is the current document.
	''' </summary>
	Private Sub DoShowFileList()
		If frmFileList Is Nothing Then
			frmFileList = New FileList
		End If
		frmFileList.Show(HistoryList, True)

	End Sub

	Private Sub DoProtectText()
		TB.ReadOnlyFlag = True
		speak(str.SpFileProtected)
		TB.ShowText()
		UpdateMenuVisibility()
	End Sub

	Private Sub DoUnprotectText()
		TB.ReadOnlyFlag = False
		speak(str.SpFileUnprotected)
		TB.ShowText()
		UpdateMenuVisibility()
	End Sub


	''' <summary>
	''' Protect and Unprotect are both disabled for ForbidChanges documents, else only the opposite
	''' of the current state is offered. Save and Close follow the Hide flags. Braille files allow
	''' only decontraction; other files allow contraction, plus decontraction unless the UI style is
	''' conversational. Both branches disable the two toggle items, overriding what Load set.
	''' </summary>
	Private Sub UpdateMenuVisibility()
		If FParam.ForbidChanges Then
			MI_ProtectText.Enabled = False
			MI_UnprotectText.Enabled = False
		ElseIf TB.ReadOnlyFlag Then
			MI_ProtectText.Enabled = False
			MI_UnprotectText.Enabled = True
		Else
			MI_ProtectText.Enabled = True
			MI_UnprotectText.Enabled = False
		End If

		MI_FileSave.Enabled = Not FParam.HideSaveFunction
		MI_FileClose.Enabled = Not FParam.HideCloseFunction


		If TB.IsBrailleFile Then
			MI_Grade2Decontract.Enabled = True
			MI_Grade2Contract.Enabled = False
			MI_Grade2_ToggleReadContracted.Enabled = False
			MI_Grade2_ToggleTypeContracted.Enabled = False
		Else
			If Config.UI_Style = Config.enUI_Style.conversational Then
				MI_Grade2Decontract.Enabled = False
				MI_Grade2Contract.Enabled = True
			Else
				MI_Grade2Decontract.Enabled = True
				MI_Grade2Contract.Enabled = True
			End If
			MI_Grade2_ToggleReadContracted.Enabled = False
			MI_Grade2_ToggleTypeContracted.Enabled = False
		End If

	End Sub

	''' <summary>
	''' Returns the ShowMeAgain value: True when the name is invalid, the file exists or the
	''' removable medium is missing, so the dialog reopens; False once creation was attempted, even
	''' if it threw. Creates the folder and an empty file, opens it through open_file and keeps the
	''' chosen UTF-8 type if the opened document reports ANSI.
	''' </summary>
	Private Function CreateNewFile(ByVal data As clsDlgSaveOrNew_data) As Boolean
		Dim errFlag As Boolean = False
		Dim filename As String
		Dim unicode As Boolean

		Dim rtf As Boolean = data.filetype.IsRTF

		unicode = data.filetype.IsUnicode

		filename = data.path & create_valid_filename(data.fname, New clsEditorFileType(CType(data.filetype, enEditorFileType)))
		Dim f As System.IO.FileInfo = Nothing
		Try
			f = New System.IO.FileInfo(filename)
		Catch ex As Exception
			speak(str.FileCreateError)
			errFlag = True
			Return True
		End Try

		Dim priority_path As String = ""
		If f.Exists Then
			speak(str.FileAlreadyExists)
			errFlag = True
		Else
			' priority_path receives the medium's root; if that root is absent the medium counts
			' as unavailable and its name, stripped of backslashes, goes into the message.
			If Strings.Pathes.IsRemovableStorageMedium(filename, priority_path) AndAlso Not Directory.Exists(priority_path) Then

				Dim s = Strings.General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", priority_path.Trim("\"c))
				speak(s)
				errFlag = True
			Else
				Try
					If Not Directory.Exists(data.path) Then
						Directory.CreateDirectory(data.path)
					End If
					Dim fs As System.IO.FileStream = f.Create()
					f.Refresh() ' the Exists answer above stays cached in f otherwise (Mono)
					f.Attributes = FileAttributes.Normal

					' Only UTF-16 text types get a byte order mark; RTF and UTF-8 files are left
					' completely empty.
					If Not rtf And unicode And Not data.filetype.IsUTF8 Then
						If data.filetype.IsUnicodeBigEndian Then
							fs.WriteByte(CByte(&HFE)) '254
							fs.WriteByte(CByte(&HFF)) '255
						Else
							fs.WriteByte(CByte(&HFF)) '255
							fs.WriteByte(CByte(&HFE)) '254
						End If
					End If
					fs.Close()
					speak(str.FileCreated)
					open_file(filename, False)
					If data.filetype.IsUTF8 And FParam.filetype.IsANSI Then
						FParam.filetype = data.filetype
					End If
				Catch ex As Exception
					speak(str.FileCreateError)
					speak_edit_msg()
				End Try
				TB.ShowText()
			End If
		End If
		Return errFlag
	End Function

	' Ergebnis von save_file:
	' 0=erfolgreich gespeichert
	' 1=Datei schon vorhanden
	' 2=Fehler beim Speichern
	' 3=Speichermedium nicht verfügbar
	Private Function SaveFile(ByVal data As clsDlgSaveOrNew_data, ByVal OverwriteExistingFile As Boolean) As Integer
		Dim SaveFileResult As Integer = 0

		Dim filename As String = create_valid_filename(data.fname & data.ext_info, New clsEditorFileType(CType(data.filetype, enEditorFileType)))

		Dim ParamString As String

		Dim priority_path = ""
		If Strings.Pathes.IsRemovableStorageMedium(data.path, priority_path) AndAlso Not Directory.Exists(priority_path) Then
			Dim tx = Strings.General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", priority_path.Trim("\"c))
			speak(tx)
			Return 3
		Else
			If Not Directory.Exists(data.path) Then
				Try
					Directory.CreateDirectory(data.path)
				Catch ex As Exception
				End Try
			End If

			Dim tmpFname As String = data.path & filename
			If Not OverwriteExistingFile And File.Exists(tmpFname) Then
				Return 1
			End If

			ParamString = FParam.GetParameterString()
			SaveFileResult = TB.save_file(tmpFname, data.filetype, data.brfSettings, False, ParamString, False)
			If SaveFileResult = 0 Then
				FParam.fullname = tmpFname
				FParam.filetype = data.filetype
				TB_Editor.Text = tmpFname
				speak(str.FileSaved)
				AppManager.Notify_FileSaved(FParam.fullname)
				SaveFileResult = 0
			Else
				speak(str.FileSaveError)
				SaveFileResult = 2
			End If
			Return SaveFileResult
		End If
	End Function

	''' <summary>
	''' Keeps a braille default type only when a default writing table supporting BRF exists,
	''' otherwise uses the plain default type with the unicode table. Only a name is reserved, no
	''' file is written: if "Document.txt" exists the next tries are "Document (2).txt", "Document
	''' (3).txt" and so on.
	''' </summary>
	Private Sub createDefaultFile()
		Dim defaultBTable As BrailleCodeObject = Nothing
		Dim FType As clsEditorFileType

		FType = EditorSettings.DefaultFileType
		If FType.IsBraille Then
			defaultBTable = BrailleServices.FindGeneralDefault(enBraillePurposes.forWriting, BrailleServices.ContentLCID, Nothing, enBrailleContext.NormalContext, enTranslationDirection.dontCare)
			If defaultBTable IsNot Nothing AndAlso defaultBTable.SupportsBRF Then
			Else
				FType = New clsEditorFileType 'clear braille flag
			End If
		End If
		If Not FType.IsBraille Then
			defaultBTable = BrailleServices.FindSpecificDefault(enBraillePurposes.forWriting, enTranslationDirection.dontCare, New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode))
		End If
		Dim fname As String = DefaultEditPath() & str.DefaultFilename
		Dim fullname As String = fname & FType.ext

		Dim cnt = 1
		While File.Exists(fullname)
			cnt += 1
			fullname = fname & " (" & cnt.ToString & ")" & FType.ext
		End While

		HistoryInsert(createEditWindow(fullname))

		TB.BrlTranslator = defaultBTable
		TB.IsBrailleFile = FType.IsBraille
		FParam.filetype = FType
		FParam.BRFsettings = New BRFparameters

		HistoryRefresh(False)

	End Sub

	''' <summary>
	''' Retypes the current document without saving. A braille type needs a BRF-capable Grade 2 or
	''' general reading table, else AnsiText is used instead. Only a real change swaps the
	''' translator, replaces the extension and sets forceSaveAs, so the next Save goes through the
	''' dialog.
	''' </summary>
	Friend Sub ChangeFileType(ByVal newType As clsEditorFileType)
		Dim bt As BrailleCodeObject
		bt = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.dontCare, New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode))

		If newType.IsBraille Then
			Dim bt_id As New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.grade2)
			Dim bt_tmp As BrailleCodeObject = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.dontCare, bt_id)
			If bt_tmp Is Nothing Then bt_tmp = BrailleServices.FindGeneralDefault(enBraillePurposes.forReading, BrailleServices.ContentLCID, Nothing, enBrailleContext.NormalContext, enTranslationDirection.dontCare)
			If Not bt_tmp Is Nothing AndAlso bt_tmp.SupportsBRF Then
				bt = bt_tmp
			Else
				newType = New clsEditorFileType(enEditorFileType.AnsiText)
			End If
		End If
		If newType <> CType(FParam.filetype, enEditorFileType) Then

			TB.BrlTranslator = bt
			TB.IsBrailleFile = newType.IsBraille

			FParam.fullname = Strings.Pathes.remove_ext(FParam.fullname) & newType.ext
			FParam.filetype = newType
			FParam.forceSaveAs = True

			HistoryRefresh(False)
		End If
	End Sub

	''' <summary>
	''' Device root, then the localized edit folder name, always ending in a backslash.
	''' </summary>
	Friend Shared Function DefaultEditPath() As String
		Dim tmp As String = Pathes.DefaultWordProcessorDevice() & "\" & str.EditFoldername & "\"
		Return tmp
	End Function

	''' <summary>
	''' New textbox placed 20 units below TB_Editor's top with height 100; the caller must either
	''' insert the result into HistoryList or dispose its control.
	''' </summary>
	Private Function createEditWindow(ByVal fullname As String) As clsFParam
		Dim rich As New clsRichEdit_SR(Me, TB_Editor.Left, TB_Editor.Top + 20, TB_Editor.Width, 100)

		Dim f As New clsFParam(rich)
		With f
			.fullname = fullname
			.filetype = New clsEditorFileType
		End With

		Return f
	End Function

	''' <summary>
	''' RTF and BRF targets always get their own extension. Other targets keep the user's extension
	''' unless it is none or an RTF or BRF one. Examples: "letter.rtf" saved as text gives "letter"
	''' plus the text extension, "letter.log" stays "letter.log", and an empty name becomes the
	''' default name plus the extension.
	''' </summary>
	Private Function create_valid_filename(ByVal fname As String, ByVal type As clsEditorFileType) As String
		Dim tmp_fname As String = Strings.Pathes.remove_ext(fname)

		If tmp_fname.Length = 0 Then tmp_fname = str.DefaultFilename
		If type = enEditorFileType.RTF OrElse type = enEditorFileType.BRF Then
			create_valid_filename = tmp_fname & type.ext()
		Else
			Dim ext As String = Strings.Pathes.get_ext(fname)
			Dim t As enEditorFileType = clsEditorFileType.typeFromFilename(fname)
			If t = enEditorFileType.RTF OrElse t = enEditorFileType.BRF Then
				create_valid_filename = tmp_fname & type.ext
			ElseIf ext = "" Then
				create_valid_filename = tmp_fname & type.ext
			Else
				create_valid_filename = tmp_fname & "." & ext
			End If
		End If
	End Function

	''' <summary>
	''' Holds an open request while the password box is shown, so OpenFileNeedsPassword can repeat
	''' it with the same options.
	''' </summary>
	Private Class clsOpenFileParams
		Public fname As String
		Public readOnlyFlag As Boolean
		Public speakFlag As Boolean
		Public password As String

		Public Sub New(ByVal name As String, ByVal read_only As Boolean, ByVal speak As Boolean, ByVal pass As String)
			fname = name
			readOnlyFlag = read_only
			speakFlag = speak
			password = pass
		End Sub
	End Class

	''' <summary>
	''' A name already open is only brought to front, without rereading and ignoring ReadOnlyFlag; a
	''' missing file returns silently. The type comes from the file name. read_file results: 0
	''' inserts and configures the document, 2 reports lack of memory, 6 asks for a password and
	''' retries, 5 and 7 have their own messages, anything else is reported as not found. Failed
	''' textboxes are disposed since they never joined the history.
	''' </summary>
	Private Sub open_file(ByVal fname As String, ByVal ReadOnlyFlag As Boolean, Optional ByVal SpeakMessages As Boolean = True, Optional ByVal password As String = "")
		Dim brfparam As New BRFparameters
		If HistoryJump(fname) Then Return

		If Not File.Exists(fname) Then
			Return
		End If

		Dim ftype As clsEditorFileType = New clsEditorFileType(clsEditorFileType.typeFromFilename(fname))

		Dim bt As BrailleCodeObject = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.dontCare, New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.unicode))


		If ftype.IsBraille Then
			Dim bt_id As New BrailleCultureID(BrailleServices.ContentLCID, enBrailleCodes.grade2)
			Dim bt_tmp As BrailleCodeObject = BrailleServices.FindSpecificDefault(enBraillePurposes.forReading, enTranslationDirection.dontCare, bt_id)
			If bt_tmp Is Nothing Then bt_tmp = BrailleServices.FindGeneralDefault(enBraillePurposes.forReading, BrailleServices.ContentLCID, Nothing, enBrailleContext.NormalContext, enTranslationDirection.dontCare)
			If Not bt_tmp Is Nothing AndAlso bt_tmp.SupportsBRF Then
				bt = bt_tmp
			End If
		End If

		Dim ParamString As String = ""
		Dim f As clsFParam = createEditWindow(fname)

		With f
			.textbox.BrlTranslator = bt
			.textbox.IsBrailleFile = ftype.IsBraille
		End With

		Dim errcode = f.textbox.read_file(fname, ftype, brfparam, False, ParamString, password)
		If errcode = 0 Then
			HistoryInsert(f)

			' FParam and TB now refer to the document just inserted.
			FParam.fullname = fname
			FParam.filetype = ftype
			FParam.ReadParameterString(ParamString)
			FParam.BRFsettings = brfparam
			TB.ReadOnlyFlag = ReadOnlyFlag
			TB.BrlTranslator = bt
			TB.IsBrailleFile = ftype.IsBraille
			HistoryRefresh(SpeakMessages)
			If SpeakMessages Then
				speak_edit_msg()
			End If

		ElseIf errcode = 2 Then
			f.textbox.RichTextBox.Dispose()
			MsgBox.Show(Strings.General.Msg_OutOfMemory, enButtons.OK, enDefaultBt.BtOK, Nothing)
		ElseIf errcode = 6 Then
			f.textbox.RichTextBox.Dispose()
			Dim cookie As Object = New clsOpenFileParams(fname, ReadOnlyFlag, SpeakMessages, password)
			InputBox.Show(str.SpFileNeedsPassword, True, AddressOf OpenFileNeedsPassword, cookie)
		Else
			f.textbox.RichTextBox.Dispose()
			Dim tmp As String = str.SpFileNotFound
			If errcode = 5 Then
				tmp = str.SpCantOpenDocFile
			ElseIf errcode = 7 Then
				tmp = str.SpCantExtractTextOf_FILE_.Replace("_FILE_", fname)
			End If
			SpeakerSystem.speak(tmp, Nothing, False)
			speak_edit_msg()
		End If
	End Sub

	''' <summary>
	''' Only OK retries; a wrong password yields code 6 again and so another prompt.
	''' </summary>
	Private Sub OpenFileNeedsPassword(ByVal ret As DialogResult, ByVal input As String, ByRef cookie As Object)
		If ret = DialogResult.OK Then
			If TypeOf cookie Is clsOpenFileParams Then
				Dim cook As clsOpenFileParams = CType(cookie, clsOpenFileParams)
				open_file(cook.fname, cook.readOnlyFlag, cook.speakFlag, input)
			End If
		End If
	End Sub

	Private Sub DoCut()
		TB.cut()
		TB.ShowText()
	End Sub
	Private Sub DoCopy()
		TB.copy()
		TB.ShowText()
	End Sub
	Private Sub DoAppend()
		TB.append()
		TB.ShowText()
	End Sub

	Private Sub DoPaste()
		TB.paste()
		TB.ShowText()
	End Sub
	Private Sub DoEditDelete()
		TB.delete()
		TB.ShowText()
	End Sub
	Private Sub DoMarkChar()
		TB.mark_char()
		TB.ShowText()
	End Sub
	Private Sub DoMarkAll()
		TB.mark_all()
		TB.ShowText()
		speak(str.SpMarkedAll)
	End Sub

	Private Sub DoSearch()
		DoSearchOrReplace(False)
	End Sub

	Private Sub DoReplace()
		DoSearchOrReplace(True)
	End Sub

	''' <summary>
	''' DlgSearchData is kept across calls so the dialog starts with the last terms and Search Again
	''' can reuse them; it is rebound to the current textbox and translator each time.
	''' </summary>
	Private Sub DoSearchOrReplace(ByVal replace As Boolean)
		If frmSearchReplace Is Nothing Then
			frmSearchReplace = New SearchReplace
		End If
		If DlgSearchData Is Nothing Then
			DlgSearchData = New clsDlgSearchData
		End If
		DlgSearchData.Replace = replace
		DlgSearchData.RichEd = TB.RichTextBox
		DlgSearchData.BrlTrans = TB.BrlTranslator
		frmSearchReplace.Show(DlgSearchData)
	End Sub
	Private Sub DoSearchAgain()


		' Search Again works only after a plain search; with no data or after the replace dialog
		' it speaks an error.
		If DlgSearchData Is Nothing OrElse DlgSearchData.Replace Then
			speak(str.SearchAgainError)
		Else
			TB.find(DlgSearchData)
			TB.ShowText()
		End If

	End Sub

	Private Sub DoSetBookmark()
		TB.SetBookmark()
		SpeakerSystem.speak(str.Sp_BookmarkSet, Nothing, False)
	End Sub

	Private Sub DoJumpBookmark()

		If TB.JumpToBookmark() = False Then
			SpeakerSystem.speak(str.Sp_NoValidBookmark, Nothing, False)
		End If
	End Sub
	Private Sub DoInsertCR()
		TB.insert_line_feed()
		TB.ShowText()

	End Sub

	Private Sub DoInsertPar()
		TB.insert_paragraph_separator()
		TB.ShowText()

	End Sub


	Private Sub DoInsertFF()
		TB.insert_page_separator()
		TB.ShowText()

	End Sub

	Private Sub DoInsertTime()
		' A trailing space is added and the cursor advanced by the inserted length so typing
		' continues after it.
		Dim tmp As String = DateTime.Time2HMStr(DateTime.GetLocalTime) & " "
		TB.insert(tmp)
		TB.cursor += tmp.Length
		TB.ShowText()
		TB.speak_as_keyboard_echo(tmp)
	End Sub

	Private Sub DoInsertDate()
		Dim tmp As String = DateTime.Date2Str(DateTime.GetLocalTime) & " "
		TB.insert(tmp)
		TB.cursor += tmp.Length
		TB.ShowText()
		TB.speak_as_keyboard_echo(tmp)
	End Sub

	Private Sub DoExtrasBraille()
		If frmSettBrl Is Nothing Then
			frmSettBrl = New BrailleSettings
		End If

		frmSettBrl.Show()
	End Sub
	Private Sub DoGrade2Settings()
		If frmSettGrade2 Is Nothing Then
			frmSettGrade2 = New Grade2Settings
		End If

		frmSettGrade2.Show(TB)
	End Sub

	Private Sub DoGrade2Contract()
		MsgBox.Show(str.MBContractFile, enButtons.OKCancel, enDefaultBt.BtOK, AddressOf MBGrade2Contract_done)
	End Sub

	Private Sub DoGrade2Decontract()
		MsgBox.Show(str.MBDecontractFile, enButtons.OKCancel, enDefaultBt.BtOK, AddressOf MBGrade2Decontract_done)
	End Sub

	''' <summary>
	''' Typing contracted needs decontraction, so the toggle is refused with an error beep when that
	''' is unavailable, matching the check in Load.
	''' </summary>
	Private Sub DoChangeTypeContracted()
		If clsGrade2Translator.CanDecontract Then
			If EditorSettings.TypeContracted Then
				EditorSettings.TypeContracted = False
				speak(str.SpTypeUncontracted)
			Else
				EditorSettings.TypeContracted = True
				speak(str.SpTypeContracted)
			End If
			TB.ShowText()
		Else
			beep(enBeep.err, False)
		End If

	End Sub
	''' <summary>
	''' Reading contracted needs contraction, so the toggle is refused with an error beep when that
	''' is unavailable.
	''' </summary>
	Private Sub DoChangeReadContracted()
		If clsGrade2Translator.CanContract Then
			If EditorSettings.ReadContracted Then
				EditorSettings.ReadContracted = False
				speak(str.SpReadUncontracted)
			Else
				EditorSettings.ReadContracted = True
				speak(str.SpReadContracted)
			End If
			TB.ShowText()
		Else
			beep(enBeep.err, False)
		End If

	End Sub

	Private Sub DoBRFSettings()
		If frmBRFSettings Is Nothing Then
			frmBRFSettings = New BRF
		End If
		frmBRFSettings.Show()
	End Sub


	''' <summary>
	''' BRF files report page, line and column when BRFqueryCursor sets page; otherwise, or if it
	''' leaves page at -1, percent and character position are reported. Integer division: cursor 250
	''' in 1000 chars gives 25, an empty text gives 0. SpeechOnly speaks the result instead of
	''' showing a dialog.
	''' </summary>
	Private Sub DoShowPosition(ByVal SpeechOnly As Boolean)
		Dim y As Integer
		Dim x As Integer
		Dim suppressed As Boolean = True
		If FParam.filetype = enEditorFileType.BRF Then
			Dim page = -1
			TB.BRFqueryCursor(FParam.BRFsettings, page, y, x)
			If page <> -1 Then
				Dim tmp As String = str.MBBRFSpCurpos.Replace("_PAGE_", page.ToString).Replace("_LINE_", y.ToString).Replace("_COLUMN_", x.ToString)
				If SpeechOnly Then
					SpeakerSystem.speak(tmp, Nothing, False)
				Else
					Dim text As String = str.MBBRFBrlCurpos.Replace("_PAGE_", page.ToString).Replace("_LINE_", y.ToString).Replace("_COLUMN_", x.ToString)
					MsgBox.Show(text, tmp, enButtons.OK, enDefaultBt.BtOK, AddressOf MBShowPosition_done)
				End If
				suppressed = False
			End If
		End If

		If suppressed Then
			Dim percent As Integer
			If TB.length <= 0 Then
				percent = 0
			Else
				percent = 100 * TB.cursor \ TB.length
			End If
			Dim tmp As String = str.MBSpCurpos.Replace("_PERCENT_", percent.ToString).Replace("_POSITION_", TB.cursor.ToString)
			If SpeechOnly Then
				SpeakerSystem.speak(tmp, Nothing, False)
			Else
				Dim data As New Position.PositionData
				data.percent = percent
				data.pos = TB.cursor
				TB.RichTextBox.GetPositionDetails(data.pos, data.page, data.line, data.column)
				DlgPosition.Show(data)
			End If
		End If
	End Sub

	Private Sub DoShowMemory()
		Dim FreeMem As Integer = TB.RichTextBox.GetFreeRamKB()
		Dim txt As String = Strings.General.Msg_AvailableMemory.Replace("_X_", FreeMem.ToString())
		MsgBox.Show(txt, enButtons.OK, enDefaultBt.BtOK, Nothing)
	End Sub
	''' <summary>
	''' Denies suspend while a previous question is pending. Each document needing a backup has its
	''' old temp file removed and gets a new timestamped one in the backup path. Any failed save
	''' denies suspend and asks the user; MsgBoxDone clears the pending flag and calls
	''' AppManager.SwitchOn on No.
	''' </summary>
	Private Sub Tempfile_SaveOnSuspend(ByRef DenySuspend As Boolean)
		If Flag_MsgBoxPending Then
			DenySuspend = True
			Return
		End If
		Dim failed_cnt As Integer = 0
		For Each fp As clsFParam In HistoryList
			If Tempfile_NeedSaving(fp) Then
				If fp.TempFileName <> "" Then
					Try
						File.Delete(fp.TempFileName)
					Catch ex As Exception

					End Try
					fp.TempFileName = ""
				End If

				fp.TempFileName = GetTempFileName(fp)
				If Not Directory.Exists(IO.Path.GetDirectoryName(fp.TempFileName)) Then
					Try
						Directory.CreateDirectory(IO.Path.GetDirectoryName(fp.TempFileName))
					Catch ex As Exception
					End Try
				End If

				Dim ret As Integer = fp.textbox.save_file(fp.TempFileName, fp.filetype, fp.BRFsettings, False, fp.GetParameterString, True)
				If ret <> 0 Then
					failed_cnt += 1
				End If
			End If
		Next
		If failed_cnt > 0 Then
			Dim tx As String = str.MBSleepWithoutSaving.Replace("_PATH_", EditorSettings.FilePath_SuspendBackup)
			Flag_MsgBoxPending = True
			DenySuspend = True
			MsgBox.Show(tx, enButtons.YesNo, enDefaultBt.BtYes, AddressOf MsgBoxDone)

		End If
	End Sub


	Private Flag_MsgBoxPending As Boolean = False
	Private Sub MsgBoxDone(ByVal result As DialogResult)
		If result = DialogResult.Yes Then
		Else
			AppManager.SwitchOn()

		End If
		Flag_MsgBoxPending = False
	End Sub

	Private Sub Tempfile_DeleteOnClose(ByVal fp As clsFParam)
		If fp.TempFileName <> "" Then
			Try
				File.Delete(fp.TempFileName)
			Catch ex As Exception
			End Try
		End If
	End Sub

	''' <summary>
	''' True only for opened documents changed since load or save whose RichTextBox is not already
	''' marked as matching its last temp save.
	''' </summary>
	Private Function Tempfile_NeedSaving(ByVal fp As clsFParam) As Boolean
		If Not fp.opened Or fp.textbox.original_state Then
			Return False
		Else
			If fp.textbox.RichTextBox.orig_state_tempfile Then
				Return False
			Else
				Return True
			End If
		End If
	End Function

	''' <summary>
	''' Name is backup path, a YYYYMMDD_hhmmss_ stamp, a counter from the second try on, then the
	''' document's file name, for example stamp_1_Document.txt; the loop runs until the name is
	''' unused.
	''' </summary>
	Private Function GetTempFileName(ByVal fp As clsFParam) As String
		Dim val As String = ""
		Dim cnt As Integer = 0
		Dim local_dt As System.DateTime = DateTime.GetLocalTime()
		Do
			val = EditorSettings.FilePath_SuspendBackup & local_dt.Year.ToString("0000") & local_dt.Month.ToString("00") & _
				  local_dt.Day.ToString("00") & "_" & local_dt.Hour.ToString("00") & _
				local_dt.Minute.ToString("00") & local_dt.Second.ToString("00") & "_"
			If cnt > 0 Then
				val += cnt.ToString & "_"
			End If
			val &= IO.Path.GetFileName(fp.fullname)
			cnt += 1
		Loop While File.Exists(val)


		Return val
	End Function

	''' <summary>
	''' The page count is the page of the text's end position and the current page comes from the
	''' cursor; PrintText pulls the text itself through Print_GetText.
	''' </summary>
	Private Sub print()
		Dim markerflag_present As Boolean = TB.HasMarkedText()
		If FParam.filetype = enEditorFileType.BRF Then
		End If
		Dim line As Integer
		Dim paragraph As Integer
		Dim page As Integer
		TB.RichTextBox.GetPositionDetails(TB.cursor, page, line, paragraph)

		Dim pagecnt As Integer
		TB.RichTextBox.GetPositionDetails(TB.length, pagecnt, line, paragraph)
		PrintText.Show(markerflag_present, pagecnt, page, AddressOf Print_GetText)

	End Sub

	''' <summary>
	''' Page -1 means the marked block, else the range from the start of page to the start of the
	''' next page. Clipboard mode copies the whole range and returns "". Block mode returns slice
	''' number block: a 2500-char page with blocksize 1000 gives 1000, 1000, 500, then "" once the
	''' remaining length is not positive. position returns the slice's start.
	''' </summary>
	Private Function Print_GetText(ByVal page As Integer, ByVal block As Integer, ByVal blocksize As Integer, ByRef UseClipboard As Boolean, ByRef position As Integer) As String
		Dim txt As String
		Dim start As Integer
		Dim length As Integer
		If page = -1 Then
			TB.GetMarker(start, length)
		Else
			start = TB.RichTextBox.GetPosition(page, 1, 1)
			length = TB.RichTextBox.GetPosition(page + 1, 1, 1) - start
		End If

		If UseClipboard Then
			position = start

			TB.RichTextBox.CopyToClipboard(start, start + length)


		Else
			start += block * blocksize
			length -= block * blocksize
			If length > blocksize Then
				length = blocksize
			End If
			position = start
			If length > 0 Then
				txt = TB.RichTextBox.GetText(start, length)
				Return txt
			End If
		End If


		txt = ""

		Return txt

	End Function
#Region "Form localizations"
#Region "FileOpen"

	Private Sub frmFileOpen_done(ByVal result As DialogResult, ByVal openReadonly As Boolean, ByVal fullname As String) Handles frmFileOpen.done
		Select Case result
			Case DialogResult.Yes
				open_file(fullname, openReadonly)

			Case Else
				SpeakerSystem.speak(str.cancelled, Nothing, False)
				speak_edit_msg()
		End Select

	End Sub
#End Region


#Region "Close File"
	''' <summary>
	''' Yes saves in place, except that unwritable types, forceSaveAs or a missing removable medium
	''' lead to the Save As dialog with closing afterwards. A successful save removes the document;
	''' a failed one keeps it. No discards the changes and closes; any other answer keeps the
	''' document.
	''' </summary>
	Private Sub MBFileClose_done(ByVal result As DialogResult)
		SuppressEditorMessage = True
		Select Case result
			Case DialogResult.Yes
				If FParam.filetype.isReadOnly Then
					MsgBox.ShowMessage(str.MustSaveAsOtherType, MsgBox.enMessageType.hint_speechonly)
					FileSaveOrNew(False, True)
				ElseIf FParam.forceSaveAs Then
					FileSaveOrNew(False, True)
				Else
					Dim path = Pathes.parent_path(FParam.fullname)
					Dim filename = Pathes.filename(FParam.fullname)
					Dim tmpFname As String
					Dim ParamString As String

					Dim priority_path = ""
					If Strings.Pathes.IsRemovableStorageMedium(path, priority_path) AndAlso Not Directory.Exists(priority_path) Then
						Dim tx = Strings.General.Msg_Storage_MEDIUM_NotAvailable.Replace("_MEDIUM_", priority_path.Trim("\"c))
						MsgBox.ShowMessage(tx, MsgBox.enMessageType.hint_speechonly)
						FileSaveOrNew(False, True)
					Else
						If Not Directory.Exists(path) Then
							Try
								Directory.CreateDirectory(path)
							Catch ex As Exception
							End Try
						End If

						tmpFname = path & "\" & filename
						ParamString = FParam.GetParameterString()
						Dim SaveFileResult As Integer = TB.save_file(tmpFname, FParam.filetype, FParam.BRFsettings, False, ParamString, False)
						If SaveFileResult = 0 Then
							AppManager.Notify_FileSaved(tmpFname)
							SpeakerSystem.speak(str.FileSaved, Nothing, False)
							HistoryRemove(FParam)
						Else
							SpeakerSystem.speak(str.FileSaveError, Nothing, False)
							SpeakFilename()
							TB.ShowText()
						End If
					End If
				End If
			Case DialogResult.No
				HistoryRemove(FParam)
			Case Else
				SpeakerSystem.speak(str.cancelled, Nothing, False)
				SpeakFilename()
				TB.ShowText()

		End Select
	End Sub
#End Region

#Region "FileList"

	Private Sub frmFileList_done(ByVal ListIndex As Integer) Handles frmFileList.done
		' Index 0 is already the current document, so only the view and name are refreshed.
		If ListIndex > 0 Then
			HistoryJump(HistoryList(ListIndex))
		Else
			TB.ShowText()
			SpeakFilename()
		End If
	End Sub
#End Region

#Region "FileSaveOrNew"
	''' <summary>
	''' ShowMeAgain True reopens the dialog. New files go through CreateNewFile. Save As never
	''' overwrites at first: result 1 keeps the data in SaveAsData and asks; results 3 and other
	''' failures reopen the dialog. Success clears forceSaveAs and closes the document if
	''' FileSaveOrNew was asked to.
	''' </summary>
	Private Sub frmFileSaveOrNew_done(ByVal data As clsDlgSaveOrNew_data, ByRef ShowMeAgain As Boolean) Handles frmFileSaveOrNew.done
		ShowMeAgain = False
		Dim SaveFileResult As Integer = 0
		If data.result = DialogResult.OK Then
			If data.TypeNewFile Then
				ShowMeAgain = CreateNewFile(data)
			Else
				SaveFileResult = SaveFile(data, False)
				If SaveFileResult = 0 Then
					FParam.forceSaveAs = False
					If FParam.closeAfterSaveAs Then
						DoFileClose()
					Else
						speak_edit_msg()
						TB.ShowText()
					End If
				ElseIf SaveFileResult = 1 Then
					SaveAsData = data
					MsgBox.Show(str.MBOverwriteFile, enButtons.YesNo, enDefaultBt.no, AddressOf MB_OverwriteFile_done)
					ShowMeAgain = False
				ElseIf SaveFileResult = 3 Then
					' Ergebnis von save_file: Speichermedium nicht verfügbar
					ShowMeAgain = True
				Else
					ShowMeAgain = True
				End If
			End If
		Else
			speak(str.cancelled)
			speak_edit_msg()
			TB.ShowText()
		End If
	End Sub
	Private SaveAsData As clsDlgSaveOrNew_data
	''' <summary>
	''' Yes saves with overwrite; when closing follows, return early because DoFileClose does its
	''' own announcing.
	''' </summary>
	Private Sub MB_OverwriteFile_done(ByVal result As DialogResult)
		If result = DialogResult.Yes Then
			If SaveFile(SaveAsData, True) = 0 Then
				FParam.forceSaveAs = False
				If FParam.closeAfterSaveAs Then
					DoFileClose()
					Return
				End If
			End If
		Else
			speak(str.cancelled)
		End If
		speak_edit_msg()
		TB.ShowText()
	End Sub

#End Region


#Region "Suchen/Ersetzen"
	''' <summary>
	''' Replacing opens the Replace form starting at the cursor; a plain search runs at once.
	''' </summary>
	Private Sub frmSearchReplace_done(ByVal data As clsDlgSearchData) Handles frmSearchReplace.done
		If data.result = DialogResult.Yes Then
			If data.Replace Then
				If frmReplace Is Nothing Then frmReplace = New Replace
				frmReplace.Show(data, TB.cursor)
			Else
				TB.find(data)
				TB.ShowText()
			End If

		Else
			speak(str.cancelled)
			speak_edit_msg()
			TB.ShowText()
		End If
	End Sub

	Private Sub frmReplace_done(ByVal result As DialogResult, ByVal LastFoundPos As Integer) Handles frmReplace.done
		' The cursor moves to the last match even when replacing was cancelled.
		If LastFoundPos >= 0 Then TB.cursor = LastFoundPos
		If result = DialogResult.OK Then
			speak(str.ReplaceFinished)
		Else
			speak(str.cancelled)
		End If
		speak_edit_msg()
		TB.ShowText()
	End Sub

#End Region
#Region "Delete"
	Private Sub frmMBAskIfDelete_done(ByVal result As DialogResult)
		' verhindert speak edit in GetFocus:
		SuppressEditorMessage = True
		If result = DialogResult.Yes Then
			' Unit and direction come from the data stored by RTBifc_RTB_AskIfDelete.
			Dim Data = CType(RTB_AskIfDelete_Cookie, clsRTB_AskIfDeleteData)
			TB.DeleteUnit(Data.unit, Data.dir)
		Else
			TB.ShowText()
			speak(str.cancelled)
		End If

	End Sub
#End Region
#Region "BrailleSettings"
	Private Sub frmSettBrl_done(ByVal result As DialogResult) Handles frmSettBrl.done
		Select Case result
			Case DialogResult.OK
				speak(str.saved)
			Case DialogResult.Cancel
				speak(str.cancelled)
		End Select
		speak_edit_msg()
	End Sub
#End Region

#Region "Grade2Settings"

	Private Sub frmSettGrade2_done(ByVal result As DialogResult) Handles frmSettGrade2.done
		Select Case result
			Case DialogResult.OK
				' Contract and decontract menus follow the translators' abilities after the
				' settings changed.
				MI_Grade2Contract.Enabled = clsGrade2Translator.CanContract
				MI_Grade2Decontract.Enabled = clsGrade2Translator.CanDecontract
				speak(str.saved)
			Case DialogResult.Cancel
				speak(str.cancelled)
		End Select

		speak_edit_msg()
	End Sub
#End Region
#Region "Contract File"
	''' <summary>
	''' Grade2ConvertFile(False) contracts the text; results 0, 1 and 2 get a message or beep,
	''' others are silent.
	''' </summary>
	Private Sub MBGrade2Contract_done(ByVal result_obj As DialogResult)
		Dim err As Integer = 0
		Select Case result_obj
			Case DialogResult.OK
				BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
				err = TB.Grade2ConvertFile(False)
				BusyBeep_Stop(False)
				Select Case err
					Case 0 : speak(str.FileContracted)
					Case 1 : speak(str.Sp_FileIsReadonly)
					Case 2 : beep(enBeep.err, False)

				End Select
			Case DialogResult.Cancel : speak(str.cancelled)
		End Select

	End Sub
#End Region

#Region "Decontract File"

	''' <summary>
	''' After decontraction a braille file is retyped to RTF through ChangeFileType, which also
	''' forces Save As on the next save.
	''' </summary>
	Private Sub MBGrade2Decontract_done(ByVal result_obj As DialogResult)
		Dim err As Integer = 0
		Select Case result_obj
			Case DialogResult.OK
				BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
				err = TB.Grade2ConvertFile(True)
				BusyBeep_Stop(False)
				Select Case err
					Case 0
						If TB.IsBrailleFile Then
							ChangeFileType(enEditorFileType.RTF)
						End If
						speak(str.FileDecontracted)

					Case 1 : speak(str.Sp_FileIsReadonly)
					Case 2 : beep(enBeep.err, False)

				End Select

			Case DialogResult.Cancel : speak(str.cancelled)
		End Select
	End Sub

#End Region

#Region "ShowPosition"
	Private Sub MBShowPosition_done(ByVal result_obj As DialogResult)

	End Sub

	''' <summary>
	''' Target comes from whichever field the user changed; none jumps to the current cursor.
	''' Percent uses percent * length / 100 + 1 converted to Integer with rounding: 25 percent of
	''' 1000 chars gives 251.
	''' </summary>
	Private Sub DlgPosition_done(ByVal ChangedPar As Position.enChangedPar, ByVal data As Position.PositionData) Handles DlgPosition.done
		Dim pos As Integer

		pos = TB.cursor
		Select Case ChangedPar

			Case Position.enChangedPar.none
			Case Position.enChangedPar.position
				pos = data.pos
			Case Position.enChangedPar.percent
				pos = CType(data.percent * (TB.length / 100) + 1, Integer)
			Case Position.enChangedPar.PageLineColumn
				pos = TB.RichTextBox.GetPosition(data.page, data.line, data.column)
		End Select
		TB.JumpToPosition(pos)

	End Sub
#End Region

#End Region

#Region "Events from App-Manager"

	Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
		ShowMe()


	End Sub

	''' <summary>
	''' Wrapping both the list and the extension in commas matches whole entries only, so "rt" does
	''' not match inside ",rtf,". Accepted files are opened protected or not according to
	''' ProtectFilesOpenedViaFileManager.
	''' </summary>
	Private Sub AppManager_On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As System.Collections.ArrayList, ByRef consumed As Boolean) Handles AppManager.On_FileOffered

		Dim ext As String = Strings.Pathes.get_ext(SelectedFile).ToLower
		Dim list As String = "," & clsEditorFileType.AllowedExtensions() & ","
		If (list.IndexOf("," & ext & ",") >= 0) Then
			consumed = True
			Me.Visible = True
			Me.BringToFront()
			open_file(SelectedFile, EditorSettings.ProtectFilesOpenedViaFileManager)
		End If

	End Sub

	Private Sub AppManager_On_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
		If ie.DeviceKeyString() = "S1" AndAlso ie.IsPressedLong() Then
			' Taste Schedule gedrückt
			consumed = True
			' Switches the device on and shows the editor; if a menu is open, FormReader.GotInfo
			' is called as well.
			AppManager.SwitchOn()
			ShowMe()

			If Me.FormReader.MenuOpened Then
				Me.FormReader.GotInfo()
			End If
		End If

	End Sub

	Private Sub AppManager_On_RequestSuspend(ByRef deny As Boolean) Handles AppManager.On_RequestSuspend

		' Setting deny blocks the suspend, either because a question is pending or a backup
		' failed.
		Tempfile_SaveOnSuspend(deny)

	End Sub
#End Region

#Region "Events from FormReader"
	Private Sub FormReader_ON_DeviceKey(ByVal c As FormReader.clsControl, ByVal ie As Keyboard.clsDeviceKeys, ByRef Consumed As Boolean) Handles FormReader.ON_DeviceKey
		' Two key chords are handled here (mark all, mark char); every other key is handed back
		' with Consumed False.
		Consumed = True
		Dim tmp As String = ie.DeviceKeyString
		If tmp = "B9123456" Then
			DoMarkAll()
		ElseIf tmp = "B914" Then
			DoMarkChar()
		Else
			Consumed = False
		End If


	End Sub
	Private Sub FormReader_ON_MenuOpened() Handles FormReader.ON_MenuOpened
		' If menu is open, no refreshing of LCD:
		TB.COR_stop(True)
	End Sub


	Private Sub FormReader_ON_MenuClosed(ByVal manually As Boolean) Handles FormReader.ON_MenuClosed
		' A menu closed by the user counts as cancelled and the editor message follows.
		If manually Then
			speak(str.cancelled)
			speak_edit_msg()
		End If
	End Sub
#End Region

End Class
