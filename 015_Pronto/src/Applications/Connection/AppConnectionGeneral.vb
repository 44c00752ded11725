#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Namespaces"

#End Region

Namespace Applications.Connection
''' <summary>
''' Hub for general requests. Both strings and ConnectionID are passed to handlers unchanged, and
''' the first handler returning YES ends the call.
''' </summary>
Public Class AppConnectionGeneral
#Region "Enum Declarations"
    Public Enum enConnectionProcessState
        PROCESSSTATE_NO = 0
        PROCESSSTATE_YES = 1
        PROCESSSTATE_NOONEREGISTER = 2
        PROCESSSTATE_UNKNOWN = 3
    End Enum

#End Region

#Region "Shared Variables"
    Private Shared aryLiServer As New ArrayList()


#End Region

#Region "Methods"
    'to call the connection methods
    Public Shared Sub Request(ByVal strOne As String, _
                                                ByVal strTwo As String, _
                                                ByVal ConnectionID As Integer, _
                                                ByRef intProcessState As Integer)
        Dim Server As Del_GeneralConnection
        'is any register?
        If aryLiServer.Count = 0 Then
            intProcessState = enConnectionProcessState.PROCESSSTATE_NOONEREGISTER
        Else
            'so the startupvalue is wrong, when there are no connection
            'At least one register is rigister
            'Init the return value for all methods
            intProcessState = enConnectionProcessState.PROCESSSTATE_NO

            'call all register subs
            For Each Server In aryLiServer
                Try
                    ' The handler sees the state left by the previous handler through the ByRef
                    ' argument.
                    Server(strOne, strTwo, ConnectionID, intProcessState)
                Catch
                    intProcessState = enConnectionProcessState.PROCESSSTATE_UNKNOWN
                End Try

                ' Handlers after the first one that accepts are not called.
                If intProcessState = enConnectionProcessState.PROCESSSTATE_YES Then
                    Exit Sub
                End If
            Next
        End If
    End Sub

    'to register the dial sub or remove
    Public Shared Sub RegisterGeneralConnection(ByRef GeneralConnection As Del_GeneralConnection)
        Try
            ' Duplicates are allowed here, and Unregister removes every copy.
            aryLiServer.Add(GeneralConnection)
        Catch
        End Try
    End Sub

    Public Shared Sub UnregisterDial(ByRef GeneralConnection As Del_GeneralConnection)
        Try
            While aryLiServer.Contains(GeneralConnection) = True
                aryLiServer.Remove(GeneralConnection)
            End While
        Catch
        End Try
    End Sub
#End Region

End Class
End Namespace
