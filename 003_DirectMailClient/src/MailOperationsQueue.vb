' Queues mail operations for a MailClient and dispatches them by raising events. An operation is
' accepted only while the client has no current operation, and RunNextOperation clears that slot
' before dequeuing in first-in, first-out order.
Imports System
Imports System.Net.Mail
Imports System.Collections.Generic



<CLSCompliant(False)> _
Public Class MailOperationsQueue
    Inherits Queue(Of MailOperation)

    Public Event PerformOperation(ByVal emailOperation As MailOperation)
    Public Event StopCurrentOperation()

    Public Function RunNextOperation(ByVal oMailClient As MailClient) As Boolean
        If oMailClient Is Nothing Then
            Return False
        End If

        ' This is cleared even when the queue is empty, so that a later EnqueueOperation call is
        ' accepted again.
        oMailClient.currentOperation = Nothing

        If Me.Count > 0 Then

            RaiseEvent PerformOperation(Me.Dequeue())
            Return True

        Else
            Return False
        End If
    End Function

    Public Sub KillCurrentOperation()
        RaiseEvent StopCurrentOperation()
        ' The stop event is raised first, and then every pending operation is discarded.
        Me.Clear()
    End Sub

    Public Sub EnqueueOperation(ByVal oMailOperation As MailOperation, ByVal oMailClient As MailClient)
        If oMailOperation Is Nothing Then
            Exit Sub
        End If

        If oMailClient Is Nothing Then
            Exit Sub
        End If

        If oMailClient.currentOperation Is Nothing Then

            Me.Enqueue(oMailOperation)

        Else
            If Not oMailOperation.bSilentOperation Then
                oMailClient.ShowClientBusy()
            End If
        End If

    End Sub

End Class
