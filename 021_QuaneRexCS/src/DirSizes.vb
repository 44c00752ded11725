' Shows how many bytes, files and subdirectories a selected file-list item holds, in read-only
' boxes. The constructor sets up localization and button handling through FormReader, and init
' then fills the boxes for one item. The counts come from the zip archive for a zip entry, are
' zero for a virtual item, and come from a directory scan otherwise. OK only hides the form, so
' the same instance can be filled again by a later init call.
Imports Pronto
Imports Pronto.Tools
Imports Pronto.Audio

Public Class DirSizes
#Region "Fields"
	Private WithEvents FormReader As FormReader
#End Region

#Region "Constructor"
	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call
		Mynew()
	End Sub
#End Region

#Region "Initializing"
	Private Sub Mynew()
		FormReader = New FormReader(Me, True)
		With FormReader
			.LocalizeControls("FileManager.xml", Nothing)
			.SetDefaultButton(BT_OK)
			.SetCancelButton(BT_OK)
		End With
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' Reads size, files and dirs by reference from whichever source fits the item, then formats
	''' them and moves focus to the size box.
	''' </summary>
	Public Sub init(ByVal fp As FormReader.clsFileListBox.clsFileProps, ByVal speakName As Boolean)
		Dim size As Long
		Dim dirs As Integer
		Dim files As Integer
		If fp.isZipItem Then
			Dim tmp As String = fp.zi.Directory & IO.Path.DirectorySeparatorChar & fp.zi.Name
			' Trimming separators from both ends gives a folder path relative to the archive; for
			' example, an empty Directory and Name "docs" give "\docs", which becomes "docs".
			Dim sDir As String = tmp.Trim(IO.Path.DirectorySeparatorChar)
			Zip.ZipArchive_GetFolderSize(fp.zi.ZipFileFullname, sDir, size, Nothing, files, dirs, True)
		Else
			If fp.isVirtualItem Then
				size = 0
				files = 0
				dirs = 0
			Else
				Pronto.Tools.Memory.GetDirSize(fp.di, size, files, dirs, True)
			End If
		End If

		TB_Size.Text = size.ToString & " " & L_Byte.Text
		TB_Dirs.Text = dirs.ToString
		TB_Files.Text = files.ToString
		' Free space is shown only when the path's last backslash is its first character:
		' "\Storage" gives 0 and qualifies, while "\Storage\Docs" gives 8 and does not.
		If Not fp.isZipItem AndAlso Not fp.isVirtualItem AndAlso fp.di.FullName.LastIndexOf("\"c) = 0 Then
			TB_Free.Enabled = True
			TB_Free.Text = Pronto.Tools.Memory.GetFreeDiskSpace(fp.di.FullName).ToString & " " & L_Byte.Text
		Else
			TB_Free.Enabled = False
			TB_Free.Text = ""
		End If
		If speakName AndAlso Config.UI_Style = Config.enUI_Style.screenreader Then
			SpeakerSystem.speak(Text, Nothing, False)
		End If
		Focus()
		FormReader.SetInitialFocus(TB_Size)
	End Sub
#End Region

#Region "Event handling"
	Private Sub BtOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
		Hide()
	End Sub
#End Region


End Class
