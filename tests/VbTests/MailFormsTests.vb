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
End Class
