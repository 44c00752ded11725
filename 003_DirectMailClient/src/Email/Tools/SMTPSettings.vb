' Holds SMTP server, login and sending options for one account, with defaults for a new account
' and a field-by-field copy constructor.
Namespace Email.Tools
<CLSCompliant(false)>
Public Class SMTPSettings
	Public sSMTPAddr As String
	Public sSMTPPort As String
	Public sSMTPUser As String
	Public sSMTPPass As String
	Public bDifferentUserAndPasswordForSMTP As Boolean
	Public sSMTPSpecialCommands As String
	Public bActive As Boolean
	Public bUseSSL As Boolean

	Public Sub New()
		' A new SMTP configuration starts active on plain port 25 without SSL.
		bActive = True
		bDifferentUserAndPasswordForSMTP = False
		sSMTPPort = "25"
		sSMTPSpecialCommands = ""
		bUseSSL = False
	End Sub

	Public Sub New(ByVal oSMTPSettings As SMTPSettings)
		' Nothing leaves the port and special commands Nothing and every flag False.
		If oSMTPSettings Is Nothing Then Exit Sub
		With oSMTPSettings
			sSMTPAddr = oSMTPSettings.sSMTPAddr
			sSMTPPort = oSMTPSettings.sSMTPPort
			sSMTPUser = oSMTPSettings.sSMTPUser
			sSMTPPass = oSMTPSettings.sSMTPPass
			bDifferentUserAndPasswordForSMTP = oSMTPSettings.bDifferentUserAndPasswordForSMTP
			sSMTPSpecialCommands = oSMTPSettings.sSMTPSpecialCommands
			bActive = oSMTPSettings.bActive
			bUseSSL = oSMTPSettings.bUseSSL
	   End With
	End Sub
End Class
End Namespace
