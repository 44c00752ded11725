Partial Class NewDirectory
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents CB_System As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Hidden As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Readonly As System.Windows.Forms.CheckBox
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_Name As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.CB_System = New System.Windows.Forms.CheckBox()
        Me.CB_Hidden = New System.Windows.Forms.CheckBox()
        Me.CB_Readonly = New System.Windows.Forms.CheckBox()
        Me.TB_Path = New Pronto.Controls.TextBox()
        Me.L_Path = New System.Windows.Forms.Label()
        Me.TB_Name = New Pronto.Controls.TextBox()
        Me.L_Name = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(185, 156)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 24)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(81, 156)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 24)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'CB_System
        '
        Me.CB_System.Location = New System.Drawing.Point(49, 132)
        Me.CB_System.Name = "CB_System"
        Me.CB_System.Size = New System.Drawing.Size(191, 16)
        Me.CB_System.TabIndex = 2
        Me.CB_System.Text = "s&ystem"
        '
        'CB_Hidden
        '
        Me.CB_Hidden.Location = New System.Drawing.Point(49, 116)
        Me.CB_Hidden.Name = "CB_Hidden"
        Me.CB_Hidden.Size = New System.Drawing.Size(191, 16)
        Me.CB_Hidden.TabIndex = 3
        Me.CB_Hidden.Text = "&hidden"
        '
        'CB_Readonly
        '
        Me.CB_Readonly.Location = New System.Drawing.Point(49, 100)
        Me.CB_Readonly.Name = "CB_Readonly"
        Me.CB_Readonly.Size = New System.Drawing.Size(191, 16)
        Me.CB_Readonly.TabIndex = 4
        Me.CB_Readonly.Text = "&readonly"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(72, 56)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(143, 23)
        Me.TB_Path.TabIndex = 5
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(8, 56)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(72, 28)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(143, 23)
        Me.TB_Name.TabIndex = 7
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(8, 28)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(48, 16)
        Me.L_Name.Text = "&name:"
        '
        'NewDirectory
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(298, 184)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_System)
        Me.Controls.Add(Me.CB_Hidden)
        Me.Controls.Add(Me.CB_Readonly)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "NewDirectory"
        Me.Text = "New Directory"
        Me.ResumeLayout(False)

    End Sub
End Class
