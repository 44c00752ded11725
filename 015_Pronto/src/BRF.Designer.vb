Partial Class BRF
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents BT_Cancel As System.Windows.Forms.Button
	Friend WithEvents CB_Allow8Dots As System.Windows.Forms.CheckBox
	Friend WithEvents BT_OK As System.Windows.Forms.Button
	Friend WithEvents CB_AddFormatting As System.Windows.Forms.CheckBox
	Friend WithEvents CB_PageNumbers As System.Windows.Forms.CheckBox
	Friend WithEvents TB_CharsPerLine As System.Windows.Forms.TextBox
	Friend WithEvents L_CharsPerLine As System.Windows.Forms.Label
	Friend WithEvents L_LinesPerPage As System.Windows.Forms.Label
	Friend WithEvents TB_LinesPerPage As System.Windows.Forms.TextBox
	Friend WithEvents L_Translator As System.Windows.Forms.Label
	Friend WithEvents LB_Translator As System.Windows.Forms.ListBox
	Friend WithEvents CB_Speak As System.Windows.Forms.CheckBox
	Friend WithEvents CB_StripFormatting As System.Windows.Forms.CheckBox

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
	'Kann mit dem Windows Form-Designer geändert werden.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
           Me.BT_Cancel = New System.Windows.Forms.Button()
           Me.CB_Allow8Dots = New System.Windows.Forms.CheckBox()
           Me.BT_OK = New System.Windows.Forms.Button()
           Me.CB_StripFormatting = New System.Windows.Forms.CheckBox()
           Me.CB_AddFormatting = New System.Windows.Forms.CheckBox()
           Me.CB_PageNumbers = New System.Windows.Forms.CheckBox()
           Me.TB_CharsPerLine = New System.Windows.Forms.TextBox()
           Me.L_CharsPerLine = New System.Windows.Forms.Label()
           Me.L_LinesPerPage = New System.Windows.Forms.Label()
           Me.TB_LinesPerPage = New System.Windows.Forms.TextBox()
           Me.L_Translator = New System.Windows.Forms.Label()
           Me.LB_Translator = New System.Windows.Forms.ListBox()
           Me.CB_Speak = New System.Windows.Forms.CheckBox()
           Me.SuspendLayout()
           '
           'BT_Cancel
           '
           Me.BT_Cancel.Location = New System.Drawing.Point(236, 297)
           Me.BT_Cancel.Name = "BT_Cancel"
           Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
           Me.BT_Cancel.TabIndex = 5
           Me.BT_Cancel.Text = "cancel"
           '
           'CB_Allow8Dots
           '
           Me.CB_Allow8Dots.Location = New System.Drawing.Point(13, 279)
           Me.CB_Allow8Dots.Name = "CB_Allow8Dots"
           Me.CB_Allow8Dots.Size = New System.Drawing.Size(328, 20)
           Me.CB_Allow8Dots.TabIndex = 3
           Me.CB_Allow8Dots.Text = "allow 8 dots for input (supported by BRU-files only!)"
           '
           'BT_OK
           '
           Me.BT_OK.Location = New System.Drawing.Point(88, 297)
           Me.BT_OK.Name = "BT_OK"
           Me.BT_OK.Size = New System.Drawing.Size(72, 20)
           Me.BT_OK.TabIndex = 2
           Me.BT_OK.Text = "OK"
           '
           'CB_StripFormatting
           '
           Me.CB_StripFormatting.Location = New System.Drawing.Point(13, 26)
           Me.CB_StripFormatting.Name = "CB_StripFormatting"
           Me.CB_StripFormatting.Size = New System.Drawing.Size(328, 20)
           Me.CB_StripFormatting.TabIndex = 8
           Me.CB_StripFormatting.Text = "strip formatting when opening a BRF-file"
           '
           'CB_AddFormatting
           '
           Me.CB_AddFormatting.Location = New System.Drawing.Point(13, 72)
           Me.CB_AddFormatting.Name = "CB_AddFormatting"
           Me.CB_AddFormatting.Size = New System.Drawing.Size(328, 20)
           Me.CB_AddFormatting.TabIndex = 11
           Me.CB_AddFormatting.Text = "add formatting when saving a BRF-file"
           '
           'CB_PageNumbers
           '
           Me.CB_PageNumbers.Location = New System.Drawing.Point(48, 153)
           Me.CB_PageNumbers.Name = "CB_PageNumbers"
           Me.CB_PageNumbers.Size = New System.Drawing.Size(270, 20)
           Me.CB_PageNumbers.TabIndex = 13
           Me.CB_PageNumbers.Text = "add pagenumbers when saving BRF"
           '
           'TB_CharsPerLine
           '
           Me.TB_CharsPerLine.Location = New System.Drawing.Point(241, 98)
           Me.TB_CharsPerLine.Name = "TB_CharsPerLine"
           Me.TB_CharsPerLine.Size = New System.Drawing.Size(100, 23)
           Me.TB_CharsPerLine.TabIndex = 14
           '
           'L_CharsPerLine
           '
           Me.L_CharsPerLine.Location = New System.Drawing.Point(48, 98)
           Me.L_CharsPerLine.Name = "L_CharsPerLine"
           Me.L_CharsPerLine.Size = New System.Drawing.Size(187, 20)
           Me.L_CharsPerLine.Text = "chars per line when saving BRF"
           '
           'L_LinesPerPage
           '
           Me.L_LinesPerPage.Location = New System.Drawing.Point(48, 124)
           Me.L_LinesPerPage.Name = "L_LinesPerPage"
           Me.L_LinesPerPage.Size = New System.Drawing.Size(187, 20)
           Me.L_LinesPerPage.Text = "lines per page when saving BRF"
           '
           'TB_LinesPerPage
           '
           Me.TB_LinesPerPage.Location = New System.Drawing.Point(241, 124)
           Me.TB_LinesPerPage.Name = "TB_LinesPerPage"
           Me.TB_LinesPerPage.Size = New System.Drawing.Size(100, 23)
           Me.TB_LinesPerPage.TabIndex = 18
           '
           'L_Translator
           '
           Me.L_Translator.Location = New System.Drawing.Point(13, 193)
           Me.L_Translator.Name = "L_Translator"
           Me.L_Translator.Size = New System.Drawing.Size(242, 20)
           Me.L_Translator.Text = "trans&lator for speech and copy/paste:"
           '
           'LB_Translator
           '
           Me.LB_Translator.Location = New System.Drawing.Point(13, 213)
           Me.LB_Translator.Name = "LB_Translator"
           Me.LB_Translator.Size = New System.Drawing.Size(272, 66)
           Me.LB_Translator.TabIndex = 23
           '
           'CB_Speak
           '
           Me.CB_Speak.Location = New System.Drawing.Point(13, 173)
           Me.CB_Speak.Name = "CB_Speak"
           Me.CB_Speak.Size = New System.Drawing.Size(270, 20)
           Me.CB_Speak.TabIndex = 28
           Me.CB_Speak.Text = "speak when editing"
           '
           'BRF
           '
           Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
           Me.ClientSize = New System.Drawing.Size(361, 330)
           Me.ControlBox = False
           Me.Controls.Add(Me.CB_Speak)
           Me.Controls.Add(Me.L_Translator)
           Me.Controls.Add(Me.LB_Translator)
           Me.Controls.Add(Me.L_LinesPerPage)
           Me.Controls.Add(Me.TB_LinesPerPage)
           Me.Controls.Add(Me.L_CharsPerLine)
           Me.Controls.Add(Me.TB_CharsPerLine)
           Me.Controls.Add(Me.CB_PageNumbers)
           Me.Controls.Add(Me.CB_AddFormatting)
           Me.Controls.Add(Me.CB_StripFormatting)
           Me.Controls.Add(Me.BT_OK)
           Me.Controls.Add(Me.CB_Allow8Dots)
           Me.Controls.Add(Me.BT_Cancel)
           Me.Name = "BRF"
           Me.Text = "Brailledocument-Settings"
           Me.ResumeLayout(False)

       End Sub

#End Region

End Class
