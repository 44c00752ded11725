' Starts the player application only when MediaPlayer.xml exists in the localization folder.
Imports System.IO

Public Class Loader
    Public Shared Sub load()
        If File.Exists(Pronto.Strings.Pathes.Localize(-1) + "\" + "MediaPlayer.xml") = False Then
        Else

            Dim oApp As New Mp3Player.Mp3App

        End If
    End Sub
End Class
