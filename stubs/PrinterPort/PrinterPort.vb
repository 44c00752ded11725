Imports System.IO

''' <summary>
''' Stand-in for the device's printer port (the RS232, Bluetooth or USB interface a printer profile
''' names): what would be sent is appended to the file $PRONTO_PRINTER (default /Temp/printer.out).
''' </summary>
Friend Class PrinterPort
    Friend Shared Function FileName() As String
        Dim f As String = Environment.GetEnvironmentVariable("PRONTO_PRINTER")
        If String.IsNullOrEmpty(f) Then f = "/Temp/printer.out"
        Return f
    End Function

    ''' <summary>False when the port (the file) cannot be written.</summary>
    Friend Shared Function Send(ByVal profile As PrinterProfile.Profile, ByVal data As Byte()) As Boolean
        Try
            Using s As New FileStream(FileName(), FileMode.Append, FileAccess.Write)
                s.Write(data, 0, data.Length)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
