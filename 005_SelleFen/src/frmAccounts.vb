' Shows the mail accounts held in an Accounts collection and lets the user add, edit, delete and
' choose a default, handing add and edit work to a frmAccountSettings window. InitAccountsForm
' must run before the form is used, because it stores the collection and the default account at
' that moment, and Cancel restores that default. Deleting only flags matching accounts; Cancel
' clears those flags, while OK marks a changed default as touched. Both buttons end in HideMe,
' which removes this form's name from the shared list of shown forms and raises
' OnAccountsFormHide.
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports DirectMailClient.Email.Tools
Imports Pronto.StandardDialogs


Public Class frmAccounts

#Region "Vars"
    ''' <summary>
    ''' Account to reselect after the list is rebuilt; Nothing makes RefreshAccountsList select the
    ''' first row instead.
    ''' </summary>
    Private oLastEditedAccount As Account
    ''' <summary>
    ''' Default account captured by InitAccountsForm; Cancel restores it and OK compares against it
    ''' to see whether the default changed.
    ''' </summary>
    Private oOriginalDefaultAccount As Account
    Private WithEvents oFR As Pronto.FormReader

    Private oMailClientMessages As clsEmailClientStrings

    Private oMailAccounts As Accounts
#End Region

#Region "Opening and Closing"
    Public Event OnAccountsFormHide()
    Public Event OnCancelPressed()
    Public Event ShowAdvancedIMAPSettings(ByVal oAccount As Account)

    ''' <summary>
    ''' Its events drive the refresh handlers further down; it has to be assigned before Add or Edit
    ''' is pressed, since those call InitAccountSettingsForm on it directly.
    ''' </summary>
    Public WithEvents formAccountSettings As frmAccountSettings

    Public bFormActive As Boolean = False


    ''' <summary>
    ''' Localizes the controls from a fixed file name through MyNew right after the designer
    ''' controls exist.
    ''' </summary>
    Public Sub New(ByVal oMailClientStrings As clsEmailClientStrings)
        MyBase.New()
        InitializeComponent()
        oMailClientMessages = oMailClientStrings

        MyNew("EmailClientLoc.xml")

    End Sub
    ''' <summary>
    ''' Records the settings window in the shared list, shows it only when hidden, then brings it
    ''' forward, so repeated Add or Edit clicks reuse one window.
    ''' </summary>
    Private Sub RunFormAccountSettings()
        If (Not (Me.formAccountSettings Is Nothing)) Then
            frmDirectEmailClient.listofShownForms.Add(formAccountSettings.Name)
            If (Not formAccountSettings.Visible) Then
                formAccountSettings.ShowMe()
            End If
            formAccountSettings.BringToFront()
        End If


    End Sub
#End Region

