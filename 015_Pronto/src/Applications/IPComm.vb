' Exchanges window messages with a partner window through a Windows CE MessageWindow. The partner
' handle comes either from the constructor or from an incoming UM_REGISTER, and every send returns
' 0 while the handle is still zero. Plain messages carry a user ID offset by UM_USER, plus two
' integers. Text messages are marshalled into a DataWithText block and sent as WM_COPYDATA, split
' into partial chunks that the receiver joins in a static buffer until the final chunk arrives.
' WndProc raises GotMsg or GotTextMsg, and handlers can answer through the message result.
#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Namespaces"
Imports Microsoft.WindowsCE.Forms
#End Region

Namespace Applications

Partial Class RichEd

    Public Class IPComm
        Inherits MessageWindow

#Region "Structs"
        ''' <summary>
        ''' Text is marshalled inline as 1024 characters including the terminator, so at most 1023
        ''' characters fit. That is why senders cut chunks at maxBlockSize - 1.
        ''' </summary>
        Private Structure DataWithText
            Public MsgID As Integer
            Public value1 As Integer
            Public value2 As Integer
            Public value3 As Integer
            Public value4 As Integer
            Public value5 As Integer
            Public value6 As Integer
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=1024)> Public Text As String
        End Structure
#End Region

#Region "Enums"
        ''' <summary>
        ''' This value travels in COPYDATASTRUCT.dwData and tells the receiver whether the chunk
        ''' completes the text or should be buffered.
        ''' </summary>
        Private Enum enStructType
            DataWithText = 1
            DataWithText_Partial = 2
        End Enum
        ''' <summary>
        ''' UM_REGISTER equals maxBlockSize (1024), and user messages start at 1026. For example,
        ''' MsgID 5 is sent as message 1031, and WndProc maps it back to 5.
        ''' </summary>
        Private Enum UM_ID As Integer
            UM_REGISTER = maxBlockSize
            UM_ALIVE = 1025
            UM_USER = 1026
        End Enum
#End Region

#Region "Structs"
        ''' <summary>
        ''' Matches the Win32 COPYDATASTRUCT layout that WM_COPYDATA expects at LParam.
        ''' </summary>
        Private Structure COPYDATASTRUCT
            Public dwData As Integer
            Public cbData As Integer
            Public lpData As System.IntPtr
        End Structure
#End Region

#Region "Constants"
        Const maxBlockSize As Integer = 1024
#End Region

#Region "Shared Variables"
        Public Event GotTextMsg(ByVal MsgID As Short, ByVal Text As String, ByVal Value1 As Integer, ByVal Value2 As Integer, ByVal Value3 As Integer, ByVal Value4 As Integer, ByVal Value5 As Integer, ByVal Value6 As Integer, ByRef result As Integer)
        Public Event GotMsg(ByVal MsgID As Short, ByRef msg As Message)
#End Region

        'System-declares
#Region "Shared Variables"
        ''' <summary>
        ''' The handle stays zero until it is set, and an incoming UM_REGISTER overwrites it.
        ''' </summary>
        Private HwndPartner As System.IntPtr
        Const WM_COPYDATA As Integer = 74
#End Region

#Region "Constructor"
        Public Sub New(ByVal HwndPartner As System.IntPtr)
            MyBase.New()
            Me.HwndPartner = HwndPartner
        End Sub
#End Region

#Region "Methods"
        'Register other Window at the other instance
        Public Sub Register()
            ' Sends this window's own handle as WParam, so the partner's WndProc stores it and can
            ' reply.
            SendMsg(UM_ID.UM_REGISTER, MyBase.Hwnd, System.IntPtr.Zero)
        End Sub

        Public Function PartnerIsAlive() As Boolean
            Dim lngResult As Integer = 0
            Try
                lngResult = SendMsg(UM_ID.UM_ALIVE, System.IntPtr.Zero, System.IntPtr.Zero)
            Catch ex As Exception
            End Try
            ' The partner answers UM_ALIVE with 1. A zero partner handle or an exception gives
            ' False.
            Return (lngResult <> 0)
        End Function

        Public Function SendMsg(ByVal MsgID As Short, ByVal value1 As Integer, ByVal value2 As Integer) As Integer
            Return SendMsg(UM_ID.UM_USER + MsgID, New System.IntPtr(value1), New System.IntPtr(value2))
        End Function
        Public Function SendTextMsg(ByVal MsgID As Short, ByVal Text As String, ByVal Value1 As Integer, ByVal Value2 As Integer, Optional ByVal Value3 As Integer = 0, Optional ByVal Value4 As Integer = 0, Optional ByVal Value5 As Integer = 0, Optional ByVal Value6 As Integer = 0) As Integer
            If HwndPartner = System.IntPtr.Zero Then Return 0
            Dim result As Integer = 0
            ' The Static local means the marshalled size is computed once and reused on later
            ' calls.
            Static StructLen As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(DataWithText))
            Dim msg As DataWithText
            msg.MsgID = MsgID
            msg.value1 = Value1
            msg.value2 = Value2
            msg.value3 = Value3
            msg.value4 = Value4
            msg.value5 = Value5
            msg.value6 = Value6
            Dim L As String = Text
            ' For example, 2500 characters go out as two partial chunks of 1023, then a final
            ' chunk of 454, and the method returns the final send's result. Text of exactly 1023
            ' characters goes in a single final block.
            While True
                If L.Length < maxBlockSize Then
                    msg.Text = L
                    result = SendStruct(enStructType.DataWithText, msg, StructLen)
                    Exit While
                End If
                msg.Text = L.Substring(0, maxBlockSize - 1)
                result = SendStruct(enStructType.DataWithText_Partial, msg, StructLen)
                L = L.Substring(maxBlockSize - 1)
            End While
            Return result
        End Function

