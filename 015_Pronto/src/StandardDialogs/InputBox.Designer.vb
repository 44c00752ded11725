Namespace StandardDialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputBox
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtOK = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.TB_Message = New Pronto.Controls.TextBox
        Me.TB_Input = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(41, 72)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 7
        Me.BtOK.Text = "OK"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(177, 72)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(48, 20)
        Me.Btcancel.TabIndex = 8
        Me.Btcancel.Text = "cancel"
        '
        'TB_Message
        '
        Me.TB_Message.Location = New System.Drawing.Point(5, 18)
        Me.TB_Message.Name = "TB_Message"
        Me.TB_Message.ReadOnly = True
        Me.TB_Message.Size = New System.Drawing.Size(256, 20)
        Me.TB_Message.TabIndex = 6
        '
        'TB_Input
        '
        Me.TB_Input.Location = New System.Drawing.Point(5, 44)
        Me.TB_Input.Name = "TB_Input"
        Me.TB_Input.Size = New System.Drawing.Size(256, 20)
        Me.TB_Input.TabIndex = 5
        '
        'InputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(266, 122)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.TB_Message)
        Me.Controls.Add(Me.TB_Input)
        Me.Name = "InputBox"
        Me.Text = "InputBox"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TB_Input As Pronto.Controls.TextBox
    Friend WithEvents TB_Message As Pronto.Controls.TextBox
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
End Class
End Namespace
