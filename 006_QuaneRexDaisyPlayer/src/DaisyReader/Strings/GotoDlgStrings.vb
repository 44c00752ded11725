' Default warning for empty or non-numeric input, readable by field name through the base class.
Namespace DaisyReader.Strings
Public Class GotoDlgStrings
    Inherits StringContainer

    Public msg_not_a_number As String = "There is no text entered or the entered text cannot be converted to a number."

End Class
End Namespace
