' Declares coredll functions for loading and freeing native libraries and for looking up the
' handle of an already loaded module.
Namespace Tools
Public Class DLLs

    Public Declare Function LoadLibrary Lib "coreDLL.dll" Alias "LoadLibraryW" (ByVal FileName As String) As IntPtr
    Public Declare Function FreeLibrary Lib "coredll.dll" (ByVal Handle As IntPtr) As Boolean
    Public Declare Function GetModuleHandle Lib "coredll.dll" Alias "GetModuleHandleW" (ByVal FileName As String) As IntPtr

End Class
End Namespace
