Namespace Mp3Player
Partial Public Class Mp3App
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Terminate()
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tbStatus As Pronto.Controls.TextBox
    Friend WithEvents lbStatus As System.Windows.Forms.Label
    Friend WithEvents mnMain As System.Windows.Forms.MainMenu
    Friend WithEvents miMenu As System.Windows.Forms.MenuItem
    Friend WithEvents miFile As System.Windows.Forms.MenuItem
    Friend WithEvents miPlaylist As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayback As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayPause As System.Windows.Forms.MenuItem
    Friend WithEvents miStop As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayNext As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayPrev As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayFirst As System.Windows.Forms.MenuItem
    Friend WithEvents miPlayLast As System.Windows.Forms.MenuItem
    Friend WithEvents miOpenFile As System.Windows.Forms.MenuItem
    Friend WithEvents miFastForward As System.Windows.Forms.MenuItem
    Friend WithEvents miRewind As System.Windows.Forms.MenuItem
    Friend WithEvents miAudio As System.Windows.Forms.MenuItem
    Friend WithEvents miVolume As System.Windows.Forms.MenuItem
    Friend WithEvents miBalance As System.Windows.Forms.MenuItem
    Friend WithEvents miEq As System.Windows.Forms.MenuItem
    Friend WithEvents miSongInfo As System.Windows.Forms.MenuItem
    Friend WithEvents tmPosWatch As System.Windows.Forms.Timer
    Friend WithEvents miResLastPlayed As System.Windows.Forms.MenuItem
    Friend WithEvents miVolUp As System.Windows.Forms.MenuItem
    Friend WithEvents miVolDown As System.Windows.Forms.MenuItem
    Friend WithEvents miBalLeft As System.Windows.Forms.MenuItem
    Friend WithEvents miBalRight As System.Windows.Forms.MenuItem
    Friend WithEvents miJumpToTime As System.Windows.Forms.MenuItem
    Friend WithEvents miJumpToPerc As System.Windows.Forms.MenuItem
    Friend WithEvents miBalCent As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnMain = New System.Windows.Forms.MainMenu
        Me.miMenu = New System.Windows.Forms.MenuItem
        Me.miFile = New System.Windows.Forms.MenuItem
        Me.miOpenFile = New System.Windows.Forms.MenuItem
        Me.miPlayback = New System.Windows.Forms.MenuItem
        Me.miPlayPause = New System.Windows.Forms.MenuItem
        Me.miStop = New System.Windows.Forms.MenuItem
        Me.miPlayNext = New System.Windows.Forms.MenuItem
        Me.miPlayPrev = New System.Windows.Forms.MenuItem
        Me.miPlayFirst = New System.Windows.Forms.MenuItem
        Me.miPlayLast = New System.Windows.Forms.MenuItem
        Me.miFastForward = New System.Windows.Forms.MenuItem
        Me.miRewind = New System.Windows.Forms.MenuItem
        Me.miResLastPlayed = New System.Windows.Forms.MenuItem
        Me.miJumpToTime = New System.Windows.Forms.MenuItem
        Me.miJumpToPerc = New System.Windows.Forms.MenuItem
        Me.miAudio = New System.Windows.Forms.MenuItem
        Me.miVolume = New System.Windows.Forms.MenuItem
        Me.miVolUp = New System.Windows.Forms.MenuItem
        Me.miVolDown = New System.Windows.Forms.MenuItem
        Me.miBalance = New System.Windows.Forms.MenuItem
        Me.miBalLeft = New System.Windows.Forms.MenuItem
        Me.miBalRight = New System.Windows.Forms.MenuItem
        Me.miBalCent = New System.Windows.Forms.MenuItem
        Me.miEq = New System.Windows.Forms.MenuItem
        Me.miPlaylist = New System.Windows.Forms.MenuItem
        Me.miSongInfo = New System.Windows.Forms.MenuItem
        Me.tbStatus = New Pronto.Controls.TextBox
        Me.lbStatus = New System.Windows.Forms.Label
        Me.tmPosWatch = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'mnMain
        '
        Me.mnMain.MenuItems.Add(Me.miMenu)
        '
        'miMenu
        '
        Me.miMenu.MenuItems.Add(Me.miFile)
        Me.miMenu.MenuItems.Add(Me.miPlayback)
        Me.miMenu.MenuItems.Add(Me.miAudio)
        Me.miMenu.MenuItems.Add(Me.miPlaylist)
        Me.miMenu.MenuItems.Add(Me.miSongInfo)
        Me.miMenu.Text = "Menu"
        '
        'miFile
        '
        Me.miFile.MenuItems.Add(Me.miOpenFile)
        Me.miFile.Text = "File"
        '
        'miOpenFile
        '
        Me.miOpenFile.Text = "Open"
        '
        'miPlayback
        '
        Me.miPlayback.MenuItems.Add(Me.miPlayPause)
        Me.miPlayback.MenuItems.Add(Me.miStop)
        Me.miPlayback.MenuItems.Add(Me.miPlayNext)
        Me.miPlayback.MenuItems.Add(Me.miPlayPrev)
        Me.miPlayback.MenuItems.Add(Me.miPlayFirst)
        Me.miPlayback.MenuItems.Add(Me.miPlayLast)
        Me.miPlayback.MenuItems.Add(Me.miFastForward)
        Me.miPlayback.MenuItems.Add(Me.miRewind)
        Me.miPlayback.MenuItems.Add(Me.miResLastPlayed)
        Me.miPlayback.MenuItems.Add(Me.miJumpToTime)
        Me.miPlayback.MenuItems.Add(Me.miJumpToPerc)
        Me.miPlayback.Text = "Playback"
        '
        'miPlayPause
        '
        Me.miPlayPause.Text = "Play/Pause"
        '
        'miStop
        '
        Me.miStop.Text = "Stop"
        '
        'miPlayNext
        '
        Me.miPlayNext.Text = "Play Next"
        '
        'miPlayPrev
        '
        Me.miPlayPrev.Text = "Play Previous"
        '
        'miPlayFirst
        '
        Me.miPlayFirst.Text = "Play First"
        '
        'miPlayLast
        '
        Me.miPlayLast.Text = "Play Last"
        '
        'miFastForward
        '
        Me.miFastForward.Text = "Fast Forward"
        '
        'miRewind
        '
        Me.miRewind.Text = "Rewind"
        '
        'miResLastPlayed
        '
        Me.miResLastPlayed.Text = "Resume Last"
        '
        'miJumpToTime
        '
        Me.miJumpToTime.Text = "Jump To Time"
        '
        'miJumpToPerc
        '
        Me.miJumpToPerc.Text = "Jump To Percent"
        '
        'miAudio
        '
        Me.miAudio.MenuItems.Add(Me.miVolume)
        Me.miAudio.MenuItems.Add(Me.miBalance)
        Me.miAudio.MenuItems.Add(Me.miEq)
        Me.miAudio.Text = "Audio"
        '
        'miVolume
        '
        Me.miVolume.MenuItems.Add(Me.miVolUp)
        Me.miVolume.MenuItems.Add(Me.miVolDown)
        Me.miVolume.Text = "Volume"
        '
        'miVolUp
        '
        Me.miVolUp.Text = "Volume Up"
        '
        'miVolDown
        '
        Me.miVolDown.Text = "Volume Down"
        '
        'miBalance
        '
        Me.miBalance.Enabled = False
        Me.miBalance.MenuItems.Add(Me.miBalLeft)
        Me.miBalance.MenuItems.Add(Me.miBalRight)
        Me.miBalance.MenuItems.Add(Me.miBalCent)
        Me.miBalance.Text = "Balance"
        '
        'miBalLeft
        '
        Me.miBalLeft.Enabled = False
        Me.miBalLeft.Text = "Balance Left"
        '
        'miBalRight
        '
        Me.miBalRight.Enabled = False
        Me.miBalRight.Text = "Balance Right"
        '
        'miBalCent
        '
        Me.miBalCent.Enabled = False
        Me.miBalCent.Text = "Balance Center"
        '
        'miEq
        '
        Me.miEq.Enabled = False
        Me.miEq.Text = "Equalizer"
        '
        'miPlaylist
        '
        Me.miPlaylist.Text = "Playlist"
        '
        'miSongInfo
        '
        Me.miSongInfo.Text = "Song Info"
        '
        'tbStatus
        '
        Me.tbStatus.Location = New System.Drawing.Point(8, 72)
        Me.tbStatus.Name = "tbStatus"
        Me.tbStatus.ReadOnly = True
        Me.tbStatus.Size = New System.Drawing.Size(296, 23)
        Me.tbStatus.TabIndex = 0
        '
        'lbStatus
        '
        Me.lbStatus.Location = New System.Drawing.Point(8, 48)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(100, 16)
        Me.lbStatus.Text = "Status "
        '
        'tmPosWatch
        '
        Me.tmPosWatch.Interval = 3000
        '
        'Mp3App
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(314, 191)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbStatus)
        Me.Controls.Add(Me.lbStatus)
        Me.Menu = Me.mnMain
        Me.Name = "Mp3App"
        Me.Text = "Media Player"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
