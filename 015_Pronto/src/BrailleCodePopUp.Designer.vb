<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrailleCodePopUp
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.BTN_ViewAll = New System.Windows.Forms.Button()
        Me.BTN_ViewFavourites = New System.Windows.Forms.Button()
        Me.BTN_CorrectCode = New System.Windows.Forms.Button()
        Me.LB_BrailleCode = New Pronto.Controls.ListBox()
        Me.CB_UseAlways = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 32)
        Me.Label1.Text = "Braille code:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(3, 177)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(61, 20)
        Me.BT_OK.TabIndex = 12
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(213, 177)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(61, 20)
        Me.BT_Cancel.TabIndex = 13
        Me.BT_Cancel.Text = "Cancel"
        '
        'BTN_ViewAll
        '
        Me.BTN_ViewAll.Location = New System.Drawing.Point(19, 151)
        Me.BTN_ViewAll.Name = "BTN_ViewAll"
        Me.BTN_ViewAll.Size = New System.Drawing.Size(103, 20)
        Me.BTN_ViewAll.TabIndex = 15
        Me.BTN_ViewAll.Text = "View &All"
        '
        'BTN_ViewFavourites
        '
        Me.BTN_ViewFavourites.Location = New System.Drawing.Point(145, 151)
        Me.BTN_ViewFavourites.Name = "BTN_ViewFavourites"
        Me.BTN_ViewFavourites.Size = New System.Drawing.Size(103, 20)
        Me.BTN_ViewFavourites.TabIndex = 16
        Me.BTN_ViewFavourites.Text = "View &Favorites"
        '
        'BTN_CorrectCode
        '
        Me.BTN_CorrectCode.Location = New System.Drawing.Point(70, 177)
        Me.BTN_CorrectCode.Name = "BTN_CorrectCode"
        Me.BTN_CorrectCode.Size = New System.Drawing.Size(137, 20)
        Me.BTN_CorrectCode.TabIndex = 18
        Me.BTN_CorrectCode.Text = "&Correct Braille Code"
        '
        'LB_BrailleCode
        '
        Me.LB_BrailleCode.Cyclic = True
        Me.LB_BrailleCode.Location = New System.Drawing.Point(90, 23)
        Me.LB_BrailleCode.Name = "LB_BrailleCode"
        Me.LB_BrailleCode.Size = New System.Drawing.Size(181, 82)
        Me.LB_BrailleCode.TabIndex = 11
        '
        'CB_UseAlways
        '
        Me.CB_UseAlways.Location = New System.Drawing.Point(41, 116)
        Me.CB_UseAlways.Name = "CB_UseAlways"
        Me.CB_UseAlways.Size = New System.Drawing.Size(192, 20)
        Me.CB_UseAlways.TabIndex = 22
        Me.CB_UseAlways.Text = "Always use for this textbox"
        '
        'BrailleCodePopUp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(274, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.CB_UseAlways)
        Me.Controls.Add(Me.BTN_CorrectCode)
        Me.Controls.Add(Me.BTN_ViewFavourites)
        Me.Controls.Add(Me.BTN_ViewAll)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_BrailleCode)
        Me.Controls.Add(Me.Label1)
        Me.Name = "BrailleCodePopUp"
        Me.Text = "BrailleCodePopUp"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LB_BrailleCode As Pronto.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BTN_ViewAll As System.Windows.Forms.Button
    Friend WithEvents BTN_ViewFavourites As System.Windows.Forms.Button
    Friend WithEvents BTN_CorrectCode As System.Windows.Forms.Button
    Friend WithEvents CB_UseAlways As System.Windows.Forms.CheckBox
End Class
