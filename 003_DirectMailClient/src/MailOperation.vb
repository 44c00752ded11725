' Bundles the parameters of one mail request so MailOperationsQueue can hold it and pass it to
' PerformOperation handlers; the constructor copies each argument into a public field.
Imports System
Imports System.Net.Mail


<CLSCompliant(False)> _
Public Class MailOperation

    Public currentEmailOperationMode As New util.eMailOperationMode
    Public subEmailOperation As Object

    Public sAccountMailAddress As String
    Public oMailMessage As MailMessage
    ''' <summary>
    ''' Holds either a message part ID or a second mailbox name, depending on the operation.
    ''' </summary>
    Public sMessagePartID_or_sMailBoxName2 As String
    Public sMailBoxName As String
    Public bSilentOperation As Boolean = False
    ''' <summary>
    ''' The constructor does not set this, so it stays False unless a caller assigns it.
    ''' </summary>
    Public bProcessingInMA As Boolean = False

    Public Sub New(ByVal currentOperationMode As util.eMailOperationMode, ByVal subOperation As Object, ByVal currentAccountMailAddress As String, ByVal mail As MailMessage, ByVal messagePartID_or_maiboxName2 As String, ByVal mailboxName As String, Optional ByVal silentOperation As Boolean = False)

        currentEmailOperationMode = currentOperationMode
        subEmailOperation = subOperation
        sAccountMailAddress = currentAccountMailAddress
        oMailMessage = mail
        sMessagePartID_or_sMailBoxName2 = messagePartID_or_maiboxName2
        sMailBoxName = mailboxName
        bSilentOperation = silentOperation

    End Sub

End Class
