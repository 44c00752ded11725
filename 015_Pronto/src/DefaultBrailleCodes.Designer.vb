<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DefaultBrailleCodes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.L_Language = New System.Windows.Forms.Label
        Me.L_ReadDef = New System.Windows.Forms.Label
        Me.L_WritingDef = New System.Windows.Forms.Label
        Me.L_TechReadDef = New System.Windows.Forms.Label
        Me.L_TechWriteDef = New System.Windows.Forms.Label
        Me.CB_ReadingGrade = New System.Windows.Forms.CheckBox
        Me.CB_G0Warning = New System.Windows.Forms.CheckBox
        Me.LB_Language = New Pronto.Controls.ListBox
        Me.LB_WriteDefs = New Pronto.Controls.ListBox
        Me.LB_G0WriteDefs = New Pronto.Controls.ListBox
        Me.LB_G0ReadDefs = New Pronto.Controls.ListBox
        Me.LB_ReadDefs = New Pronto.Controls.ListBox
        Me.CB_MasterswitchComputerbraille = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(146, 200)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 4
        Me.BT_Cancel.Text = "Cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 200)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 8
        Me.BT_OK.Text = "OK"
        '
        'L_Language
        '
        Me.L_Language.Location = New System.Drawing.Point(0, 43)
        Me.L_Language.Name = "L_Language"
        Me.L_Language.Size = New System.Drawing.Size(120, 20)
        Me.L_Language.Text = "Select language:"
        '
        'L_ReadDef
        '
        Me.L_ReadDef.Location = New System.Drawing.Point(0, 67)
        Me.L_ReadDef.Name = "L_ReadDef"
        Me.L_ReadDef.Size = New System.Drawing.Size(120, 20)
        Me.L_ReadDef.Text = "Reading default:"
        '
        'L_WritingDef
        '
        Me.L_WritingDef.Location = New System.Drawing.Point(0, 91)
        Me.L_WritingDef.Name = "L_WritingDef"
        Me.L_WritingDef.Size = New System.Drawing.Size(120, 20)
        Me.L_WritingDef.Text = "Writing default:"
        '
        'L_TechReadDef
        '
        Me.L_TechReadDef.Location = New System.Drawing.Point(0, 115)
        Me.L_TechReadDef.Name = "L_TechReadDef"
        Me.L_TechReadDef.Size = New System.Drawing.Size(120, 20)
        Me.L_TechReadDef.Text = "Technical reading default:"
        '
        'L_TechWriteDef
        '
        Me.L_TechWriteDef.Location = New System.Drawing.Point(0, 139)
        Me.L_TechWriteDef.Name = "L_TechWriteDef"
        Me.L_TechWriteDef.Size = New System.Drawing.Size(120, 20)
        Me.L_TechWriteDef.Text = "Technical writing default:"
        '
        'CB_ReadingGrade
        '
        Me.CB_ReadingGrade.Location = New System.Drawing.Point(3, 157)
        Me.CB_ReadingGrade.Name = "CB_ReadingGrade"
        Me.CB_ReadingGrade.Size = New System.Drawing.Size(268, 20)
        Me.CB_ReadingGrade.TabIndex = 13
        Me.CB_ReadingGrade.Text = "Display editable text in reading code?"
        '
        'CB_G0Warning
        '
        Me.CB_G0Warning.Location = New System.Drawing.Point(3, 174)
        Me.CB_G0Warning.Name = "CB_G0Warning"
        Me.CB_G0Warning.Size = New System.Drawing.Size(268, 20)
        Me.CB_G0Warning.TabIndex = 19
        Me.CB_G0Warning.Text = "Warn when technical braille is necessary?"
        '
        'LB_Language
        '
        Me.LB_Language.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LB_Language.Cyclic = True
        Me.LB_Language.Location = New System.Drawing.Point(117, 45)
        Me.LB_Language.Name = "LB_Language"
        Me.LB_Language.Size = New System.Drawing.Size(157, 18)
        Me.LB_Language.TabIndex = 12
        '
        'LB_WriteDefs
        '
        Me.LB_WriteDefs.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LB_WriteDefs.Cyclic = True
        Me.LB_WriteDefs.Location = New System.Drawing.Point(117, 93)
        Me.LB_WriteDefs.Name = "LB_WriteDefs"
        Me.LB_WriteDefs.Size = New System.Drawing.Size(157, 18)
        Me.LB_WriteDefs.TabIndex = 11
        '
        'LB_G0WriteDefs
        '
        Me.LB_G0WriteDefs.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LB_G0WriteDefs.Cyclic = True
        Me.LB_G0WriteDefs.Location = New System.Drawing.Point(117, 141)
        Me.LB_G0WriteDefs.Name = "LB_G0WriteDefs"
        Me.LB_G0WriteDefs.Size = New System.Drawing.Size(157, 18)
        Me.LB_G0WriteDefs.TabIndex = 10
        '
        'LB_G0ReadDefs
        '
        Me.LB_G0ReadDefs.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LB_G0ReadDefs.Cyclic = True
        Me.LB_G0ReadDefs.Location = New System.Drawing.Point(117, 117)
        Me.LB_G0ReadDefs.Name = "LB_G0ReadDefs"
        Me.LB_G0ReadDefs.Size = New System.Drawing.Size(157, 18)
        Me.LB_G0ReadDefs.TabIndex = 9
        '
        'LB_ReadDefs
        '
        Me.LB_ReadDefs.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LB_ReadDefs.Cyclic = True
        Me.LB_ReadDefs.Location = New System.Drawing.Point(117, 69)
        Me.LB_ReadDefs.Name = "LB_ReadDefs"
        Me.LB_ReadDefs.Size = New System.Drawing.Size(157, 18)
        Me.LB_ReadDefs.TabIndex = 0
        '
        'CB_MasterswitchComputerbraille
        '
        Me.CB_MasterswitchComputerbraille.Location = New System.Drawing.Point(3, 14)
        Me.CB_MasterswitchComputerbraille.Name = "CB_MasterswitchComputerbraille"
        Me.CB_MasterswitchComputerbraille.Size = New System.Drawing.Size(268, 20)
        Me.CB_MasterswitchComputerbraille.TabIndex = 26
        Me.CB_MasterswitchComputerbraille.Text = "Masterswitch Computerbraille"
        '
        'DefaultBrailleCodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(274, 230)
        Me.Controls.Add(Me.CB_MasterswitchComputerbraille)
        Me.Controls.Add(Me.CB_G0Warning)
        Me.Controls.Add(Me.CB_ReadingGrade)
        Me.Controls.Add(Me.L_TechWriteDef)
        Me.Controls.Add(Me.L_TechReadDef)
        Me.Controls.Add(Me.L_WritingDef)
        Me.Controls.Add(Me.L_ReadDef)
        Me.Controls.Add(Me.L_Language)
        Me.Controls.Add(Me.LB_Language)
        Me.Controls.Add(Me.LB_WriteDefs)
        Me.Controls.Add(Me.LB_G0WriteDefs)
        Me.Controls.Add(Me.LB_G0ReadDefs)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.LB_ReadDefs)
        Me.Name = "DefaultBrailleCodes"
        Me.Text = "Default Braille Codes"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LB_ReadDefs As Pronto.Controls.ListBox
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents LB_G0ReadDefs As Pronto.Controls.ListBox
    Friend WithEvents LB_G0WriteDefs As Pronto.Controls.ListBox
    Friend WithEvents LB_WriteDefs As Pronto.Controls.ListBox
    Friend WithEvents LB_Language As Pronto.Controls.ListBox
    Friend WithEvents L_Language As System.Windows.Forms.Label
    Friend WithEvents L_ReadDef As System.Windows.Forms.Label
    Friend WithEvents L_WritingDef As System.Windows.Forms.Label
    Friend WithEvents L_TechReadDef As System.Windows.Forms.Label
    Friend WithEvents L_TechWriteDef As System.Windows.Forms.Label
    Friend WithEvents CB_ReadingGrade As System.Windows.Forms.CheckBox
    Friend WithEvents CB_G0Warning As System.Windows.Forms.CheckBox
    Friend WithEvents CB_MasterswitchComputerbraille As System.Windows.Forms.CheckBox
End Class
