''' <summary>
''' Builds a ProntoTranslatorForm only if Translator.xml exists under
''' Pronto.Strings.Pathes.Localize(-1).
''' </summary>
Public Class Loader
    Public Shared Sub load()
        If System.IO.File.Exists(Pronto.Strings.Pathes.Localize(-1) & "\Translator.xml") Then
            Dim translator As New ProntoTranslatorForm
        End If
    End Sub
End Class
