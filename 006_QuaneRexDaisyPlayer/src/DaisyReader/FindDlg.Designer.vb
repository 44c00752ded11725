Namespace DaisyReader
Partial Class FindDlg
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region "Controls"
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lsDirection As System.Windows.Forms.ListBox
    Friend WithEvents btOk As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents chOnlyTitles As System.Windows.Forms.CheckBox
    Friend WithEvents tbFind As Pronto.Controls.TextBox

#End Region

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.chOnlyTitles = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lsDirection = New System.Windows.Forms.ListBox()
        Me.tbFind = New Pronto.Controls.TextBox()
        Me.btOk = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        '
        'lblSearch
        '
        Me.lblSearch.Location = New System.Drawing.Point(8, 8)
        Me.lblSearch.Size = New System.Drawing.Size(88, 20)
        Me.lblSearch.Text = "Text to search"
        '
        'chOnlyTitles
        '
        Me.chOnlyTitles.Location = New System.Drawing.Point(16, 104)
        Me.chOnlyTitles.Size = New System.Drawing.Size(240, 20)
        Me.chOnlyTitles.Text = "Only titles"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 48)
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.Text = "Search Dirrection"
        '
        'lsDirection
        '
        Me.lsDirection.Location = New System.Drawing.Point(16, 64)
        Me.lsDirection.Size = New System.Drawing.Size(160, 30)
        '
        'tbFind
        '
        Me.tbFind.Location = New System.Drawing.Point(104, 8)
        Me.tbFind.Size = New System.Drawing.Size(152, 22)
        Me.tbFind.Text = ""
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(8, 136)
        Me.btOk.Text = "OK"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(184, 136)
        Me.btCancel.Text = "Cancel"
        '
        'FindDlg
        '
        Me.ClientSize = New System.Drawing.Size(266, 168)
        Me.ControlBox = False
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOk)
        Me.Controls.Add(Me.tbFind)
        Me.Controls.Add(Me.lsDirection)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chOnlyTitles)
        Me.Controls.Add(Me.lblSearch)
        Me.Text = "Find in book"

    End Sub
#End Region

End Class
End Namespace
