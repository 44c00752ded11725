''' <summary>
''' Called by Pronto's plug-in loader. The calendar is created only when its localization file
''' exists; Calendar adds its own main-menu item and global key.
''' </summary>
Public Class Loader
    Public Shared Sub load()
        If System.IO.File.Exists(Pronto.Strings.Pathes.Localize(-1) & "\Calendar.xml") Then
            Dim frm As New Calendar
        End If
    End Sub
End Class
