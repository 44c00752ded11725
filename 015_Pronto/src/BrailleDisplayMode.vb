' Loads a Braille keystroke profile (.ks file) that gives the dot sequences for space, tab,
' carriage return, form feed and other whitespace. getClipboardBrlData appends these arrays in
' place of whitespace characters when it turns clipboard Braille text into keystrokes.
Imports System.Collections.Generic

Partial Class BrailleDisplayMode


    Partial Friend Class keySim

        Friend Class BrlConverter
            ''' <summary>
            ''' Each array lists strokes, each followed by 0, in the form getDots produces. In that
            ''' notation &amp;HC000 is "lr" (bits &amp;H4000 and &amp;H8000), and &amp;HC080 adds
            ''' dot 8.
            ''' </summary>
            Public def() As UInt32 = {&HC000, 0}
            Public spc() As UInt32 = {&HC000, 0}
            Public tab() As UInt32 = {&HC000, 0}
            Public cr() As UInt32 = {&HC080, 0}
            Public ff() As UInt32 = {&HC080, 0}

            Public Shared Function getNames() As List(Of String)
                Dim names As New List(Of String)
                Dim di As New System.IO.DirectoryInfo(Strings.Pathes.KeySim)
                If di.Exists Then
                    Dim fi As System.IO.FileInfo
                    For Each fi In di.GetFiles("*.ks")
                        names.Add(fi.Name)
                    Next
                    names.Sort()
                End If
                Return names
            End Function

            ''' <summary>
            ''' A missing file keeps the defaults. Keys are matched after lowercasing, so "SPC:"
            ''' also works. When a key appears twice, the later line wins, and other lines are
            ''' ignored.
            ''' </summary>
            Public Sub New(ByVal BrlKeySimsFile As String)
                ' reads the Braille key simulation profile (ks-file)
                Dim filename As String = Strings.Pathes.KeySim + "\" + BrlKeySimsFile
                If Not System.IO.File.Exists(filename) Then Exit Sub

                Dim sr As New System.IO.StreamReader(filename)
                Dim zeile, zl As String
                While Not sr.EndOfStream
                    zeile = sr.ReadLine().Trim()
                    zl = zeile.ToLower()
                    If zl.StartsWith("spc:") Then
                        spc = getDots(zl.Substring(4))
                    ElseIf zl.StartsWith("tab:") Then
                        tab = getDots(zl.Substring(4))
                    ElseIf zl.StartsWith("cr:") Then
                        cr = getDots(zl.Substring(3))
                    ElseIf zl.StartsWith("ff:") Then
                        ff = getDots(zl.Substring(3))
                    ElseIf zl.StartsWith("def:") Then
                        def = getDots(zl.Substring(4))
                    End If
                End While
                sr.Close()
            End Sub

            ''' <summary>
            ''' Digits 1 to 8 set bits 0 to 7, '9' or 'l' sets &amp;H4000, and '0' or 'r' sets
            ''' &amp;H8000. A comma closes a non-empty stroke, and other characters are ignored.
            ''' Example: " 9,12" gives {&amp;H4000, 0, 3, 0}. A value with no usable characters
            ''' yields an empty array, so that whitespace produces no strokes.
            ''' </summary>
            Private Function getDots(ByVal s As String) As UInt32()
                Dim litems As New List(Of UInt32)
                Dim dots As UInt32 = 0
                Dim chr As Char
                Dim position As Integer
                For Each chr In s
                    If chr = "," And dots <> 0 Then
                        litems.Add(dots)
                        litems.Add(0)
                        dots = 0
                    ElseIf chr >= "1"c And chr <= "8"c Then
                        position = AscW(chr) - 49
                        dots = dots Or CType((1 << position) And &HFF, UInt32)
                    ElseIf chr = "l" Or chr = "L" Or chr = "9" Then
                        dots = dots Or &H4000UI
                    ElseIf chr = "r" Or chr = "R" Or chr = "0" Then
                        dots = dots Or &H8000UI
                    End If
                Next
                If dots <> 0 Then
                    litems.Add(dots)
                    litems.Add(0)
                End If
                Return litems.ToArray()
            End Function
        End Class

    End Class
    ' END KeySim
End Class
' END BrailleDisplayMode
