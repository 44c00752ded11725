Partial Public Class ZipDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Browse As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Password As System.Windows.Forms.Label
    Friend WithEvents TB_Password As Pronto.Controls.TextBox
    Friend WithEvents L_File As System.Windows.Forms.Label
    Friend WithEvents TB_File As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Browse = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Password = New System.Windows.Forms.Label
        Me.TB_Password = New Pronto.Controls.TextBox
        Me.L_File = New System.Windows.Forms.Label
        Me.TB_File = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BT_Browse
        '
        Me.BT_Browse.Location = New System.Drawing.Point(232, 28)
        Me.BT_Browse.Name = "BT_Browse"
        Me.BT_Browse.Size = New System.Drawing.Size(72, 20)
        Me.BT_Browse.TabIndex = 5
        Me.BT_Browse.Text = "&browse"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(104, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(104, 20)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Password
        '
        Me.L_Password.Location = New System.Drawing.Point(16, 77)
        Me.L_Password.Name = "L_Password"
        Me.L_Password.Size = New System.Drawing.Size(114, 16)
        Me.L_Password.Text = "&password"
        '
        'TB_Password
        '
        Me.TB_Password.Location = New System.Drawing.Point(16, 96)
        Me.TB_Password.Name = "TB_Password"
        Me.TB_Password.NonLiteraryContext = True
        Me.TB_Password.Size = New System.Drawing.Size(208, 23)
        Me.TB_Password.TabIndex = 1
        '
        'L_File
        '
        Me.L_File.Location = New System.Drawing.Point(16, 8)
        Me.L_File.Name = "L_File"
        Me.L_File.Size = New System.Drawing.Size(100, 16)
        Me.L_File.Text = "zip to &file"
        '
        'TB_File
        '
        Me.TB_File.Location = New System.Drawing.Point(16, 28)
        Me.TB_File.Name = "TB_File"
        Me.TB_File.NonLiteraryContext = True
        Me.TB_File.Size = New System.Drawing.Size(208, 23)
        Me.TB_File.TabIndex = 6
        '
        'ZipDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.TB_File)
        Me.Controls.Add(Me.L_File)
        Me.Controls.Add(Me.TB_Password)
        Me.Controls.Add(Me.L_Password)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Browse)
        Me.Name = "ZipDlg"
        Me.Text = "zip"
        Me.ResumeLayout(False)

    End Sub

End Class
