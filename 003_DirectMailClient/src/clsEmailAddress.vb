''' <summary>
''' Holds one address as a display name and email address pair.
''' </summary>
Public Class clsEmailAddress
    Public DisplayName As String
    Public EmailAddress As String
End Class
