' Holds one mail account's identity, its POP, IMAP and SMTP settings objects, and a per-account
' attachment cap in MB from which message size limits are derived. Fields marked XmlIgnore stay
' out of the serialized form. The parameterless constructor leaves the UID empty, the named
' constructor creates one, and the copy constructor duplicates the settings objects.
' SortAccountByNameComparer puts the default account first.
Namespace Email.Tools

<CLSCompliant(false)> _
Public Class Account

	Public sYourName As String
	Public sEmailAddress As String
	Public sAccountName As String
	Public sAccountUID As String
	Public bDefaultAccount As Boolean
	''' <summary>
	''' Used for drop down descriptions when inserting an external link.
	''' </summary>
	''' <remarks></remarks>
	<Xml.Serialization.XmlIgnore()> _
	Public sDefaultWord As String
	''' <summary>
	''' Same for POP Account POP=receiving email accounts
	''' </summary>
	''' <remarks></remarks>
	<Xml.Serialization.XmlIgnore()> _
	Public sPOPWord As String
	''' <summary>
	''' Same for IMAP account
	''' </summary>
	''' <remarks></remarks>
	<Xml.Serialization.XmlIgnore()> _
	Public sIMAPWord As String

	''' <summary>
	''' Leaves sAccountUID empty, unlike the named constructor; the attachment cap starts at the
	''' app-wide rounded limit.
	''' </summary>
	Public Sub New()
		sYourName = ""
		sEmailAddress = ""
		sAccountName = ""
		bDefaultAccount = False
		sDefaultWord = ""
		sPOPWord = ""
		sIMAPWord = ""
		sAccountUID = ""
		iTickCount = 0
		oPOPSettings = New POPSettings
		oIMAPSettings = New IMAPSettings
		oSMTPSettings = New SMTPSettings
		bCheckForNewMessages = True
		bTouched = False
		bMarkedForDeletion = False
		iCheckForNewMessagesMinutesInterval = 10
		iMaximumSizeOfAttachementsForAMessageMB = EmailClientAppSettings.Instance.RoundedAbsoluteAllAttachmentsSizeLimitInMB
	End Sub

	Public Sub New(ByVal sName As String)
		sYourName = ""
		sEmailAddress = ""
		sAccountName = sName
		bDefaultAccount = False
		sDefaultWord = ""
		sPOPWord = ""
		sIMAPWord = ""
		iTickCount = 0
		' Format "N" gives 32 hex digits with no hyphens, the same form Accounts uses to fill a
		' missing UID.
		sAccountUID = Guid.NewGuid.ToString("N")
		oPOPSettings = New POPSettings
		oIMAPSettings = New IMAPSettings
		oSMTPSettings = New SMTPSettings
		bCheckForNewMessages = True
		iCheckForNewMessagesMinutesInterval = 10
		iMaximumSizeOfAttachementsForAMessageMB = EmailClientAppSettings.Instance.RoundedAbsoluteAllAttachmentsSizeLimitInMB
	End Sub

	Public Sub New(ByVal oAccount As Account)
		' With Nothing the constructor returns at once, leaving strings and all three settings
		' objects as Nothing.
		If oAccount Is Nothing Then Exit Sub

		sYourName = oAccount.sYourName
		sEmailAddress = oAccount.sEmailAddress
		sAccountName = oAccount.sAccountName
		sAccountUID = oAccount.sAccountUID
		bDefaultAccount = oAccount.bDefaultAccount
		sDefaultWord = oAccount.sDefaultWord
		sPOPWord = oAccount.sPOPWord
		sIMAPWord = oAccount.sIMAPWord
		iTickCount = oAccount.iTickCount
		' Each settings object is rebuilt through its copy constructor, so edits to the copy's
		' server settings do not reach the source account.
		oPOPSettings = New POPSettings(oAccount.oPOPSettings)
		oIMAPSettings = New IMAPSettings(oAccount.oIMAPSettings)
		oSMTPSettings = New SMTPSettings(oAccount.oSMTPSettings)
		bCheckForNewMessages = oAccount.bCheckForNewMessages
		iCheckForNewMessagesMinutesInterval = oAccount.iCheckForNewMessagesMinutesInterval
		iMaximumSizeOfAttachementsForAMessageMB = oAccount.iMaximumSizeOfAttachementsForAMessageMB
		bTouched = oAccount.bTouched
		bMarkedForDeletion = oAccount.bMarkedForDeletion
	End Sub

	''' <summary>
	''' Default account "Work" with IMAP and POP addresses both set gives "Work" &amp; sDefaultWord
	''' &amp; sIMAPWord, because IMAP is checked before POP.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sAccount As String = sAccountName

		If bDefaultAccount Then
			sAccount = sAccountName & sDefaultWord
		End If
		If Not String.IsNullOrEmpty(oIMAPSettings.sIMAPAddr) Then
			sAccount &= sIMAPWord
		ElseIf Not String.IsNullOrEmpty(oPOPSettings.sPOPAddr) Then
			sAccount &= sPOPWord
		End If

		Return sAccount
	End Function
	Public Function YourNameAndAddress() As String
		Return String.Format("""{0}"" <{1}>", sYourName, sEmailAddress)
	End Function
	''' <summary>
	''' Tests against the whole-message limit, not the attachment cap; a size equal to the limit
	''' passes.
	''' </summary>
	Public Function IsMessageLimitExceeded(messageSize As Long) As Boolean
		If messageSize > MaximumEmailSizeInBytes Then
			Return True
		Else
			Return False
		End If
	End Function
	Public Property MaximumSizeOfAttachmentsInMB As Integer
		Get
			Return iMaximumSizeOfAttachementsForAMessageMB
		End Get
		Set(value As Integer)
			iMaximumSizeOfAttachementsForAMessageMB = value
		End Set
	End Property
	Public ReadOnly Property MaximumSizeOfAttachmentsInBytes As Long
		Get
			Return MaximumSizeOfAttachmentsInMB * util.ONE_MB_IN_BYTES ' convert MB to bytes
		End Get
	End Property
	''' <summary>
	''' A 10 MB cap allows 15 MB, and a 5 MB cap allows 7.5 MB, with CLng rounding the final byte
	''' count.
	''' </summary>
	Public ReadOnly Property MaximumEmailSizeInBytes As Long
		Get
			'add 50% of allowed maximum
			Return CLng((iMaximumSizeOfAttachementsForAMessageMB + iMaximumSizeOfAttachementsForAMessageMB * 0.5) * util.ONE_MB_IN_BYTES)
		End Get
	End Property

	''' <summary>
	''' Reset to 0 by both new-account constructors but carried over by the copy constructor.
	''' </summary>
	<Xml.Serialization.XmlIgnore()> _
	Public iTickCount As Integer

	Public oPOPSettings As POPSettings
	Public oIMAPSettings As IMAPSettings
	Public oSMTPSettings As SMTPSettings
	Public iCheckForNewMessagesMinutesInterval As Integer
	Public iMaximumSizeOfAttachementsForAMessageMB As Integer
	Public bCheckForNewMessages As Boolean

	''' <summary>
	''' Transient variable (not saved) to control which records in the Accounts collection have been touched and needing an update to database
	''' </summary>
	''' <remarks></remarks>
	<Xml.Serialization.XmlIgnore()> _
	Public bTouched As Boolean

	''' <summary>
	''' Transient variable (not saved) to control which accounts have been marked to be deleted
	''' </summary>
	''' <remarks></remarks>
	<Xml.Serialization.XmlIgnore()> _
	Public bMarkedForDeletion As Boolean

End Class

<CLSCompliant(false)> _
Public Class SortAccountByNameComparer
	Implements IComparer(Of Account)

	''' <summary>
	''' Equal names give 0 even when one is default; otherwise, with "Beta" as default, "Beta"
	''' precedes "Alpha", and the rest follow String.CompareTo.
	''' </summary>
	Public Function Compare(ByVal x As Account, ByVal y As Account) As Integer Implements System.Collections.Generic.IComparer(Of Account).Compare
		If x Is Nothing Then Return 1
		If y Is Nothing Then Return -1
		If x.sAccountName.Equals(y.sAccountName) Then Return 0
		If x.bDefaultAccount Then Return -1                     'Default goes first
		If y.bDefaultAccount Then Return 1
		Return x.sAccountName.CompareTo(y.sAccountName)
	End Function
End Class
End Namespace
