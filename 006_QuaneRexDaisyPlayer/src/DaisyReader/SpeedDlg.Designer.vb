Namespace DaisyReader
Partial Class SpeedDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblSpeed As System.Windows.Forms.Label
    Friend WithEvents cbSaveSpeed As System.Windows.Forms.CheckBox
    Friend WithEvents btOk As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents lsSpd As System.Windows.Forms.ListBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblSpeed = New System.Windows.Forms.Label()
        Me.cbSaveSpeed = New System.Windows.Forms.CheckBox()
        Me.btOk = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.lsSpd = New System.Windows.Forms.ListBox()
        '
        'lblSpeed
        '
        Me.lblSpeed.Location = New System.Drawing.Point(16, 8)
        Me.lblSpeed.Size = New System.Drawing.Size(88, 16)
        Me.lblSpeed.Text = "Select Speed"
        '
        'cbSaveSpeed
        '
        Me.cbSaveSpeed.Location = New System.Drawing.Point(16, 152)
        Me.cbSaveSpeed.Size = New System.Drawing.Size(112, 16)
        Me.cbSaveSpeed.Text = "Save Speed"
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(16, 168)
        Me.btOk.Size = New System.Drawing.Size(48, 20)
        Me.btOk.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(88, 168)
        Me.btCancel.Size = New System.Drawing.Size(48, 20)
        Me.btCancel.Text = "Cancel"
        '
        'lsSpd
        '
        Me.lsSpd.Location = New System.Drawing.Point(16, 24)
        Me.lsSpd.Size = New System.Drawing.Size(120, 114)
        '
        'SpeedDlg
        '
        Me.ClientSize = New System.Drawing.Size(146, 199)
        Me.ControlBox = False
        Me.Controls.Add(Me.lsSpd)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOk)
        Me.Controls.Add(Me.cbSaveSpeed)
        Me.Controls.Add(Me.lblSpeed)
        Me.Text = "Speed "

    End Sub

End Class
End Namespace
