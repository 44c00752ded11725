Partial Friend Class Versions
    Inherits System.Windows.Forms.Form

    'Dispose überschreibt Dispose() um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        'Hinweis: Diese Methode ist für Designer erforderlich.
        'Sie kann mit dem Windows Form-Designer modifiziert werden.
        'Modifizieren Sie diese Methode nicht mit dem Code-Editor.
        MyBase.Dispose(disposing)

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Notetaker = New System.Windows.Forms.Label
        Me.TB_Notetaker = New Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.TB_OperatingSystem = New Controls.TextBox
        Me.L_OperatingSystem = New System.Windows.Forms.Label
        Me.TB_PIC = New Controls.TextBox
        Me.L_PIC = New System.Windows.Forms.Label
        Me.TB_UID = New Controls.TextBox
        Me.L_UID = New System.Windows.Forms.Label
        Me.TB_SN = New Controls.TextBox
        Me.L_SN = New System.Windows.Forms.Label
        Me.TB_Bootloader = New Controls.TextBox
        Me.L_Bootloader = New System.Windows.Forms.Label
        Me.TB_MAC = New Controls.TextBox
        Me.L_MAC = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'L_Notetaker
        '
        Me.L_Notetaker.Location = New System.Drawing.Point(10, 7)
        Me.L_Notetaker.Name = "L_Notetaker"
        Me.L_Notetaker.Size = New System.Drawing.Size(112, 20)
        Me.L_Notetaker.Text = "Notetaker:"
        '
        'TB_Notetaker
        '
        Me.TB_Notetaker.Location = New System.Drawing.Point(130, 7)
        Me.TB_Notetaker.Name = "TB_Notetaker"
        Me.TB_Notetaker.ReadOnly = True
        Me.TB_Notetaker.Size = New System.Drawing.Size(144, 20)
        Me.TB_Notetaker.TabIndex = 7
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(97, 218)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'TB_OperatingSystem
        '
        Me.TB_OperatingSystem.Location = New System.Drawing.Point(130, 37)
        Me.TB_OperatingSystem.Name = "TB_OperatingSystem"
        Me.TB_OperatingSystem.ReadOnly = True
        Me.TB_OperatingSystem.Size = New System.Drawing.Size(144, 20)
        Me.TB_OperatingSystem.TabIndex = 4
        '
        'L_OperatingSystem
        '
        Me.L_OperatingSystem.Location = New System.Drawing.Point(10, 37)
        Me.L_OperatingSystem.Name = "L_OperatingSystem"
        Me.L_OperatingSystem.Size = New System.Drawing.Size(112, 20)
        Me.L_OperatingSystem.Text = "OS:"
        '
        'TB_PIC
        '
        Me.TB_PIC.Location = New System.Drawing.Point(130, 67)
        Me.TB_PIC.Name = "TB_PIC"
        Me.TB_PIC.ReadOnly = True
        Me.TB_PIC.Size = New System.Drawing.Size(144, 20)
        Me.TB_PIC.TabIndex = 2
        '
        'L_PIC
        '
        Me.L_PIC.Location = New System.Drawing.Point(10, 67)
        Me.L_PIC.Name = "L_PIC"
        Me.L_PIC.Size = New System.Drawing.Size(112, 20)
        Me.L_PIC.Text = "PIC:"
        '
        'TB_UID
        '
        Me.TB_UID.Location = New System.Drawing.Point(130, 133)
        Me.TB_UID.Name = "TB_UID"
        Me.TB_UID.ReadOnly = True
        Me.TB_UID.Size = New System.Drawing.Size(144, 20)
        Me.TB_UID.TabIndex = 0
        '
        'L_UID
        '
        Me.L_UID.Location = New System.Drawing.Point(10, 133)
        Me.L_UID.Name = "L_UID"
        Me.L_UID.Size = New System.Drawing.Size(112, 20)
        Me.L_UID.Text = "UID:"
        '
        'TB_SN
        '
        Me.TB_SN.Location = New System.Drawing.Point(130, 162)
        Me.TB_SN.Name = "TB_SN"
        Me.TB_SN.ReadOnly = True
        Me.TB_SN.Size = New System.Drawing.Size(144, 20)
        Me.TB_SN.TabIndex = 15
        '
        'L_SN
        '
        Me.L_SN.Location = New System.Drawing.Point(10, 162)
        Me.L_SN.Name = "L_SN"
        Me.L_SN.Size = New System.Drawing.Size(112, 20)
        Me.L_SN.Text = "Serial Number"
        '
        'TB_Bootloader
        '
        Me.TB_Bootloader.Location = New System.Drawing.Point(130, 100)
        Me.TB_Bootloader.Name = "TB_Bootloader"
        Me.TB_Bootloader.ReadOnly = True
        Me.TB_Bootloader.Size = New System.Drawing.Size(144, 20)
        Me.TB_Bootloader.TabIndex = 22
        '
        'L_Bootloader
        '
        Me.L_Bootloader.Location = New System.Drawing.Point(10, 100)
        Me.L_Bootloader.Name = "L_Bootloader"
        Me.L_Bootloader.Size = New System.Drawing.Size(112, 20)
        Me.L_Bootloader.Text = "Bootloader"
        '
        'TB_MAC
        '
        Me.TB_MAC.Location = New System.Drawing.Point(130, 191)
        Me.TB_MAC.Name = "TB_MAC"
        Me.TB_MAC.ReadOnly = True
        Me.TB_MAC.Size = New System.Drawing.Size(144, 20)
        Me.TB_MAC.TabIndex = 30
        '
        'L_MAC
        '
        Me.L_MAC.Location = New System.Drawing.Point(10, 191)
        Me.L_MAC.Name = "L_MAC"
        Me.L_MAC.Size = New System.Drawing.Size(112, 20)
        Me.L_MAC.Text = "MAC address"
        '
        'Versions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(286, 259)
        Me.Controls.Add(TB_MAC)
        Me.Controls.Add(L_MAC)
        Me.Controls.Add(TB_Bootloader)
        Me.Controls.Add(L_Bootloader)
        Me.Controls.Add(TB_SN)
        Me.Controls.Add(L_SN)
        Me.Controls.Add(TB_UID)
        Me.Controls.Add(L_UID)
        Me.Controls.Add(TB_PIC)
        Me.Controls.Add(L_PIC)
        Me.Controls.Add(TB_OperatingSystem)
        Me.Controls.Add(L_OperatingSystem)
        Me.Controls.Add(BT_OK)
        Me.Controls.Add(TB_Notetaker)
        Me.Controls.Add(L_Notetaker)
        Me.Name = "Versions"
        Me.Text = "Versions"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_Notetaker As System.Windows.Forms.Label
    Friend WithEvents TB_Notetaker As Controls.TextBox
    Friend WithEvents TB_OperatingSystem As Controls.TextBox
    Friend WithEvents L_OperatingSystem As System.Windows.Forms.Label
    Friend WithEvents TB_PIC As Controls.TextBox
    Friend WithEvents L_PIC As System.Windows.Forms.Label
    Friend WithEvents TB_UID As Controls.TextBox
    Friend WithEvents TB_SN As Controls.TextBox
    Friend WithEvents L_SN As System.Windows.Forms.Label
    Friend WithEvents TB_Bootloader As Controls.TextBox
    Friend WithEvents L_Bootloader As System.Windows.Forms.Label
    Friend WithEvents TB_MAC As Controls.TextBox
    Friend WithEvents L_MAC As System.Windows.Forms.Label
    Friend WithEvents L_UID As System.Windows.Forms.Label

End Class
