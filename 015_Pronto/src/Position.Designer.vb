<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Position
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_CurrPos = New System.Windows.Forms.Label
        Me.L_NewPos = New System.Windows.Forms.Label
        Me.L_Line = New System.Windows.Forms.Label
        Me.L_Column = New System.Windows.Forms.Label
        Me.L_Page = New System.Windows.Forms.Label
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.TB_Page = New Pronto.Controls.TextBox
        Me.TB_Column = New Pronto.Controls.TextBox
        Me.TB_Line = New Pronto.Controls.TextBox
        Me.TB_NewPos = New Pronto.Controls.TextBox
        Me.TB_CurrPosition = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'L_CurrPos
        '
        Me.L_CurrPos.Location = New System.Drawing.Point(5, 3)
        Me.L_CurrPos.Name = "L_CurrPos"
        Me.L_CurrPos.Size = New System.Drawing.Size(112, 16)
        Me.L_CurrPos.Text = "Current Position"
        '
        'L_NewPos
        '
        Me.L_NewPos.Location = New System.Drawing.Point(21, 32)
        Me.L_NewPos.Name = "L_NewPos"
        Me.L_NewPos.Size = New System.Drawing.Size(100, 16)
        Me.L_NewPos.Text = "New Position"
        '
        'L_Line
        '
        Me.L_Line.Location = New System.Drawing.Point(21, 87)
        Me.L_Line.Name = "L_Line"
        Me.L_Line.Size = New System.Drawing.Size(100, 25)
        Me.L_Line.Text = "Line"
        '
        'L_Column
        '
        Me.L_Column.Location = New System.Drawing.Point(21, 111)
        Me.L_Column.Name = "L_Column"
        Me.L_Column.Size = New System.Drawing.Size(100, 16)
        Me.L_Column.Text = "Column"
        '
        'L_Page
        '
        Me.L_Page.Location = New System.Drawing.Point(21, 63)
        Me.L_Page.Name = "L_Page"
        Me.L_Page.Size = New System.Drawing.Size(100, 16)
        Me.L_Page.Text = "Page"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(72, 153)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(81, 20)
        Me.BT_OK.TabIndex = 25
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(190, 153)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 26
        Me.BT_Cancel.Text = "cancel"
        '
        'TB_Page
        '
        Me.TB_Page.Location = New System.Drawing.Point(139, 63)
        Me.TB_Page.Name = "TB_Page"
        Me.TB_Page.Size = New System.Drawing.Size(102, 23)
        Me.TB_Page.TabIndex = 23
        '
        'TB_Column
        '
        Me.TB_Column.Location = New System.Drawing.Point(139, 111)
        Me.TB_Column.Name = "TB_Column"
        Me.TB_Column.Size = New System.Drawing.Size(102, 23)
        Me.TB_Column.TabIndex = 20
        '
        'TB_Line
        '
        Me.TB_Line.Location = New System.Drawing.Point(139, 87)
        Me.TB_Line.Name = "TB_Line"
        Me.TB_Line.Size = New System.Drawing.Size(102, 23)
        Me.TB_Line.TabIndex = 17
        '
        'TB_NewPos
        '
        Me.TB_NewPos.Location = New System.Drawing.Point(139, 32)
        Me.TB_NewPos.Name = "TB_NewPos"
        Me.TB_NewPos.Size = New System.Drawing.Size(102, 23)
        Me.TB_NewPos.TabIndex = 13
        '
        'TB_CurrPosition
        '
        Me.TB_CurrPosition.Location = New System.Drawing.Point(123, 3)
        Me.TB_CurrPosition.Name = "TB_CurrPosition"
        Me.TB_CurrPosition.ReadOnly = True
        Me.TB_CurrPosition.Size = New System.Drawing.Size(188, 23)
        Me.TB_CurrPosition.TabIndex = 10
        '
        'Position
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(314, 188)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.TB_Page)
        Me.Controls.Add(Me.L_Page)
        Me.Controls.Add(Me.TB_Column)
        Me.Controls.Add(Me.L_Column)
        Me.Controls.Add(Me.TB_Line)
        Me.Controls.Add(Me.L_Line)
        Me.Controls.Add(Me.TB_NewPos)
        Me.Controls.Add(Me.L_NewPos)
        Me.Controls.Add(Me.TB_CurrPosition)
        Me.Controls.Add(Me.L_CurrPos)
        Me.Name = "Position"
        Me.Text = "Position"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TB_CurrPosition As Pronto.Controls.TextBox
    Friend WithEvents L_CurrPos As System.Windows.Forms.Label
    Friend WithEvents TB_NewPos As Pronto.Controls.TextBox
    Friend WithEvents L_NewPos As System.Windows.Forms.Label
    Friend WithEvents TB_Line As Pronto.Controls.TextBox
    Friend WithEvents L_Line As System.Windows.Forms.Label
    Friend WithEvents TB_Column As Pronto.Controls.TextBox
    Friend WithEvents L_Column As System.Windows.Forms.Label
    Friend WithEvents TB_Page As Pronto.Controls.TextBox
    Friend WithEvents L_Page As System.Windows.Forms.Label
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
End Class