#Region "   FormReader"
    Public Sub MyNew(ByVal sLocFile As String)
        ' The FormReader also binds OK and Cancel as the default and cancel buttons, so Enter and
        ' Escape reach the handlers below.
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(Me.btnOK)
        oFR.SetCancelButton(Me.btnCancel)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub
    ''' <summary>
    ''' Clears pending deletion flags and puts back the default captured at init, so a cancelled
    ''' session leaves the collection as it was for these two changes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        oMailAccounts.RemoveMarkedForDeleteFlag()
        oMailAccounts.DefaultAccount = oOriginalDefaultAccount

        HideMe()
    End Sub
#End Region

#Region "Accounts List"
    Public Sub InitAccountsForm(ByVal oAccounts As Accounts)
        oMailAccounts = oAccounts

        oOriginalDefaultAccount = oMailAccounts.DefaultAccount

        oLastEditedAccount = Nothing

        RefreshAccountsList()
        lstAccounts.Focus()

    End Sub
    ''' <summary>
    ''' Sorts the collection itself by name, then lists the default first and the rest in sorted
    ''' order, skipping flagged accounts. Example: accounts B, C, A with default C sort to A, B, C
    ''' and display as C, A, B.
    ''' </summary>
    Private Sub RefreshAccountsList()
        lstAccounts.Items.Clear()

        If Not oMailAccounts Is Nothing Then
            If oMailAccounts.Items.Count > 0 Then

                oMailAccounts.Items.Sort(New SortAccountByNameComparer)

                If Not oMailAccounts.DefaultAccount Is Nothing Then
                    If oMailAccounts.DefaultAccount.bMarkedForDeletion = False Then
                        lstAccounts.Items.Add(oMailAccounts.DefaultAccount)
                    End If
                End If

                Dim oAccnt As Account
                For Each oAccnt In oMailAccounts.Items
                    If (oAccnt Is oMailAccounts.DefaultAccount) = False Then
                        If oAccnt.bMarkedForDeletion = False Then
                            lstAccounts.Items.Add(oAccnt)
                        End If
                    End If

                Next


                ' Counts flagged accounts too, so the button can stay enabled when only one
                ' account is visible.
                If oMailAccounts.Items.Count > 1 Then
                    btnSetAsDefault.Enabled = True
                Else
                    btnSetAsDefault.Enabled = False
                End If
                btnDelete.Enabled = True
                btnEdit.Enabled = True
            End If
        End If

        ' The placeholder is a string, not an Account, so the type check below disables Set As
        ' Default, Delete and Edit.
        If lstAccounts.Items.Count = 0 Then
            lstAccounts.Items.Add(oMailClientMessages.msg_NoAccountsDefined)
        End If
        If Not oLastEditedAccount Is Nothing Then
            lstAccounts.SelectedItem = oLastEditedAccount
        Else
            lstAccounts.SelectedIndex = 0
        End If

        If Not (TypeOf (lstAccounts.SelectedItem) Is Account) Then
            btnSetAsDefault.Enabled = False
            btnDelete.Enabled = False
            btnEdit.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Marks the default as touched only when it differs from the one at init and is not Nothing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not oOriginalDefaultAccount Is oMailAccounts.DefaultAccount Then
            If Not oMailAccounts.DefaultAccount Is Nothing Then
                oMailAccounts.DefaultAccount.bTouched = True
            End If
        End If
        HideMe()

    End Sub

#End Region

#Region "Add"
    ''' <summary>
    ''' The new account gets localized labels, and is remembered so it is reselected once
    ''' NewMailAccount adds it to the collection.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim oAcc As New Account
        oAcc.sDefaultWord = oMailClientMessages.msg_Default
        oAcc.sIMAPWord = oMailClientMessages.msg_IMAP
        oAcc.sPOPWord = oMailClientMessages.msg_POP
        oLastEditedAccount = oAcc
        formAccountSettings.InitAccountSettingsForm(oAcc, oMailAccounts, True)
        RunFormAccountSettings()


    End Sub
#End Region

#Region "Delete"
    ''' <summary>
    ''' MsgBox callback. Accounts are matched by sAccountUID, so every account sharing that UID is
    ''' flagged. Afterwards the refresh selects row 0 and SetDefaultAccount makes that row the
    ''' default: the old default if it survived, otherwise the first remaining account by name.
    ''' </summary>
    Private Sub DeleteAccountDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)

        If dlgRes = Windows.Forms.DialogResult.Yes Then
            If Not oMailAccounts Is Nothing Then
                If oMailAccounts.Items.Count > 0 Then

                    If lstAccounts.SelectedIndex > -1 Then
                        Dim omailAccount As Account = TryCast(lstAccounts.SelectedItem, Account)
                        If omailAccount IsNot Nothing Then

                            For Each oacc As Account In oMailAccounts.Items
                                If oacc.sAccountUID = omailAccount.sAccountUID Then
                                    oacc.bMarkedForDeletion = True
                                    Me.oLastEditedAccount = Nothing
                                End If
                            Next

                        End If
                    End If
                End If

                RefreshAccountsList()
                SetDefaultAccount()

            End If

        End If

    End Sub
    ''' <summary>
    ''' Only asks when an Account row is selected; the flagging happens later in
    ''' DeleteAccountDialogResult, when the dialog answers.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Not oMailAccounts Is Nothing Then
            If oMailAccounts.Items.Count > 0 Then
                If lstAccounts.SelectedIndex > -1 Then
                    If (TypeOf (lstAccounts.SelectedItem) Is Account) Then

                        MsgBox.Show(oMailClientMessages.msg_Account & " " & lstAccounts.SelectedItem.ToString & " " & _
                                    oMailClientMessages.msg_YouWantToDeleteIt, _
                                    oMailClientMessages.msg_Account & " " & lstAccounts.SelectedItem.ToString & " " & _
                                    oMailClientMessages.msg_YouWantToDeleteIt, _
                                    MsgBox.enButtons.YesNo, _
                                    MsgBox.enDefaultBt.BtNo, AddressOf DeleteAccountDialogResult)

                    End If

                End If
            End If
        End If
    End Sub
#End Region

#Region "Edit"
    ''' <summary>
    ''' Finds the selected account by reference in the collection before opening it in the settings
    ''' window.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If oMailAccounts.Items.Count < 1 Then
            Return
        End If

        If lstAccounts.SelectedIndex > -1 Then
            oLastEditedAccount = TryCast(lstAccounts.SelectedItem, Account)
            For Each acc As Account In oMailAccounts.Items
                If TryCast(lstAccounts.SelectedItem, Account) Is acc Then
                    Me.formAccountSettings.InitAccountSettingsForm(acc, oMailAccounts, False)
                    RunFormAccountSettings()
                End If
            Next
        End If

    End Sub
