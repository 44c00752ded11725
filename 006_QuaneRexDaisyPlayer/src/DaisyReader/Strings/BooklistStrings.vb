' Default no-books message, a public field the base class looks up by name.
Namespace DaisyReader.Strings
Public Class BooklistStrings
    Inherits StringContainer

    Public msg_no_books As String = "No book available"

End Class
End Namespace
