' Wraps ProntoLib.SoundPlayer by forwarding Play and Stop and turning its start and done events
' into OnPlayBegin and OnPlayComplete, while keeping a playing flag.
Namespace ProntoLib2
Public Class SoundPlayer
	Public Event OnPlayBegin()
	Public Event OnPlayComplete()
	Public Event OnPaused()
	Public Event OnResume()
	Public Event OnPlaybackProgress(ByVal ElapsedTime As Integer, ByVal MaxTime As Integer)

	Private WithEvents sp As New ProntoLib.SoundPlayer
	''' <summary>
	''' Only the sp event handlers change this flag, so it stays False after Play until
	''' PlaybackStart arrives, and stays True after Stop until PlaybackDone arrives.
	''' </summary>
	Private _isPlaying As Boolean = False

	Public Sub Play(ByVal filename As String)
		sp.Play(filename, False)
	End Sub

	Public Sub [Stop]()
		sp.Stop()
	End Sub

	Public Function IsPlaying() As Boolean
		Return _isPlaying
	End Function

	Private Sub sp_PlaybackStart() Handles sp.PlaybackStart
		_isPlaying = True
		RaiseEvent OnPlayBegin()
	End Sub

	Private Sub sp_PlaybackDone() Handles sp.PlaybackDone
		_isPlaying = False
		RaiseEvent OnPlayComplete()
	End Sub

	Public Sub pause()
	End Sub

	Public Sub [Resume]()
		RaiseEvent OnResume()
	End Sub

	Public Property Volume As Integer
		Get
			Return 0
		End Get
		Set(ByVal Value As Integer)

		End Set
	End Property


End Class
End Namespace
