' Speaker caches an on/off flag and writes its inverse to ProntoLib.Audio.Mute, so the initial
' True has no effect there until Speaker is first set.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class Codec

	Private _Speaker As Boolean = True
	Public Property Speaker() As Boolean
		Get
			Return _Speaker
		End Get
		Set(ByVal value As Boolean)
			_Speaker = value
			ProntoLib.Audio.Mute = Not _Speaker
		End Set
	End Property
	Public Sub Dispose()

	End Sub

End Class
End Namespace
