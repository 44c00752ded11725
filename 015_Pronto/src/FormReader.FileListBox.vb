' Shows a ListBox of clsFileProps rows and navigates local folders, folders inside zip archives
' and virtual (FTP account) trees. actualpath holds the current local folder with a trailing "\".
' currentParent stands in for the listed folder when no row is selected. Marks live on the items,
' and bookmarks live in two private fields. The shared constructor subscribes a blocking wait to
' AppManager.On_MediaChanged before any instance adds OnMediaChanged. Changes are reported to the
' owner through FileListChanged, ContentChanged, ON_refresh_int and ON_gotInfo.
Imports Pronto.Tools.FTP
Imports Pronto.Tools.Compression
Imports Pronto.StandardDialogs
Imports Pronto.FormReader.clsFileListBox

Partial Public Class FormReader


    Partial Public Class clsFileListBox

        ''' <summary>
        ''' The ByRef consumed flag on the two activation events lets a handler report back to
        ''' whoever called RaiseEvent_FileActivated or RaiseEvent_FolderActivated.
        ''' </summary>
        Public Event File_Activated As File_ActivatedEventHandler
        Public Event Folder_Activated As Folder_ActivatedEventHandler
        Public Event FileListChanged As FileListChangedEventHandler
        Public Event ContentChanged As ContentChangedEventHandler

        Public AllowMarking As Boolean = True
        ''' <summary>
        ''' When True, OnFileListChange and OnMediaChanged reload the listing themselves. When False
        ''' they only raise FileListChanged.
        ''' </summary>
        Public RefreshOnFilelistChange As Boolean = False
        ''' <summary>
        ''' This is Shared, so it is visible to every instance; it is only True while
        ''' OnFileListChange runs its refresh and event.
        ''' </summary>
        Friend Shared SuppressBusyBeep As Boolean = False

        Public FileFilter As FilterSettings
        Public FileSorting As FileSortSettings

        'is being called when filesystemwatcher raises event saying, folder has been deleted or changerd
        Private Sub OnFileListChange(ByVal DeviceId As Integer)
            ' Nothing happens before a ListBox is attached. The hidden argument of refresh is True
            ' unless the list is both focused and visible, so a list in the background is reloaded
            ' without init choosing a selection.
            If Not Me.FileList Is Nothing Then
                SuppressBusyBeep = True

                If RefreshOnFilelistChange = True Then
                    Me.refresh(True, (Me.FileList.Focused And Me.FileList.Visible) = False)
                End If
                RaiseEvent FileListChanged("", True)

                SuppressBusyBeep = False
            End If

        End Sub

        'is being called when filesystemwatcher raises event saying, folder has been deleted or changed
        Private Sub OnMediaChanged(ByVal Path As String, ByVal Inserted As Boolean)
            If currentParent IsNot Nothing Then
                If currentParent.isVirtualItem Then
                    'ignore changes made outside ftp
                    Exit Sub
                End If
            End If

            If Not Me.FileList Is Nothing Then
                ' Both sides are lowercased so path comparison ignores case. DI_actualpath has no
                ' trailing "\", which the equality tests below rely on.
                Dim currentPath As String = DI_actualpath.ToLower
                Dim ChangedPath As String = Path.ToLower

                ' Worked cases with current folder "\sd card\books": removing "\sd card" matches
                ' through StartsWith("\sd card\"). Creating "\sd card\books\new" matches because
                ' its GetDirectoryName is "\sd card\books". The last clause also catches removals
                ' of direct children.
                If (Not Inserted And (currentPath = ChangedPath OrElse currentPath.StartsWith(ChangedPath.TrimEnd("\"c) & "\"))) OrElse _
                      currentPath = IO.Path.GetDirectoryName(ChangedPath) Then
                    ' The event fires before the refresh, so handlers still see the old list.
                    RaiseEvent FileListChanged(Path, Inserted)

                    If RefreshOnFilelistChange = True Then
                        Me.refresh(True, (Me.FileList.Focused And Me.FileList.Visible) = False)

                        ' Refocusing is only tried when the list is focused and visible, which is
                        ' the case where refresh was not hidden.
                        If Me.FileList.Focused = True And Me.FileList.Visible = True Then
                            'if media was inserted or folder was created, focus it - if present
                            If Path <> "" And Inserted = True Then
                                ' Rows are compared by full path ignoring case; the first folder
                                ' that matches is selected.
                                For Each item As clsFileProps In Me.FileList.Items
                                    If item.isFolder Then
                                        If ((CType(item.di, IO.FileSystemInfo).FullName).ToLower = Path.ToLower) Then
                                            ' A failure while setting SelectedItem is swallowed,
                                            ' leaving whatever selection the refresh made.
                                            Try
                                                Me.FileList.SelectedItem = item
                                            Catch ex As Exception
                                            End Try

                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If

        End Sub

        Private Shared Sub WaitOnFilesysReady(ByVal DeviceId As Integer)
            ' Blocks the calling thread for one second.
            System.Threading.Thread.Sleep(1000)
        End Sub
        ''' <summary>
        ''' Only insertions wait. It polls up to 20 times at 100 ms, about two seconds at most,
        ''' until the directory exists, refreshing the DirectoryInfo each time. Removals return at
        ''' once.
        ''' </summary>
        Private Shared Sub WaitOnFilesysReadyEx(ByVal Path As String, ByVal Inserted As Boolean)
            Dim retryCount As Integer = 0
            If Inserted Then
                Dim di As New IO.DirectoryInfo(Path)
                While Not di.Exists And retryCount < 20
                    System.Threading.Thread.Sleep(100)
                    retryCount += 1
                    di.Refresh()
                End While
            End If
        End Sub

        ''' <summary>
        ''' Runs once per type before the first instance is built, so this wait is subscribed before
        ''' any instance handler.
        ''' </summary>
        Shared Sub New()
            AddHandler AppManager.On_MediaChanged, AddressOf WaitOnFilesysReadyEx
        End Sub

        ''' <summary>
        ''' FileList is assigned before anything else because OnMediaChanged tests it. Each instance
        ''' gets its own filter and sort settings.
        ''' </summary>
        Friend Sub New(ByVal RefListBox As ListBox)
            Me.FileList = RefListBox

            AddHandler AppManager.On_MediaChanged, AddressOf OnMediaChanged

            Me.FileFilter = New FilterSettings
            Me.FileSorting = New FileSortSettings
        End Sub

        ''' <summary>
        ''' ON_open is raised by step_in, ON_refresh_int by refresh, and ON_gotInfo after every
        ''' marking change.
        ''' </summary>
        Friend Event ON_open As ON_openEventHandler
        Friend Event ON_refresh_int As ON_refresh_intEventHandler
        Friend Event ON_gotInfo As ON_gotInfoEventHandler

        ''' <summary>
        ''' Declared WithEvents so the Handles clause on On_FileList_SelectedIndexChanged is wired
        ''' to the assigned ListBox.
        ''' </summary>
        Friend WithEvents FileList As ListBox


        ''' <summary>
        ''' Current local folder; "\" is the root. open, up_one_level and JumpBookmark keep a
        ''' trailing "\" on other values.
        ''' </summary>
        Public actualpath As String = "\"

        ''' <summary>
        ''' Only raises ON_open; the actual opening is left to its handler.
        ''' </summary>
        Public Sub step_in()
            RaiseEvent ON_open()
        End Sub

        ''' <summary>
        ''' Only a plain local listing is reloaded through init. ON_refresh_int is raised in every
        ''' case, including when the listing is left untouched.
        ''' </summary>
        Public Sub refresh(Optional ByVal TryKeepSelection As Boolean = False, Optional ByVal hidden As Boolean = False)
            'if maybe selected item was zip-item leave unchanged as it will corrupt zip-item-directory
            Dim fp As clsFileProps = Nothing
            If Me.FileList.SelectedItem IsNot Nothing Then
                fp = CType(Me.FileList.SelectedItem, clsFileProps)
            End If

            If fp IsNot Nothing AndAlso (fp.isZipItem OrElse (fp.isVirtualItem AndAlso fp.vi.IsRoot = False)) Then
                'leave unchanged
            ElseIf fp Is Nothing AndAlso Me.ParentFolder_IsVirtual Then
                'leave unchanged
            Else
                init(Me.actualpath, TryKeepSelection, hidden)
            End If

            RaiseEvent ON_refresh_int()
        End Sub

        ''' <summary>
        ''' Returns Nothing when no ListBox is attached or nothing is selected.
        ''' </summary>
        Public ReadOnly Property SelectedItem() As clsFileProps
            Get
                If Me.FileList Is Nothing OrElse Me.FileList.SelectedItem Is Nothing Then Return Nothing
                Return CType(Me.FileList.SelectedItem, clsFileProps)
            End Get
        End Property

        Private currentPosition As clsFileProps = Nothing
        ''' <summary>
        ''' currentPosition follows the ListBox selection. currentParent is consulted when no row is
        ''' selected, for example in an empty virtual folder.
        ''' </summary>
        Private currentParent As clsFileProps = Nothing

        Public Function ParentFolder_IsVirtual() As Boolean
            If currentParent IsNot Nothing AndAlso currentParent.isVirtualItem Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns True only when the current parent is a virtual Dropbox account and every source
        ''' item is virtual with the very same account object (reference comparison with Is). An
        ''' empty source list therefore gives True.
        ''' </summary>
        Public Function IsDropboxCopy(ByVal src As List(Of clsFileProps)) As Boolean
            'dropbox copy within same account possible - flag not set
            If currentParent Is Nothing Then Return False
            If Not currentParent.isVirtualItem Then Return False
            If currentParent.vi.account.IsDropbox(True) = False Then Return False

            Dim currentAccount As Pronto.Tools.FTP.FTP_Account = currentParent.vi.account

            For Each srcItem As clsFileProps In src
                If srcItem.isVirtualItem = False OrElse srcItem.vi.account IsNot currentAccount Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' The branch depends on the kind of the selected row. With nothing selected, currentParent
        ''' decides. ContentChanged is raised on every path, even when nothing moves.
        ''' </summary>
        Friend Sub up_one_level()

            Dim p As clsFileProps = CType(Me.FileList.SelectedItem, clsFileProps)
            Dim index As Integer
            Dim act As String, st As String

            If Not p Is Nothing AndAlso p.isZipItem Then

                ' For zip entries the parent is taken from the entry's Directory, split on the
                ' platform separator.
                st = p.zi.Directory
                index = st.LastIndexOf(IO.Path.DirectorySeparatorChar)

                If st = "" Then 'root
                    ' Directory "" means the archive root. actualpath still points at the folder
                    ' holding the archive, so that folder is reloaded and the archive itself
                    ' selected.
                    Me.fill_filelist("", True)
                    filelist_selectName(IO.Path.GetFileName(p.zi.ZipFileFullname))
                ElseIf index < 0 Then 'initial subfolder
                    ' Example: Directory "docs" reopens the archive root and selects "docs".
                    ' Directory "docs\img" gives index 4, st "docs", and selects "img".
                    ZIP_FillFilelist(p.zi.ZipFileFullname, "")
                    filelist_selectName(IO.Path.GetFileName(p.zi.Directory))
                Else 'other subfolder
                    st = st.Substring(0, index)
                    ZIP_FillFilelist(p.zi.ZipFileFullname, st)
                    filelist_selectName(IO.Path.GetFileName(p.zi.Directory))
                End If

            ElseIf Not p Is Nothing AndAlso p.isVirtualItem Then

                ' A virtual root row has no parent. A root child returns to the local root list
                ' and selects its account entry. Deeper levels step out through FTP_DoNavigate.
                If p.vi.IsRoot = True Then
                    'do nothing
                ElseIf p.vi.IsRootChild Then
                    Me.fill_filelist("", True)
                    filelist_selectName(IO.Path.GetFileName(p.vi.accountName))
                Else
                    FTP_DoNavigate(p.vi, enFTPCmd.step_out)
                End If

            ElseIf p Is Nothing AndAlso Not currentParent Is Nothing AndAlso currentParent.isVirtualItem Then

                ' An empty account root is the server's root entry, which has no parent to step to.
                If Me.currentParent.vi.IsRoot OrElse Me.currentParent.vi.GetEntry.IsRoot Then
                    ' The account name is read before fill_filelist replaces the list, then used
                    ' to reselect the account row.
                    st = Me.currentParent.vi.accountName
                    Me.fill_filelist("", True)
                    filelist_selectName(IO.Path.GetFileName(st))
                ElseIf Me.currentParent.vi.IsRootChild Then
                    FTP_DoNavigate(currentParent.vi, enFTPCmd.step_to)
                Else
                    FTP_DoNavigate(currentParent.vi, enFTPCmd.step_to)
                End If

            ElseIf actualpath <> "\" Then

                ' Example: "\sd card\books\" gives DI_actualpath "\sd card\books", index 8, act
                ' "books" and actualpath "\sd card\". A path without "\" leaves "", which becomes
                ' root. A FullName under Mono separates with "/", which counts as "\" here.
                index = DI_actualpath.LastIndexOfAny("\/".ToCharArray)
                act = DI_actualpath.Substring(index + 1)
                actualpath = DI_actualpath.Substring(0, index + 1).Replace("/", "\")

                If actualpath = "" Then
                    actualpath = "\"
                End If

                ' If the parent folder cannot be listed, the view falls back to the root.
                If Not fill_filelist("", True) Then
                    actualpath = "\"
                    fill_filelist("", True)
                End If

                ' Selects the folder just left so the cursor stays on it.
                filelist_selectName(act)

            Else
                'no parent folder
            End If

            RaiseEvent ContentChanged()
        End Sub

        ''' <summary>
        ''' For a virtual root row it only clears the account's client object. Other virtual rows
        ''' are refreshed through FTP_DoNavigate. Local and zip selections are left as they are.
        ''' </summary>
        Public Sub refreshView()
            Dim p As clsFileProps = CType(Me.FileList.SelectedItem, clsFileProps)

            If p IsNot Nothing AndAlso p.isVirtualItem Then
                If p.vi.IsRoot Then
                    Try
                        p.vi.account.client = Nothing
                    Catch ex As Exception
                    End Try
                Else
                    FTP_DoNavigate(p.vi, enFTPCmd.refresh)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns False when nothing is selected or the row is a file other than a .zip archive. A
        ''' zip or virtual folder returns True even when ZIP_FillFilelist fails and a message is
        ''' shown.
        ''' </summary>
        Friend Function open() As Boolean
            Dim p As clsFileProps
            Dim result As Boolean = True
            p = CType(Me.FileList.SelectedItem, clsFileProps)
            Dim st As String

            If p Is Nothing Then
                result = False

            ElseIf p.isZipItem Then
                If p.isFolder Then
                    ' Example: Directory "docs" and Name "img" give "docs\img". At the archive
                    ' root, Directory "" gives "\img", which Trim turns into "img".
                    st = (p.zi.Directory & "\" & p.zi.Name).Trim("/\".ToCharArray)
                    If Not ZIP_FillFilelist(p.zi.ZipFileFullname, st) Then
                        MsgBox.ShowMessage(Strings.FilelistboxControl.Sp_NoFile, MsgBox.enMessageType.error)
                    End If
                Else
                    result = False
                End If

            ElseIf p.isVirtualItem Then
                If p.isFolder Then
                    FTP_DoNavigate(p.vi, enFTPCmd.open)
                Else
                    result = False
                End If

            ElseIf p.isFolder Then
                ' Example: "\sd card\books" becomes "\sd card\books\", and fill_filelist then
                ' lists that new actualpath.
                actualpath = CType(p.di, IO.FileSystemInfo).FullName
                If actualpath <> "\" Then
                    actualpath &= "\"
                End If

                If Not fill_filelist("", True) Then
                    actualpath = "\"
                    fill_filelist("", True)
                End If

            ElseIf IO.Path.GetExtension(p.name).ToLower = ".zip" Then
                If Not ZIP_FillFilelist(CType(p.fi, IO.FileSystemInfo).FullName, "") Then
                    MsgBox.ShowMessage(Strings.FilelistboxControl.Msg_InvalidArchive, MsgBox.enMessageType.error)
                End If

            Else
                result = False
            End If

            RaiseEvent ContentChanged()
            Return result
        End Function

        ''' <summary>
        ''' Nothing is marked unless the list has rows and a selection, even for enItemGroup.all.
        ''' The count is the number of items written, not the number that changed. ON_gotInfo is
        ''' raised regardless.
        ''' </summary>
        Public Function set_marking(ByVal item As enItemGroup, ByVal value As Boolean) As Integer
            Dim count As Integer = 0

            If Me.FileList.Items.Count > 0 And Me.FileList.SelectedIndex >= 0 Then
                Select Case item
                    Case enItemGroup.selected
                        CType(Me.FileList.SelectedItem, clsFileProps).isMarked = value
                        count += 1
                    Case enItemGroup.all
                        For Each fp As clsFileProps In Me.FileList.Items
                            fp.isMarked = value
                            count += 1
                        Next
                End Select
            End If

            RaiseEvent ON_gotInfo()
            Return count
        End Function

        ''' <summary>
        ''' The same guard as set_marking applies: with an empty list or no selection nothing
        ''' toggles.
        ''' </summary>
        Public Sub toggle_marking(ByVal item As enItemGroup)
            If Me.FileList.Items.Count > 0 And Me.FileList.SelectedIndex >= 0 Then
                Select Case item
                    Case enItemGroup.selected
                        CType(Me.FileList.SelectedItem, clsFileProps).toggle_marking()
                    Case enItemGroup.all
                        For Each fp As clsFileProps In Me.FileList.Items
                            fp.toggle_marking()
                        Next
                End Select
            End If

            RaiseEvent ON_gotInfo()
        End Sub

        ''' <summary>
        ''' Both ByRef counters are reset first, then every marked row counts as either a folder or
        ''' a file.
        ''' </summary>
        Public Sub GetMarkingsCount(ByRef Folders As Integer, ByRef Files As Integer)
            Folders = 0
            Files = 0

            For Each fp As clsFileProps In Me.FileList.Items
                If fp.isMarked Then
                    If fp.isFolder Then
                        Folders += 1
                    Else
                        Files += 1
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' With markonly, every index from oldpos to newpos inclusive is marked in either
        ''' direction; for example 5 to 2 marks 5, 4, 3 and 2. Otherwise, moving between two
        ''' distinct marked rows clears only oldpos, and any other move marks both ends.
        ''' </summary>
        Friend Sub qu_marking(ByVal oldpos As Integer, ByVal newpos As Integer, ByVal markonly As Boolean)
            If markonly Then
                Dim i As Integer, stepValue As Integer
                If newpos >= oldpos Then
                    stepValue = 1
                Else
                    stepValue = -1
                End If

                For i = oldpos To newpos Step stepValue
                    SetMarking(i)
                Next

            ElseIf IsMarked(oldpos) And IsMarked(newpos) And Not (newpos = oldpos) Then
                ClearMarking(oldpos)
            Else
                SetMarking(oldpos)
                SetMarking(newpos)
            End If
        End Sub

        Private Function IsMarked(ByVal index As Integer) As Boolean
            Return CType(Me.FileList.Items(index), clsFileProps).isMarked
        End Function

        Private Sub SetMarking(ByVal index As Integer)
            CType(Me.FileList.Items(index), clsFileProps).isMarked = True
        End Sub

        Friend Sub ClearMarking(ByVal index As Integer)
            CType(Me.FileList.Items(index), clsFileProps).isMarked = False
        End Sub

        ''' <summary>
        ''' Returns how many rows were marked before the clear.
        ''' </summary>
        Friend Function ClearAllMarkings() As Integer
            Dim count As Integer = 0

            For Each fp As clsFileProps In Me.FileList.Items
                If fp.isMarked Then
                    count += 1
                    fp.isMarked = False
                End If
            Next

            Return count
        End Function

        Friend Sub RaiseEvent_FileActivated(ByVal fp As clsFileProps, ByRef consumed As Boolean)
            RaiseEvent File_Activated(fp, consumed)
        End Sub

        Friend Sub RaiseEvent_FolderActivated(ByVal fp As clsFileProps, ByRef consumed As Boolean)
            RaiseEvent Folder_Activated(fp, consumed)
        End Sub

        Public Function GetListBox() As ListBox
            Return Me.FileList
        End Function


        Private bookmarkPosition As clsFileProps = Nothing
        Private bookmarkIsParent As Boolean = False

        ''' <summary>
        ''' Gives the current folder without its trailing "\" for comparisons and for init's
        ''' fill_filelist call. The root stays "\".
        ''' </summary>
        Private Function DI_actualpath() As String
            'does maybe return "x" from "x\" or "x\y" from "x\y\"
            If actualpath = "\" Then Return actualpath
            Return actualpath.TrimEnd("\".ToCharArray)
        End Function

        ''' <summary>
        ''' Keeps currentPosition in step with the ListBox, including the no-selection case (-1).
        ''' </summary>
        Private Sub On_FileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileList.SelectedIndexChanged
            If Me.FileList.SelectedIndex >= 0 Then
                currentPosition = CType(Me.FileList.SelectedItem, clsFileProps)
            Else
                currentPosition = Nothing
            End If
        End Sub

        ''' <summary>
        ''' With no selection the bookmark stores currentParent and sets bookmarkIsParent, so
        ''' JumpBookmark reenters that folder instead of selecting a row in it.
        ''' </summary>
        Public Sub SetBookmark()
            If Me.FileList.SelectedItem Is Nothing Then
                bookmarkIsParent = True
                bookmarkPosition = currentParent
            Else
                bookmarkPosition = CType(Me.FileList.SelectedItem, clsFileProps)
                bookmarkIsParent = False
            End If
        End Sub


        ''' <summary>
        ''' Without a bookmark this does nothing. Otherwise it rebuilds the view that holds the
        ''' bookmarked item and selects it by name, folder flag and zip flag.
        ''' </summary>
        Public Sub JumpBookmark()
            If bookmarkPosition Is Nothing Then Exit Sub
            With bookmarkPosition


                If .isZipItem Then
                    If Me.ZIP_FillFilelist(.zi.ZipFileFullname, .zi.Directory) = False Then
                        MsgBox.ShowMessage(Strings.FilelistboxControl.Sp_NoFile, MsgBox.enMessageType.error)
                    Else
                        ' actualpath is set to the archive's folder after the archive opens, so
                        ' leaving the archive root returns there.
                        Dim newpath As String = IO.Path.GetDirectoryName(.zi.ZipFileFullname)

                        If newpath.EndsWith("\") = False Then newpath &= "\"
                        actualpath = newpath
                        SelectItem(bookmarkPosition)
                    End If

                ElseIf .isVirtualItem Then
                    If bookmarkIsParent Then
                        Me.FTP_DoNavigate(.vi, enFTPCmd.open)
                    ElseIf .vi.IsRoot Then
                        ' A root account row lives in the local root list, so the root is reloaded
                        ' and the row selected.
                        Me.init("\", False, True)
                        SelectItem(bookmarkPosition)
                    Else
                        'we switch to bookmark item
                        Me.FTP_DoNavigate(.vi, enFTPCmd.step_to)
                    End If
                    ' actualpath is reset so that leaving the virtual tree lands on the local
                    ' root.
                    actualpath = "\"

                Else
                    Dim path As String
                    Dim name As String

                    If .isFolder Then
                        'we switch to parent folder
                        path = CType(.di.Parent, IO.FileSystemInfo).FullName
                        name = .name
                    Else
                        'we switch to file's folder and select file
                        path = .fi.DirectoryName
                        name = .name
                    End If


                    ' This keeps the trailing "\" convention of actualpath.
                    If path.EndsWith("\") = False Then path &= "\"

                    ' hidden is True, so init skips its own selection and SelectItem picks the
                    ' bookmarked row.
                    Me.init(path, False, True)
                    SelectItem(bookmarkPosition)

                    'if we have set bookmark to parent folder, enter folder
                    If bookmarkIsParent Then
                        ' open enters the row just selected, which is the bookmarked folder
                        ' itself.
                        Me.open()
                    End If

                End If
            End With
        End Sub


        ''' <summary>
        ''' Swaps the current position with the stored bookmark. Example: with bookmark A while
        ''' standing on B, it jumps to A and stores B, so a second call returns to B.
        ''' </summary>
        Public Sub ToggleBookmark()

            Dim cachepos As clsFileProps = bookmarkPosition
            Dim cacheIsParent As Boolean = bookmarkIsParent

            Me.SetBookmark()

            Dim currpos As clsFileProps = bookmarkPosition
            Dim currIsPar As Boolean = bookmarkIsParent

            bookmarkPosition = cachepos
            bookmarkIsParent = cacheIsParent

            Me.JumpBookmark()

            bookmarkPosition = currpos
            bookmarkIsParent = currIsPar

        End Sub

        ''' <summary>
        ''' Sets actualpath and fills the list; if that fails it falls back to "\". In the same
        ''' folder with TryKeepSelected it reselects the old item by name, then the old index, then
        ''' the last row. Otherwise it selects the first row.
        ''' </summary>
        Friend Sub init(ByVal path As String, ByVal TryKeepSelected As Boolean, ByVal hidden As Boolean)
            Dim oldpath As String = actualpath
            Dim oldIndex As Integer = Me.FileList.SelectedIndex
            Dim oldItem As Object = Me.FileList.SelectedItem

            actualpath = path
            If fill_filelist(Me.DI_actualpath, Not hidden) = False Then

                path = "\"
                actualpath = path
                fill_filelist(Me.DI_actualpath, Not hidden)
            End If

            ' With no previous selection (-1) and some rows present, index 0 becomes the fallback.
            If oldIndex < 0 AndAlso Me.FileList.Items.Count > 0 Then

                oldIndex = 0
            End If

            If Not hidden Then
                ' path has already become "\" after a failed fill, so a fallback to the root from
                ' a different folder does not try to keep the selection.
                If TryKeepSelected AndAlso oldpath = path Then
                    'same folder, try to select item or next or prev

                    If SelectItem(oldItem) = True Then
                        'ok
                    ElseIf Me.FileList.Items.Count > oldIndex Then
                        Me.FileList.SelectedIndex = oldIndex

                    ElseIf Me.FileList.Items.Count >= 1 Then
                        Me.FileList.SelectedIndex = Me.FileList.Items.Count - 1
                    End If

                ElseIf Me.FileList.Items.Count > 0 Then
                    Me.FileList.SelectedIndex = 0
                End If
            End If

            RaiseEvent ContentChanged()
        End Sub

        ''' <summary>
        ''' The first row with the same name, folder flag and zip flag wins. A Nothing argument
        ''' selects the first row and still returns False. Any exception, such as an item that is
        ''' not clsFileProps, also gives False.
        ''' </summary>
        Private Function SelectItem(ByVal olditem As Object) As Boolean
            Try
                If olditem Is Nothing Then
                    If Me.FileList.Items.Count > 0 Then
                        Me.FileList.SelectedIndex = 0
                    End If
                    Return False
                End If

                Dim tmp As clsFileProps
                Dim oldProps As clsFileProps
                oldProps = CType(olditem, clsFileProps)

                For Each tmp In Me.FileList.Items
                    If tmp.name = oldProps.name And tmp.isFolder = oldProps.isFolder And tmp.isZipItem = oldProps.isZipItem Then
                        Me.FileList.SelectedItem = tmp
                        Return True
                    End If
                Next tmp
            Catch ex As Exception
                Return False
            End Try

            Return False
        End Function

        'FTP state
        Private FTP_account As Pronto.Tools.FTP.FTP_Account
        Private FTP_CurrentFolder As Evvelio.Net.Storage.Entry
        Private FTP_SelectItem As String = ""
        Private FTP_Err As Integer = 0
        Private FTP_ErrMsg As String = ""
        Private FTP_mainCmd As FTP_cmdData.enCmd = FTP_cmdData.enCmd.none
        Private FTP_CancelledByUser As Integer = 0
        Private FTP_modeComplete As Integer = 0
        Private FTP_overwriteThis As Boolean = False
        Private FTP_overwriteAll As Boolean = False
        Private FTP_FoldersToBeTransferred As Integer = 0
        Private FTP_FilesToBeTransferred As Integer = 0
        ''' <summary>
        ''' Folder, file and byte tallies are kept separately for planned, transferred and discarded
        ''' work. Byte totals use Long so values beyond the Integer range fit.
        ''' </summary>
        Private FTP_BytesToBeTransferred As Long = 0
        Private FTP_transferredFolders As Integer = 0
        Private FTP_transferredFiles As Integer = 0
        Private FTP_transferredBytes As Long = 0
        Private FTP_transferredBytesInProgress As Long = 0
        Private FTP_FoldersDiscarded As Integer = 0
        Private FTP_FilesDiscarded As Integer = 0
        Private FTP_BytesDiscarded As Long = 0
        Private FTP_LinkURI As String = ""
        Private FTP_LinkExpires As String = ""
        Private FTP_Nav_ready As Boolean = True
    End Class

End Class
