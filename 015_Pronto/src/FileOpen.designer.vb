Partial Class FileOpen
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigeen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents LB_Files As System.Windows.Forms.ListBox
    Friend WithEvents BT_Open As System.Windows.Forms.Button
    Friend WithEvents BT_OpenReadonly As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents LB_FileType As System.Windows.Forms.ListBox
    Friend WithEvents L_Filetype As System.Windows.Forms.Label
    Friend WithEvents L_Files As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LB_Files = New System.Windows.Forms.ListBox
        Me.BT_Open = New System.Windows.Forms.Button
        Me.BT_OpenReadonly = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Path = New System.Windows.Forms.Label
        Me.TB_Path = New Pronto.Controls.TextBox
        Me.L_Files = New System.Windows.Forms.Label
        Me.LB_FileType = New System.Windows.Forms.ListBox
        Me.L_Filetype = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LB_Files
        '
        Me.LB_Files.Location = New System.Drawing.Point(8, 19)
        Me.LB_Files.Name = "LB_Files"
        Me.LB_Files.Size = New System.Drawing.Size(296, 82)
        Me.LB_Files.TabIndex = 6
        '
        'BT_Open
        '
        Me.BT_Open.Location = New System.Drawing.Point(16, 159)
        Me.BT_Open.Name = "BT_Open"
        Me.BT_Open.Size = New System.Drawing.Size(72, 20)
        Me.BT_Open.TabIndex = 5
        Me.BT_Open.Text = "&open"
        '
        'BT_OpenReadonly
        '
        Me.BT_OpenReadonly.Location = New System.Drawing.Point(104, 159)
        Me.BT_OpenReadonly.Name = "BT_OpenReadonly"
        Me.BT_OpenReadonly.Size = New System.Drawing.Size(104, 20)
        Me.BT_OpenReadonly.TabIndex = 4
        Me.BT_OpenReadonly.Text = "open &readonly"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 159)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(16, 107)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(81, 107)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(223, 23)
        Me.TB_Path.TabIndex = 1
        '
        'L_Files
        '
        Me.L_Files.Location = New System.Drawing.Point(16, 3)
        Me.L_Files.Name = "L_Files"
        Me.L_Files.Size = New System.Drawing.Size(100, 16)
        Me.L_Files.Text = "&files:"
        '
        'LB_FileType
        '
        Me.LB_FileType.Items.Add("Textfiles (*.rtf, *.txt, *.doc, *.docx, *.ppt, *.pptx, *.pps, *.ppsx)")
        Me.LB_FileType.Items.Add("Braillefiles (*.brf, *.brl, *.bru)")
        Me.LB_FileType.Items.Add("All files (*.*)")
        Me.LB_FileType.Location = New System.Drawing.Point(81, 135)
        Me.LB_FileType.Name = "LB_FileType"
        Me.LB_FileType.Size = New System.Drawing.Size(223, 18)
        Me.LB_FileType.TabIndex = 7
        '
        'L_Filetype
        '
        Me.L_Filetype.Location = New System.Drawing.Point(16, 135)
        Me.L_Filetype.Name = "L_Filetype"
        Me.L_Filetype.Size = New System.Drawing.Size(56, 20)
        Me.L_Filetype.Text = "Filetype"
        '
        'FileOpen
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 200)
        Me.ControlBox = False
        Me.Controls.Add(Me.L_Filetype)
        Me.Controls.Add(Me.LB_FileType)
        Me.Controls.Add(Me.L_Files)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OpenReadonly)
        Me.Controls.Add(Me.BT_Open)
        Me.Controls.Add(Me.LB_Files)
        Me.Name = "FileOpen"
        Me.Text = "open file"
        Me.ResumeLayout(False)

    End Sub

End Class
