Partial Public Class ShownParameters
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents LB_ShownParameters As System.Windows.Forms.ListBox
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents BT_Cancel As System.Windows.Forms.Button
    Friend WithEvents L_ShownParameters As System.Windows.Forms.Label
    Friend WithEvents MI_MoveLeft As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveRight As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveToBeginning As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MoveToEnd As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SetToDefaults As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Show As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Hide As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LB_ShownParameters = New System.Windows.Forms.ListBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MI_MoveLeft = New System.Windows.Forms.MenuItem
        Me.MI_MoveRight = New System.Windows.Forms.MenuItem
        Me.MI_MoveToBeginning = New System.Windows.Forms.MenuItem
        Me.MI_MoveToEnd = New System.Windows.Forms.MenuItem
        Me.MI_Show = New System.Windows.Forms.MenuItem
        Me.MI_Hide = New System.Windows.Forms.MenuItem
        Me.MI_SetToDefaults = New System.Windows.Forms.MenuItem
        Me.BT_OK = New System.Windows.Forms.Button
        Me.BT_Cancel = New System.Windows.Forms.Button
        Me.L_ShownParameters = New System.Windows.Forms.Label
        '
        'LB_ShownParameters
        '
        Me.LB_ShownParameters.Location = New System.Drawing.Point(24, 48)
        Me.LB_ShownParameters.Size = New System.Drawing.Size(200, 80)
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
        Me.MenuItem1.MenuItems.Add(Me.MI_SetToDefaults)
        Me.MenuItem1.Text = "menu"
        '
        'MI_MoveLeft
        '
        Me.MI_MoveLeft.Text = "move left  l+B9B8"
        '
        'MI_MoveRight
        '
        Me.MI_MoveRight.Text = "move right r+B9B8"
        '
        'MI_MoveToBeginning
        '
        Me.MI_MoveToBeginning.Text = "beginning b+B9B8"
        '
        'MI_MoveToEnd
        '
        Me.MI_MoveToEnd.Text = "end e+B9B8"
        '
        'MI_Show
        '
        Me.MI_Show.Text = "&show this element s+B9B8"
        '
        'MI_Hide
        '
        Me.MI_Hide.Text = "&hide this element h+B9B8"
        '
        'MI_SetToDefaults
        '
        Me.MI_SetToDefaults.Text = "set to defaults d+B9B8"
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(24, 136)
        Me.BT_OK.Text = "OK"
        '
        'BT_Cancel
        '
        Me.BT_Cancel.Location = New System.Drawing.Point(152, 136)
        Me.BT_Cancel.Text = "cancel"
        '
        'L_ShownParameters
        '
        Me.L_ShownParameters.Location = New System.Drawing.Point(24, 30)
        Me.L_ShownParameters.Size = New System.Drawing.Size(168, 14)
        Me.L_ShownParameters.Text = "shown parameters:"
        '
        'ShownParameters
        '
        Me.ClientSize = New System.Drawing.Size(314, 237)
        Me.Controls.Add(Me.L_ShownParameters)
        Me.Controls.Add(Me.BT_Cancel)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.LB_ShownParameters)
        Me.Menu = Me.MainMenu1
        Me.Text = "shown parameters"

    End Sub

#End Region

End Class
