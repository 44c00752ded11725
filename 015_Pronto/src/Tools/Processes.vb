' Lists running processes with a Toolhelp snapshot. The code creates the snapshot, sets dwSize,
' calls Process32First, then calls Process32Next until it returns False, and closes the snapshot.
' Each entry is stored in a list. GetProcessName converts an entry's fixed character array into a
' string.
Imports System
Imports System.Collections.Generic

Imports System.Runtime.InteropServices

Imports Microsoft.VisualBasic

Namespace Tools
<CLSCompliant(False)> _
Public Class Processes

    Private Const TH32CS_SNAPPROCESS As UInteger = &H2
    Private Declare Function CreateToolhelp32Snapshot Lib "Toolhelp.dll" (ByVal dwFlags As UInteger, ByVal th32ProcessID As UInteger) As IntPtr

    Private Declare Function CloseToolhelp32Snapshot Lib "Toolhelp.dll" (ByVal hSnapshot As IntPtr) As Boolean

    ''' <summary>
    ''' The field order and sizes must match the native entry; szExeFile is marshalled as a fixed
    ''' array of 260 characters.
    ''' </summary>
    <CLSCompliant(False)> _
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Public Structure PROCESSENTRY32
        Public Const MAX_PATH As Integer = 260

        Public dwSize As UInteger
        Public cntUsage As UInteger
        Public th32ProcessID As UInteger
        Public th32DefaultHeapID As UInteger
        Public th32ModuleID As UInteger
        Public cntThreads As UInteger
        Public th32ParentProcessID As UInteger
        Public pcPriClassBase As UInteger
        Public dwFlags As UInteger
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=MAX_PATH)> Public szExeFile() As Char
        Public th32MemoryBase As UInteger
        Public th32AccessKey As UInteger
    End Structure

    Private Declare Function Process32First Lib "Toolhelp.dll" (ByVal hSnapshot As IntPtr, ByRef pe As PROCESSENTRY32) As Boolean

    Private Declare Function Process32Next Lib "Toolhelp.dll" (ByVal hSnapshot As IntPtr, ByRef pe As PROCESSENTRY32) As Boolean

    ''' <summary>
    ''' Returns an empty list if the snapshot handle is -1. Any exception is swallowed, so the list
    ''' may hold only the entries gathered before the failure.
    ''' </summary>
    Public Shared Function GetProcessList() As List(Of PROCESSENTRY32)
        Dim list As New List(Of PROCESSENTRY32)

        Try
            Dim hSnapshot As IntPtr = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0)
            If hSnapshot = New IntPtr(-1) Then Return list

            Dim pe As New PROCESSENTRY32
            Dim ContinueLoop As Boolean = False

            ' Process32First needs dwSize set to the native structure size before it fills the
            ' entry.
            pe.dwSize = Sizeof(pe)
            ContinueLoop = Process32First(hSnapshot, pe)

            While ContinueLoop
                list.Add(pe)
                ContinueLoop = Process32Next(hSnapshot, pe)
            End While

            CloseToolhelp32Snapshot(hSnapshot)

        Catch ex As Exception
        End Try
        Return list
    End Function
    ''' <summary>
    ''' Copies characters up to the first NUL, so "app.exe" followed by zero padding yields
    ''' "app.exe". Without a NUL, all 260 characters are used.
    ''' </summary>
    Public Shared Function GetProcessName(ByVal process As PROCESSENTRY32) As String
        GetProcessName = ""
        For Each c As Char In process.szExeFile 'Cast char-array to chars
            If c = ControlChars.NullChar Then Exit For
            GetProcessName += c
        Next
    End Function

    ' Utils
    Private Shared Function Sizeof(ByVal obj As Object) As UInteger
        ' Marshal.SizeOf returns the unmanaged size of the boxed structure, which is the size the
        ' native calls expect.
        Sizeof = CType(Marshal.SizeOf(obj), UInteger)
    End Function
End Class
End Namespace
