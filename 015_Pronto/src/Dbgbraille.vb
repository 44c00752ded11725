Imports ProntoLib

''' <summary>
''' Debug-only output to the internal braille display.
''' </summary>
Friend Class DbgBraille
  Public Shared Sub Write(txt As String)
    'gives access to braille display (for debugging)
    'no controls whatsoever
    Dim b As ProntoLib.Braille = Braille.GetInternalBrailleDevice()
    If b Is Nothing Then Exit Sub
    ' Text longer than the display is cut off; shorter text is padded with blank cells.
    Dim br(b.CellCount - 1) As Byte
    For i = 0 To b.CellCount - 1
      If i < txt.Length Then
        br(i) = Braille.Tables.char_to_dots(txt.Chars(i))
      Else
        br(i) = 0
      End If
    Next
    ' Display errors are ignored.
    Try
      b.SetDots(br, 0, True, False, "") 'the display usually accepts only up to 255 characters
    Catch ex As Exception

    End Try
  End Sub
End Class
