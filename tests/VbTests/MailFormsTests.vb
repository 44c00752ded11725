Imports Xunit
Imports DirectMailClient.Email.Tools

''' <summary>The client's forms (005) on the running program's UI thread.</summary>
<Collection("Pronto started")>
Public Class MailFormsTests
    Private ReadOnly start As StartFixture

    Public Sub New(ByVal start As StartFixture)
        Me.start = start
    End Sub

    ''' <summary>frmAccountSettings' OK with a password repeat that differs keeps the account as it was.</summary>
    <Fact>
    Public Sub AccountSettings_RefusesPasswordsThatDoNotMatch()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim account As New Account
        Dim added As Boolean = False
        Dim refused As Boolean = False
        Pronto.Globals.ProntoMenu.Invoke(New MethodInvoker(
            Sub()
                Dim f As New SelleFen.frmAccountSettings(New SelleFen.clsEmailClientStrings)
                AddHandler f.NewMailAccount, Sub(a) added = True
                f.InitAccountSettingsForm(account, New Accounts, True)
                f.ShowMe()
                For Each field As String() In {({"txtName", "POP test"}), ({"txtYourName", "Tester"}), ({"txtEmailAddress", "mailtest@mail.test"}),
                                               ({"txtPOPAddress", "localhost"}), ({"txtPOPPort", "1110"}), ({"txtSMTPAddress", "localhost"}), ({"txtSMTPPort", "1025"}), ({"txtUserName", "mailtest"}),
                                               ({"txtPassword", "one"}), ({"txtPasswordRepeat", "two"})}
                    f.Controls(field(0)).Text = field(1)
                Next
                CType(f.Controls("btnOK"), Button).PerformClick()
                refused = Not added AndAlso String.IsNullOrEmpty(account.oPOPSettings.sPOPPass)
                ' the same entries with a matching repeat are taken
                f.Controls("txtPasswordRepeat").Text = "one"
                CType(f.Controls("btnOK"), Button).PerformClick()
                f.Dispose()
            End Sub))
        Assert.True(refused, "the account was saved with passwords that do not match")
        Assert.True(added)
        Assert.Equal("one", account.oPOPSettings.sPOPPass)
    End Sub

    ''' <summary>An account with Secure on a port that is not the standard one opens with that port.</summary>
    <Fact>
    Public Sub AccountSettings_ShowsTheStoredSecurePort()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim account As New Account
        With account.oIMAPSettings
            .bActive = True : .sIMAPAddr = "localhost" : .sIMAPPort = "1993" : .bUseSSL = True
        End With
        Dim port As String = Nothing
        Pronto.Globals.ProntoMenu.Invoke(New MethodInvoker(
            Sub()
                Dim f As New SelleFen.frmAccountSettings(New SelleFen.clsEmailClientStrings)
                f.InitAccountSettingsForm(account, New Accounts, False)
                port = f.Controls("txtIMAPPort").Text
                f.Dispose()
            End Sub))
        Assert.Equal("1993", port)
    End Sub

    Private Shared client As Form

    ''' <summary>
    ''' Opens the client (005) from the main menu item "Email Client", the POP and SMTP account in its
    ''' settings file, and chooses Receive as soon as the folder list is there; waits for
    ''' "N messages received" and for the receive's status box to end.
    ''' </summary>
    Private Sub Receive()
        BackToMainMenu(start)
        If client Is Nothing Then
            Dim settings As New Settings With {.Accounts = New Accounts}
            settings.Accounts.Items.Add(MailFixture.NewPopAccount())
            settings.Save(DirectMailClient.util.EC_ACCOUNTS_DATA_AND_SETTINGS_FILE_WITH_PATH)
        End If
        ClickMainMenu("Email Client")
        client = CType(OnUi(Function() Application.OpenForms.Cast(Of Form).First(Function(f) f.Name = "frmDirectEmailClient")), Form)
        ' a new storage card is taken for the mail (Yes)
        If WaitFor(Function() Shown().Contains("Storage Card"), 3) Then ProntoDevice.DeviceKeys.RunLine("joystick center")
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is client AndAlso CType(Ctl(client, "lstFolders"), ListBox).Items.Count > 0, 30), "the folder list did not come")
        Dim log As Long = LogLength()
        Click(client, "miReceive")
        Assert.True(WaitFor(Function() Shown().Contains(" messages received"), 60), "the receive did not end: " & String.Join(" | ", SpokenSince(log)))
        Assert.True(WaitFor(Function() CBool(M(GetType(Pronto.StandardDialogs.StatusBox), "IsFree")), 5), "the status box stayed")
        ProntoDevice.DeviceKeys.RunLine("joystick center")
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is client))
    End Sub

    Private Shared Function Inbox() As DirectMailClient.MailFolder
        Return CType(M(client, "oMailClient"), DirectMailClient.MailClient).folders.Inbox
    End Function

    <Fact>
    Public Sub Receive_ChosenAtOnceAfterOpening_EndsWithTheMessagesListed()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim subject As String = "pop " & Guid.NewGuid.ToString("N")
        MailFixture.Deliver(MailFixture.Eml(subject, "Hello by POP"))
        Receive()
        Dim m As DirectMailClient.MailMessage = CType(OnUi(Function() Inbox().messages.FirstOrDefault(Function(x) x.subject = subject)), DirectMailClient.MailMessage)
        Assert.NotNull(m)
        Assert.NotNull(DirectMailClient.PECDBHandler.Instance.GetLocalEmailMessageFromUID(m.messageID))
    End Sub

    ''' <summary>Forward of a received message with an attachment; the header is brought back over the
    ''' Editor (which the forward shows) by Header, To is filled and the forward is sent.</summary>
    <Fact>
    Public Sub Forward_HeaderOverTheEditor_SendsQuotedTextAndAttachment()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim subject As String = "forward " & Guid.NewGuid.ToString("N")
        MailFixture.Deliver(MailFixture.EmlWithAttachment(subject, "<" & Guid.NewGuid.ToString("N") & "@example.org>"))
        Receive()
        Dim header As Form = CType(M(client, "formNewEmail"), Form)
        Dim active As Func(Of Boolean) = Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is header
        MailFixture.PressingEvaluationNotice(
            Sub()
                DoUi(Sub() Inbox().CurrentMailMessage = Inbox().messages.First(Function(x) x.subject = subject))
                Click(client, "miForward")
                Assert.True(WaitFor(active, 60), "the forward's header did not come")
            End Sub)
        DoUi(Sub() Pronto.Editor.API.GetForegroundFile().Show())
        Assert.True(WaitFor(Function() Not active(), 5), "the Editor did not come to the front")
        Click(client, "mi_email_Header")
        Assert.True(WaitFor(active, 5), "Header did not bring the header form to the front")
        Assert.Equal("", Ctl(header, "txtTo").Text)
        ' typed into To, then on to Send
        DoUi(Sub()
                 Ctl(header, "txtTo").Focus()
                 Ctl(header, "txtTo").Text = "mailtest@mail.test"
                 Ctl(header, "btnSend").Focus()
             End Sub)
        ' the notice is answered until the forward is encoded (in the Outbox, or in Sent Items once sent)
        Dim root As String = DirectMailClient.EmailClientAppSettings.Instance.RootDirectoryPath
        Dim log As Long = LogLength()
        MailFixture.PressingEvaluationNotice(
            Sub()
                Click(header, "btnSend")
                Assert.True(WaitFor(Function() {"Outbox", "Sent Items"}.Any(Function(d) IO.Directory.GetFiles(root & d).Any(Function(f) IO.File.ReadAllText(f).Contains("Subject: FW:" & subject))), 60), "the forward was not encoded")
            End Sub)
        ' read from the speech: the notice's presser may already have answered the box
        Assert.True(WaitFor(Function() SpokenSince(log).Any(Function(t) t.Contains("1 Messages were sent")), 60), "the forward was not sent: " & String.Join(" | ", SpokenSince(log)))
        If WaitFor(Function() Shown().Contains("1 Messages were sent"), 1) Then ProntoDevice.DeviceKeys.RunLine("joystick center")
        Dim sent As String = {"new", "cur"}.SelectMany(Function(d) IO.Directory.GetFiles("/var/lib/mail-test/mailtest/Maildir/" & d)).Select(Function(f) IO.File.ReadAllText(f)).Single(Function(t) t.Contains("Subject: FW:" & subject))
        Assert.Contains("----- Forwarded Text -----", sent)
        Assert.Contains("filename=""note.txt""", sent)
    End Sub

    ''' <summary>
    ''' Receives a message with the attachment note.txt, opens it (read-only, in the Editor) and shows its
    ''' attachments through Header and the header's Attachments.
    ''' </summary>
    Private Function ShowAttachments(ByVal subject As String) As Form
        MailFixture.Deliver(MailFixture.EmlWithAttachment(subject, "<" & Guid.NewGuid.ToString("N") & "@example.org>"))
        Receive()
        MailFixture.PressingEvaluationNotice(
            Sub()
                DoUi(Sub() Inbox().CurrentMailMessage = Inbox().messages.First(Function(x) x.subject = subject))
                Click(client, "miOpen")
                Assert.True(WaitFor(Function() Opened(subject) = 1, 60), "the message did not open")
            End Sub)
        Dim view As Form = CType(M(client, "formViewEmail"), Form)
        Dim attachments As Form = CType(M(client, "formAttachments"), Form)
        Click(client, "mi_email_Header")
        Assert.True(WaitFor(Function() view.Visible, 5), "Header did not show the message's header")
        Click(view, "btnAttachments")
        Assert.True(WaitFor(Function() Focused() Is Ctl(attachments, "lstAttachments"), 5), "the attachments did not come")
        Return attachments
    End Function

    ''' <summary>How many times the client holds a message with this subject open.</summary>
    Private Shared Function Opened(ByVal subject As String) As Integer
        Return CType(M(client, "openEmailsList"), List(Of SelleFen.util.OpenEmailInfo)).Where(Function(o) o.openEmailMessage.subject = subject).Count
    End Function

    ''' <summary>Save All into a new folder under /Temp, the evaluation notice answered; the message box that follows is closed.</summary>
    Private Sub SaveAll(ByVal attachments As Form)
        Click(attachments, "btnSaveAllAttachments")
        Dim dlg As Object = M(attachments, "oSaveFileDlg")
        Dim folder As String = "/Temp/SaveAll" & Guid.NewGuid.ToString("N")
        IO.Directory.CreateDirectory(folder)
        DoUi(Sub() CType(dlg, Pronto.StandardDialogs.SaveAsDlg).Directory = folder.Replace("/", "\"))
        Click(dlg, "BT_Save")
        MailFixture.PressingEvaluationNotice(
            Sub() Assert.True(WaitFor(Function() IO.File.Exists(folder & "/note.txt"), 60), "the attachments were not saved"))
        Assert.Equal("Attached note", IO.File.ReadAllText(folder & "/note.txt"))
        Assert.True(WaitFor(Function() Shown().Contains("Files saved"), 10), "Files saved was not shown")
        ProntoDevice.DeviceKeys.RunLine("joystick center")
    End Sub

    ''' <summary>Leaves the attachments with Cancel and the header with Close, which closes the message.</summary>
    Private Sub CloseMessage(ByVal attachments As Form, ByVal subject As String)
        Dim view As Form = CType(M(client, "formViewEmail"), Form)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is attachments, 5))
        Click(attachments, "btnCancel")
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF Is view, 5))
        Click(view, "btnClose")
        Assert.True(WaitFor(Function() Opened(subject) = 0, 10), "the message stayed open")
    End Sub

    ''' <summary>Save All with none of the attachments selected in the list saves them in the folder chosen.</summary>
    <Fact>
    Public Sub Attachments_SaveAllWithNoneSelected_SavesThemInTheChosenFolder()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim subject As String = "save all " & Guid.NewGuid.ToString("N")
        Dim attachments As Form = ShowAttachments(subject)
        DoUi(Sub() CType(Ctl(attachments, "lstAttachments"), ListBox).SelectedIndex = -1)
        SaveAll(attachments)
        CloseMessage(attachments, subject)
    End Sub

    ''' <summary>Save All of an opened message's attachments says the files are saved and opens the message no second time.</summary>
    <Fact>
    Public Sub Attachments_SaveAll_SaysFilesSaved_OpensTheMessageNoSecondTime()
        Assert.True(start.Shown, "the main menu was not shown")
        Dim subject As String = "saved " & Guid.NewGuid.ToString("N")
        Dim attachments As Form = ShowAttachments(subject)
        SaveAll(attachments)
        Assert.Equal(1, CInt(OnUi(Function() Opened(subject))))
        CloseMessage(attachments, subject)
    End Sub
End Class
