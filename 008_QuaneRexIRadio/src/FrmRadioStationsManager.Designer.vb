<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRadioStationsManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnFetchRadioStations = New System.Windows.Forms.Button
        Me.lstRadioStations = New System.Windows.Forms.ListBox
        Me.txtFilterByName = New Pronto.Controls.TextBox
        Me.lblFilterByName = New System.Windows.Forms.Label
        Me.chkFilterByGenre = New System.Windows.Forms.CheckBox
        Me.lblBitRates = New System.Windows.Forms.Label
        Me.lstBitRates = New System.Windows.Forms.ListBox
        Me.chkFilterByBitRate = New System.Windows.Forms.CheckBox
        Me.lblGenres = New System.Windows.Forms.Label
        Me.lstGenres = New System.Windows.Forms.ListBox
        Me.lblStations = New System.Windows.Forms.Label
        Me.mainMenu = New System.Windows.Forms.MainMenu
        Me.tStartPlay = New System.Windows.Forms.Timer
        Me.tmr_NoSuspend = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.btnClose.Location = New System.Drawing.Point(90, 175)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(52, 13)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        '
        'btnFetchRadioStations
        '
        Me.btnFetchRadioStations.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.btnFetchRadioStations.Location = New System.Drawing.Point(37, 115)
        Me.btnFetchRadioStations.Name = "btnFetchRadioStations"
        Me.btnFetchRadioStations.Size = New System.Drawing.Size(148, 14)
        Me.btnFetchRadioStations.TabIndex = 5
        Me.btnFetchRadioStations.Text = "Fetch radio stations"
        '
        'lstRadioStations
        '
        Me.lstRadioStations.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lstRadioStations.Location = New System.Drawing.Point(10, 145)
        Me.lstRadioStations.Name = "lstRadioStations"
        Me.lstRadioStations.Size = New System.Drawing.Size(230, 24)
        Me.lstRadioStations.TabIndex = 7
        '
        'txtFilterByName
        '
        Me.txtFilterByName.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.txtFilterByName.Location = New System.Drawing.Point(90, 30)
        Me.txtFilterByName.Name = "txtFilterByName"
        Me.txtFilterByName.Size = New System.Drawing.Size(150, 23)
        Me.txtFilterByName.TabIndex = 21
        '
        'lblFilterByName
        '
        Me.lblFilterByName.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblFilterByName.Location = New System.Drawing.Point(6, 28)
        Me.lblFilterByName.Name = "lblFilterByName"
        Me.lblFilterByName.Size = New System.Drawing.Size(70, 20)
        Me.lblFilterByName.Text = "Filter by name"
        '
        'chkFilterByGenre
        '
        Me.chkFilterByGenre.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkFilterByGenre.Location = New System.Drawing.Point(2, 51)
        Me.chkFilterByGenre.Name = "chkFilterByGenre"
        Me.chkFilterByGenre.Size = New System.Drawing.Size(92, 20)
        Me.chkFilterByGenre.TabIndex = 23
        Me.chkFilterByGenre.Text = "Filter by Genre"
        '
        'lblBitRates
        '
        Me.lblBitRates.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblBitRates.Location = New System.Drawing.Point(100, 82)
        Me.lblBitRates.Name = "lblBitRates"
        Me.lblBitRates.Size = New System.Drawing.Size(46, 16)
        Me.lblBitRates.Text = "BitRates:"
        '
        'lstBitRates
        '
        Me.lstBitRates.Enabled = False
        Me.lstBitRates.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lstBitRates.Location = New System.Drawing.Point(144, 85)
        Me.lstBitRates.Name = "lstBitRates"
        Me.lstBitRates.Size = New System.Drawing.Size(96, 24)
        Me.lstBitRates.TabIndex = 27
        '
        'chkFilterByBitRate
        '
        Me.chkFilterByBitRate.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.chkFilterByBitRate.Location = New System.Drawing.Point(2, 77)
        Me.chkFilterByBitRate.Name = "chkFilterByBitRate"
        Me.chkFilterByBitRate.Size = New System.Drawing.Size(98, 20)
        Me.chkFilterByBitRate.TabIndex = 26
        Me.chkFilterByBitRate.Text = "Filter by BitRate"
        '
        'lblGenres
        '
        Me.lblGenres.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblGenres.Location = New System.Drawing.Point(100, 55)
        Me.lblGenres.Name = "lblGenres"
        Me.lblGenres.Size = New System.Drawing.Size(38, 16)
        Me.lblGenres.Text = "Genres:"
        '
        'lstGenres
        '
        Me.lstGenres.Enabled = False
        Me.lstGenres.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lstGenres.Location = New System.Drawing.Point(144, 55)
        Me.lstGenres.Name = "lstGenres"
        Me.lstGenres.Size = New System.Drawing.Size(96, 24)
        Me.lstGenres.TabIndex = 24
        '
        'lblStations
        '
        Me.lblStations.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblStations.Location = New System.Drawing.Point(3, 132)
        Me.lblStations.Name = "lblStations"
        Me.lblStations.Size = New System.Drawing.Size(53, 14)
        Me.lblStations.Text = "Stations:"
        '
        'tStartPlay
        '
        Me.tStartPlay.Interval = 2000
        '
        'tmr_NoSuspend
        '
        Me.tmr_NoSuspend.Interval = 5000
        '
        'FrmRadioStationsManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(250, 191)
        Me.Controls.Add(Me.lblStations)
        Me.Controls.Add(Me.txtFilterByName)
        Me.Controls.Add(Me.lblFilterByName)
        Me.Controls.Add(Me.chkFilterByGenre)
        Me.Controls.Add(Me.lblBitRates)
        Me.Controls.Add(Me.lstBitRates)
        Me.Controls.Add(Me.chkFilterByBitRate)
        Me.Controls.Add(Me.lblGenres)
        Me.Controls.Add(Me.lstGenres)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnFetchRadioStations)
        Me.Controls.Add(Me.lstRadioStations)
        Me.Menu = Me.mainMenu
        Me.Name = "FrmRadioStationsManager"
        Me.Text = "FrmManageRadioStations"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnFetchRadioStations As System.Windows.Forms.Button
    Friend WithEvents lstRadioStations As System.Windows.Forms.ListBox
    Friend WithEvents txtFilterByName As Pronto.Controls.TextBox
    Friend WithEvents lblFilterByName As System.Windows.Forms.Label
    Friend WithEvents chkFilterByGenre As System.Windows.Forms.CheckBox
    Friend WithEvents lblBitRates As System.Windows.Forms.Label
    Friend WithEvents lstBitRates As System.Windows.Forms.ListBox
    Friend WithEvents chkFilterByBitRate As System.Windows.Forms.CheckBox
    Friend WithEvents lblGenres As System.Windows.Forms.Label
    Friend WithEvents lstGenres As System.Windows.Forms.ListBox
    Friend WithEvents lblStations As System.Windows.Forms.Label
    Friend WithEvents mainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents tStartPlay As System.Windows.Forms.Timer
    Friend WithEvents tmr_NoSuspend As System.Windows.Forms.Timer
End Class
