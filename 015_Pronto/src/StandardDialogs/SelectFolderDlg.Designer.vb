Namespace StandardDialogs
Partial Class SelectFolderDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents LB_Folders As System.Windows.Forms.ListBox
    Friend WithEvents BT_NewFolder As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Folders As System.Windows.Forms.Label
	Friend WithEvents L_Path As System.Windows.Forms.Label
	Friend WithEvents TB_Path As System.Windows.Forms.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LB_Folders = New System.Windows.Forms.ListBox
        Me.BT_NewFolder = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Folders = New System.Windows.Forms.Label
        Me.L_Path = New System.Windows.Forms.Label
        Me.TB_Path = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'LB_Folders
        '
        Me.LB_Folders.Location = New System.Drawing.Point(8, 24)
        Me.LB_Folders.Name = "LB_Folders"
        Me.LB_Folders.Size = New System.Drawing.Size(296, 82)
        Me.LB_Folders.TabIndex = 6
        '
        'BT_NewFolder
        '
        Me.BT_NewFolder.Location = New System.Drawing.Point(16, 152)
        Me.BT_NewFolder.Name = "BT_NewFolder"
        Me.BT_NewFolder.Size = New System.Drawing.Size(119, 20)
        Me.BT_NewFolder.TabIndex = 5
        Me.BT_NewFolder.Text = " &new folder"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(141, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(77, 20)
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
        'L_Folders
        '
        Me.L_Folders.Location = New System.Drawing.Point(8, 5)
        Me.L_Folders.Name = "L_Folders"
        Me.L_Folders.Size = New System.Drawing.Size(100, 16)
        Me.L_Folders.Text = "&folders:"
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(8, 113)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(80, 20)
        Me.L_Path.Text = "Path"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(94, 113)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(210, 23)
        Me.TB_Path.TabIndex = 8
        '
        'SelectFolderDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.L_Folders)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_NewFolder)
        Me.Controls.Add(Me.LB_Folders)
        Me.Name = "SelectFolderDlg"
        Me.Text = "select folder"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
