<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Updates
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_Notetaker As System.Windows.Forms.Label
    Friend WithEvents TB_Notetaker As Pronto.Controls.TextBox
    Friend WithEvents TB_OperatingSystem As Pronto.Controls.TextBox
    Friend WithEvents L_OperatingSystem As System.Windows.Forms.Label
    Friend WithEvents TB_PIC As Pronto.Controls.TextBox
    Friend WithEvents BT_UpdateNotetaker As System.Windows.Forms.Button
    Friend WithEvents BT_OperatingSystem As System.Windows.Forms.Button
    Friend WithEvents BT_PIC As System.Windows.Forms.Button
    Friend WithEvents L_PIC As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Notetaker = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.L_OperatingSystem = New System.Windows.Forms.Label
        Me.L_PIC = New System.Windows.Forms.Label
        Me.BT_UpdateNotetaker = New System.Windows.Forms.Button
        Me.TB_PIC = New Pronto.Controls.TextBox
        Me.TB_OperatingSystem = New Pronto.Controls.TextBox
        Me.TB_Notetaker = New Pronto.Controls.TextBox
        Me.BT_OperatingSystem = New System.Windows.Forms.Button
        Me.BT_PIC = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Notetaker
        '
        Me.L_Notetaker.Location = New System.Drawing.Point(10, 4)
        Me.L_Notetaker.Name = "L_Notetaker"
        Me.L_Notetaker.Size = New System.Drawing.Size(112, 20)
        Me.L_Notetaker.Text = "Notetaker:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(132, 193)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'L_OperatingSystem
        '
        Me.L_OperatingSystem.Location = New System.Drawing.Point(10, 67)
        Me.L_OperatingSystem.Name = "L_OperatingSystem"
        Me.L_OperatingSystem.Size = New System.Drawing.Size(112, 20)
        Me.L_OperatingSystem.Text = "OS:"
        '
        'L_PIC
        '
        Me.L_PIC.Location = New System.Drawing.Point(10, 132)
        Me.L_PIC.Name = "L_PIC"
        Me.L_PIC.Size = New System.Drawing.Size(112, 20)
        Me.L_PIC.Text = "PIC:"
        '
        'BT_UpdateNotetaker
        '
        Me.BT_UpdateNotetaker.Location = New System.Drawing.Point(84, 44)
        Me.BT_UpdateNotetaker.Name = "BT_UpdateNotetaker"
        Me.BT_UpdateNotetaker.Size = New System.Drawing.Size(190, 20)
        Me.BT_UpdateNotetaker.TabIndex = 14
        Me.BT_UpdateNotetaker.Text = "update Notetaker now"
        '
        'TB_PIC
        '
        Me.TB_PIC.Location = New System.Drawing.Point(84, 132)
        Me.TB_PIC.Multiline = True
        Me.TB_PIC.Name = "TB_PIC"
        Me.TB_PIC.ReadOnly = True
        Me.TB_PIC.Size = New System.Drawing.Size(190, 40)
        Me.TB_PIC.TabIndex = 2
        '
        'TB_OperatingSystem
        '
        Me.TB_OperatingSystem.Location = New System.Drawing.Point(84, 67)
        Me.TB_OperatingSystem.Multiline = True
        Me.TB_OperatingSystem.Name = "TB_OperatingSystem"
        Me.TB_OperatingSystem.ReadOnly = True
        Me.TB_OperatingSystem.Size = New System.Drawing.Size(190, 40)
        Me.TB_OperatingSystem.TabIndex = 4
        '
        'TB_Notetaker
        '
        Me.TB_Notetaker.Location = New System.Drawing.Point(84, 4)
        Me.TB_Notetaker.Multiline = True
        Me.TB_Notetaker.Name = "TB_Notetaker"
        Me.TB_Notetaker.ReadOnly = True
        Me.TB_Notetaker.Size = New System.Drawing.Size(190, 40)
        Me.TB_Notetaker.TabIndex = 7
        '
        'BT_OperatingSystem
        '
        Me.BT_OperatingSystem.Location = New System.Drawing.Point(84, 107)
        Me.BT_OperatingSystem.Name = "BT_OperatingSystem"
        Me.BT_OperatingSystem.Size = New System.Drawing.Size(190, 20)
        Me.BT_OperatingSystem.TabIndex = 18
        Me.BT_OperatingSystem.Text = "update OS now"
        '
        'BT_PIC
        '
        Me.BT_PIC.Location = New System.Drawing.Point(84, 172)
        Me.BT_PIC.Name = "BT_PIC"
        Me.BT_PIC.Size = New System.Drawing.Size(190, 20)
        Me.BT_PIC.TabIndex = 19
        Me.BT_PIC.Text = "update PIC now"
        '
        'Updates
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(290, 213)
        Me.Controls.Add(Me.BT_PIC)
        Me.Controls.Add(Me.BT_OperatingSystem)
        Me.Controls.Add(Me.BT_UpdateNotetaker)
        Me.Controls.Add(Me.TB_PIC)
        Me.Controls.Add(Me.L_PIC)
        Me.Controls.Add(Me.TB_OperatingSystem)
        Me.Controls.Add(Me.L_OperatingSystem)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Notetaker)
        Me.Controls.Add(Me.L_Notetaker)
        Me.Name = "Updates"
        Me.Text = "Update"
        Me.ResumeLayout(False)

    End Sub

End Class
