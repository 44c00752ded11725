Partial Class Grade2Settings
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents CB_TypeInGrade2 As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ReadInGrade2 As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents LB_Translator As System.Windows.Forms.ListBox
    Friend WithEvents CB_MasterswitchComputerbraille As System.Windows.Forms.CheckBox
    Friend WithEvents L_Translator As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Sie kann mit dem Windows Form-Designer bearbeitet werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich. 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.CB_TypeInGrade2 = New System.Windows.Forms.CheckBox
        Me.CB_ReadInGrade2 = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.LB_Translator = New System.Windows.Forms.ListBox
        Me.L_Translator = New System.Windows.Forms.Label
        Me.CB_MasterswitchComputerbraille = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(180, 158)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'CB_TypeInGrade2
        '
        Me.CB_TypeInGrade2.Location = New System.Drawing.Point(32, 120)
        Me.CB_TypeInGrade2.Name = "CB_TypeInGrade2"
        Me.CB_TypeInGrade2.Size = New System.Drawing.Size(152, 20)
        Me.CB_TypeInGrade2.TabIndex = 4
        Me.CB_TypeInGrade2.Text = "I &type in contracted braille"
        '
        'CB_ReadInGrade2
        '
        Me.CB_ReadInGrade2.Location = New System.Drawing.Point(32, 140)
        Me.CB_ReadInGrade2.Name = "CB_ReadInGrade2"
        Me.CB_ReadInGrade2.Size = New System.Drawing.Size(152, 20)
        Me.CB_ReadInGrade2.TabIndex = 3
        Me.CB_ReadInGrade2.Text = "I &read in contracted braille"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(32, 158)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'LB_Translator
        '
        Me.LB_Translator.Location = New System.Drawing.Point(32, 52)
        Me.LB_Translator.Name = "LB_Translator"
        Me.LB_Translator.Size = New System.Drawing.Size(272, 66)
        Me.LB_Translator.TabIndex = 1
        '
        'L_Translator
        '
        Me.L_Translator.Location = New System.Drawing.Point(32, 31)
        Me.L_Translator.Name = "L_Translator"
        Me.L_Translator.Size = New System.Drawing.Size(128, 20)
        Me.L_Translator.Text = "trans&lator:"
        '
        'CB_MasterswitchComputerbraille
        '
        Me.CB_MasterswitchComputerbraille.Location = New System.Drawing.Point(32, 8)
        Me.CB_MasterswitchComputerbraille.Name = "CB_MasterswitchComputerbraille"
        Me.CB_MasterswitchComputerbraille.Size = New System.Drawing.Size(268, 20)
        Me.CB_MasterswitchComputerbraille.TabIndex = 27
        Me.CB_MasterswitchComputerbraille.Text = "Masterswitch Computerbraille"
        '
        'Grade2Settings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.CB_MasterswitchComputerbraille)
        Me.Controls.Add(Me.L_Translator)
        Me.Controls.Add(Me.LB_Translator)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_ReadInGrade2)
        Me.Controls.Add(Me.CB_TypeInGrade2)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "Grade2Settings"
        Me.Text = "grade2 settings"
        Me.ResumeLayout(False)

    End Sub

End Class
