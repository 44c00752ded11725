<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLoadURL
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
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOK = New System.Windows.Forms.Button
        Me.txtURL = New Pronto.Controls.TextBox
        Me.lblURL = New System.Windows.Forms.Label
        Me.txtStationName = New Pronto.Controls.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(136, 57)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(72, 20)
        Me.BtnCancel.TabIndex = 3
        Me.BtnCancel.Text = "cancel"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(18, 57)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(72, 20)
        Me.BtnOK.TabIndex = 2
        Me.BtnOK.Text = "OK"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(34, 28)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(183, 23)
        Me.txtURL.TabIndex = 1
        '
        'lblURL
        '
        Me.lblURL.Location = New System.Drawing.Point(4, 24)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(36, 20)
        Me.lblURL.Text = "URL"
        '
        'txtStationName
        '
        Me.txtStationName.Location = New System.Drawing.Point(34, 3)
        Me.txtStationName.Name = "txtStationName"
        Me.txtStationName.Size = New System.Drawing.Size(183, 23)
        Me.txtStationName.TabIndex = 0
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(4, -1)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(36, 20)
        Me.lblName.Text = "Station name"
        '
        'FrmLoadURL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(227, 103)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtStationName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.txtURL)
        Me.Controls.Add(Me.lblURL)
        Me.Name = "FrmLoadURL"
        Me.Text = "FrmLoadURL"
        Me.ResumeLayout(False)

	End Sub
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents txtURL As Pronto.Controls.TextBox
    Friend WithEvents lblURL As System.Windows.Forms.Label
    Friend WithEvents txtStationName As Pronto.Controls.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
End Class
