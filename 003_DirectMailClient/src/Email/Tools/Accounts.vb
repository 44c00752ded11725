Namespace Email.Tools
''' <summary>
''' List of accounts. The DefaultAccount setter keeps at most one account flagged as default.
''' </summary>
<CLSCompliant(false)>
Public Class Accounts
	Public Event SaveAccounts()
	Private oAccs As New Generic.List(Of Account)
	<Xml.Serialization.XmlIgnore()> _
	Public Property DefaultAccount() As Account
		Get
			If oAccs.Count < 1 Then Return Nothing
			For Each account As Account In oAccs
				If account.bDefaultAccount Then Return account
			Next
			Return Nothing
		End Get
		Set(ByVal value As Account)
			ClearDefaultAccountFlag()           'clears all values to false
			If value IsNot Nothing Then
				' The match is by reference. A copy made with New Account(acc) matches nothing and
				' leaves no default account.
				For Each account As Account In oAccs         'We have just one object reference so we can compare to set default
					If value Is account Then account.bDefaultAccount = True      'Unique object in collection
				Next
			End If
			' Raised even when value is Nothing or is not in the list.
			RaiseEvent SaveAccounts()               'must save account in new location for consistency
		End Set
	End Property
	Private Sub ClearDefaultAccountFlag()
		For Each account As Account In oAccs
			account.bDefaultAccount = False
		Next
	End Sub
	Public ReadOnly Property Items() As Generic.List(Of Account)
		Get
			Return oAccs
		End Get
	End Property
	''' <summary>
	''' Get returns Nothing for an index out of range. Set throws for such an index, and because it
	''' re-sorts the list, the stored value may end up at a different index.
	''' </summary>
	Default Public Property Item(ByVal index As Integer) As Account
		Get
			If index < 0 OrElse index >= oAccs.Count Then Return Nothing
			Return oAccs(index)
		End Get

		Set(ByVal value As Account)
			' Accounts built with the parameterless constructor get their UID here.
			If String.IsNullOrEmpty(value.sAccountUID) Then value.sAccountUID = Guid.NewGuid.ToString("N")
			oAccs(index) = value
			oAccs.Sort(New SortAccountByNameComparer)       'sort the list
		End Set
	End Property
	Public Function IsAccountsDataChanged() As Boolean
		' An empty list counts as changed, so callers do a full refresh.
		If oAccs.Count = 0 Then Return True
		For Each account As Account In oAccs
			If account.bMarkedForDeletion OrElse account.bTouched = True Then Return True   'This will trigger the full refresh of accounts
		Next
		Return False
	End Function
	Public Sub RemoveTouchedFlag()
		If oAccs.Count = 0 Then Exit Sub
		For Each account As Account In oAccs
			account.bTouched = False
		Next
	End Sub
	Public Sub RemoveMarkedForDeleteFlag()
		If oAccs.Count = 0 Then Exit Sub
		For Each account As Account In oAccs
			account.bMarkedForDeletion = False
		Next
	End Sub
	Public Sub DeleteMarkedAccounts()       'Go through accounts and find those with deletion marked to delete them
		If oAccs.Count = 0 Then Exit Sub
		Dim oLst As New Generic.List(Of Account)
		For Each account As Account In oAccs
			If account.bMarkedForDeletion Then
				oLst.Add(account)
			End If
		Next
		If oLst.Count = 0 Then Exit Sub
		' Removal is done in a second pass because removing items inside a For Each over oAccs
		' would throw.
		For Each account As Account In oLst
			oAccs.Remove(account)
		Next
	End Sub
	Public Function ReturnAccountBasedOnAccountUID(ByVal sAccountUID As String) As Account
		If String.IsNullOrEmpty(sAccountUID) Then Return Nothing
		If oAccs.Count > 0 Then
			For Each account As Account In oAccs
				If account.sAccountUID = sAccountUID Then Return account
			Next
		End If
		Return Nothing
	End Function
	Public Function ReturnAccountBasedOnEmailAddress(ByVal sAccountEmailAddress As String) As Account
		If String.IsNullOrEmpty(sAccountEmailAddress) Then Return Nothing
		If oAccs.Count > 0 Then
			For Each account As Account In oAccs
				' Matches when the given text is the account address or contains it in angle brackets,
				' so a "Name <address>" string also matches, and the first hit wins. An account with an
				' empty address matches nothing.
				If String.IsNullOrEmpty(account.sEmailAddress) Then Continue For
				If sAccountEmailAddress = account.sEmailAddress OrElse sAccountEmailAddress.IndexOf("<" & account.sEmailAddress & ">") > -1 Then Return account
			Next
		End If
		Return Nothing
	End Function

	Public Function ActiveAccountsForSending() As Generic.List(Of Account)
		Dim accts As New Generic.List(Of Account)
		For Each account As Account In Items
			If account.oSMTPSettings.bActive Then accts.Add(account)
		Next
		Return accts
	End Function
	Public Function IsThereAtLeastOneActiveAccountForSending() As Boolean
		For Each account As Account In Items
			If account.oSMTPSettings.bActive Then Return True
		Next
		Return False
	End Function

	Public Function ActivePOPAccountsForReceiving() As Generic.List(Of Account)
		Dim accts As New Generic.List(Of Account)
		For Each account As Account In Items
			If account.oPOPSettings.bActive Then accts.Add(account)
		Next
		Return accts
	End Function

	Public Function IsThereAtLeastOneActivePopAccount() As Boolean
		For Each account As Account In Items
			If account.oPOPSettings.bActive Then Return True
		Next
		Return False
	End Function

	Public Function ActiveIMAPAccounts() As Generic.List(Of Account)
		Dim accts As New Generic.List(Of Account)
		For Each account As Account In Items
			If account.oIMAPSettings.bActive Then accts.Add(account)
		Next
		Return accts
	End Function
	Public Function IsThereAtLeastOneActiveIMAPAccount() As Boolean
		For Each account As Account In Items
			If account.oIMAPSettings.bActive Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' An index out of range is ignored. If the removed account was the default, the first
	''' remaining account becomes default without raising SaveAccounts.
	''' </summary>
	Public Sub RemoveAt(ByVal nIndex As Integer)
		If (nIndex < 0 OrElse nIndex >= oAccs.Count) Then Return
		oAccs.RemoveAt(nIndex)
		If oAccs.Count = 0 Then Exit Sub        'nothing to do
		'let's see if we have a default Account
		For Each account As Account In oAccs
			If account.bDefaultAccount Then Exit Sub
		Next
		oAccs.Item(0).bDefaultAccount = True    'set first one as default account because there is no other to take this place
	End Sub
	Public Sub Clear()
		oAccs.Clear()
	End Sub
	Sub Dump()
		Dim i As Integer

		For i = 0 To oAccs.Count - 1
			Dim account As Account = oAccs.Item(i)
		Next

	End Sub
	Public Sub New()
	End Sub
End Class
End Namespace
