<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetLogin
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents LabelUsername As System.Windows.Forms.Label
    Friend WithEvents TextBoxUsername As Pronto.Controls.TextBox
    Friend WithEvents TextBoxPassword As Pronto.Controls.TextBox
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxDomain As Pronto.Controls.TextBox
    Friend WithEvents LabelDomain As System.Windows.Forms.Label
    Friend WithEvents TextBoxSite As Pronto.Controls.TextBox
    Friend WithEvents LabelSite As System.Windows.Forms.Label
    Friend WithEvents TextBoxFirewall As Pronto.Controls.TextBox
    Friend WithEvents LabelFirewall As System.Windows.Forms.Label
    Friend WithEvents TextBoxRealm As Pronto.Controls.TextBox
    Friend WithEvents LabelRealm As System.Windows.Forms.Label
    Friend WithEvents CheckBoxSavePwd As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelUsername = New System.Windows.Forms.Label()
        Me.TextBoxUsername = New Pronto.Controls.TextBox()
        Me.TextBoxPassword = New Pronto.Controls.TextBox()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.TextBoxDomain = New Pronto.Controls.TextBox()
        Me.LabelDomain = New System.Windows.Forms.Label()
        Me.TextBoxSite = New Pronto.Controls.TextBox()
        Me.LabelSite = New System.Windows.Forms.Label()
        Me.TextBoxFirewall = New Pronto.Controls.TextBox()
        Me.LabelFirewall = New System.Windows.Forms.Label()
        Me.TextBoxRealm = New Pronto.Controls.TextBox()
        Me.LabelRealm = New System.Windows.Forms.Label()
        Me.CheckBoxSavePwd = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelUsername
        '
        Me.LabelUsername.Location = New System.Drawing.Point(3, 11)
        Me.LabelUsername.Name = "LabelUsername"
        Me.LabelUsername.Size = New System.Drawing.Size(131, 20)
        Me.LabelUsername.Text = "Username:"
        '
        'TextBoxUsername
        '
        Me.TextBoxUsername.Location = New System.Drawing.Point(140, 11)
        Me.TextBoxUsername.Name = "TextBoxUsername"
        Me.TextBoxUsername.NonLiteraryContext = True
        Me.TextBoxUsername.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxUsername.TabIndex = 0
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Location = New System.Drawing.Point(140, 37)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.NonLiteraryContext = True
        Me.TextBoxPassword.PasswordChar = CType("*", Char)
        Me.TextBoxPassword.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxPassword.TabIndex = 1
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(3, 37)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(131, 20)
        Me.LabelPassword.Text = "Password:"
        '
        'TextBoxDomain
        '
        Me.TextBoxDomain.Location = New System.Drawing.Point(140, 63)
        Me.TextBoxDomain.Name = "TextBoxDomain"
        Me.TextBoxDomain.NonLiteraryContext = True
        Me.TextBoxDomain.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxDomain.TabIndex = 2
        '
        'LabelDomain
        '
        Me.LabelDomain.Location = New System.Drawing.Point(3, 63)
        Me.LabelDomain.Name = "LabelDomain"
        Me.LabelDomain.Size = New System.Drawing.Size(131, 20)
        Me.LabelDomain.Text = "Domain:"
        '
        'TextBoxSite
        '
        Me.TextBoxSite.Location = New System.Drawing.Point(140, 89)
        Me.TextBoxSite.Name = "TextBoxSite"
        Me.TextBoxSite.NonLiteraryContext = True
        Me.TextBoxSite.ReadOnly = True
        Me.TextBoxSite.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxSite.TabIndex = 3
        '
        'LabelSite
        '
        Me.LabelSite.Location = New System.Drawing.Point(3, 89)
        Me.LabelSite.Name = "LabelSite"
        Me.LabelSite.Size = New System.Drawing.Size(131, 20)
        Me.LabelSite.Text = "Site:"
        '
        'TextBoxFirewall
        '
        Me.TextBoxFirewall.Location = New System.Drawing.Point(140, 115)
        Me.TextBoxFirewall.Name = "TextBoxFirewall"
        Me.TextBoxFirewall.NonLiteraryContext = True
        Me.TextBoxFirewall.ReadOnly = True
        Me.TextBoxFirewall.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxFirewall.TabIndex = 4
        '
        'LabelFirewall
        '
        Me.LabelFirewall.Location = New System.Drawing.Point(3, 115)
        Me.LabelFirewall.Name = "LabelFirewall"
        Me.LabelFirewall.Size = New System.Drawing.Size(131, 20)
        Me.LabelFirewall.Text = "Firewall:"
        '
        'TextBoxRealm
        '
        Me.TextBoxRealm.Location = New System.Drawing.Point(140, 141)
        Me.TextBoxRealm.Name = "TextBoxRealm"
        Me.TextBoxRealm.NonLiteraryContext = True
        Me.TextBoxRealm.ReadOnly = True
        Me.TextBoxRealm.Size = New System.Drawing.Size(175, 23)
        Me.TextBoxRealm.TabIndex = 5
        '
        'LabelRealm
        '
        Me.LabelRealm.Location = New System.Drawing.Point(3, 141)
        Me.LabelRealm.Name = "LabelRealm"
        Me.LabelRealm.Size = New System.Drawing.Size(131, 20)
        Me.LabelRealm.Text = "Realm:"
        '
        'CheckBoxSavePwd
        '
        Me.CheckBoxSavePwd.Location = New System.Drawing.Point(4, 170)
        Me.CheckBoxSavePwd.Name = "CheckBoxSavePwd"
        Me.CheckBoxSavePwd.Size = New System.Drawing.Size(175, 20)
        Me.CheckBoxSavePwd.TabIndex = 6
        Me.CheckBoxSavePwd.Text = "Save password"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(185, 170)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(62, 20)
        Me.ButtonOK.TabIndex = 7
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(253, 170)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(62, 20)
        Me.ButtonCancel.TabIndex = 8
        Me.ButtonCancel.Text = "Cancel"
        '
        'NetLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 195)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBoxSavePwd)
        Me.Controls.Add(Me.TextBoxRealm)
        Me.Controls.Add(Me.LabelRealm)
        Me.Controls.Add(Me.TextBoxFirewall)
        Me.Controls.Add(Me.LabelFirewall)
        Me.Controls.Add(Me.TextBoxSite)
        Me.Controls.Add(Me.LabelSite)
        Me.Controls.Add(Me.TextBoxDomain)
        Me.Controls.Add(Me.LabelDomain)
        Me.Controls.Add(Me.TextBoxPassword)
        Me.Controls.Add(Me.LabelPassword)
        Me.Controls.Add(Me.TextBoxUsername)
        Me.Controls.Add(Me.LabelUsername)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NetLogin"
        Me.Text = "Network Login"
        Me.ResumeLayout(False)

    End Sub

End Class
