<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpeechDictionaryUI
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form Designer generierter Code "

#Region " Windows Form Designer generated code "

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

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents L_Dictionary As System.Windows.Forms.Label
    Friend WithEvents LB_Dictionary As Controls.ListBox
    Friend WithEvents BT_Edit As Controls.Button
    Friend WithEvents BT_Add As Controls.Button
    Friend WithEvents BT_Delete As Controls.Button
    Friend WithEvents BT_OK As Controls.Button
    Friend WithEvents BT_Cancel As Controls.Button
    Friend WithEvents LB_Language As Controls.ListBox
    Friend WithEvents L_Language As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Dictionary = New System.Windows.Forms.Label
        Me.L_Language = New System.Windows.Forms.Label
        Me.LB_Language = New Pronto.Controls.ListBox
        Me.BT_Cancel = New Pronto.Controls.Button
        Me.BT_OK = New Pronto.Controls.Button
        Me.BT_Delete = New Pronto.Controls.Button
        Me.BT_Add = New Pronto.Controls.Button
        Me.BT_Edit = New Pronto.Controls.Button
        Me.LB_Dictionary = New Pronto.Controls.ListBox
        Me.SuspendLayout()
        '
        'L_Dictionary
        '
        Me.L_Dictionary.Location = New System.Drawing.Point(0, 54)
        Me.L_Dictionary.Name = "L_Dictionary"
        Me.L_Dictionary.Size = New System.Drawing.Size(75, 20)
        Me.L_Dictionary.Text = "Dictionary:"
        '
        'L_Language
        '
        Me.L_Language.Location = New System.Drawing.Point(0, 0)
        Me.L_Language.Name = "L_Language"
        Me.L_Language.Size = New System.Drawing.Size(75, 20)
        Me.L_Language.Text = "Language:"
        '
        'LB_Language
        '
        Me.LB_Language.Location = New System.Drawing.Point(78, 0)
        Me.LB_Language.Name = "LB_Language"
        Me.LB_Language.Size = New System.Drawing.Size(193, 54)
        Me.LB_Language.TabIndex = 8
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(152, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 6
        Me.BT_Cancel.Text = "Cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(73, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 5
        Me.BT_OK.Text = "OK"
        '
        'BT_Delete
        '
        Me.BT_Delete.Location = New System.Drawing.Point(183, 128)
        Me.BT_Delete.Name = "BT_Delete"
        Me.BT_Delete.Size = New System.Drawing.Size(91, 20)
        Me.BT_Delete.TabIndex = 4
        Me.BT_Delete.Text = "Remove entry"
        '
        'BT_Add
        '
        Me.BT_Add.Location = New System.Drawing.Point(0, 128)
        Me.BT_Add.Name = "BT_Add"
        Me.BT_Add.Size = New System.Drawing.Size(85, 20)
        Me.BT_Add.TabIndex = 3
        Me.BT_Add.Text = "Add entry"
        '
        'BT_Edit
        '
        Me.BT_Edit.Location = New System.Drawing.Point(91, 128)
        Me.BT_Edit.Name = "BT_Edit"
        Me.BT_Edit.Size = New System.Drawing.Size(86, 20)
        Me.BT_Edit.TabIndex = 2
        Me.BT_Edit.Text = "Change entry"
        '
        'LB_Dictionary
        '
        Me.LB_Dictionary.Location = New System.Drawing.Point(78, 54)
        Me.LB_Dictionary.Name = "LB_Dictionary"
        Me.LB_Dictionary.Size = New System.Drawing.Size(193, 73)
        Me.LB_Dictionary.TabIndex = 1
        Me.LB_Dictionary.UseReadingVoiceForContent = False
        '
        'SpeechDictionaryUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(274, 183)
        Me.Controls.Add(Me.L_Language)
        Me.Controls.Add(Me.LB_Language)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Delete)
        Me.Controls.Add(Me.BT_Add)
        Me.Controls.Add(Me.BT_Edit)
        Me.Controls.Add(Me.LB_Dictionary)
        Me.Controls.Add(Me.L_Dictionary)
        Me.Name = "SpeechDictionaryUI"
        Me.Text = "SpeechDictionary"
        Me.ResumeLayout(False)

    End Sub

#End Region

#End Region

End Class
