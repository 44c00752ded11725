''' <summary>
''' Maps editor documents to file types through a fixed table of filetypeDetail rows, with each
''' instance wrapping one row and answering questions about it. A file's type comes from its
''' extension first. When no row claims the extension, the file's bytes are read for a UTF-16 byte
''' order mark or valid UTF-8. The same table fills the file-type list box, filtered by braille
''' compatibility and writability. The conversion operators let instances and enEditorFileType
''' values stand in for each other.
''' </summary>
Class clsEditorFileType
    ''' <summary>
    ''' Sniffs a file's encoding byte by byte, starting from AnsiText, which is also the result for
    ''' a missing file or a read error. A busy sound plays for the whole scan.
    ''' </summary>
    Private Shared Function get_file_coding(ByVal fname As String) As enEditorFileType
        Dim reader As System.IO.BinaryReader = Nothing
        Dim mystream As System.IO.FileStream = Nothing
        get_file_coding = enEditorFileType.AnsiText
        Audio.BusyBeep_Start(System.Threading.ThreadPriority.Highest, "Progress.wav", False)
        Try
            If System.IO.File.Exists(fname) Then
                mystream = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
                reader = New System.IO.BinaryReader(mystream)

                Dim cur As Integer
                Dim prev As Integer
                Dim bytescount As Integer
                Dim isUTF8 As Boolean = True
                Dim isMultiByte As Boolean = False
                Dim missingBytesInSequence As Integer = 0

                bytescount = 0
                cur = 0
                prev = 0
                ' Loops until the end of the file, a UTF-16 byte order mark, or a byte that breaks
                ' UTF-8.
                Do While bytescount < mystream.Length
                    prev = cur
                    cur = mystream.ReadByte()
                    bytescount += 1

                    ' Only the first two bytes are checked for a byte order mark: FF FE means
                    ' little-endian UTF-16 and FE FF means big-endian.
                    If bytescount = 2 Then
                        If prev = 255 And cur = 254 Then
                            get_file_coding = enEditorFileType.UnicodeText
                            Exit Do
                        ElseIf prev = 254 And cur = 255 Then
                            get_file_coding = enEditorFileType.UnicodeText_BigEndian
                            Exit Do
                        End If
                    End If

                    ' missingBytesInSequence counts the continuation bytes still owed by the last
                    ' lead byte. Example: C3 A9 sets it to 1 at C3 (C3 And E0 = C0), then A9 (A9
                    ' And C0 = 80) brings it back to 0, so the file stays UTF-8 and multibyte. E9
                    ' 20 fails: E9 expects two continuations, but 20 is not one, so the else
                    ' branch runs.
                    If (cur < &H80) AndAlso (missingBytesInSequence = 0) Then
                        ' one byte utf8 character
                    ElseIf ((cur And &HC0) = &H80) AndAlso (missingBytesInSequence > 0) Then
                        ' additional byte utf8 character
                        missingBytesInSequence -= 1
                    ElseIf ((cur And &HE0) = &HC0) AndAlso (missingBytesInSequence = 0) Then
                        ' begining of two bytes utf8 character
                        missingBytesInSequence = 1
                        isMultiByte = True
                    ElseIf ((cur And &HF0) = &HE0) AndAlso (missingBytesInSequence = 0) Then
                        ' begining of three bytes utf8 character
                        missingBytesInSequence = 2
                        isMultiByte = True
                    ElseIf ((cur And &HF8) = &HF0) AndAlso (missingBytesInSequence = 0) Then
                        ' being of four bytes utf8 character
                        missingBytesInSequence = 3
                        isMultiByte = True
                    Else
                        ' not utf8
                        isUTF8 = False
                    End If
                    ' Not exiting before the second byte lets a leading FF, which is itself
                    ' invalid UTF-8, still reach the byte order mark check.
                    If (bytescount >= 2) And (Not isUTF8) Then
                        Exit Do
                    End If
                Loop
                ' A valid byte stream becomes UTF8 only if it held at least one multibyte
                ' character. Pure 7-bit text stays AnsiText, and a byte order mark result is kept.
                If isUTF8 Then
                    If get_file_coding = enEditorFileType.AnsiText Then
                        If isMultiByte Then
                            get_file_coding = enEditorFileType.UTF8
                        End If
                    End If
                End If
                reader.Close()
                mystream.Close()
            End If
        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            If mystream IsNot Nothing Then mystream.Close()
        End Try
        Audio.BusyBeep_Stop(False)
    End Function

    ''' <summary>
    '''  type of file in com filter list
    ''' </summary>
    ''' <remarks></remarks>
    Private Class filetypeDetail
        ''' <summary>
        ''' One row of the file-type table. name is the display string shown in the list box and
        ''' matched by the name constructor, ext is the extension used for saving, and allowedExts
        ''' lists the comma-separated extensions that identify the type by file name.
        ''' </summary>
        Friend filetype As enEditorFileType
        Friend isBraille As Boolean
        Friend name As String
        Friend ext As String
        Friend allowedExts As String
        ''' <summary>
        ''' Read-only types are left out of the list built by SetupItems.
        ''' </summary>
        Friend [readOnly] As Boolean

        Friend Sub New(ByVal ft As enEditorFileType, ByVal isBraille As Boolean, ByVal name As String, ByVal ext As String, ByVal allowedExts As String, ByVal [readOnly] As Boolean)
            Me.filetype = ft
            Me.isBraille = isBraille
            Me.name = name
            Me.ext = ext
            Me.allowedExts = allowedExts
            Me.[readOnly] = [readOnly]
        End Sub

        Public Function IsAllowed(ByVal lcid As Integer) As Boolean
            ' Both branches return True, so lcid filters nothing.
            If isBraille Then
                Return True
            Else
                Return True
            End If
        End Function

        Public Function IsCompatible(ByVal existingType As clsEditorFileType.filetypeDetail) As Boolean
            If (existingType Is Nothing) Then Return True ' nothing to be compatible to..., so everything will be compatible...
            ' Two rows are compatible when both or neither are braille types.
            Return Not (existingType.isBraille Xor isBraille)
        End Function

        Public Function AllowedExt(ByVal ext As String) As Boolean
            Dim lower = ext.ToLower
            ' Entries are compared exactly, without trimming or lowercasing. An empty allowedExts
            ' splits into one empty entry, so it matches only an empty extension.
            For Each e In allowedExts.Split(","c)
                If lower = e Then Return True
            Next
            Return False
        End Function
        Public Overrides Function ToString() As String
            Return name
        End Function

    End Class

    Private Enum enFileCoding
        _ANSI = 0
        _UNICODE = 1
    End Enum

    Public Shared Function AllowedExtensions() As String
        Dim result As String

        ' Example: with Extensions left at dic and EditLocalize off, the result ends in ppsx,dic.
        result = "rtf,txt,brf,brl,doc,docx,ppt,pptx,pps,ppsx"
        If EditorSettings.Extensions <> "" Then
            result = result & "," & EditorSettings.Extensions
        End If
        If Config.EditLocalize Then
            result &= ",xml"
        End If
        Return result
    End Function
    Public Shared Function FileSearchPattern() As String
        Dim result As String = ""
        ' Empty entries are skipped, so a stray comma yields no bare *. pattern. Each kept entry
        ' becomes ,*.ext and the first comma is cut below, giving for example *.rtf,*.txt.
        For Each s In AllowedExtensions.Split(","c)
            If s <> "" Then
                result &= ",*." & s
            End If
        Next
        If result.StartsWith(",") Then result = result.Substring(1)
        Return result
    End Function

    ''' <summary>
    ''' Order matters, because typeFromFilename and the enum constructor take the first matching row
    ''' and SetupItems lists rows in this order. The text rows list no extensions, so they never
    ''' match by file name and their types come from content sniffing.
    ''' </summary>
    Private Shared details() As filetypeDetail = { _
        New filetypeDetail(enEditorFileType.RTF, False, Editor.str.FileTypeRTF, "rtf", "rtf,pwd", False), _
        New filetypeDetail(enEditorFileType.AnsiText, False, Editor.str.FileTypeATXT, "txt", "", False), _
        New filetypeDetail(enEditorFileType.UnicodeText, False, Editor.str.FileTypeUTXT, "txt", "", False), _
        New filetypeDetail(enEditorFileType.UnicodeText_BigEndian, False, Editor.str.FileTypeUTF16BE, "txt", "", False), _
        New filetypeDetail(enEditorFileType.UTF8, False, Editor.str.FileTypeUTF8, "txt", "", False), _
        New filetypeDetail(enEditorFileType.BRF, True, Editor.str.FileTypeBRF, "brf", Editor.str.BRF_Extensions, False), _
        New filetypeDetail(enEditorFileType.BRU, True, Editor.str.FileTypeBRU, "bru", "bru", False), _
        New filetypeDetail(enEditorFileType.Doc, False, Editor.str.FileTypeDoc, "doc", "doc", True), _
        New filetypeDetail(enEditorFileType.Docx, False, Editor.str.FileTypeDocx, "docx", "docx", True), _
        New filetypeDetail(enEditorFileType.ppt, False, Editor.str.FileTypePPT, "ppt", "ppt", True), _
        New filetypeDetail(enEditorFileType.pptx, False, Editor.str.FileTypePPTX, "pptx", "pptx", True), _
        New filetypeDetail(enEditorFileType.pps, False, Editor.str.FileTypePPS, "pps", "pps", True), _
        New filetypeDetail(enEditorFileType.ppsx, False, Editor.str.FileTypePPSX, "ppsx", "ppsx", True) _
        }

    ''' <summary>
    ''' The row this instance stands for. It stays Nothing when a constructor finds no match, and
    ''' members reading it then throw a NullReferenceException.
    ''' </summary>
    Private typeDetail As filetypeDetail

    ''' <summary>
    ''' generates a type-object from the name of a file type
    ''' </summary>
    ''' <param name="name">the name of the file type</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal name As String)
        For Each d In details
            ' Compares against the localized display names, so the name must be one produced by a
            ' row's ToString, as EditorSettings stores it.
            If d.name = name Then
                Me.typeDetail = d
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' generates a type-object from a type constant
    ''' </summary>
    ''' <param name="ft">the file type</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ft As enEditorFileType)
        For Each d In details
            If d.filetype = ft Then
                Me.typeDetail = d
                Exit For
            End If
        Next
    End Sub
    Public Sub New()
        ' Calls this class's shared DefaultFileType, which gives BRF or RTF.
        Dim df = DefaultFileType()
        For Each d In details
            If d.filetype = df Then
                Me.typeDetail = d
                Exit For
            End If
        Next
    End Sub
    Public ReadOnly Property ext() As String
        Get
            ' Includes the leading dot, for example .rtf, and all four text rows give .txt.
            Return "." & typeDetail.ext
        End Get
    End Property
    Public Shared Function typeFromFilename(ByVal fn As String) As enEditorFileType
        Dim ext = Strings.Pathes.get_ext(fn)
        ' The dot is stripped so the extension can be compared with the bare table entries.
        If Not String.IsNullOrEmpty(ext) AndAlso ext(0) = "."c Then
            ext = ext.Substring(1)
        End If
        Dim t As filetypeDetail = Nothing
        ext = ext.ToLower
        For Each d In details
            If d.AllowedExt(ext) Then
                t = d : Exit For
            End If
        Next
        ' Unknown extensions and files without one fall back to sniffing. Example: report.Docx
        ' gives docx and the Docx row, while notes.log, listed by no row, is typed from its bytes.
        If t Is Nothing OrElse ext = "" Then
            Return get_file_coding(fn)
        End If
        Return t.filetype
    End Function

    ''' <summary>
    ''' Fills the list box with the writable types a document may be saved as. A new file is offered
    ''' every such type; otherwise only types matching the current type's braille or print nature
    ''' are offered. The row of the current type is selected, but a read-only current type such as
    ''' Doc is not listed, which leaves nothing selected.
    ''' </summary>
    Public Sub SetupItems(ByRef lb As Controls.ListBox, ByVal newFile As Boolean, ByVal lcid As Integer)
        ' BeginUpdate and EndUpdate suppress redrawing while the items are rebuilt.
        lb.BeginUpdate()
        lb.Items.Clear()
        For Each detail In details
            If detail.IsAllowed(lcid) Then
                If (newFile OrElse Me.typeDetail.IsCompatible(detail)) Then
                    If Not detail.[readOnly] Then
                        ' The row itself is the item: its ToString supplies the shown text, and
                        ' TypeFromSelected casts it back.
                        lb.Items.Add(detail)
                        If detail.name = Me.typeDetail.name Then
                            Try
                                lb.SelectedIndex = lb.Items.Count - 1
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            End If
        Next
        lb.EndUpdate()
    End Sub
    Public Shared Function TypeFromSelected(ByRef lb As Controls.ListBox, ByVal lcid As Integer) As enEditorFileType
        ' lcid is not used. With nothing selected, as after listing a read-only current type, the
        ' default type is returned.
        If lb.SelectedItem IsNot Nothing Then
            Return CType(lb.SelectedItem, filetypeDetail).filetype
        Else
            Return DefaultFileType()
        End If
    End Function
    Public Overrides Function ToString() As String
        Return typeDetail.name
    End Function
    Public Function IsRTF() As Boolean
        Return typeDetail.filetype = enEditorFileType.RTF
    End Function
    Public Function IsANSI() As Boolean
        Return typeDetail.filetype = enEditorFileType.AnsiText
    End Function
    Public Function IsUnicode() As Boolean
        ' True for every type except AnsiText and RTF, including the braille and Office types.
        Return Not (typeDetail.filetype = enEditorFileType.AnsiText OrElse _
            typeDetail.filetype = enEditorFileType.RTF)
    End Function
    Public Function IsUnicodeBigEndian() As Boolean
        Return (typeDetail.filetype = enEditorFileType.UnicodeText_BigEndian)
    End Function
    Public Function IsUTF8() As Boolean
        Return typeDetail.filetype = enEditorFileType.UTF8
    End Function
    Public ReadOnly Property IsBraille() As Boolean
        Get
            Return typeDetail.isBraille
        End Get
    End Property
    Public ReadOnly Property isReadOnly() As Boolean
        Get
            Return typeDetail.[readOnly]
        End Get
    End Property
    ''' <summary>
    ''' Widening conversions in both directions let enEditorFileType values and instances be used
    ''' interchangeably. Converting from the enum builds a new instance through the table lookup.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal ft As enEditorFileType) As clsEditorFileType
        Return New clsEditorFileType(ft)
    End Operator
    Public Shared Widening Operator CType(ByVal ft As clsEditorFileType) As enEditorFileType
        Return ft.typeDetail.filetype
    End Operator
    ''' <summary>
    ''' Equality is defined only against enum values and compares the wrapped row's filetype.
    ''' </summary>
    Public Shared Operator =(ByVal eft As clsEditorFileType, ByVal ft As enEditorFileType) As Boolean
        Return eft.typeDetail.filetype = ft
    End Operator
    Public Shared Operator <>(ByVal eft As clsEditorFileType, ByVal ft As enEditorFileType) As Boolean
        Return eft.typeDetail.filetype <> ft
    End Operator
    Public Shared Function DefaultFileType() As enEditorFileType
        ' Finds the general braille coding for writing in the current content language.
        Dim ci = BrailleCoding.BrailleServices.FindGeneralDefault(BrailleCoding.enBraillePurposes.forWriting, BrailleCoding.BrailleServices.ContentLCID, Nothing, BrailleCoding.enBrailleContext.NormalContext, BrailleCoding.enTranslationDirection.dontCare)
        ' BRF becomes the default only in the conversational UI style, when that coding is in a
        ' braille context and supports BRF; every other case gives RTF.
        If Config.UI_Style = Config.enUI_Style.conversational AndAlso ci.Context = BrailleCoding.enContext.braille AndAlso ci.SupportsBRF() Then
            Return enEditorFileType.BRF
        Else
            Return enEditorFileType.RTF
        End If
    End Function
End Class
