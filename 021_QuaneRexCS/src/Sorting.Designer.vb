Partial Class Sorting
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Die Dispose-Methode ist zum Bereinigen der Komponentenliste vom Form-Designer überschrieben worden.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CB_Backwards As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents LB_SortCriterion As System.Windows.Forms.ListBox
    Friend WithEvents L_SortCriterion As System.Windows.Forms.Label
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    'Hinweis: Der folgende Prozeduraufruf ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CB_Backwards = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.LB_SortCriterion = New System.Windows.Forms.ListBox
        Me.L_SortCriterion = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'CB_Backwards
        '
        Me.CB_Backwards.Location = New System.Drawing.Point(29, 99)
        Me.CB_Backwards.Name = "CB_Backwards"
        Me.CB_Backwards.Size = New System.Drawing.Size(216, 20)
        Me.CB_Backwards.TabIndex = 4
        Me.CB_Backwards.Text = "sort &backwards"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(42, 134)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(132, 134)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'LB_SortCriterion
        '
        Me.LB_SortCriterion.Items.Add("name")
        Me.LB_SortCriterion.Items.Add("size")
        Me.LB_SortCriterion.Items.Add("extension")
        Me.LB_SortCriterion.Items.Add("date")
        Me.LB_SortCriterion.Location = New System.Drawing.Point(132, 12)
        Me.LB_SortCriterion.Name = "LB_SortCriterion"
        Me.LB_SortCriterion.Size = New System.Drawing.Size(100, 66)
        Me.LB_SortCriterion.TabIndex = 5
        '
        'L_SortCriterion
        '
        Me.L_SortCriterion.Location = New System.Drawing.Point(29, 12)
        Me.L_SortCriterion.Name = "L_SortCriterion"
        Me.L_SortCriterion.Size = New System.Drawing.Size(100, 20)
        Me.L_SortCriterion.Text = "sort &criterion"
        '
        'Sorting
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(306, 184)
        Me.Controls.Add(Me.L_SortCriterion)
        Me.Controls.Add(Me.LB_SortCriterion)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_Backwards)
        Me.Name = "Sorting"
        Me.Text = "Sorting"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
