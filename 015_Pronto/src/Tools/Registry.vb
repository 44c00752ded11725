' Deletes subkey trees and writes values under HKEY_LOCAL_MACHINE. Both methods discard every
' exception, so failures are silent.
Namespace Tools
Public Class Registry

    ''' <summary>
    ''' If the path does not exist, the resulting exception is caught by the outer handler and
    ''' nothing is deleted.
    ''' </summary>
    Public Shared Sub DeleteSubKey(ByVal path As String, ByVal key As String)
        Try
            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path, True)
            Try
                regkey.DeleteSubKeyTree(key)
            Finally
                regkey.Close()
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CreateSubKey creates the path when it is missing. Values are written as strings unless
    ''' another kind is given.
    ''' </summary>
    Public Shared Sub SetValue(ByVal path As String, ByVal key As String, _
               ByVal value As Object, _
               Optional ByVal ValueKind As Microsoft.Win32.RegistryValueKind = Microsoft.Win32.RegistryValueKind.String)
        Try
            Dim regkey As Microsoft.Win32.RegistryKey
            regkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(path)
            regkey.SetValue(key, value, ValueKind)
            regkey.Close()
        Catch ex As Exception
        End Try

    End Sub
End Class
End Namespace
