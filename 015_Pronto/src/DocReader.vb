' Converts a document to plain text by asking a native library for an XML rendering and then
' walking that XML. GetAsXml turns the native result into a string. GetAsTxt streams that XML with
' XmlReader, collects txt records into slide and notes groups, orders each group through
' clsTxt.CompareTo, attaches notes to slides with the same id, and joins the slides with form
' feeds. Failures come back as a string starting with "<error>". A failure is either an error
' element in the XML or an exception while reading, and toTextfile strips that prefix and returns
' the message instead of writing a file.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

Public Class DocReader
    ' The names go as char* (LPStr): a ByRef String is an AnsiBStr, which Mono cannot marshal.
    Private Declare Ansi Function DocReaderGetAsXml Lib "DocreaderWCE.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal filename As String, <MarshalAs(UnmanagedType.LPStr)> ByVal password As String) As IntPtr

    ''' <summary>
    ''' The native call returns a BSTR that the caller owns. It is copied into a managed string and
    ''' then released with FreeBSTR, so the pointer must not be used after this point.
    ''' </summary>
    Public Shared Function GetAsXml(ByVal filename As String, ByVal password As String) As String
        Dim ptr As IntPtr = DocReaderGetAsXml(filename, password)
        Dim result = Marshal.PtrToStringBSTR(ptr)
        Marshal.FreeBSTR(ptr)
        Return result
    End Function


    ''' <summary>
    ''' Records are built while their elements are open and are stored only when the matching end
    ''' element arrives. A txt goes to whichever of slide or notes is currently open, and a txt
    ''' outside both is dropped when it closes.
    ''' </summary>
    Public Shared Function GetAsTxt(ByVal filename As String, ByVal password As String) As String
        Dim xml As String = GetAsXml(filename, password)
        Dim elem As clsError
        Dim StrReader As New StringReader(xml)
        Dim reader As XmlReader = XmlReader.Create(StrReader)
        Dim slides As New List(Of clsSlide)
        Dim notes As New List(Of clsNote)

        Dim slide As clsSlide = Nothing
        Dim note As clsNote = Nothing
        Dim txtrec As clsTxt = Nothing
        elem = Nothing

        Try
            While reader.Read
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        Select Case reader.Name
                            Case "ppt"
                            Case "slide"
                                slide = New clsSlide
                                ' MoveToAttribute leaves the reader on the attribute node, so
                                ' Value is the attribute's text, and the next Read continues with
                                ' the element's content.
                                reader.MoveToAttribute("id")
                                slide.id = reader.Value
                            Case "notes"
                                note = New clsNote
                                reader.MoveToAttribute("id")
                                note.id = reader.Value
                            Case "txt"
                                txtrec = New clsTxt
                                reader.MoveToAttribute("type")
                                txtrec.type = reader.Value
                                ' readPosition uses Integer.Parse, so a non-numeric coordinate
                                ' throws into the Catch below and turns the whole result into an
                                ' error.
                                readPosition(txtrec, reader)
                            Case "error"
                                elem = New clsError
                        End Select

                    ' Text goes to the open txt record. Only when none is open does it become the
                    ' error message, so text of an error element is captured as long as no txt is
                    ' open around it.
                    Case XmlNodeType.Text
                        If Not txtrec Is Nothing Then
                            txtrec.value = reader.Value
                        ElseIf Not elem Is Nothing Then
                            elem.msg = reader.Value
                        End If

                    Case XmlNodeType.XmlDeclaration
                    Case XmlNodeType.ProcessingInstruction
                    Case XmlNodeType.Comment
                    Case XmlNodeType.EndElement
                        Select Case reader.Name
                            Case "ppt"
                            Case "slide"
                                If Not slide Is Nothing Then
                                    slide.complete()
                                    slides.Add(slide)
                                    slide = Nothing
                                End If
                            Case "notes"
                                If Not note Is Nothing Then
                                    note.complete()
                                    notes.Add(note)
                                    note = Nothing
                                End If
                            Case "txt"
                                If Not txtrec Is Nothing Then
                                    If Not slide Is Nothing Then
                                        slide.texts.Add(txtrec)
                                    ElseIf Not note Is Nothing Then
                                        note.texts.Add(txtrec)
                                    End If
                                End If
                                txtrec = Nothing
                            Case "error"

                        End Select
                End Select
            End While
        Catch ex As Exception
            ' Any exception, from the reader or from parsing, replaces the message of an earlier
            ' error element.
            elem = New clsError
            elem.msg = ex.Message
        End Try

        ' An error discards every slide collected so far; the "<error>" prefix is what toTextfile
        ' tests for.
        If Not elem Is Nothing Then
            Return "<error>" & elem.msg
        End If

        ' Each note goes to the first slide with the same id. A note with no such slide is
        ' dropped, and a later note with the same id overwrites the text of an earlier one.
        For Each note In notes
            For Each slide In slides
                If slide.id = note.id Then
                    slide.note = note.myText
                    Exit For
                End If
            Next
        Next

        ' Example: slide text "A"+newline with note "B"+newline gives "A", newline, newline, the
        ' PPTX_Notes label, newline, "B", newline, form feed. A slide with no note text gets only
        ' its text and the form feed.
        Dim result As String = ""
        For Each slide In slides
            result &= slide.myText
            If Not String.IsNullOrEmpty(slide.note) Then
                result &= vbNewLine & Editor.str.PPTX_Notes & vbNewLine & slide.note
            End If
            result &= vbFormFeed
        Next
        reader.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns either the error message without its seven-character "&lt;error&gt;" prefix, or "ok"
    ''' after writing the text to dest as UTF-16, replacing any existing file.
    ''' </summary>
    Public Shared Function toTextfile(ByVal source As String, ByVal dest As String, ByVal pass As String) As String
        Dim txt As String = GetAsTxt(source, pass)
        If txt.StartsWith("<error>") Then
            Return txt.Substring(7)
        End If

        Dim writer As New StreamWriter(dest, False, Text.Encoding.Unicode)
        writer.Write(txt)
        writer.Close()
        Return "ok"
    End Function

    ''' <summary>
    ''' hasPosition follows only the left attribute, so a record with top but no left sorts as
    ''' unpositioned. A coordinate that is absent keeps its default of 100000 and so sorts after
    ''' records where it was given.
    ''' </summary>
    Private Shared Sub readPosition(ByRef txt As clsTxt, ByRef reader As XmlReader)
        txt.hasPosition = False
        If reader.MoveToAttribute("left") Then
            txt.left = Integer.Parse(reader.Value)
            txt.hasPosition = True
        End If
        If reader.MoveToAttribute("right") Then
            txt.right = Integer.Parse(reader.Value)
        End If
        If reader.MoveToAttribute("top") Then
            txt.top = Integer.Parse(reader.Value)
        End If
        If reader.MoveToAttribute("bottom") Then
            txt.bottom = Integer.Parse(reader.Value)
        End If
    End Sub

    Private Class clsSlide
        Public id As String
        Public texts As New List(Of clsTxt)
        Public note As String = ""

        Public myText As String

        ''' <summary>
        ''' Must run once, after the last txt is added, because it renders myText and then releases
        ''' texts.
        ''' </summary>
        Public Sub complete()
            myText = ""
            Dim prev As clsTxt = Nothing
            ' List.Sort is not stable, so CompareTo ends with clsTxt.indx to keep creation order
            ' among otherwise equal records.
            texts.Sort()
            For Each txt In texts
                If txt.value Is Nothing Then
                    Continue For
                End If
                ' CompareTo returns 2 only when this record ties with the previous one on
                ' coordinates and type rank and was created after it. Such runs are joined line by
                ' line, and every other pair gets an extra blank line. Example: "A" then "B" at
                ' identical coordinates give "A", newline, "B", newline; with different tops they
                ' give "A", newline, newline, "B", newline.
                If Not prev Is Nothing AndAlso txt.CompareTo(prev) <> 2 Then 'different y position
                    myText &= vbNewLine
                End If
                myText &= txt.value & vbNewLine
                prev = txt
            Next

            texts = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' One txt element: its text, type and bounds. indx comes from the shared cnt, which grows with
    ''' each record created in the process.
    ''' </summary>
    Private Class clsTxt
        Implements IComparable

        Private Shared cnt As Integer = 0
        Public indx As Integer
        Public value As String
        Public type As String
        Public hasPosition As Boolean = False
        Public left As Integer = 100000
        Public top As Integer = 100000
        Public right As Integer = 100000
        Public bottom As Integer = 100000

        Public Sub New()
            indx = cnt
            cnt += 1
        End Sub

        ''' <summary>
        ''' Positioned records sort before unpositioned ones. Positioned pairs sort by top, then left,
        ''' right and bottom. Ties fall back to type rank, then creation order. Type must parse as an
        ''' integer or this throws.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim other As clsTxt = obj
            If hasPosition <> other.hasPosition Then
                If hasPosition Then
                    Return -1
                End If
                Return 1
            End If
            If hasPosition And other.hasPosition Then
                If top < other.top Then
                    Return -1
                ElseIf top > other.top Then
                    Return 1
                End If
                If left < other.left Then
                    Return -1
                ElseIf left > other.left Then
                    Return 1
                End If
                If right < other.right Then
                    Return -1
                ElseIf right > other.right Then
                    Return 1
                End If
                If bottom < other.bottom Then
                    Return -1
                ElseIf bottom > other.bottom Then
                    Return 1
                End If
            End If

            ' Type ranks: 6 becomes 0, 5 and anything above 6 become 1, and other values stay as
            ' they are. Example: types "6" and "3" rank 0 and 3, so the type-6 record sorts first;
            ' "5" and "1" both rank 1 and fall through to creation order.
            Dim mytype As Integer = Integer.Parse(type)
            Dim othertype As Integer = Integer.Parse(other.type)
            If mytype = 6 Then
                mytype = 0
            ElseIf mytype >= 5 Then
                mytype = 1
            End If

            If othertype = 6 Then
                othertype = 0
            ElseIf othertype >= 5 Then
                othertype = 1
            End If

            If mytype < othertype Then
                Return -1
            ElseIf mytype > othertype Then
                Return 1
            ElseIf indx < other.indx Then
                Return -2
            ElseIf indx > other.indx Then
                Return 2
            End If

            ' Reached only when both indx values match, as when a record is compared with itself.
            Return 0
        End Function
    End Class

    Private Class clsNote
        Public id As String
        Public texts As New List(Of clsTxt)
        Public myText As String = ""

        ''' <summary>
        ''' Unlike clsSlide.complete, this removes the last txt collected for the note before
        ''' sorting, so that record never reaches myText. myText is not reset here; it starts from
        ''' its field initializer.
        ''' </summary>
        Public Sub complete()
            Dim prev As clsTxt = Nothing
            If texts.Count >= 1 Then
                texts.RemoveAt(texts.Count - 1)
            End If
            texts.Sort()
            For Each txt In texts
                If txt.value Is Nothing Then
                    Continue For
                End If
                If Not prev Is Nothing AndAlso txt.CompareTo(prev) <> 2 Then 'different y position
                    myText &= vbNewLine
                End If
                myText &= txt.value & vbNewLine
                prev = txt
            Next
            texts = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Carries the message of an error element or of a caught exception.
    ''' </summary>
    Private Class clsError
        Public msg As String = ""
    End Class
End Class
