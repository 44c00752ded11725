' Provides an abstract base for mail workers: the constructor loads account data and settings from
' a file and keeps the caller's window handle and operation mode, while subclasses supply account
' selection, extra parameters and the Work routine.
Imports DirectMailClient

<CLSCompliant(False)> _
Public MustInherit Class Client

    Protected Const sCode As String = "LICENSE_CODE_PLACEHOLDER"

    Protected oAccountsAndSettings As Email.Tools.Settings
    Protected oAcc As Email.Tools.Account
    Protected oEmailMessage As DirectMailClient.MailMessage

    Public Enum MailOperationMode
        SMTP
        POP
        IMAP
        LOCAL
        STATUS
    End Enum

    Public Const WM_APP As Integer = &H8000
    ''' <summary>
    ''' Message numbers sit in the Windows application-defined range that starts at WM_APP, so
    ''' UM_PROGRESS is &amp;H8001 and UM_EXIT is &amp;H8002.
    ''' </summary>
    Public Const UM_PROGRESS As Integer = WM_APP + 1
    Public Const UM_EXIT As Integer = WM_APP + 2

    Protected clientWnd As IntPtr
    Private mailOp As MailOperationMode

    ''' <summary>
    ''' Shared, so setting it affects every Client instance at once.
    ''' </summary>
    Public Shared stopOperation As Boolean = False
    Protected Sub New(ByVal mailOp As MailOperationMode, ByVal clientWnd As IntPtr)
        oAccountsAndSettings = Email.Tools.Settings.FromFile(DirectMailClient.util.EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH)

        Me.clientWnd = clientWnd
        Me.mailOp = mailOp
    End Sub

    Public MustOverride Function SetAccount(ByVal mailAcc As String) As Boolean
    Public MustOverride Function SetAdditionalParameters(ByVal param1 As String, ByVal param2 As String, ByVal param3 As String, ByVal param4 As String) As Boolean
    Public MustOverride Sub Work()

    Public omaP2PQueue As OpenNETCF.WindowsCE.Messaging.P2PMessageQueue

End Class
