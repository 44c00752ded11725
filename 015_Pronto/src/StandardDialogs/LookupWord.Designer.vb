Namespace StandardDialogs
Partial Class LookupWord
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LB_Target As System.Windows.Forms.ListBox
    Friend WithEvents L_Word As System.Windows.Forms.Label
    Friend WithEvents L_Target As System.Windows.Forms.Label
    Friend WithEvents TbWord As Pronto.Controls.TextBox
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents BtOK As System.Windows.Forms.Button

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TbWord = New Pronto.Controls.TextBox
        Me.Btcancel = New System.Windows.Forms.Button
        Me.BtOK = New System.Windows.Forms.Button
        Me.LB_Target = New System.Windows.Forms.ListBox
        Me.L_Word = New System.Windows.Forms.Label
        Me.L_Target = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'TbWord
        '
        Me.TbWord.Location = New System.Drawing.Point(80, 19)
        Me.TbWord.Name = "TbWord"
        Me.TbWord.Size = New System.Drawing.Size(232, 20)
        Me.TbWord.TabIndex = 4
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(210, 154)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(48, 20)
        Me.Btcancel.TabIndex = 1
        Me.Btcancel.Text = "cancel"
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(114, 154)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 0
        Me.BtOK.Text = "OK"
        '
        'LB_Target
        '
        Me.LB_Target.Location = New System.Drawing.Point(80, 66)
        Me.LB_Target.Name = "LB_Target"
        Me.LB_Target.Size = New System.Drawing.Size(232, 82)
        Me.LB_Target.TabIndex = 7
        '
        'L_Word
        '
        Me.L_Word.Location = New System.Drawing.Point(8, 19)
        Me.L_Word.Name = "L_Word"
        Me.L_Word.Size = New System.Drawing.Size(56, 20)
        Me.L_Word.Text = "&word"
        '
        'L_Target
        '
        Me.L_Target.Location = New System.Drawing.Point(8, 42)
        Me.L_Target.Name = "L_Target"
        Me.L_Target.Size = New System.Drawing.Size(100, 16)
        Me.L_Target.Text = "lookup at"
        '
        'LookupWord
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(321, 181)
        Me.Controls.Add(Me.L_Target)
        Me.Controls.Add(Me.L_Word)
        Me.Controls.Add(Me.LB_Target)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.TbWord)
        Me.Name = "LookupWord"
        Me.Text = "Lookup Word"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
