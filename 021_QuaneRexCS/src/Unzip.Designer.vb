Partial Class Unzip
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Die Dispose-Methode ist zum Bereinigen der Komponentenliste vom Form-Designer überschrieben worden.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Browse As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Folder As System.Windows.Forms.Label
    Friend WithEvents TB_Folder As Pronto.Controls.TextBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Browse = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Folder = New System.Windows.Forms.Label
        Me.TB_Folder = New Pronto.Controls.TextBox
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
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(104, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(104, 20)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Folder
        '
        Me.L_Folder.Location = New System.Drawing.Point(16, 8)
        Me.L_Folder.Name = "L_Folder"
        Me.L_Folder.Size = New System.Drawing.Size(100, 16)
        Me.L_Folder.Text = "unzip to &folder"
        '
        'TB_Folder
        '
        Me.TB_Folder.Location = New System.Drawing.Point(16, 28)
        Me.TB_Folder.Name = "TB_Folder"
        Me.TB_Folder.NonLiteraryContext = True
        Me.TB_Folder.Size = New System.Drawing.Size(208, 23)
        Me.TB_Folder.TabIndex = 6
        '
        'Unzip
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 183)
        Me.ControlBox = False
        Me.Controls.Add(Me.TB_Folder)
        Me.Controls.Add(Me.L_Folder)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Browse)
        Me.Name = "Unzip"
        Me.Text = "unzip"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
