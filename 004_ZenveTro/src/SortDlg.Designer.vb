<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SortDlg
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
        Me.lsCriteria = New System.Windows.Forms.ListBox()
        Me.cbReverseSorting = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSortPlaylist = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lsCriteria
        '
        Me.lsCriteria.Location = New System.Drawing.Point(38, 26)
        Me.lsCriteria.Name = "lsCriteria"
        Me.lsCriteria.Size = New System.Drawing.Size(213, 82)
        Me.lsCriteria.TabIndex = 0
        '
        'cbReverseSorting
        '
        Me.cbReverseSorting.Location = New System.Drawing.Point(38, 114)
        Me.cbReverseSorting.Name = "cbReverseSorting"
        Me.cbReverseSorting.Size = New System.Drawing.Size(125, 20)
        Me.cbReverseSorting.TabIndex = 1
        Me.cbReverseSorting.Text = "Reverse sorting"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(38, 140)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 24)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(179, 140)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'lblSortPlaylist
        '
        Me.lblSortPlaylist.Location = New System.Drawing.Point(38, 3)
        Me.lblSortPlaylist.Name = "lblSortPlaylist"
        Me.lblSortPlaylist.Size = New System.Drawing.Size(100, 20)
        Me.lblSortPlaylist.Text = "Sort playlist by:"
        '
        'SortDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(285, 167)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSortPlaylist)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cbReverseSorting)
        Me.Controls.Add(Me.lsCriteria)
        Me.Name = "SortDlg"
        Me.Text = "Sort"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lsCriteria As System.Windows.Forms.ListBox
    Friend WithEvents cbReverseSorting As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSortPlaylist As System.Windows.Forms.Label
End Class
