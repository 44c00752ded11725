Partial Class FileManager
    Inherits System.Windows.Forms.Form

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents FileList As System.Windows.Forms.ListBox
	Friend WithEvents MI_File As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Edit As System.Windows.Forms.MenuItem
	Friend WithEvents MI_View As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Extras As System.Windows.Forms.MenuItem
	Friend WithEvents MI_NewFolder As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileOpen As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileDelete As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileRename As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileProperties As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Exit As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Cut As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Copy As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Paste As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Mark As System.Windows.Forms.MenuItem
	Friend WithEvents MI_MarkAll As System.Windows.Forms.MenuItem
	Friend WithEvents MI_InvertMarking As System.Windows.Forms.MenuItem
	Friend WithEvents MI_FileFiler As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Memory As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Zip As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Unzip As System.Windows.Forms.MenuItem
	Friend WithEvents MI_ZipProgress As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Find As System.Windows.Forms.MenuItem
	Friend WithEvents MI_Sorting As System.Windows.Forms.MenuItem
    Friend WithEvents MI_NewFTP As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SetBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents MI_JumpBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents MI_ToggleBookmark As System.Windows.Forms.MenuItem
    Friend WithEvents MI_ShareLink As System.Windows.Forms.MenuItem
    Friend WithEvents MI_Refresh As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MarkedObjects As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.FileList = New System.Windows.Forms.ListBox
		Me.MainMenu1 = New System.Windows.Forms.MainMenu
		Me.MenuItem1 = New System.Windows.Forms.MenuItem
		Me.MI_File = New System.Windows.Forms.MenuItem
		Me.MI_NewFolder = New System.Windows.Forms.MenuItem
		Me.MI_NewFTP = New System.Windows.Forms.MenuItem
		Me.MI_FileOpen = New System.Windows.Forms.MenuItem
		Me.MI_FileDelete = New System.Windows.Forms.MenuItem
		Me.MI_ShareLink = New System.Windows.Forms.MenuItem
		Me.MI_FileRename = New System.Windows.Forms.MenuItem
		Me.MI_FileProperties = New System.Windows.Forms.MenuItem
		Me.MI_Exit = New System.Windows.Forms.MenuItem
		Me.MI_Edit = New System.Windows.Forms.MenuItem
		Me.MI_Cut = New System.Windows.Forms.MenuItem
		Me.MI_Copy = New System.Windows.Forms.MenuItem
		Me.MI_Paste = New System.Windows.Forms.MenuItem
		Me.MI_Mark = New System.Windows.Forms.MenuItem
		Me.MI_MarkAll = New System.Windows.Forms.MenuItem
		Me.MI_InvertMarking = New System.Windows.Forms.MenuItem
		Me.MI_Find = New System.Windows.Forms.MenuItem
        Me.MI_SetBookmark = New System.Windows.Forms.MenuItem
		Me.MI_JumpBookmark = New System.Windows.Forms.MenuItem
        Me.MI_ToggleBookmark = New System.Windows.Forms.MenuItem
        Me.MI_Zip = New System.Windows.Forms.MenuItem
		Me.MI_Unzip = New System.Windows.Forms.MenuItem
		Me.MI_View = New System.Windows.Forms.MenuItem
		Me.MI_FileFiler = New System.Windows.Forms.MenuItem
		Me.MI_Sorting = New System.Windows.Forms.MenuItem
		Me.MI_Extras = New System.Windows.Forms.MenuItem
		Me.MI_Memory = New System.Windows.Forms.MenuItem
		Me.MI_MarkedObjects = New System.Windows.Forms.MenuItem
		Me.MI_ZipProgress = New System.Windows.Forms.MenuItem
		Me.MI_Refresh = New System.Windows.Forms.MenuItem
		Me.SuspendLayout()
		'
		'FileList
		'
		Me.FileList.Location = New System.Drawing.Point(0, 32)
		Me.FileList.Name = "FileList"
		Me.FileList.Size = New System.Drawing.Size(304, 146)
		Me.FileList.TabIndex = 0
		'
		'MainMenu1
		'
		Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
		'
		'MenuItem1
		'
		Me.MenuItem1.MenuItems.Add(Me.MI_File)
		Me.MenuItem1.MenuItems.Add(Me.MI_Edit)
		Me.MenuItem1.MenuItems.Add(Me.MI_View)
		Me.MenuItem1.MenuItems.Add(Me.MI_Extras)
		Me.MenuItem1.Text = "Menu"
		'
		'MI_File
		'
		Me.MI_File.MenuItems.Add(Me.MI_NewFolder)
        Me.MI_File.MenuItems.Add(Me.MI_NewFTP)
		Me.MI_File.MenuItems.Add(Me.MI_FileOpen)
		Me.MI_File.MenuItems.Add(Me.MI_FileDelete)
        Me.MI_File.MenuItems.Add(Me.MI_ShareLink)
		Me.MI_File.MenuItems.Add(Me.MI_FileRename)
		Me.MI_File.MenuItems.Add(Me.MI_FileProperties)
		Me.MI_File.MenuItems.Add(Me.MI_Exit)
		Me.MI_File.Text = "&file f+B9B8"
		'
		'MI_NewFolder
		'
		Me.MI_NewFolder.Text = "&new folder... n+B9B8"
		'
		'MI_NewFTP
		'
		Me.MI_NewFTP.Text = "new FTP-folder..."
        '
        'MI_FileOpen
        '
        Me.MI_FileOpen.Text = "&open o+B9B8"
        '
        'MI_FileDelete
        '
        Me.MI_FileDelete.Text = "&delete d+B9B8{sc}B'd'98,B97"
        '
        'MI_ShareLink
        '
        Me.MI_ShareLink.Enabled = False
        Me.MI_ShareLink.Text = "share link"
        '
        'MI_FileRename
        '
        Me.MI_FileRename.Text = "&rename... r+B9B8"
		'
		'MI_FileProperties
		'
		Me.MI_FileProperties.Text = "&properties... p+B9B8"
		'
		'MI_Exit
		'
		Me.MI_Exit.Enabled = False
		Me.MI_Exit.Text = "&exit"
		'
		'MI_Edit
		'
		Me.MI_Edit.MenuItems.Add(Me.MI_Cut)
		Me.MI_Edit.MenuItems.Add(Me.MI_Copy)
		Me.MI_Edit.MenuItems.Add(Me.MI_Paste)
		Me.MI_Edit.MenuItems.Add(Me.MI_Mark)
		Me.MI_Edit.MenuItems.Add(Me.MI_MarkAll)
		Me.MI_Edit.MenuItems.Add(Me.MI_InvertMarking)
        Me.MI_Edit.MenuItems.Add(Me.MI_Find)
        Me.MI_Edit.MenuItems.Add(Me.MI_SetBookmark)
        Me.MI_Edit.MenuItems.Add(Me.MI_JumpBookmark)
        Me.MI_Edit.MenuItems.Add(Me.MI_ToggleBookmark)
        Me.MI_Edit.MenuItems.Add(Me.MI_Zip)
		Me.MI_Edit.MenuItems.Add(Me.MI_Unzip)
        Me.MI_Edit.Text = "&edit e+B9B8"
		'
		'MI_Cut
		'
		Me.MI_Cut.Text = "c&ut x+B9B8"
		'
		'MI_Copy
		'
		Me.MI_Copy.Text = "&copy c+B9B8"
		'
		'MI_Paste
		'
		Me.MI_Paste.Text = "&paste v+B9B8"
		'
		'MI_Mark
		'
		Me.MI_Mark.Text = "&mark  B0"
		'
		'MI_MarkAll
		'
		Me.MI_MarkAll.Text = "mark &all %+B9B8"
		'
		'MI_InvertMarking
		'
		Me.MI_InvertMarking.Text = "&invert marking i+B9B8"
		'
		'MI_Find
		'
		Me.MI_Find.Text = "&find"
        '
        'MI_SetBookmark
        '
        Me.MI_SetBookmark.Text = "&set bookmark"
        '
        'MI_JumpBookmark
        '
        Me.MI_JumpBookmark.Text = "&jump to bookmark"
		'
		'MI_ToggleBookmark
		'
		Me.MI_ToggleBookmark.Text = "&toggle bookmark"
		'
		'MI_Zip
		'
		Me.MI_Zip.Text = "&zip"
		'
		'MI_Unzip
		'
		Me.MI_Unzip.Text = "u&nzip"
		'
		'MI_View
		'
		Me.MI_View.MenuItems.Add(Me.MI_FileFiler)
		Me.MI_View.MenuItems.Add(Me.MI_Sorting)
		Me.MI_View.MenuItems.Add(Me.MI_Refresh)
		Me.MI_View.Text = "&view w+B9B8"
		'
		'MI_FileFiler
		'
		Me.MI_FileFiler.Text = "&filter..."
		'
		'MI_Sorting
		'
		Me.MI_Sorting.Text = "&sorting..."
		'
		'MI_Extras
		'
		Me.MI_Extras.MenuItems.Add(Me.MI_Memory)
        Me.MI_Extras.MenuItems.Add(Me.MI_MarkedObjects)
		Me.MI_Extras.MenuItems.Add(Me.MI_ZipProgress)
        Me.MI_Extras.Text = "e&xtras t+B9B8"
		'
		'MI_Memory
		'
		Me.MI_Memory.Text = "&memory..."
        '
        'MI_MarkedObjects
        '
        Me.MI_MarkedObjects.Text = "m&arked objects"
        '
        'MI_ZipProgress
        '
        Me.MI_ZipProgress.Text = "&zipprogress..."
		'
		'MI_Refresh
		'
		Me.MI_Refresh.Text = "refresh"
		'
		'FileManager
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.ClientSize = New System.Drawing.Size(306, 223)
		Me.Controls.Add(Me.FileList)
		Me.Menu = Me.MainMenu1
		Me.Name = "FileManager"
		Me.Text = "Files"
		Me.ResumeLayout(False)

	End Sub

End Class
