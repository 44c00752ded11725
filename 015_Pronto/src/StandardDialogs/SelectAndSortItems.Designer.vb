Namespace StandardDialogs

Partial Public Class SelectAndSortItems
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents LB_Items As Pronto.Controls.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_Items As System.Windows.Forms.Label
    Friend WithEvents MI_MoveLeft As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveRight As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveToBeginning As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveToEnd As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SetToDefaults As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Show As System.Windows.Forms.MenuItem
    Friend WithEvents L_Prefix As System.Windows.Forms.Label
    Friend WithEvents TB_Prefix As Pronto.Controls.TextBox
    Friend WithEvents L_Postfix As System.Windows.Forms.Label
    Friend WithEvents TB_Postfix As Pronto.Controls.TextBox
    Friend WithEvents MI_Insert As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Delete As System.Windows.Forms.MenuItem
    Friend WithEvents TB_Text As Pronto.Controls.TextBox
    Friend WithEvents L_Text As System.Windows.Forms.Label
    Friend WithEvents MI_Hide As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LB_Items = New Pronto.Controls.ListBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MI_MoveLeft = New System.Windows.Forms.MenuItem
        Me.MI_MoveRight = New System.Windows.Forms.MenuItem
        Me.MI_MoveToBeginning = New System.Windows.Forms.MenuItem
        Me.MI_MoveToEnd = New System.Windows.Forms.MenuItem
        Me.MI_Show = New System.Windows.Forms.MenuItem
        Me.MI_Hide = New System.Windows.Forms.MenuItem
        Me.MI_Insert = New System.Windows.Forms.MenuItem
        Me.MI_Delete = New System.Windows.Forms.MenuItem
        Me.MI_SetToDefaults = New System.Windows.Forms.MenuItem
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_Items = New System.Windows.Forms.Label
        Me.L_Prefix = New System.Windows.Forms.Label
        Me.TB_Prefix = New Pronto.Controls.TextBox
        Me.L_Postfix = New System.Windows.Forms.Label
        Me.TB_Postfix = New Pronto.Controls.TextBox
        Me.TB_Text = New Pronto.Controls.TextBox
        Me.L_Text = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'LB_Items
        '
        Me.LB_Items.Location = New System.Drawing.Point(68, 33)
        Me.LB_Items.Name = "LB_Items"
        Me.LB_Items.Size = New System.Drawing.Size(200, 50)
        Me.LB_Items.TabIndex = 3
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MI_MoveLeft)
        Me.MenuItem1.MenuItems.Add(Me.MI_MoveRight)
        Me.MenuItem1.MenuItems.Add(Me.MI_MoveToBeginning)
        Me.MenuItem1.MenuItems.Add(Me.MI_MoveToEnd)
        Me.MenuItem1.MenuItems.Add(Me.MI_Show)
        Me.MenuItem1.MenuItems.Add(Me.MI_Hide)
        Me.MenuItem1.MenuItems.Add(Me.MI_Insert)
        Me.MenuItem1.MenuItems.Add(Me.MI_Delete)
        Me.MenuItem1.MenuItems.Add(Me.MI_SetToDefaults)
        Me.MenuItem1.Text = "menu"
        '
        'MI_MoveLeft
        '
        Me.MI_MoveLeft.Text = "move left{sc}B'l'89,Q'l'c"
        '
        'MI_MoveRight
        '
        Me.MI_MoveRight.Text = "move right{sc}B'r'89,Q'r'c"
        '
        'MI_MoveToBeginning
        '
        Me.MI_MoveToBeginning.Text = "beginning{sc}B'b'89,Q'b'c"
        '
        'MI_MoveToEnd
        '
        Me.MI_MoveToEnd.Text = "end{sc}B'e'89,Q'e'c"
        '
        'MI_Show
        '
        Me.MI_Show.Text = "&show this element{sc}B's'89,Q's'c"
        '
        'MI_Hide
        '
        Me.MI_Hide.Text = "&hide this element{sc}B'h'89,Q'h'c"
        '
        'MI_Insert
        '
        Me.MI_Insert.Text = "&insert textelement{sc}B'i'89,Q'i'c"
        '
        'MI_Delete
        '
        Me.MI_Delete.Text = "delete this element"
        '
        'MI_SetToDefaults
        '
        Me.MI_SetToDefaults.Text = "set to defaults{sc}B'd'89,Q'd'c"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(66, 166)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(72, 20)
        Me.BT_OK.TabIndex = 2
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(194, 166)
        Me.BT_Cancel.Name = "BT_Cancel"
        Me.BT_Cancel.Size = New System.Drawing.Size(72, 20)
        Me.BT_Cancel.TabIndex = 1
        Me.BT_Cancel.Text = "cancel"
        '
        'L_Items
        '
        Me.L_Items.Location = New System.Drawing.Point(0, 33)
        Me.L_Items.Name = "L_Items"
        Me.L_Items.Size = New System.Drawing.Size(62, 25)
        Me.L_Items.Text = "items:"
        '
        'L_Prefix
        '
        Me.L_Prefix.Location = New System.Drawing.Point(24, 111)
        Me.L_Prefix.Name = "L_Prefix"
        Me.L_Prefix.Size = New System.Drawing.Size(122, 20)
        Me.L_Prefix.Text = "prefix:"
        '
        'TB_Prefix
        '
        Me.TB_Prefix.Location = New System.Drawing.Point(152, 111)
        Me.TB_Prefix.Name = "TB_Prefix"
        Me.TB_Prefix.SayIfEmpty = True
        Me.TB_Prefix.Size = New System.Drawing.Size(72, 23)
        Me.TB_Prefix.TabIndex = 5
        '
        'L_Postfix
        '
        Me.L_Postfix.Location = New System.Drawing.Point(24, 136)
        Me.L_Postfix.Name = "L_Postfix"
        Me.L_Postfix.Size = New System.Drawing.Size(122, 20)
        Me.L_Postfix.Text = "postfix:"
        '
        'TB_Postfix
        '
        Me.TB_Postfix.Location = New System.Drawing.Point(152, 136)
        Me.TB_Postfix.Name = "TB_Postfix"
        Me.TB_Postfix.SayIfEmpty = True
        Me.TB_Postfix.Size = New System.Drawing.Size(72, 23)
        Me.TB_Postfix.TabIndex = 7
        '
        'TB_Text
        '
        Me.TB_Text.Location = New System.Drawing.Point(152, 86)
        Me.TB_Text.Name = "TB_Text"
        Me.TB_Text.Size = New System.Drawing.Size(72, 23)
        Me.TB_Text.TabIndex = 12
        '
        'L_Text
        '
        Me.L_Text.Location = New System.Drawing.Point(24, 86)
        Me.L_Text.Name = "L_Text"
        Me.L_Text.Size = New System.Drawing.Size(122, 20)
        Me.L_Text.Text = "text:"
        '
        'SelectAndSortItems
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(273, 197)
        Me.Controls.Add(Me.TB_Text)
        Me.Controls.Add(Me.L_Text)
        Me.Controls.Add(Me.TB_Postfix)
        Me.Controls.Add(Me.L_Postfix)
        Me.Controls.Add(Me.TB_Prefix)
        Me.Controls.Add(Me.L_Prefix)
        Me.Controls.Add(Me.L_Items)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_Items)
        Me.Menu = Me.MainMenu1
        Me.Name = "SelectAndSortItems"
        Me.Text = "select and sort items"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
