' Creates a DaisyApp only when DaisyReader.xml exists in the localized shared folder. Otherwise
' load does nothing.
#If PocketPC Then
Imports Microsoft.WindowsCE.Forms
#End If
Imports Pronto.Strings
Imports QuaneRexDaisyPlayer.DaisyReader

Public Class Loader
    Public Shared Sub load()
        If System.IO.File.Exists(Pathes.Localize(RUN.SHARED) + "\DaisyReader.xml") Then
            Dim app As New DaisyApp
        End If
    End Sub
End Class
