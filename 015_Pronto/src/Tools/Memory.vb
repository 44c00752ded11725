' Measures free heap memory by allocating 100 KiB blocks until allocation fails or a target is
' reached, then releasing every block again. It also reports free disk space through OpenNETCF
' DriveInfo and sums file sizes of a directory tree recursively. Physical and virtual memory
' figures come from GlobalMemoryStatus, using a structure that New_Memstat prepares with its
' Length field set.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices

Imports Pronto.Tools

Namespace Tools
Public Class Memory

    Private Const LMEM_FIXED As Int32 = &H0
    Private Const LMEM_MOVEABLE As Int32 = &H2
    Private Const LMEM_ZEROINIT As Int32 = &H40
    ''' <summary>
    ''' LPTR combines fixed allocation with zero-initialisation, giving &amp;H40.
    ''' </summary>
    Private Const LPTR As Int32 = (LMEM_FIXED Or LMEM_ZEROINIT)

    ''' <summary>
    ''' The probe loops add 100 per successful block, so this size and those increments must change
    ''' together.
    ''' </summary>
    Private Const bufsize As Integer = 100 * 1024        ' allocate 100 KiByte

    Private Declare Function LocalAlloc Lib "CoreDLL.DLL" ( _
    ByVal uFlags As Integer, _
    ByVal uBytes As Integer _
    ) As IntPtr

    Private Declare Function LocalFree Lib "CoreDLL.DLL" ( _
    ByVal hMem As IntPtr _
    ) As IntPtr

    ''' <summary>
    ''' Returns a multiple of 100 KiB. For example, 37 successful allocations followed by a failure
    ''' give 3700. While the loop runs, nearly all free heap is held by this call.
    ''' </summary>
    Public Shared Function FreeRamInKb() As Integer
        Dim hlist As New ArrayList

        FreeRamInKb = 0
        While (True)
            Dim p As IntPtr = AllocHLocal(bufsize)
            If p.Equals(IntPtr.Zero) Then
                Exit While
            End If
            hlist.Add(p)
            FreeRamInKb += 100
        End While
        For Each p As IntPtr In hlist
            FreeHLocal(p)
        Next
        hlist.Clear()
    End Function

    ''' <summary>
    ''' Stops as soon as the target is reached. For KiloByte = 250, blocks are taken until 300 &gt;=
    ''' 250 and the result is True; if allocation fails at 200, the result is False. The Do...Loop
    ''' While form always allocates at least one block, even for 0.
    ''' </summary>
    Public Shared Function IsRamFree(KiloByte As Integer) As Boolean
        Dim hlist As New ArrayList
        Dim CurrentFree As Integer = 0

        Do
            Dim p As IntPtr = AllocHLocal(bufsize)
            If p.Equals(IntPtr.Zero) Then
                Exit Do
            End If
            hlist.Add(p)
            CurrentFree += 100
        Loop While CurrentFree < KiloByte

        For Each p As IntPtr In hlist
            FreeHLocal(p)
        Next
        hlist.Clear()
        Return CurrentFree >= KiloByte
    End Function

    Private Shared Function AllocHLocal(ByVal cb As Integer) As IntPtr
        AllocHLocal = LocalAlloc(LPTR, cb)
    End Function

    Private Shared Sub FreeHLocal(ByVal hlocal As IntPtr)
        If Not hlocal.Equals(IntPtr.Zero) Then LocalFree(hlocal)
    End Sub

    ''' <summary>
    ''' Keeps "\" as is and strips leading backslashes otherwise, so "\Storage Card" becomes
    ''' "Storage Card". Any exception yields 0, so 0 can mean either no space or an unreadable
    ''' drive.
    ''' </summary>
    Public Shared Function GetFreeDiskSpace(ByVal path As String) As Long
        If path = "\" Then
        Else
            path = path.TrimStart(New Char() {"\"})
        End If
        Try
            Dim dinfo As New OpenNETCF.IO.DriveInfo(path)
            GetFreeDiskSpace = dinfo.AvailableFreeSpace
        Catch ex As Exception
            GetFreeDiskSpace = 0
        End Try
    End Function

    ''' <summary>
    ''' Resets the counters before the walk because GetSizeInfo only adds to them. The Finally block
    ''' stops the busy sound even when the walk throws; the exception still reaches the caller.
    ''' </summary>
    Public Shared Sub GetDirSize(ByVal di As DirectoryInfo, ByRef Size As Long, _
               ByRef FileCnt As Integer, _
               ByRef DirCnt As Integer, _
               Optional ByVal DoBusyBeep As Boolean = True)
        If DoBusyBeep Then Audio.BusyBeep_Start(System.Threading.ThreadPriority.Highest, "Progress.wav", False)
        FileCnt = 0
        DirCnt = 0
        Size = 0
        Try
            GetSizeInfo(di, Size, FileCnt, DirCnt)
        Finally
            If DoBusyBeep Then Audio.BusyBeep_Stop(False)
        End Try
    End Sub
    ''' <summary>
    ''' Passes its own return variable as the ByRef Size, so the total becomes the function result.
    ''' </summary>
    Public Shared Function GetDirSize(ByVal di As DirectoryInfo, Optional ByVal DoBusyBeep As Boolean = True) As Long
        Dim dummy1, dummy2 As Integer
        GetDirSize(di, GetDirSize, dummy1, dummy2, DoBusyBeep)
    End Function

    ''' <summary>
    ''' Walks depth-first. Each subdirectory is counted before its contents are added, and file
    ''' lengths are summed in bytes.
    ''' </summary>
    Private Shared Sub GetSizeInfo(ByVal dir As DirectoryInfo, _
            ByRef size As Long, _
            ByRef filecnt As Integer, _
            ByRef dircnt As Integer)

        For Each subdir As System.IO.DirectoryInfo In dir.GetDirectories
            dircnt += 1
            ' Add subdirectory size.
            GetSizeInfo(subdir, size, filecnt, dircnt)
        Next subdir
        Dim file As System.IO.FileInfo
        For Each file In dir.GetFiles
            filecnt += 1
            ' Add file size.
            size += file.Length
        Next file
    End Sub

    ' Memory

    <CLSCompliant(False)> _
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Private Structure MEMSTAT
        Public Length As UInt32
        Public MemoryLoad As UInt32
        Public TotalPhys As UInt32
        Public AvailPhys As UInt32
        Public TotalPageFile As UInt32
        Public AvailPageFile As UInt32
        Public TotalVirtual As UInt32
        Public AvailVirtual As UInt32
    End Structure

    ''' <summary>
    ''' The native UInt32 fields widen to Int64 without loss.
    ''' </summary>
    Public Shared Sub PhysicalRam(ByRef Size As Int64, ByRef Free As Int64)
        Dim mem As MEMSTAT = New_Memstat()
        GlobalMemoryStatus(mem)
        Size = mem.TotalPhys
        Free = mem.AvailPhys
    End Sub
    Public Shared Sub VirtualRam(ByRef Size As Int64, ByRef Free As Int64)
        Dim mem As MEMSTAT = New_Memstat()
        GlobalMemoryStatus(mem)
        Size = mem.TotalVirtual
        Free = mem.AvailVirtual
    End Sub

    ' win32 Memory functions
    Private Declare Sub GlobalMemoryStatus Lib "CoreDLL.DLL" (ByRef MemStat As MEMSTAT)

    ''' <summary>
    ''' GetMemoryStatus reads Length, so it is set to the marshalled size of the structure.
    ''' </summary>
    Private Shared Function New_Memstat() As MEMSTAT
        New_Memstat = New MEMSTAT
        New_Memstat.Length = CType(Runtime.InteropServices.Marshal.SizeOf(New_Memstat), UInt32)
        New_Memstat.MemoryLoad = 0
        New_Memstat.TotalPhys = 0
        New_Memstat.AvailPhys = 0
        New_Memstat.TotalPageFile = 0
        New_Memstat.AvailPageFile = 0
        New_Memstat.TotalVirtual = 0
        New_Memstat.AvailVirtual = 0
    End Function

End Class
End Namespace
