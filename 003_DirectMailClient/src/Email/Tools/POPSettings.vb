' Holds POP server, login and retrieval options for one account, with defaults for a new account
' and a field-by-field copy constructor.
Namespace Email.Tools
<CLSCompliant(false)>
Public Class POPSettings
	Public sPOPAddr As String
	Public sPOPPort As String
	Public sPOPUser As String
	Public sPOPPass As String
	Public sPOPSpecialCommands As String
	Public bLeaveReceivedMessagesOnTheServer As Boolean
	Public bActive As Boolean
	Public iPreviewMessagesMaxLines As Integer
	Public bUseSSL As Boolean

	Public Sub New()
		' Unlike IMAP, a new POP configuration is active and leaves messages on the server, using
		' plain port 110.
		sPOPPort = "110"
		bActive = True
		bUseSSL = False
		bLeaveReceivedMessagesOnTheServer = True
	End Sub

	Public Sub New(ByVal oPopSettings As POPSettings)
		' Nothing leaves the port Nothing and every flag False.
		If oPopSettings Is Nothing Then Exit Sub
		With oPopSettings
			sPOPAddr = oPopSettings.sPOPAddr
			sPOPPort = oPopSettings.sPOPPort
			sPOPUser = oPopSettings.sPOPUser
			sPOPPass = oPopSettings.sPOPPass
			sPOPSpecialCommands = oPopSettings.sPOPSpecialCommands
			bLeaveReceivedMessagesOnTheServer = oPopSettings.bLeaveReceivedMessagesOnTheServer
			bActive = oPopSettings.bActive
			iPreviewMessagesMaxLines = oPopSettings.iPreviewMessagesMaxLines
			bUseSSL = oPopSettings.bUseSSL
	   End With
	End Sub
End Class
End Namespace
