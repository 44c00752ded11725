Namespace StandardDialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintText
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
        Me.L_Range = New System.Windows.Forms.Label
        Me.L_Number = New System.Windows.Forms.Label
        Me.L_Profile = New System.Windows.Forms.Label
        Me.TB_Number = New Pronto.Controls.TextBox
        Me.LB_Range = New System.Windows.Forms.ListBox
        Me.LB_Profile = New System.Windows.Forms.ListBox
        Me.BtOK = New System.Windows.Forms.Button
        Me.Btcancel = New System.Windows.Forms.Button
        Me.BT_Add = New System.Windows.Forms.Button
        Me.BT_Change = New System.Windows.Forms.Button
        Me.BT_Remove = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Range
        '
        Me.L_Range.Location = New System.Drawing.Point(4, 4)
        Me.L_Range.Name = "L_Range"
        Me.L_Range.Size = New System.Drawing.Size(100, 20)
        Me.L_Range.Text = "Print Range"
        '
        'L_Number
        '
        Me.L_Number.Location = New System.Drawing.Point(4, 44)
        Me.L_Number.Name = "L_Number"
        Me.L_Number.Size = New System.Drawing.Size(131, 20)
        Me.L_Number.Text = "Number of copies"
        '
        'L_Profile
        '
        Me.L_Profile.Location = New System.Drawing.Point(4, 93)
        Me.L_Profile.Name = "L_Profile"
        Me.L_Profile.Size = New System.Drawing.Size(100, 20)
        Me.L_Profile.Text = "Printer-Profile"
        '
        'TB_Number
        '
        Me.TB_Number.Location = New System.Drawing.Point(141, 44)
        Me.TB_Number.Name = "TB_Number"
        Me.TB_Number.Size = New System.Drawing.Size(174, 20)
        Me.TB_Number.TabIndex = 5
        '
        'LB_Range
        '
        Me.LB_Range.Location = New System.Drawing.Point(141, 4)
        Me.LB_Range.Name = "LB_Range"
        Me.LB_Range.Size = New System.Drawing.Size(174, 34)
        Me.LB_Range.TabIndex = 8
        '
        'LB_Profile
        '
        Me.LB_Profile.Location = New System.Drawing.Point(141, 93)
        Me.LB_Profile.Name = "LB_Profile"
        Me.LB_Profile.Size = New System.Drawing.Size(174, 34)
        Me.LB_Profile.TabIndex = 9
        '
        'BtOK
        '
        Me.BtOK.Location = New System.Drawing.Point(90, 182)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(56, 20)
        Me.BtOK.TabIndex = 10
        Me.BtOK.Text = "OK"
        '
        'Btcancel
        '
        Me.Btcancel.Location = New System.Drawing.Point(186, 182)
        Me.Btcancel.Name = "Btcancel"
        Me.Btcancel.Size = New System.Drawing.Size(48, 20)
        Me.Btcancel.TabIndex = 11
        Me.Btcancel.Text = "cancel"
        '
        'BT_Add
        '
        Me.BT_Add.Location = New System.Drawing.Point(4, 143)
        Me.BT_Add.Name = "BT_Add"
        Me.BT_Add.Size = New System.Drawing.Size(100, 20)
        Me.BT_Add.TabIndex = 12
        Me.BT_Add.Text = "Add Profile"
        '
        'BT_Change
        '
        Me.BT_Change.Location = New System.Drawing.Point(113, 143)
        Me.BT_Change.Name = "BT_Change"
        Me.BT_Change.Size = New System.Drawing.Size(92, 20)
        Me.BT_Change.TabIndex = 13
        Me.BT_Change.Text = "Change Profile"
        '
        'BT_Remove
        '
        Me.BT_Remove.Location = New System.Drawing.Point(213, 143)
        Me.BT_Remove.Name = "BT_Remove"
        Me.BT_Remove.Size = New System.Drawing.Size(102, 20)
        Me.BT_Remove.TabIndex = 14
        Me.BT_Remove.Text = "Remove Profile"
        '
        'PrintText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(318, 215)
        Me.Controls.Add(Me.BT_Remove)
        Me.Controls.Add(Me.BT_Change)
        Me.Controls.Add(Me.BT_Add)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.Btcancel)
        Me.Controls.Add(Me.LB_Profile)
        Me.Controls.Add(Me.LB_Range)
        Me.Controls.Add(Me.TB_Number)
        Me.Controls.Add(Me.L_Profile)
        Me.Controls.Add(Me.L_Number)
        Me.Controls.Add(Me.L_Range)
        Me.Name = "PrintText"
        Me.Text = "PrintText"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents L_Range As System.Windows.Forms.Label
    Friend WithEvents L_Number As System.Windows.Forms.Label
    Friend WithEvents L_Profile As System.Windows.Forms.Label
    Friend WithEvents TB_Number As Pronto.Controls.TextBox
    Friend WithEvents LB_Range As System.Windows.Forms.ListBox
    Friend WithEvents LB_Profile As System.Windows.Forms.ListBox
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents Btcancel As System.Windows.Forms.Button
    Friend WithEvents BT_Add As System.Windows.Forms.Button
    Friend WithEvents BT_Change As System.Windows.Forms.Button
    Friend WithEvents BT_Remove As System.Windows.Forms.Button
End Class
End Namespace
