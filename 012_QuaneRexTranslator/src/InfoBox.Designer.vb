<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InfoBox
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
        Me.lbInfo = New System.Windows.Forms.Label
        Me.tbInfo = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'lbInfo
        '
        Me.lbInfo.Location = New System.Drawing.Point(3, 11)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(100, 20)
        Me.lbInfo.Text = "Info:"
        '
        'tbInfo
        '
        Me.tbInfo.Location = New System.Drawing.Point(3, 34)
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.ReadOnly = True
        Me.tbInfo.Size = New System.Drawing.Size(247, 23)
        Me.tbInfo.TabIndex = 1
        Me.tbInfo.TabStop = False
        '
        'InfoBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(253, 90)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbInfo)
        Me.Controls.Add(Me.lbInfo)
        Me.Name = "InfoBox"
        Me.Text = "InfoBox"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents tbInfo As Pronto.Controls.TextBox
End Class