#End Region

#Region "local Functions"
        Private Function SendMsg(ByVal msg As Integer, ByVal WParam As System.IntPtr, ByVal LParam As System.IntPtr) As Integer
            If HwndPartner = System.IntPtr.Zero Then Return 0
            Dim tmpMsg As Message = Message.Create(HwndPartner, msg, WParam, LParam)
            MessageWindow.SendMessage(tmpMsg)
            Return CInt(tmpMsg.Result.ToInt32)
        End Function
        Private Function SendStruct(ByVal StructTypeID As enStructType, ByVal struct As Object, ByVal structsize As Integer) As Integer
            Dim RetVal As Integer = 0
            If HwndPartner = System.IntPtr.Zero Then Return 0
            Static CsLen As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(COPYDATASTRUCT))
            ' Both unmanaged blocks must stay allocated until SendMessage returns, because the
            ' receiver reads them during the send. They are freed only afterwards.
            Dim ptrStruct As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(structsize)
            System.Runtime.InteropServices.Marshal.StructureToPtr(struct, ptrStruct, False)
            Dim cs As COPYDATASTRUCT
            cs.dwData = StructTypeID
            cs.cbData = structsize
            cs.lpData = ptrStruct
            Dim ptrCs As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(CsLen)
            System.Runtime.InteropServices.Marshal.StructureToPtr(cs, ptrCs, False)
            RetVal = SendMsg(WM_COPYDATA, MyBase.Hwnd, ptrCs)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrStruct)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrCs)
            Return RetVal
        End Function
        Private Sub ReceiveStruct(ByRef m As Message)
            ' The buffer keeps partial chunks between messages and is cleared only after a final
            ' chunk. All chunks of one text must therefore arrive before any chunk of another
            ' text.
            Static PartText As String = ""
            Dim cs As COPYDATASTRUCT
            cs = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)
            Dim ST As enStructType = CType(cs.dwData, enStructType)
            Dim msg As DataWithText
            Dim result As Integer
            Select Case ST
                Case enStructType.DataWithText
                    msg = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(cs.lpData, GetType(DataWithText)), DataWithText)
                    result = 0
                    ' The buffered parts are prepended to this final chunk. The result that
                    ' handlers set by reference becomes the WM_COPYDATA reply, which the sender's
                    ' SendStruct returns.
                    RaiseEvent GotTextMsg(CShort(msg.MsgID), PartText + msg.Text, msg.value1, msg.value2, msg.value3, msg.value4, msg.value5, msg.value6, result)
                    m.Result = New System.IntPtr(result)
                    PartText = ""
                Case enStructType.DataWithText_Partial
                    msg = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(cs.lpData, GetType(DataWithText)), DataWithText)
                    PartText += msg.Text
            End Select
        End Sub
        Protected Overrides Sub WndProc(ByRef m As Message)
            Try
                Select Case m.Msg
                    Case WM_COPYDATA
                        ReceiveStruct(m)
                        ' Exits early so that copied data is never passed to the base handler.
                        Exit Sub
                    Case UM_ID.UM_REGISTER
                        ' The partner's handle arrives in WParam and replaces any handle given to
                        ' the constructor.
                        HwndPartner = m.WParam
                    Case UM_ID.UM_ALIVE
                        m.Result = New System.IntPtr(1)
                    ' Every message at or above 1026 counts as a user message. Its ID is the
                    ' offset from UM_USER, narrowed to Short, and handlers may set m.Result.
                    Case Is >= UM_ID.UM_USER
                        RaiseEvent GotMsg(CShort(m.Msg - UM_ID.UM_USER), m)
                    Case Else
                        MyBase.WndProc(m)
                End Select
            Catch ex As Exception
            End Try
        End Sub
#End Region

    End Class

End Class

End Namespace
