' Shows a form for creating or editing an FTP account and reports a save through the done event.
' The parameterless Show clears the fields for a new account, while Show(Fp) fills them from
' Fp.vi.account. Whether Fp is Nothing is the shared state that later decides between adding and
' updating. Dropbox accounts are displayed read-only, and OK only closes the form for them. After
' a save the form raises done with the account name and hides.
Imports Pronto
Imports Pronto.FormReader
Imports Pronto.FormReader.clsFileListBox
Imports Pronto.Config
Imports Pronto.Audio
Imports Pronto.Audio.SpeakerSystem
Imports Pronto.Tools
Imports Pronto.Tools.FTP
Public Class FtpProperties
 Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
 Public Sub New()
  MyBase.New()
  InitializeComponent() 
  MyNew() 
 End Sub

#End Region
 Private Class NewFTP_Strings
     Public DefaultName As String = "FTP_Folder"
 End Class
''' <summary>
''' The field values are overwritten by LocalizeStrings in MyNew, so DefaultName may end up as a
''' localized text.
''' </summary>
Private Str As NewFTP_Strings
Private WithEvents FormReader As FormReader
Public Event done(ByVal result As DialogResult, ByVal itemname As String)
Private Fp As clsFileProps = Nothing
''' <summary>
''' Must run after InitializeComponent, because it hands BT_OK and BT_Cancel to the FormReader.
''' </summary>
Private Sub MyNew()
 Str = New NewFTP_Strings
 FormReader = New FormReader(Me, True)
 With FormReader
  .LocalizeControls("FileManager.xml", Nothing)
  .LocalizeStrings(Str, "FileManager.xml", "")
  .SetDefaultButton(Me.BT_OK)
  .SetCancelButton(Me.BT_Cancel)
 End With
End Sub
Public Overloads Sub Show()
 Dim DefaultSpeechMode As Integer = 1
 ' this show is called to create a new folder account
 Fp = Nothing
 If UI_Style = enUI_Style.screenreader Then SpeakerSystem.speak(Me.Text, Nothing, False)
 Me.Focus()
 Me.TB_Name.Text = Str.DefaultName
 TB_Server.Text = ""
 TB_User.Text = ""
 TB_Password.Text = ""
 UpdateControlsVisibility()
 TB_Name.Focus()
 MyBase.Show()
End Sub
Public Overloads Sub Show(ByVal Fp As clsFileProps)
 Dim DefaultSpeechMode As Integer = 1
 Me.Fp = Fp
 If UI_Style = enUI_Style.screenreader Then SpeakerSystem.speak(Me.Text, Nothing, False)
 Me.Focus()
 TB_Name.Text = Fp.vi.account.Name
 TB_Server.Text = Fp.vi.account.Server
 TB_User.Text = Fp.vi.account.User
 TB_Password.Text = Fp.vi.account.Password
 UpdateControlsVisibility()
 TB_Name.Focus()
 MyBase.Show()
End Sub
Private Sub UpdateControlsVisibility()
 ' The Dropbox check applies only when editing, so a new account's fields are always editable.
 If Not Fp Is Nothing AndAlso Fp.vi.account.IsDropbox(False) Then
  TB_Name.ReadOnly = True
  TB_Server.Enabled = False
  TB_User.ReadOnly = True
  TB_User.PasswordChar = "*"c
  TB_Password.ReadOnly = True
 Else
  TB_Name.ReadOnly = False
  TB_Server.Enabled = True
  TB_User.ReadOnly = False
  ' Chr(0) turns off masking that an earlier Dropbox display may have left on.
  TB_User.PasswordChar = Chr(0)
  TB_Password.ReadOnly = False
 End If
End Sub
Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
 Me.Hide()
End Sub
Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
 ' Dropbox accounts cannot be edited here, so OK closes without saving or raising done.
 If Not Fp Is Nothing AndAlso Fp.vi.account.IsDropbox(False) Then
  Me.Hide()
  Return
 End If
 Dim Account As New FTP_Account
 Account.Name = TB_Name.Text
 Account.Server = TB_Server.Text
 Account.User = TB_User.Text
 Account.Password = TB_Password.Text
 ' are we about edit an account, or creating a new one
 If Fp Is Nothing Then
  FTP.AddAccount(Account)
 Else
  ' The old account is passed before Fp.vi.account is replaced, so UpdateAccount sees both the old
  ' and the new entry.
  FTP.UpdateAccount(Fp.vi.account, Account)
  Fp.vi.account = Account
 End If
 RaiseEvent done(DialogResult.OK, Account.Name)
 Me.Hide()
End Sub
End Class
