<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IOProfileEdit
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.LB_KeyboardLayout = New System.Windows.Forms.ListBox
        Me.L_KeyboardLayout = New System.Windows.Forms.Label
        Me.LB_OutputTable = New System.Windows.Forms.ListBox
        Me.LB_InputTable = New System.Windows.Forms.ListBox
        Me.L_OutputTable = New System.Windows.Forms.Label
        Me.L_InputTable = New System.Windows.Forms.Label
        Me.TB_SystemVoice = New Pronto.Controls.TextBox
        Me.L_SystemVoice = New System.Windows.Forms.Label
        Me.TB_ReadingVoice = New Pronto.Controls.TextBox
        Me.L_ReadingVoice = New System.Windows.Forms.Label
        Me.TB_Number = New Pronto.Controls.TextBox
        Me.L_Number = New System.Windows.Forms.Label
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.L_Name = New System.Windows.Forms.Label
        Me.BT_EditSystemVoice = New System.Windows.Forms.Button
        Me.BT_UseSystemVoiceSettings = New System.Windows.Forms.Button
        Me.BT_UseReadingVoiceSettings = New System.Windows.Forms.Button
        Me.BT_EditReadingVoice = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(89, 174)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(70, 20)
        Me.BT_OK.TabIndex = 11
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(165, 174)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(70, 20)
        Me.BT_Cancel.TabIndex = 12
        Me.BT_Cancel.Text = "cancel"
        '
        'LB_KeyboardLayout
        '
        Me.LB_KeyboardLayout.Location = New System.Drawing.Point(142, 156)
        Me.LB_KeyboardLayout.Name = "LB_KeyboardLayout"
        Me.LB_KeyboardLayout.Size = New System.Drawing.Size(160, 18)
        Me.LB_KeyboardLayout.TabIndex = 26
        '
        'L_KeyboardLayout
        '
        Me.L_KeyboardLayout.Location = New System.Drawing.Point(12, 156)
        Me.L_KeyboardLayout.Name = "L_KeyboardLayout"
        Me.L_KeyboardLayout.Size = New System.Drawing.Size(124, 16)
        Me.L_KeyboardLayout.Text = "keyboard-layout"
        '
        'LB_OutputTable
        '
        Me.LB_OutputTable.Location = New System.Drawing.Point(142, 138)
        Me.LB_OutputTable.Name = "LB_OutputTable"
        Me.LB_OutputTable.Size = New System.Drawing.Size(160, 18)
        Me.LB_OutputTable.TabIndex = 30
        '
        'LB_InputTable
        '
        Me.LB_InputTable.Location = New System.Drawing.Point(142, 120)
        Me.LB_InputTable.Name = "LB_InputTable"
        Me.LB_InputTable.Size = New System.Drawing.Size(160, 18)
        Me.LB_InputTable.TabIndex = 31
        '
        'L_OutputTable
        '
        Me.L_OutputTable.Location = New System.Drawing.Point(12, 138)
        Me.L_OutputTable.Name = "L_OutputTable"
        Me.L_OutputTable.Size = New System.Drawing.Size(120, 20)
        Me.L_OutputTable.Text = "&output table:"
        '
        'L_InputTable
        '
        Me.L_InputTable.Location = New System.Drawing.Point(12, 120)
        Me.L_InputTable.Name = "L_InputTable"
        Me.L_InputTable.Size = New System.Drawing.Size(120, 26)
        Me.L_InputTable.Text = "&input table:"
        '
        'TB_SystemVoice
        '
        Me.TB_SystemVoice.Location = New System.Drawing.Point(142, 46)
        Me.TB_SystemVoice.Name = "TB_SystemVoice"
        Me.TB_SystemVoice.NonLiteraryContext = True
        Me.TB_SystemVoice.ReadOnly = True
        Me.TB_SystemVoice.Size = New System.Drawing.Size(61, 23)
        Me.TB_SystemVoice.TabIndex = 35
        '
        'L_SystemVoice
        '
        Me.L_SystemVoice.Location = New System.Drawing.Point(12, 46)
        Me.L_SystemVoice.Name = "L_SystemVoice"
        Me.L_SystemVoice.Size = New System.Drawing.Size(100, 20)
        Me.L_SystemVoice.Text = "system voice:"
        '
        'TB_ReadingVoice
        '
        Me.TB_ReadingVoice.Location = New System.Drawing.Point(142, 83)
        Me.TB_ReadingVoice.Name = "TB_ReadingVoice"
        Me.TB_ReadingVoice.NonLiteraryContext = True
        Me.TB_ReadingVoice.ReadOnly = True
        Me.TB_ReadingVoice.Size = New System.Drawing.Size(61, 23)
        Me.TB_ReadingVoice.TabIndex = 38
        '
        'L_ReadingVoice
        '
        Me.L_ReadingVoice.Location = New System.Drawing.Point(12, 83)
        Me.L_ReadingVoice.Name = "L_ReadingVoice"
        Me.L_ReadingVoice.Size = New System.Drawing.Size(100, 20)
        Me.L_ReadingVoice.Text = "reading voice:"
        '
        'TB_Number
        '
        Me.TB_Number.Location = New System.Drawing.Point(142, 23)
        Me.TB_Number.Name = "TB_Number"
        Me.TB_Number.NonLiteraryContext = True
        Me.TB_Number.Size = New System.Drawing.Size(160, 23)
        Me.TB_Number.TabIndex = 41
        '
        'L_Number
        '
        Me.L_Number.Location = New System.Drawing.Point(12, 23)
        Me.L_Number.Name = "L_Number"
        Me.L_Number.Size = New System.Drawing.Size(100, 20)
        Me.L_Number.Text = "number:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(142, 0)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(160, 23)
        Me.TB_Name.TabIndex = 44
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(12, 0)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(100, 20)
        Me.L_Name.Text = "name:"
        '
        'BT_EditSystemVoice
        '
        Me.BT_EditSystemVoice.Location = New System.Drawing.Point(206, 46)
        Me.BT_EditSystemVoice.Name = "BT_EditSystemVoice"
        Me.BT_EditSystemVoice.Size = New System.Drawing.Size(96, 20)
        Me.BT_EditSystemVoice.TabIndex = 52
        Me.BT_EditSystemVoice.Text = "edit current system-voice"
        '
        'BT_UseSystemVoiceSettings
        '
        Me.BT_UseSystemVoiceSettings.Location = New System.Drawing.Point(206, 64)
        Me.BT_UseSystemVoiceSettings.Name = "BT_UseSystemVoiceSettings"
        Me.BT_UseSystemVoiceSettings.Size = New System.Drawing.Size(96, 20)
        Me.BT_UseSystemVoiceSettings.TabIndex = 60
        Me.BT_UseSystemVoiceSettings.Text = "use current system-voice settings"
        '
        'BT_UseReadingVoiceSettings
        '
        Me.BT_UseReadingVoiceSettings.Location = New System.Drawing.Point(206, 101)
        Me.BT_UseReadingVoiceSettings.Name = "BT_UseReadingVoiceSettings"
        Me.BT_UseReadingVoiceSettings.Size = New System.Drawing.Size(96, 20)
        Me.BT_UseReadingVoiceSettings.TabIndex = 62
        Me.BT_UseReadingVoiceSettings.Text = "use current reading-voice settings"
        '
        'BT_EditReadingVoice
        '
        Me.BT_EditReadingVoice.Location = New System.Drawing.Point(206, 83)
        Me.BT_EditReadingVoice.Name = "BT_EditReadingVoice"
        Me.BT_EditReadingVoice.Size = New System.Drawing.Size(96, 20)
        Me.BT_EditReadingVoice.TabIndex = 61
        Me.BT_EditReadingVoice.Text = "edit current reading-voice"
        '
        'IOProfileEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(314, 195)
        Me.Controls.Add(Me.BT_UseReadingVoiceSettings)
        Me.Controls.Add(Me.BT_EditReadingVoice)
        Me.Controls.Add(Me.BT_UseSystemVoiceSettings)
        Me.Controls.Add(Me.BT_EditSystemVoice)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.TB_Number)
        Me.Controls.Add(Me.L_Number)
        Me.Controls.Add(Me.TB_ReadingVoice)
        Me.Controls.Add(Me.L_ReadingVoice)
        Me.Controls.Add(Me.TB_SystemVoice)
        Me.Controls.Add(Me.L_SystemVoice)
        Me.Controls.Add(Me.LB_OutputTable)
        Me.Controls.Add(Me.LB_InputTable)
        Me.Controls.Add(Me.L_OutputTable)
        Me.Controls.Add(Me.L_InputTable)
        Me.Controls.Add(Me.LB_KeyboardLayout)
        Me.Controls.Add(Me.L_KeyboardLayout)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "IOProfileEdit"
        Me.Text = "IOProfileEdit"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents LB_KeyboardLayout As System.Windows.Forms.ListBox
    Friend WithEvents L_KeyboardLayout As System.Windows.Forms.Label
    Friend WithEvents LB_OutputTable As System.Windows.Forms.ListBox
    Friend WithEvents LB_InputTable As System.Windows.Forms.ListBox
    Friend WithEvents L_OutputTable As System.Windows.Forms.Label
    Friend WithEvents L_InputTable As System.Windows.Forms.Label
    Friend WithEvents TB_SystemVoice As Pronto.Controls.TextBox
    Friend WithEvents L_SystemVoice As System.Windows.Forms.Label
    Friend WithEvents TB_ReadingVoice As Pronto.Controls.TextBox
    Friend WithEvents L_ReadingVoice As System.Windows.Forms.Label
    Friend WithEvents TB_Number As Pronto.Controls.TextBox
    Friend WithEvents L_Number As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents BT_EditSystemVoice As System.Windows.Forms.Button
    Friend WithEvents BT_UseSystemVoiceSettings As System.Windows.Forms.Button
    Friend WithEvents BT_UseReadingVoiceSettings As System.Windows.Forms.Button
    Friend WithEvents BT_EditReadingVoice As System.Windows.Forms.Button
End Class
