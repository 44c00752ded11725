Partial Class BraillePresentation
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_LeftMargin As System.Windows.Forms.Label
    Friend WithEvents TB_LeftMargin As Pronto.Controls.TextBox
    Friend WithEvents L_RightMargin As System.Windows.Forms.Label
    Friend WithEvents TB_RightMargin As Pronto.Controls.TextBox
    Friend WithEvents LB_CursorTrack As Pronto.Controls.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CB_WholeWordsOnMessages As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Jumping As System.Windows.Forms.CheckBox

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten ist nicht mit dem Code-Editor möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.L_LeftMargin = New System.Windows.Forms.Label()
        Me.L_RightMargin = New System.Windows.Forms.Label()
        Me.CB_Jumping = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LB_CursorTrack = New Pronto.Controls.ListBox()
        Me.TB_RightMargin = New Pronto.Controls.TextBox()
        Me.TB_LeftMargin = New Pronto.Controls.TextBox()
        Me.CB_WholeWordsOnMessages = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 173)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 173)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_LeftMargin
        '
        Me.L_LeftMargin.Location = New System.Drawing.Point(8, 5)
        Me.L_LeftMargin.Name = "L_LeftMargin"
        Me.L_LeftMargin.Size = New System.Drawing.Size(100, 20)
        Me.L_LeftMargin.Text = "&Left Margin:"
        '
        'L_RightMargin
        '
        Me.L_RightMargin.Location = New System.Drawing.Point(8, 32)
        Me.L_RightMargin.Name = "L_RightMargin"
        Me.L_RightMargin.Size = New System.Drawing.Size(100, 20)
        Me.L_RightMargin.Text = "&Right Margin:"
        '
        'CB_Jumping
        '
        Me.CB_Jumping.Location = New System.Drawing.Point(8, 70)
        Me.CB_Jumping.Name = "CB_Jumping"
        Me.CB_Jumping.Size = New System.Drawing.Size(200, 20)
        Me.CB_Jumping.TabIndex = 0
        Me.CB_Jumping.Text = "jumping"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(103, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 48)
        Me.Label1.Text = "Cursor tracking mode:"
        '
        'LB_CursorTrack
        '
        Me.LB_CursorTrack.Cyclic = True
        Me.LB_CursorTrack.Location = New System.Drawing.Point(171, 70)
        Me.LB_CursorTrack.Name = "LB_CursorTrack"
        Me.LB_CursorTrack.Size = New System.Drawing.Size(100, 18)
        Me.LB_CursorTrack.TabIndex = 11
        '
        'TB_RightMargin
        '
        Me.TB_RightMargin.Location = New System.Drawing.Point(120, 32)
        Me.TB_RightMargin.Name = "TB_RightMargin"
        Me.TB_RightMargin.NumericEntry = True
        Me.TB_RightMargin.Size = New System.Drawing.Size(100, 23)
        Me.TB_RightMargin.TabIndex = 1
        '
        'TB_LeftMargin
        '
        Me.TB_LeftMargin.Location = New System.Drawing.Point(120, 5)
        Me.TB_LeftMargin.Name = "TB_LeftMargin"
        Me.TB_LeftMargin.NumericEntry = True
        Me.TB_LeftMargin.Size = New System.Drawing.Size(100, 23)
        Me.TB_LeftMargin.TabIndex = 3
        '
        'CB_WholeWordsOnMessages
        '
        Me.CB_WholeWordsOnMessages.Location = New System.Drawing.Point(8, 121)
        Me.CB_WholeWordsOnMessages.Name = "CB_WholeWordsOnMessages"
        Me.CB_WholeWordsOnMessages.Size = New System.Drawing.Size(263, 20)
        Me.CB_WholeWordsOnMessages.TabIndex = 15
        Me.CB_WholeWordsOnMessages.Text = "show whole words on messages"
        '
        'BraillePresentation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 200)
        Me.Controls.Add(Me.CB_WholeWordsOnMessages)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LB_CursorTrack)
        Me.Controls.Add(Me.CB_Jumping)
        Me.Controls.Add(Me.TB_RightMargin)
        Me.Controls.Add(Me.L_RightMargin)
        Me.Controls.Add(Me.TB_LeftMargin)
        Me.Controls.Add(Me.L_LeftMargin)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Name = "BraillePresentation"
        Me.Text = "Braille-Line"
        Me.ResumeLayout(False)

    End Sub
End Class
