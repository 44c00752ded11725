' Default direction labels and empty-text warning, public fields the base class reads by name.
Namespace DaisyReader.Strings
Public Class FindDlgStrings
    Inherits StringContainer

    Public msg_forward As String = "Forward"
    Public msg_backword As String = "Backword"
    Public msg_no_text As String = "There is no text entered in the textbox."

End Class
End Namespace
