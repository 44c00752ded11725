' Lays out a search request for native marshaling, with the text inlined as a fixed 1024-character
' buffer.
Imports System.Runtime.InteropServices

Namespace DaisyReader.Player
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure FindData
        Public nDirection As Integer
        Public bTitlesOnly As Integer

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=1024)> _
        Public szText As String
    End Structure
End Namespace
