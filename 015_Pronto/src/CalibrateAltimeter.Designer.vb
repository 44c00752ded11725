Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalibrateAltimeter
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        MyBase.Dispose(Disposing)
    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents TB_Altitude As Pronto.Controls.TextBox
    Friend WithEvents L_Altitude As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.TB_Altitude = New Pronto.Controls.TextBox
        Me.L_Altitude = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 168)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 168)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 2
        Me.BT_Cancel.Text = "cancel"
        '
        'TB_Altitude
        '
        Me.TB_Altitude.Location = New System.Drawing.Point(208, 24)
        Me.TB_Altitude.Name = "TB_Altitude"
        Me.TB_Altitude.NumericEntry = True
        Me.TB_Altitude.Size = New System.Drawing.Size(56, 20)
        Me.TB_Altitude.TabIndex = 1
        '
        'L_Altitude
        '
        Me.L_Altitude.Location = New System.Drawing.Point(16, 24)
        Me.L_Altitude.Name = "L_Altitude"
        Me.L_Altitude.Size = New System.Drawing.Size(192, 20)
        Me.L_Altitude.Text = "set Altitude here to (m):"
        '
        'CalibrateAltimeter
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.L_Altitude)
        Me.Controls.Add(Me.TB_Altitude)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "CalibrateAltimeter"
        Me.Text = "Calibrate Altimeter"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
