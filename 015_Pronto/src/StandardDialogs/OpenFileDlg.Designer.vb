Option Explicit On
Option Strict On
Namespace StandardDialogs
Partial Class OpenFileDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LB_Files As System.Windows.Forms.ListBox
    Friend WithEvents BT_Open As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents L_Files As System.Windows.Forms.Label
    Friend WithEvents BT_User As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    'Do not modify the following code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LB_Files = New System.Windows.Forms.ListBox()
        Me.BT_Open = New System.Windows.Forms.Button()
        Me.BT_User = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.L_Path = New System.Windows.Forms.Label()
        Me.TB_Path = New Pronto.Controls.TextBox()
        Me.L_Files = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LB_Files
        '
        Me.LB_Files.Location = New System.Drawing.Point(8, 24)
        Me.LB_Files.Name = "LB_Files"
        Me.LB_Files.Size = New System.Drawing.Size(296, 82)
        Me.LB_Files.TabIndex = 6
        '
        'BT_Open
        '
        Me.BT_Open.Location = New System.Drawing.Point(16, 152)
        Me.BT_Open.Name = "BT_Open"
        Me.BT_Open.Size = New System.Drawing.Size(72, 20)
        Me.BT_Open.TabIndex = 5
        Me.BT_Open.Text = "&open"
        '
        'BT_User
        '
        Me.BT_User.Location = New System.Drawing.Point(104, 152)
        Me.BT_User.Name = "BT_User"
        Me.BT_User.Size = New System.Drawing.Size(104, 20)
        Me.BT_User.TabIndex = 4
        Me.BT_User.Text = "user"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(16, 128)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(64, 128)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(240, 20)
        Me.TB_Path.TabIndex = 1
        '
        'L_Files
        '
        Me.L_Files.Location = New System.Drawing.Point(16, 8)
        Me.L_Files.Name = "L_Files"
        Me.L_Files.Size = New System.Drawing.Size(100, 16)
        Me.L_Files.Text = "&files:"
        '
        'OpenFileDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.L_Files)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_User)
        Me.Controls.Add(Me.BT_Open)
        Me.Controls.Add(Me.LB_Files)
        Me.Name = "OpenFileDialog"
        Me.Text = "open file"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
