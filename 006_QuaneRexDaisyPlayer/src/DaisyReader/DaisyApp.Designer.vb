Namespace DaisyReader
Partial Class DaisyApp
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Terminate()
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents miSelectStorageMedia As System.Windows.Forms.MenuItem
    Friend WithEvents miExit As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MyMenu As System.Windows.Forms.MainMenu
    Friend WithEvents miGotoPage As System.Windows.Forms.MenuItem
    Friend WithEvents miUpdateBookshelf As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayStop As System.Windows.Forms.MenuItem
    Friend WithEvents miShowBooklist As System.Windows.Forms.MenuItem
    Friend WithEvents miEdit As System.Windows.Forms.MenuItem
    Friend WithEvents miExtras As System.Windows.Forms.MenuItem
    Friend WithEvents miNav As System.Windows.Forms.MenuItem
    Friend WithEvents miElLeft As System.Windows.Forms.MenuItem
    Friend WithEvents miElRight As System.Windows.Forms.MenuItem
    Friend WithEvents miPrevEl As System.Windows.Forms.MenuItem
    Friend WithEvents miNextEl As System.Windows.Forms.MenuItem
    Friend WithEvents miBookEnd As System.Windows.Forms.MenuItem
    Friend WithEvents miInfo As System.Windows.Forms.MenuItem
    Friend WithEvents miBookInfo As System.Windows.Forms.MenuItem
    Friend WithEvents miWhereAmI As System.Windows.Forms.MenuItem
    Friend WithEvents miFind As System.Windows.Forms.MenuItem
    Friend WithEvents miSpeed As System.Windows.Forms.MenuItem
    Friend WithEvents miCloseBook As System.Windows.Forms.MenuItem
    Friend WithEvents miBookmarks As System.Windows.Forms.MenuItem
    Friend WithEvents miGotoBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents miInsertBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents miRmBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents miRmAllBookmarks As System.Windows.Forms.MenuItem
    Friend WithEvents miBookStart As System.Windows.Forms.MenuItem
    Friend WithEvents miFastRewind As System.Windows.Forms.MenuItem
    Friend WithEvents miFastForward As System.Windows.Forms.MenuItem
    Friend WithEvents miNextBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents miPreviousBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents tmShowTime As System.Windows.Forms.Timer
    Friend WithEvents miMenu As System.Windows.Forms.MenuItem
    Friend WithEvents miFile As System.Windows.Forms.MenuItem
    Friend WithEvents miHidden As System.Windows.Forms.MenuItem
    Friend WithEvents miHiddenSpeedUp As System.Windows.Forms.MenuItem
    Friend WithEvents miHiddenSpeedDown As System.Windows.Forms.MenuItem
    Friend WithEvents miHiddenConfirm As System.Windows.Forms.MenuItem
    Friend WithEvents miHiddenCancel As System.Windows.Forms.MenuItem
    Friend WithEvents lbInfo As System.Windows.Forms.Label
    Friend WithEvents tbInfo As Pronto.Controls.TextBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MyMenu = New System.Windows.Forms.MainMenu
        Me.miMenu = New System.Windows.Forms.MenuItem
        Me.miFile = New System.Windows.Forms.MenuItem
        Me.miUpdateBookshelf = New System.Windows.Forms.MenuItem
        Me.miPlayStop = New System.Windows.Forms.MenuItem
        Me.miShowBooklist = New System.Windows.Forms.MenuItem
        Me.miCloseBook = New System.Windows.Forms.MenuItem
        Me.miEdit = New System.Windows.Forms.MenuItem
        Me.miFind = New System.Windows.Forms.MenuItem
        Me.miBookmarks = New System.Windows.Forms.MenuItem
        Me.miGotoBookmark = New System.Windows.Forms.MenuItem
        Me.miPreviousBookmark = New System.Windows.Forms.MenuItem
        Me.miNextBookmark = New System.Windows.Forms.MenuItem
        Me.miInsertBookmark = New System.Windows.Forms.MenuItem
        Me.miRmBookmark = New System.Windows.Forms.MenuItem
        Me.miRmAllBookmarks = New System.Windows.Forms.MenuItem
        Me.miExtras = New System.Windows.Forms.MenuItem
        Me.miSpeed = New System.Windows.Forms.MenuItem
        Me.miSelectStorageMedia = New System.Windows.Forms.MenuItem
        Me.miNav = New System.Windows.Forms.MenuItem
        Me.miPrevEl = New System.Windows.Forms.MenuItem
        Me.miNextEl = New System.Windows.Forms.MenuItem
        Me.miElLeft = New System.Windows.Forms.MenuItem
        Me.miElRight = New System.Windows.Forms.MenuItem
        Me.miBookStart = New System.Windows.Forms.MenuItem
        Me.miBookEnd = New System.Windows.Forms.MenuItem
        Me.miGotoPage = New System.Windows.Forms.MenuItem
        Me.miFastForward = New System.Windows.Forms.MenuItem
        Me.miFastRewind = New System.Windows.Forms.MenuItem
        Me.miInfo = New System.Windows.Forms.MenuItem
        Me.miBookInfo = New System.Windows.Forms.MenuItem
        Me.miWhereAmI = New System.Windows.Forms.MenuItem
        Me.miHidden = New System.Windows.Forms.MenuItem
        Me.miHiddenSpeedUp = New System.Windows.Forms.MenuItem
        Me.miHiddenSpeedDown = New System.Windows.Forms.MenuItem
        Me.miHiddenConfirm = New System.Windows.Forms.MenuItem
        Me.miHiddenCancel = New System.Windows.Forms.MenuItem
        Me.miExit = New System.Windows.Forms.MenuItem
        Me.tmShowTime = New System.Windows.Forms.Timer
        Me.lbInfo = New System.Windows.Forms.Label
        Me.tbInfo = New Pronto.Controls.TextBox
        Me.SuspendLayout()
        '
        'MyMenu
        '
        Me.MyMenu.MenuItems.Add(Me.miMenu)
        '
        'miMenu
        '
        Me.miMenu.MenuItems.Add(Me.miFile)
        Me.miMenu.MenuItems.Add(Me.miEdit)
        Me.miMenu.MenuItems.Add(Me.miBookmarks)
        Me.miMenu.MenuItems.Add(Me.miExtras)
        Me.miMenu.MenuItems.Add(Me.miNav)
        Me.miMenu.MenuItems.Add(Me.miInfo)
        Me.miMenu.MenuItems.Add(Me.miHidden)
        Me.miMenu.Text = "Menu"
        '
        'miFile
        '
        Me.miFile.MenuItems.Add(Me.miUpdateBookshelf)
        Me.miFile.MenuItems.Add(Me.miPlayStop)
        Me.miFile.MenuItems.Add(Me.miShowBooklist)
        Me.miFile.MenuItems.Add(Me.miCloseBook)
        Me.miFile.MenuItems.Add(Me.miExit)
        Me.miFile.Text = "&File"
        '
        'miUpdateBookshelf
        '
        Me.miUpdateBookshelf.Text = "Update Bookshelf...D1D4"
        '
        'miPlayStop
        '
        Me.miPlayStop.Text = "Play / Stop"
        '
        'miShowBooklist
        '
        Me.miShowBooklist.Text = "Show Booklist"
        '
        'miCloseBook
        '
        Me.miCloseBook.Text = "Close Book"
        '
        'miEdit
        '
        Me.miEdit.MenuItems.Add(Me.miFind)
        Me.miEdit.Text = "&Edit"
        '
        'miFind
        '
        Me.miFind.Text = "Find In Book"
        '
        'miBookmarks
        '
        Me.miBookmarks.MenuItems.Add(Me.miGotoBookmark)
        Me.miBookmarks.MenuItems.Add(Me.miPreviousBookmark)
        Me.miBookmarks.MenuItems.Add(Me.miNextBookmark)
        Me.miBookmarks.MenuItems.Add(Me.miInsertBookmark)
        Me.miBookmarks.MenuItems.Add(Me.miRmBookmark)
        Me.miBookmarks.MenuItems.Add(Me.miRmAllBookmarks)
        Me.miBookmarks.Text = "Bo&okmarks"
        '
        'miGotoBookmark
        '
        Me.miGotoBookmark.Text = "Goto Bookmark"
        '
        'miPreviousBookmark
        '
        Me.miPreviousBookmark.Text = "Previous Bookmark"
        '
        'miNextBookmark
        '
        Me.miNextBookmark.Text = "Next Bookmark"
        '
        'miInsertBookmark
        '
        Me.miInsertBookmark.Text = "Insert Bookmark"
        '
        'miRmBookmark
        '
        Me.miRmBookmark.Text = "Remove Bookmark"
        '
        'miRmAllBookmarks
        '
        Me.miRmAllBookmarks.Text = "Remove All Bookmarks"
        '
        'miExtras
        '
        Me.miExtras.MenuItems.Add(Me.miSpeed)
        Me.miExtras.MenuItems.Add(Me.miSelectStorageMedia)
        Me.miExtras.Text = "E&xtras"
        '
        'miSpeed
        '
        Me.miSpeed.Text = "Speed"
        '
        'miSelectStorageMedia
        '
        Me.miSelectStorageMedia.Text = "Select Storage Media"
        '
        'miNav
        '
        Me.miNav.MenuItems.Add(Me.miPrevEl)
        Me.miNav.MenuItems.Add(Me.miNextEl)
        Me.miNav.MenuItems.Add(Me.miElLeft)
        Me.miNav.MenuItems.Add(Me.miElRight)
        Me.miNav.MenuItems.Add(Me.miBookStart)
        Me.miNav.MenuItems.Add(Me.miBookEnd)
        Me.miNav.MenuItems.Add(Me.miGotoPage)
        Me.miNav.MenuItems.Add(Me.miFastForward)
        Me.miNav.MenuItems.Add(Me.miFastRewind)
        Me.miNav.Text = "&Navigation"
        '
        'miPrevEl
        '
        Me.miPrevEl.Text = "Previous Element"
        '
        'miNextEl
        '
        Me.miNextEl.Text = "Next Element"
        '
        'miElLeft
        '
        Me.miElLeft.Text = "Element Left"
        '
        'miElRight
        '
        Me.miElRight.Text = "Element Right"
        '
        'miBookStart
        '
        Me.miBookStart.Text = "Book Start"
        '
        'miBookEnd
        '
        Me.miBookEnd.Text = "Book End"
        '
        'miGotoPage
        '
        Me.miGotoPage.Text = "Goto Page"
        '
        'miFastForward
        '
        Me.miFastForward.Text = "Fast Forward"
        '
        'miFastRewind
        '
        Me.miFastRewind.Text = "Fast Rewind"
        '
        'miInfo
        '
        Me.miInfo.MenuItems.Add(Me.miBookInfo)
        Me.miInfo.MenuItems.Add(Me.miWhereAmI)
        Me.miInfo.Text = "&Info"
        '
        'miBookInfo
        '
        Me.miBookInfo.Text = "Book Info"
        '
        'miWhereAmI
        '
        Me.miWhereAmI.Text = "Where Am I"
        '
        'miHidden
        '
        Me.miHidden.Enabled = False
        Me.miHidden.MenuItems.Add(Me.miHiddenSpeedUp)
        Me.miHidden.MenuItems.Add(Me.miHiddenSpeedDown)
        Me.miHidden.MenuItems.Add(Me.miHiddenConfirm)
        Me.miHidden.MenuItems.Add(Me.miHiddenCancel)
        Me.miHidden.Text = "Hidden"
        '
        'miHiddenSpeedUp
        '
        Me.miHiddenSpeedUp.Text = "SpeedUp"
        '
        'miHiddenSpeedDown
        '
        Me.miHiddenSpeedDown.Text = "SpeedDown"
        '
        'miHiddenConfirm
        '
        Me.miHiddenConfirm.Text = "ConfirmAction"
        '
        'miHiddenCancel
        '
        Me.miHiddenCancel.Text = "CancelAction"
        '
        'miExit
        '
        Me.miExit.Text = "Exi&t"
        '
        'tmShowTime
        '
        Me.tmShowTime.Enabled = True
        Me.tmShowTime.Interval = 15000
        '
        'lbInfo
        '
        Me.lbInfo.Location = New System.Drawing.Point(9, 40)
        Me.lbInfo.Name = "lbInfo"
        Me.lbInfo.Size = New System.Drawing.Size(100, 14)
        Me.lbInfo.Text = "Info"
        '
        'tbInfo
        '
        Me.tbInfo.Location = New System.Drawing.Point(10, 62)
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.ReadOnly = True
        Me.tbInfo.Size = New System.Drawing.Size(288, 23)
        Me.tbInfo.TabIndex = 0
        '
        'DaisyApp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(309, 134)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbInfo)
        Me.Controls.Add(Me.lbInfo)
        Me.MaximizeBox = False
        Me.Menu = Me.MyMenu
        Me.Name = "DaisyApp"
        Me.Text = sAppName
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
