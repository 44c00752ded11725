' MasterVolume reads and writes ProntoLib.Audio.MasterVolume directly, with no caching and no
' range check in this class.
Option Strict Off
Option Explicit On

Imports System.Reflection.Assembly
Imports VB = Microsoft.VisualBasic
Namespace ProntoLib2
Public Class Utilities
	Public Shared Property MasterVolume() As Integer
		Get
			Return ProntoLib.Audio.MasterVolume
		End Get
		Set(ByVal Value As Integer)
			ProntoLib.Audio.MasterVolume = Value
		End Set
	End Property
End Class
End Namespace
