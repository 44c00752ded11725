' Holds the IMAP server, login, folder choices and options for one account. It has defaults for a
' new account, a copy constructor that duplicates every field, and a check for folder names that
' denote local folders.
Namespace Email.Tools
<CLSCompliant(false)>
Public Class IMAPSettings
	Public sIMAPAddr As String
	Public sIMAPPort As String
	Public sIMAPUser As String
	Public sIMAPPass As String
	Public sIMAPSpecialCommands As String
	Public bLeaveReceivedMessagesOnTheServer As Boolean
	Public bActive As Boolean
	Public iPreviewMessagesMaxLines As Integer
	Public sUserSelectedInboxFolder As String
	Public sUserSelectedTrashFolder As String
	Public sUserSelectedSentFolder As String
	Public sUserSelectedDraftsFolder As String

	''' <summary>
	''' Not serialized, so it is False after loading and only survives through the copy constructor.
	''' </summary>
	<Xml.Serialization.XmlIgnore()> _
	Public bUseLocalFolders As Boolean

	Public bUseSSL As Boolean

	Public Sub New()
		' IMAP starts inactive on plain port 143, stored as text; the four folder names start
		' empty, the other strings Nothing.
		sIMAPPort = "143"
		bActive = False
		bUseSSL = False
		sUserSelectedInboxFolder = ""
		sUserSelectedDraftsFolder = ""
		sUserSelectedSentFolder = ""
		sUserSelectedTrashFolder = ""
		bUseLocalFolders = False
	End Sub
	Public Sub New(ByVal oIMAPSettings As IMAPSettings)
		' Nothing leaves every field at its type default, so the port is Nothing rather than 143.
		If oIMAPSettings Is Nothing Then Exit Sub
		With oIMAPSettings
			sIMAPAddr = oIMAPSettings.sIMAPAddr
			sIMAPPort = oIMAPSettings.sIMAPPort
			sIMAPUser = oIMAPSettings.sIMAPUser
			sIMAPPass = oIMAPSettings.sIMAPPass
			sIMAPSpecialCommands = oIMAPSettings.sIMAPSpecialCommands
			bLeaveReceivedMessagesOnTheServer = oIMAPSettings.bLeaveReceivedMessagesOnTheServer
			bActive = oIMAPSettings.bActive
			iPreviewMessagesMaxLines = oIMAPSettings.iPreviewMessagesMaxLines
			sUserSelectedInboxFolder = oIMAPSettings.sUserSelectedInboxFolder
			sUserSelectedDraftsFolder = oIMAPSettings.sUserSelectedDraftsFolder
			sUserSelectedSentFolder = oIMAPSettings.sUserSelectedSentFolder
			sUserSelectedTrashFolder = oIMAPSettings.sUserSelectedTrashFolder
			bUseLocalFolders = oIMAPSettings.bUseLocalFolders
			bUseSSL = oIMAPSettings.bUseSSL
		End With
	End Sub

	''' <summary>
	''' Case-sensitive suffix test: "Inbox_IMAP" counts as local, "Inbox_imap" does not.
	''' </summary>
	Public Shared Function IsLocalFolder(ByVal FolderName As String) As Boolean
		If FolderName.EndsWith("_IMAP") Then Return True
		Return False
	End Function
End Class
End Namespace
