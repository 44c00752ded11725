Partial Friend Class ControlsSettings
    ''' <summary>
    ''' The internal placeholder names the default templates in init are built from (FormReader
    ''' replaces them; PlaceholderNames maps them to their display names).
    ''' </summary>
    Friend Class Placeholder
        Public Const _CONTENT_ As String = "_CONTENT_"
        Public Const _LABEL_ As String = "_LABEL_"
        Public Const _ACCELERATOR_ As String = "_ACCELERATOR_"
        Public Const _STATUS_ As String = "_STATUS_"
        Public Const _SHORTCUT_ As String = "_SHORTCUT_"
        Public Const _PATH_ As String = "_PATH_"
        Public Const _SIZE_ As String = "_SIZE_"
        Public Const _DATE_ As String = "_DATE_"
        Public Const _ELEMENTTYPE_ As String = "_ELEMENTTYPE_"
    End Class
End Class
