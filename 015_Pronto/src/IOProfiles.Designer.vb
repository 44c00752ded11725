Partial Class IOProfiles
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Profiles As System.Windows.Forms.Label
    Friend WithEvents LB_Profiles As Pronto.Controls.ListBox
    Friend WithEvents BT_Use As System.Windows.Forms.Button
    Friend WithEvents BT_Edit As System.Windows.Forms.Button
    Friend WithEvents BT_New As System.Windows.Forms.Button
    Friend WithEvents BT_Delete As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Profiles = New System.Windows.Forms.Label
        Me.LB_Profiles = New Pronto.Controls.ListBox
        Me.BT_Use = New System.Windows.Forms.Button
        Me.BT_Edit = New System.Windows.Forms.Button
        Me.BT_New = New System.Windows.Forms.Button
        Me.BT_Delete = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Profiles
        '
        Me.L_Profiles.Location = New System.Drawing.Point(8, 4)
        Me.L_Profiles.Name = "L_Profiles"
        Me.L_Profiles.Size = New System.Drawing.Size(100, 20)
        Me.L_Profiles.Text = "&profiles:"
        '
        'LB_Profiles
        '
        Me.LB_Profiles.Location = New System.Drawing.Point(8, 26)
        Me.LB_Profiles.Name = "LB_Profiles"
        Me.LB_Profiles.Size = New System.Drawing.Size(258, 100)
        Me.LB_Profiles.TabIndex = 5
        '
        'BT_Use
        '
        Me.BT_Use.Location = New System.Drawing.Point(8, 134)
        Me.BT_Use.Name = "BT_Use"
        Me.BT_Use.Size = New System.Drawing.Size(124, 20)
        Me.BT_Use.TabIndex = 4
        Me.BT_Use.Text = "use"
        '
        'BT_Edit
        '
        Me.BT_Edit.Location = New System.Drawing.Point(142, 134)
        Me.BT_Edit.Name = "BT_Edit"
        Me.BT_Edit.Size = New System.Drawing.Size(124, 20)
        Me.BT_Edit.TabIndex = 3
        Me.BT_Edit.Text = "edit"
        '
        'BT_New
        '
        Me.BT_New.Location = New System.Drawing.Point(8, 160)
        Me.BT_New.Name = "BT_New"
        Me.BT_New.Size = New System.Drawing.Size(124, 20)
        Me.BT_New.TabIndex = 2
        Me.BT_New.Text = "new"
        '
        'BT_Delete
        '
        Me.BT_Delete.Location = New System.Drawing.Point(142, 160)
        Me.BT_Delete.Name = "BT_Delete"
        Me.BT_Delete.Size = New System.Drawing.Size(124, 20)
        Me.BT_Delete.TabIndex = 1
        Me.BT_Delete.Text = "delete"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(100, 190)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'IOProfiles
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 220)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_Delete)
        Me.Controls.Add(Me.BT_New)
        Me.Controls.Add(Me.BT_Edit)
        Me.Controls.Add(Me.BT_Use)
        Me.Controls.Add(Me.LB_Profiles)
        Me.Controls.Add(Me.L_Profiles)
        Me.Name = "IOProfiles"
        Me.Text = "IO profiles"
        Me.ResumeLayout(False)

    End Sub

End Class
