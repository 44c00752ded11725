' Holds a pronunciation dictionary as one ArrayList of SpeechDictItem entries sorted by key, so
' lookups can binary-search it with a SpeechDictLU probe. LoadDictionaries fills it in a fixed
' order: a plain-text system .dic file, a system XML file, a synthesizer XML file that can also
' configure a SpeechParser, and finally the user XML file, whose entries are flagged as user
' entries. Add, Change and Remove edit the list and raise a changed flag. Save writes only the
' user entries back to the user file when that flag is set.
Imports System.Collections.Specialized


Friend Class SpeechDictionary
    ''' <summary>
    ''' Bit masks for the BitVector32 indexer in SpeechDictItem. Each flag uses its own bit, so the
    ''' four options are independent.
    ''' </summary>
    Private Const _MatchCase As Integer = 1
    Private Const _UserEntry As Integer = 2
    Private Const _StartsWith As Integer = 4
    Private Const _EndsWith As Integer = 8
    ''' <summary>
    ''' Kept sorted by each item's ref. find, lookup and Add rely on that order for BinarySearch, so
    ''' code that changes a ref must re-sort, as Change does.
    ''' </summary>
    Private al As ArrayList
    Private systemFileName As String
    Private userFileName As String
    Private synthDictFilename As String
    Private dictionaryChanged As Boolean
    Friend ReadOnly language As Int32

    Public Sub New(ByVal systemFileName As String, ByVal synthDictFilename As String, ByVal userFileName As String, ByVal Language As Int32)
        Me.language = Language
        al = New ArrayList
        Me.systemFileName = systemFileName
        ' The check ignores case, so a name ending in ".XML" keeps its extension and any other
        ' name gets ".xml" appended.
        If Not userFileName.ToLower.EndsWith(".xml") Then userFileName &= ".xml"
        Me.userFileName = userFileName
        Me.synthDictFilename = synthDictFilename
    End Sub

    Public ReadOnly Property HasChanged() As Boolean
        Get
            Return dictionaryChanged
        End Get
    End Property
    Public Function find(ByVal word As String) As SpeechDictItem
        Dim lu As SpeechDictLU = New SpeechDictLU(word)
        ' With a Nothing comparer, BinarySearch compares each list element against the probe, so
        ' SpeechDictItem.CompareTo decides whether the cased or lowercased form of the word is
        ' used for that element.
        Dim idx As Int32 = al.BinarySearch(0, al.Count, lu, Nothing)
        If idx >= 0 Then
            Return DirectCast(al(idx), SpeechDictItem)
        Else
            Return Nothing
        End If
    End Function
    Public Function lookup(ByVal word As String) As String
        Dim lu As SpeechDictLU = New SpeechDictLU(word)
        Dim idx As Int32 = al.BinarySearch(0, al.Count, lu, Nothing)
        If idx >= 0 Then
            ' Returns the replacement text. The empty string signals that no entry matched.
            Return DirectCast(al(idx), SpeechDictItem).text
        Else
            Return ""
        End If
    End Function
    Public Function Add( _
        ByVal word As String, _
        ByVal replacement As String, _
        ByVal MatchCase As Boolean, _
        ByVal StartsWith As Boolean, _
        ByVal EndsWith As Boolean, _
        ByVal UserEntry As Boolean) As SpeechDictItem
        Dim lue As New SpeechDictItem(word, replacement, MatchCase, StartsWith, EndsWith, UserEntry)
        Dim lu As New SpeechDictLU(word)
        ' BinarySearch returns the bitwise complement of the insertion point when the key is
        ' absent. For refs "a","c" and key "b" it returns -2, and Not -2 = 1 inserts between them.
        ' A hit replaces the existing item, so keys stay unique through Add.
        Dim idx As Int32 = al.BinarySearch(0, al.Count, lu, Nothing)
        If idx >= 0 Then
            al(idx) = lue
        Else
            idx = Not idx
            al.Insert(idx, lue)
        End If
        ' Set even when the new item equals the one it replaced.
        dictionaryChanged = True
        Return lue
    End Function
    Public Function Remove(ByVal entry As Object) As Object
        If TypeOf entry Is SpeechDictItem Then
            ' Records the removed entry's position so the nearest remaining user entry can be
            ' returned, which lets the caller keep a selection.
            Dim i As Int32 = al.IndexOf(entry)
            al.Remove(entry)
            dictionaryChanged = True
            ' Scans forward from the vacated slot to the next user entry. If none is found, it
            ' scans backward from the end, and returns Nothing when no user entry is left.
            While i < al.Count AndAlso DirectCast(al.Item(i), SpeechDictItem).UserEntry = False
                i += 1
            End While
            If i >= al.Count Then
                i = al.Count - 1
                While i >= 0 AndAlso DirectCast(Me.al.Item(i), SpeechDictItem).UserEntry = False
                    i -= 1
                End While
            End If
            If i >= 0 AndAlso i < al.Count Then
                Return al.Item(i)
            End If
        End If
        Return Nothing
    End Function
    Public Function Change(ByVal entry As Object, ByVal word As String, ByVal replacement As String, ByVal MatchCase As Boolean, ByVal StartsWith As Boolean, ByVal EndsWith As Boolean, ByVal UserEntry As Boolean) As Boolean
        Dim lue As SpeechDictItem = DirectCast(entry, SpeechDictItem)
        Dim bChanged As Boolean = False
        ' Case-insensitive entries store a lowercased ref, matching the SpeechDictItem
        ' constructor, so the comparison and assignment below use the same form.
        If Not MatchCase Then word = word.ToLower
        If lue IsNot Nothing AndAlso ( _
            lue.ref <> word OrElse lue.text <> replacement OrElse lue.MatchCase <> MatchCase OrElse lue.WholeWords <> (StartsWith And EndsWith) OrElse lue.UserEntry <> UserEntry) Then

            bChanged = True
            lue.ref = word
            lue.text = replacement
            lue.MatchCase = MatchCase
            ' Separate starts/ends flags collapse into one WholeWords value, which sets both bits
            ' alike.
            lue.WholeWords = StartsWith And EndsWith
            lue.UserEntry = UserEntry
            ' A new ref can move the item's sort position, and later binary searches need the list
            ' fully ordered again.
            al.Sort()
        End If
        If bChanged Then dictionaryChanged = True
        Return bChanged
    End Function
    Public Sub PopulateUserList(ByVal lb As ListBox)
        lb.Items.Clear()
        ' Items are added in sorted key order, and the list box shows each one through ToString as
        ' "ref = text".
        For Each lue As SpeechDictItem In al
            If lue.UserEntry Then
                lb.Items.Add(lue)
            End If
        Next
    End Sub
    Public Sub LoadDictionaries(parser As Pronto.SpeechParser.Parser)
        al.Clear()
        ' Cleared so that CharMap elements from the synthesizer file rebuild the map from scratch
        ' instead of adding to an old one.
        If parser IsNot Nothing Then parser.charMap = Nothing
        ReadDicFile(systemFileName & ".dic")
        ReadXMLFile(systemFileName & ".xml", False)
        ' Only this file gets the parser, so only its CharMap and RemoveLeadingProsody elements
        ' take effect.
        ReadXMLFile(synthDictFilename, False, parser)
        ReadXMLFile(userFileName, True)
        ' ReadXMLFile appends without keeping order, so the list is sorted once after every file
        ' is read.
        al.Sort()
        ' Reset because the Add calls made while reading the .dic file set the flag.
        dictionaryChanged = False
    End Sub

    Private Function ReadDicFile(ByVal FullName As String) As Int32
        ' A missing file is not an error here; it yields zero entries.
        If String.IsNullOrEmpty(FullName) OrElse Not IO.File.Exists(FullName) Then Return 0
        Dim iEntries As Int32 = 0
        Try
            ' Encoding.Default is the system's ANSI code page, not UTF-8.
            Dim stRead As New IO.StreamReader(FullName, Text.Encoding.Default)
            ' One scratch item is reused for every line, which is fine because Add builds a fresh
            ' SpeechDictItem from its fields.
            Dim temp As New SpeechDictItem()
            Dim s As String
            Dim idx As Int32
            s = stRead.ReadLine
            While s IsNot Nothing
                If s.Length > 0 Then
                    ' Searching from index 1 lets a line whose key is "=" work: "==equals" gives
                    ' idx 1, key "=", text "equals". A line without "=" is skipped.
                    idx = s.IndexOf("=", 1)
                Else
                    idx = -1
                End If
                If idx >= 0 Then
                    temp.ref = s.Substring(0, idx)
                    If idx + 1 < s.Length Then
                        temp.text = s.Substring(idx + 1)
                    Else
                        temp.text = ""
                    End If
                    'Look for pipes that are not part of a pipe pair. They denote both the end of the string
                    'and also a position where the prosody reset states after this entry. 
                    idx = 0
                    While True
                        ' Pairs "||" are kept and stepped over. For "a||b|c", the pipe at 1 is
                        ' paired so the search resumes at 3, and the pipe at 4 cuts the text to
                        ' "a||b".
                        idx = temp.text.IndexOf("|", idx)
                        If idx < 0 Then Exit While
                        If idx = temp.text.Length - 1 OrElse temp.text(idx + 1) <> "|" Then
                            temp.text = temp.text.Substring(0, idx)
                            Exit While
                        End If
                        idx += 2
                    End While
                    ' .dic entries are case-sensitive, whole-word, non-user entries, and Add keeps
                    ' the list sorted as they arrive.
                    Me.Add(temp.ref, temp.text, True, True, True, False)
                    iEntries += 1
                End If
                s = stRead.ReadLine
            End While
            stRead.Close()
            'If user wants to output localization file do so now
            If Config.EditLocalize Then
                Dim xmlfile As String = IO.Path.GetDirectoryName(FullName)
                xmlfile &= "\" & IO.Path.GetFileNameWithoutExtension(FullName) & ".xml"
                If Not IO.File.Exists(xmlfile) Then
                    Me.SaveDict(xmlfile, False)
                End If
            End If
        Catch ex As Exception
            ' On failure, the entries read before the error stay in the list and are counted in
            ' the return value.
            MessageBox.Show("The file '" & FullName & "' could not be read: " & ex.Message, "Warning!")
        End Try
        Return iEntries
    End Function

    Private Sub ReadXMLFile(ByVal fullFilename As String, ByVal UserDic As Boolean, Optional ByVal parser As SpeechParser.Parser = Nothing)
        If String.IsNullOrEmpty(fullFilename) OrElse Not IO.File.Exists(fullFilename) Then
            Exit Sub
        End If
        Try
            Dim Doc As New Xml.XmlDocument
            Dim n_topLevel As Xml.XmlNode
            Dim n_dict As Xml.XmlNode
            Dim attr As Xml.XmlAttribute

            ' Without a resolver, the load does not fetch external DTDs or entities.
            Doc.XmlResolver = Nothing
            Doc.Load(fullFilename)

            n_topLevel = Doc.FirstChild
            ' Skips the declaration, comments and whitespace nodes to reach the root element.
            While n_topLevel.NodeType <> Xml.XmlNodeType.Element
                n_topLevel = n_topLevel.NextSibling
            End While
            If n_topLevel.Name <> "SpeechDictionary" Then
                err_file.write("Error in: " & fullFilename & ". SpeechDictionary tag not found", False)
                Exit Sub
            End If
            n_dict = n_topLevel.FirstChild

            While (Not n_dict Is Nothing)
                If n_dict.Name = "Entry" Then
                    Dim lue As New SpeechDictItem
                    ' Defaults match what SaveDict leaves unwritten: case-insensitive and
                    ' whole-word.
                    lue.MatchCase = False
                    lue.WholeWords = True
                    lue.UserEntry = UserDic
                    attr = Nothing
                    Try
                        If Not n_dict.Attributes Is Nothing Then
                            'Attrib Key required
                            attr = n_dict.Attributes.Item("Key")
                            If Not attr Is Nothing AndAlso Not attr.InnerText Is Nothing Then
                                lue.ref = attr.InnerText
                            End If
                            'Attrib MatchCase is Optional
                            attr = n_dict.Attributes.Item("MatchCase")
                            If Not attr Is Nothing AndAlso Not attr.InnerText Is Nothing Then
                                lue.MatchCase = (attr.InnerText.ToLower = "true")
                            End If
                            'Attrib PartialWord is optional
                            attr = n_dict.Attributes.Item("PartialWord")
                            If Not attr Is Nothing AndAlso Not attr.InnerText Is Nothing Then
                                ' PartialWord="true" (any case) turns whole-word matching off, and
                                ' any other value leaves it on.
                                lue.WholeWords = Not (attr.InnerText.ToLower = "true")
                            End If
                        End If
                        lue.text = n_dict.InnerText
                        ' An Entry without a Key is logged and skipped. The per-entry Try lets the
                        ' remaining entries still load.
                        If lue.ref Is Nothing Then Throw New ArgumentNullException("Key")
                        If Not lue.MatchCase Then
                            lue.ref = lue.ref.ToLower
                        End If
                        al.Add(lue)
                    Catch ex As Exception
                        err_file.write("Error in: " & fullFilename & " " & ex.Message, False)
                    End Try
                ElseIf Not UserDic AndAlso n_dict.Name = "CharMap" AndAlso parser IsNot Nothing Then
                    If parser.charMap Is Nothing Then
                        parser.charMap = New Generic.Dictionary(Of Char, String)
                    End If
                    attr = Nothing
                    Dim c As Char
                    Try
                        If Not n_dict.Attributes Is Nothing Then
                            attr = n_dict.Attributes.Item("Key")
                            If Not attr Is Nothing AndAlso Not attr.InnerText Is Nothing Then
                                ' Only the first character of Key is used. Without a Key
                                ' attribute, c keeps the default Char value.
                                c = attr.InnerText(0)
                            End If
                        End If
                        Dim v As String = n_dict.InnerText
                        ' Dictionary.Add throws on a repeated character, so a second CharMap for
                        ' the same key is logged and ignored.
                        parser.charMap.Add(c, n_dict.InnerText)
                    Catch ex As Exception
                        err_file.write("Error in: " & fullFilename & " " & ex.Message, False)
                    End Try
                ElseIf parser IsNot Nothing AndAlso n_dict.Name = "RemoveLeadingProsody" Then
                    parser.RemoveLeadingProsody = True
                End If
                n_dict = n_dict.NextSibling
            End While
        Catch ex As Exception
            err_file.write("Error in: " & fullFilename & " " & ex.Message, False)
        End Try
    End Sub
    Public Sub Save()
        ' Nothing is written unless an edit happened since the last load or save, or when no user
        ' file name is set.
        If dictionaryChanged AndAlso Not String.IsNullOrEmpty(userFileName) Then
            SaveDict(userFileName, True)
        End If
    End Sub

    ''' <summary>
    ''' Writes only the entries whose UserEntry flag equals the argument: user entries for Save,
    ''' system entries for the localization export.
    ''' </summary>
    Private Sub SaveDict(ByVal filename As String, ByVal UserEntry As Boolean)
        Dim doc As New Xml.XmlDocument
        Dim top As Xml.XmlElement
        Dim dict As Xml.XmlElement
        Dim pi As Xml.XmlProcessingInstruction
        ' Creates the "<?xml version='1.0'?>" declaration that heads the saved document.
        pi = doc.CreateProcessingInstruction("xml", "version='1.0'")
        doc.AppendChild(pi)

        dict = doc.CreateElement("SpeechDictionary")
        doc.AppendChild(dict)

        For Each lue As SpeechDictItem In al
            If lue.UserEntry = UserEntry Then
                top = DirectCast(dict.AppendChild(doc.CreateElement("Entry")), Xml.XmlElement)
                top.SetAttribute("Key", lue.ref)
                ' Attributes are written only when they differ from ReadXMLFile's defaults, so a
                ' saved file reloads to the same flags. An entry with only one of its starts/ends
                ' bits set is saved as PartialWord.
                If lue.MatchCase Then top.SetAttribute("MatchCase", "True")
                If Not lue.WholeWords Then top.SetAttribute("PartialWord", "True")
                top.InnerText = lue.text
            End If
        Next
        doc.Save(filename)
        dictionaryChanged = False
    End Sub
