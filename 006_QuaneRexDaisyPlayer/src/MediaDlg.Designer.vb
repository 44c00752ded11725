<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MediaDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lsBookShelves = New System.Windows.Forms.ListBox
        Me.lbBokShelfs = New System.Windows.Forms.Label
        Me.btOK = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lsBookShelves
        '
        Me.lsBookShelves.Location = New System.Drawing.Point(15, 30)
        Me.lsBookShelves.Name = "lsBookShelves"
        Me.lsBookShelves.Size = New System.Drawing.Size(143, 82)
        Me.lsBookShelves.TabIndex = 0
        '
        'lbBokShelfs
        '
        Me.lbBokShelfs.Location = New System.Drawing.Point(10, 10)
        Me.lbBokShelfs.Name = "lbBokShelfs"
        Me.lbBokShelfs.Size = New System.Drawing.Size(100, 20)
        Me.lbBokShelfs.Text = "Bookshelves"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(15, 127)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(58, 20)
        Me.btOK.TabIndex = 2
        Me.btOK.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(104, 127)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(54, 20)
        Me.btCancel.TabIndex = 3
        Me.btCancel.Text = "Cancel"
        '
        'MediaDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(174, 164)
        Me.ControlBox = False
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Controls.Add(Me.lbBokShelfs)
        Me.Controls.Add(Me.lsBookShelves)
        Me.Name = "MediaDlg"
        Me.Text = "Select Media"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lsBookShelves As System.Windows.Forms.ListBox
    Friend WithEvents lbBokShelfs As System.Windows.Forms.Label
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
End Class
