Partial Class Editor
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten ist mit dem Code-Editor nicht möglich.
	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents MI_Editor As System.Windows.Forms.MenuItem
	Friend WithEvents Tb_BrailleMonitor As System.Windows.Forms.TextBox
	Friend WithEvents TB_Editor As System.Windows.Forms.TextBox
	Friend WithEvents MI_ProtectText As System.Windows.Forms.MenuItem
	Friend WithEvents MI_UnprotectText As System.Windows.Forms.MenuItem
	Friend WithEvents MI_File As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileNew As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileOpen As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileClose As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileSave As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileSaveAs As System.Windows.Forms.MenuItem
	Friend WithEvents MI_PreviousFile As System.Windows.Forms.MenuItem
	Friend WithEvents MI_LoadedFiles As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Edit As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Cut As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Copy As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Paste As System.Windows.Forms.MenuItem
	Friend WithEvents MI_DeleteText As System.Windows.Forms.MenuItem
	Friend WithEvents MI_MarkChar As System.Windows.Forms.MenuItem
	Friend WithEvents MI_MarkAll As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Search As System.Windows.Forms.MenuItem
	Friend WithEvents MI_SearchAgain As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Replace As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Insert As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InsertParagraph As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InsertNewLine As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InsertNewPage As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InsertDate As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InsertTime As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Extras As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Braille As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2 As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Position As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2Settings As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2Contract As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2Decontract As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2_ToggleTypeContracted As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Grade2_ToggleReadContracted As System.Windows.Forms.MenuItem
	Friend WithEvents MI_SetBookmark As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Navigate As System.Windows.Forms.MenuItem
	Friend WithEvents MI_ReadFromCursor As System.Windows.Forms.MenuItem
	Friend WithEvents MI_SentenceActual As System.Windows.Forms.MenuItem
	Friend WithEvents MI_SentenceLeft As System.Windows.Forms.MenuItem
	Friend WithEvents MI_SentenceRight As System.Windows.Forms.MenuItem
	Friend WithEvents MI_MarkedText As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Memory As System.Windows.Forms.MenuItem
	Friend WithEvents MI_LookupWord As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Print As System.Windows.Forms.MenuItem
	Friend WithEvents MI_BrfSettings As System.Windows.Forms.MenuItem
	Friend WithEvents MI_MiscSettings As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Append As System.Windows.Forms.MenuItem
	Friend WithEvents MI_JumpBookmark As System.Windows.Forms.MenuItem

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.MainMenu1 = New System.Windows.Forms.MainMenu()
		Me.MI_Editor = New System.Windows.Forms.MenuItem()
		Me.MI_File = New System.Windows.Forms.MenuItem()
		Me.MI_FileNew = New System.Windows.Forms.MenuItem()
		Me.MI_FileOpen = New System.Windows.Forms.MenuItem()
		Me.MI_FileClose = New System.Windows.Forms.MenuItem()
		Me.MI_FileSave = New System.Windows.Forms.MenuItem()
		Me.MI_FileSaveAs = New System.Windows.Forms.MenuItem()
		Me.MI_Print = New System.Windows.Forms.MenuItem()
		Me.MI_ProtectText = New System.Windows.Forms.MenuItem()
		Me.MI_UnprotectText = New System.Windows.Forms.MenuItem()
		Me.MI_PreviousFile = New System.Windows.Forms.MenuItem()
		Me.MI_LoadedFiles = New System.Windows.Forms.MenuItem()
		Me.MI_Edit = New System.Windows.Forms.MenuItem()
		Me.MI_Cut = New System.Windows.Forms.MenuItem()
		Me.MI_Copy = New System.Windows.Forms.MenuItem()
		Me.MI_Paste = New System.Windows.Forms.MenuItem()
		Me.MI_DeleteText = New System.Windows.Forms.MenuItem()
		Me.MI_MarkChar = New System.Windows.Forms.MenuItem()
		Me.MI_MarkAll = New System.Windows.Forms.MenuItem()
		Me.MI_Search = New System.Windows.Forms.MenuItem()
		Me.MI_SearchAgain = New System.Windows.Forms.MenuItem()
		Me.MI_Replace = New System.Windows.Forms.MenuItem()
		Me.MI_SetBookmark = New System.Windows.Forms.MenuItem()
		Me.MI_JumpBookmark = New System.Windows.Forms.MenuItem()
		Me.MI_Insert = New System.Windows.Forms.MenuItem()
		Me.MI_InsertNewLine = New System.Windows.Forms.MenuItem()
		Me.MI_InsertParagraph = New System.Windows.Forms.MenuItem()
		Me.MI_InsertNewPage = New System.Windows.Forms.MenuItem()
		Me.MI_InsertDate = New System.Windows.Forms.MenuItem()
		Me.MI_InsertTime = New System.Windows.Forms.MenuItem()
		Me.MI_Navigate = New System.Windows.Forms.MenuItem()
		Me.MI_ReadFromCursor = New System.Windows.Forms.MenuItem()
		Me.MI_SentenceActual = New System.Windows.Forms.MenuItem()
		Me.MI_SentenceLeft = New System.Windows.Forms.MenuItem()
		Me.MI_SentenceRight = New System.Windows.Forms.MenuItem()
		Me.MI_MarkedText = New System.Windows.Forms.MenuItem()
		Me.MI_LookupWord = New System.Windows.Forms.MenuItem()
		Me.MI_Extras = New System.Windows.Forms.MenuItem()
		Me.MI_Braille = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2 = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2Settings = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2Contract = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2Decontract = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2_ToggleTypeContracted = New System.Windows.Forms.MenuItem()
		Me.MI_Grade2_ToggleReadContracted = New System.Windows.Forms.MenuItem()
		Me.MI_BrfSettings = New System.Windows.Forms.MenuItem()
		Me.MI_Position = New System.Windows.Forms.MenuItem()
		Me.MI_MiscSettings = New System.Windows.Forms.MenuItem()
		Me.MI_Memory = New System.Windows.Forms.MenuItem()
		Me.TB_Editor = New System.Windows.Forms.TextBox()
		Me.Tb_BrailleMonitor = New System.Windows.Forms.TextBox()
		Me.MI_Append = New System.Windows.Forms.MenuItem()
		Me.SuspendLayout()
		'
		'MainMenu1
		'
		Me.MainMenu1.MenuItems.Add(Me.MI_Editor)
		'
		'MI_Editor
		'
		Me.MI_Editor.MenuItems.Add(Me.MI_File)
		Me.MI_Editor.MenuItems.Add(Me.MI_Edit)
		Me.MI_Editor.MenuItems.Add(Me.MI_Insert)
		Me.MI_Editor.MenuItems.Add(Me.MI_Navigate)
		Me.MI_Editor.MenuItems.Add(Me.MI_Extras)
		Me.MI_Editor.Text = "Menu"
		'
		'MI_File
		'
		Me.MI_File.MenuItems.Add(Me.MI_FileNew)
		Me.MI_File.MenuItems.Add(Me.MI_FileOpen)
		Me.MI_File.MenuItems.Add(Me.MI_FileClose)
		Me.MI_File.MenuItems.Add(Me.MI_FileSave)
		Me.MI_File.MenuItems.Add(Me.MI_FileSaveAs)
		Me.MI_File.MenuItems.Add(Me.MI_Print)
		Me.MI_File.MenuItems.Add(Me.MI_ProtectText)
		Me.MI_File.MenuItems.Add(Me.MI_UnprotectText)
		Me.MI_File.MenuItems.Add(Me.MI_PreviousFile)
		Me.MI_File.MenuItems.Add(Me.MI_LoadedFiles)
		Me.MI_File.Text = "&file d+B9B8"
		'
		'MI_FileNew
		'
		Me.MI_FileNew.Text = "&new... n+B9B8"
		'
		'MI_FileOpen
		'
		Me.MI_FileOpen.Text = "&open... o+B9B8"
		'
		'MI_FileClose
		'
		Me.MI_FileClose.Text = "&close w+B9B8"
		'
		'MI_FileSave
		'
		Me.MI_FileSave.Text = "&save s+B9B8"
		'
		'MI_FileSaveAs
		'
		Me.MI_FileSaveAs.Text = "save &as... u+B9B8"
		'
		'MI_Print
		'
		Me.MI_Print.Enabled = False
		Me.MI_Print.Text = "print"
		'
		'MI_ProtectText
		'
		Me.MI_ProtectText.Text = "&protect text z+B9B8"
		'
		'MI_UnprotectText
		'
		Me.MI_UnprotectText.Text = "&unprotect text z+B9B8"
		'
		'MI_PreviousFile
		'
		Me.MI_PreviousFile.Text = "&previous file -+B9B8"
		'
		'MI_LoadedFiles
		'
		Me.MI_LoadedFiles.Text = "&list loaded files... l+B9B8"
		'
		'MI_Edit
		'
		Me.MI_Edit.MenuItems.Add(Me.MI_Cut)
		Me.MI_Edit.MenuItems.Add(Me.MI_Copy)
		Me.MI_Edit.MenuItems.Add(Me.MI_Append)
		Me.MI_Edit.MenuItems.Add(Me.MI_Paste)
		Me.MI_Edit.MenuItems.Add(Me.MI_DeleteText)
		Me.MI_Edit.MenuItems.Add(Me.MI_MarkChar)
		Me.MI_Edit.MenuItems.Add(Me.MI_MarkAll)
		Me.MI_Edit.MenuItems.Add(Me.MI_Search)
		Me.MI_Edit.MenuItems.Add(Me.MI_SearchAgain)
		Me.MI_Edit.MenuItems.Add(Me.MI_Replace)
		Me.MI_Edit.MenuItems.Add(Me.MI_SetBookmark)
		Me.MI_Edit.MenuItems.Add(Me.MI_JumpBookmark)
		Me.MI_Edit.Text = "&edit b+B9B8"
		'
		'MI_Cut
		'
		Me.MI_Cut.Text = "c&ut x+B9B8"
		'
		'MI_Copy
		'
		Me.MI_Copy.Text = "&copy c+B9B8"
		'
		'MI_Paste
		'
		Me.MI_Paste.Text = "&paste v+B9B8"
		'
		'MI_DeleteText
		'
		Me.MI_DeleteText.Text = "&delete B9B7{sc}B97,Q'delete'"
		'
		'MI_MarkChar
		'
		Me.MI_MarkChar.Text = "mark &blockstart/end B9B1B4{sc}-"
		'
		'MI_MarkAll
		'
		Me.MI_MarkAll.Text = "&mark all %+B9B8{sc}-"
		'
		'MI_Search
		'
		Me.MI_Search.Text = "&find... f+B9B8"
		'
		'MI_SearchAgain
		'
		Me.MI_SearchAgain.Text = "&w search again 3+B9B8"
		'
		'MI_Replace
		'
		Me.MI_Replace.Text = "&replace... h+B9B8"
		'
		'MI_SetBookmark
		'
		Me.MI_SetBookmark.Text = "&set bookmark"
		'
		'MI_JumpBookmark
		'
		Me.MI_JumpBookmark.Text = "&jump to bookmark"
		'
		'MI_Insert
		'
		Me.MI_Insert.MenuItems.Add(Me.MI_InsertNewLine)
		Me.MI_Insert.MenuItems.Add(Me.MI_InsertParagraph)
		Me.MI_Insert.MenuItems.Add(Me.MI_InsertNewPage)
		Me.MI_Insert.MenuItems.Add(Me.MI_InsertDate)
		Me.MI_Insert.MenuItems.Add(Me.MI_InsertTime)
		Me.MI_Insert.Text = "&insert e+B9B8"
		'
		'MI_InsertNewLine
		'
		Me.MI_InsertNewLine.Text = "new  &line >+B9B8{sc}B9458,Q'return'"
		'
		'MI_InsertParagraph
		'
		Me.MI_InsertParagraph.Text = "new &paragraph $+B9B8{sc}B9468"
		'
		'MI_InsertNewPage
		'
		Me.MI_InsertNewPage.Text = "&new page <+B9B8{sc}B9568"
		'
		'MI_InsertDate
		'
		Me.MI_InsertDate.Text = "&date 5+B9B8"
		'
		'MI_InsertTime
		'
		Me.MI_InsertTime.Text = "&time 6+B9B8"
		'
		'MI_Navigate
		'
		Me.MI_Navigate.MenuItems.Add(Me.MI_ReadFromCursor)
		Me.MI_Navigate.MenuItems.Add(Me.MI_SentenceActual)
		Me.MI_Navigate.MenuItems.Add(Me.MI_SentenceLeft)
		Me.MI_Navigate.MenuItems.Add(Me.MI_SentenceRight)
		Me.MI_Navigate.MenuItems.Add(Me.MI_MarkedText)
		Me.MI_Navigate.MenuItems.Add(Me.MI_LookupWord)
		Me.MI_Navigate.Text = "&navigate n+B9B8"
		'
		'MI_ReadFromCursor
		'
		Me.MI_ReadFromCursor.Text = "read from cursor B9"
		'
		'MI_SentenceActual
		'
		Me.MI_SentenceActual.Text = "sentence actual"
		'
		'MI_SentenceLeft
		'
		Me.MI_SentenceLeft.Text = "sentence left"
		'
		'MI_SentenceRight
		'
		Me.MI_SentenceRight.Text = "sentence right"
		'
		'MI_MarkedText
		'
		Me.MI_MarkedText.Text = "speak marked text"
		'
		'MI_LookupWord
		'
		Me.MI_LookupWord.Text = "lookup current word"
		'
		'MI_Extras
		'
		Me.MI_Extras.MenuItems.Add(Me.MI_Braille)
		Me.MI_Extras.MenuItems.Add(Me.MI_Grade2)
		Me.MI_Extras.MenuItems.Add(Me.MI_BrfSettings)
		Me.MI_Extras.MenuItems.Add(Me.MI_Position)
		Me.MI_Extras.MenuItems.Add(Me.MI_MiscSettings)
		Me.MI_Extras.MenuItems.Add(Me.MI_Memory)
		Me.MI_Extras.Text = "ext&ras r+B9B8"
		'
		'MI_Braille
		'
		Me.MI_Braille.Text = "&braille..."
		'
		'MI_Grade2
		'
		Me.MI_Grade2.MenuItems.Add(Me.MI_Grade2Settings)
		Me.MI_Grade2.MenuItems.Add(Me.MI_Grade2Contract)
		Me.MI_Grade2.MenuItems.Add(Me.MI_Grade2Decontract)
		Me.MI_Grade2.MenuItems.Add(Me.MI_Grade2_ToggleTypeContracted)
		Me.MI_Grade2.MenuItems.Add(Me.MI_Grade2_ToggleReadContracted)
		Me.MI_Grade2.Text = "&grade2"
		'
		'MI_Grade2Settings
		'
		Me.MI_Grade2Settings.Text = "&settings..."
		'
		'MI_Grade2Contract
		'
		Me.MI_Grade2Contract.Text = "&contract file..."
		'
		'MI_Grade2Decontract
		'
		Me.MI_Grade2Decontract.Text = "&decontract file..."
		'
		'MI_Grade2_ToggleTypeContracted
		'
		Me.MI_Grade2_ToggleTypeContracted.Text = "ToggleTypeContracted y+B9B8"
		'
		'MI_Grade2_ToggleReadContracted
		'
		Me.MI_Grade2_ToggleReadContracted.Text = "ToggleReadContracted 2+B9B8{sc}B'2'98,Q'f2'"
		'
		'MI_BrfSettings
		'
		Me.MI_BrfSettings.Text = "brailledocument-settings"
		'
		'MI_Position
		'
		Me.MI_Position.Text = "&position in text... p+B9B8"
		'
		'MI_MiscSettings
		'
		Me.MI_MiscSettings.Text = "settings"
		'
		'MI_Memory
		'
		Me.MI_Memory.Text = "&memory..."
		'
		'TB_Editor
		'
		Me.TB_Editor.Location = New System.Drawing.Point(8, 32)
		Me.TB_Editor.Name = "TB_Editor"
		Me.TB_Editor.Size = New System.Drawing.Size(296, 23)
		Me.TB_Editor.TabIndex = 1
		'
		'Tb_BrailleMonitor
		'
		Me.Tb_BrailleMonitor.Enabled = False
		Me.Tb_BrailleMonitor.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
		Me.Tb_BrailleMonitor.Location = New System.Drawing.Point(1, 160)
		Me.Tb_BrailleMonitor.Name = "Tb_BrailleMonitor"
		Me.Tb_BrailleMonitor.ReadOnly = True
		Me.Tb_BrailleMonitor.Size = New System.Drawing.Size(316, 17)
		Me.Tb_BrailleMonitor.TabIndex = 0
		'
		'MI_Append
		'
		Me.MI_Append.Text = "append"
		'
		'Editor
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.ClientSize = New System.Drawing.Size(318, 214)
		Me.ControlBox = False
		Me.Controls.Add(Me.Tb_BrailleMonitor)
		Me.Controls.Add(Me.TB_Editor)
		Me.Menu = Me.MainMenu1
		Me.Name = "Editor"
		Me.Text = "Editor"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
