Partial Class KeyboardOneHand
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Key As System.Windows.Forms.Label
    Friend WithEvents LB_Key As Pronto.Controls.ListBox
    Friend WithEvents L_Function As System.Windows.Forms.Label
    Friend WithEvents LB_Function As Pronto.Controls.ListBox
    Friend WithEvents L_Timeout As System.Windows.Forms.Label
    Friend WithEvents TB_Timeout As Pronto.Controls.TextBox
    Friend WithEvents L_Macros As System.Windows.Forms.Label
    Friend WithEvents TB_Macros As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Key = New System.Windows.Forms.Label
        Me.LB_Key = New Pronto.Controls.ListBox
        Me.L_Function = New System.Windows.Forms.Label
        Me.LB_Function = New Pronto.Controls.ListBox
        Me.L_Timeout = New System.Windows.Forms.Label
        Me.TB_Timeout = New Pronto.Controls.TextBox
        Me.L_Macros = New System.Windows.Forms.Label
        Me.TB_Macros = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Key
        '
        Me.L_Key.Location = New System.Drawing.Point(8, 4)
        Me.L_Key.Name = "L_Key"
        Me.L_Key.Size = New System.Drawing.Size(100, 20)
        Me.L_Key.Text = "&key:"
        '
        'LB_Key
        '
        Me.LB_Key.Location = New System.Drawing.Point(122, 4)
        Me.LB_Key.Name = "LB_Key"
        Me.LB_Key.Size = New System.Drawing.Size(144, 40)
        Me.LB_Key.TabIndex = 5
        '
        'L_Function
        '
        Me.L_Function.Location = New System.Drawing.Point(8, 48)
        Me.L_Function.Name = "L_Function"
        Me.L_Function.Size = New System.Drawing.Size(100, 20)
        Me.L_Function.Text = "&function:"
        '
        'LB_Function
        '
        Me.LB_Function.Location = New System.Drawing.Point(122, 48)
        Me.LB_Function.Name = "LB_Function"
        Me.LB_Function.Size = New System.Drawing.Size(144, 40)
        Me.LB_Function.TabIndex = 4
        '
        'L_Timeout
        '
        Me.L_Timeout.Location = New System.Drawing.Point(8, 92)
        Me.L_Timeout.Name = "L_Timeout"
        Me.L_Timeout.Size = New System.Drawing.Size(100, 20)
        Me.L_Timeout.Text = "&timeout (ms):"
        '
        'TB_Timeout
        '
        Me.TB_Timeout.Location = New System.Drawing.Point(122, 92)
        Me.TB_Timeout.Name = "TB_Timeout"
        Me.TB_Timeout.Size = New System.Drawing.Size(144, 23)
        Me.TB_Timeout.TabIndex = 3
        '
        'L_Macros
        '
        Me.L_Macros.Location = New System.Drawing.Point(8, 120)
        Me.L_Macros.Name = "L_Macros"
        Me.L_Macros.Size = New System.Drawing.Size(100, 20)
        Me.L_Macros.Text = "&macros:"
        '
        'TB_Macros
        '
        Me.TB_Macros.Location = New System.Drawing.Point(122, 120)
        Me.TB_Macros.Name = "TB_Macros"
        Me.TB_Macros.Size = New System.Drawing.Size(144, 23)
        Me.TB_Macros.TabIndex = 2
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
        'KeyboardOneHand
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Macros)
        Me.Controls.Add(Me.L_Macros)
        Me.Controls.Add(Me.TB_Timeout)
        Me.Controls.Add(Me.L_Timeout)
        Me.Controls.Add(Me.LB_Function)
        Me.Controls.Add(Me.L_Function)
        Me.Controls.Add(Me.LB_Key)
        Me.Controls.Add(Me.L_Key)
        Me.Name = "KeyboardOneHand"
        Me.Text = "one-hand settings"
        Me.ResumeLayout(False)

    End Sub

End Class
