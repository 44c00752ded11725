' A file-search dialog: the user enters a folder and a name pattern, and a background walk of the
' folder tree fills a list box with matching directories and files while it runs. Editing either
' text box restarts the search through clsAsyncSearch, which walks the tree on a thread-pool
' thread while a 500 ms timer copies the found items and raises NewData. The NewData handler
' merges that copy into the list box and appends one status row. OK and Jump store folder and
' pattern as user data before raising done; Cancel only raises done.
Imports System.IO
Imports System.Collections.Generic
Imports Pronto

Partial Class Search

    ''' <summary>
    ''' Field initializers are the defaults until ReadUserData in MyNew fills them from
    ''' FileManager.xml; ReadControls writes them back.
    ''' </summary>
    Class Search_Settings
        Public Folder As String = "\"
        Public Pattern As String = "*.*"
    End Class

    ''' <summary>
    ''' Filled by LocalizeStrings in MyNew.
    ''' </summary>
    Class Search_Strings
        Public Searching As String = "searching.." ' wird in datei ersetzt
        Public Finished As String = "finished" ' wird in datei ersetzt
        Public NothingFound As String = "nothing found" ' wird in datei ersetzt
        Public PathSeparator As String = " at " ' wird in datei ersetzt
    End Class
    Private sett As Search_Settings
    ''' <summary>
    ''' Shared so that clsMyItem.ToString can reach PathSeparator; each new Search instance replaces
    ''' it.
    ''' </summary>
    Friend Shared str As Search_Strings

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Shared so the worker thread in clsAsyncSearch can call ShowThis; Show sets it before any
    ''' search starts.
    ''' </summary>
    Friend Shared FileFilter As FormReader.clsFileListBox.FilterSettings
    Private WithEvents frmSelectFolder As StandardDialogs.SelectFolderDlg


    ''' <summary>
    ''' SelectedItem is the list box's selected item for Jump and Nothing for OK and Cancel.
    ''' </summary>
    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal SelectedItem As clsMyItem)

    Sub New()
        InitializeComponent()

        MyNew()
    End Sub

    ''' <summary>
    ''' sett and str must exist before LocalizeStrings and ReadUserData fill them.
    ''' </summary>
    Private Sub MyNew()
        sett = New Search_Settings
        str = New Search_Strings
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
            .LocalizeStrings(str, "FileManager.xml", "")
        End With
        Pronto.FormReader.ReadUserData(sett, "FileManager.xml", "")
        frmSelectFolder = New StandardDialogs.SelectFolderDlg
    End Sub


    ''' <summary>
    ''' Assigning the text boxes raises TextChanged only when the value differs, so the explicit
    ''' Update_LB_Found call makes sure a search runs even when the text is unchanged.
    ''' </summary>
    Public Overloads Sub Show(ByVal Filter As FormReader.clsFileListBox.FilterSettings)
        FileFilter = Filter
        MyBase.Show()
        TB_Folder.Text = sett.Folder
        TB_SearchPattern.Text = sett.Pattern
        TB_Folder.Focus()

        Update_LB_Found()

    End Sub

    ''' <summary>
    ''' Only a running search is marked as interrupted; Search_Activated restarts it when the form
    ''' comes back.
    ''' </summary>
    Private Sub Search_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        AsyncSearch.stop_searching()
    End Sub

    Private Sub Search_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If AsyncSearch.WasInterrupted() Then Update_LB_Found()
    End Sub

    ''' <summary>
    ''' Resets the list to a single status row and disables Jump. init either starts at once or
    ''' defers the start until a running walk has stopped.
    ''' </summary>
    Private Sub Update_LB_Found()
        LB_Found.Items.Clear()
        LB_Found.Items.Add(New clsMyItem(str.Searching))
        BT_Jump.Enabled = False
        AsyncSearch.init(TB_Folder.Text, TB_SearchPattern.Text)
    End Sub

    ''' <summary>
    ''' Trims the last path segment until an existing directory remains, e.g. "C:\data\gone\x"
    ''' becomes "C:\data\gone", then "C:\data" if that exists. When no separator is left, the path
    ''' falls back to "\". Exceptions from malformed paths are swallowed so trimming continues.
    ''' </summary>
    Private Sub BtBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Browse.Click
        Dim di As System.IO.DirectoryInfo
        Dim path As String = TB_Folder.Text
        Do
            Try
                di = New System.IO.DirectoryInfo(path)
                If di.Exists Then
                    Exit Do
                End If
            Catch ex As Exception

            End Try

            Dim i As Integer = path.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            If i >= 0 Then
                path = path.Substring(0, i)
            Else
                path = "\"
                Exit Do
            End If
        Loop While True
        frmSelectFolder.Show(path)
    End Sub

    ''' <summary>
    ''' Settings are saved before done is raised, so a handler that reopens the dialog sees the new
    ''' values.
    ''' </summary>
    Private Sub BT_Jump_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Jump.Click
        ReadControls()
        RaiseEvent done(DialogResult.OK, CType(LB_Found.SelectedItem, clsMyItem))
        Me.Hide()
    End Sub

    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ReadControls()
        RaiseEvent done(DialogResult.OK, Nothing)
        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(DialogResult.Cancel, Nothing)
        Me.Hide()
    End Sub

    Private Sub ReadControls()
        sett.Folder = TB_Folder.Text
        sett.Pattern = TB_SearchPattern.Text
        Pronto.FormReader.WriteUserData(sett, "FileManager.xml", "")
    End Sub

    Private Sub TB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Folder.TextChanged, TB_SearchPattern.TextChanged
        Update_LB_Found()
    End Sub

    ''' <summary>
    ''' Jump is enabled only for a real directory or file row, never for the status row.
    ''' </summary>
    Private Sub LB_Found_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Found.SelectedValueChanged
        Dim enable As Boolean = False

        If LB_Found.Items.Count > 0 AndAlso _
            Not LB_Found.SelectedItem Is Nothing AndAlso _
            Not CType(LB_Found.SelectedItem, clsMyItem).IsString Then
            enable = True
        End If
        BT_Jump.Enabled = enable
    End Sub

    ''' <summary>
    ''' Setting TB_Folder.Text restarts the search through TB_TextChanged.
    ''' </summary>
    Private Sub frmSelectFolder_done(ByVal result As System.Windows.Forms.DialogResult, ByVal fullname As String) Handles frmSelectFolder.done
        If result = Windows.Forms.DialogResult.OK Then
            TB_Folder.Text = fullname
        End If
        TB_Folder.Focus()
    End Sub

    '' threadsichere Methoden:

    Private WithEvents AsyncSearch As New clsAsyncSearch
    ''' <summary>
    ''' Runs only while the form is active. Rows are merged in place: a row is replaced only when
    ''' its text differs, and surplus rows are removed. Example: rows [a, searching..] and finished
    ''' data [a, b] become [a, b, finished], and row 0 is left untouched.
    ''' </summary>
    Private Sub AsyncSearch_NewData(ByVal Itemlist As System.Collections.Generic.List(Of clsMyItem), ByVal finished As Boolean) Handles AsyncSearch.NewData
        If FormReader.Active Then
            ' True when the list held only one row before the merge, typically the status row left
            ' by Update_LB_Found, so index 0 is selected on the first delivery after a restart.
            Dim SelIndex As Boolean = (LB_Found.Items.Count = 1) ' select first item, if only one item is found!
            Dim My_Str As String
            If finished Then
                If Itemlist.Count = 0 Then
                    My_Str = str.NothingFound
                Else
                    My_Str = str.Finished
                End If
            Else
                My_Str = str.Searching
            End If

            Dim my_list As New List(Of clsMyItem)
            my_list.AddRange(Itemlist)
            my_list.Add(New clsMyItem(My_Str))
            Dim i As Integer = 0
            For Each Item As clsMyItem In my_list
                If Not (LB_Found.Items.Count > i AndAlso LB_Found.Items(i).ToString = Item.ToString) Then
                    If LB_Found.Items.Count > i Then
                        LB_Found.Items(i) = Item
                    Else
                        LB_Found.Items.Add(Item)
                    End If
                End If
                i += 1
            Next
            Do While LB_Found.Items.Count > i
                LB_Found.Items.RemoveAt(i)
            Loop
            ' Clearing to -1 first means that setting 0 is always a change, so the selection
            ' handler re-evaluates Jump.
            If SelIndex Then
                ' prevent highlight on listbox
                Try
                    LB_Found.SelectedIndex = -1
                Catch ex As Exception

                End Try
                Try
                    ' select the first index
                    LB_Found.SelectedIndex = 0
                Catch ex As Exception

                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Idle when finished is True. init during a walk sets _stop and StartPending; the worker exits
    ''' and sets finished, and the next tick calls start. The timer runs from start until a tick
    ''' delivers finished data.
    ''' </summary>
    Private Class clsAsyncSearch
        ''' <summary>
        ''' Checked only on entering a directory, so the count can exceed this by the matches of the
        ''' current directory.
        ''' </summary>
        Dim MaxItems As Integer = 200
        Private folder As String
        Private pattern As String
        Private _stop As Boolean = False
        Private _interrupted As Boolean = False
        Private StartPending As Boolean = False
        Private WithEvents timer As New Timer

        Private Items As New List(Of clsMyItem)
        Private HasChanged As Boolean
        Private finished As Boolean = True

        Public Event NewData(ByVal Itemlist As List(Of clsMyItem), ByVal finished As Boolean)

        ''' <summary>
        ''' Folder and pattern are stored first, so a deferred start uses the latest values.
        ''' </summary>
        Sub init(ByVal Folder As String, ByVal SearchPattern As String)
            Me.folder = Folder
            Me.pattern = SearchPattern
            If Me.finished Then
                start()
            Else
                Me._stop = True
                Me.StartPending = True
            End If
        End Sub

        ''' <summary>
        ''' Sets _interrupted only if a walk is running, so WasInterrupted stays False after a walk
        ''' that completed.
        ''' </summary>
        Sub stop_searching()
            If Me.finished = False Then
                Me._stop = True
                Me._interrupted = True
            End If
        End Sub

        Function WasInterrupted() As Boolean
            Return Me._interrupted
        End Function

        ''' <summary>
        ''' Turning the timer off and on restarts its interval. Items is cleared before the worker
        ''' is queued, so no stale rows survive.
        ''' </summary>
        Private Sub start()
            Me._stop = False
            Me._interrupted = False
            Me.finished = False
            Me.StartPending = False
            Me.HasChanged = False
            Items.Clear()
            timer.Enabled = False
            timer.Enabled = True
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf FindItems, Nothing)
        End Sub

        Sub New()
            timer.Interval = 500
            timer.Enabled = False
        End Sub

        ''' <summary>
        ''' The lock guards against the copy made in timer_Tick on the other thread. HasChanged
        ''' tells the next tick to publish.
        ''' </summary>
        Sub FoundItem(ByVal FileInfo As FileInfo)
            SyncLock Items
                Items.Add(New clsMyItem(FileInfo))
            End SyncLock
            Me.HasChanged = True
        End Sub

        Sub FoundItem(ByVal DirInfo As DirectoryInfo)
            SyncLock Items
                Items.Add(New clsMyItem(DirInfo))
            End SyncLock
            Me.HasChanged = True
        End Sub

        ''' <summary>
        ''' A pending restart takes precedence over publishing, so results of a stopped walk are
        ''' dropped and start clears them. finished is read before the copy; a walk that ends after
        ''' this read sets HasChanged again, so a later tick publishes the final state.
        ''' </summary>
        Private Sub timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer.Tick
            If Me.finished And Me.StartPending Then
                Me.start()
            ElseIf Me.HasChanged Then
                Me.HasChanged = False
                Dim isFinished As Boolean = Me.finished
                Dim snapshot As List(Of clsMyItem)
                SyncLock Items
                    snapshot = New List(Of clsMyItem)(Items)
                End SyncLock
                RaiseEvent NewData(snapshot, isFinished)
                ' Disabled after finished data is delivered, until the next start.
                If isFinished Then timer.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Thread-pool entry point at below-normal priority. Any exception, such as a denied
        ''' directory, ends the whole walk silently. finished is set before HasChanged, so the tick
        ''' that sees the change also sees the end.
        ''' </summary>
        Private Sub FindItems(ByVal o As Object)
            Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.BelowNormal
            Try
                Dim di As New DirectoryInfo(folder)
                If di.Exists Then

                    FindItems(di, Me.pattern)
                End If
            Catch ex As Exception
            End Try
            Me.finished = True
            Me.HasChanged = True
        End Sub

        ''' <summary>
        ''' Reports matching subdirectories, then matching files, then recurses into every
        ''' subdirectory whether it matches or not. With "*.txt", a folder "src" is not listed but
        ''' is still searched. _stop is checked after each item.
        ''' </summary>
        Private Sub FindItems(ByVal Directory As DirectoryInfo, ByVal SearchPattern As String)
            If Me._stop Then Exit Sub
            If Items.Count > MaxItems Then Exit Sub
            ' ermittle subdirectories
            For Each subdir As DirectoryInfo In Directory.GetDirectories(SearchPattern)
                If FileFilter.ShowThis(subdir) Then FoundItem(subdir)
                If Me._stop Then Exit Sub
            Next
            If Me._stop Then Exit Sub
            ' ermittle die Files
            For Each File As FileInfo In Directory.GetFiles(SearchPattern)
                If FileFilter.ShowThis(File) Then FoundItem(File)
                If Me._stop Then Exit Sub
            Next
            If Me._stop Then Exit Sub
            ' Durchsuche die SubDirectories
            For Each dir As DirectoryInfo In Directory.GetDirectories
                FindItems(dir, SearchPattern)
                If Me._stop Then Exit For
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Holds one directory, one file, or one text; a text-only item is a status row.
    ''' </summary>
    Friend Class clsMyItem
        Dim di As DirectoryInfo
        Dim fi As FileInfo
        Dim text As String

        Sub New(ByVal dir As DirectoryInfo)
            di = dir
            fi = Nothing
            text = ""
        End Sub

        Sub New(ByVal file As FileInfo)
            fi = file
            di = Nothing
            text = ""
        End Sub

        Sub New(ByVal txt As String)
            fi = Nothing
            di = Nothing
            text = txt
        End Sub

        ''' <summary>
        ''' Returns the name, then PathSeparator, then the parent path without a leading separator.
        ''' Example: file \docs\a.txt gives GetDirectoryName "\docs", trimmed to "docs", so the
        ''' result is "a.txt at docs".
        ''' </summary>
        Overrides Function ToString() As String
            Dim ret As String = ""
            If Not di Is Nothing Then
                ret = System.IO.Path.GetDirectoryName(di.FullName)
                If ret.Length >= 1 AndAlso ret.StartsWith(System.IO.Path.DirectorySeparatorChar) Then ret = ret.Substring(1)
                If ret <> "" Then ret = str.PathSeparator & ret
                ret = di.Name & ret
            ElseIf Not fi Is Nothing Then
                ret = System.IO.Path.GetDirectoryName(fi.FullName)
                If ret.Length >= 1 AndAlso ret.StartsWith(System.IO.Path.DirectorySeparatorChar) Then ret = ret.Substring(1)
                If ret <> "" Then ret = str.PathSeparator & ret
                ret = fi.Name & ret
            Else
                ret = text
            End If
            Return ret
        End Function

        Function IsString() As Boolean
            If di Is Nothing And fi Is Nothing Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Returns the containing folder, or "" for a status row.
        ''' </summary>
        Function GetPath() As String
            If Not di Is Nothing Then
                Return di.Parent.FullName
            ElseIf Not fi Is Nothing Then
                Return fi.DirectoryName
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the bare name without its path, or "" for a status row.
        ''' </summary>
        Function GetName() As String
            If Not di Is Nothing Then
                Return di.Name
            ElseIf Not fi Is Nothing Then
                Return fi.Name
            Else
                Return ""
            End If
        End Function

    End Class

End Class
