' Reports total and free object-store size through GetStoreInformation and exposes
' SetSystemMemoryDivision for dividing memory between programs and the store.
Imports System
Imports System.Runtime.InteropServices

Namespace Tools
Public Class ObjectStore

#Region "Memory division between program and store"
    Friend Declare Function SetSystemMemoryDivision Lib "coredll" (ByVal dwStorepages As Integer) As Integer
#End Region

#Region "GetStoreInformation"
    <CLSCompliant(False)> _
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure Store_Information
        Public dwStoreSize As UInteger
        Public dwFreeSize As UInteger
    End Structure

    Private Declare Function GetStoreInformation Lib "Coredll.dll" (ByRef StoreInfo As Store_Information) As Boolean

    ''' <summary>
    ''' Both outputs are read from the structure whatever the call returns. Because the structure
    ''' starts as Nothing, which is all zeros, a failed call reports 0 and 0.
    ''' </summary>
    Public Shared Sub StoreInformation(ByRef StoreSize As Int64, ByRef FreeSize As Int64)
        Dim storeinfo As Store_Information = Nothing
        storeinfo.dwStoreSize = 0
        storeinfo.dwStoreSize = 0

        Dim result As Boolean = False
        result = GetStoreInformation(storeinfo)

        StoreSize = storeinfo.dwStoreSize
        FreeSize = storeinfo.dwFreeSize
    End Sub

#End Region


End Class
End Namespace
