' Exposes ProntoLib.Mp3PlayerEx here and passes the technology string straight to the base
' constructor.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class Mp3playerEx
    Inherits ProntoLib.Mp3PlayerEx

    Public Sub New(ByVal technology As String)
        MyBase.New(technology)
    End Sub
End Class
End Namespace
