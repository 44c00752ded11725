<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class frmAccountSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPOP = New System.Windows.Forms.Label()
        Me.lblSMTPServer = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.btnOK = New Pronto.Controls.Button()
        Me.btnCancel = New Pronto.Controls.Button()
        Me.txtPOPAddress = New Pronto.Controls.TextBox()
        Me.txtSMTPAddress = New Pronto.Controls.TextBox()
        Me.txtUserName = New Pronto.Controls.TextBox()
        Me.txtPassword = New Pronto.Controls.TextBox()
        Me.txtEmailAddress = New Pronto.Controls.TextBox()
        Me.lblEmailAddress = New System.Windows.Forms.Label()
        Me.lblAccountName = New System.Windows.Forms.Label()
        Me.txtName = New Pronto.Controls.TextBox()
        Me.chkDifferentUserAndPasswordForSMTP = New Pronto.Controls.CheckBox()
        Me.txtSMTPPassword = New Pronto.Controls.TextBox()
        Me.txtSMTPUserName = New Pronto.Controls.TextBox()
        Me.lblSMTPPassword = New System.Windows.Forms.Label()
        Me.lblSMTPUserName = New System.Windows.Forms.Label()
        Me.txtYourName = New Pronto.Controls.TextBox()
        Me.lblYourName = New System.Windows.Forms.Label()
        Me.chkLeaveMessagesOnTheServer = New Pronto.Controls.CheckBox()
        Me.txtPOPPort = New Pronto.Controls.TextBox()
        Me.lblPopPort = New System.Windows.Forms.Label()
        Me.txtSMTPPort = New Pronto.Controls.TextBox()
        Me.lblSMTPPort = New System.Windows.Forms.Label()
        Me.txtPasswordRepeat = New Pronto.Controls.TextBox()
        Me.lblPasswordRepeat = New System.Windows.Forms.Label()
        Me.txtSMTPPasswordRepeat = New Pronto.Controls.TextBox()
        Me.lblSMTPPasswordRepeat = New System.Windows.Forms.Label()
        Me.chkIncludeThisAccountWhenReceivingMessages = New Pronto.Controls.CheckBox()
        Me.chkIncludeThisAccountWhenSendingMessages = New Pronto.Controls.CheckBox()
        Me.chkUseImap = New Pronto.Controls.CheckBox()
        Me.chkUsePOP = New Pronto.Controls.CheckBox()
        Me.txtIMAPPort = New Pronto.Controls.TextBox()
        Me.lblIMAPPort = New System.Windows.Forms.Label()
        Me.txtIMAPAddress = New Pronto.Controls.TextBox()
        Me.lblIMAPAddress = New System.Windows.Forms.Label()
        Me.chkUseSSL = New Pronto.Controls.CheckBox()
        Me.btnAdvancedSettings = New Pronto.Controls.Button()
        Me.chkCheckForNewMessages = New Pronto.Controls.CheckBox()
        Me.lstCheckEveryNMinutes = New Pronto.Controls.ListBox()
        Me.lblCheckIntervalInMinutes = New System.Windows.Forms.Label()
        Me.chkSMTPuseSSL = New Pronto.Controls.CheckBox()
        Me.chkPOPUseSSL = New Pronto.Controls.CheckBox()
        Me.lblMaximumSizeOfAttachementsForAMessageMB = New System.Windows.Forms.Label()
        Me.lstMaximumSizeOfAttachementsForAMessageMB = New Pronto.Controls.ListBox()
        Me.SuspendLayout()
        '
        'lblPOP
        '
        Me.lblPOP.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblPOP.Location = New System.Drawing.Point(3, 93)
        Me.lblPOP.Name = "lblPOP"
        Me.lblPOP.Size = New System.Drawing.Size(62, 19)
        Me.lblPOP.Text = "POP server:"
        '
        'lblSMTPServer
        '
        Me.lblSMTPServer.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblSMTPServer.Location = New System.Drawing.Point(2, 117)
        Me.lblSMTPServer.Name = "lblSMTPServer"
        Me.lblSMTPServer.Size = New System.Drawing.Size(72, 20)
        Me.lblSMTPServer.Text = "SMTP Server:"
        '
        'lblUserName
        '
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblUserName.Location = New System.Drawing.Point(-1, 138)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(76, 20)
        Me.lblUserName.Text = "User name:"
        '
        'lblPassword
        '
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblPassword.Location = New System.Drawing.Point(168, 141)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(60, 20)
        Me.lblPassword.Text = "Password:"
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.btnOK.Location = New System.Drawing.Point(168, 377)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(42, 16)
        Me.btnOK.TabIndex = 28
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.btnCancel.Location = New System.Drawing.Point(216, 378)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(54, 16)
        Me.btnCancel.TabIndex = 29
        Me.btnCancel.Text = "Cancel"
        '
        'txtPOPAddress
        '
        Me.txtPOPAddress.Enabled = False
        Me.txtPOPAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtPOPAddress.Location = New System.Drawing.Point(62, 93)
        Me.txtPOPAddress.Name = "txtPOPAddress"
        Me.txtPOPAddress.Size = New System.Drawing.Size(123, 18)
        Me.txtPOPAddress.TabIndex = 8
        '
        'txtSMTPAddress
        '
        Me.txtSMTPAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtSMTPAddress.Location = New System.Drawing.Point(62, 117)
        Me.txtSMTPAddress.Name = "txtSMTPAddress"
        Me.txtSMTPAddress.Size = New System.Drawing.Size(123, 18)
        Me.txtSMTPAddress.TabIndex = 11
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtUserName.Location = New System.Drawing.Point(61, 138)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(92, 18)
        Me.txtUserName.TabIndex = 14
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtPassword.Location = New System.Drawing.Point(222, 143)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(75, 18)
        Me.txtPassword.TabIndex = 15
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtEmailAddress.Location = New System.Drawing.Point(79, 27)
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.Size = New System.Drawing.Size(222, 18)
        Me.txtEmailAddress.TabIndex = 2
        '
        'lblEmailAddress
        '
        Me.lblEmailAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblEmailAddress.Location = New System.Drawing.Point(6, 26)
        Me.lblEmailAddress.Name = "lblEmailAddress"
        Me.lblEmailAddress.Size = New System.Drawing.Size(75, 15)
        Me.lblEmailAddress.Text = "Email address:"
        '
        'lblAccountName
        '
        Me.lblAccountName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblAccountName.Location = New System.Drawing.Point(6, 3)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(43, 19)
        Me.lblAccountName.Text = "Account Name:"
        '
        'txtName
        '
        Me.txtName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtName.Location = New System.Drawing.Point(43, 3)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(94, 18)
        Me.txtName.TabIndex = 0
        '
        'chkDifferentUserAndPasswordForSMTP
        '
        Me.chkDifferentUserAndPasswordForSMTP.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkDifferentUserAndPasswordForSMTP.Location = New System.Drawing.Point(-1, 179)
        Me.chkDifferentUserAndPasswordForSMTP.Name = "chkDifferentUserAndPasswordForSMTP"
        Me.chkDifferentUserAndPasswordForSMTP.Size = New System.Drawing.Size(186, 18)
        Me.chkDifferentUserAndPasswordForSMTP.TabIndex = 17
        Me.chkDifferentUserAndPasswordForSMTP.Text = "Different SMTP user and password"
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Enabled = False
        Me.txtSMTPPassword.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtSMTPPassword.Location = New System.Drawing.Point(222, 201)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSMTPPassword.Size = New System.Drawing.Size(75, 18)
        Me.txtSMTPPassword.TabIndex = 19
        '
        'txtSMTPUserName
        '
        Me.txtSMTPUserName.Enabled = False
        Me.txtSMTPUserName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtSMTPUserName.Location = New System.Drawing.Point(81, 198)
        Me.txtSMTPUserName.Name = "txtSMTPUserName"
        Me.txtSMTPUserName.Size = New System.Drawing.Size(75, 18)
        Me.txtSMTPUserName.TabIndex = 18
        '
        'lblSMTPPassword
        '
        Me.lblSMTPPassword.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblSMTPPassword.Location = New System.Drawing.Point(184, 201)
        Me.lblSMTPPassword.Name = "lblSMTPPassword"
        Me.lblSMTPPassword.Size = New System.Drawing.Size(44, 20)
        Me.lblSMTPPassword.Text = "SMTP password:"
        '
        'lblSMTPUserName
        '
        Me.lblSMTPUserName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblSMTPUserName.Location = New System.Drawing.Point(2, 198)
        Me.lblSMTPUserName.Name = "lblSMTPUserName"
        Me.lblSMTPUserName.Size = New System.Drawing.Size(94, 20)
        Me.lblSMTPUserName.Text = "SMTP user name:"
        '
        'txtYourName
        '
        Me.txtYourName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtYourName.Location = New System.Drawing.Point(180, 6)
        Me.txtYourName.Name = "txtYourName"
        Me.txtYourName.Size = New System.Drawing.Size(121, 18)
        Me.txtYourName.TabIndex = 1
        '
        'lblYourName
        '
        Me.lblYourName.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblYourName.Location = New System.Drawing.Point(140, 6)
        Me.lblYourName.Name = "lblYourName"
        Me.lblYourName.Size = New System.Drawing.Size(92, 19)
        Me.lblYourName.Text = "Your Name:"
        '
        'chkLeaveMessagesOnTheServer
        '
        Me.chkLeaveMessagesOnTheServer.Enabled = False
        Me.chkLeaveMessagesOnTheServer.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkLeaveMessagesOnTheServer.Location = New System.Drawing.Point(-4, 348)
        Me.chkLeaveMessagesOnTheServer.Name = "chkLeaveMessagesOnTheServer"
        Me.chkLeaveMessagesOnTheServer.Size = New System.Drawing.Size(203, 25)
        Me.chkLeaveMessagesOnTheServer.TabIndex = 26
        Me.chkLeaveMessagesOnTheServer.Text = "Leave received messages on the server"
        '
        'txtPOPPort
        '
        Me.txtPOPPort.Enabled = False
        Me.txtPOPPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtPOPPort.Location = New System.Drawing.Point(291, 98)
        Me.txtPOPPort.Name = "txtPOPPort"
        Me.txtPOPPort.Size = New System.Drawing.Size(40, 18)
        Me.txtPOPPort.TabIndex = 10
        Me.txtPOPPort.Text = "110"
        '
        'lblPopPort
        '
        Me.lblPopPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblPopPort.Location = New System.Drawing.Point(248, 98)
        Me.lblPopPort.Name = "lblPopPort"
        Me.lblPopPort.Size = New System.Drawing.Size(51, 19)
        Me.lblPopPort.Text = "POP port:"
        '
        'txtSMTPPort
        '
        Me.txtSMTPPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtSMTPPort.Location = New System.Drawing.Point(291, 124)
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.txtSMTPPort.Size = New System.Drawing.Size(40, 18)
        Me.txtSMTPPort.TabIndex = 13
        Me.txtSMTPPort.Text = "25"
        '
        'lblSMTPPort
        '
        Me.lblSMTPPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblSMTPPort.Location = New System.Drawing.Point(245, 124)
        Me.lblSMTPPort.Name = "lblSMTPPort"
        Me.lblSMTPPort.Size = New System.Drawing.Size(58, 19)
        Me.lblSMTPPort.Text = "SMTP port:"
        '
        'txtPasswordRepeat
        '
        Me.txtPasswordRepeat.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtPasswordRepeat.Location = New System.Drawing.Point(222, 164)
        Me.txtPasswordRepeat.Name = "txtPasswordRepeat"
        Me.txtPasswordRepeat.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordRepeat.Size = New System.Drawing.Size(75, 18)
        Me.txtPasswordRepeat.TabIndex = 16
        '
        'lblPasswordRepeat
        '
        Me.lblPasswordRepeat.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblPasswordRepeat.Location = New System.Drawing.Point(168, 162)
        Me.lblPasswordRepeat.Name = "lblPasswordRepeat"
        Me.lblPasswordRepeat.Size = New System.Drawing.Size(60, 20)
        Me.lblPasswordRepeat.Text = "Password repeat:"
        '
        'txtSMTPPasswordRepeat
        '
        Me.txtSMTPPasswordRepeat.Enabled = False
        Me.txtSMTPPasswordRepeat.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtSMTPPasswordRepeat.Location = New System.Drawing.Point(222, 223)
        Me.txtSMTPPasswordRepeat.Name = "txtSMTPPasswordRepeat"
        Me.txtSMTPPasswordRepeat.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSMTPPasswordRepeat.Size = New System.Drawing.Size(75, 18)
        Me.txtSMTPPasswordRepeat.TabIndex = 20
        '
        'lblSMTPPasswordRepeat
        '
        Me.lblSMTPPasswordRepeat.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblSMTPPasswordRepeat.Location = New System.Drawing.Point(178, 219)
        Me.lblSMTPPasswordRepeat.Name = "lblSMTPPasswordRepeat"
        Me.lblSMTPPasswordRepeat.Size = New System.Drawing.Size(44, 20)
        Me.lblSMTPPasswordRepeat.Text = "SMTP password repeat:"
        '
        'chkIncludeThisAccountWhenReceivingMessages
        '
        Me.chkIncludeThisAccountWhenReceivingMessages.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkIncludeThisAccountWhenReceivingMessages.Location = New System.Drawing.Point(-4, 297)
        Me.chkIncludeThisAccountWhenReceivingMessages.Name = "chkIncludeThisAccountWhenReceivingMessages"
        Me.chkIncludeThisAccountWhenReceivingMessages.Size = New System.Drawing.Size(226, 25)
        Me.chkIncludeThisAccountWhenReceivingMessages.TabIndex = 23
        Me.chkIncludeThisAccountWhenReceivingMessages.Text = "Include this account when receiving messages"
        '
        'chkIncludeThisAccountWhenSendingMessages
        '
        Me.chkIncludeThisAccountWhenSendingMessages.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkIncludeThisAccountWhenSendingMessages.Location = New System.Drawing.Point(-4, 278)
        Me.chkIncludeThisAccountWhenSendingMessages.Name = "chkIncludeThisAccountWhenSendingMessages"
        Me.chkIncludeThisAccountWhenSendingMessages.Size = New System.Drawing.Size(226, 25)
        Me.chkIncludeThisAccountWhenSendingMessages.TabIndex = 22
        Me.chkIncludeThisAccountWhenSendingMessages.Text = "Include this account when sending messages"
        '
        'chkUseImap
        '
        Me.chkUseImap.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkUseImap.Location = New System.Drawing.Point(6, 51)
        Me.chkUseImap.Name = "chkUseImap"
        Me.chkUseImap.Size = New System.Drawing.Size(86, 13)
        Me.chkUseImap.TabIndex = 3
        Me.chkUseImap.Text = "Use IMAP"
        '
        'chkUsePOP
        '
        Me.chkUsePOP.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkUsePOP.Location = New System.Drawing.Point(99, 51)
        Me.chkUsePOP.Name = "chkUsePOP"
        Me.chkUsePOP.Size = New System.Drawing.Size(86, 13)
        Me.chkUsePOP.TabIndex = 4
        Me.chkUsePOP.Text = "Use POP"
        '
        'txtIMAPPort
        '
        Me.txtIMAPPort.Enabled = False
        Me.txtIMAPPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtIMAPPort.Location = New System.Drawing.Point(291, 74)
        Me.txtIMAPPort.Name = "txtIMAPPort"
        Me.txtIMAPPort.Size = New System.Drawing.Size(40, 18)
        Me.txtIMAPPort.TabIndex = 7
        Me.txtIMAPPort.Text = "110"
        '
        'lblIMAPPort
        '
        Me.lblIMAPPort.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblIMAPPort.Location = New System.Drawing.Point(245, 74)
        Me.lblIMAPPort.Name = "lblIMAPPort"
        Me.lblIMAPPort.Size = New System.Drawing.Size(51, 19)
        Me.lblIMAPPort.Text = "IMAP port:"
        '
        'txtIMAPAddress
        '
        Me.txtIMAPAddress.Enabled = False
        Me.txtIMAPAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtIMAPAddress.Location = New System.Drawing.Point(62, 70)
        Me.txtIMAPAddress.Name = "txtIMAPAddress"
        Me.txtIMAPAddress.Size = New System.Drawing.Size(123, 18)
        Me.txtIMAPAddress.TabIndex = 5
        '
        'lblIMAPAddress
        '
        Me.lblIMAPAddress.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblIMAPAddress.Location = New System.Drawing.Point(3, 70)
        Me.lblIMAPAddress.Name = "lblIMAPAddress"
        Me.lblIMAPAddress.Size = New System.Drawing.Size(62, 19)
        Me.lblIMAPAddress.Text = "IMAP server:"
        '
        'chkUseSSL
        '
        Me.chkUseSSL.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkUseSSL.Location = New System.Drawing.Point(188, 70)
        Me.chkUseSSL.Name = "chkUseSSL"
        Me.chkUseSSL.Size = New System.Drawing.Size(55, 22)
        Me.chkUseSSL.TabIndex = 6
        Me.chkUseSSL.Text = "Secure"
        '
        'btnAdvancedSettings
        '
        Me.btnAdvancedSettings.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.btnAdvancedSettings.Location = New System.Drawing.Point(7, 375)
        Me.btnAdvancedSettings.Name = "btnAdvancedSettings"
        Me.btnAdvancedSettings.Size = New System.Drawing.Size(112, 16)
        Me.btnAdvancedSettings.TabIndex = 27
        Me.btnAdvancedSettings.Text = "Advanced IMAP settings"
        '
        'chkCheckForNewMessages
        '
        Me.chkCheckForNewMessages.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkCheckForNewMessages.Location = New System.Drawing.Point(-4, 317)
        Me.chkCheckForNewMessages.Name = "chkCheckForNewMessages"
        Me.chkCheckForNewMessages.Size = New System.Drawing.Size(141, 25)
        Me.chkCheckForNewMessages.TabIndex = 24
        Me.chkCheckForNewMessages.Text = "Check for new messages"
        '
        'lstCheckEveryNMinutes
        '
        Me.lstCheckEveryNMinutes.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lstCheckEveryNMinutes.Items.Add("5")
        Me.lstCheckEveryNMinutes.Items.Add("10")
        Me.lstCheckEveryNMinutes.Items.Add("15")
        Me.lstCheckEveryNMinutes.Items.Add("20")
        Me.lstCheckEveryNMinutes.Items.Add("25")
        Me.lstCheckEveryNMinutes.Items.Add("30")
        Me.lstCheckEveryNMinutes.Location = New System.Drawing.Point(167, 338)
        Me.lstCheckEveryNMinutes.Name = "lstCheckEveryNMinutes"
        Me.lstCheckEveryNMinutes.Size = New System.Drawing.Size(74, 13)
        Me.lstCheckEveryNMinutes.TabIndex = 25
        '
        'lblCheckIntervalInMinutes
        '
        Me.lblCheckIntervalInMinutes.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblCheckIntervalInMinutes.Location = New System.Drawing.Point(58, 334)
        Me.lblCheckIntervalInMinutes.Name = "lblCheckIntervalInMinutes"
        Me.lblCheckIntervalInMinutes.Size = New System.Drawing.Size(114, 18)
        Me.lblCheckIntervalInMinutes.Text = "Check interval in minutes"
        '
        'chkSMTPuseSSL
        '
        Me.chkSMTPuseSSL.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkSMTPuseSSL.Location = New System.Drawing.Point(188, 118)
        Me.chkSMTPuseSSL.Name = "chkSMTPuseSSL"
        Me.chkSMTPuseSSL.Size = New System.Drawing.Size(55, 22)
        Me.chkSMTPuseSSL.TabIndex = 12
        Me.chkSMTPuseSSL.Text = "Secure"
        '
        'chkPOPUseSSL
        '
        Me.chkPOPUseSSL.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkPOPUseSSL.Location = New System.Drawing.Point(188, 93)
        Me.chkPOPUseSSL.Name = "chkPOPUseSSL"
        Me.chkPOPUseSSL.Size = New System.Drawing.Size(55, 22)
        Me.chkPOPUseSSL.TabIndex = 9
        Me.chkPOPUseSSL.Text = "Secure"
        '
        'lblMaximumSizeOfAttachementsForAMessageMB
        '
        Me.lblMaximumSizeOfAttachementsForAMessageMB.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblMaximumSizeOfAttachementsForAMessageMB.Location = New System.Drawing.Point(5, 245)
        Me.lblMaximumSizeOfAttachementsForAMessageMB.Name = "lblMaximumAttachementsForAnEmailMB"
        Me.lblMaximumSizeOfAttachementsForAMessageMB.Size = New System.Drawing.Size(201, 16)
        Me.lblMaximumSizeOfAttachementsForAMessageMB.Text = "Don't download messages with total attachments size larger than (in MB):"
        '
        'lstMaximumSizeOfAttachementsForAMessageMB
        '
        Me.lstMaximumSizeOfAttachementsForAMessageMB.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lstMaximumSizeOfAttachementsForAMessageMB.Location = New System.Drawing.Point(211, 249)
        Me.lstMaximumSizeOfAttachementsForAMessageMB.Name = "lstMaximumAttachementsForAnEmailMB"
        Me.lstMaximumSizeOfAttachementsForAMessageMB.Size = New System.Drawing.Size(63, 13)
        Me.lstMaximumSizeOfAttachementsForAMessageMB.TabIndex = 21
        '
        'frmAccountSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(338, 407)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMaximumSizeOfAttachementsForAMessageMB)
        Me.Controls.Add(Me.lstMaximumSizeOfAttachementsForAMessageMB)
        Me.Controls.Add(Me.chkPOPUseSSL)
        Me.Controls.Add(Me.chkSMTPuseSSL)
        Me.Controls.Add(Me.lblCheckIntervalInMinutes)
        Me.Controls.Add(Me.lstCheckEveryNMinutes)
        Me.Controls.Add(Me.chkCheckForNewMessages)
        Me.Controls.Add(Me.btnAdvancedSettings)
        Me.Controls.Add(Me.chkUseSSL)
        Me.Controls.Add(Me.txtIMAPPort)
        Me.Controls.Add(Me.lblIMAPPort)
        Me.Controls.Add(Me.txtIMAPAddress)
        Me.Controls.Add(Me.lblIMAPAddress)
        Me.Controls.Add(Me.chkUsePOP)
        Me.Controls.Add(Me.chkUseImap)
        Me.Controls.Add(Me.chkIncludeThisAccountWhenSendingMessages)
        Me.Controls.Add(Me.chkIncludeThisAccountWhenReceivingMessages)
        Me.Controls.Add(Me.txtSMTPPasswordRepeat)
        Me.Controls.Add(Me.lblSMTPPasswordRepeat)
        Me.Controls.Add(Me.txtPasswordRepeat)
        Me.Controls.Add(Me.lblPasswordRepeat)
        Me.Controls.Add(Me.txtSMTPPort)
        Me.Controls.Add(Me.lblSMTPPort)
        Me.Controls.Add(Me.txtPOPPort)
        Me.Controls.Add(Me.lblPopPort)
        Me.Controls.Add(Me.chkLeaveMessagesOnTheServer)
        Me.Controls.Add(Me.txtYourName)
        Me.Controls.Add(Me.lblYourName)
        Me.Controls.Add(Me.txtSMTPPassword)
        Me.Controls.Add(Me.txtSMTPUserName)
        Me.Controls.Add(Me.lblSMTPPassword)
        Me.Controls.Add(Me.lblSMTPUserName)
        Me.Controls.Add(Me.chkDifferentUserAndPasswordForSMTP)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblAccountName)
        Me.Controls.Add(Me.txtEmailAddress)
        Me.Controls.Add(Me.lblEmailAddress)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.txtSMTPAddress)
        Me.Controls.Add(Me.txtPOPAddress)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblSMTPServer)
        Me.Controls.Add(Me.lblPOP)
        Me.Name = "frmAccountSettings"
        Me.Text = "Account settings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPOP As System.Windows.Forms.Label
    Friend WithEvents lblSMTPServer As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents btnOK As Pronto.Controls.Button
    Friend WithEvents btnCancel As Pronto.Controls.Button
    Friend WithEvents txtPOPAddress As Pronto.Controls.TextBox
    Friend WithEvents txtSMTPAddress As Pronto.Controls.TextBox
    Friend WithEvents txtUserName As Pronto.Controls.TextBox
    Friend WithEvents txtPassword As Pronto.Controls.TextBox
    Friend WithEvents txtEmailAddress As Pronto.Controls.TextBox
    Friend WithEvents lblEmailAddress As System.Windows.Forms.Label
    Friend WithEvents lblAccountName As System.Windows.Forms.Label
    Friend WithEvents txtName As Pronto.Controls.TextBox
    Friend WithEvents chkDifferentUserAndPasswordForSMTP As Pronto.Controls.CheckBox
    Friend WithEvents txtSMTPPassword As Pronto.Controls.TextBox
    Friend WithEvents txtSMTPUserName As Pronto.Controls.TextBox
    Friend WithEvents lblSMTPPassword As System.Windows.Forms.Label
    Friend WithEvents lblSMTPUserName As System.Windows.Forms.Label
    Friend WithEvents txtYourName As Pronto.Controls.TextBox
    Friend WithEvents lblYourName As System.Windows.Forms.Label
    Friend WithEvents chkLeaveMessagesOnTheServer As Pronto.Controls.CheckBox
    Friend WithEvents txtPOPPort As Pronto.Controls.TextBox
    Friend WithEvents lblPopPort As System.Windows.Forms.Label
    Friend WithEvents txtSMTPPort As Pronto.Controls.TextBox
    Friend WithEvents lblSMTPPort As System.Windows.Forms.Label
    Friend WithEvents txtPasswordRepeat As Pronto.Controls.TextBox
    Friend WithEvents lblPasswordRepeat As System.Windows.Forms.Label
    Friend WithEvents txtSMTPPasswordRepeat As Pronto.Controls.TextBox
    Friend WithEvents lblSMTPPasswordRepeat As System.Windows.Forms.Label
    Friend WithEvents chkIncludeThisAccountWhenReceivingMessages As Pronto.Controls.CheckBox
    Friend WithEvents chkIncludeThisAccountWhenSendingMessages As Pronto.Controls.CheckBox
    Friend WithEvents chkUseImap As Pronto.Controls.CheckBox
    Friend WithEvents chkUsePOP As Pronto.Controls.CheckBox
    Friend WithEvents txtIMAPPort As Pronto.Controls.TextBox
    Friend WithEvents lblIMAPPort As System.Windows.Forms.Label
    Friend WithEvents txtIMAPAddress As Pronto.Controls.TextBox
    Friend WithEvents lblIMAPAddress As System.Windows.Forms.Label
    Friend WithEvents chkUseSSL As Pronto.Controls.CheckBox
    Friend WithEvents btnAdvancedSettings As Pronto.Controls.Button
    Friend WithEvents chkCheckForNewMessages As Pronto.Controls.CheckBox
    Friend WithEvents lstCheckEveryNMinutes As Pronto.Controls.ListBox
    Friend WithEvents lblCheckIntervalInMinutes As System.Windows.Forms.Label
    Friend WithEvents chkSMTPuseSSL As Pronto.Controls.CheckBox
    Friend WithEvents chkPOPUseSSL As Pronto.Controls.CheckBox
    Friend WithEvents lblMaximumSizeOfAttachementsForAMessageMB As System.Windows.Forms.Label
    Friend WithEvents lstMaximumSizeOfAttachementsForAMessageMB As Pronto.Controls.ListBox
End Class
