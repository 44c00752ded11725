' Holds a thread-tagged line logger and two string helpers. One helper strips unwanted characters
' and collapses spaces. The other rewrites integer text without its sign. The logger writes
' nothing until Start opens a file, and Stop closes that file so Start can open another.
Imports System.Text
Public Class Logger
    Private oWriter As System.IO.TextWriter
    ''' <summary>
    ''' Start resets this to 0 and Write increments it atomically, so lines are numbered from 001.
    ''' </summary>
    Private nCnt As Integer = 0
    Private sLineFmt As String = "{0}: {1}| {2}"

    Public Sub New(ByVal sApp As String)
        MyBase.New()
        oWriter = Nothing
    End Sub

    Public Sub Start(ByVal sFile As String)
        ' A second Start while a file is open is ignored, and the first file stays in use.
        If Not oWriter Is Nothing Then
            Return
        End If
        oWriter = System.IO.TextWriter.Synchronized( _
            New System.IO.StreamWriter( _
                    System.IO.File.Create(sFile)))
        nCnt = 0
    End Sub

    Public Sub Write(ByVal sText As String)
        If oWriter Is Nothing Then
            Return
        End If
        Dim nLine As Integer = System.Threading.Interlocked.Increment(nCnt)
        ' For example, the third line written from thread 5 becomes "003: 5| text".
        Dim sLine As String = String.Format(sLineFmt, nLine.ToString("000"), System.Threading.Thread.CurrentThread.ManagedThreadId, sText)
        oWriter.WriteLine(sLine)
        oWriter.Flush()
    End Sub

    Public Sub [Stop]()
        If oWriter Is Nothing Then
            Return
        End If
        oWriter.Close()
        oWriter = Nothing
    End Sub
End Class

Public Class Utils
    Public Shared Function CleanupString(ByVal sText As String) As String
        Dim nChar As Integer = 0
        Dim builder As StringBuilder = New StringBuilder
        Dim chr As Char
        ' Null or empty input yields an empty string.
        If (sText Is Nothing) OrElse sText.Equals(String.Empty) Then
            Return builder.ToString
        End If
        For nChar = 0 To sText.Length - 1
            chr = sText(nChar)
            If chr.Equals(ControlChars.NullChar) Then
                Continue For
            End If
            ' A space is kept only after some other character and never after another space. For
            ' example, "  a  b" becomes "a b".
            If (chr.Equals(" "c)) AndAlso (builder.Length > 0) Then
                If Not builder(builder.Length - 1).Equals(" "c) Then
                    builder.Append(chr)
                End If
            End If
            ' Tabs, symbols such as '+' and control codes are dropped.
            If Char.IsLetterOrDigit(chr) Or Char.IsPunctuation(chr) Then
                builder.Append(chr)
            End If
        Next
        Return builder.ToString
    End Function

    Public Shared Function GetNumberString(ByVal sInput As String, _
                                           ByRef sOutput As String) _
                                           As Boolean
        Dim nOutput As Integer = 0
        Dim ex As Exception
        Try
            nOutput = Integer.Parse(sInput)
        Catch ex
            sOutput = String.Empty
            Return False
        End Try
        sOutput = nOutput.ToString
        ' Strips the minus sign, so "-42" gives "42". Parsing already removed "+" and leading
        ' zeros, so "+007" gives "7".
        If Not Char.IsDigit(sOutput(0)) Then
            sOutput = sOutput.Remove(0, 1)
        End If
        Return True
    End Function
End Class
