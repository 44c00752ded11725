' Appends one line to the configured log file when error logging is on: a local timestamp, " - ",
' then each argument in order, separated by spaces. The file is reopened in append mode on every
' call, and any error while opening or writing is discarded.
Imports System.Text
Imports System.IO

Public Module LogEC

    Public Sub LogIt(ByVal ParamArray args() As Object)
        If Not EmailClientAppSettings.Instance.logErrors Then Return

        Dim myWriter As StreamWriter = Nothing
        Try
            myWriter = New StreamWriter(EmailClientAppSettings.Instance.logFileWithPath, True, System.Text.Encoding.Default)
            myWriter.AutoFlush = True

            If myWriter IsNot Nothing Then
                Dim myBuilder As New StringBuilder()
                Dim index As Integer
                myBuilder.Append(ProntoLib.Clock.LocalTime.ToString + " - ")

                ' For two arguments the format becomes "{0} {1} " plus a line break, and Write
                ' fills it from args.
                For index = 0 To args.Length - 1
                    myBuilder.Append("{" & index & "} ")
                Next index

                myBuilder.Append(vbCrLf)

                myWriter.Write(myBuilder.ToString(), args)
            End If
            Return
        Catch e As Exception
            Return
        Finally
            If myWriter IsNot Nothing Then
                myWriter.Close()
                myWriter.Dispose()
            End If
        End Try
    End Sub

End Module
