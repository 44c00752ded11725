Partial Class BrailleSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_WholeWords As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ShowFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_WholeWords = New System.Windows.Forms.CheckBox
        Me.CB_ShowFormatting = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.CB_ShowBrlWhileContReading = New System.Windows.Forms.CheckBox
        Me.CB_SoftLineBreaks = New System.Windows.Forms.CheckBox
        Me.TB_SoftLineBreakPosition = New System.Windows.Forms.TextBox
        Me.L_SoftLineBreakPosition = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(180, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 4
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_WholeWords
        '
        Me.CB_WholeWords.Location = New System.Drawing.Point(32, 9)
        Me.CB_WholeWords.Name = "CB_WholeWords"
        Me.CB_WholeWords.Size = New System.Drawing.Size(265, 20)
        Me.CB_WholeWords.TabIndex = 3
        Me.CB_WholeWords.Text = "show whole words"
        '
        'CB_ShowFormatting
        '
        Me.CB_ShowFormatting.Location = New System.Drawing.Point(32, 26)
        Me.CB_ShowFormatting.Name = "CB_ShowFormatting"
        Me.CB_ShowFormatting.Size = New System.Drawing.Size(265, 20)
        Me.CB_ShowFormatting.TabIndex = 2
        Me.CB_ShowFormatting.Text = "show formatting characters"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(32, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'CB_ShowBrlWhileContReading
        '
        Me.CB_ShowBrlWhileContReading.Location = New System.Drawing.Point(32, 43)
        Me.CB_ShowBrlWhileContReading.Name = "CB_ShowBrlWhileContReading"
        Me.CB_ShowBrlWhileContReading.Size = New System.Drawing.Size(265, 20)
        Me.CB_ShowBrlWhileContReading.TabIndex = 0
        Me.CB_ShowBrlWhileContReading.Text = "show braille while continously reading"
        '
        'CB_SoftLineBreaks
        '
        Me.CB_SoftLineBreaks.Location = New System.Drawing.Point(32, 69)
        Me.CB_SoftLineBreaks.Name = "CB_SoftLineBreaks"
        Me.CB_SoftLineBreaks.Size = New System.Drawing.Size(265, 20)
        Me.CB_SoftLineBreaks.TabIndex = 5
        Me.CB_SoftLineBreaks.Text = "use soft line breaks"
        '
        'TB_SoftLineBreakPosition
        '
        Me.TB_SoftLineBreakPosition.Location = New System.Drawing.Point(221, 95)
        Me.TB_SoftLineBreakPosition.Name = "TB_SoftLineBreakPosition"
        Me.TB_SoftLineBreakPosition.Size = New System.Drawing.Size(76, 23)
        Me.TB_SoftLineBreakPosition.TabIndex = 6
        Me.TB_SoftLineBreakPosition.Text = " "
        '
        'L_SoftLineBreakPosition
        '
        Me.L_SoftLineBreakPosition.Location = New System.Drawing.Point(32, 95)
        Me.L_SoftLineBreakPosition.Name = "L_SoftLineBreakPosition"
        Me.L_SoftLineBreakPosition.Size = New System.Drawing.Size(161, 20)
        Me.L_SoftLineBreakPosition.Text = "Position of soft line break"
        '
        'BrailleSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.L_SoftLineBreakPosition)
        Me.Controls.Add(Me.TB_SoftLineBreakPosition)
        Me.Controls.Add(Me.CB_SoftLineBreaks)
        Me.Controls.Add(Me.CB_ShowBrlWhileContReading)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_ShowFormatting)
        Me.Controls.Add(Me.CB_WholeWords)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "BrailleSettings"
        Me.Text = "braille settings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CB_SoftLineBreaks As System.Windows.Forms.CheckBox
    Friend WithEvents TB_SoftLineBreakPosition As System.Windows.Forms.TextBox
    Friend WithEvents L_SoftLineBreakPosition As System.Windows.Forms.Label
    Friend WithEvents CB_ShowBrlWhileContReading As System.Windows.Forms.CheckBox
End Class
