Partial Class OutlookDatabaseSettings
  Inherits System.Windows.Forms.Form

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub
  Friend WithEvents BtSaveToStorageCard As System.Windows.Forms.Button
  Friend WithEvents BtLoadFromStorageCard As System.Windows.Forms.Button
  Friend WithEvents BtClear As System.Windows.Forms.Button
  Friend WithEvents BtOK As System.Windows.Forms.Button
  Friend WithEvents CbAutoSaveOnSuspend As System.Windows.Forms.CheckBox
  Friend WithEvents CbAutoLoadOnBoot As System.Windows.Forms.CheckBox
  Friend WithEvents BtCancel As System.Windows.Forms.Button
  Friend WithEvents BtLoadFromFlashdisk As System.Windows.Forms.Button
  Friend WithEvents BtSaveToFlashdisk As System.Windows.Forms.Button
  Friend WithEvents CB_UseStoragecardForAutoSave As System.Windows.Forms.CheckBox

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.BtSaveToStorageCard = New System.Windows.Forms.Button
    Me.BtLoadFromStorageCard = New System.Windows.Forms.Button
    Me.BtLoadFromFlashdisk = New System.Windows.Forms.Button
    Me.BtClear = New System.Windows.Forms.Button
    Me.BtOK = New System.Windows.Forms.Button
    Me.CbAutoSaveOnSuspend = New System.Windows.Forms.CheckBox
    Me.CbAutoLoadOnBoot = New System.Windows.Forms.CheckBox
    Me.BtCancel = New System.Windows.Forms.Button
    Me.BtSaveToFlashdisk = New System.Windows.Forms.Button
    Me.CB_UseStoragecardForAutoSave = New System.Windows.Forms.CheckBox
    Me.SuspendLayout()
    '
    'BtSaveToStorageCard
    '
    Me.BtSaveToStorageCard.Location = New System.Drawing.Point(15, 22)
    Me.BtSaveToStorageCard.Name = "BtSaveToStorageCard"
    Me.BtSaveToStorageCard.Size = New System.Drawing.Size(256, 20)
    Me.BtSaveToStorageCard.TabIndex = 9
    Me.BtSaveToStorageCard.Text = "backup databases to StorageCard"
    '
    'BtLoadFromStorageCard
    '
    Me.BtLoadFromStorageCard.Location = New System.Drawing.Point(16, 44)
    Me.BtLoadFromStorageCard.Name = "BtLoadFromStorageCard"
    Me.BtLoadFromStorageCard.Size = New System.Drawing.Size(256, 20)
    Me.BtLoadFromStorageCard.TabIndex = 8
    Me.BtLoadFromStorageCard.Text = "load backup from StorageCard"
    '
    'BtLoadFromFlashdisk
    '
    Me.BtLoadFromFlashdisk.Location = New System.Drawing.Point(16, 88)
    Me.BtLoadFromFlashdisk.Name = "BtLoadFromFlashdisk"
    Me.BtLoadFromFlashdisk.Size = New System.Drawing.Size(256, 20)
    Me.BtLoadFromFlashdisk.TabIndex = 7
    Me.BtLoadFromFlashdisk.Text = "load backup from Flashdisk"
    '
    'BtClear
    '
    Me.BtClear.Location = New System.Drawing.Point(16, 110)
    Me.BtClear.Name = "BtClear"
    Me.BtClear.Size = New System.Drawing.Size(256, 20)
    Me.BtClear.TabIndex = 6
    Me.BtClear.Text = "clear actual Database"
    '
    'BtOK
    '
    Me.BtOK.Location = New System.Drawing.Point(45, 190)
    Me.BtOK.Name = "BtOK"
    Me.BtOK.Size = New System.Drawing.Size(72, 20)
    Me.BtOK.TabIndex = 5
    Me.BtOK.Text = "OK"
    '
    'CbAutoSaveOnSuspend
    '
    Me.CbAutoSaveOnSuspend.Location = New System.Drawing.Point(16, 130)
    Me.CbAutoSaveOnSuspend.Name = "CbAutoSaveOnSuspend"
    Me.CbAutoSaveOnSuspend.Size = New System.Drawing.Size(255, 20)
    Me.CbAutoSaveOnSuspend.TabIndex = 4
    Me.CbAutoSaveOnSuspend.Text = "save automatically on suspend"
    '
    'CbAutoLoadOnBoot
    '
    Me.CbAutoLoadOnBoot.Location = New System.Drawing.Point(16, 164)
    Me.CbAutoLoadOnBoot.Name = "CbAutoLoadOnBoot"
    Me.CbAutoLoadOnBoot.Size = New System.Drawing.Size(248, 20)
    Me.CbAutoLoadOnBoot.TabIndex = 3
    Me.CbAutoLoadOnBoot.Text = "load automatically on boot"
    '
    'BtCancel
    '
    Me.BtCancel.Location = New System.Drawing.Point(150, 190)
    Me.BtCancel.Name = "BtCancel"
    Me.BtCancel.Size = New System.Drawing.Size(72, 20)
    Me.BtCancel.TabIndex = 2
    Me.BtCancel.Text = "Cancel"
    '
    'BtSaveToFlashdisk
    '
    Me.BtSaveToFlashdisk.Location = New System.Drawing.Point(15, 66)
    Me.BtSaveToFlashdisk.Name = "BtSaveToFlashdisk"
    Me.BtSaveToFlashdisk.Size = New System.Drawing.Size(256, 20)
    Me.BtSaveToFlashdisk.TabIndex = 1
    Me.BtSaveToFlashdisk.Text = "backup databases to Flashdisk"
    '
    'CB_UseStoragecardForAutoSave
    '
    Me.CB_UseStoragecardForAutoSave.Location = New System.Drawing.Point(16, 147)
    Me.CB_UseStoragecardForAutoSave.Name = "CB_UseStoragecardForAutoSave"
    Me.CB_UseStoragecardForAutoSave.Size = New System.Drawing.Size(256, 20)
    Me.CB_UseStoragecardForAutoSave.TabIndex = 0
    Me.CB_UseStoragecardForAutoSave.Text = "use StorageCard for autosave"
    '
    'OutlookDatabaseSettings
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
    Me.ClientSize = New System.Drawing.Size(306, 213)
    Me.Controls.Add(Me.CB_UseStoragecardForAutoSave)
    Me.Controls.Add(Me.BtSaveToFlashdisk)
    Me.Controls.Add(Me.BtCancel)
    Me.Controls.Add(Me.CbAutoLoadOnBoot)
    Me.Controls.Add(Me.CbAutoSaveOnSuspend)
    Me.Controls.Add(Me.BtOK)
    Me.Controls.Add(Me.BtClear)
    Me.Controls.Add(Me.BtLoadFromFlashdisk)
    Me.Controls.Add(Me.BtLoadFromStorageCard)
    Me.Controls.Add(Me.BtSaveToStorageCard)
    Me.Name = "OutlookDatabaseSettings"
    Me.Text = "outlook-databases"
    Me.ResumeLayout(False)

  End Sub
End Class
