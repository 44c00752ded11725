'###########################################################################################
Class clsDlgSaveOrNew_data

    ''' <summary>
    ''' Every init call resets ext_info to an empty string.
    ''' </summary>
    Public path, fname, ext_info As String
    Public filetype As clsEditorFileType
    Public result As DialogResult
    Public brfSettings As BrailleCoding.BRFparameters
    Public lcid As Integer
    ''' <summary>
    ''' init never sets TypeNewFile, so it stays False unless a caller changes it.
    ''' </summary>
    Public TypeNewFile As Boolean

    Public Sub New()
        ' The default path is a single backslash, which Show turns into an empty path box.
        init("\", "", New clsEditorFileType, BrailleCoding.BrailleServices.ContentLCID)
    End Sub
    '#########################################################################################
    Public Sub init( _
      ByVal path As String _
      , ByVal fname As String _
      , ByVal filetype As clsEditorFileType _
      , ByVal lcid As Integer _
    )

        With Me
            .path = path
            .fname = fname
            .filetype = filetype
            .ext_info = ""
            .lcid = lcid
        End With
    End Sub
End Class
