Partial Class MessageList
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Messages As System.Windows.Forms.Label
    Friend WithEvents LB_Messages As Pronto.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Messages = New System.Windows.Forms.Label
        Me.LB_Messages = New Pronto.Controls.ListBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Messages
        '
        Me.L_Messages.Location = New System.Drawing.Point(8, 24)
        Me.L_Messages.Name = "L_Messages"
        Me.L_Messages.Size = New System.Drawing.Size(250, 20)
        Me.L_Messages.Text = "&messages:"
        '
        'LB_Messages
        '
        Me.LB_Messages.Location = New System.Drawing.Point(8, 46)
        Me.LB_Messages.Name = "LB_Messages"
        Me.LB_Messages.Size = New System.Drawing.Size(258, 100)
        Me.LB_Messages.TabIndex = 1
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(100, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 0
        Me.BT_OK.Text = "OK"
        '
        'MessageList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Messages)
        Me.Controls.Add(Me.L_Messages)
        Me.Name = "MessageList"
        Me.Text = "message list"
        Me.ResumeLayout(False)

    End Sub

End Class
