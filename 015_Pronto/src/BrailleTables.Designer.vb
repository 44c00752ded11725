Partial Class BrailleTables
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents L_InputTable As System.Windows.Forms.Label
    Friend WithEvents L_OutputTable As System.Windows.Forms.Label
    Friend WithEvents LB_InputTable As System.Windows.Forms.ListBox
    Friend WithEvents LB_OutputTable As System.Windows.Forms.ListBox

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten ist nicht mit dem Code-Editor möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.L_InputTable = New System.Windows.Forms.Label()
        Me.L_OutputTable = New System.Windows.Forms.Label()
        Me.LB_InputTable = New System.Windows.Forms.ListBox()
        Me.LB_OutputTable = New System.Windows.Forms.ListBox()
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(164, 160)
        Me.BT_Cancel.Size = New System.Drawing.Size(70, 20)
        Me.BT_Cancel.Text = "cancel"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(74, 160)
        Me.BT_OK.Size = New System.Drawing.Size(70, 20)
        Me.BT_OK.Text = "OK"
        '
        'L_InputTable
        '
        Me.L_InputTable.Location = New System.Drawing.Point(10, 27)
        Me.L_InputTable.Size = New System.Drawing.Size(120, 26)
        Me.L_InputTable.Text = "&input table:"
        '
        'L_OutputTable
        '
        Me.L_OutputTable.Location = New System.Drawing.Point(10, 92)
        Me.L_OutputTable.Size = New System.Drawing.Size(120, 20)
        Me.L_OutputTable.Text = "&output table:"
        '
        'LB_InputTable
        '
        Me.LB_InputTable.Location = New System.Drawing.Point(140, 27)
        Me.LB_InputTable.Size = New System.Drawing.Size(160, 41)
        '
        'LB_OutputTable
        '
        Me.LB_OutputTable.Location = New System.Drawing.Point(140, 92)
        Me.LB_OutputTable.Size = New System.Drawing.Size(160, 41)
        '
        'BrailleTables
        '
        Me.ClientSize = New System.Drawing.Size(314, 188)
        Me.ControlBox = False
        Me.Controls.Add(Me.LB_OutputTable)
        Me.Controls.Add(Me.LB_InputTable)
        Me.Controls.Add(Me.L_OutputTable)
        Me.Controls.Add(Me.L_InputTable)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Text = "Braille Tables"

    End Sub
End Class
