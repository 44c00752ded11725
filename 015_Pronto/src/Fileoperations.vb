''' <summary>
''' Reads the available translation into the memory and supplies text to the caller
''' </summary>
''' <remarks></remarks>
Friend Class clsLocalTexts
    Private al As New ArrayList
    Private textFileName As String = ""
    ''' <summary>
    ''' Loads the texts from the given file
    ''' </summary>
    ''' <param name="FullName">to the file containing texts for the current language</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal FullName As String)
        ' An empty name yields an instance with no texts and no save handler.
        If FullName <> "" Then
            read_file(FullName)
            textFileName = FullName
            AddHandler AppManager.On_FileSaved, AddressOf OnFileSaved
        End If
    End Sub

    Private Sub OnFileSaved(ByVal Filename As String)
        ' Reloads the texts when the same file is saved, compared case-insensitively.
        If Filename.ToLower = textFileName.ToLower Then
            al.Clear()
            read_file(textFileName)
        End If
    End Sub

    ''' <summary>
    ''' Returns the spell for a given character.
    ''' </summary>
    ''' <param name="orig">The character requested</param>
    ''' <returns></returns>
    ''' <remarks>Returns the spell characteristics for a character if available and the character itself if not</remarks>
    Function get_spell(ByVal orig As Char) As String
        ' Lookup order: the character itself, then "#" and its code, e.g. "#233" for "é", then
        ' the character unchanged.
        Dim s As String = find_text(orig.ToString)
        If s Is Nothing Then s = find_text("#" & AscW(orig).ToString)
        If s Is Nothing Then s = orig.ToString()
        Return s
    End Function

    ''' <summary>
    ''' Returns the text for term
    ''' </summary>
    ''' <param name="ref">Key to the text, which is assumed to be available</param>
    ''' <param name="def_txt">Returned if no text is available for the key</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function get_text(ByVal ref As String, ByVal def_txt As String) As String
        Dim s As String = find_text(ref)
        If s Is Nothing Then
            ' A missing key is logged with the key as message, not shown to the user.
            Globals.err_file.write(ref, False)
            s = def_txt
        End If
        Return s
    End Function

    ''' <summary>
    ''' Returns the list of comma or colon separated texts 
    ''' </summary>
    ''' <param name="ref">Key to the text</param>
    ''' <param name="quiet">Message that the key is not found in the translation list is suppressed if True</param>
    ''' <returns>a list</returns>
    ''' <remarks></remarks>
    Function get_list(ByVal ref As String, Optional ByVal quiet As Boolean = False) As System.Collections.ArrayList
        Dim arrl As New ArrayList
        Dim start_pos As Integer

        Dim s As String = find_text(ref)
        start_pos = 0
        If s Is Nothing Then
            If Not quiet Then
                Globals.err_file.write(ref, False)
            End If
            Return arrl
        End If
        ' Comma and colon both separate items. Example: "a,b:c" gives a, b, c; "a,,b" gives a,
        ' "", b; a trailing separator adds no empty item, so "a," gives only a.
        While start_pos < s.Length
            Dim end_pos As Integer = s.IndexOfAny(",:".ToCharArray, start_pos)
            If end_pos < 0 Then
                end_pos = s.Length
            End If
            arrl.Add(s.Substring(start_pos, end_pos - start_pos))
            start_pos = end_pos + 1
        End While
        Return arrl
    End Function

    ''' <summary>
    ''' for test purposes only
    ''' </summary>
    ''' <returns>All keys and related texts</returns>
    ''' <remarks></remarks>
    Function get_array() As ArrayList
        Return al
    End Function

    ''' <summary>
    ''' Find a term and return the associated text
    ''' </summary>
    ''' <param name="ref">key to be looked for</param>
    ''' <returns>Text related to the key</returns>
    ''' <remarks></remarks>
    Function find_text(ByVal ref As String) As String
        ' Linear search, case-sensitive; for keys that occur more than once, the first line in
        ' the file wins.
        For Each Item In al
            Dim tls As TEXT_LIST_STRUCT
            tls = Item
            If String.Compare(ref, tls.ref, False) = 0 Then
                Return tls.text
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Add a key and related text as found in the translation list
    ''' </summary>
    ''' <param name="ref">Key to text</param>
    ''' <param name="text">Text related to the key</param>
    ''' <returns>done: 0</returns>
    ''' <remarks></remarks>
    Private Function add_item(ByVal ref As String, ByVal text As String) As Integer
        Dim tls As TEXT_LIST_STRUCT
        tls.ref = ref
        tls.text = text
        al.Add(tls)
        Return 0
    End Function

    ''' <summary>
    ''' Read the translation list from the given file
    ''' </summary>
    ''' <param name="FullName">Name of the translation list</param>
    ''' <returns>Number of lines read</returns>
    ''' <remarks>Keys and related texts are in the form key=text, one pair per line. 
    ''' The text ends at a | character.</remarks>
    Private Function read_file(ByVal FullName As String) As Integer
        Dim cnt As Integer = 0
        If Not IO.File.Exists(FullName) Then
            Globals.err_file.write(FullName & " not found", True)
            Return cnt
        End If
        Try
            ' Read in the system's default ANSI code page, not as UTF-8.
            Dim sr As New System.IO.StreamReader(FullName, System.Text.Encoding.Default)
            Dim s As String = sr.ReadLine
            While Not s Is Nothing
                Dim tls As TEXT_LIST_STRUCT
                Dim pos As Integer
                If s.Length > 0 Then
                    ' The search starts at index 1, so a key may itself begin with "=". Lines
                    ' that are empty or lack a later "=" are ignored.
                    pos = s.IndexOf("=", 1)
                Else
                    pos = -1
                End If
                If pos >= 0 Then
                    tls.ref = s.Substring(0, pos)
                    If (pos + 1) < s.Length Then
                        tls.text = s.Substring(pos + 1)
                    Else
                        tls.text = ""
                    End If
                    Dim i As Integer = 0
                    ' The text is cut at a "|" that is not followed by another "|". Examples:
                    ' "Save file|note" gives "Save file"; "a||b" gives "a|"; "a|||b" gives
                    ' "a||".
                    While True
                        i = tls.text.IndexOf("|", i)
                        If i < 0 Then
                            Exit While
                        End If
                        If i < (tls.text.Length - 1) AndAlso tls.text(i + 1) = "|"c Then
                            ' another | follows: continue with the next one
                        Else
                            tls.text = tls.text.Substring(0, i)
                            Exit While
                        End If
                        i = i + 1
                    End While
                    add_item(tls.ref, tls.text)
                    cnt = cnt + 1
                End If
                s = sr.ReadLine
            End While
            sr.Close()
        Catch ex As Exception
            ' A read error shows a message box and keeps the texts read before the error.
            MessageBox.Show("The file '" & FullName & "' could not be read: " & ex.Message, "Warning!")
        End Try
        Return cnt
    End Function

    ''' <summary>
    ''' Must be called when the instance is discarded, otherwise later saves still reload its
    ''' texts.
    ''' </summary>
    Friend Sub RemoveHandlers()
        RemoveHandler AppManager.On_FileSaved, AddressOf OnFileSaved
    End Sub
End Class

Friend Class clsErrorFile

    Private errorFileName As String
    Friend Messages As String = ""
    Public Sub New(ByVal FName As String)
        errorFileName = FName
    End Sub

    Public Sub write(ByVal text As String, ByVal IsUserMessage As Boolean)

        ' Only user messages are collected, and only until the buffer reaches 1000 characters;
        ' the last one added may go past that.
        If IsUserMessage AndAlso Messages.Length < 1000 Then
            Messages = Messages & text & " "
        End If

        ' Appends to the file; errors from opening or writing it are not caught here and reach
        ' the caller.
        Dim sw As New System.IO.StreamWriter(errorFileName, True)

        Dim d As Date = DateTime.GetLocalTime
        ' 24-hour local timestamp, e.g. "2001-02-03 14:05:06".
        Dim s As String = d.ToString("yyyy-MM-dd HH:mm:ss")

        s = s & " " & text & ControlChars.NewLine
        sw.Write(s.ToCharArray)
        sw.Close()
    End Sub
End Class

Friend Class clsLogFile
    Private logFileName As String
    Public Sub New(ByVal FName As String)
        logFileName = FName
    End Sub

    Public Sub write(ByVal msg As String)
        ' Empty or Nothing messages write nothing, not even a timestamp.
        If String.IsNullOrEmpty(msg) Then Return
        Try
            Dim fs As New System.IO.FileStream(logFileName, IO.FileMode.Append)
            Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)

            Dim tid As Integer = Threading.Thread.CurrentThread.ManagedThreadId
            Dim d As Date = DateTime.GetLocalTime
            Dim s As String = DateTime.Date2Str(d) & " " & DateTime.Time2HMSStr(d)
            ' Thread id in hexadecimal, e.g. 26 is written as "(1A)", so entries from
            ' different threads can be told apart.
            s = s & " (" & Hex(tid) & ")"
            s = s & " " & msg & ControlChars.NewLine
            sw.Write(s.ToCharArray)
            sw.Close()
            fs.Close()
        Catch ex As Exception
            ' continue silently 
        End Try
    End Sub

End Class
