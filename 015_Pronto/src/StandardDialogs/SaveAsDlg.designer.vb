Namespace StandardDialogs
Partial Class SaveAsDlg
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents BT_User As System.Windows.Forms.Button
    Friend WithEvents BT_Save As System.Windows.Forms.Button
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents BT_Browse As System.Windows.Forms.Button
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Save = New System.Windows.Forms.Button
        Me.BT_User = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Path = New System.Windows.Forms.Label
        Me.TB_Path = New Pronto.Controls.TextBox
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.BT_Browse = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Save
        '
        Me.BT_Save.Location = New System.Drawing.Point(16, 152)
        Me.BT_Save.Name = "BT_Save"
        Me.BT_Save.Size = New System.Drawing.Size(72, 20)
        Me.BT_Save.TabIndex = 7
        Me.BT_Save.Text = "&save"
        '
        'BT_User
        '
        Me.BT_User.Location = New System.Drawing.Point(104, 152)
        Me.BT_User.Name = "BT_User"
        Me.BT_User.Size = New System.Drawing.Size(104, 20)
        Me.BT_User.TabIndex = 6
        Me.BT_User.Text = "user"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(10, 45)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(85, 45)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(219, 23)
        Me.TB_Path.TabIndex = 3
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(10, 8)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(100, 20)
        Me.L_Name.Text = "name:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(85, 8)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(219, 23)
        Me.TB_Name.TabIndex = 0
        '
        'BT_Browse
        '
        Me.BT_Browse.Location = New System.Drawing.Point(85, 83)
        Me.BT_Browse.Name = "BT_Browse"
        Me.BT_Browse.Size = New System.Drawing.Size(168, 20)
        Me.BT_Browse.TabIndex = 9
        Me.BT_Browse.Text = "Browse"
        '
        'SaveAsDlg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.BT_Browse)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_User)
        Me.Controls.Add(Me.BT_Save)
        Me.Name = "SaveAsDlg"
        Me.Text = "save as"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
