''' <summary>
''' Holds search and replace options plus the resulting DialogResult; init clears the text and
''' flags, BrlTrans and result.
''' </summary>
Friend Class clsDlgSearchData
    Public SearchFor As String
    Public capitals As Boolean
    Public word As Boolean
    Public back As Boolean
    Public Replace As Boolean
    Public ReplaceWith As String
    Public result As DialogResult
    Public RichEd As RichEdit
    Public BrlTrans As BrailleCoding.BrailleCodeObject

    Public Sub New()
        init()
    End Sub

    ''' <summary>
    ''' RichEd is not touched, so a reset keeps the editor reference.
    ''' </summary>
    Public Sub init()
        SearchFor = ""
        capitals = False
        word = False
        back = False
        Me.Replace = False
        ReplaceWith = ""
        BrlTrans = Nothing
        result = DialogResult.None
    End Sub
End Class
