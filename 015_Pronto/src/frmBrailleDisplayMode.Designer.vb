<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrailleDisplayMode
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents LB_DeviceEmulation As Pronto.Controls.ListBox
    Friend WithEvents CB_VibrateOnDeviceConnected As System.Windows.Forms.CheckBox
    Friend WithEvents CB_MsgOnDeviceConnected As System.Windows.Forms.CheckBox
    Friend WithEvents CB_SwitchonBtautomatically As System.Windows.Forms.CheckBox
    Friend WithEvents L_HIDsimulate As System.Windows.Forms.Label
    Friend WithEvents TB_HIDsimulate As Pronto.Controls.TextBox
    Friend WithEvents LB_PairedDevices As Pronto.Controls.ListBox
    Friend WithEvents L_PairedDevices As System.Windows.Forms.Label
    Friend WithEvents BT_KeySimProps As System.Windows.Forms.Button
    Friend WithEvents L_DeviceEmulation As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.L_DeviceEmulation = New System.Windows.Forms.Label()
        Me.CB_VibrateOnDeviceConnected = New System.Windows.Forms.CheckBox()
        Me.CB_MsgOnDeviceConnected = New System.Windows.Forms.CheckBox()
        Me.CB_SwitchonBtautomatically = New System.Windows.Forms.CheckBox()
        Me.L_HIDsimulate = New System.Windows.Forms.Label()
        Me.L_PairedDevices = New System.Windows.Forms.Label()
        Me.BT_KeySimProps = New System.Windows.Forms.Button()
        Me.LB_PairedDevices = New Pronto.Controls.ListBox()
        Me.TB_HIDsimulate = New Pronto.Controls.TextBox()
        Me.LB_DeviceEmulation = New Pronto.Controls.ListBox()
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(82, 261)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(178, 261)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_DeviceEmulation
        '
        Me.L_DeviceEmulation.Location = New System.Drawing.Point(10, 9)
        Me.L_DeviceEmulation.Name = "L_DeviceEmulation"
        Me.L_DeviceEmulation.Size = New System.Drawing.Size(118, 20)
        Me.L_DeviceEmulation.Text = "Device Emulation"
        '
        'CB_VibrateOnDeviceConnected
        '
        Me.CB_VibrateOnDeviceConnected.Enabled = False
        Me.CB_VibrateOnDeviceConnected.Location = New System.Drawing.Point(10, 57)
        Me.CB_VibrateOnDeviceConnected.Name = "CB_VibrateOnDeviceConnected"
        Me.CB_VibrateOnDeviceConnected.Size = New System.Drawing.Size(287, 20)
        Me.CB_VibrateOnDeviceConnected.TabIndex = 21
        Me.CB_VibrateOnDeviceConnected.Text = "vibrate on device connected"
        '
        'CB_MsgOnDeviceConnected
        '
        Me.CB_MsgOnDeviceConnected.Enabled = False
        Me.CB_MsgOnDeviceConnected.Location = New System.Drawing.Point(10, 83)
        Me.CB_MsgOnDeviceConnected.Name = "CB_MsgOnDeviceConnected"
        Me.CB_MsgOnDeviceConnected.Size = New System.Drawing.Size(287, 20)
        Me.CB_MsgOnDeviceConnected.TabIndex = 22
        Me.CB_MsgOnDeviceConnected.Text = "show message on device connected"
        '
        'CB_SwitchonBtautomatically
        '
        Me.CB_SwitchonBtautomatically.Enabled = False
        Me.CB_SwitchonBtautomatically.Location = New System.Drawing.Point(10, 32)
        Me.CB_SwitchonBtautomatically.Name = "CB_SwitchonBtautomatically"
        Me.CB_SwitchonBtautomatically.Size = New System.Drawing.Size(287, 20)
        Me.CB_SwitchonBtautomatically.TabIndex = 31
        Me.CB_SwitchonBtautomatically.Text = "switchon BT automatically"
        '
        'L_HIDsimulate
        '
        Me.L_HIDsimulate.Location = New System.Drawing.Point(10, 223)
        Me.L_HIDsimulate.Name = "L_HIDsimulate"
        Me.L_HIDsimulate.Size = New System.Drawing.Size(118, 20)
        Me.L_HIDsimulate.Text = "test for HID-keysimulation"
        '
        'L_PairedDevices
        '
        Me.L_PairedDevices.Location = New System.Drawing.Point(10, 126)
        Me.L_PairedDevices.Name = "L_PairedDevices"
        Me.L_PairedDevices.Size = New System.Drawing.Size(118, 20)
        Me.L_PairedDevices.Text = "Paired Devices"
        '
        'BT_KeySimProps
        '
        Me.BT_KeySimProps.Location = New System.Drawing.Point(225, 160)
        Me.BT_KeySimProps.Name = "BT_KeySimProps"
        Me.BT_KeySimProps.Size = New System.Drawing.Size(97, 25)
        Me.BT_KeySimProps.TabIndex = 46
        Me.BT_KeySimProps.Text = "edit KeySim-properties"
        '
        'LB_PairedDevices
        '
        Me.LB_PairedDevices.Cyclic = True
        Me.LB_PairedDevices.Location = New System.Drawing.Point(10, 149)
        Me.LB_PairedDevices.Name = "LB_PairedDevices"
        Me.LB_PairedDevices.Size = New System.Drawing.Size(209, 49)
        Me.LB_PairedDevices.TabIndex = 43
        '
        'TB_HIDsimulate
        '
        Me.TB_HIDsimulate.Enabled = False
        Me.TB_HIDsimulate.Location = New System.Drawing.Point(139, 223)
        Me.TB_HIDsimulate.Name = "TB_HIDsimulate"
        Me.TB_HIDsimulate.NumericEntry = True
        Me.TB_HIDsimulate.Size = New System.Drawing.Size(125, 23)
        Me.TB_HIDsimulate.TabIndex = 38
        '
        'LB_DeviceEmulation
        '
        Me.LB_DeviceEmulation.Cyclic = True
        Me.LB_DeviceEmulation.Enabled = False
        Me.LB_DeviceEmulation.Location = New System.Drawing.Point(140, 9)
        Me.LB_DeviceEmulation.Name = "LB_DeviceEmulation"
        Me.LB_DeviceEmulation.Size = New System.Drawing.Size(124, 18)
        Me.LB_DeviceEmulation.TabIndex = 13
        '
        'frmBrailleDisplayMode
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(339, 291)
        Me.Controls.Add(Me.BT_KeySimProps)
        Me.Controls.Add(Me.L_PairedDevices)
        Me.Controls.Add(Me.LB_PairedDevices)
        Me.Controls.Add(Me.TB_HIDsimulate)
        Me.Controls.Add(Me.L_HIDsimulate)
        Me.Controls.Add(Me.CB_SwitchonBtautomatically)
        Me.Controls.Add(Me.CB_MsgOnDeviceConnected)
        Me.Controls.Add(Me.CB_VibrateOnDeviceConnected)
        Me.Controls.Add(Me.L_DeviceEmulation)
        Me.Controls.Add(Me.LB_DeviceEmulation)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "frmBrailleDisplayMode"
        Me.Text = "BrailleDisplayMode"
        Me.ResumeLayout(False)

    End Sub
End Class
