Partial Class frmLineCalculatorSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        'Add your own Dispose code above.
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PostDecimalPositionsLabel As System.Windows.Forms.Label
    Friend WithEvents PostDecimalPositionsTextBox As Pronto.Controls.TextBox
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents SpeakResultOnlyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents CommaInPlaceOfPointAsPostDecimalPositionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MI_main As System.Windows.Forms.MenuItem
    Friend WithEvents MI_PostDecimalPositions As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CommaInPlaceOfPointForPostDecimalPosition As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SpeakResultOnlyCheckBox As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PostDecimalPositionsLabel = New System.Windows.Forms.Label
        Me.PostDecimalPositionsTextBox = New Pronto.Controls.TextBox
        Me.OKButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MI_main = New System.Windows.Forms.MenuItem
        Me.MI_PostDecimalPositions = New System.Windows.Forms.MenuItem
        Me.MI_CommaInPlaceOfPointForPostDecimalPosition = New System.Windows.Forms.MenuItem
        Me.MI_SpeakResultOnlyCheckBox = New System.Windows.Forms.MenuItem
        Me.SpeakResultOnlyCheckBox = New System.Windows.Forms.CheckBox
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'PostDecimalPositionsLabel
        '
        Me.PostDecimalPositionsLabel.Location = New System.Drawing.Point(16, 32)
        Me.PostDecimalPositionsLabel.Name = "PostDecimalPositionsLabel"
        Me.PostDecimalPositionsLabel.Size = New System.Drawing.Size(176, 24)
        Me.PostDecimalPositionsLabel.Text = "positions after  &decimal"
        '
        'PostDecimalPositionsTextBox
        '
        Me.PostDecimalPositionsTextBox.Location = New System.Drawing.Point(208, 32)
        Me.PostDecimalPositionsTextBox.MaxLength = 2
        Me.PostDecimalPositionsTextBox.Name = "PostDecimalPositionsTextBox"
        Me.PostDecimalPositionsTextBox.Size = New System.Drawing.Size(56, 23)
        Me.PostDecimalPositionsTextBox.TabIndex = 4
        Me.PostDecimalPositionsTextBox.Text = "8"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(16, 120)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(80, 24)
        Me.OKButton.TabIndex = 3
        Me.OKButton.Text = "&ok"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(128, 120)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(80, 24)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "&Cancel"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MI_main)
        '
        'MI_main
        '
        Me.MI_main.MenuItems.Add(Me.MI_PostDecimalPositions)
        Me.MI_main.MenuItems.Add(Me.MI_CommaInPlaceOfPointForPostDecimalPosition)
        Me.MI_main.MenuItems.Add(Me.MI_SpeakResultOnlyCheckBox)
        Me.MI_main.Text = "&menu"
        '
        'MI_PostDecimalPositions
        '
        Me.MI_PostDecimalPositions.Text = "number of characters following the &decimal point  "
        '
        'MI_CommaInPlaceOfPointForPostDecimalPosition
        '
        Me.MI_CommaInPlaceOfPointForPostDecimalPosition.Text = "comma in place of point for post decimal &position"
        '
        'MI_SpeakResultOnlyCheckBox
        '
        Me.MI_SpeakResultOnlyCheckBox.Text = "on calculation speak only &result   "
        '
        'SpeakResultOnlyCheckBox
        '
        Me.SpeakResultOnlyCheckBox.Location = New System.Drawing.Point(0, 96)
        Me.SpeakResultOnlyCheckBox.Name = "SpeakResultOnlyCheckBox"
        Me.SpeakResultOnlyCheckBox.Size = New System.Drawing.Size(240, 16)
        Me.SpeakResultOnlyCheckBox.TabIndex = 1
        Me.SpeakResultOnlyCheckBox.Text = "read &result only"
        '
        'CommaInPlaceOfPointAsPostDecimalPositionCheckBox
        '
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Location = New System.Drawing.Point(0, 64)
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Name = "CommaInPlaceOfPointAsPostDecimalPositionCheckBox"
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Size = New System.Drawing.Size(272, 16)
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.TabIndex = 0
        Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox.Text = "comma instead of decimal &point"
        '
        'frmLineCalculatorSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(638, 455)
        Me.Controls.Add(Me.CommaInPlaceOfPointAsPostDecimalPositionCheckBox)
        Me.Controls.Add(Me.SpeakResultOnlyCheckBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.PostDecimalPositionsTextBox)
        Me.Controls.Add(Me.PostDecimalPositionsLabel)
        Me.Menu = Me.MainMenu1
        Me.Name = "frmLineCalculatorSettings"
        Me.Text = "frmLineCalculatorSettings"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
