Namespace Mp3Player

Partial Class InfoDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btClose As System.Windows.Forms.Button
    Friend WithEvents lsInfo As System.Windows.Forms.ListBox
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btClose = New System.Windows.Forms.Button
        Me.lsInfo = New System.Windows.Forms.ListBox
        Me.lbInfo = New System.Windows.Forms.Label
        '
        'btClose
        '
        Me.btClose.Location = New System.Drawing.Point(16, 165)
        Me.btClose.Text = "Close"
        '
        'lsInfo
        '
        Me.lsInfo.Location = New System.Drawing.Point(16, 39)
        Me.lsInfo.Size = New System.Drawing.Size(271, 114)
        '
        'lbInfo
        '
        Me.lbInfo.Location = New System.Drawing.Point(16, 14)
        Me.lbInfo.Text = "Info:"
        '
        'InfoDlg
        '
        Me.ClientSize = New System.Drawing.Size(311, 195)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbInfo)
        Me.Controls.Add(Me.lsInfo)
        Me.Controls.Add(Me.btClose)
        Me.Text = "Song Info"

    End Sub

End Class

End Namespace
