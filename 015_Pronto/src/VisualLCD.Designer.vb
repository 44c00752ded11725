Partial Friend Class VisualLCD
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents CB_Enabled As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CB_Enabled = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CB_Enabled
        '
        Me.CB_Enabled.Location = New System.Drawing.Point(26, 36)
        Me.CB_Enabled.Name = "CB_Enabled"
        Me.CB_Enabled.Size = New System.Drawing.Size(200, 20)
        Me.CB_Enabled.TabIndex = 6
        Me.CB_Enabled.Text = "enable Visual LCD"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(84, 104)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 5
        Me.BT_OK.Text = "OK"
        '
        'VisualLCD
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(250, 165)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Enabled)
        Me.Name = "VisualLCD"
        Me.Text = "Visual LCD"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
