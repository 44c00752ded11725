' Lets the user edit three visibility flags of a file-list filter through checkboxes and reports
' the outcome through the done event. Show copies the flags into the checkboxes and keeps the
' settings in a field. OK writes the checkbox states back into that field and raises done(True).
' Cancel raises done(False) without reading the controls. Either button only hides the form, so it
' can be shown again.
Imports Pronto
Imports Pronto.Audio

Public Class FileFilter
#Region "Fields"
	Private WithEvents FormReader As FormReader
	''' <summary>
	''' Set by Show; read_controls writes into it, so Show must run before OK is clicked.
	''' </summary>
	Private filter As FormReader.clsFileListBox.FilterSettings
	Public Event done(ByVal ValuesChanged As Boolean)
#End Region

#Region "Constructor"
	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call
		MyNew()
	End Sub
#End Region

#Region "Initializing"
	Private Sub MyNew()
		FormReader = New FormReader(Me, True)
		With FormReader
			.LocalizeControls("FileManager.xml", Nothing)
			.SetDefaultButton(BT_OK)
			.SetCancelButton(BT_Cancel)
		End With
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' Shadows the base Show so that the caller must supply the settings the dialog edits.
	''' </summary>
	Public Shadows Sub Show(ByVal filter As FormReader.clsFileListBox.FilterSettings, ByVal speakName As Boolean)
		Me.filter = filter
		With filter
			CB_ShowHidden.Checked = .ShowHiddenFiles
			CB_ShowSystem.Checked = .ShowSystemFiles
			CB_ShowInternal.Checked = .ShowInternalFiles
		End With
		If speakName AndAlso Config.UI_Style = Config.enUI_Style.screenreader Then
			SpeakerSystem.speak(Text, Nothing, False)
		End If
		Focus()
		FormReader.SetInitialFocus(CB_ShowHidden)
		MyBase.Show()
	End Sub
#End Region

#Region "Event handling"
	Private Sub BtOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
		' The values are written back before done is raised, so its handlers already see the new
		' flags.
		read_controls()
		RaiseEvent done(True)
		Hide()
	End Sub

	Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
		' The controls are not read here, so the stored settings keep the values they had when
		' Show was called.
		RaiseEvent done(False)
		Hide()
	End Sub
#End Region

#Region "Helpers"
	Private Sub read_controls()
		With filter
			.ShowHiddenFiles = CB_ShowHidden.Checked
			.ShowSystemFiles = CB_ShowSystem.Checked
			.ShowInternalFiles = CB_ShowInternal.Checked
		End With
	End Sub
#End Region



End Class
