<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JumpDlg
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
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Hours = New Pronto.Controls.TextBox
        Me.lblPercent = New System.Windows.Forms.Label
        Me.Minutes = New Pronto.Controls.TextBox
        Me.Seconds = New Pronto.Controls.TextBox
        Me.lblHours = New System.Windows.Forms.Label
        Me.lblMinutes = New System.Windows.Forms.Label
        Me.lblSeconds = New System.Windows.Forms.Label
        Me.Percent = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(106, 140)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(85, 24)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(197, 140)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        '
        'Hours
        '
        Me.Hours.Location = New System.Drawing.Point(52, 81)
        Me.Hours.Name = "Hours"
        Me.Hours.Size = New System.Drawing.Size(30, 23)
        Me.Hours.TabIndex = 1
        Me.Hours.Text = "0"
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(17, 24)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(97, 18)
        Me.lblPercent.Text = "Insert percent"
        '
        'Minutes
        '
        Me.Minutes.Location = New System.Drawing.Point(137, 81)
        Me.Minutes.Name = "Minutes"
        Me.Minutes.Size = New System.Drawing.Size(30, 23)
        Me.Minutes.TabIndex = 2
        Me.Minutes.Text = "0"
        '
        'Seconds
        '
        Me.Seconds.Location = New System.Drawing.Point(232, 81)
        Me.Seconds.Name = "Seconds"
        Me.Seconds.Size = New System.Drawing.Size(30, 23)
        Me.Seconds.TabIndex = 3
        Me.Seconds.Text = "0"
        '
        'lblHours
        '
        Me.lblHours.Location = New System.Drawing.Point(8, 81)
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Size = New System.Drawing.Size(42, 14)
        Me.lblHours.Text = "Hours"
        '
        'lblMinutes
        '
        Me.lblMinutes.Location = New System.Drawing.Point(83, 81)
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Size = New System.Drawing.Size(53, 14)
        Me.lblMinutes.Text = "Minutes"
        '
        'lblSeconds
        '
        Me.lblSeconds.Location = New System.Drawing.Point(170, 81)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Size = New System.Drawing.Size(58, 14)
        Me.lblSeconds.Text = "Seconds"
        '
        'Percent
        '
        Me.Percent.Location = New System.Drawing.Point(120, 33)
        Me.Percent.Name = "Percent"
        Me.Percent.Size = New System.Drawing.Size(91, 23)
        Me.Percent.TabIndex = 0
        '
        'JumpDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(285, 167)
        Me.ControlBox = False
        Me.Controls.Add(Me.Percent)
        Me.Controls.Add(Me.lblSeconds)
        Me.Controls.Add(Me.lblMinutes)
        Me.Controls.Add(Me.lblHours)
        Me.Controls.Add(Me.Seconds)
        Me.Controls.Add(Me.Minutes)
        Me.Controls.Add(Me.lblPercent)
        Me.Controls.Add(Me.Hours)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Name = "JumpDlg"
        Me.Text = "JumpDlg"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Hours As Pronto.Controls.TextBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents Minutes As Pronto.Controls.TextBox
    Friend WithEvents Seconds As Pronto.Controls.TextBox
    Friend WithEvents lblHours As System.Windows.Forms.Label
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents Percent As Pronto.Controls.TextBox
End Class
