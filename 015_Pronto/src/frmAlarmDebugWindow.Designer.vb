Partial Class frmAlarmDebugWindow
    Inherits System.Windows.Forms.Form

#Region " Vom Windows Form Designer generierter Code "

    'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Kann mit dem Windows Form-Designer bearbeitet werden.
    'Bearbeiten Sie die Prozedur nicht mit dem Code-Editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(200, 8)
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(96, 20)
        Me.TextBox3.Text = "TextBox3"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(48, 8)
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Text = "TextBox1"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(160, 8)
        Me.Label3.Size = New System.Drawing.Size(40, 20)
        Me.Label3.Text = "alarm:"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(200, 32)
        Me.TextBox4.ReadOnly = True
        Me.TextBox4.Size = New System.Drawing.Size(96, 20)
        Me.TextBox4.Text = "TextBox4"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(1, 8)
        Me.Label2.Size = New System.Drawing.Size(48, 20)
        Me.Label2.Text = "time:"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(48, 32)
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Text = "TextBox2"
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(24, 88)
        Me.ListBox1.Size = New System.Drawing.Size(272, 80)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 64)
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.Text = "AlarmManager:"
        '
        'frmAlarmDebugWindow
        '
        Me.ClientSize = New System.Drawing.Size(306, 184)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.ListBox1)
        Me.Text = "DebugWindow"

    End Sub

#End Region

End Class
