Partial Class Accelerators
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_SpAccel As System.Windows.Forms.CheckBox
    Friend WithEvents LB_BrlAccel As Pronto.Controls.ListBox
    Friend WithEvents L_Prefix As System.Windows.Forms.Label
    Friend WithEvents TB_Prefix As Pronto.Controls.TextBox
    Friend WithEvents L_Postfix As System.Windows.Forms.Label
    Friend WithEvents TB_Postfix As Pronto.Controls.TextBox
    Friend WithEvents L_BrlAccel As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_SpAccel = New System.Windows.Forms.CheckBox
        Me.L_BrlAccel = New System.Windows.Forms.Label
        Me.L_Prefix = New System.Windows.Forms.Label
        Me.L_Postfix = New System.Windows.Forms.Label
        Me.TB_Postfix = New Pronto.Controls.TextBox
        Me.TB_Prefix = New Pronto.Controls.TextBox
        Me.LB_BrlAccel = New Pronto.Controls.ListBox
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 177)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 177)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_SpAccel
        '
        Me.CB_SpAccel.Location = New System.Drawing.Point(3, 30)
        Me.CB_SpAccel.Name = "CB_SpAccel"
        Me.CB_SpAccel.Size = New System.Drawing.Size(255, 20)
        Me.CB_SpAccel.TabIndex = 8
        Me.CB_SpAccel.Text = "speak accelerator"
        '
        'L_BrlAccel
        '
        Me.L_BrlAccel.Location = New System.Drawing.Point(10, 51)
        Me.L_BrlAccel.Name = "L_BrlAccel"
        Me.L_BrlAccel.Size = New System.Drawing.Size(118, 20)
        Me.L_BrlAccel.Text = "braille accelerator"
        '
        'L_Prefix
        '
        Me.L_Prefix.Location = New System.Drawing.Point(10, 87)
        Me.L_Prefix.Name = "L_Prefix"
        Me.L_Prefix.Size = New System.Drawing.Size(100, 20)
        Me.L_Prefix.Text = "prefix:"
        '
        'L_Postfix
        '
        Me.L_Postfix.Location = New System.Drawing.Point(10, 120)
        Me.L_Postfix.Name = "L_Postfix"
        Me.L_Postfix.Size = New System.Drawing.Size(100, 20)
        Me.L_Postfix.Text = "postfix:"
        '
        'TB_Postfix
        '
        Me.TB_Postfix.Location = New System.Drawing.Point(140, 120)
        Me.TB_Postfix.Name = "TB_Postfix"
        Me.TB_Postfix.NonLiteraryContext = True
        Me.TB_Postfix.Size = New System.Drawing.Size(100, 23)
        Me.TB_Postfix.TabIndex = 17
        '
        'TB_Prefix
        '
        Me.TB_Prefix.Location = New System.Drawing.Point(140, 87)
        Me.TB_Prefix.Name = "TB_Prefix"
        Me.TB_Prefix.NonLiteraryContext = True
        Me.TB_Prefix.Size = New System.Drawing.Size(100, 23)
        Me.TB_Prefix.TabIndex = 15
        '
        'LB_BrlAccel
        '
        Me.LB_BrlAccel.Cyclic = True
        Me.LB_BrlAccel.Location = New System.Drawing.Point(140, 51)
        Me.LB_BrlAccel.Name = "LB_BrlAccel"
        Me.LB_BrlAccel.Size = New System.Drawing.Size(124, 18)
        Me.LB_BrlAccel.TabIndex = 13
        '
        'Accelerators
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.TB_Postfix)
        Me.Controls.Add(Me.L_Postfix)
        Me.Controls.Add(Me.TB_Prefix)
        Me.Controls.Add(Me.L_Prefix)
        Me.Controls.Add(Me.L_BrlAccel)
        Me.Controls.Add(Me.LB_BrlAccel)
        Me.Controls.Add(Me.CB_SpAccel)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "Accelerators"
        Me.Text = "Accelerators"
        Me.ResumeLayout(False)

    End Sub

End Class
