<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintPreview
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
        Me.LB_Pages = New System.Windows.Forms.ListBox
        Me.Btcancel = New System.Windows.Forms.Button
        Me.BT_Print = New System.Windows.Forms.Button
        Me.L_Preview = New System.Windows.Forms.Label
        Me.L_Pages = New System.Windows.Forms.Label
        Me.TB_Preview = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'LB_Pages
        '
        Me.LB_Pages.Location = New System.Drawing.Point(3, 52)
        Me.LB_Pages.Name = "LB_Pages"
        Me.LB_Pages.Size = New System.Drawing.Size(312, 114)
        Me.LB_Pages.TabIndex = 10
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(191, 167)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(78, 20)
        Me.Btcancel.TabIndex = 12
        Me.Btcancel.Text = "cancel"
        '
        'BT_Print
        '
        Me.BT_Print.Location = New System.Drawing.Point(60, 167)
        Me.BT_Print.Name = "BT_Print"
        Me.BT_Print.Size = New System.Drawing.Size(78, 20)
        Me.BT_Print.TabIndex = 13
        Me.BT_Print.Text = "Print"
        '
        'L_Preview
        '
        Me.L_Preview.Location = New System.Drawing.Point(3, 3)
        Me.L_Preview.Name = "L_Preview"
        Me.L_Preview.Size = New System.Drawing.Size(66, 20)
        Me.L_Preview.Text = "preview"
        '
        'L_Pages
        '
        Me.L_Pages.Location = New System.Drawing.Point(3, 29)
        Me.L_Pages.Name = "L_Pages"
        Me.L_Pages.Size = New System.Drawing.Size(106, 20)
        Me.L_Pages.Text = "pages"
        '
        'TB_Preview
        '
        Me.TB_Preview.Location = New System.Drawing.Point(75, 3)
        Me.TB_Preview.Name = "TB_Preview"
        Me.TB_Preview.ReadOnly = True
        Me.TB_Preview.Size = New System.Drawing.Size(240, 20)
        Me.TB_Preview.TabIndex = 36
        '
        'PrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 200)
        Me.Controls.Add(Me.TB_Preview)
        Me.Controls.Add(Me.L_Pages)
        Me.Controls.Add(Me.L_Preview)
        Me.Controls.Add(Me.BT_Print)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.LB_Pages)
        Me.Name = "PrintPreview"
        Me.Text = "PrintPreview"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LB_Pages As System.Windows.Forms.ListBox
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents BT_Print As System.Windows.Forms.Button
    Friend WithEvents L_Preview As System.Windows.Forms.Label
    Friend WithEvents L_Pages As System.Windows.Forms.Label
    Friend WithEvents TB_Preview As Pronto.Controls.TextBox


End Class
