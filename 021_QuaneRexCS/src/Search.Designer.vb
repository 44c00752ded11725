Partial Class Search
    Inherits System.Windows.Forms.Form

    Friend WithEvents BT_Browse As System.Windows.Forms.Button
    Friend WithEvents L_Folder As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Found As System.Windows.Forms.Label
    Friend WithEvents LB_Found As System.Windows.Forms.ListBox
    Friend WithEvents TB_SearchPattern As Pronto.Controls.TextBox
    Friend WithEvents L_SearchPattern As System.Windows.Forms.Label
    Friend WithEvents BT_Jump As System.Windows.Forms.Button
    Friend WithEvents TB_Folder As Pronto.Controls.TextBox

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten mit dem Windows Form-Designer ist möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Browse = New System.Windows.Forms.Button
        Me.L_Folder = New System.Windows.Forms.Label
        Me.TB_Folder = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Found = New System.Windows.Forms.Label
        Me.LB_Found = New System.Windows.Forms.ListBox
        Me.TB_SearchPattern = New Pronto.Controls.TextBox
        Me.L_SearchPattern = New System.Windows.Forms.Label
        Me.BT_Jump = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Browse
        '
        Me.BT_Browse.Location = New System.Drawing.Point(232, 28)
        Me.BT_Browse.Name = "BT_Browse"
        Me.BT_Browse.Size = New System.Drawing.Size(72, 20)
        Me.BT_Browse.TabIndex = 5
        Me.BT_Browse.Text = "&browse"
        '
        'L_Folder
        '
        Me.L_Folder.Location = New System.Drawing.Point(16, 8)
        Me.L_Folder.Name = "L_Folder"
        Me.L_Folder.Size = New System.Drawing.Size(100, 16)
        Me.L_Folder.Text = "search in &folder"
        '
        'TB_Folder
        '
        Me.TB_Folder.Location = New System.Drawing.Point(16, 28)
        Me.TB_Folder.Name = "TB_Folder"
        Me.TB_Folder.NonLiteraryContext = True
        Me.TB_Folder.Size = New System.Drawing.Size(208, 23)
        Me.TB_Folder.TabIndex = 6
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(162, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(240, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(64, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Found
        '
        Me.L_Found.Location = New System.Drawing.Point(16, 84)
        Me.L_Found.Name = "L_Found"
        Me.L_Found.Size = New System.Drawing.Size(100, 20)
        Me.L_Found.Text = "found"
        '
        'LB_Found
        '
        Me.LB_Found.Location = New System.Drawing.Point(119, 84)
        Me.LB_Found.Name = "LB_Found"
        Me.LB_Found.Size = New System.Drawing.Size(185, 66)
        Me.LB_Found.TabIndex = 13
        '
        'TB_SearchPattern
        '
        Me.TB_SearchPattern.Location = New System.Drawing.Point(119, 54)
        Me.TB_SearchPattern.Name = "TB_SearchPattern"
        Me.TB_SearchPattern.Size = New System.Drawing.Size(185, 23)
        Me.TB_SearchPattern.TabIndex = 11
        '
        'L_SearchPattern
        '
        Me.L_SearchPattern.Location = New System.Drawing.Point(16, 54)
        Me.L_SearchPattern.Name = "L_SearchPattern"
        Me.L_SearchPattern.Size = New System.Drawing.Size(100, 16)
        Me.L_SearchPattern.Text = "search-&pattern"
        '
        'BT_Jump
        '
        Me.BT_Jump.Enabled = False
        Me.BT_Jump.Location = New System.Drawing.Point(16, 152)
        Me.BT_Jump.Name = "BT_Jump"
        Me.BT_Jump.Size = New System.Drawing.Size(140, 20)
        Me.BT_Jump.TabIndex = 16
        Me.BT_Jump.Text = "jump to selected item"
        '
        'Search
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.BT_Jump)
        Me.Controls.Add(Me.L_Found)
        Me.Controls.Add(Me.LB_Found)
        Me.Controls.Add(Me.TB_SearchPattern)
        Me.Controls.Add(Me.L_SearchPattern)
        Me.Controls.Add(Me.TB_Folder)
        Me.Controls.Add(Me.L_Folder)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Browse)
        Me.Name = "Search"
        Me.Text = "search"
        Me.ResumeLayout(False)

    End Sub

End Class
