Partial Class PasswordDlg
 Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

 'Form overrides dispose to clean up the component list.
 Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
  MyBase.Dispose(disposing) 
 End Sub

Friend WithEvents TB_File As Pronto.Controls.TextBox
Friend WithEvents L_File As System.Windows.Forms.Label
Friend WithEvents BT_OK As System.Windows.Forms.Button
Friend WithEvents BT_Cancel As System.Windows.Forms.Button
Friend WithEvents TB_Password As Pronto.Controls.TextBox
   Friend WithEvents BT_Skip As System.Windows.Forms.Button
   Friend WithEvents L_Password As System.Windows.Forms.Label

 <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
  Me.TB_File = New Pronto.Controls.TextBox
  Me.L_File = New System.Windows.Forms.Label
  Me.BT_OK = New System.Windows.Forms.Button
  Me.BT_Cancel = New System.Windows.Forms.Button
  Me.TB_Password = New Pronto.Controls.TextBox
  Me.L_Password = New System.Windows.Forms.Label
  Me.BT_Skip = New System.Windows.Forms.Button
  Me.SuspendLayout()
  '
  'TB_File
  '
  Me.TB_File.Location = New System.Drawing.Point(120, 60)
  Me.TB_File.Name = "TB_File"
  Me.TB_File.ReadOnly = True
  Me.TB_File.Size = New System.Drawing.Size(118, 20)
  Me.TB_File.TabIndex = 4
  '
  'L_File
  '
  Me.L_File.Location = New System.Drawing.Point(25, 60)
  Me.L_File.Name = "L_File"
  Me.L_File.Size = New System.Drawing.Size(100, 20)
  Me.L_File.Text = "file"
  '
  'BT_OK
  '
  Me.BT_OK.Location = New System.Drawing.Point(25, 100)
  Me.BT_OK.Name = "BT_OK"
  Me.BT_OK.Size = New System.Drawing.Size(72, 20)
  Me.BT_OK.TabIndex = 3
  Me.BT_OK.Text = "OK"
  '
  'BT_Cancel
  '
  Me.BT_Cancel.Location = New System.Drawing.Point(181, 100)
  Me.BT_Cancel.Name = "BT_Cancel"
  Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
  Me.BT_Cancel.TabIndex = 2
  Me.BT_Cancel.Text = "cancel"
  '
  'TB_Password
  '
  Me.TB_Password.Location = New System.Drawing.Point(120, 25)
  Me.TB_Password.Name = "TB_Password"
  Me.TB_Password.Size = New System.Drawing.Size(118, 20)
  Me.TB_Password.TabIndex = 0
  '
  'L_Password
  '
  Me.L_Password.Location = New System.Drawing.Point(25, 25)
  Me.L_Password.Name = "L_Password"
  Me.L_Password.Size = New System.Drawing.Size(100, 20)
  Me.L_Password.Text = "password"
  '
  'BT_Skip
  '
  Me.BT_Skip.Location = New System.Drawing.Point(103, 100)
  Me.BT_Skip.Name = "BT_Skip"
  Me.BT_Skip.Size = New System.Drawing.Size(72, 20)
  Me.BT_Skip.TabIndex = 6
  Me.BT_Skip.Text = "skip file"
  '
  'PasswordDlg
  '
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
  Me.ClientSize = New System.Drawing.Size(274, 157)
  Me.Controls.Add(Me.BT_Skip)
  Me.Controls.Add(Me.TB_Password)
  Me.Controls.Add(Me.L_Password)
  Me.Controls.Add(Me.BT_Cancel)
  Me.Controls.Add(Me.BT_OK)
  Me.Controls.Add(Me.TB_File)
  Me.Controls.Add(Me.L_File)
  Me.Name = "PasswordDlg"
  Me.Text = "Password"
  Me.ResumeLayout(False)
 End Sub
#End Region
End Class
