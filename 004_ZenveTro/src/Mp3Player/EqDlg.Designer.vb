Namespace Mp3Player
    Partial Class EqDlg
        Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.lsBands = New System.Windows.Forms.ListBox
            Me.mnEq = New System.Windows.Forms.MainMenu
            Me.miEqMenu = New System.Windows.Forms.MenuItem
            Me.miEqIncrCrtBand = New System.Windows.Forms.MenuItem
            Me.miEqDecrCrtBand = New System.Windows.Forms.MenuItem
            Me.cbEnableEq = New System.Windows.Forms.CheckBox
            Me.btCancel = New System.Windows.Forms.Button
            Me.btOk = New System.Windows.Forms.Button
            '
            'lsBands
            '
            Me.lsBands.Location = New System.Drawing.Point(8, 75)
            Me.lsBands.Size = New System.Drawing.Size(296, 28)
            '
            'mnEq
            '
            Me.mnEq.MenuItems.Add(Me.miEqMenu)
            '
            'miEqMenu
            '
            Me.miEqMenu.MenuItems.Add(Me.miEqIncrCrtBand)
            Me.miEqMenu.MenuItems.Add(Me.miEqDecrCrtBand)
            Me.miEqMenu.Text = "Menu"
            '
            'miEqIncrCrtBand
            '
            Me.miEqIncrCrtBand.Text = "Increase Current Band"
            '
            'miEqDecrCrtBand
            '
            Me.miEqDecrCrtBand.Text = "Decrease Current Band"
            '
            'cbEnableEq
            '
            Me.cbEnableEq.Location = New System.Drawing.Point(9, 47)
            Me.cbEnableEq.Size = New System.Drawing.Size(144, 20)
            Me.cbEnableEq.Text = "Enable equalizer"
            '
            'btCancel
            '
            Me.btCancel.Location = New System.Drawing.Point(232, 131)
            Me.btCancel.Text = "Cancel"
            '
            'btOk
            '
            Me.btOk.Location = New System.Drawing.Point(10, 131)
            Me.btOk.Text = "OK"
            '
            'EqDlg
            '
            Me.ClientSize = New System.Drawing.Size(314, 255)
            Me.ControlBox = False
            Me.Controls.Add(Me.btOk)
            Me.Controls.Add(Me.btCancel)
            Me.Controls.Add(Me.cbEnableEq)
            Me.Controls.Add(Me.lsBands)
            Me.Menu = Me.mnEq
            Me.Text = "EqDlg"

        End Sub

#End Region

        Friend WithEvents lsBands As System.Windows.Forms.ListBox
        Private WithEvents mnEq As System.Windows.Forms.MainMenu
        Friend WithEvents miEqMenu As System.Windows.Forms.MenuItem
        Friend WithEvents cbEnableEq As System.Windows.Forms.CheckBox
        Friend WithEvents miEqIncrCrtBand As System.Windows.Forms.MenuItem
        Friend WithEvents miEqDecrCrtBand As System.Windows.Forms.MenuItem
        Friend WithEvents btCancel As System.Windows.Forms.Button
        Friend WithEvents btOk As System.Windows.Forms.Button
    End Class
End Namespace
