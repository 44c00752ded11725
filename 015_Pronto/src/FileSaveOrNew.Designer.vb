Partial Class FileSaveOrNew
    Inherits System.Windows.Forms.Form

    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents LB_FileType As Pronto.Controls.ListBox
    Friend WithEvents L_FileType As System.Windows.Forms.Label
    Friend WithEvents BT_Browse As System.Windows.Forms.Button

    'Das Formular überschreibt den Löschvorgang der Basisklasse und führt Bereinigungen durch.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.TB_Path = New Pronto.Controls.TextBox
        Me.L_Path = New System.Windows.Forms.Label
        Me.LB_FileType = New Pronto.Controls.ListBox
        Me.L_FileType = New System.Windows.Forms.Label
        Me.BT_Browse = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(198, 160)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 9
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(8, 5)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(72, 20)
        Me.L_Name.Text = "&name:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(80, 5)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(216, 23)
        Me.TB_Name.TabIndex = 7
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(61, 160)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 3
        Me.BT_OK.Text = "OK"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(80, 42)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(216, 23)
        Me.TB_Path.TabIndex = 1
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(8, 42)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'LB_FileType
        '
        Me.LB_FileType.Location = New System.Drawing.Point(80, 129)
        Me.LB_FileType.Name = "LB_FileType"
        Me.LB_FileType.Size = New System.Drawing.Size(216, 23)
        Me.LB_FileType.TabIndex = 10
        '
        'L_FileType
        '
        Me.L_FileType.Location = New System.Drawing.Point(8, 129)
        Me.L_FileType.Name = "L_FileType"
        Me.L_FileType.Size = New System.Drawing.Size(72, 25)
        Me.L_FileType.Text = "File &type:"
        '
        'BT_Browse
        '
        Me.BT_Browse.Location = New System.Drawing.Point(80, 71)
        Me.BT_Browse.Name = "BT_Browse"
        Me.BT_Browse.Size = New System.Drawing.Size(171, 20)
        Me.BT_Browse.TabIndex = 14
        Me.BT_Browse.Text = "Browse"
        '
        'frmFileSaveOrNew
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.BT_Browse)
        Me.Controls.Add(Me.L_FileType)
        Me.Controls.Add(Me.LB_FileType)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "frmFileSaveOrNew"
        Me.Text = "Save File"
        Me.ResumeLayout(False)

    End Sub

End Class
