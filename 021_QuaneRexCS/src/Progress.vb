''' <summary>
''' A status form that polls a caller-supplied callback once a second for the archive name, current
''' file and progress text, and shows them in three text boxes. While the progress or file box keeps
''' focus, it periodically reads that box aloud through the speech system. OK only hides the form;
''' Cancel asks the zip tool to stop its running operation.
''' </summary>
Public Class Progress

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Mynew()
	End Sub

	Private WithEvents FormReader As Pronto.FormReader

	Sub Mynew()
		FormReader = New Pronto.FormReader(Me, True)
        With FormReader
			.LocalizeControls("FileManager.xml", Nothing)
			.SetDefaultButton(BT_OK)
			.SetCancelButton(BT_Cancel)
        End With
	End Sub

	Delegate Sub fnCallback(ByRef Zipfile As String, ByRef CurrentFile As String, ByRef Progress As String)

	Dim mycallback As fnCallback

	''' <summary>
	''' Must be used before the form is activated, because the Activated handler calls FetchData,
	''' which invokes this stored callback.
	''' </summary>
	Friend Overloads Sub Show(ByVal GetProgressData As fnCallback)
		mycallback = GetProgressData
		Me.FormReader.SetInitialFocus(TB_Progress)
		Me.Show()
	End Sub

	Dim SpeechCounter As Integer
	Friend Sub ShowEnd()   'called when done with processing
		Me.Show()
		SpeechCounter = 8
		TB_Progress.Focus()
	End Sub

	Private Sub Progress_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		' One tick per second, so SpeechCounter counts seconds of focus.
		Timer1.Interval = 1000
		Timer1.Enabled = True
		SpeechCounter = 0
        fetchdata()
		Me.SpeakSelectedValue(True)
	End Sub

	Private Sub Progress_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
		Me.Timer1.Enabled = False
	End Sub

	Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
		Me.Hide()
	End Sub

	Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
		Pronto.Tools.Zip.StopAsyncOperation()
	End Sub

	Private Sub TB_Progress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Progress.GotFocus
		SpeechCounter = 0
	End Sub

	Private Sub TB_File_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_File.GotFocus
		SpeechCounter = 0
	End Sub

	Private Sub FetchData()
		' Passing the Text properties ByRef lets the callback overwrite all three boxes, since the
		' values are copied back after the call.
		mycallback.Invoke(TB_Zipfile.Text, TB_File.Text, TB_Progress.Text)
		If TB_File.Focused AndAlso TB_File.Text = "" Then TB_Progress.Focus()
		' The file box is disabled while empty, and focus moves off it first so it is not left
		' focused.
		TB_File.Enabled = (TB_File.Text <> "")
		BT_Cancel.Enabled = Pronto.Tools.Zip.Busy()
	End Sub

	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		FetchData()
		SpeakSelectedValue(False)
	End Sub

	Private Sub SpeakSelectedValue(ByVal init As Boolean)
		Static Previous As String = ""
		If init Then
			Previous = TB_Progress.Text
			SpeechCounter = 0
		End If
		If TB_Progress.Focused OrElse TB_File.Focused Then
			SpeechCounter += 1
		Else
			SpeechCounter = 0
		End If
		' With focus held, speech starts on the tenth tick, about ten seconds.
		If SpeechCounter >= 10 Then
			If TB_Progress.Focused And (TB_Progress.Text <> Previous) Then
				Pronto.Audio.SpeakerSystem.speak(TB_Progress.Text, Nothing, False)
				Previous = TB_Progress.Text
				SpeechCounter = 0
			ElseIf TB_File.Focused Then
				Pronto.Audio.SpeakerSystem.speak(TB_File.Text, Nothing, False)
				SpeechCounter = 0
			Else
				' If the progress text is unchanged, the counter waits at 9, so the next focused
				' tick checks again.
				SpeechCounter = 9
			End If
		End If
	End Sub

End Class
