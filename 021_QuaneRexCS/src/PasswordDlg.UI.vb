' Asks for a file's password and returns the answer through done, together with a cookie the
' caller supplied. Show stores the cookie, and each button passes it back unchanged so the caller
' can match the reply to its request. OK, Skip and Cancel map to OK, Ignore and Cancel, and only
' OK carries the typed text.
Imports Strings = Pronto.Strings
Imports Pronto
Imports Pronto.Controls

Partial Class PasswordDlg
 Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
 Public Sub New()
  MyBase.New()
  InitializeComponent() 
  MyNew() 
 End Sub

#End Region

 Private WithEvents FormReader As FormReader
 Private MyCookie As Object = Nothing
 Public Event done(ByVal result As DialogResult, ByVal Password As String, ByVal cookie As Object)
 Private Sub MyNew()
  FormReader = New FormReader(Me, True)
  FormReader.LocalizeControls("FileManager.xml", Nothing)
  FormReader.SetDefaultButton(Me.BT_OK)
  FormReader.SetCancelButton(Me.BT_Cancel)
 End Sub
 Overloads Sub Show(ByVal Fullname As String, ByVal cookie As Object)
  Me.MyCookie = cookie
  TB_File.Text = Fullname
  ' Masks input with the first character of the configured password-character string.
  Me.TB_Password.PasswordChar = Strings.General.PasswordCharacter(0)
  ' Cleared on every Show, so an earlier entry is never sent again.
  TB_Password.Text = ""
  TB_Password.Focus()
  MyBase.Show()
 End Sub
 Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
  RaiseEvent done(DialogResult.OK, TB_Password.Text, MyCookie)
  Me.Hide()
 End Sub
 Private Sub BT_Skip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Skip.Click
  ' Skip and Cancel both send an empty password and differ only in their DialogResult.
  RaiseEvent done(DialogResult.Ignore, "", MyCookie)
  Me.Hide()
 End Sub
 Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
  RaiseEvent done(DialogResult.Cancel, "", MyCookie)
  Me.Hide()
 End Sub
End Class
