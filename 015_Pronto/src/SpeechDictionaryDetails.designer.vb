Option Strict On
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpeechDictionaryDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Word = New System.Windows.Forms.Label
        Me.L_Correction = New System.Windows.Forms.Label
        Me.CB_Case = New System.Windows.Forms.CheckBox
        Me.CB_WholeWords = New System.Windows.Forms.CheckBox
        Me.BT_Cancel = New Pronto.Controls.Button
        Me.BT_OK = New Pronto.Controls.Button
        Me.TB_Correction = New Pronto.Controls.TextBox
        Me.TB_Word = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'L_Word
        '
        Me.L_Word.Location = New System.Drawing.Point(3, 1)
        Me.L_Word.Name = "L_Word"
        Me.L_Word.Size = New System.Drawing.Size(103, 20)
        Me.L_Word.Text = "Word to correct:"
        '
        'L_Correction
        '
        Me.L_Correction.Location = New System.Drawing.Point(0, 21)
        Me.L_Correction.Name = "L_Correction"
        Me.L_Correction.Size = New System.Drawing.Size(76, 20)
        Me.L_Correction.Text = "Correction:"
        '
        'CB_Case
        '
        Me.CB_Case.Location = New System.Drawing.Point(82, 44)
        Me.CB_Case.Name = "CB_Case"
        Me.CB_Case.Size = New System.Drawing.Size(138, 20)
        Me.CB_Case.TabIndex = 6
        Me.CB_Case.Text = "Match case?"
        '
        'CB_WholeWords
        '
        Me.CB_WholeWords.Enabled = False
        Me.CB_WholeWords.Location = New System.Drawing.Point(82, 60)
        Me.CB_WholeWords.Name = "CB_WholeWords"
        Me.CB_WholeWords.Size = New System.Drawing.Size(151, 20)
        Me.CB_WholeWords.TabIndex = 7
        Me.CB_WholeWords.Text = "Match whole words?"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 105)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "Cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(55, 105)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'TB_Correction
        '
        Me.TB_Correction.Location = New System.Drawing.Point(103, 21)
        Me.TB_Correction.Name = "TB_Correction"
        Me.TB_Correction.NonLiteraryContext = True
        Me.TB_Correction.Size = New System.Drawing.Size(168, 20)
        Me.TB_Correction.TabIndex = 3
        Me.TB_Correction.Text = "TextBox2"
        Me.TB_Correction.UseReadingVoiceForContent = False
        '
        'TB_Word
        '
        Me.TB_Word.Location = New System.Drawing.Point(103, 1)
        Me.TB_Word.Name = "TB_Word"
        Me.TB_Word.NonLiteraryContext = True
        Me.TB_Word.Size = New System.Drawing.Size(168, 20)
        Me.TB_Word.TabIndex = 2
        Me.TB_Word.Text = "TextBox1"
        Me.TB_Word.UseReadingVoiceForContent = False
        '
        'SpeechDictionaryDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(274, 139)
        Me.Controls.Add(Me.CB_WholeWords)
        Me.Controls.Add(Me.CB_Case)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Correction)
        Me.Controls.Add(Me.TB_Word)
        Me.Controls.Add(Me.L_Correction)
        Me.Controls.Add(Me.L_Word)
        Me.Name = "SpeechDictionaryDetails"
        Me.Text = "SpeechDictionaryDetails"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_Word As System.Windows.Forms.Label
    Friend WithEvents L_Correction As System.Windows.Forms.Label
    Friend WithEvents TB_Word As Pronto.Controls.TextBox
    Friend WithEvents TB_Correction As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As Pronto.Controls.Button
    Friend WithEvents BT_Cancel As Pronto.Controls.Button
    Friend WithEvents CB_Case As System.Windows.Forms.CheckBox
    Friend WithEvents CB_WholeWords As System.Windows.Forms.CheckBox
End Class
