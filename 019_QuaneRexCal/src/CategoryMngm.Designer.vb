Partial Class CategoryMngm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_MyCategories As System.Windows.Forms.Label
    Friend WithEvents LB_MyCategories As System.Windows.Forms.ListBox
    Friend WithEvents BT_AddNew As System.Windows.Forms.Button
    Friend WithEvents BT_Delete As System.Windows.Forms.Button
    Friend WithEvents BT_AddSelected As System.Windows.Forms.Button
    Friend WithEvents LB_OtherUsedCategories As System.Windows.Forms.ListBox
    Friend WithEvents L_OtherUsedCategories As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_MyCategories = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.LB_MyCategories = New System.Windows.Forms.ListBox
        Me.BT_AddNew = New System.Windows.Forms.Button
        Me.BT_Delete = New System.Windows.Forms.Button
        Me.BT_AddSelected = New System.Windows.Forms.Button
        Me.LB_OtherUsedCategories = New System.Windows.Forms.ListBox
        Me.L_OtherUsedCategories = New System.Windows.Forms.Label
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
        'L_MyCategories
        '
        Me.L_MyCategories.Location = New System.Drawing.Point(20, 0)
        Me.L_MyCategories.Name = "L_MyCategories"
        Me.L_MyCategories.Size = New System.Drawing.Size(275, 20)
        Me.L_MyCategories.Text = "my categories"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(64, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'LB_MyCategories
        '
        Me.LB_MyCategories.Location = New System.Drawing.Point(20, 21)
        Me.LB_MyCategories.Name = "LB_MyCategories"
        Me.LB_MyCategories.Size = New System.Drawing.Size(149, 50)
        Me.LB_MyCategories.TabIndex = 7
        '
        'BT_AddNew
        '
        Me.BT_AddNew.Location = New System.Drawing.Point(204, 21)
        Me.BT_AddNew.Name = "BT_AddNew"
        Me.BT_AddNew.Size = New System.Drawing.Size(86, 20)
        Me.BT_AddNew.TabIndex = 8
        Me.BT_AddNew.Text = "add new..."
        '
        'BT_Delete
        '
        Me.BT_Delete.Location = New System.Drawing.Point(204, 51)
        Me.BT_Delete.Name = "BT_Delete"
        Me.BT_Delete.Size = New System.Drawing.Size(86, 20)
        Me.BT_Delete.TabIndex = 9
        Me.BT_Delete.Text = "delete"
        '
        'BT_AddSelected
        '
        Me.BT_AddSelected.Location = New System.Drawing.Point(204, 98)
        Me.BT_AddSelected.Name = "BT_AddSelected"
        Me.BT_AddSelected.Size = New System.Drawing.Size(86, 21)
        Me.BT_AddSelected.TabIndex = 11
        Me.BT_AddSelected.Text = "add selected to my categories"
        '
        'LB_OtherUsedCategories
        '
        Me.LB_OtherUsedCategories.Location = New System.Drawing.Point(20, 98)
        Me.LB_OtherUsedCategories.Name = "LB_OtherUsedCategories"
        Me.LB_OtherUsedCategories.Size = New System.Drawing.Size(149, 50)
        Me.LB_OtherUsedCategories.TabIndex = 13
        '
        'L_OtherUsedCategories
        '
        Me.L_OtherUsedCategories.Location = New System.Drawing.Point(20, 77)
        Me.L_OtherUsedCategories.Name = "L_OtherUsedCategories"
        Me.L_OtherUsedCategories.Size = New System.Drawing.Size(275, 20)
        Me.L_OtherUsedCategories.Text = "other used categories"
        '
        'CategoryMngm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.Controls.Add(Me.LB_OtherUsedCategories)
        Me.Controls.Add(Me.L_OtherUsedCategories)
        Me.Controls.Add(Me.BT_AddSelected)
        Me.Controls.Add(Me.BT_Delete)
        Me.Controls.Add(Me.BT_AddNew)
        Me.Controls.Add(Me.LB_MyCategories)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.L_MyCategories)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "CategoryMngm"
        Me.Text = "category management"
        Me.ResumeLayout(False)

    End Sub

End Class
