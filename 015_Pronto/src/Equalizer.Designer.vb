Partial Class Equalizer
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents TB_BassBoost As Pronto.Controls.TextBox
    Friend WithEvents L_BassBoost As System.Windows.Forms.Label
    Friend WithEvents TB_TrebleBoost As Pronto.Controls.TextBox
    Friend WithEvents CB_BassTurbo As Pronto.Controls.CheckBox
    Friend WithEvents L_TrebleBoost As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TB_BassBoost = New Pronto.Controls.TextBox
        Me.L_BassBoost = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.TB_TrebleBoost = New Pronto.Controls.TextBox
        Me.L_TrebleBoost = New System.Windows.Forms.Label
        Me.CB_BassTurbo = New Pronto.Controls.CheckBox
        Me.SuspendLayout()
        '
        'TB_BassBoost
        '
        Me.TB_BassBoost.Location = New System.Drawing.Point(218, 38)
        Me.TB_BassBoost.Name = "TB_BassBoost"
        Me.TB_BassBoost.NumericEntry = True
        Me.TB_BassBoost.Size = New System.Drawing.Size(32, 20)
        Me.TB_BassBoost.TabIndex = 4
        '
        'L_BassBoost
        '
        Me.L_BassBoost.Location = New System.Drawing.Point(20, 38)
        Me.L_BassBoost.Name = "L_BassBoost"
        Me.L_BassBoost.Size = New System.Drawing.Size(172, 20)
        Me.L_BassBoost.Text = "bass-boost (0..3):"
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
        'TB_TrebleBoost
        '
        Me.TB_TrebleBoost.Location = New System.Drawing.Point(218, 66)
        Me.TB_TrebleBoost.Name = "TB_TrebleBoost"
        Me.TB_TrebleBoost.NumericEntry = True
        Me.TB_TrebleBoost.Size = New System.Drawing.Size(32, 20)
        Me.TB_TrebleBoost.TabIndex = 0
        '
        'L_TrebleBoost
        '
        Me.L_TrebleBoost.Location = New System.Drawing.Point(20, 66)
        Me.L_TrebleBoost.Name = "L_TrebleBoost"
        Me.L_TrebleBoost.Size = New System.Drawing.Size(176, 20)
        Me.L_TrebleBoost.Text = "treble-boost (0..3):"
        '
        'CB_BassTurbo
        '
        Me.CB_BassTurbo.Location = New System.Drawing.Point(20, 11)
        Me.CB_BassTurbo.Name = "CB_BassTurbo"
        Me.CB_BassTurbo.Size = New System.Drawing.Size(230, 20)
        Me.CB_BassTurbo.TabIndex = 6
        Me.CB_BassTurbo.Text = "Bass Boost"
        '
        'Equalizer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.CB_BassTurbo)
        Me.Controls.Add(Me.TB_TrebleBoost)
        Me.Controls.Add(Me.L_TrebleBoost)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_BassBoost)
        Me.Controls.Add(Me.L_BassBoost)
        Me.Name = "Equalizer"
        Me.Text = "Equalizer"
        Me.ResumeLayout(False)

    End Sub

End Class