#Region "SpeechDictLU and SpeechDictItem classes"
    Public Class SpeechDictLU
        Public refCased As String
        Public refUncased As String
        Public result As String
        Public resultModified As Boolean()
        Public Sub New(ByVal [ref] As String)
            refCased = [ref]
            refUncased = [ref].ToLower
            result = [ref]
            ' The array has Length + 1 elements, one more than the word has characters.
            resultModified = New Boolean([ref].Length) {}
        End Sub
    End Class
    Public Class SpeechDictItem
        Implements IComparable

        Public ref As String
        Public text As String
        Public options As BitVector32

        Public Property MatchCase() As Boolean
            Get
                Return options(_MatchCase)
            End Get
            Set(ByVal Value As Boolean)
                options(_MatchCase) = Value
            End Set
        End Property
        Public Property WholeWords() As Boolean
            Get
                ' True only when both bits are set.
                Return (options(_StartsWith) And options(_EndsWith))
            End Get
            Set(ByVal Value As Boolean)
                options(_StartsWith) = Value
                options(_EndsWith) = Value
            End Set
        End Property
        Public Property UserEntry() As Boolean
            Get
                Return options(_UserEntry)
            End Get
            Set(ByVal Value As Boolean)
                options(_UserEntry) = Value
            End Set
        End Property

        Public Sub New(ByVal [ref] As String, ByVal text As String, ByVal MatchCase As Boolean, ByVal bStartsWith As Boolean, ByVal bEndsWith As Boolean, ByVal UserEntry As Boolean)
            ' Case-insensitive entries store their key lowercased, so a SpeechDictLU probe can
            ' compare its refUncased form directly.
            If Not MatchCase Then
                Me.ref = [ref].ToLower
            Else
                Me.ref = [ref]
            End If
            options(_MatchCase) = MatchCase
            options(_StartsWith) = bStartsWith
            options(_EndsWith) = bEndsWith
            options(_UserEntry) = UserEntry
            Me.text = text
        End Sub
        Public Sub New()
        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is SpeechDictItem Then
                ' Item-to-item comparison uses the stored refs as they are, so Sort orders
                ' lowercased and cased keys together by String.CompareTo, which is
                ' culture-sensitive.
                Return Me.ref.CompareTo(DirectCast(obj, SpeechDictItem).ref)
            ElseIf TypeOf obj Is SpeechDictLU Then
                ' Each entry picks the probe's form by its own MatchCase flag, so one search
                ' compares case-sensitive and case-insensitive entries correctly.
                If Me.options(_MatchCase) Then
                    Return Me.ref.CompareTo(DirectCast(obj, SpeechDictLU).refCased)
                Else
                    Return Me.ref.CompareTo(DirectCast(obj, SpeechDictLU).refUncased)
                End If
            Else
                ' Any other type compares as equal.
                Return 0
            End If
        End Function
        Public Overrides Function ToString() As String
            Return ref & " = " & text
        End Function
    End Class
#End Region

End Class
