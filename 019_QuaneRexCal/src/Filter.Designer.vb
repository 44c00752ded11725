Partial Class Filter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents TB_ShownCategories As Pronto.Controls.TextBox
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_ShownCategories As System.Windows.Forms.Label
    Friend WithEvents CB_Continuations As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents LB_Recurrence As System.Windows.Forms.ListBox
    Friend WithEvents L_Recurrence As System.Windows.Forms.Label
    Friend WithEvents L_Sensitivity As System.Windows.Forms.Label
    Friend WithEvents LB_Sensitivity As System.Windows.Forms.ListBox
    Friend WithEvents CB_ShowSpecifiedCategoriesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents CB_HideSpecifiedCategories As System.Windows.Forms.CheckBox
    Friend WithEvents TB_HiddenCategories As Pronto.Controls.TextBox
    Friend WithEvents L_HiddenCategories As System.Windows.Forms.Label
    Friend WithEvents BT_SelectShownCategories As System.Windows.Forms.Button
    Friend WithEvents BT_SelectHiddenCategories As System.Windows.Forms.Button
    Friend WithEvents CB_ShowAll As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_ShownCategories = New System.Windows.Forms.Label
        Me.TB_ShownCategories = New Pronto.Controls.TextBox
        Me.CB_Continuations = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.CB_ShowAll = New System.Windows.Forms.CheckBox
        Me.LB_Recurrence = New System.Windows.Forms.ListBox
        Me.L_Recurrence = New System.Windows.Forms.Label
        Me.L_Sensitivity = New System.Windows.Forms.Label
        Me.LB_Sensitivity = New System.Windows.Forms.ListBox
        Me.CB_ShowSpecifiedCategoriesOnly = New System.Windows.Forms.CheckBox
        Me.CB_HideSpecifiedCategories = New System.Windows.Forms.CheckBox
        Me.TB_HiddenCategories = New Pronto.Controls.TextBox
        Me.L_HiddenCategories = New System.Windows.Forms.Label
        Me.BT_SelectShownCategories = New System.Windows.Forms.Button
        Me.BT_SelectHiddenCategories = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(184, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 6
        Me.BT_Cancel.Text = "cancel"
        '
        'L_ShownCategories
        '
        Me.L_ShownCategories.Location = New System.Drawing.Point(117, 104)
        Me.L_ShownCategories.Name = "L_ShownCategories"
        Me.L_ShownCategories.Size = New System.Drawing.Size(51, 20)
        Me.L_ShownCategories.Text = "shown categories:"
        '
        'TB_ShownCategories
        '
        Me.TB_ShownCategories.Location = New System.Drawing.Point(169, 104)
        Me.TB_ShownCategories.Name = "TB_ShownCategories"
        Me.TB_ShownCategories.Size = New System.Drawing.Size(87, 23)
        Me.TB_ShownCategories.TabIndex = 4
        '
        'CB_Continuations
        '
        Me.CB_Continuations.Checked = True
        Me.CB_Continuations.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_Continuations.Location = New System.Drawing.Point(4, 87)
        Me.CB_Continuations.Name = "CB_Continuations"
        Me.CB_Continuations.Size = New System.Drawing.Size(160, 20)
        Me.CB_Continuations.TabIndex = 3
        Me.CB_Continuations.Text = "show continuations"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(64, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'CB_ShowAll
        '
        Me.CB_ShowAll.Location = New System.Drawing.Point(4, 5)
        Me.CB_ShowAll.Name = "CB_ShowAll"
        Me.CB_ShowAll.Size = New System.Drawing.Size(160, 20)
        Me.CB_ShowAll.TabIndex = 0
        Me.CB_ShowAll.Text = "show all"
        '
        'LB_Recurrence
        '
        Me.LB_Recurrence.Location = New System.Drawing.Point(147, 25)
        Me.LB_Recurrence.Name = "LB_Recurrence"
        Me.LB_Recurrence.Size = New System.Drawing.Size(164, 34)
        Me.LB_Recurrence.TabIndex = 7
        '
        'L_Recurrence
        '
        Me.L_Recurrence.Location = New System.Drawing.Point(24, 25)
        Me.L_Recurrence.Name = "L_Recurrence"
        Me.L_Recurrence.Size = New System.Drawing.Size(112, 20)
        Me.L_Recurrence.Text = "recurrence:"
        '
        'L_Sensitivity
        '
        Me.L_Sensitivity.Location = New System.Drawing.Point(24, 59)
        Me.L_Sensitivity.Name = "L_Sensitivity"
        Me.L_Sensitivity.Size = New System.Drawing.Size(112, 20)
        Me.L_Sensitivity.Text = "sensitivity:"
        '
        'LB_Sensitivity
        '
        Me.LB_Sensitivity.Location = New System.Drawing.Point(147, 59)
        Me.LB_Sensitivity.Name = "LB_Sensitivity"
        Me.LB_Sensitivity.Size = New System.Drawing.Size(164, 34)
        Me.LB_Sensitivity.TabIndex = 10
        '
        'CB_ShowSpecifiedCategoriesOnly
        '
        Me.CB_ShowSpecifiedCategoriesOnly.Location = New System.Drawing.Point(4, 104)
        Me.CB_ShowSpecifiedCategoriesOnly.Name = "CB_ShowSpecifiedCategoriesOnly"
        Me.CB_ShowSpecifiedCategoriesOnly.Size = New System.Drawing.Size(112, 20)
        Me.CB_ShowSpecifiedCategoriesOnly.TabIndex = 12
        Me.CB_ShowSpecifiedCategoriesOnly.Text = "show appointments of  specified categories only"
        '
        'CB_HideSpecifiedCategories
        '
        Me.CB_HideSpecifiedCategories.Location = New System.Drawing.Point(4, 128)
        Me.CB_HideSpecifiedCategories.Name = "CB_HideSpecifiedCategories"
        Me.CB_HideSpecifiedCategories.Size = New System.Drawing.Size(112, 20)
        Me.CB_HideSpecifiedCategories.TabIndex = 15
        Me.CB_HideSpecifiedCategories.Text = "hide appointments of specified categories"
        '
        'TB_HiddenCategories
        '
        Me.TB_HiddenCategories.Location = New System.Drawing.Point(169, 128)
        Me.TB_HiddenCategories.Name = "TB_HiddenCategories"
        Me.TB_HiddenCategories.Size = New System.Drawing.Size(87, 23)
        Me.TB_HiddenCategories.TabIndex = 14
        '
        'L_HiddenCategories
        '
        Me.L_HiddenCategories.Location = New System.Drawing.Point(117, 128)
        Me.L_HiddenCategories.Name = "L_HiddenCategories"
        Me.L_HiddenCategories.Size = New System.Drawing.Size(51, 20)
        Me.L_HiddenCategories.Text = "hidden categories:"
        '
        'BT_SelectShownCategories
        '
        Me.BT_SelectShownCategories.Location = New System.Drawing.Point(262, 104)
        Me.BT_SelectShownCategories.Name = "BT_SelectShownCategories"
        Me.BT_SelectShownCategories.Size = New System.Drawing.Size(46, 23)
        Me.BT_SelectShownCategories.TabIndex = 20
        Me.BT_SelectShownCategories.Text = "select categories..."
        '
        'BT_SelectHiddenCategories
        '
        Me.BT_SelectHiddenCategories.Location = New System.Drawing.Point(262, 128)
        Me.BT_SelectHiddenCategories.Name = "BT_SelectHiddenCategories"
        Me.BT_SelectHiddenCategories.Size = New System.Drawing.Size(46, 23)
        Me.BT_SelectHiddenCategories.TabIndex = 21
        Me.BT_SelectHiddenCategories.Text = "select categories..."
        '
        'Filter
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.Controls.Add(Me.BT_SelectHiddenCategories)
        Me.Controls.Add(Me.BT_SelectShownCategories)
        Me.Controls.Add(Me.CB_HideSpecifiedCategories)
        Me.Controls.Add(Me.TB_HiddenCategories)
        Me.Controls.Add(Me.L_HiddenCategories)
        Me.Controls.Add(Me.CB_ShowSpecifiedCategoriesOnly)
        Me.Controls.Add(Me.L_Sensitivity)
        Me.Controls.Add(Me.LB_Sensitivity)
        Me.Controls.Add(Me.L_Recurrence)
        Me.Controls.Add(Me.LB_Recurrence)
        Me.Controls.Add(Me.CB_ShowAll)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Continuations)
        Me.Controls.Add(Me.TB_ShownCategories)
        Me.Controls.Add(Me.L_ShownCategories)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "Filter"
        Me.Text = "Filter"
        Me.ResumeLayout(False)

    End Sub

End Class
