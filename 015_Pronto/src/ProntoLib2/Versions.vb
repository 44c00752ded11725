Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class Versions
	''' <summary>
	''' Always returns "not available" whatever FileName is, so every caller sees the documented
	''' failure value.
	''' </summary>
	Public Function GetFileVersion(ByVal FileName As String) As String
		'Retrieves the version number of a file
		'INPUT:		DirAndFileName
		'			So called RAW-FileName (including the directory)
		'			incl.: ..PathDigger/PD.exe
		'RETURNS:	the FileVersion-Resource
		'NOTE:		if the value cannot be retrieved or doesn't exist, then
		'			"not available" will returned.
		'~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
		Return "not available" 'untill we are able to do this with PF3
	End Function
End Class
End Namespace
