' Opens the visual LCD settings window held by the global Pronto menu.
Namespace Applications
Public Class MainMenu

    Public Shared Sub ShowDialog_VisualLCD()
        Globals.ProntoMenu.VisualLCDSettings.Show()
    End Sub

End Class
End Namespace
