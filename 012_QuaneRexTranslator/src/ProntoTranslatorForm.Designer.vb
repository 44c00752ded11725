<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProntoTranslatorForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.lblOutputLang = New System.Windows.Forms.Label
        Me.lstOutputLang = New System.Windows.Forms.ListBox
        Me.lblInputLang = New System.Windows.Forms.Label
        Me.lstInputLang = New System.Windows.Forms.ListBox
        Me.chkAutomatic = New System.Windows.Forms.CheckBox
        Me.lblOututText = New System.Windows.Forms.Label
        Me.lblInputText = New System.Windows.Forms.Label
        Me.btnTranslate = New System.Windows.Forms.Button
        Me.txtInput = New Pronto.Controls.TextBox
        Me.txtOutput = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'lblOutputLang
        '
        Me.lblOutputLang.Location = New System.Drawing.Point(3, 83)
        Me.lblOutputLang.Name = "lblOutputLang"
        Me.lblOutputLang.Size = New System.Drawing.Size(110, 20)
        Me.lblOutputLang.Text = "Output Language"
        '
        'lstOutputLang
        '
        Me.lstOutputLang.Location = New System.Drawing.Point(118, 89)
        Me.lstOutputLang.Name = "lstOutputLang"
        Me.lstOutputLang.Size = New System.Drawing.Size(141, 18)
        Me.lstOutputLang.TabIndex = 16
        '
        'lblInputLang
        '
        Me.lblInputLang.Location = New System.Drawing.Point(12, 64)
        Me.lblInputLang.Name = "lblInputLang"
        Me.lblInputLang.Size = New System.Drawing.Size(105, 20)
        Me.lblInputLang.Text = "Input Language"
        '
        'lstInputLang
        '
        Me.lstInputLang.Location = New System.Drawing.Point(118, 68)
        Me.lstInputLang.Name = "lstInputLang"
        Me.lstInputLang.Size = New System.Drawing.Size(141, 18)
        Me.lstInputLang.TabIndex = 15
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Location = New System.Drawing.Point(8, 46)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(165, 20)
        Me.chkAutomatic.TabIndex = 14
        Me.chkAutomatic.Text = "Auto detect language"
        '
        'lblOututText
        '
        Me.lblOututText.Location = New System.Drawing.Point(12, 128)
        Me.lblOututText.Name = "lblOututText"
        Me.lblOututText.Size = New System.Drawing.Size(94, 20)
        Me.lblOututText.Text = "translated text"
        '
        'lblInputText
        '
        Me.lblInputText.Location = New System.Drawing.Point(12, 2)
        Me.lblInputText.Name = "lblInputText"
        Me.lblInputText.Size = New System.Drawing.Size(109, 20)
        Me.lblInputText.Text = "text to translate"
        '
        'btnTranslate
        '
        Me.btnTranslate.Location = New System.Drawing.Point(96, 108)
        Me.btnTranslate.Name = "btnTranslate"
        Me.btnTranslate.Size = New System.Drawing.Size(72, 20)
        Me.btnTranslate.TabIndex = 13
        Me.btnTranslate.Text = "Translate"
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(12, 17)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(247, 23)
        Me.txtInput.TabIndex = 20
        '
        'txtOutput
        '
        Me.txtOutput.Location = New System.Drawing.Point(12, 144)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.Size = New System.Drawing.Size(247, 23)
        Me.txtOutput.TabIndex = 21
        '
        'ProntoTranslatorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(269, 170)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.lblOutputLang)
        Me.Controls.Add(Me.lstOutputLang)
        Me.Controls.Add(Me.lblInputLang)
        Me.Controls.Add(Me.lstInputLang)
        Me.Controls.Add(Me.chkAutomatic)
        Me.Controls.Add(Me.lblOututText)
        Me.Controls.Add(Me.lblInputText)
        Me.Controls.Add(Me.btnTranslate)
        Me.Name = "ProntoTranslatorForm"
        Me.Text = "Pronto Translator"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblOutputLang As System.Windows.Forms.Label
    Friend WithEvents lstOutputLang As System.Windows.Forms.ListBox
    Friend WithEvents lblInputLang As System.Windows.Forms.Label
    Friend WithEvents lstInputLang As System.Windows.Forms.ListBox
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents lblOututText As System.Windows.Forms.Label
    Friend WithEvents lblInputText As System.Windows.Forms.Label
    Friend WithEvents btnTranslate As System.Windows.Forms.Button
    Friend WithEvents txtInput As Pronto.Controls.TextBox
    Friend WithEvents txtOutput As Pronto.Controls.TextBox

End Class
