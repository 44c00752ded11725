''' <summary>
''' Holds editor preferences as shared fields, and save persists Editor.settings to Editor.xml
''' through FormReader.WriteUserData. The default file type is kept as its display name in
''' _DefaultFileType and is rebuilt into a new clsEditorFileType on every read.
''' </summary>
Class EditorSettings
    Public Shared BrlShowWholeWords As Boolean = False

    Public Shared BrlShowFormattingChars As Boolean = True

    Public Shared BrlShowDuringContReading As Boolean = True

    Public Shared TypeContracted As Boolean = False

    Public Shared ReadContracted As Boolean = False

    Public Shared Translator As String = ""

    Public Shared InputMode As Integer = 0

    Public Shared ProtectFilesOpenedViaFileManager As Boolean = True

    Public Shared FilePath As String = Editor.DefaultEditPath

    Public Shared FilePath_SuspendBackup As String = Strings.Pathes.Temp & "\" & Editor.str.EditFoldername & "\"

    Public Shared _DefaultFileType As String = Nothing

    Public Shared Property DefaultFileType() As clsEditorFileType
        Get
            ' An unset name falls back to clsEditorFileType's own default, which is BRF or RTF.
            If (_DefaultFileType Is Nothing OrElse _DefaultFileType = "") Then
                Return New clsEditorFileType
            Else
                Return New clsEditorFileType(_DefaultFileType)
            End If
        End Get
        Set(ByVal value As clsEditorFileType)
            ' Stores the type's display name, which the name constructor can look up again.
            _DefaultFileType = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated extensions appended to the list from clsEditorFileType.AllowedExtensions.
    ''' </summary>
    Public Shared Extensions As String = "dic"

    Public Shared DlgOpenFileSearchPattern As String = "*.rtf"

    Public Shared UseSoftLineBreaks As Boolean = False

    Public Shared SoftLineBreakPosition As Integer = 80

    Public DefaultFontName As String = "Courier New"
    Public DefaultFontSize As Integer = 12

    Friend Shared Sub save()
        Call FormReader.WriteUserData(Editor.settings, "Editor.xml", "")
    End Sub

End Class
