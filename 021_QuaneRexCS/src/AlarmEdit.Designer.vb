<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlarmEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents CB_Active As System.Windows.Forms.CheckBox
    Friend WithEvents L_Time As System.Windows.Forms.Label
    Friend WithEvents TB_Time As Pronto.Controls.TextBox
    Friend WithEvents CB_SoundOn As System.Windows.Forms.CheckBox
    Friend WithEvents L_SoundFile As System.Windows.Forms.Label
    Friend WithEvents TB_SoundFile As Pronto.Controls.TextBox
    Friend WithEvents L_Volume As System.Windows.Forms.Label
    Friend WithEvents TB_Volume As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents CB_Sa As System.Windows.Forms.CheckBox
    Friend WithEvents CB_We As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Su As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Fr As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Th As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Tu As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Mo As System.Windows.Forms.CheckBox
    Friend WithEvents BT_SoundFile As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Name = New System.Windows.Forms.Label
        Me.CB_Active = New System.Windows.Forms.CheckBox
        Me.L_Time = New System.Windows.Forms.Label
        Me.CB_Sa = New System.Windows.Forms.CheckBox
        Me.CB_We = New System.Windows.Forms.CheckBox
        Me.CB_Su = New System.Windows.Forms.CheckBox
        Me.CB_Fr = New System.Windows.Forms.CheckBox
        Me.CB_Th = New System.Windows.Forms.CheckBox
        Me.CB_Tu = New System.Windows.Forms.CheckBox
        Me.CB_Mo = New System.Windows.Forms.CheckBox
        Me.CB_SoundOn = New System.Windows.Forms.CheckBox
        Me.L_SoundFile = New System.Windows.Forms.Label
        Me.TB_SoundFile = New Pronto.Controls.TextBox
        Me.L_Volume = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_SoundFile = New System.Windows.Forms.Button
        Me.TB_Volume = New Pronto.Controls.TextBox
        Me.TB_Time = New Pronto.Controls.TextBox
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(232, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 19
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(16, 32)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(100, 20)
        Me.L_Name.Text = "name:"
        '
        'CB_Active
        '
        Me.CB_Active.Location = New System.Drawing.Point(16, 9)
        Me.CB_Active.Name = "CB_Active"
        Me.CB_Active.Size = New System.Drawing.Size(100, 20)
        Me.CB_Active.TabIndex = 16
        Me.CB_Active.Text = "active"
        '
        'L_Time
        '
        Me.L_Time.Location = New System.Drawing.Point(16, 48)
        Me.L_Time.Name = "L_Time"
        Me.L_Time.Size = New System.Drawing.Size(88, 20)
        Me.L_Time.Text = "time:"
        '
        'CB_Sa
        '
        Me.CB_Sa.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Sa.Location = New System.Drawing.Point(215, 70)
        Me.CB_Sa.Name = "CB_Sa"
        Me.CB_Sa.Size = New System.Drawing.Size(40, 20)
        Me.CB_Sa.TabIndex = 7
        Me.CB_Sa.Text = "Sa"
        '
        'CB_We
        '
        Me.CB_We.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_We.Location = New System.Drawing.Point(95, 70)
        Me.CB_We.Name = "CB_We"
        Me.CB_We.Size = New System.Drawing.Size(40, 20)
        Me.CB_We.TabIndex = 8
        Me.CB_We.Text = "We"
        '
        'CB_Su
        '
        Me.CB_Su.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Su.Location = New System.Drawing.Point(255, 70)
        Me.CB_Su.Name = "CB_Su"
        Me.CB_Su.Size = New System.Drawing.Size(40, 20)
        Me.CB_Su.TabIndex = 9
        Me.CB_Su.Text = "Su"
        '
        'CB_Fr
        '
        Me.CB_Fr.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Fr.Location = New System.Drawing.Point(175, 70)
        Me.CB_Fr.Name = "CB_Fr"
        Me.CB_Fr.Size = New System.Drawing.Size(40, 20)
        Me.CB_Fr.TabIndex = 10
        Me.CB_Fr.Text = "Fr"
        '
        'CB_Th
        '
        Me.CB_Th.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Th.Location = New System.Drawing.Point(135, 70)
        Me.CB_Th.Name = "CB_Th"
        Me.CB_Th.Size = New System.Drawing.Size(40, 20)
        Me.CB_Th.TabIndex = 11
        Me.CB_Th.Text = "Th"
        '
        'CB_Tu
        '
        Me.CB_Tu.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Tu.Location = New System.Drawing.Point(55, 70)
        Me.CB_Tu.Name = "CB_Tu"
        Me.CB_Tu.Size = New System.Drawing.Size(40, 20)
        Me.CB_Tu.TabIndex = 12
        Me.CB_Tu.Text = "Tu"
        '
        'CB_Mo
        '
        Me.CB_Mo.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.CB_Mo.Location = New System.Drawing.Point(15, 70)
        Me.CB_Mo.Name = "CB_Mo"
        Me.CB_Mo.Size = New System.Drawing.Size(40, 20)
        Me.CB_Mo.TabIndex = 13
        Me.CB_Mo.Text = "Mo"
        '
        'CB_SoundOn
        '
        Me.CB_SoundOn.Location = New System.Drawing.Point(15, 88)
        Me.CB_SoundOn.Name = "CB_SoundOn"
        Me.CB_SoundOn.Size = New System.Drawing.Size(100, 20)
        Me.CB_SoundOn.TabIndex = 6
        Me.CB_SoundOn.Text = "sound on"
        '
        'L_SoundFile
        '
        Me.L_SoundFile.Location = New System.Drawing.Point(16, 104)
        Me.L_SoundFile.Name = "L_SoundFile"
        Me.L_SoundFile.Size = New System.Drawing.Size(100, 20)
        Me.L_SoundFile.Text = "soundfile:"
        '
        'TB_SoundFile
        '
        Me.TB_SoundFile.Location = New System.Drawing.Point(128, 104)
        Me.TB_SoundFile.Name = "TB_SoundFile"
        Me.TB_SoundFile.NonLiteraryContext = True
        Me.TB_SoundFile.ReadOnly = True
        Me.TB_SoundFile.Size = New System.Drawing.Size(112, 23)
        Me.TB_SoundFile.TabIndex = 4
        '
        'L_Volume
        '
        Me.L_Volume.Location = New System.Drawing.Point(16, 128)
        Me.L_Volume.Name = "L_Volume"
        Me.L_Volume.Size = New System.Drawing.Size(100, 20)
        Me.L_Volume.Text = "volume:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(128, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "ok"
        '
        'BT_SoundFile
        '
        Me.BT_SoundFile.Location = New System.Drawing.Point(248, 104)
        Me.BT_SoundFile.Name = "BT_SoundFile"
        Me.BT_SoundFile.Size = New System.Drawing.Size(56, 20)
        Me.BT_SoundFile.TabIndex = 0
        Me.BT_SoundFile.Text = "select soundfile"
        '
        'TB_Volume
        '
        Me.TB_Volume.Enabled = False
        Me.TB_Volume.Location = New System.Drawing.Point(128, 128)
        Me.TB_Volume.Name = "TB_Volume"
        Me.TB_Volume.ReadOnly = True
        Me.TB_Volume.Size = New System.Drawing.Size(176, 23)
        Me.TB_Volume.TabIndex = 2
        '
        'TB_Time
        '
        Me.TB_Time.Location = New System.Drawing.Point(128, 48)
        Me.TB_Time.Name = "TB_Time"
        Me.TB_Time.Size = New System.Drawing.Size(176, 23)
        Me.TB_Time.TabIndex = 14
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(128, 32)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(176, 23)
        Me.TB_Name.TabIndex = 17
        '
        'AlarmEdit
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.Controls.Add(Me.BT_SoundFile)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Volume)
        Me.Controls.Add(Me.L_Volume)
        Me.Controls.Add(Me.TB_SoundFile)
        Me.Controls.Add(Me.L_SoundFile)
        Me.Controls.Add(Me.CB_SoundOn)
        Me.Controls.Add(Me.CB_Sa)
        Me.Controls.Add(Me.CB_We)
        Me.Controls.Add(Me.CB_Su)
        Me.Controls.Add(Me.CB_Fr)
        Me.Controls.Add(Me.CB_Th)
        Me.Controls.Add(Me.CB_Tu)
        Me.Controls.Add(Me.CB_Mo)
        Me.Controls.Add(Me.TB_Time)
        Me.Controls.Add(Me.L_Time)
        Me.Controls.Add(Me.CB_Active)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "AlarmEdit"
        Me.Text = "Edit Alarm"
        Me.ResumeLayout(False)

End Sub
End Class
