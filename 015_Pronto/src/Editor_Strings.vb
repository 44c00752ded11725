' Default English texts for the editor's messages, questions and labels, held as public fields of
' a nested class whose instance MyNew passes with Editor.xml to FormReader.LocalizeStrings. Tokens
' such as _FILE_, _PATH_, _PAGE_, _LINE_ and _COLUMN_ are replaced with String.Replace at the
' point of use.
Partial Class Editor

	#Region "Editor Strings"

	''' <summary>
	''' One instance is created in MyNew and kept in the shared field str, so shared code like
	''' DefaultEditPath can read it.
	''' </summary>
	Friend Class Editor_Strings
		''' <summary>
		''' DefaultEditPath puts this folder under the device root; DefaultFilename also replaces
		''' empty names in create_valid_filename and heads numbered default documents.
		''' </summary>
		Public EditFoldername As String = "EDIT"
		Public DefaultFilename As String = "Document"


		Public SpEditorMessage As String = "editor"
		'File
		Public File As String = "file"
		Public ProtectedFile As String = "protected file"
		Public NoFile As String = "no file"
		Public SpFileNotFound As String = "file not found"
		Public SpCantOpenDocFile As String = "Cannot open this file. It may be encrypted."
		Public SpCantExtractTextOf_FILE_ As String = "Cannot extract text of _FILE_"
		Public FileSaved As String = "file saved"
		Public FileSaveError As String = "file could not be saved"
		Public cancelled As String = "cancelled"
		Public saved As String = "saved"
		Public ReplaceFinished As String = "finished replace"
		Public SpMarkedAll As String = "whole text marked"
		Public FileContracted As String = "file contracted"
		Public FileDecontracted As String = "file decontracted"
		Public SpTypeContracted As String = "type contracted"
		Public SpTypeUncontracted As String = "type uncontracted"
		Public SpReadContracted As String = "read contracted"
		Public SpReadUncontracted As String = "read uncontracted"
		Public SpFileUnprotected As String = "text unprotected"
		Public SpFileProtected As String = "text protected"
		Public Sp_FileIsReadonly As String = "File is read only!"
		''' <summary>
		''' DoShowPosition fills _PERCENT_ with the integer percentage and _POSITION_ with the
		''' cursor index.
		''' </summary>
		Public MBSpCurpos As String = "_PERCENT_ percent, position _POSITION_"
		Public MBBrlCurpos As String = "_PERCENT_%, _POSITION_ position"
		''' <summary>
		''' Spoken form for BRF positions; the next text is the one shown in the position message
		''' box.
		''' </summary>
		Public MBBRFSpCurpos As String = "Page _PAGE_. Line _LINE_. Column _COLUMN_."
		Public MBBRFBrlCurpos As String = "Page: _PAGE_ Line: _LINE_ Column: _COLUMN_"
		''' <summary>
		''' Answered through a Yes/No/Cancel box handled by MBFileClose_done.
		''' </summary>
		Public MBSaveBeforeClose As String = "?save before close?"

		Public MBDeleteSentence As String = "?delete sentence?"
		Public MBDeleteLine As String = "?delete line?"
		Public MBDeleteParagraph As String = "?delete paragraph?"
		Public MBDeletePage As String = "?delete page?"
		Public MBDeleteBlock As String = "?delete block?"
		Public MBContractFile As String = "?contract file?"
		Public MBDecontractFile As String = "?decontract file?"

		Public MBOverwriteFile As String = "?overwrite existing file?"

		Public FileAlreadyExists As String = "file already exists"
		Public FileCreated As String = "file created"
		Public FileCreateError As String = "Could not create file"

		Public SearchAgainError As String = "invalid searchdata"
		Public Sp_NoValidMarkers As String = "no valid highlight"
		Public Sp_NotFound As String = "not found"
		Public Sp_MarkersCleared As String = "cleared highlight"
		Public Sp_BookmarkSet As String = "bookmark set"
		Public Sp_NoValidBookmark As String = "no bookmark set"
		''' <summary>
		''' _FILE_ becomes the closed document's name without its path.
		''' </summary>
		Public Msg_FILE_closed As String = "_FILE_ closed!"
		Public FileTypeRTF As String = "RTF (Rich text format)"
		Public FileTypeATXT As String = "Ansi Text (TXT)"
		Public FileTypeUTXT As String = "Unicode Text (TXT)"
		Public FileTypeUTF16BE As String = "Unicode Big Endian Text (TXT)"
		Public FileTypeUTF8 As String = "UTF8 Text (TXT)"
		Public FileTypeBRF As String = "BRF (Braille file)"
		Public FileTypeBRU As String = "BRU (Unicode-Braille file)"
		Public FileTypeDoc As String = "Doc (Microsoft Word 97-2003)"
		Public FileTypeDocx As String = "Docx (Microsoft Word)"
		Public FileTypePPT As String = "PPT (Microsoft Powerpoint 97-2003)"
		Public FileTypePPTX As String = "PPTX (Microsoft Powerpoint)"
		Public FileTypePPS As String = "PPS (Microsoft Powerpoint Show 97-2003)"
		Public FileTypePPSX As String = "PPSX (Microsoft Powerpoint Show)"
		Public BRF_Extensions As String = "brf,brl"
		Public OpeningWaitMsg As String = "Opening. Please wait"
		Public MustSaveAsOtherType As String = "Cannot save to this file type."
		Public Msg_InputMode_Insert As String = "Input mode 'insert' activated"
		Public Msg_InputMode_Overwrite As String = "Input mode 'overwrite' activated"
		''' <summary>
		''' _PATH_ becomes FilePath_SuspendBackup when a temp backup fails before suspend.
		''' </summary>
		Public MBSleepWithoutSaving As String = "Editor: couldn't save to temporary file on path _PATH_. Sleep?"
		Public SpFileNeedsPassword As String = "Please enter password."
		Public PPTX_Notes As String = "Notes:"
	End Class

#End Region

End Class
