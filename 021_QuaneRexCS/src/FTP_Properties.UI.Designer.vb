Partial Public Class FtpProperties
 Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

 'Form overrides dispose to clean up the component list.
 Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
  MyBase.Dispose(disposing) 
 End Sub

 Friend WithEvents BT_Cancel As System.Windows.Forms.Button
 Friend WithEvents BT_OK As System.Windows.Forms.Button
 Friend WithEvents TB_User As Pronto.Controls.TextBox
 Friend WithEvents L_User As System.Windows.Forms.Label
 Friend WithEvents TB_Server As Pronto.Controls.TextBox
 Friend WithEvents TB_Password As Pronto.Controls.TextBox
 Friend WithEvents L_Password As System.Windows.Forms.Label
 Friend WithEvents TB_Name As Pronto.Controls.TextBox
 Friend WithEvents L_Name As System.Windows.Forms.Label
 Friend WithEvents L_Server As System.Windows.Forms.Label

 <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
  Me.BT_Cancel = New System.Windows.Forms.Button
  Me.BT_OK = New System.Windows.Forms.Button
  Me.L_User = New System.Windows.Forms.Label
  Me.L_Server = New System.Windows.Forms.Label
  Me.L_Password = New System.Windows.Forms.Label
  Me.L_Name = New System.Windows.Forms.Label
  Me.TB_Name = New Pronto.Controls.TextBox
  Me.TB_Password = New Pronto.Controls.TextBox
  Me.TB_User = New Pronto.Controls.TextBox
  Me.TB_Server = New Pronto.Controls.TextBox
  Me.SuspendLayout()
  '
  'BT_Cancel
  '
  Me.BT_Cancel.Location = New System.Drawing.Point(168, 127)
  Me.BT_Cancel.Name = "BT_Cancel"
  Me.BT_Cancel.Size = New System.Drawing.Size(72, 24)
  Me.BT_Cancel.TabIndex = 0
  Me.BT_Cancel.Text = "cancel"
  '
  'BT_OK
  '
  Me.BT_OK.Location = New System.Drawing.Point(64, 127)
  Me.BT_OK.Name = "BT_OK"
  Me.BT_OK.Size = New System.Drawing.Size(72, 24)
  Me.BT_OK.TabIndex = 1
  Me.BT_OK.Text = "OK"
  '
  'L_User
  '
  Me.L_User.Location = New System.Drawing.Point(10, 69)
  Me.L_User.Name = "L_User"
  Me.L_User.Size = New System.Drawing.Size(84, 16)
  Me.L_User.Text = "&user"
  '
  'L_Server
  '
  Me.L_Server.Location = New System.Drawing.Point(10, 41)
  Me.L_Server.Name = "L_Server"
  Me.L_Server.Size = New System.Drawing.Size(84, 16)
  Me.L_Server.Text = "&server"
  '
  'L_Password
  '
  Me.L_Password.Location = New System.Drawing.Point(10, 98)
  Me.L_Password.Name = "L_Password"
  Me.L_Password.Size = New System.Drawing.Size(84, 16)
  Me.L_Password.Text = "&password"
  '
  'L_Name
  '
  Me.L_Name.Location = New System.Drawing.Point(10, 12)
  Me.L_Name.Name = "L_Name"
  Me.L_Name.Size = New System.Drawing.Size(84, 16)
  Me.L_Name.Text = "&name"
  '
  'TB_Name
  '
  Me.TB_Name.Location = New System.Drawing.Point(140, 12)
  Me.TB_Name.Name = "TB_Name"
  Me.TB_Name.NonLiteraryContext = True
  Me.TB_Name.Size = New System.Drawing.Size(143, 23)
  Me.TB_Name.TabIndex = 15
  '
  'TB_Password
  '
  Me.TB_Password.Location = New System.Drawing.Point(140, 98)
  Me.TB_Password.Name = "TB_Password"
  Me.TB_Password.NonLiteraryContext = True
  Me.TB_Password.PasswordChar = "*"c
  Me.TB_Password.Size = New System.Drawing.Size(143, 23)
  Me.TB_Password.TabIndex = 10
  '
  'TB_User
  '
  Me.TB_User.Location = New System.Drawing.Point(140, 69)
  Me.TB_User.Name = "TB_User"
  Me.TB_User.NonLiteraryContext = True
  Me.TB_User.Size = New System.Drawing.Size(143, 23)
  Me.TB_User.TabIndex = 5
  '
  'TB_Server
  '
  Me.TB_Server.Location = New System.Drawing.Point(140, 41)
  Me.TB_Server.Name = "TB_Server"
  Me.TB_Server.NonLiteraryContext = True
  Me.TB_Server.Size = New System.Drawing.Size(143, 23)
  Me.TB_Server.TabIndex = 7
  '
  'FtpProperties
  '
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
  Me.ClientSize = New System.Drawing.Size(298, 184)
  Me.Controls.Add(Me.TB_Name)
  Me.Controls.Add(Me.L_Name)
  Me.Controls.Add(Me.TB_Password)
  Me.Controls.Add(Me.L_Password)
  Me.Controls.Add(Me.BT_Cancel)
  Me.Controls.Add(Me.BT_OK)
  Me.Controls.Add(Me.TB_User)
  Me.Controls.Add(Me.L_User)
  Me.Controls.Add(Me.TB_Server)
  Me.Controls.Add(Me.L_Server)
  Me.Name = "FtpProperties"
  Me.Text = "virtual directory"
  Me.ResumeLayout(False)
 End Sub
#End Region
End Class
