Partial Class FavBrailleCodesList
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Favourites As System.Windows.Forms.Label
    Friend WithEvents LB_Favourites As Pronto.Controls.ListBox
    Friend WithEvents BT_Delete As System.Windows.Forms.Button
    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_ReadingCode As System.Windows.Forms.Label
    Friend WithEvents LB_ReadingCode As Pronto.Controls.ListBox
    Friend WithEvents L_WritingCode As System.Windows.Forms.Label
    Friend WithEvents LB_WritingCode As Pronto.Controls.ListBox
    Friend WithEvents BT_Add As System.Windows.Forms.Button
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button

    'Erforderlich für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Favourites = New System.Windows.Forms.Label
        Me.LB_Favourites = New Pronto.Controls.ListBox
        Me.BT_Delete = New System.Windows.Forms.Button
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.L_ReadingCode = New System.Windows.Forms.Label
        Me.LB_ReadingCode = New Pronto.Controls.ListBox
        Me.L_WritingCode = New System.Windows.Forms.Label
        Me.LB_WritingCode = New Pronto.Controls.ListBox
        Me.BT_Add = New System.Windows.Forms.Button
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'L_Favourites
        '
        Me.L_Favourites.Location = New System.Drawing.Point(8, 4)
        Me.L_Favourites.Name = "L_Favourites"
        Me.L_Favourites.Size = New System.Drawing.Size(100, 20)
        Me.L_Favourites.Text = "&favourites:"
        '
        'LB_Favourites
        '
        Me.LB_Favourites.Location = New System.Drawing.Point(122, 4)
        Me.LB_Favourites.Name = "LB_Favourites"
        Me.LB_Favourites.Size = New System.Drawing.Size(144, 40)
        Me.LB_Favourites.TabIndex = 7
        '
        'BT_Delete
        '
        Me.BT_Delete.Location = New System.Drawing.Point(122, 48)
        Me.BT_Delete.Name = "BT_Delete"
        Me.BT_Delete.Size = New System.Drawing.Size(144, 20)
        Me.BT_Delete.TabIndex = 6
        Me.BT_Delete.Text = "delete"
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(8, 74)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(100, 20)
        Me.L_Name.Text = "&name:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(122, 74)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.Size = New System.Drawing.Size(144, 23)
        Me.TB_Name.TabIndex = 5
        '
        'L_ReadingCode
        '
        Me.L_ReadingCode.Location = New System.Drawing.Point(8, 102)
        Me.L_ReadingCode.Name = "L_ReadingCode"
        Me.L_ReadingCode.Size = New System.Drawing.Size(100, 20)
        Me.L_ReadingCode.Text = "&reading code:"
        '
        'LB_ReadingCode
        '
        Me.LB_ReadingCode.Location = New System.Drawing.Point(122, 102)
        Me.LB_ReadingCode.Name = "LB_ReadingCode"
        Me.LB_ReadingCode.Size = New System.Drawing.Size(144, 40)
        Me.LB_ReadingCode.TabIndex = 4
        '
        'L_WritingCode
        '
        Me.L_WritingCode.Location = New System.Drawing.Point(8, 146)
        Me.L_WritingCode.Name = "L_WritingCode"
        Me.L_WritingCode.Size = New System.Drawing.Size(100, 20)
        Me.L_WritingCode.Text = "&writing code:"
        '
        'LB_WritingCode
        '
        Me.LB_WritingCode.Location = New System.Drawing.Point(122, 146)
        Me.LB_WritingCode.Name = "LB_WritingCode"
        Me.LB_WritingCode.Size = New System.Drawing.Size(144, 40)
        Me.LB_WritingCode.TabIndex = 3
        '
        'BT_Add
        '
        Me.BT_Add.Location = New System.Drawing.Point(122, 190)
        Me.BT_Add.Name = "BT_Add"
        Me.BT_Add.Size = New System.Drawing.Size(144, 20)
        Me.BT_Add.TabIndex = 2
        Me.BT_Add.Text = "add"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(48, 220)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 1
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(144, 220)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 0
        Me.BT_Cancel.Text = "cancel"
        '
        'FavBrailleCodesList
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(274, 250)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.BT_Add)
        Me.Controls.Add(Me.LB_WritingCode)
        Me.Controls.Add(Me.L_WritingCode)
        Me.Controls.Add(Me.LB_ReadingCode)
        Me.Controls.Add(Me.L_ReadingCode)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Controls.Add(Me.BT_Delete)
        Me.Controls.Add(Me.LB_Favourites)
        Me.Controls.Add(Me.L_Favourites)
        Me.Name = "FavBrailleCodesList"
        Me.Text = "favourite braille codes"
        Me.ResumeLayout(False)

    End Sub

End Class
