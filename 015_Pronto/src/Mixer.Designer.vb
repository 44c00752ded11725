Partial Class Mixer
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Das folgende Element ist für den Windows Form Designer erforderlich
    'Es kann mit dem Windows Form Designer ..geändert werden.  
    'Nicht mit dem Code-Editor.
    Friend WithEvents TB_MasterVolume As Pronto.Controls.TextBox
    Friend WithEvents L_MasterVolume As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents TB_MP3Volume As Pronto.Controls.TextBox
    Friend WithEvents L_MP3Volume As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TB_MasterVolume = New Pronto.Controls.TextBox()
        Me.L_MasterVolume = New System.Windows.Forms.Label()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.TB_MP3Volume = New Pronto.Controls.TextBox()
        Me.L_MP3Volume = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TB_MasterVolume
        '
        Me.TB_MasterVolume.Location = New System.Drawing.Point(120, 20)
        Me.TB_MasterVolume.Name = "TB_MasterVolume"
        Me.TB_MasterVolume.NumericEntry = True
        Me.TB_MasterVolume.Size = New System.Drawing.Size(32, 20)
        Me.TB_MasterVolume.TabIndex = 4
        '
        'L_MasterVolume
        '
        Me.L_MasterVolume.Location = New System.Drawing.Point(20, 20)
        Me.L_MasterVolume.Name = "L_MasterVolume"
        Me.L_MasterVolume.Size = New System.Drawing.Size(100, 20)
        Me.L_MasterVolume.Text = "master-volume:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(25, 100)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(130, 100)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 2
        Me.BT_Cancel.Text = "cancel"
        '
        'TB_MP3Volume
        '
        Me.TB_MP3Volume.Enabled = False
        Me.TB_MP3Volume.Location = New System.Drawing.Point(120, 48)
        Me.TB_MP3Volume.Name = "TB_MP3Volume"
        Me.TB_MP3Volume.NumericEntry = True
        Me.TB_MP3Volume.Size = New System.Drawing.Size(32, 20)
        Me.TB_MP3Volume.TabIndex = 0
        '
        'L_MP3Volume
        '
        Me.L_MP3Volume.Location = New System.Drawing.Point(24, 48)
        Me.L_MP3Volume.Name = "L_MP3Volume"
        Me.L_MP3Volume.Size = New System.Drawing.Size(100, 20)
        Me.L_MP3Volume.Text = "mp3-volume:"
        '
        'Mixer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.TB_MP3Volume)
        Me.Controls.Add(Me.L_MP3Volume)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_MasterVolume)
        Me.Controls.Add(Me.L_MasterVolume)
        Me.Name = "Mixer"
        Me.Text = "Mixer"
        Me.ResumeLayout(False)

    End Sub

End Class
