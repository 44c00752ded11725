' ActiveSync.IsActive checks the addresses of the network interfaces against one fixed address.
' Version compares dotted version strings numerically, either against versions kept in Globals or
' against each other.
Imports System.Text ' for StringBuilder

Namespace Tools

Friend Class ActiveSync

    ''' <summary>
    ''' Returns True at the first interface whose current address equals the parsed address, and
    ''' False if none matches.
    ''' </summary>
    Friend Shared Function IsActive() As Boolean
        Dim nic As OpenNETCF.Net.NetworkInformation.NetworkInterface
        For Each nic In OpenNETCF.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If nic.CurrentIpAddress.Equals(System.Net.IPAddress.Parse("192.168.55.101")) Then Return True
        Next
        Return False
    End Function
End Class

Public Class Version

    Public Shared Function Compare_OS(ByVal version As String) As Integer
        Compare_OS = Compare(Globals.version_Image, version)
    End Function

    Public Shared Function Compare_Notetaker(ByVal version As String) As Integer
        Compare_Notetaker = Compare(Globals.version_NoteTaker, version)
    End Function

    ' valid version numbers will be partitioned into 4 numerical parts
    ' compared version numbers are always assumed to be invalid versions until they're partitioned and converted into 4 integers
    Public Shared Function Compare(ByVal version1 As String, ByVal version2 As String) As Integer
        Dim values1() As Integer = NumericValues(version1)
        Dim values2() As Integer = NumericValues(version2)

        If values1(0) <> values2(0) Then
            Return values1(0).CompareTo(values2(0))
        ElseIf values1(1) <> values2(1) Then
            Return values1(1).CompareTo(values2(1))
        ElseIf values1(2) <> values2(2) Then
            Return values1(2).CompareTo(values2(2))
        ElseIf values1(3) <> values2(3) Then
            Return values1(3).CompareTo(values2(3))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Always returns four integers and ignores any parts after the fourth. A part that fails
    ''' Integer.Parse becomes 0, so "1.a.3" gives 1, 0, 3, 0.
    ''' </summary>
    Friend Shared Function NumericValues(ByVal version_string As String) As Integer()
        Dim i As Integer
        Dim arr As String
        Dim ret(3) As Integer

        i = -1
        For Each arr In version_string.Split(New Char() {"."})
            i += 1
            If (i > 3) Then Exit For

            ret(i) = 0
            Try
                ret(i) = Integer.Parse(arr)
            Catch ex As Exception
                ret(i) = 0 ' enthält kein int, wahrscheinlich irgendein alpha-format
            End Try
        Next

        NumericValues = ret
    End Function

End Class
End Namespace
