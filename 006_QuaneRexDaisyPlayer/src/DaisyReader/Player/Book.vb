' Book is a record laid out for native marshaling: an integer, then a fixed inline Unicode title
' buffer, with the title returned by ToString for display in lists. Win32 gathers window message
' constants and coredll imports for creating processes and finding windows. Its StartProcess
' launches a program with every optional CreateProcess argument zeroed, then releases the returned
' handles at once, so a caller learns only whether the start succeeded.
Imports System.Runtime.InteropServices.CharSet
Imports System.Runtime.InteropServices.MarshalAsAttribute
Imports System.Runtime.InteropServices.UnmanagedType
Imports System.Runtime.InteropServices.LayoutKind

Namespace DaisyReader.Player
''' <summary>
''' Sequential layout with Unicode chars keeps the field order and the two-byte characters that the
''' native side expects.
''' </summary>
<Runtime.InteropServices.StructLayout(Sequential, CharSet:=Unicode)> Public Class Book
    Public dwBookData As Integer
    ''' <summary>
    ''' ByValTStr with SizeConst 256 marshals the title as an inline buffer of 256 characters,
    ''' including the terminator, so a longer title is cut to 255 characters.
    ''' </summary>
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=256)> Public sBookTitle As String

    Public Overrides Function ToString() As String
        Return Me.sBookTitle
    End Function
End Class

Public Class Win32
    Public Const WM_APP As Integer = &H8000
    Public Const WM_CLOSE As Integer = &H10
    Public Const WM_QUIT As Integer = &H12
    Public Const WM_SETTEXT As Integer = &HC
    Public Const WM_COPYDATA As Integer = &H4A
    ''' <summary>
    ''' The security, environment and directory arguments are declared as plain Integers, so passing
    ''' 0 gives the native call null pointers.
    ''' </summary>
    Declare Function CreateProcess Lib "coredll" (ByVal ImageName As String, ByVal CommandLine As String, ByVal psa As Integer, ByVal tsa As Integer, ByVal InheritHandles As Integer, ByVal CreateFlags As Integer, ByVal Environement As Integer, ByVal CurrDir As Integer, ByRef StartInfo As Integer, ByRef ProcessInformation As PROCESS_INFORMATION) As Integer
    Declare Function CloseHandle Lib "coredll" (ByVal Handle As IntPtr) As Integer
    Declare Function FindWindow Lib "coredll" (ByVal ClassName As String, ByVal WindowName As String) As IntPtr
    Declare Function IsWindow Lib "coredll" (ByVal hWnd As IntPtr) As Integer
    Public Structure PROCESS_INFORMATION
        Public ProcessHandle As IntPtr
        Public ThreadHandle As IntPtr
        Public ProcessId As Integer
        Public ThreadId As Integer
    End Structure
    Public Structure COPYDATASTRUCT
        Public dwData As Integer
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure
    Public Shared Function StartProcess(ByVal ImageName As String, ByVal CommandLine As String) As Boolean
        Dim StartInfo As Integer = 0
        Dim PInfo As PROCESS_INFORMATION
        Dim Result As Integer
        Dim psa As Integer = 0
        Dim tsa As Integer = 0
        Dim InheritHandles As Integer = 0
        Dim CreateFlags As Integer = 0
        Dim Environment As Integer = 0
        Dim CurrDir As Integer = 0
        ' Every optional argument is zero, so only the image name and command line shape the new
        ' process.
        Result = CreateProcess(ImageName, CommandLine, psa, tsa, InheritHandles, _
          CreateFlags, Environment, CurrDir, StartInfo, PInfo)
        ' A nonzero result means the process started; both handles are closed right away because
        ' nothing here waits on the process, and closing them does not end it.
        If Result <> 0 Then
            CloseHandle(PInfo.ProcessHandle)
            CloseHandle(PInfo.ThreadHandle)
        End If
        Return Result <> 0
    End Function
End Class
End Namespace
