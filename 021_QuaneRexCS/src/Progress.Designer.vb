Partial Class Progress
Inherits System.Windows.Forms.Form
Friend WithEvents L_File As System.Windows.Forms.Label
Friend WithEvents TB_File As Pronto.Controls.TextBox
Friend WithEvents TB_Progress As Pronto.Controls.TextBox
Friend WithEvents L_Progress As System.Windows.Forms.Label
Friend WithEvents Timer1 As System.Windows.Forms.Timer
Friend WithEvents TB_Zipfile As Pronto.Controls.TextBox
Friend WithEvents L_Zipfile As System.Windows.Forms.Label
Friend WithEvents BT_Cancel As System.Windows.Forms.Button
Friend WithEvents BT_OK As System.Windows.Forms.Button

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	'Do not modify the following code using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
 Private Sub InitializeComponent()
        Me.L_File = New System.Windows.Forms.Label
        Me.L_Progress = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.L_Zipfile = New System.Windows.Forms.Label
        Me.TB_Zipfile = New Pronto.Controls.TextBox
        Me.TB_Progress = New Pronto.Controls.TextBox
        Me.TB_File = New Pronto.Controls.TextBox
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_File
        '
        Me.L_File.Location = New System.Drawing.Point(6, 71)
        Me.L_File.Name = "L_File"
        Me.L_File.Size = New System.Drawing.Size(91, 16)
        Me.L_File.Text = "&file processed:"
        '
        'L_Progress
        '
        Me.L_Progress.Location = New System.Drawing.Point(6, 39)
        Me.L_Progress.Name = "L_Progress"
        Me.L_Progress.Size = New System.Drawing.Size(81, 16)
        Me.L_Progress.Text = "&progress"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(61, 149)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'L_Zipfile
        '
        Me.L_Zipfile.Location = New System.Drawing.Point(6, 104)
        Me.L_Zipfile.Name = "L_Zipfile"
        Me.L_Zipfile.Size = New System.Drawing.Size(91, 16)
        Me.L_Zipfile.Text = "&zipfile"
        '
        'TB_Zipfile
        '
        Me.TB_Zipfile.Location = New System.Drawing.Point(124, 104)
        Me.TB_Zipfile.Name = "TB_Zipfile"
        Me.TB_Zipfile.ReadOnly = True
        Me.TB_Zipfile.Size = New System.Drawing.Size(182, 23)
        Me.TB_Zipfile.TabIndex = 9
        '
        'TB_Progress
        '
        Me.TB_Progress.Location = New System.Drawing.Point(124, 39)
        Me.TB_Progress.Name = "TB_Progress"
        Me.TB_Progress.ReadOnly = True
        Me.TB_Progress.Size = New System.Drawing.Size(182, 23)
        Me.TB_Progress.TabIndex = 4
        '
        'TB_File
        '
        Me.TB_File.Location = New System.Drawing.Point(124, 71)
        Me.TB_File.Name = "TB_File"
        Me.TB_File.ReadOnly = True
        Me.TB_File.Size = New System.Drawing.Size(182, 23)
        Me.TB_File.TabIndex = 6
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(182, 149)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 13
        Me.BT_Cancel.Text = "cancel"
        '
        'Progress
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(306, 200)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.TB_Zipfile)
        Me.Controls.Add(Me.L_Zipfile)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Progress)
        Me.Controls.Add(Me.L_Progress)
        Me.Controls.Add(Me.TB_File)
        Me.Controls.Add(Me.L_File)
        Me.Name = "Progress"
        Me.Text = "Progress"
        Me.ResumeLayout(False)

    End Sub

End Class
