Imports System.IO
Imports Pronto.BrailleCoding

Namespace BrailleCoding

    ''' <summary>
    ''' Contains the Braille Table definition
    ''' </summary>
    Public Class BrailleTableObject
        Implements IComparable(Of BrailleTableObject)

        ''' <summary>
        '''stores the translation table from a unicode character to a braille character (a braille
        '''code must be 6- or 8-bit though) and vice versa
        ''' </summary>
        Private u2b() As Byte
        Private b2u() As Char

        'the name refers to a file name. This is used primarily to open
        'the corresponding file only when the need arises (and keep it open for as short
        'time as possible.
        Private Name As String

        ''' <summary>
        ''' Every constructed instance is registered here and never removed. FindByName returns the
        ''' first instance with a name, so later instances with the same name are not found.
        ''' </summary>
        Private Shared AllBrailleTables As New List(Of BrailleTableObject)

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="Name">contains either the name of the braille ascii file or the
        ''' name of the Table Object entry</param>
        ''' <remarks>
        ''' The name of a braille ascii file is e.g. "ascii.5", where "ascii" is the name of
        ''' the Table Object entry (a different name works the same) 
        ''' </remarks>
        Public Sub New(ByVal Name As String)
            Me.Name = Name
            AllBrailleTables.Add(Me)
        End Sub

        Public Overrides Function toString() As String
            Return Name
        End Function

        ''' <summary>
        ''' find a BrailleTableObject based on its name
        ''' </summary>
        ''' <param name="name">name of braille table to look for</param>
        Public Shared Function FindByName(ByVal name As String) As BrailleTableObject
            Dim bo As BrailleTableObject
            For Each bo In AllBrailleTables
                If bo.Name = name Then Return bo
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' translates a braille ascii code into unicode braille code
        ''' </summary>
        ''' <param name="PrintText">Text in braille ascii code</param>
        ''' <param name="SixDotsOnly">if true, the high bits of the braille codes are masked in order
        ''' to contain 6-dots codes only</param>
        ''' <returns>Text in unicode</returns>
        Public Function AsciiBrailleToUnicode(ByVal PrintText As String, ByVal SixDotsOnly As Boolean) As String
            Dim ti_c As Char
            Dim ti_i As Integer
            Dim WorkText As System.Text.StringBuilder
            Dim mask As Byte

            ' An empty or Nothing name means no table, and the text is returned unchanged.
            If Name = "" Then Return PrintText

            LoadOnDemand()

            If SixDotsOnly Then
                ' &H3F keeps the low six bits, which are dots 1-6 in Unicode braille patterns.
                ' Dots 7 and 8 are dropped.
                mask = &H3F
            Else
                mask = &HFF
            End If

            WorkText = New System.Text.StringBuilder(PrintText.Length)
            For ti_i = 0 To PrintText.Length - 1
                ti_c = PrintText(ti_i)
                If Char.IsWhiteSpace(ti_c) Then
                    WorkText.Append(ti_c)
                Else
                    ' The table maps each UTF-16 code unit to a dot-pattern byte, and adding
                    ' &H2800 gives the Unicode braille character. E.g. byte &H05 gives U+2805
                    ' (dots 1 and 3). Whitespace is passed through unchanged.
                    WorkText.Append(ChrW((u2b(AscW(ti_c)) And mask) + &H2800))
                End If
            Next ti_i

            Return WorkText.ToString

        End Function

        ''' <summary>
        ''' translates a unicode braille text into braille ascii text
        ''' </summary>
        Public Function UnicodeBrailleToAscii(ByVal BrailleText As String) As String
            Dim ti_c As Char
            Dim ti_i As Integer
            Dim WorkText As System.Text.StringBuilder

            If Name = "" Then Return BrailleText

            LoadOnDemand()

            WorkText = New System.Text.StringBuilder(BrailleText.Length)
            For ti_i = 0 To BrailleText.Length - 1
                ti_c = BrailleText(ti_i)
                If Char.IsWhiteSpace(ti_c) Then
                    WorkText.Append(ti_c)
                ElseIf AscW(ti_c) >= &H2800 AndAlso AscW(ti_c) <= &H28FF Then
                    WorkText.Append(b2u(AscW(ti_c) - &H2800))
                Else
                    WorkText.Append(ti_c)
                End If
            Next ti_i

            Return WorkText.ToString
        End Function

        ''' <summary>
        ''' loads the tables from the respective file when they are unloaded
        ''' </summary>
        Private Sub LoadOnDemand()

            ' !! ATTENTION: significant simplification for .NET
            If u2b Is Nothing Then
                ' The ReDim bounds are upper indexes, so u2b has 65537 entries, covering every
                ' UTF-16 code unit, and b2u has 257.
                ReDim u2b(65536)
                ReDim b2u(256)
                LoadU2BTableFile()
                ' u2b must be loaded first, because the fallback derives b2u by searching u2b.
                If Not LoadB2UTableFile() Then CalculateB2UTable()
            End If
        End Sub

        ''' <summary>
        ''' loads the file that contains the translation from unicode braille code
        ''' into braille ascii code. Then it makes sure that the 256 braille unicode
        ''' characters are translated into themselves
        ''' </summary>
        Private Function LoadU2BTableFile() As Boolean
            Dim u2b_p As Integer
            Dim FileToLoad As String
            Dim fs As FileStream
            Dim udg_r As Boolean

            FileToLoad = Pathes.Braille & "\" & Name & ".u2b"
            If Not File.Exists(FileToLoad) Then
                err_file.write("File '" & FileToLoad & "' not found!", False)
            Else
                fs = File.OpenRead(FileToLoad)
                ' Bytes the file does not supply stay 0.
                fs.Read(u2b, 0, 65536)
                fs.Close()
            End If
            'now copy the first 256 branille characters into themselves
            'this allows also translation between different braille capital
            'extroduction codes
            For u2b_p = &H2800 To &H28FF
                ' U+2800-U+28FF always map to their own dot pattern, whatever the file holds. Text
                ' already in Unicode braille therefore passes through AsciiBrailleToUnicode,
                ' subject to the mask.
                u2b(u2b_p) = u2b_p And &HFF
            Next

            Return udg_r

        End Function

        ''' <summary>
        ''' loads (if possible) the file that contains the translation from braille ascii code
        ''' into unicode
        ''' </summary>
        Private Function LoadB2UTableFile() As Boolean
            Dim FileToLoad As String

            FileToLoad = Pathes.Braille & "\" & Name & ".b2u"
            LoadB2UTableFile = False
            If File.Exists(FileToLoad) Then
                Dim fi As New FileInfo(FileToLoad)
                ' The file length selects the format. 256 bytes means one character per entry in
                ' the default encoding. 512 or 514 means UTF-16, where 514 allows for a byte order
                ' mark. Any other length means whitespace-separated hex codes.
                Select Case fi.Length
                    Case 256
                        Dim sr As StreamReader = New StreamReader(FileToLoad, Text.Encoding.Default)
                        Dim s As String = sr.ReadToEnd()
                        sr.Close()

                        b2u = s.ToCharArray
                        LoadB2UTableFile = True
                    Case 512, 514
                        Dim sr As StreamReader = New StreamReader(FileToLoad, Text.Encoding.Unicode)
                        Dim s As String = sr.ReadToEnd()
                        sr.Close()

                        b2u = s.ToCharArray
                        LoadB2UTableFile = True
                    Case Else
                        Dim splitchars As Char()
                        Dim c = " " & ControlChars.Cr & ControlChars.Lf
                        splitchars = c.ToCharArray
                        Dim strArray As String() = Nothing


                        Dim sr As StreamReader = New StreamReader(FileToLoad, Text.Encoding.Default)
                        Dim s As String = sr.ReadToEnd()
                        sr.Close()

                        strArray = s.Split(splitchars)

                        Dim counter As Integer = 0
                        For Each code As String In strArray
                            If code.Length > 0 Then
                                ' Each token is parsed as hex, and a non-hex token throws
                                ' uncaught. Tokens after the 256th are ignored.
                                Dim numcode As Integer = CType("&H" & code, Integer)
                                b2u(counter) = ChrW(numcode)
                                counter += 1
                                If counter > 255 Then Exit For
                            End If
                        Next
                        'ensures length 256 (if the file ends not with a newline)
                        While counter < 256
                            b2u(counter) = " "c
                            counter += 1
                        End While

                        LoadB2UTableFile = True
                End Select
            End If
        End Function

        ''' <summary>
        ''' Calculate the translation of the 256 possible braille ascii characters into
        ''' unicode characters
        ''' </summary>
        Private Sub CalculateB2UTable()
            Dim b2ud As Integer

            ' Each byte takes the lowest code unit that u2b maps to it, so file entries below
            ' U+2800 win. Because U+2800+b always maps to b, the space default is always replaced.
            ' The worst case is 256 × 65536, about 16.7 million comparisons.
            For b2ud = 0 To 255
                b2u(b2ud) = " "c
                For u2b_p As Integer = 0 To 65535I
                    If u2b(u2b_p) = b2ud Then
                        b2u(b2ud) = Convert.ToChar(u2b_p)
                        Exit For
                    End If
                Next
            Next

        End Sub


        Public Function CompareTo(ByVal other As BrailleTableObject) As Integer Implements IComparable(Of BrailleTableObject).CompareTo
            ' Ordering is by table name using String.Compare.
            Return String.Compare(Me.Name, other.Name)
        End Function
    End Class

End Namespace
