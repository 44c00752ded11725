Option Explicit On 
Option Strict On

Partial Public Class FileProperties
    Inherits System.Windows.Forms.Form
    'Form überschreibt den Löschvorgang der Basisklasse und führt Bereinigungen durch.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents L_Size As System.Windows.Forms.Label
    Friend WithEvents TB_Size As Pronto.Controls.TextBox
    Friend WithEvents L_Date As System.Windows.Forms.Label
    Friend WithEvents TB_Date As Pronto.Controls.TextBox
    Friend WithEvents L_Byte As System.Windows.Forms.Label
    '--------------------------------------
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.L_Name = New System.Windows.Forms.Label()
        Me.TB_Name = New Pronto.Controls.TextBox()
        Me.L_Path = New System.Windows.Forms.Label()
        Me.TB_Path = New Pronto.Controls.TextBox()
        Me.CB_Readonly = New System.Windows.Forms.CheckBox()
        Me.CB_Hidden = New System.Windows.Forms.CheckBox()
        Me.CB_System = New System.Windows.Forms.CheckBox()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.BT_Cancel = New System.Windows.Forms.Button()
        Me.L_Size = New System.Windows.Forms.Label()
        Me.TB_Size = New Pronto.Controls.TextBox()
        Me.L_Date = New System.Windows.Forms.Label()
        Me.TB_Date = New Pronto.Controls.TextBox()
        Me.L_Byte = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'L_Name
        '
        Me.L_Name.Location = New System.Drawing.Point(8, 8)
        Me.L_Name.Name = "L_Name"
        Me.L_Name.Size = New System.Drawing.Size(48, 16)
        Me.L_Name.Text = "&name:"
        '
        'TB_Name
        '
        Me.TB_Name.Location = New System.Drawing.Point(72, 8)
        Me.TB_Name.Name = "TB_Name"
        Me.TB_Name.NonLiteraryContext = True
        Me.TB_Name.Size = New System.Drawing.Size(100, 23)
        Me.TB_Name.TabIndex = 12
        '
        'L_Path
        '
        Me.L_Path.Location = New System.Drawing.Point(8, 37)
        Me.L_Path.Name = "L_Path"
        Me.L_Path.Size = New System.Drawing.Size(48, 16)
        Me.L_Path.Text = "&path:"
        '
        'TB_Path
        '
        Me.TB_Path.Location = New System.Drawing.Point(72, 37)
        Me.TB_Path.Name = "TB_Path"
        Me.TB_Path.NonLiteraryContext = True
        Me.TB_Path.ReadOnly = True
        Me.TB_Path.Size = New System.Drawing.Size(100, 23)
        Me.TB_Path.TabIndex = 10
        '
        'CB_Readonly
        '
        Me.CB_Readonly.Location = New System.Drawing.Point(8, 118)
        Me.CB_Readonly.Name = "CB_Readonly"
        Me.CB_Readonly.Size = New System.Drawing.Size(100, 24)
        Me.CB_Readonly.TabIndex = 9
        Me.CB_Readonly.Text = "&readonly"
        '
        'CB_Hidden
        '
        Me.CB_Hidden.Location = New System.Drawing.Point(8, 139)
        Me.CB_Hidden.Name = "CB_Hidden"
        Me.CB_Hidden.Size = New System.Drawing.Size(100, 24)
        Me.CB_Hidden.TabIndex = 8
        Me.CB_Hidden.Text = "&hidden"
        '
        'CB_System
        '
        Me.CB_System.Location = New System.Drawing.Point(8, 158)
        Me.CB_System.Name = "CB_System"
        Me.CB_System.Size = New System.Drawing.Size(100, 24)
        Me.CB_System.TabIndex = 7
        Me.CB_System.Text = "s&ystem"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(142, 170)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 24)
        Me.BT_OK.TabIndex = 6
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(231, 170)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 24)
        Me.BT_Cancel.TabIndex = 5
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Size
        '
        Me.L_Size.Location = New System.Drawing.Point(8, 66)
        Me.L_Size.Name = "L_Size"
        Me.L_Size.Size = New System.Drawing.Size(48, 20)
        Me.L_Size.Text = "&size:"
        '
        'TB_Size
        '
        Me.TB_Size.Location = New System.Drawing.Point(72, 66)
        Me.TB_Size.Name = "TB_Size"
        Me.TB_Size.ReadOnly = True
        Me.TB_Size.Size = New System.Drawing.Size(100, 20)
        Me.TB_Size.TabIndex = 3
        '
        'L_Date
        '
        Me.L_Date.Location = New System.Drawing.Point(8, 92)
        Me.L_Date.Name = "L_Date"
        Me.L_Date.Size = New System.Drawing.Size(48, 20)
        Me.L_Date.Text = "&date:"
        '
        'TB_Date
        '
        Me.TB_Date.Location = New System.Drawing.Point(72, 92)
        Me.TB_Date.Name = "TB_Date"
        Me.TB_Date.ReadOnly = True
        Me.TB_Date.Size = New System.Drawing.Size(100, 20)
        Me.TB_Date.TabIndex = 1
        '
        'L_Byte
        '
        Me.L_Byte.Location = New System.Drawing.Point(178, 66)
        Me.L_Byte.Name = "L_Byte"
        Me.L_Byte.Size = New System.Drawing.Size(72, 20)
        Me.L_Byte.Text = "byte"
        '
        'FileProperties
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(306, 203)
        Me.Controls.Add(Me.L_Byte)
        Me.Controls.Add(Me.TB_Date)
        Me.Controls.Add(Me.L_Date)
        Me.Controls.Add(Me.TB_Size)
        Me.Controls.Add(Me.L_Size)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.CB_System)
        Me.Controls.Add(Me.CB_Hidden)
        Me.Controls.Add(Me.CB_Readonly)
        Me.Controls.Add(Me.TB_Path)
        Me.Controls.Add(Me.L_Path)
        Me.Controls.Add(Me.TB_Name)
        Me.Controls.Add(Me.L_Name)
        Me.Name = "FileProperties"
        Me.Text = "File Properties _OR_ Rename File"
        Me.ResumeLayout(False)

    End Sub

End Class
