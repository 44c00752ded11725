' Writes the embedded PECDB resource bytes to a file named by RootDirectory joined directly to
' DBName, replacing any existing file, and returns True only if the write finishes and the file
' then exists.
Imports System.IO

Public Class PECDBGenerator

    'create the database file from the resource template
    Public Shared Function CreatePECDatabase(ByVal DBName As String, ByVal RootDirectory As String) As Boolean
        ' The path is plain concatenation, so RootDirectory must end with a separator; this delete
        ' sits outside the Try, so its exceptions reach the caller.
        If File.Exists(RootDirectory & DBName) Then
            File.Delete(RootDirectory & DBName)
        End If
        Try
            Using oStream As Stream = File.Create(RootDirectory & DBName)
            If Not oStream Is Nothing Then
                oStream.Write(My.Resources.PECDB, 0, My.Resources.PECDB.Length)
                oStream.Close()
            End If
            End Using
        Catch ex As Exception
            ' Any create or write exception lands here, so partial-write failures return False.
            Return False
        End Try
        If File.Exists(RootDirectory & DBName) Then
            Return True
        End If
        Return False
    End Function

End Class
