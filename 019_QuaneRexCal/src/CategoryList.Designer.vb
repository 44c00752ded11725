Partial Class CategoryList
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_MyCategories As System.Windows.Forms.Label
    Friend WithEvents LB_MyCategories As System.Windows.Forms.ListBox
    Friend WithEvents BT_Add As System.Windows.Forms.Button
    Friend WithEvents BT_Remove As System.Windows.Forms.Button
    Friend WithEvents BT_EditList As System.Windows.Forms.Button
    Friend WithEvents L_SelectedCategories As System.Windows.Forms.Label
    Friend WithEvents LB_SelectedCategories As System.Windows.Forms.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_MyCategories = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.LB_MyCategories = New System.Windows.Forms.ListBox
        Me.BT_Add = New System.Windows.Forms.Button
        Me.BT_Remove = New System.Windows.Forms.Button
        Me.BT_EditList = New System.Windows.Forms.Button
        Me.L_SelectedCategories = New System.Windows.Forms.Label
        Me.LB_SelectedCategories = New System.Windows.Forms.ListBox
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
        'BT_Add
        '
        Me.BT_Add.Location = New System.Drawing.Point(204, 21)
        Me.BT_Add.Name = "BT_Add"
        Me.BT_Add.Size = New System.Drawing.Size(86, 20)
        Me.BT_Add.TabIndex = 8
        Me.BT_Add.Text = "add"
        '
        'BT_Remove
        '
        Me.BT_Remove.Location = New System.Drawing.Point(204, 120)
        Me.BT_Remove.Name = "BT_Remove"
        Me.BT_Remove.Size = New System.Drawing.Size(86, 20)
        Me.BT_Remove.TabIndex = 9
        Me.BT_Remove.Text = "remove"
        '
        'BT_EditList
        '
        Me.BT_EditList.Location = New System.Drawing.Point(204, 47)
        Me.BT_EditList.Name = "BT_EditList"
        Me.BT_EditList.Size = New System.Drawing.Size(86, 21)
        Me.BT_EditList.TabIndex = 11
        Me.BT_EditList.Text = "edit list..."
        '
        'L_SelectedCategories
        '
        Me.L_SelectedCategories.Location = New System.Drawing.Point(20, 74)
        Me.L_SelectedCategories.Name = "L_SelectedCategories"
        Me.L_SelectedCategories.Size = New System.Drawing.Size(270, 20)
        Me.L_SelectedCategories.Text = "selected categories:"
        '
        'LB_SelectedCategories
        '
        Me.LB_SelectedCategories.Location = New System.Drawing.Point(20, 90)
        Me.LB_SelectedCategories.Name = "LB_SelectedCategories"
        Me.LB_SelectedCategories.Size = New System.Drawing.Size(149, 50)
        Me.LB_SelectedCategories.TabIndex = 19
        '
        'CategoryList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.Controls.Add(Me.LB_SelectedCategories)
        Me.Controls.Add(Me.L_SelectedCategories)
        Me.Controls.Add(Me.BT_EditList)
        Me.Controls.Add(Me.BT_Remove)
        Me.Controls.Add(Me.BT_Add)
        Me.Controls.Add(Me.LB_MyCategories)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.L_MyCategories)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "CategoryList"
        Me.Text = "categories"
        Me.ResumeLayout(False)

    End Sub

End Class
