Partial Class FileList
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Files As System.Windows.Forms.Label
    Friend WithEvents LB_Files As Pronto.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Files = New System.Windows.Forms.Label
        Me.LB_Files = New Pronto.Controls.ListBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Files
        '
        Me.L_Files.Location = New System.Drawing.Point(8, 24)
        Me.L_Files.Name = "L_Files"
        Me.L_Files.Size = New System.Drawing.Size(250, 20)
        Me.L_Files.Text = "&files:"
        '
        'LB_Files
        '
        Me.LB_Files.Location = New System.Drawing.Point(8, 46)
        Me.LB_Files.Name = "LB_Files"
        Me.LB_Files.Size = New System.Drawing.Size(258, 100)
        Me.LB_Files.TabIndex = 2
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 160)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'FileList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Files)
        Me.Controls.Add(Me.L_Files)
        Me.Name = "FileList"
        Me.Text = "loaded files"
        Me.ResumeLayout(False)

    End Sub

End Class
