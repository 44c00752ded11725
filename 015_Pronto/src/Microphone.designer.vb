<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Microphone
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TB_MicVol As Pronto.Controls.TextBox
    Friend WithEvents L_MicVol As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents TB_UsbVol As Pronto.Controls.TextBox
    Friend WithEvents L_MicGain As System.Windows.Forms.Label
    Friend WithEvents LB_MicGain As Pronto.Controls.ListBox
    Friend WithEvents L_UsbVol As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_MicVol = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_UsbVol = New System.Windows.Forms.Label
        Me.L_MicGain = New System.Windows.Forms.Label
        Me.LB_MicGain = New Pronto.Controls.ListBox
        Me.TB_UsbVol = New Pronto.Controls.TextBox
        Me.TB_MicVol = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'L_MicVol
        '
        Me.L_MicVol.Location = New System.Drawing.Point(14, 11)
        Me.L_MicVol.Name = "L_MicVol"
        Me.L_MicVol.Size = New System.Drawing.Size(130, 38)
        Me.L_MicVol.Text = "volume internal mic."
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(38, 153)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(143, 153)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 2
        Me.BT_Cancel.Text = "cancel"
        '
        'L_UsbVol
        '
        Me.L_UsbVol.Location = New System.Drawing.Point(14, 109)
        Me.L_UsbVol.Name = "L_UsbVol"
        Me.L_UsbVol.Size = New System.Drawing.Size(130, 34)
        Me.L_UsbVol.Text = "volume USB-mic."
        '
        'L_MicGain
        '
        Me.L_MicGain.Location = New System.Drawing.Point(14, 57)
        Me.L_MicGain.Name = "L_MicGain"
        Me.L_MicGain.Size = New System.Drawing.Size(130, 40)
        Me.L_MicGain.Text = "gain internal mic."
        '
        'LB_MicGain
        '
        Me.LB_MicGain.Location = New System.Drawing.Point(151, 57)
        Me.LB_MicGain.Name = "LB_MicGain"
        Me.LB_MicGain.Size = New System.Drawing.Size(100, 26)
        Me.LB_MicGain.TabIndex = 8
        '
        'TB_UsbVol
        '
        Me.TB_UsbVol.Location = New System.Drawing.Point(150, 109)
        Me.TB_UsbVol.Name = "TB_UsbVol"
        Me.TB_UsbVol.NumericEntry = True
        Me.TB_UsbVol.Size = New System.Drawing.Size(101, 20)
        Me.TB_UsbVol.TabIndex = 0
        '
        'TB_MicVol
        '
        Me.TB_MicVol.Location = New System.Drawing.Point(150, 11)
        Me.TB_MicVol.Name = "TB_MicVol"
        Me.TB_MicVol.NumericEntry = True
        Me.TB_MicVol.Size = New System.Drawing.Size(101, 20)
        Me.TB_MicVol.TabIndex = 4
        '
        'Microphone
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 194)
        Me.Controls.Add(Me.LB_MicGain)
        Me.Controls.Add(Me.L_MicGain)
        Me.Controls.Add(Me.TB_UsbVol)
        Me.Controls.Add(Me.L_UsbVol)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_MicVol)
        Me.Controls.Add(Me.L_MicVol)
        Me.Name = "Microphone"
        Me.Text = "Microphone"
        Me.ResumeLayout(False)

    End Sub

End Class
