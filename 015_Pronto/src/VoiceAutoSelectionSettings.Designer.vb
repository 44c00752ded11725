<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VoiceAutoSelectionSettings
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
        Me.LB_Western = New Pronto.Controls.ListBox
        Me.L_Western = New System.Windows.Forms.Label
        Me.LB_Greek = New Pronto.Controls.ListBox
        Me.L_Greek = New System.Windows.Forms.Label
        Me.LB_Russian = New Pronto.Controls.ListBox
        Me.L_Russian = New System.Windows.Forms.Label
        Me.LB_Hebrew = New Pronto.Controls.ListBox
        Me.L_Hebrew = New System.Windows.Forms.Label
        Me.LB_Arabic = New Pronto.Controls.ListBox
        Me.L_Arabic = New System.Windows.Forms.Label
        Me.BT_cancel = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.LB_Neutral = New Pronto.Controls.ListBox
        Me.L_Neutral = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LB_Western
        '
        Me.LB_Western.Cyclic = True
        Me.LB_Western.Location = New System.Drawing.Point(116, 104)
        Me.LB_Western.Name = "LB_Western"
        Me.LB_Western.Size = New System.Drawing.Size(152, 20)
        Me.LB_Western.TabIndex = 10
        '
        'L_Western
        '
        Me.L_Western.Location = New System.Drawing.Point(14, 104)
        Me.L_Western.Name = "L_Western"
        Me.L_Western.Size = New System.Drawing.Size(100, 20)
        Me.L_Western.Text = "Western"
        '
        'LB_Greek
        '
        Me.LB_Greek.Cyclic = True
        Me.LB_Greek.Location = New System.Drawing.Point(116, 44)
        Me.LB_Greek.Name = "LB_Greek"
        Me.LB_Greek.Size = New System.Drawing.Size(152, 20)
        Me.LB_Greek.TabIndex = 13
        '
        'L_Greek
        '
        Me.L_Greek.Location = New System.Drawing.Point(14, 44)
        Me.L_Greek.Name = "L_Greek"
        Me.L_Greek.Size = New System.Drawing.Size(100, 20)
        Me.L_Greek.Text = "Greek"
        '
        'LB_Russian
        '
        Me.LB_Russian.Cyclic = True
        Me.LB_Russian.Location = New System.Drawing.Point(116, 84)
        Me.LB_Russian.Name = "LB_Russian"
        Me.LB_Russian.Size = New System.Drawing.Size(152, 20)
        Me.LB_Russian.TabIndex = 16
        '
        'L_Russian
        '
        Me.L_Russian.Location = New System.Drawing.Point(14, 84)
        Me.L_Russian.Name = "L_Russian"
        Me.L_Russian.Size = New System.Drawing.Size(100, 20)
        Me.L_Russian.Text = "Russian"
        '
        'LB_Hebrew
        '
        Me.LB_Hebrew.Cyclic = True
        Me.LB_Hebrew.Location = New System.Drawing.Point(116, 64)
        Me.LB_Hebrew.Name = "LB_Hebrew"
        Me.LB_Hebrew.Size = New System.Drawing.Size(152, 20)
        Me.LB_Hebrew.TabIndex = 19
        '
        'L_Hebrew
        '
        Me.L_Hebrew.Location = New System.Drawing.Point(14, 64)
        Me.L_Hebrew.Name = "L_Hebrew"
        Me.L_Hebrew.Size = New System.Drawing.Size(100, 20)
        Me.L_Hebrew.Text = "Hebrew"
        '
        'LB_Arabic
        '
        Me.LB_Arabic.Cyclic = True
        Me.LB_Arabic.Location = New System.Drawing.Point(116, 24)
        Me.LB_Arabic.Name = "LB_Arabic"
        Me.LB_Arabic.Size = New System.Drawing.Size(152, 20)
        Me.LB_Arabic.TabIndex = 22
        '
        'L_Arabic
        '
        Me.L_Arabic.Location = New System.Drawing.Point(14, 24)
        Me.L_Arabic.Name = "L_Arabic"
        Me.L_Arabic.Size = New System.Drawing.Size(100, 20)
        Me.L_Arabic.Text = "Arabic"
        '
        'BT_cancel
        '
        Me.BT_cancel.Location = New System.Drawing.Point(157, 159)
        Me.BT_cancel.Name = "BT_cancel"
        Me.BT_cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_cancel.TabIndex = 24
        Me.BT_cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(53, 159)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 25
        Me.BT_OK.Text = "OK"
        '
        'LB_Neutral
        '
        Me.LB_Neutral.Cyclic = True
        Me.LB_Neutral.Enabled = False
        Me.LB_Neutral.Location = New System.Drawing.Point(116, 4)
        Me.LB_Neutral.Name = "LB_Neutral"
        Me.LB_Neutral.Size = New System.Drawing.Size(152, 20)
        Me.LB_Neutral.TabIndex = 32
        '
        'L_Neutral
        '
        Me.L_Neutral.Location = New System.Drawing.Point(14, 4)
        Me.L_Neutral.Name = "L_Neutral"
        Me.L_Neutral.Size = New System.Drawing.Size(100, 20)
        Me.L_Neutral.Text = "Neutral"
        '
        'VoiceAutoSelectionSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(282, 192)
        Me.Controls.Add(Me.LB_Neutral)
        Me.Controls.Add(Me.L_Neutral)
        Me.Controls.Add(Me.BT_cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Arabic)
        Me.Controls.Add(Me.L_Arabic)
        Me.Controls.Add(Me.LB_Hebrew)
        Me.Controls.Add(Me.L_Hebrew)
        Me.Controls.Add(Me.LB_Russian)
        Me.Controls.Add(Me.L_Russian)
        Me.Controls.Add(Me.LB_Greek)
        Me.Controls.Add(Me.L_Greek)
        Me.Controls.Add(Me.LB_Western)
        Me.Controls.Add(Me.L_Western)
        Me.Name = "VoiceAutoSelectionSettings"
        Me.Text = "VoiceAutoSelectionSettings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LB_Western As Pronto.Controls.ListBox
    Friend WithEvents L_Western As System.Windows.Forms.Label
    Friend WithEvents LB_Greek As Pronto.Controls.ListBox
    Friend WithEvents L_Greek As System.Windows.Forms.Label
    Friend WithEvents LB_Russian As Pronto.Controls.ListBox
    Friend WithEvents L_Russian As System.Windows.Forms.Label
    Friend WithEvents LB_Hebrew As Pronto.Controls.ListBox
    Friend WithEvents L_Hebrew As System.Windows.Forms.Label
    Friend WithEvents LB_Arabic As Pronto.Controls.ListBox
    Friend WithEvents L_Arabic As System.Windows.Forms.Label
    Friend WithEvents BT_cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents LB_Neutral As Pronto.Controls.ListBox
    Friend WithEvents L_Neutral As System.Windows.Forms.Label
End Class
