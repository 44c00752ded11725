Partial Class ControlsPresentation
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Braille As System.Windows.Forms.Button
    Friend WithEvents BT_BrailleShort As System.Windows.Forms.Button
    Friend WithEvents BT_SpeechLong As System.Windows.Forms.Button
    Friend WithEvents BT_SpeechShort As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Braille = New System.Windows.Forms.Button
        Me.BT_BrailleShort = New System.Windows.Forms.Button
        Me.BT_SpeechLong = New System.Windows.Forms.Button
        Me.BT_SpeechShort = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Braille
        '
        Me.BT_Braille.Location = New System.Drawing.Point(8, 24)
        Me.BT_Braille.Name = "BT_Braille"
        Me.BT_Braille.Size = New System.Drawing.Size(250, 20)
        Me.BT_Braille.TabIndex = 4
        Me.BT_Braille.Text = "braille"
        '
        'BT_BrailleShort
        '
        Me.BT_BrailleShort.Location = New System.Drawing.Point(8, 50)
        Me.BT_BrailleShort.Name = "BT_BrailleShort"
        Me.BT_BrailleShort.Size = New System.Drawing.Size(250, 20)
        Me.BT_BrailleShort.TabIndex = 3
        Me.BT_BrailleShort.Text = "braille short"
        '
        'BT_SpeechLong
        '
        Me.BT_SpeechLong.Location = New System.Drawing.Point(8, 76)
        Me.BT_SpeechLong.Name = "BT_SpeechLong"
        Me.BT_SpeechLong.Size = New System.Drawing.Size(250, 20)
        Me.BT_SpeechLong.TabIndex = 2
        Me.BT_SpeechLong.Text = "speech long"
        '
        'BT_SpeechShort
        '
        Me.BT_SpeechShort.Location = New System.Drawing.Point(8, 102)
        Me.BT_SpeechShort.Name = "BT_SpeechShort"
        Me.BT_SpeechShort.Size = New System.Drawing.Size(250, 20)
        Me.BT_SpeechShort.TabIndex = 1
        Me.BT_SpeechShort.Text = "speech short"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(100, 150)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'ControlsPresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_SpeechShort)
        Me.Controls.Add(Me.BT_SpeechLong)
        Me.Controls.Add(Me.BT_BrailleShort)
        Me.Controls.Add(Me.BT_Braille)
        Me.Name = "ControlsPresentation"
        Me.Text = "control presentation"
        Me.ResumeLayout(False)

    End Sub

End Class
