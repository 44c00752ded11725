''' <summary>
''' Carries the state of one open document: its text box, path, file type, save and close flags,
''' timestamps and BRF settings. The cursor position is not stored here but is read and written
''' through the text box. It can be saved and restored as a parameter string such as cursor:42.
''' </summary>
Class clsFParam
    Public textbox As clsRichEdit_SR
    Public fullname As String
    Public filetype As clsEditorFileType
    Public forceSaveAs As Boolean
    Public closeAfterSaveAs As Boolean
    Public TempFileName As String = ""
    Public Read_Only As Boolean
    Public CreationDate As System.DateTime
    Public LastWriteTime As System.DateTime
    Public Cookie As Object
    Public ForbidChanges As Boolean = False

    Public HideSaveFunction As Boolean = False
    Public HideCloseFunction As Boolean = False

    Public opened As Boolean
    Public language As Integer

    Public BRFsettings As BrailleCoding.BRFparameters

    Public Function GetParameterString() As String
        Dim result As String = ""
        result &= "cursor:" & curpos.ToString & " "
        Return result
    End Function
    Public Sub ReadParameterString(ByVal parstr As String)
        curpos = getParamInt(parstr, "cursor", 0)
    End Sub
    ''' <summary>
    ''' Reads the integer after the first occurrence of the name followed by a colon. Example:
    ''' cursor:42 gives 42, while a string without cursor: gives defaultval.
    ''' </summary>
    Private Function getParamInt(ByVal parstr As String, ByVal name As String, Optional ByVal defaultval As Integer = 0) As Integer
        name &= ":"
        Dim i = parstr.IndexOf(name)
        If i >= 0 Then
            Return Strings.read_int(parstr, i + name.Length)
        End If
        Return defaultval
    End Function

    Public Property curpos() As Integer
        Get
            Return textbox.cursor
        End Get
        Set(ByVal value As Integer)
            textbox.cursor = value
        End Set
    End Property
    Public Sub New(ByVal tb As clsRichEdit_SR)
        textbox = tb
        fullname = ""
        filetype = New clsEditorFileType
        closeAfterSaveAs = False
        forceSaveAs = False
        Read_Only = False
        CreationDate = Date.Now
        LastWriteTime = CreationDate
        opened = True
        ' Must run after textbox is assigned, since curpos writes through it.
        curpos = 0
    End Sub

End Class
