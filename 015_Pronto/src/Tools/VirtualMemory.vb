' Walks a process's address window with VirtualQuery, recording one entry per region. It then
' sorts the regions into image memory (exe and DLLs), private memory (heap), large free blocks and
' small free snippets. The public GetSizes overloads find the block list by process name or
' process entry and hand it to the private GetSizes, which does the totalling.
Imports System
Imports System.Collections.Generic

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

Namespace Tools
<CLSCompliant(False)> _
Public Class VirtualMemory

    ''' <summary>
    ''' These values are compared with the State field that VirtualQuery fills in.
    ''' </summary>
    Public Enum enState As UInteger
        MEM_COMMIT = &H1000
        MEM_RESERVE = &H2000
        MEM_FREE = &H10000
    End Enum

    <Flags()> Public Enum enProtect As UInteger
        PAGE_NOACCESS = &H1
        PAGE_READONLY = &H2
        PAGE_READWRITE = &H4
        PAGE_WRITECOPY = &H8
        PAGE_EXECUTE = &H10
        PAGE_EXECUTE_READ = &H20
        PAGE_EXECUTE_READWRITE = &H40
        PAGE_EXECUTE_WRITECOPY = &H80
        PAGE_GUARD = &H100
        PAGE_NOCACHE = &H200
    End Enum

    Public Enum enType As UInteger
        MEM_PRIVATE = &H20000
        MEM_MAPPED = &H40000
        MEM_IMAGE = &H1000000
    End Enum

    ''' <summary>
    ''' The layout must match the native memory-information record with 32-bit fields. The enum
    ''' fields are backed by UInteger, so each still marshals as 4 bytes.
    ''' </summary>
    <CLSCompliant(False)> _
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Public Structure Memory_Basic_Information
        Public BaseAddr As UInteger
        Public AllocBase As UInteger
        Public AllocProtect As UInteger
        Public RegionSize As UInteger
        Public State As enState
        Public Protect As enProtect
        Public Type As enType
    End Structure

    Private Declare Function VirtualQuery Lib "Coredll.dll" (ByVal address As UInteger, ByRef MemoryInfo As Memory_Basic_Information, ByVal bufsize As UInteger) As Boolean

    ''' <summary>
    ''' If no process has this name, the block list is Nothing, and the function returns 0 with all
    ''' outputs zeroed.
    ''' </summary>
    Public Shared Function GetSizes(ByVal exe_name As String, _
                                ByRef ExeAndDlls As Long, _
                                ByRef Heap As Long, _
                                ByRef Free As Long, _
                                ByRef Snippets As Long, _
                                Optional ByVal FreeFragments As List(Of Long) = Nothing) As Long
        ExeAndDlls = 0
        Heap = 0
        Free = 0
        Snippets = 0
        If FreeFragments IsNot Nothing Then FreeFragments.Clear()

        Dim blocklist As List(Of Memory_Basic_Information) = VirtualMemory.GetBlockList(exe_name)

        If blocklist Is Nothing Then Return 0

        GetSizes = VirtualMemory.GetSizes(blocklist, ExeAndDlls, Heap, Free, Snippets, FreeFragments)
    End Function

    ''' <summary>
    ''' Same as the name-based overload, but starts from a snapshot entry, so no name search is
    ''' done.
    ''' </summary>
    Public Shared Function GetSizes(ByVal process As Processes.PROCESSENTRY32, _
                                    ByRef ExeAndDlls As Long, _
                                    ByRef Heap As Long, _
                                    ByRef Free As Long, _
                                    ByRef Snippets As Long, _
                                    Optional ByVal FreeFragments As List(Of Long) = Nothing) As Long
        ExeAndDlls = 0
        Heap = 0
        Free = 0
        Snippets = 0
        If FreeFragments IsNot Nothing Then FreeFragments.Clear()

        Dim blocklist As List(Of Memory_Basic_Information) = VirtualMemory.GetBlockList(process)

        If blocklist Is Nothing Then Return 0

        GetSizes = VirtualMemory.GetSizes(blocklist, ExeAndDlls, Heap, Free, Snippets, FreeFragments)
    End Function

    ''' <summary>
    ''' Private regions go to Heap and image regions go to ExeAndDlls, whatever their state. Other
    ''' regions that are free go to Free if they are at least 64 KiB and to Snippets if smaller; the
    ''' rest go to Uncounted. Free starts at -65536 and Snippets at 65536, which moves 64 KiB
    ''' between them. For example, free regions of 128 KiB and 16 KiB give Free = 65536 and Snippets
    ''' = 81920.
    ''' </summary>
    Private Shared Function GetSizes(ByVal blocklist As List(Of Memory_Basic_Information), _
                                     ByRef ExeAndDlls As Long, _
                                     ByRef Heap As Long, _
                                     ByRef Free As Long, _
                                     ByRef Snippets As Long, _
                                     Optional ByVal FreeFragments As List(Of Long) = Nothing) As Long
        ExeAndDlls = 0
        Heap = 0
        Free = 0
        Snippets = 0
        If FreeFragments IsNot Nothing Then FreeFragments.Clear()

        If blocklist Is Nothing Then Return 0

        Dim Uncounted As Long = 0
        Free = -65536   ' Das sind die 64kb die der Prozess eigentlich nie angefaßt hat
        Snippets = 65536

        For Each mbi As Memory_Basic_Information In blocklist
            If mbi.Type = enType.MEM_PRIVATE Then
                Heap += CType(mbi.RegionSize, Long)
            ElseIf mbi.Type = enType.MEM_IMAGE Then
                ExeAndDlls += CType(mbi.RegionSize, Long)
            Else
                If mbi.State = enState.MEM_FREE Then
                    ' Free regions of exactly 64 KiB count as large.
                    If mbi.RegionSize >= 64 * 1024 Then ' 64kb
                        If FreeFragments IsNot Nothing Then
                            FreeFragments.Add(CType(mbi.RegionSize, Long))
                        End If
                        Free += CType(mbi.RegionSize, Long)
                    Else
                        Snippets += CType(mbi.RegionSize, Long)
                    End If
                Else
                    Uncounted += CType(mbi.RegionSize, Long)
                End If
            End If
        Next
        If FreeFragments IsNot Nothing Then
            ' Fragment sizes are sorted in ascending order.
            FreeFragments.Sort()
        End If
        ' Uncounted regions are left out of the returned total.
        Dim total As Long = ExeAndDlls + Heap + Free + Snippets
        GetSizes = total
    End Function

    ''' <summary>
    ''' Matches names without regard to case and uses the first matching process.
    ''' </summary>
    Public Shared Function GetBlockList(ByVal exe_name As String) As List(Of Memory_Basic_Information)
        For Each proc As Processes.PROCESSENTRY32 In Processes.GetProcessList
            If exe_name.ToLower = Processes.GetProcessName(proc).ToLower Then
                Return GetBlockList(proc)
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetBlockList(ByVal process As Processes.PROCESSENTRY32) As List(Of Memory_Basic_Information)

        Dim list As New List(Of Memory_Basic_Information)
        Dim mbi As Memory_Basic_Information = Nothing
        Dim result As Boolean

        InitMBI(mbi)
        ' Starts 0x200 bytes above the process's memory base.
        Dim addr As UInteger = CType(process.th32MemoryBase + &H200, UInteger)

        ' The first 0x200 bytes are probably reserved for the process header.
        Dim endaddr As UInteger = CType(process.th32MemoryBase + &H200 * &H10000, UInteger)

        ' The window ends at base + 0x200 * 0x10000, which is 32 MiB above the base. Each pass
        ' queries the region at addr, stores it, and moves past it by RegionSize. The walk stops
        ' when VirtualQuery fails or the end of the window is reached.
        Do
            result = VirtualQuery(address:=addr, memoryinfo:=mbi, bufsize:=CType(Sizeof(mbi), UInteger))
            If Not result Then Exit Do
            list.Add(mbi)
            addr += mbi.RegionSize
            If addr >= endaddr Then
                Exit Do
            End If
            ' Clears the record so that no field from the previous region carries into the next
            ' query.
            InitMBI(mbi)
        Loop

        Return list
    End Function
    Private Shared Sub InitMBI(ByRef mbi As Memory_Basic_Information)
        mbi.BaseAddr = 0
        mbi.AllocBase = 0
        mbi.AllocProtect = 0
        mbi.RegionSize = 0
        mbi.State = 0
        mbi.Protect = 0
        mbi.Type = 0
    End Sub
    Private Shared Function Sizeof(ByVal obj As Object) As UInteger
        Sizeof = CType(Marshal.SizeOf(obj), UInteger)
    End Function
End Class
End Namespace
