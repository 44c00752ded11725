Imports System.Xml

''' <summary>
''' Wrapper for XML config files
''' </summary>
''' <remarks></remarks>
Friend Class clsXMLCfgFile
    Private NeedSave As Boolean
    Private ConfigFileName As String

    ''' <summary>
    ''' Shared by every caller: the same path always yields the same instance, so changes made
    ''' through one reference are seen by all until Flush.
    ''' </summary>
    Private Shared XMLFiles As New ArrayList  ' caches all open config files

    ' dictionary key: first the section, then the key, separated by ">"
    Private dict As New Dictionary(Of String, String)

    ''' <summary>
    ''' Called when an user logs of to clear config files cache
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub Flush()
        ' Drops the cached instances without saving them, so pending changes must be written
        ' with SaveConfigInfo first.
        XMLFiles.Clear()
    End Sub

    ''' <summary>
    ''' Returns an instance of an XML cfg file object for the localization file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetLocalizeXmlFile(ByVal Filename As String) As clsXMLCfgFile
        Dim FullName As String = Strings.Pathes.Localize(-1) & "\" & Filename
        GetLocalizeXmlFile = GetXmlFile(FullName)
    End Function

    ''' <summary>
    ''' Returns an instance of an XML cfg file object for the user configuration file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetUserXmlFile(ByVal Filename As String) As clsXMLCfgFile
        Dim FullName As String = Strings.Pathes.User & "\" & Filename
        GetUserXmlFile = GetXmlFile(FullName)
    End Function

    ''' <summary>
    ''' Returns an instance of an XML cfg file object. If this was once opened it is returned from the cache, otherwise it is opened
    ''' </summary>
    ''' <param name="Fullname">Fullname of the file to be opened</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetXmlFile(ByVal Fullname As String) As clsXMLCfgFile
        Dim resolved As String = ResolveFileName(Fullname)
        For Each xml As clsXMLCfgFile In XMLFiles
            ' Paths are compared case-insensitively, so "\Cfg\A.xml" and "\cfg\a.xml" share
            ' one instance.
            If xml.ConfigFileName.ToLower = resolved.ToLower Then Return xml
        Next
        Dim x As New clsXMLCfgFile
        ' The return code is not checked: an instance whose file could not be read is still
        ' cached and starts with the entries read before the error, if any.
        x.OpenConfigInfo(Fullname)
        XMLFiles.Add(x)
        Return x
    End Function

    ''' <summary>
    ''' Rebuilds the dictionary so that, in enumeration order, the new key follows the last
    ''' existing key of its section. SaveFile opens a new section element each time the section
    ''' changes between consecutive entries, so this keeps a section in one element. Example:
    ''' with "A&gt;x", "A&gt;y", "B&gt;z", inserting "A&gt;w" gives "A&gt;x", "A&gt;y",
    ''' "A&gt;w", "B&gt;z".
    ''' </summary>
    Private Sub Insert(ByVal key As String, ByVal value As String)
        Dim dictNew As New Dictionary(Of String, String)

        ' Includes the ">" so that section "Dev" does not match keys of section "Device".
        ' Example: "Display>Speed" gives "Display>".
        Dim sectext As String = key.Substring(0, key.IndexOf(">") + 1)
        Dim state As Integer = 0
        For Each kvp As KeyValuePair(Of String, String) In dict
            If state = 0 AndAlso kvp.Key.StartsWith(sectext) Then
                state = 1
            ElseIf state = 1 AndAlso Not kvp.Key.StartsWith(sectext) Then
                dictNew.Add(key, value)
                state = 2
            End If
            dictNew.Add(kvp.Key, kvp.Value)
        Next
        ' State 0 means the section is new and state 1 means its keys ran to the end, so in
        ' both cases the key is appended last.
        If state < 2 Then
            dictNew.Add(key, value)
        End If
        dict = dictNew
    End Sub

    ''' <summary>
    ''' Return the filename (usually this is the fullname)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function FileName() As String
        Return ConfigFileName
    End Function

    Private Shared Function ResolveFileName(ByVal FileName As String) As String
        ' file name may be absolute or relative to folder of binary
        If FileName.StartsWith("\") OrElse FileName.StartsWith(IO.Path.DirectorySeparatorChar) Then
            Return FileName
        Else
            Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase) & "\" & FileName
        End If
    End Function

    ''' <summary>
    ''' Opens the config file.
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpenConfigInfo(ByVal FileName As String) As Integer
        ConfigFileName = ResolveFileName(FileName)
        NeedSave = False

        ' create directory if necessary
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(ConfigFileName)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ConfigFileName))
            End If
            If Not IO.File.Exists(ConfigFileName) Then
                ' save empty file
                SaveFile(ConfigFileName)
            End If
        Catch ex As Exception
        End Try

        Try
            ReadFile(ConfigFileName)
        Catch ex As Exception
            Try
                Globals.err_file.write("XML-Error " & Err.Number.ToString & " when opening " & ConfigFileName, True)
            Catch exx As Exception
            End Try
            Return 1
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Layout: root element, then section elements at depth 1, key elements at depth 2 and the
    ''' value text at depth 3. A key with empty content has no text node and is not stored.
    ''' </summary>
    Private Function ReadFile(ByVal fname As String) As Integer
        Dim xmlFile As New XmlTextReader(IO.File.Open(fname, IO.FileMode.Open))
        xmlFile.WhitespaceHandling = WhitespaceHandling.All
        ' No external resources are resolved while reading.
        xmlFile.XmlResolver = Nothing

        dict.Clear()

        Dim Section As String = ""
        Dim Key As String = ""
        Try
            While xmlFile.Read
                If xmlFile.NodeType = XmlNodeType.Element And xmlFile.Depth = 1 Then
                    Section = xmlFile.Name
                ElseIf xmlFile.NodeType = XmlNodeType.Element And xmlFile.Depth = 2 Then
                    Key = xmlFile.Name
                ElseIf xmlFile.NodeType = XmlNodeType.Text And xmlFile.Depth = 3 Then

                    Try
                        dict.Add(Section & ">" & Key, xmlFile.Value)
                    Catch ex As Exception
                        ' The first occurrence of a duplicate key is kept; later ones are only
                        ' logged.
                        Globals.err_file.write("XML-Error in file '" & fname & "': ?double? item '" & Section & ">" & Key & "'?", False)
                    End Try

                End If
            End While
        Catch ex As Exception
            Globals.err_file.write("XML-Error in file '" & fname & "' msg: " & ex.Message & " stack; " & ex.StackTrace, False)
            xmlFile.Close()
            Throw
        End Try

        xmlFile.Close()
        Return 0

    End Function

    ''' <summary>
    ''' Write the config to file.
    ''' </summary>
    ''' <remarks></remarks>
    Sub SaveConfigInfo()
        ' An unchanged config is not rewritten, but a missing file is always recreated.
        If Not NeedSave AndAlso IO.File.Exists(ConfigFileName) Then Return
        If IO.File.Exists(ConfigFileName) Then
            Try
                IO.File.Delete(ConfigFileName)
            Catch ex As Exception
                ' If the old file cannot be deleted, nothing is written and NeedSave stays
                ' True, so a later call tries again.
                Return
            End Try
        End If
        SaveFile(ConfigFileName)
        NeedSave = False
        Return

    End Sub

    Private Function SaveFile(ByVal fname As String) As Integer
        ' Written as UTF-16; the file is overwritten if present.
        Dim xmlFile As New XmlTextWriter(fname, System.Text.Encoding.Unicode)
        Try
        xmlFile.IndentChar = " "c
        xmlFile.Indentation = 2
        xmlFile.Formatting = Formatting.Indented
        xmlFile.WriteStartDocument()
        xmlFile.WriteStartElement("configuration")

        Dim Section As String = ""
        For Each kvp As KeyValuePair(Of String, String) In dict
            Dim indx As Integer = kvp.Key.IndexOf(">"c)
            ' Entries without a separator or with a blank key are skipped because they cannot
            ' form valid elements.
            If indx < 0 Then Continue For
            Dim sec As String = kvp.Key.Substring(0, indx)
            Dim key As String = kvp.Key.Substring(indx + 1)
            If String.IsNullOrEmpty(key.Trim) Then Continue For

            If sec <> Section Then
                If Section <> "" Then
                    xmlFile.WriteEndElement()
                    Section = ""
                End If
                xmlFile.WriteStartElement(sec)
                Section = sec
            End If
            xmlFile.WriteElementString(key, kvp.Value)
        Next
        If Section <> "" Then
            xmlFile.WriteEndElement()
        End If

        xmlFile.WriteEndElement()
        Finally
        xmlFile.Close()
        End Try
    End Function

    ''' <summary>
    ''' Read the value from the dictionary.
    ''' </summary>
    ''' <param name="aKey">Get the value for the given key in the given section.</param>
    ''' <param name="aSection">Get the value from the given section.</param>
    ''' <param name="aDefault">Return this value if nothing is found.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetOrInitString(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As String) As String
        ' A blank key returns the default without storing it.
        If String.IsNullOrEmpty(aKey.Trim) Then Return aDefault

        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        Dim Value As String = ""
        If Not dict.TryGetValue(name, Value) Then
            Insert(name, aDefault)
            NeedSave = True
            Return aDefault
        Else
            Return Value
        End If
    End Function

    Function GetOrInitBool(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As Boolean) As Boolean
        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        Dim Value As String = ""
        If Not dict.TryGetValue(name, Value) Then
            NeedSave = True
            If aDefault = True Then
                Insert(name, "true")
            Else
                Insert(name, "false")
            End If
            Return aDefault
        Else
            ' Any stored text other than "true", compared case-insensitively, reads as False.
            Return (Value.ToLower = "true")
        End If
    End Function

    Function GetOrInitInt32(ByVal aSection As String, ByVal aKey As String, ByVal aDefault As Integer) As Integer
        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        Dim Value As String = ""
        If Not dict.TryGetValue(name, Value) Then
            Insert(name, aDefault.ToString)
            NeedSave = True
            Return aDefault
        Else
            Dim Value2 As Integer
            Try
                Value2 = Convert.ToInt32(Value)
            Catch ex As Exception
                ' An unparsable stored value yields 0, not aDefault, and is left unchanged in
                ' the file.
                Value2 = 0
            End Try
            Return Value2
        End If
    End Function

    ''' <summary>
    ''' Element names (of sections and keys) must not contain spaces or control characters and must contain only printable ASCII characters; other characters are replaced by an underscore.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Private Sub CheckElementName(ByRef name As String)
        Dim sb As New Text.StringBuilder
        Dim isChanged As Boolean = False
        For Each c As Char In name
            ' Anything up to and including space, and anything above "~", is replaced; ">" is
            ' printable, so the separator survives. Example: "My Section>Key" becomes
            ' "My_Section>Key".
            If c <= " "c OrElse c > "~"c Then
                sb.Append("_"c)
                isChanged = True
            Else
                sb.Append(c)
            End If
        Next
        If isChanged Then
            name = sb.ToString
        End If
    End Sub

    ''' <summary>
    ''' Read the value from the dictionary.
    ''' </summary>
    ''' <param name="aKey">Get the value for the given key in the given section.</param>
    ''' <param name="aSection">Get the value from the given section.</param>
    ''' <param name="aDefaultValue">Return this value if nothing is found.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetConfigInfoStr(ByVal aSection As String, ByVal aKey As String, ByVal aDefaultValue As String) As String
        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        Dim Value As String = ""
        If Not dict.TryGetValue(name, Value) Then
            Return aDefaultValue
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Writes the given value to the dictionary.
    ''' </summary>
    ''' <param name="aKey">Key for which the value should be written</param>
    ''' <param name="aSection">Section to which the value should be written</param>
    ''' <param name="aValue">Written to the dictionary</param>
    ''' <remarks>If both key name and value are empty string, the section is removed.</remarks>
    Sub WriteConfigInfo(ByVal aSection As String, ByVal aKey As String, ByVal aValue As String)
        ' An empty key together with an empty value removes the whole section instead of
        ' storing an entry.
        If aKey = "" AndAlso aValue = "" Then
            RemoveSection(aSection)
            Return
        End If

        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        NeedSave = True
        If Not dict.ContainsKey(name) Then
            Insert(name, aValue)
        Else
            dict(name) = aValue
        End If
    End Sub

    ''' <summary>
    ''' Writes the given value to the dictionary.
    ''' </summary>
    ''' <param name="aKey">Key for which the value should be written</param>
    ''' <param name="aSection">Section to which the value should be written</param>
    ''' <param name="aValue">Written to the dictionary</param>
    ''' <remarks></remarks>
    Sub WriteConfigInfoBool(ByVal aSection As String, ByVal aKey As String, ByVal aValue As Boolean)
        If aValue = True Then
            WriteConfigInfo(aSection, aKey, "true")
        Else
            WriteConfigInfo(aSection, aKey, "false")
        End If
        Return
    End Sub

    ''' <summary>
    ''' Remove the given key.
    ''' </summary>
    ''' <param name="aSection">The key from this section will be removed</param>
    ''' <param name="aKey">This key will be removed.</param>
    ''' <returns>True if the key was removed, False otherwise</returns>
    ''' <remarks></remarks>
    Function RemoveConfigInfo(ByVal aSection As String, ByVal aKey As String) As Boolean
        Dim name As String = aSection & ">" & aKey
        CheckElementName(name)

        ' Marked as changed even when the key did not exist.
        NeedSave = True
        If dict.ContainsKey(name) Then
            dict.Remove(name)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Remove the given section.
    ''' </summary>
    ''' <param name="aSection">The section that will be removed.</param>
    ''' <returns>True if keys were removed, False otherwise (e.g. if the section is not found).</returns>
    ''' <remarks></remarks>
    Function RemoveSection(ByVal aSection As String) As Boolean
        Dim removed As Boolean = False
        Dim prefix As String = aSection & ">"
        CheckElementName(prefix)
        ' prepare list to avoid modification while enumerating
        Dim keys As New List(Of String)
        For Each k As String In dict.Keys
            If k.StartsWith(prefix) Then
                keys.Add(k)
            End If
        Next
        ' now remove all entries
        For Each k As String In keys
            dict.Remove(k)
            removed = True
        Next
        ' remember to save the changes
        If removed Then NeedSave = True
        Return removed
    End Function
End Class
