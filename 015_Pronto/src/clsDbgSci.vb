''' <summary>
''' Sends debug text over a serial port: the constructor opens port 1 at 38400 baud, 8 data bits, no
''' parity and one stop bit when SciUsed is set, and write turns each string into bytes followed by
''' a CR LF line end. A failed open clears SciUsed, so later writes return at once.
''' </summary>
Friend Class clsDbgSci
    Private sci As New ProntoLib2.SerialPort
    ''' <summary>
    ''' Gates write; cleared when opening the port throws.
    ''' </summary>
    Private SciUsed As Boolean = False ' Sci aktiv?

    Public Sub New()
        If SciUsed = True Then
            Try
                sci.Open(1, ProntoLib2.SerialPort.BaudRates.CBR_38400, 8, ProntoLib2.SerialPort.StopBits.ONESTOPBIT, ProntoLib2.SerialPort.Parities.NOPARITY, 0, 512, 1024, "COM")
                write("DebugSci activated!")
            Catch ex As Exception
                SciUsed = False
            End Try
        End If
    End Sub

    Public Sub close()
        Try
            sci.Close()
        Catch
        End Try
    End Sub

    Public Sub write(ByVal text As String)
        Dim buff(501) As Byte
        ' Carriage return, line feed and a zero byte, sent after each text.
        Dim cr() As Byte = {13, 10, 0}
        Dim ascii_value As Int32
        Dim i As Integer

        If SciUsed = False Then
            Exit Sub
        End If

        For i = 0 To text.Length - 1
            ascii_value = AscW(text.Chars(i))
            ' Characters above 255 don't fit a byte and are sent as 46, a period.
            If ascii_value > 255 Then
                ascii_value = 46
            End If
            buff(i) = Convert.ToByte(ascii_value)
            ' Text is cut at index 500, whose byte becomes 0, so at most 500 characters reach the
            ' 502-byte buffer; shorter text leaves zero bytes after it.
            If i = 500 Then
                buff(i) = 0
                Exit For
            End If
        Next i

        Try
            sci.SendBytes(buff)
            sci.SendBytes(cr)
        Catch
        End Try
    End Sub

End Class
