Namespace DaisyReader
Partial Class GotoDlg
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#Region "Controls"
    Friend WithEvents lblGoto As System.Windows.Forms.Label
    Friend WithEvents tbDest As Pronto.Controls.TextBox
    Friend WithEvents btCancel As System.Windows.Forms.Button
    Friend WithEvents btOk As System.Windows.Forms.Button

#End Region

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbDest = New Pronto.Controls.TextBox()
        Me.lblGoto = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btOk = New System.Windows.Forms.Button()
        '
        'tbDest
        '
        Me.tbDest.Location = New System.Drawing.Point(8, 32)
        Me.tbDest.Size = New System.Drawing.Size(216, 22)
        Me.tbDest.Text = ""
        '
        'lblGoto
        '
        Me.lblGoto.Location = New System.Drawing.Point(8, 8)
        Me.lblGoto.Size = New System.Drawing.Size(100, 16)
        Me.lblGoto.Text = "Page"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(152, 64)
        Me.btCancel.Text = "Cancel"
        '
        'btOk
        '
        Me.btOk.Location = New System.Drawing.Point(8, 64)
        Me.btOk.Text = "Accept"
        '
        'GotoDlg
        '
        Me.ClientSize = New System.Drawing.Size(234, 95)
        Me.ControlBox = False
        Me.Controls.Add(Me.btOk)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.lblGoto)
        Me.Controls.Add(Me.tbDest)
        Me.Text = "Go to"

    End Sub

#End Region

End Class
End Namespace
