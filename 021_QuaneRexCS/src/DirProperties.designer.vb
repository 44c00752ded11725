Partial Class DirProperties
    Inherits System.Windows.Forms.Form

#Region "Vom Windows Form-Designer generierter Code "

    'UserControl überschreibt die Dispose-Methode, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents L_Name As System.Windows.Forms.Label
    Friend WithEvents TB_Name As Pronto.Controls.TextBox
    Friend WithEvents L_Path As System.Windows.Forms.Label
    Friend WithEvents TB_Path As Pronto.Controls.TextBox
    Friend WithEvents CB_Readonly As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Hidden As System.Windows.Forms.CheckBox
    Friend WithEvents CB_System As System.Windows.Forms.CheckBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Date As System.Windows.Forms.Label
    Friend WithEvents TB_Date As Pronto.Controls.TextBox
    Friend WithEvents BT_SizeInfo As System.Windows.Forms.Button

    ' Wichtig für den Windows Form-Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.L_Name = New System.Windows.Forms.Label
        Me.TB_Name = New Pronto.Controls.TextBox
        Me.L_Path = New System.Windows.Forms.Label
        Me.TB_Path = New Pronto.Controls.TextBox
        Me.CB_Readonly = New System.Windows.Forms.CheckBox
        Me.CB_Hidden = New System.Windows.Forms.CheckBox
        Me.CB_System = New System.Windows.Forms.CheckBox
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Date = New System.Windows.Forms.Label
        Me.BT_SizeInfo = New System.Windows.Forms.Button
        Me.TB_Date = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(12, 6)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(48, 16)
        Me.L_Name.Text = "&name:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(72, 6)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(100, 23)
        Me.TB_Name.TabIndex = 10
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(12, 35)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(72, 35)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(100, 23)
        Me.TB_Path.TabIndex = 8
        '
        'CB_Readonly
        '
        Me.CB_Readonly.Location = New System.Drawing.Point(12, 102)
        Me.CB_Readonly.Name = "CB_Readonly"
        Me.CB_Readonly.Size = New System.Drawing.Size(100, 16)
        Me.CB_Readonly.TabIndex = 7
        Me.CB_Readonly.Text = "&readonly"
        '
        'CB_Hidden
        '
        Me.CB_Hidden.Location = New System.Drawing.Point(12, 124)
        Me.CB_Hidden.Name = "CB_Hidden"
        Me.CB_Hidden.Size = New System.Drawing.Size(100, 16)
        Me.CB_Hidden.TabIndex = 6
        Me.CB_Hidden.Text = "&hidden"
        '
        'CB_System
        '
        Me.CB_System.Location = New System.Drawing.Point(12, 146)
        Me.CB_System.Name = "CB_System"
        Me.CB_System.Size = New System.Drawing.Size(100, 16)
        Me.CB_System.TabIndex = 5
        Me.CB_System.Text = "s&ystem"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(141, 170)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 24)
        Me.BT_OK.TabIndex = 4
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(231, 170)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 24)
        Me.BT_Cancel.TabIndex = 3
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Date
        '
        Me.L_Date.Location = New System.Drawing.Point(12, 64)
        Me.L_Date.Name = "L_Date"
        Me.L_Date.Size = New System.Drawing.Size(48, 20)
        Me.L_Date.Text = "&date:"
        '
        'BT_SizeInfo
        '
        Me.BT_SizeInfo.Location = New System.Drawing.Point(197, 64)
        Me.BT_SizeInfo.Name = "BT_SizeInfo"
        Me.BT_SizeInfo.Size = New System.Drawing.Size(96, 20)
        Me.BT_SizeInfo.TabIndex = 0
        Me.BT_SizeInfo.Text = "&Size Info..."
        '
        'TB_Date
        '
        Me.TB_Date.Location = New System.Drawing.Point(72, 64)
        Me.TB_Date.Name = "TB_Date"
        Me.TB_Date.ReadOnly = True
        Me.TB_Date.Size = New System.Drawing.Size(100, 20)
        Me.TB_Date.TabIndex = 1
        '
        'DirProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(306, 205)
        Me.Controls.Add(Me.BT_SizeInfo)
        Me.Controls.Add(Me.TB_Date)
        Me.Controls.Add(Me.L_Date)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_System)
        Me.Controls.Add(Me.CB_Hidden)
        Me.Controls.Add(Me.CB_Readonly)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "DirProperties"
        Me.Text = "Folder Properties _OR_ Rename Folder"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
