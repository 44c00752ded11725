<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrinterSequence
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
        Me.BtOK = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.L_ToPrinter = New System.Windows.Forms.Label
        Me.L_InText = New System.Windows.Forms.Label
        Me.L_OccInText = New System.Windows.Forms.Label
        Me.LB_OccInText = New System.Windows.Forms.ListBox
        Me.TB_ToPrinter = New Pronto.Controls.TextBox
        Me.TB_InText = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(87, 160)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 14
        Me.BtOK.Text = "OK"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(183, 160)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(88, 20)
        Me.Btcancel.TabIndex = 15
        Me.Btcancel.Text = "cancel"
        '
        'L_ToPrinter
        '
        Me.L_ToPrinter.Location = New System.Drawing.Point(5, 29)
        Me.L_ToPrinter.Name = "L_ToPrinter"
        Me.L_ToPrinter.Size = New System.Drawing.Size(140, 20)
        Me.L_ToPrinter.Text = "to printer"
        '
        'L_InText
        '
        Me.L_InText.Location = New System.Drawing.Point(5, 5)
        Me.L_InText.Name = "L_InText"
        Me.L_InText.Size = New System.Drawing.Size(140, 20)
        Me.L_InText.Text = "in text"
        '
        'L_OccInText
        '
        Me.L_OccInText.Location = New System.Drawing.Point(5, 54)
        Me.L_OccInText.Name = "L_OccInText"
        Me.L_OccInText.Size = New System.Drawing.Size(140, 20)
        Me.L_OccInText.Text = "occurencies in text"
        '
        'LB_OccInText
        '
        Me.LB_OccInText.Items.Add("once") '0
        Me.LB_OccInText.Items.Add("once or more") '1
        Me.LB_OccInText.Items.Add("twice ore more") '2
        Me.LB_OccInText.Items.Add("thrice ore more") '3

        Me.LB_OccInText.Location = New System.Drawing.Point(145, 54)
        Me.LB_OccInText.Name = "LB_OccInText"
        Me.LB_OccInText.Size = New System.Drawing.Size(170, 34)
        Me.LB_OccInText.TabIndex = 50
        '
        'TB_ToPrinter
        '
        Me.TB_ToPrinter.Location = New System.Drawing.Point(145, 29)
        Me.TB_ToPrinter.Name = "TB_ToPrinter"
        Me.TB_ToPrinter.NonLiteraryContext = True
        Me.TB_ToPrinter.Size = New System.Drawing.Size(170, 20)
        Me.TB_ToPrinter.TabIndex = 19
        Me.TB_ToPrinter.UseReadingVoiceForContent = False
        '
        'TB_InText
        '
        Me.TB_InText.Location = New System.Drawing.Point(145, 5)
        Me.TB_InText.Name = "TB_InText"
        Me.TB_InText.NonLiteraryContext = True
        Me.TB_InText.Size = New System.Drawing.Size(170, 20)
        Me.TB_InText.TabIndex = 18
        Me.TB_InText.UseReadingVoiceForContent = False
        '
        'PrinterSequence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 200)
        Me.Controls.Add(Me.L_OccInText)
        Me.Controls.Add(Me.LB_OccInText)
        Me.Controls.Add(Me.TB_ToPrinter)
        Me.Controls.Add(Me.TB_InText)
        Me.Controls.Add(Me.L_ToPrinter)
        Me.Controls.Add(Me.L_InText)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Name = "PrinterSequence"
        Me.Text = "PrinterSequence"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents TB_ToPrinter As Pronto.Controls.TextBox
    Friend WithEvents TB_InText As Pronto.Controls.TextBox
    Friend WithEvents L_ToPrinter As System.Windows.Forms.Label
    Friend WithEvents L_InText As System.Windows.Forms.Label
    Friend WithEvents L_OccInText As System.Windows.Forms.Label
    Friend WithEvents LB_OccInText As System.Windows.Forms.ListBox
    
End Class
