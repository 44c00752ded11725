''' <summary>
''' Controls and layout come from InitializeComponent in the designer partial.
''' </summary>
Public Class PrintText

End Class
