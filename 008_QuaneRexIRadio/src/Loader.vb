' Creates the radio form only when IRadio.xml exists in the Pathes.Localize folder.
Imports System.IO
Imports Pronto.Strings
Public Class Loader
    Public Shared Sub load()
        If File.Exists(Pathes.Localize + "\IRadio.xml") Then
            Dim frm_mk2 As FrmInternetRadio = New FrmInternetRadio()
        End If
    End Sub
End Class
