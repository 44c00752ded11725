Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 021_QuaneRexCS in the running program: the file manager (local folders, zip contents through the
''' ziphelper stand-in), the timer and the alarms; and 015's FTP/Dropbox accounts (Tools/FTP.vb over
''' 002) as the file manager reaches them. Everything runs on the program's UI thread; dialogs are
''' answered in code.
''' </summary>
<Collection("Pronto started")>
Public Class FileManagerTests

    Private Const Root As String = "/Storage Card/h021-tests"

    Public Sub New(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
    End Sub

#Region "helpers"

    Private Shared Function CallPrivate(ByVal obj As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(obj, args)
    End Function

    Private Shared Sub Click(ByVal frm As Object, ByVal name As String)
        CType(M(frm, name), Button).PerformClick()
    End Sub

    ''' <summary>Types a new name into the file properties dialog and presses OK.</summary>
    Private Shared Sub Rename(ByVal dlg As Form, ByVal name As String)
        DoUi(Sub()
                 Ctl(dlg, "TB_Name").Text = name
                 Click(dlg, "BT_OK")
             End Sub)
    End Sub

    ''' <summary>Polls on the UI thread (letting it run between polls) until the condition holds.</summary>
    Private Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Return ProntoUi.WaitFor(cond, seconds)
    End Function

    Private Shared Function OpenForm(Of T As Form)() As T
        For Each f As Form In Application.OpenForms
            If TypeOf f Is T AndAlso f.Visible Then Return CType(f, T)
        Next
        Return Nothing
    End Function

    ''' <summary>The visible message box's text, or "".</summary>
    Private Shared Function MessageShown() As String
        Dim mb As Form = OpenForm(Of Pronto.StandardDialogs.MsgBox)()
        Return If(mb Is Nothing, "", mb.Text & " " & String.Join(" ", mb.Controls.Cast(Of Control).Select(Function(c) c.Text)))
    End Function

    ''' <summary>Opens the file manager on a folder (as other apps do through Applications.FileManager.Show).</summary>
    Private Shared Function ShowFileManager(ByVal path As String) As QuaneRexCS.FileManager
        DoUi(Sub() Pronto.Applications.FileManager.Show(path))
        Dim fm As QuaneRexCS.FileManager = CType(OnUi(Function() OpenForm(Of QuaneRexCS.FileManager)()), QuaneRexCS.FileManager)
        GoTo_(fm, path) ' an earlier test may have left it inside a zip, which refresh keeps
        Return fm
    End Function

    ''' <summary>Selects the list item with this name (a user moving the cursor onto it).</summary>
    Private Shared Sub SelectItem(ByVal fm As QuaneRexCS.FileManager, ByVal name As String)
        DoUi(Sub()
                 Dim lb As ListBox = CType(M(fm, "FileList"), ListBox)
                 For i As Integer = 0 To lb.Items.Count - 1
                     If CType(lb.Items(i), Pronto.FormReader.clsFileListBox.clsFileProps).name = name Then lb.SelectedIndex = i : Exit Sub
                 Next
                 Throw New Exception(name & " is not listed: " & ListNames(fm))
             End Sub)
    End Sub

    Private Shared Function ListNames(ByVal fm As QuaneRexCS.FileManager) As String
        Dim lb As ListBox = CType(M(fm, "FileList"), ListBox)
        Return String.Join(",", lb.Items.Cast(Of Pronto.FormReader.clsFileListBox.clsFileProps).Select(Function(p) p.name))
    End Function

    ''' <summary>Lists a folder (what refresh and the bookmarks do; also leaves zip and FTP folders).</summary>
    Private Shared Sub GoTo_(ByVal fm As QuaneRexCS.FileManager, ByVal path As String)
        ' "\" is the device root, where the FTP accounts are listed
        DoUi(Sub() CallPrivate(FileList(fm), "init", If(path = "\", path, path.TrimEnd("/"c) & "/"), False, False))
    End Sub

    Private Shared Function FreshFolder(ByVal name As String) As String
        Dim d As String = Path.Combine(Root, name)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function
#End Region

    <Fact>
    Public Sub FileManager_NewFolderCopyRenamePropertiesFindDelete()
        Dim d As String = FreshFolder("files")
        File.WriteAllText(Path.Combine(d, "one.txt"), "first file")
        File.WriteAllText(Path.Combine(d, "two.txt"), "second")
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
        Assert.NotNull(fm)

        ' new folder: the dialog creates "NewFolder", OK keeps it
        DoUi(Sub() CallPrivate(fm, "DoNewFolder"))
        Dim nd As Form = CType(M(fm, "frmNewDir"), Form)
        Assert.True(WaitFor(Function() Ctl(nd, "TB_Name").Text <> ""), "new folder dialog")
        DoUi(Sub() Click(nd, "BT_OK"))
        Dim newdir As String = Directory.GetDirectories(d).Single()

        ' copy both files into it: mark, copy, step in, paste
        SelectItem(fm, "one.txt") : DoUi(Sub() CallPrivate(fm, "DoMark"))
        SelectItem(fm, "two.txt") : DoUi(Sub() CallPrivate(fm, "DoMark"))
        DoUi(Sub() CallPrivate(fm, "DoCopy"))
        GoTo_(fm, newdir)
        DoUi(Sub() CallPrivate(fm, "DoPaste"))
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(newdir, "two.txt"))), "pasted: " & String.Join(",", Directory.GetFileSystemEntries(newdir)))
        Assert.Equal("first file", File.ReadAllText(Path.Combine(newdir, "one.txt")))

        ' rename: the name of an existing file is refused, a new one taken
        DoUi(Sub() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).refresh(False, False))
        SelectItem(fm, "one.txt")
        DoUi(Sub() CallPrivate(fm, "EditProperties", True))
        Dim fp As Form = CType(M(fm, "frmFProperties"), Form)
        Rename(fp, "two.txt")
        Assert.True(File.Exists(Path.Combine(newdir, "one.txt")), "renamed onto an existing name")
        Assert.Contains(CStr(M(M(fm, "str"), "MsgFileAlreadyExists")), CStr(OnUi(Function() MessageShown())))
        Rename(fp, "renamed.txt")
        Assert.True(File.Exists(Path.Combine(newdir, "renamed.txt")), "not renamed")

        ' find: folder and pattern, jump to the hit
        DoUi(Sub() CType(M(fm, "MI_Find"), MenuItem).PerformClick())
        Dim sr As Form = CType(M(fm, "frmSearch"), Form)
        DoUi(Sub()
                 Ctl(sr, "TB_Folder").Text = d
                 Ctl(sr, "TB_SearchPattern").Text = "ren*"
             End Sub)
        Dim found As ListBox = CType(M(sr, "LB_Found"), ListBox)
        Assert.True(WaitFor(Function() found.Items.Count = 2 AndAlso Not CBool(CallPrivate(found.Items(0), "IsString"))), "not found")
        DoUi(Sub()
                 GoTo_(fm, d)
                 found.SelectedIndex = 0
                 Click(sr, "BT_Jump")
             End Sub)
        Assert.Equal("renamed.txt", CStr(OnUi(Function() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).SelectedItem.name)))

        ' properties: size of the renamed file
        DoUi(Sub() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).refresh(False, False))
        SelectItem(fm, "renamed.txt")
        DoUi(Sub() CallPrivate(fm, "EditProperties", False))
        Assert.StartsWith("10 ", CStr(OnUi(Function() Ctl(fp, "TB_Size").Text)))
        DoUi(Sub() Click(fp, "BT_Cancel"))

        ' delete both copies: mark all, delete, confirm
        DoUi(Sub() CallPrivate(fm, "DoMarkAll"))
        DoUi(Sub() CallPrivate(fm, "DoDelete"))
        Assert.Contains("2", CStr(OnUi(Function() MessageShown())))
        DoUi(Sub() CallPrivate(fm, "frmAskDelete_done", DialogResult.Yes))
        Assert.Empty(Directory.GetFileSystemEntries(newdir))
    End Sub

    ''' <summary>Joystick left: one folder up, where the folder just left is selected.</summary>
    Private Shared Sub UpOneLevel(ByVal fm As QuaneRexCS.FileManager, ByVal left As String)
        DoUi(Sub() CallPrivate(FileList(fm), "up_one_level"))
        Assert.True(WaitFor(Function() Not Busy()), "still busy")
        Assert.Equal(left, CStr(OnUi(Function() FileList(fm).SelectedItem?.name)))
    End Sub

    ''' <summary>Joystick left from a folder opened in the list lands on that folder, twice over.</summary>
    <Fact>
    Public Sub FolderUp_LandsOnTheFolderLeft()
        Dim d As String = FreshFolder("up")
        Directory.CreateDirectory(Path.Combine(d, "work", "Letters"))
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
        StepInto(fm, "work")
        StepInto(fm, "Letters")
        UpOneLevel(fm, "Letters")
        UpOneLevel(fm, "work")
    End Sub

    ''' <summary>A folder pasted into a sibling whose name starts with the folder's name.</summary>
    <Fact>
    Public Sub Paste_FolderIntoSiblingWithLongerName()
        Dim d As String = FreshFolder("paste")
        Directory.CreateDirectory(Path.Combine(d, "a"))
        Directory.CreateDirectory(Path.Combine(d, "ab"))
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
        SelectItem(fm, "a") : DoUi(Sub() CallPrivate(fm, "DoCopy"))
        GoTo_(fm, Path.Combine(d, "ab"))
        DoUi(Sub() CallPrivate(fm, "DoPaste"))
        Assert.True(WaitFor(Function() Directory.Exists(Path.Combine(d, "ab", "a"))), "not pasted: " & CStr(OnUi(Function() MessageShown())))
    End Sub

    ''' <summary>Sorting by size (the list's second entry) puts the small, newer file first, and reopens on size.</summary>
    <Fact>
    Public Sub Sorting_BySize_ListsSmallestFirst()
        Dim d As String = FreshFolder("sort")
        File.WriteAllText(Path.Combine(d, "a.txt"), "a larger file")
        File.WriteAllText(Path.Combine(d, "b.txt"), "b")
        File.SetLastWriteTime(Path.Combine(d, "a.txt"), Date.Now.AddDays(-1))
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
        Dim dlg As Form = CType(M(fm, "frmSorting"), Form)
        Dim lb As ListBox = CType(M(dlg, "LB_SortCriterion"), ListBox)
        Try
            DoUi(Sub() CType(M(fm, "MI_Sorting"), MenuItem).PerformClick())
            DoUi(Sub()
                     lb.SelectedIndex = 1
                     Click(dlg, "BT_OK")
                 End Sub)
            Assert.Equal("size", CStr(OnUi(Function() lb.Items(1))))
            Assert.True(WaitFor(Function() ListNames(fm) = "b.txt,a.txt"), CStr(OnUi(Function() ListNames(fm))))
            DoUi(Sub() CType(M(fm, "MI_Sorting"), MenuItem).PerformClick())
            Assert.Equal(1, CInt(OnUi(Function() lb.SelectedIndex)))
        Finally
            DoUi(Sub()
                     lb.SelectedIndex = 0
                     Click(dlg, "BT_OK")
                 End Sub)
        End Try
    End Sub

    Private Shared Function Run(ByVal exe As String, ByVal args As String, ByVal dir As String) As Integer
        Dim psi As New ProcessStartInfo(exe, args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Zip a folder with a password (ZipDlg's OK) and unzip it with Info-ZIP's unzip; a zip made by
    ''' zip lists as a folder, a wrong (empty) password brings up PasswordDlg, the right one extracts;
    ''' the passwords keep their case.
    ''' </summary>
    <Fact>
    Public Sub Zip_MadeByProgramOpensWithUnzip_MadeByZipListsAndExtracts()
        Dim d As String = FreshFolder("zip")
        Directory.CreateDirectory(Path.Combine(d, "src", "sub"))
        File.WriteAllText(Path.Combine(d, "src", "a.txt"), "alpha")
        File.WriteAllText(Path.Combine(d, "src", "sub", "b.txt"), "beta")
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)

        SelectItem(fm, "src")
        Dim made As String = Path.Combine(d, "made.zip")
        DoUi(Sub() CallPrivate(fm, "frmZip_done", DialogResult.OK, made, "Secret"))
        Assert.True(WaitFor(Function() CInt(M(M(fm, "ZipProgress"), "State")) = 2 AndAlso File.Exists(made)), "zip did not end")
        Assert.Equal(0, Run("unzip", "-P Secret -o made.zip -d out", d))
        Assert.Equal("beta", File.ReadAllText(Path.Combine(d, "out", "src", "sub", "b.txt")))

        Assert.Equal(0, Run("zip", "-P Pw -r byzip.zip src", d))
        DoUi(Sub() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).refresh(False, False))
        SelectItem(fm, "byzip.zip")
        DoUi(Sub() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).step_in())
        SelectItem(fm, "src")
        DoUi(Sub() CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox).step_in())
        Assert.Equal("sub,a.txt", CStr(OnUi(Function() ListNames(fm))))

        Dim dest As String = Path.Combine(d, "unzipped")
        Directory.CreateDirectory(dest)
        DoUi(Sub() CallPrivate(fm, "frmUnzip_done", Path.Combine(d, "byzip.zip"), DialogResult.OK, dest))
        Dim pwd As Form = CType(M(fm, "frmPassword"), Form)
        Assert.True(WaitFor(Function() pwd.Visible), "no password prompt")
        DoUi(Sub()
                 Ctl(pwd, "TB_Password").Text = "Pw"
                 Click(pwd, "BT_OK")
             End Sub)
        Assert.True(WaitFor(Function() CInt(M(M(fm, "ZipProgress"), "State")) = 2), "unzip did not end")
        Assert.Equal("beta", File.ReadAllText(Path.Combine(dest, "src", "sub", "b.txt")))
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(dest, "src", "a.txt")))
    End Sub

    ''' <summary>True while a status box (an FTP/Dropbox job) is queued or running.</summary>
    Private Shared Function Busy() As Boolean
        Dim jobs As IList = CType(GetType(Pronto.StandardDialogs.StatusBox).GetField("SB_DataList", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), IList)
        Return jobs.Count > 0
    End Function

    ''' <summary>Presses a button (BtOK, BtYes, ...) of the message box on screen.</summary>
    Private Shared Sub Answer(ByVal button As String, Optional ByVal asking As String = "")
        Assert.True(WaitFor(Function() MessageShown() <> "" AndAlso MessageShown().Contains(asking)), "no message box " & asking)
        DoUi(Sub() Click(OpenForm(Of Pronto.StandardDialogs.MsgBox)(), button))
    End Sub

    Private Shared Function FileList(ByVal fm As QuaneRexCS.FileManager) As Pronto.FormReader.clsFileListBox
        Return CType(M(fm, "FL_ifc"), Pronto.FormReader.clsFileListBox)
    End Function

    ''' <summary>Steps into the selected item (account or folder) and waits for the transfer status box to close.</summary>
    Private Shared Sub StepInto(ByVal fm As QuaneRexCS.FileManager, ByVal name As String)
        SelectItem(fm, name)
        DoUi(Sub() FileList(fm).step_in())
        Assert.True(WaitFor(Function() Not Busy()), "still busy")
    End Sub

    ''' <summary>
    ''' An FTP account against pyftpdlib (.ci/ftp-servers.sh): a wrong password is refused with the
    ''' server's message; then new folder, upload two files, rename one, download it back, delete both.
    ''' </summary>
    <Fact>
    Public Sub Ftp_AccountFolderUploadRenameDownloadDelete()
        Dim d As String = FreshFolder("ftp")
        File.WriteAllText(Path.Combine(d, "one.txt"), "first file")
        File.WriteAllText(Path.Combine(d, "two.txt"), "second")
        Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
        Dim acc As New Pronto.Tools.FTP.FTP_Account With {.Name = "h021 ftp", .Server = "127.0.0.1:2121", .User = "pronto", .Password = "wrong"}
        DoUi(Sub()
                 For Each old As Pronto.FormReader.clsFileListBox.clsFileProps In Pronto.Tools.FTP.GetFolderList()
                     If old.vi.account.Name = acc.Name Then Pronto.Tools.FTP.RemoveAccount(old.vi.account) ' left by a broken run
                 Next
                 Pronto.Tools.FTP.AddAccount(acc)
             End Sub)
        Try
            GoTo_(fm, "\")
            StepInto(fm, acc.Name)
            Answer("BtOK", "530")

            acc.Password = "pronto-ftp"
            GoTo_(fm, "\")
            StepInto(fm, acc.Name)
            Dim folder As String = "h021-" & Date.Now.Ticks.ToString()
            DoUi(Sub() CallPrivate(fm, "DoNewFolder"))
            Dim nd As Form = CType(M(fm, "frmNewDir"), Form)
            Assert.True(WaitFor(Function() nd.Visible), "new folder dialog")
            DoUi(Sub()
                     Ctl(nd, "TB_Name").Text = folder
                     Click(nd, "BT_OK")
                 End Sub)
            Assert.True(WaitFor(Function() ListNames(fm).Contains(folder)), "no new folder: " & ListNames(fm))
            ' joystick left from the new, empty folder goes back to the account's list, on the folder
            StepInto(fm, folder)
            UpOneLevel(fm, folder)

            ' upload: copy the local files, paste in the remote folder, confirm
            GoTo_(fm, d)
            DoUi(Sub() CallPrivate(fm, "DoMarkAll"))
            DoUi(Sub() CallPrivate(fm, "DoCopy"))
            GoTo_(fm, "\")
            StepInto(fm, acc.Name)
            StepInto(fm, folder)
            DoUi(Sub() CallPrivate(fm, "DoPaste"))
            Answer("BtOK", "upload ")
            Assert.True(WaitFor(Function() ListNames(fm) = "one.txt,two.txt"), "uploaded: " & ListNames(fm))

            ' rename one
            SelectItem(fm, "one.txt")
            DoUi(Sub() CallPrivate(fm, "EditProperties", True))
            Rename(CType(M(fm, "frmFProperties"), Form), "renamed.txt")
            Assert.True(WaitFor(Function() ListNames(fm).Contains("renamed.txt")), "renamed: " & ListNames(fm))

            ' download it into a local folder
            SelectItem(fm, "renamed.txt")
            DoUi(Sub() CallPrivate(fm, "DoCopy"))
            Dim back As String = FreshFolder("ftp-back")
            GoTo_(fm, back)
            DoUi(Sub() CallPrivate(fm, "DoPaste"))
            Answer("BtOK", "download ")
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(back, "renamed.txt"))), "not downloaded")
            Assert.True(WaitFor(Function() Not Busy()), "still busy")
            Assert.Equal("first file", File.ReadAllText(Path.Combine(back, "renamed.txt")))

            ' delete both remote files
            GoTo_(fm, "\")
            StepInto(fm, acc.Name)
            StepInto(fm, folder)
            DoUi(Sub() CallPrivate(fm, "DoMarkAll"))
            DoUi(Sub() CallPrivate(fm, "DoDelete"))
            Answer("BtOK", "delete ")
            Assert.True(WaitFor(Function() ListNames(fm) = ""), "left: " & ListNames(fm))
        Finally
            DoUi(Sub() Pronto.Tools.FTP.RemoveAccount(acc))
        End Try
    End Sub

    ''' <summary>
    ''' A Dropbox account against the stand-in (stubs/DropboxService), listed from the key file the
    ''' stand-in writes (its --keyfile option): joystick left leaves its empty folder for the
    ''' accounts; then browse, upload a file and get its share link, which lands on the clipboard.
    ''' </summary>
    <Fact>
    Public Sub Dropbox_BrowseUploadShareLink()
        Dim d As String = FreshFolder("dropbox")
        Dim served As String = FreshFolder("dropbox-served")
        File.WriteAllText(Path.Combine(d, "up.txt"), "to the cloud")
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim keyfile As String = "/Pronto/User/ProntoDropbox_h021.pkey"
        Using server As New DropboxService.DropboxServer(port, served, "test-token")
            Environment.SetEnvironmentVariable("DROPBOX_API_V2", server.BaseAddress)
            server.WriteKeyFile(keyfile, "h021 dropbox")
            Dim fm As QuaneRexCS.FileManager = ShowFileManager(d)
            SelectItem(fm, "up.txt")
            DoUi(Sub() CallPrivate(fm, "DoCopy"))
            GoTo_(fm, "\")
            StepInto(fm, "h021 dropbox") ' empty: joystick left goes back to the accounts, on this one
            UpOneLevel(fm, "h021 dropbox")
            Directory.CreateDirectory(Path.Combine(served, "Books"))
            DoUi(Sub() CType(M(fm, "MI_Refresh"), MenuItem).PerformClick()) ' connects anew
            StepInto(fm, "h021 dropbox")
            Assert.Equal("Books", CStr(OnUi(Function() ListNames(fm))))
            StepInto(fm, "Books")
            DoUi(Sub() CallPrivate(fm, "DoPaste"))
            Answer("BtOK", "upload ")
            Assert.True(WaitFor(Function() ListNames(fm) = "up.txt"), "uploaded: " & ListNames(fm))
            Assert.Equal("to the cloud", File.ReadAllText(Path.Combine(served, "Books", "up.txt")))
            Answer("BtOK", "upload finished")

            SelectItem(fm, "up.txt")
            DoUi(Sub() CType(M(fm, "MI_ShareLink"), MenuItem).PerformClick())
            Assert.True(WaitFor(Function() Not Busy(), 30), "still busy")
            Dim link As String = CStr(OnUi(Function() Pronto.Tools.Clipboard.GetData(Pronto.Tools.Clipboard.ClipboardFormats.CF_UNICODETEXT)))
            Assert.StartsWith(server.BaseAddress, link)
            File.Delete(keyfile)
        End Using
    End Sub

    Private Shared Function TimerForm(ByVal field As String) As Form
        Dim timers As Type = GetType(QuaneRexCS.FileManager).Assembly.GetType("QuaneRexCS.Timers")
        Return CType(timers.GetField(field, BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing), Form)
    End Function

    ''' <summary>Stopwatch: start, pause, resume, stop; the status shows the time without the pause.</summary>
    <Fact>
    Public Sub Stopwatch_StartPauseResumeStop()
        Dim sw As Form = TimerForm("TheStopwatch")
        DoUi(Sub() CallPrivate(sw, "ShowMe"))
        DoUi(Sub() Click(sw, "BT_Start"))
        Threading.Thread.Sleep(1100)
        DoUi(Sub() Click(sw, "BT_Pause"))
        Threading.Thread.Sleep(1500)
        DoUi(Sub() Click(sw, "BT_Resume"))
        DoUi(Sub() Click(sw, "BT_Stop"))
        Dim t As TimeSpan = CType(M(sw, "LastEndTime"), TimeSpan)
        Assert.InRange(t.TotalSeconds, 1.0, 2.0)
        DoUi(Sub() Click(sw, "BT_ShowStatus"))
        Assert.Contains("0:00:01", CStr(OnUi(Function() MessageShown())))
        Answer("BtOK")
        DoUi(Sub() sw.Hide())
    End Sub

    ''' <summary>
    ''' A two-second timer typed and started without OK, and an alarm set for the next minute
    ''' (through AlarmEdit) both fire through AlarmManager and the clock: the timer form shows the
    ''' end and rings, the alarm shows its message.
    ''' </summary>
    <Fact>
    Public Sub TimerAndAlarm_Fire()
        Dim tm As Form = TimerForm("TheTimer")
        Dim log As Long = LogLength()
        DoUi(Sub()
                 CallPrivate(tm, "ShowMe")
                 Ctl(tm, "TB_Duration").Text = "0:0:2"
                 Click(tm, "BT_Start")
             End Sub)
        Assert.Equal(TimeSpan.FromSeconds(2), CType(M(tm, "Duration"), TimeSpan))

        Dim al As Form = TimerForm("TheAlarms")
        Dim due As Date = Date.Now.AddMinutes(1)
        DoUi(Sub()
                 CallPrivate(al, "ShowMe")
                 CallPrivate(al, "ShowEditWindow", 0)
             End Sub)
        Dim ed As Form = CType(M(al, "frmAlarmEdit"), Form)
        DoUi(Sub()
                 Ctl(ed, "TB_Name").Text = "h021 alarm"
                 Ctl(ed, "TB_Time").Text = Pronto.DateTime.Time2HMStr(due)
                 For Each cb As String In {"CB_Active", "CB_Su", "CB_Mo", "CB_Tu", "CB_We", "CB_Th", "CB_Fr", "CB_Sa"}
                     CType(M(ed, cb), CheckBox).Checked = True
                 Next
                 Click(ed, "BT_OK")
             End Sub)
        Try
            Assert.True(WaitFor(Function() CInt(M(tm, "status")) = 0 AndAlso tm.Visible, 45), "the timer did not fire")
            Assert.True(WaitFor(Function() LoggedSince(log).Contains("timalarm.wav")), "the timer did not ring")
            Assert.True(WaitFor(Function() MessageShown().Contains("h021 alarm"), 90), "the alarm did not fire")
            Answer("BtOK")
        Finally
            DoUi(Sub()
                     CallPrivate(al, "ShowEditWindow", 0)
                     CType(M(ed, "CB_Active"), CheckBox).Checked = False
                     Click(ed, "BT_OK")
                     tm.Hide()
                     al.Hide()
                 End Sub)
        End Try
    End Sub

End Class