#End Region

#Region "Set Default Account"
    ''' <summary>
    ''' Makes the selected row the default by reference; if the placeholder is selected, TryCast
    ''' gives Nothing, no item matches and the default stays unchanged. The refresh then moves the
    ''' new default to the top.
    ''' </summary>
    Private Sub SetDefaultAccount()

        If oMailAccounts.Items.Count = 0 Then
            Return
        End If

        If lstAccounts.SelectedIndex > -1 Then
            For Each acc As Account In oMailAccounts.Items
                If acc Is TryCast(lstAccounts.SelectedItem, Account) Then
                    oMailAccounts.DefaultAccount = acc
                End If
            Next
        End If


        RefreshAccountsList()

    End Sub
    Private Sub btnSetAsDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetAsDefault.Click

        ' Clearing this first makes the refresh after SetDefaultAccount select row 0, which is the
        ' new default.
        oLastEditedAccount = Nothing

        SetDefaultAccount()

    End Sub
#End Region

#Region "Form Account Settings event handlers"
    ''' <summary>
    ''' When no default exists yet, the refresh reselects the just-added account (set in
    ''' btnAdd_Click), so SetDefaultAccount makes it the default.
    ''' </summary>
    Private Sub formAccountSettings_NewMailAccount(ByVal oAccount As Account) Handles formAccountSettings.NewMailAccount
        oMailAccounts.Items.Add(oAccount)
        RefreshAccountsList()
        If (oMailAccounts.DefaultAccount Is Nothing) Then
            SetDefaultAccount()
        End If

    End Sub

    Private Sub formAccountSettings_MailAccountDataChanged() Handles formAccountSettings.MailAccountDataChanged
        RefreshAccountsList()
        If (oMailAccounts.DefaultAccount Is Nothing) Then
            SetDefaultAccount()
        End If
    End Sub

    ''' <summary>
    ''' Passes the request on to whoever owns this form.
    ''' </summary>
    Private Sub formAccountSettings_StartIMAPAdvancedSettings(ByVal oaccount As Account) Handles formAccountSettings.StartIMAPAdvancedSettings
        RaiseEvent ShowAdvancedIMAPSettings(oaccount)
    End Sub

#End Region

#Region "Form Handling"
    ''' <summary>
    ''' Removing existing entries before adding keeps this form's name listed once.
    ''' </summary>
    Public Sub ShowMe()

        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()

    End Sub

    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item) item.CompareTo(Me.Name) = 0)
        End If
        Me.Hide()
        RaiseEvent OnAccountsFormHide()
    End Sub

    ''' <summary>
    ''' bFormActive follows focus, set on Activated and cleared on Deactivate.
    ''' </summary>
    Private Sub frmAccounts_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        bFormActive = True
    End Sub

    Private Sub frmAccounts_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
        bFormActive = False
    End Sub
#End Region


End Class
