Partial Class SearchReplace
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form Designer generierter Code "

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_SearchFor As System.Windows.Forms.Label
    Friend WithEvents TB_SearchFor As Pronto.Controls.TextBox
    Friend WithEvents CB_Capitals As System.Windows.Forms.CheckBox
    Friend WithEvents CB_WholeWords As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Backwards As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Replace As System.Windows.Forms.CheckBox
    Friend WithEvents TB_Replace As Pronto.Controls.TextBox
    Friend WithEvents L_Replace As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Kann mit dem Windows Form-Designer bearbeitet werden.
    'Bearbeiten Sie die Prozedur nicht mit dem Code-Editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_SearchFor = New System.Windows.Forms.Label
        Me.TB_SearchFor = New Pronto.Controls.TextBox
        Me.CB_Capitals = New System.Windows.Forms.CheckBox
        Me.CB_WholeWords = New System.Windows.Forms.CheckBox
        Me.CB_Backwards = New System.Windows.Forms.CheckBox
        Me.CB_Replace = New System.Windows.Forms.CheckBox
        Me.TB_Replace = New Pronto.Controls.TextBox
        Me.L_Replace = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(224, 152)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 9
        Me.BT_Cancel.Text = "cancel"
        '
        'L_SearchFor
        '
        Me.L_SearchFor.Location = New System.Drawing.Point(16, 8)
        Me.L_SearchFor.Name = "L_SearchFor"
        Me.L_SearchFor.Size = New System.Drawing.Size(100, 16)
        Me.L_SearchFor.Text = "search &for:"
        '
        'TB_SearchFor
        '
        Me.TB_SearchFor.Location = New System.Drawing.Point(136, 8)
        Me.TB_SearchFor.Name = "TB_SearchFor"
        Me.TB_SearchFor.Size = New System.Drawing.Size(160, 23)
        Me.TB_SearchFor.TabIndex = 7
        '
        'CB_Capitals
        '
        Me.CB_Capitals.Location = New System.Drawing.Point(16, 32)
        Me.CB_Capitals.Name = "CB_Capitals"
        Me.CB_Capitals.Size = New System.Drawing.Size(192, 16)
        Me.CB_Capitals.TabIndex = 6
        Me.CB_Capitals.Text = "&attend capitals"
        '
        'CB_WholeWords
        '
        Me.CB_WholeWords.Location = New System.Drawing.Point(16, 48)
        Me.CB_WholeWords.Name = "CB_WholeWords"
        Me.CB_WholeWords.Size = New System.Drawing.Size(192, 16)
        Me.CB_WholeWords.TabIndex = 5
        Me.CB_WholeWords.Text = "&whole words only"
        '
        'CB_Backwards
        '
        Me.CB_Backwards.Location = New System.Drawing.Point(16, 64)
        Me.CB_Backwards.Name = "CB_Backwards"
        Me.CB_Backwards.Size = New System.Drawing.Size(192, 16)
        Me.CB_Backwards.TabIndex = 4
        Me.CB_Backwards.Text = "search &backwards"
        '
        'CB_Replace
        '
        Me.CB_Replace.Location = New System.Drawing.Point(16, 96)
        Me.CB_Replace.Name = "CB_Replace"
        Me.CB_Replace.Size = New System.Drawing.Size(184, 16)
        Me.CB_Replace.TabIndex = 3
        Me.CB_Replace.Text = "&replace"
        '
        'TB_Replace
        '
        Me.TB_Replace.Location = New System.Drawing.Point(136, 120)
        Me.TB_Replace.Name = "TB_Replace"
        Me.TB_Replace.Size = New System.Drawing.Size(160, 23)
        Me.TB_Replace.TabIndex = 1
        '
        'L_Replace
        '
        Me.L_Replace.Location = New System.Drawing.Point(16, 120)
        Me.L_Replace.Name = "L_Replace"
        Me.L_Replace.Size = New System.Drawing.Size(100, 16)
        Me.L_Replace.Text = "replace wit&h:"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 152)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 0
        Me.BT_OK.Text = "OK"
        '
        'SearchReplace
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 188)
        Me.ControlBox = False
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Replace)
        Me.Controls.Add(Me.L_Replace)
        Me.Controls.Add(Me.CB_Replace)
        Me.Controls.Add(Me.CB_Backwards)
        Me.Controls.Add(Me.CB_WholeWords)
        Me.Controls.Add(Me.CB_Capitals)
        Me.Controls.Add(Me.TB_SearchFor)
        Me.Controls.Add(Me.L_SearchFor)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Name = "frmSearchReplace"
        Me.Text = "search and replace"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
