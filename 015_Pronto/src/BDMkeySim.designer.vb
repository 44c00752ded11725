<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BDMkeySim
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_HidSimDelay = New System.Windows.Forms.Label()
        Me.L_HidSimKbdLayout = New System.Windows.Forms.Label()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.L_Name = New System.Windows.Forms.Label()
        Me.L_HidSimMaxsize = New System.Windows.Forms.Label()
        Me.L_BrlSimMaxsize = New System.Windows.Forms.Label()
        Me.L_BrlSimDelay = New System.Windows.Forms.Label()
        Me.L_BrlSimProfile = New System.Windows.Forms.Label()
        Me.LB_BrlSimMaxsize = New Pronto.Controls.ListBox()
        Me.LB_BrlSimDelay = New Pronto.Controls.ListBox()
        Me.LB_BrlSimProfile = New Pronto.Controls.ListBox()
        Me.LB_HidSimMaxsize = New Pronto.Controls.ListBox()
        Me.TB_Name = New Pronto.Controls.TextBox()
        Me.LB_HidSimDelay = New Pronto.Controls.ListBox()
        Me.LB_HidSimKbdLayout = New Pronto.Controls.ListBox()
        Me.SuspendLayout()
        '
        'L_HidSimDelay
        '
        Me.L_HidSimDelay.Location = New System.Drawing.Point(11, 171)
        Me.L_HidSimDelay.Name = "L_HidSimDelay"
        Me.L_HidSimDelay.Size = New System.Drawing.Size(188, 20)
        Me.L_HidSimDelay.Text = "delay for HID-keysimulation"
        '
        'L_HidSimKbdLayout
        '
        Me.L_HidSimKbdLayout.Location = New System.Drawing.Point(11, 151)
        Me.L_HidSimKbdLayout.Name = "L_HidSimKbdLayout"
        Me.L_HidSimKbdLayout.Size = New System.Drawing.Size(188, 20)
        Me.L_HidSimKbdLayout.Text = "Keyboardlayout for HID-keysimulation"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(164, 226)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 42
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(68, 226)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 43
        Me.BT_OK.Text = "OK"
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(11, 13)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(188, 20)
        Me.L_Name.Text = "Devicename"
        '
        'L_HidSimMaxsize
        '
        Me.L_HidSimMaxsize.Location = New System.Drawing.Point(11, 191)
        Me.L_HidSimMaxsize.Name = "L_HidSimMaxsize"
        Me.L_HidSimMaxsize.Size = New System.Drawing.Size(188, 20)
        Me.L_HidSimMaxsize.Text = "max. textsize for HID-keysimulation"
        '
        'L_BrlSimMaxsize
        '
        Me.L_BrlSimMaxsize.Location = New System.Drawing.Point(10, 92)
        Me.L_BrlSimMaxsize.Name = "L_BrlSimMaxsize"
        Me.L_BrlSimMaxsize.Size = New System.Drawing.Size(188, 37)
        Me.L_BrlSimMaxsize.Text = "max. textsize for Brl-keysimulation"
        '
        'L_BrlSimDelay
        '
        Me.L_BrlSimDelay.Location = New System.Drawing.Point(10, 72)
        Me.L_BrlSimDelay.Name = "L_BrlSimDelay"
        Me.L_BrlSimDelay.Size = New System.Drawing.Size(188, 20)
        Me.L_BrlSimDelay.Text = "delay for Brl-keysimulation"
        '
        'L_BrlSimProfile
        '
        Me.L_BrlSimProfile.Location = New System.Drawing.Point(10, 52)
        Me.L_BrlSimProfile.Name = "L_BrlSimProfile"
        Me.L_BrlSimProfile.Size = New System.Drawing.Size(188, 20)
        Me.L_BrlSimProfile.Text = "Profile for Brl-keysimulation"
        '
        'LB_BrlSimMaxsize
        '
        Me.LB_BrlSimMaxsize.Cyclic = True
        Me.LB_BrlSimMaxsize.Enabled = False
        Me.LB_BrlSimMaxsize.Location = New System.Drawing.Point(205, 92)
        Me.LB_BrlSimMaxsize.Name = "LB_BrlSimMaxsize"
        Me.LB_BrlSimMaxsize.Size = New System.Drawing.Size(124, 18)
        Me.LB_BrlSimMaxsize.TabIndex = 64
        '
        'LB_BrlSimDelay
        '
        Me.LB_BrlSimDelay.Cyclic = True
        Me.LB_BrlSimDelay.Location = New System.Drawing.Point(205, 72)
        Me.LB_BrlSimDelay.Name = "LB_BrlSimDelay"
        Me.LB_BrlSimDelay.Size = New System.Drawing.Size(124, 18)
        Me.LB_BrlSimDelay.TabIndex = 63
        '
        'LB_BrlSimProfile
        '
        Me.LB_BrlSimProfile.Cyclic = True
        Me.LB_BrlSimProfile.Enabled = False
        Me.LB_BrlSimProfile.Location = New System.Drawing.Point(205, 52)
        Me.LB_BrlSimProfile.Name = "LB_BrlSimProfile"
        Me.LB_BrlSimProfile.Size = New System.Drawing.Size(124, 18)
        Me.LB_BrlSimProfile.TabIndex = 62
        '
        'LB_HidSimMaxsize
        '
        Me.LB_HidSimMaxsize.Cyclic = True
        Me.LB_HidSimMaxsize.Enabled = False
        Me.LB_HidSimMaxsize.Location = New System.Drawing.Point(206, 191)
        Me.LB_HidSimMaxsize.Name = "LB_HidSimMaxsize"
        Me.LB_HidSimMaxsize.Size = New System.Drawing.Size(124, 18)
        Me.LB_HidSimMaxsize.TabIndex = 57
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(205, 13)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NumericEntry = True
        Me.TB_Name.ReadOnly = True
        Me.TB_Name.Size = New System.Drawing.Size(125, 23)
        Me.TB_Name.TabIndex = 51
        '
        'LB_HidSimDelay
        '
        Me.LB_HidSimDelay.Cyclic = True
        Me.LB_HidSimDelay.Location = New System.Drawing.Point(206, 171)
        Me.LB_HidSimDelay.Name = "LB_HidSimDelay"
        Me.LB_HidSimDelay.Size = New System.Drawing.Size(124, 18)
        Me.LB_HidSimDelay.TabIndex = 45
        '
        'LB_HidSimKbdLayout
        '
        Me.LB_HidSimKbdLayout.Cyclic = True
        Me.LB_HidSimKbdLayout.Location = New System.Drawing.Point(206, 151)
        Me.LB_HidSimKbdLayout.Name = "LB_HidSimKbdLayout"
        Me.LB_HidSimKbdLayout.Size = New System.Drawing.Size(124, 18)
        Me.LB_HidSimKbdLayout.TabIndex = 44
        '
        'BDMkeySim
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(339, 259)
        Me.Controls.Add(Me.L_BrlSimMaxsize)
        Me.Controls.Add(Me.LB_BrlSimMaxsize)
        Me.Controls.Add(Me.L_BrlSimDelay)
        Me.Controls.Add(Me.LB_BrlSimDelay)
        Me.Controls.Add(Me.L_BrlSimProfile)
        Me.Controls.Add(Me.LB_BrlSimProfile)
        Me.Controls.Add(Me.L_HidSimMaxsize)
        Me.Controls.Add(Me.LB_HidSimMaxsize)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.L_HidSimDelay)
        Me.Controls.Add(Me.LB_HidSimDelay)
        Me.Controls.Add(Me.L_HidSimKbdLayout)
        Me.Controls.Add(Me.LB_HidSimKbdLayout)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "BDMkeySim"
        Me.Text = "BDMkeySim"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_HidSimDelay As System.Windows.Forms.Label
    Friend WithEvents LB_HidSimDelay As Pronto.Controls.ListBox
    Friend WithEvents L_HidSimKbdLayout As System.Windows.Forms.Label
    Friend WithEvents LB_HidSimKbdLayout As Pronto.Controls.ListBox
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents L_HidSimMaxsize As System.Windows.Forms.Label
    Friend WithEvents LB_HidSimMaxsize As Pronto.Controls.ListBox
    Friend WithEvents L_BrlSimMaxsize As System.Windows.Forms.Label
    Friend WithEvents LB_BrlSimMaxsize As Pronto.Controls.ListBox
    Friend WithEvents L_BrlSimDelay As System.Windows.Forms.Label
    Friend WithEvents LB_BrlSimDelay As Pronto.Controls.ListBox
    Friend WithEvents L_BrlSimProfile As System.Windows.Forms.Label
    Friend WithEvents LB_BrlSimProfile As Pronto.Controls.ListBox
End Class
