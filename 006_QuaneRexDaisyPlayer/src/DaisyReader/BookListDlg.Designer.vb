Namespace DaisyReader
Partial Class BookListDlg
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region "Controls"

    Friend WithEvents lblBooks As System.Windows.Forms.Label
    Friend WithEvents lsBooks As System.Windows.Forms.ListBox
    Friend WithEvents btOk As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button

#End Region

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblBooks = New System.Windows.Forms.Label()
        Me.lsBooks = New System.Windows.Forms.ListBox()
        Me.btOk = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        '
        'lblBooks
        '
        Me.lblBooks.Location = New System.Drawing.Point(8, 8)
        Me.lblBooks.Size = New System.Drawing.Size(96, 16)
        Me.lblBooks.Text = "Books"
        '
        'lsBooks
        '
        Me.lsBooks.Location = New System.Drawing.Point(8, 32)
        Me.lsBooks.Size = New System.Drawing.Size(152, 128)
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(8, 168)
        Me.btOk.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(88, 168)
        Me.btCancel.Text = "Cancel"
        '
        'BookListDlg
        '
        Me.ClientSize = New System.Drawing.Size(170, 192)
        Me.ControlBox = False
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOk)
        Me.Controls.Add(Me.lsBooks)
        Me.Controls.Add(Me.lblBooks)
        Me.Text = "Book List"

    End Sub
#End Region

End Class
End Namespace
