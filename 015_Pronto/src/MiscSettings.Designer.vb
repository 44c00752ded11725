<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiscSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_InputMode = New System.Windows.Forms.Label
        Me.LB_InputMode = New System.Windows.Forms.ListBox
        Me.CB_protectFilesOpenedViaFileM = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_InputMode
        '
        Me.L_InputMode.Location = New System.Drawing.Point(29, 21)
        Me.L_InputMode.Name = "L_InputMode"
        Me.L_InputMode.Size = New System.Drawing.Size(128, 20)
        Me.L_InputMode.Text = "input mode"
        '
        'LB_InputMode
        '
        Me.LB_InputMode.Items.Add("insert")
        Me.LB_InputMode.Items.Add("overwrite")
        Me.LB_InputMode.Location = New System.Drawing.Point(29, 45)
        Me.LB_InputMode.Name = "LB_InputMode"
        Me.LB_InputMode.Size = New System.Drawing.Size(272, 66)
        Me.LB_InputMode.TabIndex = 7
        '
        'CB_protectFilesOpenedViaFileM
        '
        Me.CB_protectFilesOpenedViaFileM.Location = New System.Drawing.Point(29, 118)
        Me.CB_protectFilesOpenedViaFileM.Name = "CB_protectFilesOpenedViaFileM"
        Me.CB_protectFilesOpenedViaFileM.Size = New System.Drawing.Size(272, 20)
        Me.CB_protectFilesOpenedViaFileM.TabIndex = 8
        Me.CB_protectFilesOpenedViaFileM.Text = "protect files opened via FileManager"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(51, 175)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 10
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(199, 175)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 11
        Me.BT_Cancel.Text = "cancel"
        '
        'MiscSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(343, 212)
        Me.ControlBox = False
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.L_InputMode)
        Me.Controls.Add(Me.LB_InputMode)
        Me.Controls.Add(Me.CB_protectFilesOpenedViaFileM)
        Me.Name = "MiscSettings"
        Me.Text = "MiscSettings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_InputMode As System.Windows.Forms.Label
    Friend WithEvents LB_InputMode As System.Windows.Forms.ListBox
    Friend WithEvents CB_protectFilesOpenedViaFileM As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
End Class
