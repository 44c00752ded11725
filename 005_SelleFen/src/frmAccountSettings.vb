' Edits one mail account in a dialog. InitAccountSettingsForm hands over the account, the full
' account list and a new-account flag, and FillAccountDataToControls copies the account into the
' controls. CheckedChanged and TextChanged handlers keep the IMAP/POP choice, the SSL boxes and
' the port fields in step by setting each other; the chains stop because a control raises its
' change event only when its value actually changes. On OK, SetAccountData runs the validators in
' a fixed order, writes the controls back into the same account object, hides the form and raises
' NewMailAccount or MailAccountDataChanged. ShowMe and HideMe record the form's name in a list
' shared through frmDirectEmailClient.
Imports DirectMailClient.Email.Tools
Imports DirectMailClient.Email

Public Class frmAccountSettings
    ''' <summary>
    ''' Account being edited; it is compared with Is in IsAccountAlreadyDefined, so it is a
    ''' reference and SetAccountData changes the caller's object directly. Cancel sets it to
    ''' Nothing.
    ''' </summary>
    Private oMailAccount As DirectMailClient.Email.Tools.Account
    ''' <summary>
    ''' Every known account, used only to reject a second account with the same email address.
    ''' </summary>
    Private oAllMailAccounts As Accounts
    ''' <summary>
    ''' Declared WithEvents so that this form can handle events from the reader that sets the
    ''' default and cancel buttons and localizes the controls.
    ''' </summary>
    Private WithEvents oFR As Pronto.FormReader
    Private oEmailClientStrings As clsEmailClientStrings
    ''' <summary>
    ''' True while the form is the active window, kept by the Activated and Deactivate handlers at
    ''' the end of the class.
    ''' </summary>
    Public bFormActive As Boolean = False
    ''' <summary>
    ''' Raised with the edited account when the Advanced button is used on an account that already
    ''' exists.
    ''' </summary>
    Public Event StartIMAPAdvancedSettings(ByVal oAccount As DirectMailClient.Email.Tools.Account)
    Public Event MailAccountDataChanged()
    Public Event NewMailAccount(ByVal oAccount As DirectMailClient.Email.Tools.Account)
    ''' <summary>
    ''' Set by InitAccountSettingsForm; it decides which event SetAccountData raises and whether
    ''' Advanced settings are refused.
    ''' </summary>
    Private bNewMailAccount As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run first, because MyNew and PopulateAttachmentsSizeList work on
    ''' controls that it creates.
    ''' </summary>
    Public Sub New(ByVal oMailClientStrings As clsEmailClientStrings)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Localizes the controls from this file name before the caller-supplied strings are
        ' stored; the validators use those strings later for their messages.
        MyNew("EmailClientLoc.xml")
        oEmailClientStrings = oMailClientStrings
        PopulateAttachmentsSizeList()

    End Sub

    ''' <summary>
    ''' Offers four attachment limits of 25, 50, 75 and 100 percent of the global limit. With a
    ''' limit of 25 MB the items are 6, 12, 19 and 25, because Math.Round sends 12.5 to the even 12
    ''' by default.
    ''' </summary>
    Private Sub PopulateAttachmentsSizeList()
        With DirectMailClient.EmailClientAppSettings.Instance
            Me.lstMaximumSizeOfAttachementsForAMessageMB.Items.Clear()
            Me.lstMaximumSizeOfAttachementsForAMessageMB.Items.Add(CStr(Math.Round(.absoluteAllAttachmentsSizeLimitInMB * 0.25)))
            Me.lstMaximumSizeOfAttachementsForAMessageMB.Items.Add(CStr(Math.Round(.absoluteAllAttachmentsSizeLimitInMB * 0.5)))
            Me.lstMaximumSizeOfAttachementsForAMessageMB.Items.Add(CStr(Math.Round(.absoluteAllAttachmentsSizeLimitInMB * 0.75)))
            Me.lstMaximumSizeOfAttachementsForAMessageMB.Items.Add(CStr(Math.Round(.absoluteAllAttachmentsSizeLimitInMB)))
            ' Index 3 preselects the full limit, and FillAccountDataToControls later replaces it
            ' with the account's stored value.
            Me.lstMaximumSizeOfAttachementsForAMessageMB.SelectedIndex = 3
        End With
    End Sub
    ''' <summary>
    ''' Marks every text field with NonLiteraryContext before the FormReader is created, then binds
    ''' Enter and Escape to OK and Cancel and localizes captions from sLocFile.
    ''' </summary>
    Sub MyNew(ByVal sLocFile As String)
        Me.txtPOPAddress.NonLiteraryContext = True
        Me.txtSMTPAddress.NonLiteraryContext = True
        Me.txtUserName.NonLiteraryContext = True
        Me.txtPassword.NonLiteraryContext = True
        Me.txtEmailAddress.NonLiteraryContext = True
        Me.txtName.NonLiteraryContext = True
        Me.txtSMTPPassword.NonLiteraryContext = True
        Me.txtSMTPUserName.NonLiteraryContext = True
        Me.txtYourName.NonLiteraryContext = True
        Me.txtPOPPort.NonLiteraryContext = True
        Me.txtSMTPPort.NonLiteraryContext = True
        Me.txtPasswordRepeat.NonLiteraryContext = True
        Me.txtSMTPPasswordRepeat.NonLiteraryContext = True
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(Me.btnOK)
        oFR.SetCancelButton(Me.btnCancel)
        oFR.LocalizeControls(sLocFile, Nothing)

    End Sub
    ''' <summary>
    ''' Only SetAccountData writes to the account, so dropping the reference and hiding the form
    ''' leaves the account as it was.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        oMailAccount = Nothing
        HideMe()
    End Sub
    ''' <summary>
    ''' Copies the account into the controls. The protocol boxes are set first, and their handlers
    ''' run SetControlsState, which enables the POP-only box that is checked further down.
    ''' </summary>
    Private Sub FillAccountDataToControls()
        Me.txtName.Text = oMailAccount.sAccountName
        Me.txtYourName.Text = oMailAccount.sYourName
        Me.txtEmailAddress.Text = oMailAccount.sEmailAddress

        ' Chooses the protocol by priority: an active IMAP, then an active POP, then whichever has
        ' an address, with IMAP as the default when nothing is set.
        If oMailAccount.oIMAPSettings.bActive Then
            chkUseImap.Checked = True
        ElseIf oMailAccount.oPOPSettings.bActive Then
            chkUsePOP.Checked = True
        ElseIf Not String.IsNullOrEmpty(oMailAccount.oIMAPSettings.sIMAPAddr) Then 'If there is an IMAP address then use IMAP
            chkUseImap.Checked = True
        ElseIf Not String.IsNullOrEmpty(oMailAccount.oPOPSettings.sPOPAddr) Then 'If there is a POP3 address then use POP
            chkUsePOP.Checked = True
        Else
            chkUseImap.Checked = True 'Use IMAP as default
        End If

        ' One user name and password field serves both protocols. If the IMAP address is empty,
        ' the POP credentials are shown; otherwise the IMAP credentials are shown. For example, an
        ' account with only a POP server shows sPOPUser.
        Me.txtUserName.Text = IIf(oMailAccount.oIMAPSettings.sIMAPAddr = "", oMailAccount.oPOPSettings.sPOPUser, oMailAccount.oIMAPSettings.sIMAPUser)
        Me.txtPassword.Text = IIf(oMailAccount.oIMAPSettings.sIMAPAddr = "", oMailAccount.oPOPSettings.sPOPPass, oMailAccount.oIMAPSettings.sIMAPPass)
        Me.txtPasswordRepeat.Text = IIf(oMailAccount.oIMAPSettings.sIMAPAddr = "", oMailAccount.oPOPSettings.sPOPPass, oMailAccount.oIMAPSettings.sIMAPPass)
        Me.txtIMAPAddress.Text = oMailAccount.oIMAPSettings.sIMAPAddr
        ' The SSL box is set before its port because the SSL handler writes a default port. The
        ' stored port written next therefore wins, so a stored IMAP port of 1993 stays 1993. The
        ' POP and SMTP pairs below follow the same order.
        chkUseSSL.Checked = oMailAccount.oIMAPSettings.bUseSSL
        Me.txtIMAPPort.Text = oMailAccount.oIMAPSettings.sIMAPPort
        Me.txtPOPAddress.Text = oMailAccount.oPOPSettings.sPOPAddr
        chkPOPUseSSL.Checked = oMailAccount.oPOPSettings.bUseSSL
        Me.txtPOPPort.Text = oMailAccount.oPOPSettings.sPOPPort
        Me.txtSMTPAddress.Text = oMailAccount.oSMTPSettings.sSMTPAddr
        chkSMTPuseSSL.Checked = oMailAccount.oSMTPSettings.bUseSSL
        Me.txtSMTPPort.Text = oMailAccount.oSMTPSettings.sSMTPPort
        Me.chkDifferentUserAndPasswordForSMTP.Checked = oMailAccount.oSMTPSettings.bDifferentUserAndPasswordForSMTP
        ' The SMTP credential fields are enabled here as well, because the CheckedChanged handler
        ' does not run when the loaded value equals the current state.
        Me.txtSMTPUserName.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
        Me.txtSMTPPassword.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
        Me.txtSMTPPasswordRepeat.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
        Me.txtSMTPUserName.Text = oMailAccount.oSMTPSettings.sSMTPUser
        Me.txtSMTPPassword.Text = oMailAccount.oSMTPSettings.sSMTPPass
        Me.txtSMTPPasswordRepeat.Text = oMailAccount.oSMTPSettings.sSMTPPass
        chkIncludeThisAccountWhenSendingMessages.Checked = oMailAccount.oSMTPSettings.bActive
        ' The receive flag comes from IMAP when an IMAP address exists, and from POP otherwise,
        ' matching the user name rule above.
        If Not String.IsNullOrEmpty(oMailAccount.oIMAPSettings.sIMAPAddr) Then
            chkIncludeThisAccountWhenReceivingMessages.Checked = oMailAccount.oIMAPSettings.bActive
        Else : chkIncludeThisAccountWhenReceivingMessages.Checked = oMailAccount.oPOPSettings.bActive
        End If
        ' Filled only when the box is enabled; SetControlsState enables it only in POP mode.
        If chkLeaveMessagesOnTheServer.Enabled = True Then
            chkLeaveMessagesOnTheServer.Checked = oMailAccount.oPOPSettings.bLeaveReceivedMessagesOnTheServer
        End If
        ' The interval is chosen by its text, so the stored number must match one of the list's
        ' items to be selected.
        If chkCheckForNewMessages.Enabled = True Then
            chkCheckForNewMessages.Checked = oMailAccount.bCheckForNewMessages
            lstCheckEveryNMinutes.SelectedItem = CStr(oMailAccount.iCheckForNewMessagesMinutesInterval)
        End If
        Me.lstMaximumSizeOfAttachementsForAMessageMB.SelectedItem = CStr(oMailAccount.MaximumSizeOfAttachmentsInMB)
    End Sub
    ''' <summary>
    ''' Dialog callback: after the mismatch message closes, focus moves to the repeat field, which
    ''' replaces the focus set before the dialog opened.
    ''' </summary>
    Private Sub PasswordNotMatchDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)
        txtPasswordRepeat.Focus()
    End Sub
    Private Sub SMTPPasswordNotMatchDialogResult(ByVal dlgRes As System.Windows.Forms.DialogResult)
        txtSMTPPasswordRepeat.Focus()
    End Sub

    ''' <summary>
    ''' Uses util to check the address and, if it fails, focuses the field and shows a message built
    ''' from four localized pieces.
    ''' </summary>
    Private Function ValidateEmailAddress() As Boolean
        If Not util.IsValidEmailAddress(Me.txtEmailAddress.Text) Then
            Me.txtEmailAddress.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_ErrorIn.Trim, _
                     oEmailClientStrings.msg_EmailAddressField.Trim, _
                     oEmailClientStrings.msg_TextField.Trim, _
                     oEmailClientStrings.msg_TheEmailAddressIsNotValid.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True and shows a message when another account already uses the typed address. Both
    ''' sides are trimmed before they are compared.
    ''' </summary>
    Private Function IsAccountAlreadyDefined() As Boolean
        If oAllMailAccounts Is Nothing OrElse oAllMailAccounts.Items.Count = 0 Then
            Return False
        End If

        For Each currentAccount As DirectMailClient.Email.Tools.Account In oAllMailAccounts.Items
            If currentAccount.sEmailAddress.Trim = txtEmailAddress.Text.Trim Then
                ' Skips the account being edited by reference, so saving an existing account
                ' without changing its address is not counted as a duplicate.
                If Not (currentAccount Is oMailAccount) Then
                    txtEmailAddress.Focus()
                    With oEmailClientStrings
                        Pronto.StandardDialogs.MsgBox.Show(.msg_AnAccountIsAlreadyDefinedForTheProvidedEmailAddress.Trim, .msg_AnAccountIsAlreadyDefinedForTheProvidedEmailAddress.Trim, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                    End With
                    Return True
                End If
            End If

        Next

        Return False
    End Function
    ''' <summary>
    ''' Each required-text validator below works this way: on empty text it focuses the field and
    ''' joins the localized prompt, "in", the field's label with its "&amp;" mnemonic marker
    ''' removed, and the text-field word.
    ''' </summary>
    Private Function ValidateAccountName() As Boolean
        If String.IsNullOrEmpty(txtName.Text) Then
            txtName.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterSomeText.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblAccountName.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    Private Function ValidateYourName() As Boolean
        If String.IsNullOrEmpty(txtYourName.Text) Then
            txtYourName.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterSomeText.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblYourName.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    Private Function ValidateIMAPServerName() As Boolean
        If String.IsNullOrEmpty(txtIMAPAddress.Text) Then
            txtIMAPAddress.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterSomeText.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblIMAPAddress.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' The port validators leave focus where it is and add the protocol's port name to the message.
    ''' </summary>
    Private Function ValidateIMAPPort() As Boolean
        If Not util.IsValidPortNumber(txtIMAPPort.Text) Then
            With oEmailClientStrings
                Pronto.StandardDialogs.MsgBox.Show(.msg_NotAValidPortNumberIn.Trim & " " & .msg_IMAPport.Trim, .msg_NotAValidPortNumberIn.Trim & " " & .msg_IMAPport.Trim, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            End With
            Return False
        End If

        Return True
    End Function
    Private Function ValidatePOPServerName() As Boolean
        If String.IsNullOrEmpty(txtPOPAddress.Text) Then
            txtPOPAddress.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterSomeText.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblPOP.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    Private Function ValidatePOPPort() As Boolean
        If Not util.IsValidPortNumber(txtPOPPort.Text) Then
            With oEmailClientStrings
                Pronto.StandardDialogs.MsgBox.Show(.msg_NotAValidPortNumberIn.Trim & " " & .msg_POP3port.Trim, .msg_NotAValidPortNumberIn.Trim & " " & .msg_POP3port.Trim, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            End With
            Return False
        End If

        Return True
    End Function
    Private Function ValidateSMTPServerName() As Boolean
        If String.IsNullOrEmpty(txtSMTPAddress.Text) Then
            txtSMTPAddress.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterSomeText.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblSMTPServer.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True
    End Function
    Private Function ValidateSMTPPort() As Boolean
        If Not util.IsValidPortNumber(txtSMTPPort.Text) Then
            With oEmailClientStrings
                Pronto.StandardDialogs.MsgBox.Show(.msg_NotAValidPortNumberIn.Trim & " " & .msg_SMTPport.Trim, .msg_NotAValidPortNumberIn.Trim & " " & .msg_SMTPport.Trim, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            End With
            Return False
        End If

        Return True
    End Function
    Private Function ValidateUserName() As Boolean
        If String.IsNullOrEmpty(txtUserName.Text) Then
            txtUserName.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterTheUserName.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblUserName.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Checks, in order, a non-empty password, that the main password matches its repeat, and then
    ''' the SMTP pair.
    ''' </summary>
    Private Function ValidatePasswords() As Boolean
        If String.IsNullOrEmpty(txtPassword.Text) Then
            txtPassword.Focus()
            Dim sOver1000Char As String = String.Format("{0} {1} {2} {3}", oEmailClientStrings.msg_PleaseEnterThePassword.Trim, _
                     oEmailClientStrings.msg_In.Trim, _
                     lblPassword.Text.Replace("&", "").Trim, _
                     oEmailClientStrings.msg_TextField.Trim)

            Pronto.StandardDialogs.MsgBox.Show(sOver1000Char, sOver1000Char, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return False
        End If

        If txtPassword.Text <> txtPasswordRepeat.Text Then
            txtPassword.Focus()
            Pronto.StandardDialogs.MsgBox.Show(oEmailClientStrings.msg_YourPasswordsDidNotMatch, oEmailClientStrings.msg_YourPasswordsDidNotMatch, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf PasswordNotMatchDialogResult)
            Return False
        End If

        ' The SMTP repeat is compared only while the separate-credentials fields are enabled. When
        ' the box is unchecked, the handler has already cleared both fields.
        If txtSMTPPassword.Enabled = True AndAlso txtSMTPPassword.Text <> txtSMTPPasswordRepeat.Text Then
            txtSMTPPassword.Focus()
            Pronto.StandardDialogs.MsgBox.Show(oEmailClientStrings.msg_YourPasswordsDidNotMatch, oEmailClientStrings.msg_YourPasswordsDidNotMatch, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, AddressOf SMTPPasswordNotMatchDialogResult)
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Validators run in this order and the first failure ends the save, so the user sees one
    ''' message at a time and nothing is written until every check passes. Only the selected
    ''' protocol's server and port are checked.
    ''' </summary>
    Private Function SetAccountData() As Boolean
        If Not ValidateEmailAddress() Then
            Return False
        End If
        If IsAccountAlreadyDefined() Then
            Return False
        End If
        If Not ValidateAccountName() Then
            Return False
        End If
        If Not ValidateYourName() Then
            Return False
        End If

        If chkUseImap.Checked = True Then
            If Not ValidateIMAPServerName() Then
                Return False
            End If
            If Not ValidateIMAPPort() Then
                Return False
            End If
        Else 'Validate POP settings
            If Not ValidatePOPServerName() Then
                Return False
            End If
            If Not ValidatePOPPort() Then
                Return False
            End If
        End If

        If Not ValidateSMTPServerName() Then
            Return False
        End If
        If Not ValidateSMTPPort() Then
            Return False
        End If
        If Not ValidateUserName() Then
            Return False
        End If
        If Not ValidatePasswords() Then
            Return False
        End If

        ' From this point all input is valid, and the fields are copied into the shared account
        ' object.
        oMailAccount.sAccountName = Me.txtName.Text()
        oMailAccount.sYourName = txtYourName.Text()
        oMailAccount.sEmailAddress = txtEmailAddress.Text

        ' The protocol that is not in use has its address, port, user and password cleared. On the
        ' next load, FillAccountDataToControls therefore picks the protocol again from which
        ' address is non-empty.
        oMailAccount.oIMAPSettings.sIMAPAddr = IIf(chkUseImap.Checked = True, txtIMAPAddress.Text, "")
        oMailAccount.oIMAPSettings.sIMAPPort = IIf(chkUseImap.Checked = True, txtIMAPPort.Text, "")
        oMailAccount.oIMAPSettings.sIMAPUser = IIf(chkUseImap.Checked = True, txtUserName.Text, "")
        oMailAccount.oIMAPSettings.sIMAPPass = IIf(chkUseImap.Checked = True, txtPassword.Text, "")

        oMailAccount.oPOPSettings.sPOPAddr = IIf(chkUsePOP.Checked = True, txtPOPAddress.Text, "")
        oMailAccount.oPOPSettings.sPOPPort = IIf(chkUsePOP.Checked = True, txtPOPPort.Text, "")
        oMailAccount.oPOPSettings.sPOPUser = IIf(chkUsePOP.Checked = True, txtUserName.Text, "")
        oMailAccount.oPOPSettings.sPOPPass = IIf(chkUsePOP.Checked = True, txtPassword.Text, "")

        ' Only the chosen protocol takes the receive flag and its SSL setting; the other protocol
        ' is forced inactive. The leave-on-server option is saved only for POP.
        If chkUseImap.Checked = True Then
            oMailAccount.oIMAPSettings.bActive = chkIncludeThisAccountWhenReceivingMessages.Checked
            oMailAccount.oIMAPSettings.bUseSSL = chkUseSSL.Checked
            oMailAccount.oPOPSettings.bActive = False
        Else
            oMailAccount.oPOPSettings.bActive = chkIncludeThisAccountWhenReceivingMessages.Checked
            oMailAccount.oIMAPSettings.bActive = False
            oMailAccount.oPOPSettings.bUseSSL = chkPOPUseSSL.Checked
            oMailAccount.oPOPSettings.bLeaveReceivedMessagesOnTheServer = Me.chkLeaveMessagesOnTheServer.Checked
        End If

        oMailAccount.oSMTPSettings.sSMTPAddr = txtSMTPAddress.Text
        oMailAccount.oSMTPSettings.sSMTPPort = txtSMTPPort.Text
        oMailAccount.oSMTPSettings.bDifferentUserAndPasswordForSMTP = Me.chkDifferentUserAndPasswordForSMTP.Checked

        ' Without separate SMTP credentials, SMTP stores a copy of the main user name and
        ' password.
        If Me.chkDifferentUserAndPasswordForSMTP.Checked = True Then
            oMailAccount.oSMTPSettings.sSMTPUser = Me.txtSMTPUserName.Text
            oMailAccount.oSMTPSettings.sSMTPPass = Me.txtSMTPPassword.Text
        Else
            oMailAccount.oSMTPSettings.sSMTPUser = Me.txtUserName.Text
            oMailAccount.oSMTPSettings.sSMTPPass = Me.txtPassword.Text
        End If

        oMailAccount.oSMTPSettings.bActive = chkIncludeThisAccountWhenSendingMessages.Checked

        oMailAccount.oSMTPSettings.bUseSSL = chkSMTPuseSSL.Checked

        oMailAccount.bCheckForNewMessages = chkCheckForNewMessages.Checked
        ' CInt converts the selected list text, so both lists need a selected item here.
        oMailAccount.iCheckForNewMessagesMinutesInterval = CInt(lstCheckEveryNMinutes.SelectedItem)

        oMailAccount.MaximumSizeOfAttachmentsInMB = CInt(Me.lstMaximumSizeOfAttachementsForAMessageMB.SelectedItem)

        ' Marks the account as edited for code that reads bTouched.
        oMailAccount.bTouched = True

        ' The form is hidden before the event is raised, so handlers run with the dialog already
        ' closed.
        HideMe()

        If bNewMailAccount = True Then
            RaiseEvent NewMailAccount(oMailAccount)
        Else
            RaiseEvent MailAccountDataChanged()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Must be called before the form is shown. It stores the edit context and loads the controls.
    ''' ByRef makes no difference here because the parameter is only read.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub InitAccountSettingsForm(ByRef oAccount As DirectMailClient.Email.Tools.Account, ByVal oAllAccounts As DirectMailClient.Email.Tools.Accounts, ByVal bNewAccount As Boolean)
        bNewMailAccount = bNewAccount
        oAllMailAccounts = oAllAccounts

        oMailAccount = oAccount

        FillAccountDataToControls()

        txtName.Focus()

    End Sub
    ''' <summary>
    ''' SetAccountData returns False after showing a validation message, and the form then stays
    ''' open for correction.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If SetAccountData() Then
            HideMe()
        End If
    End Sub
    ''' <summary>
    ''' Unchecking clears the separate SMTP credentials, so those fields cannot hold old values that
    ''' SetAccountData would ignore.
    ''' </summary>
    Private Sub chkDifferentUserAndPasswordForSMTP_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDifferentUserAndPasswordForSMTP.CheckedChanged
        If Me.chkDifferentUserAndPasswordForSMTP.Checked = False Then
            Me.txtSMTPUserName.Text = ""
            Me.txtSMTPPassword.Text = ""
            Me.txtSMTPPasswordRepeat.Text = ""
        End If
        Me.txtSMTPUserName.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
        Me.txtSMTPPassword.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
        Me.txtSMTPPasswordRepeat.Enabled = Me.chkDifferentUserAndPasswordForSMTP.Checked
    End Sub

    ''' <summary>
    ''' Enables the IMAP or the POP controls from chkUseImap alone and sets chkUsePOP to the
    ''' opposite value.
    ''' </summary>
    Private Sub SetControlsState()
        Dim bUseIMAP As Boolean
        bUseIMAP = chkUseImap.Checked
        txtIMAPAddress.Enabled = bUseIMAP
        txtIMAPPort.Enabled = bUseIMAP
        chkUseSSL.Enabled = bUseIMAP
        chkUseImap.Checked = bUseIMAP
        txtPOPAddress.Enabled = Not bUseIMAP
        txtPOPPort.Enabled = Not bUseIMAP
        chkPOPUseSSL.Enabled = Not bUseIMAP
        chkUsePOP.Checked = Not bUseIMAP

        ' Fills in a standard port only when the field is empty: 993 with SSL or 143 without, and
        ' 995 or 110 for POP below. A port the user typed is left alone.
        If bUseIMAP AndAlso String.IsNullOrEmpty(txtIMAPPort.Text) Then
            If chkUseSSL.Checked = True Then
                txtIMAPPort.Text = "993"
            Else : txtIMAPPort.Text = "143"
            End If
        End If
        ' Advanced settings exist only for IMAP, and leaving messages on the server applies only
        ' to POP.
        btnAdvancedSettings.Enabled = bUseIMAP

        If Not bUseIMAP AndAlso String.IsNullOrEmpty(txtPOPPort.Text) Then
            If chkPOPUseSSL.Checked = True Then
                txtPOPPort.Text = "995"
            Else : txtPOPPort.Text = "110"
            End If
        End If

        chkLeaveMessagesOnTheServer.Enabled = Not bUseIMAP
    End Sub
    ''' <summary>
    ''' The two protocol boxes act as a pair. Setting chkUsePOP raises its handler, which sets
    ''' chkUseImap to the value it already has, so the chain stops after one round.
    ''' </summary>
    Private Sub chkUseImap_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseImap.CheckedChanged
        chkUsePOP.Checked = Not chkUseImap.Checked

        SetControlsState()

    End Sub
    Private Sub chkUsePOP_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUsePOP.CheckedChanged
        chkUseImap.Checked = Not chkUsePOP.Checked

        SetControlsState()
    End Sub

    ''' <summary>
    ''' Toggling SSL always overwrites the port with the standard one, so a custom POP port is
    ''' replaced.
    ''' </summary>
    Private Sub chkPOPUseSSL_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPOPUseSSL.CheckedChanged
        If chkPOPUseSSL.Checked = True Then
            txtPOPPort.Text = "995"
        Else
            txtPOPPort.Text = "110"
        End If
    End Sub

    Private Sub chkUseSSL_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseSSL.CheckedChanged
        If Me.chkUseSSL.Checked = True Then
            txtIMAPPort.Text = "993"
        Else
            txtIMAPPort.Text = "143"
        End If
    End Sub

    ''' <summary>
    ''' The reverse link: typing a standard port sets SSL to match, and any other port leaves the
    ''' box as it is. Setting the box from here writes the same port again, which raises no further
    ''' change.
    ''' </summary>
    Private Sub txtIMAPPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIMAPPort.TextChanged
        If txtIMAPPort.Text = "993" Then
            Me.chkUseSSL.Checked = True
        ElseIf txtIMAPPort.Text = "143" Then
            Me.chkUseSSL.Checked = False
        End If
    End Sub

    Private Sub txtPOPPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPOPPort.TextChanged
        If txtPOPPort.Text = "995" Then
            Me.chkPOPUseSSL.Checked = True
        ElseIf txtPOPPort.Text = "110" Then
            Me.chkPOPUseSSL.Checked = False
        End If
    End Sub

    Private Sub chkSMTPuseSSL_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSMTPuseSSL.CheckedChanged
        If Me.chkSMTPuseSSL.Checked = True Then
            txtSMTPPort.Text = "465"
        Else
            txtSMTPPort.Text = "25"
        End If
    End Sub

    ''' <summary>
    ''' Only 465 turns SMTP SSL on. Typing 25 does not clear it, unlike the IMAP and POP port
    ''' handlers.
    ''' </summary>
    Private Sub txtSMTPPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSMTPPort.TextChanged
        If txtSMTPPort.Text = "465" Then
            chkSMTPuseSSL.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' A new account is not yet in the saved list, so advanced settings are refused with a message
    ''' instead of raising the event.
    ''' </summary>
    Private Sub btnAdvancedSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdvancedSettings.Click
        If bNewMailAccount = True Then
            Pronto.StandardDialogs.MsgBox.Show(oEmailClientStrings.msg_ThisSettingsAreAvailableOnlyAfterYouSaveTheAccountsList, oEmailClientStrings.msg_ThisSettingsAreAvailableOnlyAfterYouSaveTheAccountsList, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
        Else
            RaiseEvent StartIMAPAdvancedSettings(oMailAccount)
        End If

    End Sub

    Private Sub chkCheckForNewMessages_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCheckForNewMessages.CheckedChanged
        Me.lblCheckIntervalInMinutes.Enabled = Me.chkCheckForNewMessages.Checked
        Me.lstCheckEveryNMinutes.Enabled = Me.chkCheckForNewMessages.Checked
    End Sub
    ''' <summary>
    ''' Removes any entries with this form's name before adding one, so the shared list holds this
    ''' name once.
    ''' </summary>
    Public Sub ShowMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If

        frmDirectEmailClient.listofShownForms.Add(Me.Name)

        Me.Show()
    End Sub

    ''' <summary>
    ''' Removes this form's name from the shared list and hides the form without disposing it, so
    ''' the same instance can be shown again.
    ''' </summary>
    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        Me.Hide()
    End Sub
    ''' <summary>
    ''' bFormActive is public, so other code can tell whether this dialog has focus.
    ''' </summary>
    Private Sub frmAccountSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        bFormActive = True

    End Sub

    Private Sub frmAccountSettings_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        bFormActive = False
    End Sub

End Class
