' Supplies the data behind a file list box. FilterSettings decides which local folders and files
' are shown. FileSortSettings holds the sort order, which is saved and restored as user data.
' clsFileProps wraps one entry, which may be a local folder, a local file, a zip archive member or
' an FTP virtual item, and it sorts by the shared FileSorting settings, so those must be set
' before a list is sorted. The dialog callbacks at the top act on the user's answers during a
' transfer: they set shared transfer flags and counters and pull, break or clear the command stack
' kept in FTP_cmdData.
Option Explicit On
Option Strict On

Imports System.IO

Imports Pronto.ExtendedControls
Imports Pronto.Language
Imports Pronto.Config
Imports pronto.mGlobal

Partial Public Class FormReader

    Inherits Form


#Region "   Class filelistbox    "

    Partial Public Class clsFileListBox


        ' variables used for FTP transfer
        Private Sub FTP_cbOverwrite(ByVal result As Windows.Forms.DialogResult)
            ' Each callback resets the error code first, so a previous failure does not carry over
            ' once the user has answered.
            FTP_Err = 0
            Select Case result
                Case Windows.Forms.DialogResult.Yes
                    ' Yes overwrites only the item in question, and OK overwrites every later
                    ' conflict too.
                    FTP_overwriteThis = True
                Case Windows.Forms.DialogResult.OK
                    FTP_overwriteAll = True
                Case Windows.Forms.DialogResult.No
                    ' Pull takes the top entry off the stack. Its size is then counted as
                    ' discarded, and current is cleared so the entry is never processed. A
                    ' download is sized from the remote entry and an upload from the local file
                    ' length.
                    FTP_cmdData.Pull()
                    FTP_FilesDiscarded += 1
                    If FTP_mainCmd = FTP_cmdData.enCmd.DownloadFile Then
                        FTP_BytesDiscarded += FTP_cmdData.current.ftp_item.Size
                    ElseIf FTP_mainCmd = FTP_cmdData.enCmd.UploadFile Then
                        FTP_BytesDiscarded += FTP_cmdData.current.fsys_item.fi.Length
                    End If
                    FTP_cmdData.current = Nothing
                Case Windows.Forms.DialogResult.Cancel
                    ' Cancel drops every queued command except directory changes, and current is
                    ' left as it is.
                    FTP_cmdData.Break()
            End Select
            ' Clears the status line that was shown while the question was open.
            StandardDialogs.StatusBox.SetNewMessage("", " ")
        End Sub

        ''' <summary>
        ''' Stores the user's choice for how a transfer finishes: 1 for Yes and 2 for No. Any other
        ''' result leaves FTP_modeComplete unchanged.
        ''' </summary>
        Private Sub FTP_cbModeComplete(ByVal result As Windows.Forms.DialogResult)
            FTP_Err = 0
            Select Case result
                Case Windows.Forms.DialogResult.Yes
                    FTP_modeComplete = 1
                Case Windows.Forms.DialogResult.No
                    FTP_modeComplete = 2
                Case Windows.Forms.DialogResult.Cancel
                    FTP_cmdData.Break()
            End Select
            ' Only Yes leads to a check of existing items, so only then is a status message shown.
            ' Every other answer clears the status line.
            If result = Windows.Forms.DialogResult.Yes Then
                Dim s As String = Strings.FilelistboxControl.FTP_MsgCheckingExisting
                StandardDialogs.StatusBox.SetNewMessage(s, s)
            Else
                StandardDialogs.StatusBox.SetNewMessage("", " ")
            End If

        End Sub

        ''' <summary>
        ''' OK only clears current, so processing goes on with the queued commands. Any other answer
        ''' empties the whole stack and current.
        ''' </summary>
        Private Sub FTP_cbAskUploadDownloadDelete(ByVal result As Windows.Forms.DialogResult)
            FTP_Err = 0
            If result = Windows.Forms.DialogResult.OK Then
                FTP_cmdData.current = Nothing
            Else
                FTP_cmdData.Clear()
                ' A declined delete is also reported through the error code 300. Declined uploads
                ' and downloads just stop, with no error code.
                If FTP_mainCmd = FTP_cmdData.enCmd.DeleteFile Then
                    FTP_Err = 300
                End If
            End If
            StandardDialogs.StatusBox.SetNewMessage("", " ")
        End Sub


        ''' <summary>
        ''' Adds the counts and byte totals of the items to be uploaded to the shared transfer
        ''' counters. It adds to them and never resets them, so the caller must zero them first.
        ''' </summary>
        Private Sub FTP_Upload_GetSizes(ByVal src As List(Of clsFileProps))
            Dim size As Long = 0
            Dim nf As Integer
            Dim nd As Integer = 0

            ' get number of folders, files and total size to be copied
            For Each fp As clsFileProps In src
                If fp.isFolder Then
                    ' GetDirSize returns the size, file count and subfolder count of the tree
                    ' through its ByRef arguments. The folder itself is counted with the + 1
                    ' below.
                    Tools.Memory.GetDirSize(fp.di, size, nf, nd, True)
                    FTP_FilesToBeTransferred += nf
                    FTP_BytesToBeTransferred += size
                    FTP_FoldersToBeTransferred += nd + 1
                Else
                    FTP_FilesToBeTransferred += 1
                    FTP_BytesToBeTransferred += fp.fi.Length
                End If
            Next
        End Sub


        ''' <summary>
        ''' Holds the visibility rules for one list. The three Show* flags also have shared
        ''' defaults, which SetProntoDefaultSettings and UseProntoDefaultSettings copy between.
        ''' </summary>
        Public Class FilterSettings
            Public ShowHiddenFiles As Boolean = True
            Public ShowSystemFiles As Boolean = True
            Public ShowInternalFiles As Boolean = False
            Public ShowAllowedPathOnly As Boolean = False
            ''' <summary>
            ''' Must hold path strings whenever ShowAllowedPathOnly is True, because IsAllowedPath
            ''' loops over it.
            ''' </summary>
            Public AllowedPathes As ArrayList
            ''' <summary>
            ''' Comma-separated wildcard patterns such as "*.txt,*.doc". See NameMatches.
            ''' </summary>
            Public FileSearchPattern As String = "*"
            Public FolderSearchPattern As String = "*"
            Public ShowFoldersOnly As Boolean = False
            Public ShowFTPFolders As Boolean = False

            ''' <summary>
            ''' Shared by every FilterSettings instance, so saving defaults from one list changes
            ''' what every list restores.
            ''' </summary>
            Private Shared ShowHiddenFiles_Default As Boolean = True
            Private Shared ShowSystemFiles_Default As Boolean = True
            Private Shared ShowInternalFiles_Default As Boolean = False

            ''' <summary>
            ''' Checks run in a fixed order and the first failing check hides the folder. When both
            ''' localisation editing and FileList_ShowAll are on, every filter is bypassed.
            ''' </summary>
            Public Function ShowThis(ByVal di As DirectoryInfo) As Boolean
                If Config.EditLocalize AndAlso Config.FileList_ShowAll Then
                    Return True
                ElseIf Not ShowHiddenFiles AndAlso (di.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden Then
                    Return False
                ElseIf Not ShowSystemFiles AndAlso (di.Attributes And FileAttributes.System) = FileAttributes.System Then
                    Return False
                ElseIf Not ShowInternalFiles AndAlso isInternalFileOrFolder(di.FullName) Then
                    Return False
                ElseIf ShowAllowedPathOnly AndAlso Not IsAllowedPath(di.FullName, True) Then
                    Return False
                ElseIf Not NameMatches(di.Name, FolderSearchPattern) Then
                    Return False
                Else
                    Return True
                End If
            End Function

            ''' <summary>
            ''' Works the same way as the folder overload, but it also hides every file when
            ''' ShowFoldersOnly is set and it uses FileSearchPattern.
            ''' </summary>
            Public Function ShowThis(ByVal fi As FileInfo) As Boolean
                Dim attr As FileAttributes
                If Config.EditLocalize AndAlso Config.FileList_ShowAll Then
                    Return True
                End If
                ' fi.Attributes is read only when hidden or system filtering is active. Otherwise
                ' attr stays Normal, which has neither the Hidden nor the System bit, so those two
                ' checks pass.
                attr = FileAttributes.Normal
                If Not ShowHiddenFiles OrElse Not ShowSystemFiles Then
                    attr = fi.Attributes
                End If
                If ShowFoldersOnly Then
                    Return False
                ElseIf Not ShowHiddenFiles AndAlso (attr And FileAttributes.Hidden) = FileAttributes.Hidden Then
                    Return False
                ElseIf Not ShowSystemFiles AndAlso (attr And FileAttributes.System) = FileAttributes.System Then
                    Return False
                ElseIf Not ShowInternalFiles AndAlso isInternalFileOrFolder(fi.FullName) Then
                    Return False
                ElseIf ShowAllowedPathOnly AndAlso Not IsAllowedPath(fi.FullName, True) Then
                    Return False
                ElseIf Not NameMatches(fi.Name, FileSearchPattern) Then
                    Return False
                Else
                    Return True
                End If
            End Function

            ''' <summary>
            ''' Compares the whole lower-cased full path with each entry, so only items directly
            ''' under the root match. For example "\windows" is internal, but "\my
            ''' documents\windows" is not.
            ''' </summary>
            Private Function isInternalFileOrFolder(ByVal fullname As String) As Boolean
                Static internalNames() As String = {"\application data", "\default", "\my documents", "\network", _
                                                    "\program files", "\pronto", "\recycled", "\windows", _
                                                    "\debug.log", "\default.mky", "\nk.bin", "\system.hv", _
                                                    "\system.mky", "\notetaker.stat", "\update_log.txt", "\control panel.lnk"}
                Dim lowerName As String
                lowerName = fullname.ToLower()
                ' Also treats root-level files named like "\nk_<anything>.old" as internal.
                If lowerName.StartsWith("\nk_") AndAlso lowerName.EndsWith(".old") Then
                    Return True
                End If
                For Each entry As String In internalNames
                    If lowerName = entry Then
                        Return True
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' Each allowed path and the given path are cut to the same length and compared without
            ''' regard to case. Example: with allowed "\Storage Card\Books", the path "\Storage
            ''' Card\Books\a.txt" is cut to the allowed length and matches.
            ''' </summary>
            Public Function IsAllowedPath(ByVal path As String, ByVal AllowParentPathes As Boolean) As Boolean
                For Each allowed As String In AllowedPathes
                    Dim p As String
                    p = path
                    If p.Length > allowed.Length Then
                        p = p.Substring(0, allowed.Length)
                    ElseIf p.Length < allowed.Length And AllowParentPathes Then
                        allowed = allowed.Substring(0, p.Length)
                    End If
                    If String.Compare(p, allowed, True) = 0 Then
                        Return True
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' A name is shown if it matches any one of the comma-separated patterns. Spaces after
            ''' commas are harmless because each pattern is trimmed before matching.
            ''' </summary>
            Private Function NameMatches(ByVal Name As String, ByVal SearchPatterns As String) As Boolean
                For Each pattern As String In SearchPatterns.Split(New Char() {","c})
                    If NameMatchesPattern(Name, pattern) Then
                        Return True
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' Matches a pattern in which '*' stands for any run of characters. The name is
            ''' lower-cased but the pattern is only trimmed, so the pattern is compared against a
            ''' lower-case name. Example: "ab*.txt" splits into "ab" and ".txt". For "abc.txt", "ab"
            ''' is found at 0, then ".txt" at 3, which ends at 7, the name length, so it matches.
            ''' For "abc.txt.bak", the end is 7, not 11, so it fails.
            ''' </summary>
            Private Function NameMatchesPattern(ByVal Name As String, ByVal SearchPattern As String) As Boolean
                Dim index As Integer
                Dim startPos, foundPos As Integer
                Dim part As String = ""
                If SearchPattern = "*" Then
                    Return True
                End If
                Name = Name.ToLower()
                SearchPattern = SearchPattern.Trim()
                ' Collapses runs of stars so the split does not yield a series of empty parts.
                Do While SearchPattern.IndexOf("**") >= 0
                    SearchPattern = SearchPattern.Replace("**", "*")
                Loop
                Dim parts() As String = SearchPattern.Split("*".ToCharArray())
                startPos = 0
                index = 0
                For Each part In parts
                    If part <> "" Then
                        foundPos = Name.IndexOf(part, startPos)
                        If foundPos < 0 Then
                            Return False
                        End If
                        ' The first part must start the name. A pattern that begins with '*' has
                        ' an empty first part, so its first text part has index 1 and may be found
                        ' anywhere.
                        If index = 0 And Not (foundPos = 0) Then
                            Return False
                        End If
                        startPos = foundPos + part.Length
                    End If
                    index += 1
                Next
                ' If the pattern does not end with '*', the last part found must reach the end of
                ' the name. A trailing '*' leaves part empty and skips this check.
                If part <> "" AndAlso startPos <> Name.Length Then
                    Return False
                End If
                Return True
            End Function

            ''' <summary>
            ''' Stores this instance's three Show* flags as the shared defaults.
            ''' UseProntoDefaultSettings copies them back, to this or any other instance.
            ''' </summary>
            Public Sub SetProntoDefaultSettings()
                ShowHiddenFiles_Default = ShowHiddenFiles
                ShowSystemFiles_Default = ShowSystemFiles
                ShowInternalFiles_Default = ShowInternalFiles
            End Sub

            Public Sub UseProntoDefaultSettings()
                ShowHiddenFiles = ShowHiddenFiles_Default
                ShowSystemFiles = ShowSystemFiles_Default
                ShowInternalFiles = ShowInternalFiles_Default
            End Sub
        End Class


        ''' <summary>
        ''' The sort keys are tried in list order, and the first key that differs decides. Slot 1
        ''' holds the key the user chose. It starts as placeholder, which compares nothing, so by
        ''' default files sort by folder/file group, then by name, extension, size and date.
        ''' </summary>
        Public Class FileSortSettings
            Public SortCriteria As List(Of enSortCriteria)
            Public backwards As Boolean
            Public SortCriterion As Integer = 0

            Public Sub New()
                SortCriteria = New List(Of enSortCriteria)
                SortCriteria.Add(enSortCriteria.FolderFile)
                SortCriteria.Add(enSortCriteria.placeholder)
                SortCriteria.Add(enSortCriteria.name)
                SortCriteria.Add(enSortCriteria.extension)
                SortCriteria.Add(enSortCriteria.size)
                SortCriteria.Add(enSortCriteria.[date])
            End Sub

            ''' <summary>
            ''' Turns the key in slot 1 into the stored code SortCriterion before saving: name 0,
            ''' size 1, extension 2, date 3. These codes differ from the enum values. Any other key,
            ''' including placeholder, is saved as 0.
            ''' </summary>
            Public Sub WriteUserData(ByVal filename As String)
                SortCriterion = 0
                If SortCriteria.Count >= 2 Then
                    Select Case SortCriteria(1)
                        Case enSortCriteria.name
                            SortCriterion = 0
                        Case enSortCriteria.size
                            SortCriterion = 1
                        Case enSortCriteria.extension
                            SortCriterion = 2
                        Case enSortCriteria.[date]
                            SortCriterion = 3
                    End Select
                End If
                ' Persists this object through FormReader.WriteUserData. SortCriterion must be a
                ' public field so the code set above can be written.
                FormReader.WriteUserData(Me, filename, "")
            End Sub

            ''' <summary>
            ''' Reverses WriteUserData. After loading, the stored code picks the key for slot 1. An
            ''' unknown code leaves placeholder there. This relies on the list having at least two
            ''' entries, which the constructor provides.
            ''' </summary>
            Public Sub ReadUserData(ByVal filename As String)
                FormReader.ReadUserData(Me, filename, "")
                SortCriteria(1) = enSortCriteria.placeholder
                Select Case SortCriterion
                    Case 0
                        SortCriteria(1) = enSortCriteria.name
                    Case 1
                        SortCriteria(1) = enSortCriteria.size
                    Case 2
                        SortCriteria(1) = enSortCriteria.extension
                    Case 3
                        SortCriteria(1) = enSortCriteria.[date]
                End Select
            End Sub

            Public Enum enSortCriteria As Integer
                FolderFile = 0
                name = 1
                extension = 2
                size = 3
                [date] = 4
                placeholder = 5
            End Enum
        End Class


        ''' <summary>
        ''' Wraps one list entry from one of four sources. Each property checks the sources in a
        ''' fixed order: zip member, virtual item, then local folder or local file. Marking state is
        ''' kept here for multi-item operations.
        ''' </summary>
        Public Class clsFileProps
            Implements IComparable

            Private _isFolder As Boolean
            Public di As DirectoryInfo
            Public fi As FileInfo
            Public zi As Pronto.Tools.Zip.ZipArchive_Item
            Public vi As Pronto.Tools.FTP.VirtualItem
            Public isMarked As Boolean
            ''' <summary>
            ''' Shared sort settings used by CompareTo. When it is Nothing, every comparison returns
            ''' 0.
            ''' </summary>
            Friend Shared FileSorting As FileSortSettings

            Public ReadOnly Property isZipItem() As Boolean
                Get
                    Return zi IsNot Nothing
                End Get
            End Property

            Public ReadOnly Property isVirtualItem() As Boolean
                Get
                    Return vi IsNot Nothing
                End Get
            End Property

            Public ReadOnly Property isFolder() As Boolean
                Get
                    Return _isFolder
                End Get
            End Property

            Public ReadOnly Property name() As String
                Get
                    If isZipItem Then
                        Return zi.Name
                    ElseIf isVirtualItem Then
                        Return vi.name()
                    ElseIf isFolder Then
                        Return di.Name
                    Else
                        Return fi.Name
                    End If
                End Get
            End Property

            Public ReadOnly Property Attributes() As FileAttributes
                Get
                    If isZipItem Then
                        Return zi.Attributes
                    ElseIf isVirtualItem Then
                        Return vi.Attributes
                    ElseIf isFolder Then
                        Return di.Attributes
                    Else
                        Return fi.Attributes
                    End If
                End Get
            End Property

            ''' <summary>
            ''' True only for local folders whose full path equals the flash disk or storage card
            ''' path, compared without regard to case.
            ''' </summary>
            Public ReadOnly Property isDevice() As Boolean
                Get
                    If isVirtualItem Then
                        Return False
                    ElseIf isZipItem Then
                        Return False
                    ElseIf Not isFolder Then
                        Return False
                    ElseIf di.FullName.ToLower() = Strings.Pathes.Flashdisk.ToLower() Then
                        Return True
                    ElseIf di.FullName.ToLower() = Strings.Pathes.StorageCard.ToLower() Then
                        Return True
                    Else
                        Return False
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Zip members, device folders and the root of a Dropbox account cannot be deleted.
            ''' Every other entry can.
            ''' </summary>
            Public ReadOnly Property isDeletable() As Boolean
                Get
                    If isZipItem Then
                        Return False
                    ElseIf isDevice Then
                        Return False
                    ElseIf isVirtualItem AndAlso vi.IsRoot() AndAlso vi.account.IsDropbox(False) Then
                        Return False
                    Else
                        Return True
                    End If
                End Get
            End Property

            Friend Sub New(ByVal di As DirectoryInfo)
                _isFolder = True
                isMarked = False
                Me.di = di
            End Sub

            Friend Sub New(ByVal fi As FileInfo)
                _isFolder = False
                isMarked = False
                Me.fi = fi
            End Sub

            Public Sub New(ByVal zi As Pronto.Tools.Zip.ZipArchive_Item)
                Me.zi = zi
                ' A zip member is a folder exactly when the archive reports it is not a file.
                _isFolder = Not zi.IsFile
                isMarked = False
            End Sub

            Public Sub New(ByVal vi As Pronto.Tools.FTP.VirtualItem)
                Me.vi = vi
                _isFolder = vi.IsFolder
                isMarked = False
            End Sub

            ''' <summary>
            ''' For a local folder this walks the whole tree through GetDirSize, which can be slow.
            ''' DoBusyBeep is passed through to the zip and folder size calls.
            ''' </summary>
            Public Function GetSize(Optional ByVal DoBusyBeep As Boolean = True) As Long
                Dim size As Long
                If isZipItem Then
                    size = zi.Size(DoBusyBeep)
                ElseIf isVirtualItem Then
                    size = vi.Size()
                ElseIf isFolder Then
                    size = Pronto.Tools.Memory.GetDirSize(di, DoBusyBeep)
                Else
                    size = fi.Length
                End If
                Return size
            End Function

            ''' <summary>
            ''' Picks the largest unit the size reaches, with 1024 as the step. Example:
            ''' 1,610,612,736 bytes is at least 1024^3, and 1,610,612,736 \ 1,048,576 = 1536, then
            ''' 1536 / 1024 = 1.5, giving "1.5" plus the gigabyte word. Speech output puts a space
            ''' before the unit, and braille output does not.
            ''' </summary>
            Public Function GetSizeText(ByVal Speech As Boolean) As String
                Dim size As Long = GetSize(True)
                Dim text As String = ""
                If Speech Then
                    If size >= 1073741824L Then
                        ' The integer division first drops the part below one megabyte, which
                        ' keeps the value far from the limits of Double.
                        text = ((size \ 1048576L) / 1024.0R).ToString("F1") & " " & Strings.FilelistboxControl.Sp_Gigabyte
                    ElseIf size >= 1048576L Then
                        text = ((size \ 1024L) / 1024.0R).ToString("F1") & " " & Strings.FilelistboxControl.Sp_Megabyte
                    ElseIf size >= 1024L Then
                        text = (size / 1024.0R).ToString("F1") & " " & Strings.FilelistboxControl.Sp_Kilobyte
                    Else
                        text = size.ToString() & " " & Strings.FilelistboxControl.Sp_byte
                    End If
                Else
                    If size >= 1073741824L Then
                        text = ((size \ 1048576L) / 1024.0R).ToString("F1") & Strings.FilelistboxControl.Brl_Gigabyte
                    ElseIf size >= 1048576L Then
                        text = ((size \ 1024L) / 1024.0R).ToString("F1") & Strings.FilelistboxControl.Brl_Megabyte
                    ElseIf size >= 1024L Then
                        text = (size / 1024.0R).ToString("F1") & Strings.FilelistboxControl.Brl_Kilobyte
                    Else
                        text = size.ToString() & Strings.FilelistboxControl.Brl_byte
                    End If
                End If
                ' For device language 1031 the decimal point becomes a comma, for example "1,5".
                If Config.DeviceLanguage = 1031 Then
                    text = text.Replace("."c, ","c)
                End If
                Return text
            End Function

            Private Function GetDate() As Date
                Dim dt As Date
                If isZipItem Then
                    dt = zi.LastWriteTime
                ElseIf isVirtualItem Then
                    dt = vi.LastWriteTime()
                ElseIf isFolder Then
                    dt = di.LastWriteTime
                Else
                    dt = fi.LastWriteTime
                End If
                Return dt
            End Function

            Public Function GetDateTimeText(ByVal Speech As Boolean) As String
                Dim dt As Date
                Dim fp As clsFileProps = Me
                If fp Is Nothing Then
                    Return ""
                End If
                dt = GetDate()
                Dim text As String = ""
                If Speech Then
                    ' The spoken form puts " . " between date and time, which gives a pause when
                    ' read aloud. The braille form uses a single space.
                    text = DateTime.Date2Str(dt) & " . " & DateTime.Time2HMStr(dt)
                Else
                    text = DateTime.Date2Str(dt) & " " & DateTime.Time2HMStr(dt)
                End If
                Return text
            End Function

            Public Function GetPathText(ByVal Speech As Boolean) As String
                Return LocalPath()
            End Function

            ''' <summary>
            ''' Returns the folder that contains the entry. A zip member at the archive root has an
            ''' empty Directory, so the archive's full file name is used instead.
            ''' </summary>
            Public Function LocalPath() As String
                Dim result As String
                If isZipItem Then
                    result = zi.Directory
                    If result = "" Then
                        result = zi.ZipFileFullname
                    End If
                ElseIf isVirtualItem Then
                    result = vi.Directory()
                ElseIf isFolder Then
                    result = di.Parent.FullName
                Else
                    result = fi.DirectoryName
                End If
                Return result
            End Function

            ''' <summary>
            ''' Zip members always count as protected and virtual items never do. A local folder
            ''' that no longer exists counts as protected. Otherwise the ReadOnly attribute decides.
            ''' </summary>
            Public Function IsProtected() As Boolean
                If isZipItem Then
                    Return True
                ElseIf isVirtualItem Then
                    Return False
                ElseIf isFolder Then
                    If Not di.Exists Then
                        Return True
                    Else
                        Return Not ((di.Attributes And FileAttributes.ReadOnly) = 0)
                    End If
                Else
                    Return Not ((fi.Attributes And FileAttributes.ReadOnly) = 0)
                End If
            End Function

            ''' <summary>
            ''' Builds a short state string. Example: a marked local file "a.txt" gives "a.txt Fil
            ''' g", and a zip folder "x" gives "x zDir".
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim s As String = name & " "
                If isZipItem Then
                    s &= "z"
                ElseIf isVirtualItem Then
                    s &= "v"
                End If
                If isFolder Then
                    s &= "Dir"
                Else
                    s &= "Fil"
                End If
                If isMarked Then
                    s &= " g"
                End If
                Return s
            End Function

            Public Function ToBraille() As String
                Return name
            End Function

            ''' <summary>
            ''' Root virtual items can never stay marked, so toggling one always leaves it unmarked.
            ''' </summary>
            Public Sub toggle_marking()
                isMarked = Not isMarked
                If isVirtualItem AndAlso vi.IsRoot() Then
                    isMarked = False
                End If
            End Sub

            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                If FileSorting Is Nothing Then
                    Return 0
                End If
                Return filelist_compare(Me, DirectCast(obj, clsFileProps))
            End Function

            ''' <summary>
            ''' Sets the folder/file group order: local and zip folders 0, virtual folders 1,
            ''' virtual files 2, local and zip files 3. With the default criteria, local folders
            ''' come first and local files last.
            ''' </summary>
            Private Function fcomp_fpweight(ByVal fp As clsFileProps) As Integer
                If fp.isVirtualItem Then
                    If fp.isFolder Then
                        Return 1
                    Else
                        Return 2
                    End If
                ElseIf fp.isFolder Then
                    Return 0
                Else
                    Return 3
                End If
            End Function

            ''' <summary>
            ''' Folders all weigh 0, so among folders the next sort key decides. Zip members are
            ''' compared by their uncompressed size.
            ''' </summary>
            Private Function fcomp_fpsize(ByVal fp As clsFileProps) As Long
                If fp.isFolder Then
                    Return 0
                ElseIf fp.isVirtualItem Then
                    Return fp.vi.Size()
                ElseIf fp.isZipItem Then
                    Return fp.zi.Size_Uncompressed
                Else
                    Return fp.fi.Length
                End If
            End Function

            ''' <summary>
            ''' Applies each key in FileSorting.SortCriteria until one gives a difference. backwards
            ''' negates the final result, so it also reverses the folder/file grouping.
            ''' </summary>
            Private Function filelist_compare(ByVal fp1 As clsFileProps, ByVal fp2 As clsFileProps) As Integer
                Dim result As Integer = 0
                Dim ext1, ext2 As String
                For Each criterion As FileSortSettings.enSortCriteria In FileSorting.SortCriteria
                    Select Case criterion
                        Case FileSortSettings.enSortCriteria.placeholder
                        Case FileSortSettings.enSortCriteria.FolderFile
                            result = fcomp_fpweight(fp1).CompareTo(fcomp_fpweight(fp2))
                        Case FileSortSettings.enSortCriteria.name
                            result = String.Compare(fp1.name, fp2.name)
                        Case FileSortSettings.enSortCriteria.extension
                            ' Extensions are compared only when both entries are files. Otherwise
                            ' result is still 0 here and the next key is tried.
                            If Not fp1.isFolder And Not fp2.isFolder Then
                                ext1 = Path.GetExtension(fp1.name)
                                ext2 = Path.GetExtension(fp2.name)
                                ' The leading dot is removed only when the extension, dot
                                ' included, is longer than two characters. For example ".txt"
                                ' becomes "txt".
                                If ext1.Length > 2 Then
                                    ext1 = ext1.Substring(1)
                                End If
                                If ext2.Length > 2 Then
                                    ext2 = ext2.Substring(1)
                                End If
                                result = String.Compare(ext1, ext2)
                            End If
                        Case FileSortSettings.enSortCriteria.size
                            result = fcomp_fpsize(fp1).CompareTo(fcomp_fpsize(fp2))
                        Case FileSortSettings.enSortCriteria.[date]
                            result = fp1.GetDate().CompareTo(fp2.GetDate())
                    End Select
                    If result <> 0 Then
                        Exit For
                    End If
                Next
                If FileSorting.backwards Then
                    result = -result
                End If
                Return result
            End Function
        End Class


        ''' <summary>
        ''' Holds pending transfer commands as a stack: Push and PushBack add at the end and Pull
        ''' takes from the end, so the last command pushed runs first. current is the command being
        ''' processed.
        ''' </summary>
        Private Class FTP_cmdData
            Public cmd As enCmd
            Public ftp_item As Evvelio.Net.Storage.Entry
            Public fsys_item As clsFileProps
            Public FolderName As String = ""

            Private Shared lst As New List(Of FTP_cmdData)
            Public Shared current As FTP_cmdData = Nothing

            Public Shared Sub Clear()
                lst.Clear()
                current = Nothing
            End Sub

            ''' <summary>
            ''' Unlike Clear, this keeps current, so the command in progress can still finish.
            ''' </summary>
            Public Shared Sub ClearList()
                lst.Clear()
            End Sub

            ''' <summary>
            ''' Removes every queued command except ChDir, walking backwards so RemoveAt does not
            ''' shift entries still to be checked.
            ''' </summary>
            Public Shared Sub Break()
                For i As Integer = lst.Count - 1 To 0 Step -1
                    If lst(i).cmd <> enCmd.ChDir Then
                        lst.RemoveAt(i)
                    End If
                Next
            End Sub

            Public Shared Sub Push(ByVal cmd As enCmd, ByVal ftp_itm As Evvelio.Net.Storage.Entry, ByVal fsys_itm As clsFileProps, Optional ByVal FolderName As String = "")
                Dim data As New FTP_cmdData
                data.cmd = cmd
                data.ftp_item = ftp_itm
                data.fsys_item = fsys_itm
                data.FolderName = FolderName
                lst.Add(data)
            End Sub

            ''' <summary>
            ''' Returns the command in progress to the top of the stack, so the next Pull gives it
            ''' back.
            ''' </summary>
            Public Shared Sub PushBack()
                If current IsNot Nothing Then
                    lst.Add(current)
                    current = Nothing
                End If
            End Sub

            ''' <summary>
            ''' On an empty stack this sets current to Nothing and returns it, so callers can test
            ''' the result for Nothing.
            ''' </summary>
            Public Shared Function Pull() As FTP_cmdData
                If lst.Count < 1 Then
                    current = Nothing
                Else
                    current = lst(lst.Count - 1)
                    lst.RemoveAt(lst.Count - 1)
                End If
                Return current
            End Function

            ''' <summary>
            ''' Work is done only when nothing is queued and no command is in progress.
            ''' </summary>
            Public Shared Function finished() As Boolean
                If lst.Count = 0 And current Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Enum enCmd As Integer
                none = 0
                step_in = 1
                step_out = 2
                step_to = 3
                ChDir = 4
                UploadFile = 5
                UploadFolder = 6
                DownloadFile = 7
                DownloadFolder = 8
                DownloadAllItems = 9
                CopyDropboxFile = 10
                CopyDropboxFolder = 11
                CopyDropboxAllItems = 12
                CreateFolder = 13
                JumpIn = 14
                DeleteFile = 15
                DeleteFolder = 16
                DeleteAllItems = 17
                GetFolderData = 18
                GetAllData = 19
                RenameItem = 20
                GetLink = 21
                AskDownload = 22
                AskUpload = 23
                AskCopy = 24
                AskDelete = 25
            End Enum
        End Class


        Public Delegate Sub ContentChangedEventHandler()
        Public Delegate Sub FileListChangedEventHandler(ByVal Path As String, ByVal Inserted As Boolean)
        Public Delegate Sub File_ActivatedEventHandler(ByVal fp As clsFileProps, ByRef consumed As Boolean)
        Public Delegate Sub Folder_ActivatedEventHandler(ByVal fp As clsFileProps, ByRef consumed As Boolean)
        Friend Delegate Sub ON_gotInfoEventHandler()
        Friend Delegate Sub ON_openEventHandler()
        Friend Delegate Sub ON_refresh_intEventHandler()

        Private Enum enFTPCmd As Integer
            open = 0
            step_out = 1
            step_to = 2
            refresh = 3
        End Enum

        ''' <summary>
        ''' Chooses whether an operation applies to the selected entries or to all entries.
        ''' </summary>
        Public Enum enItemGroup As Integer
            selected = 0
            all = 1
        End Enum

    End Class

#End Region

    Partial Private Class clsRichTextBoxControl
        Inherits clsControl


#Region "   Handling of richtextbox events   "


        ''' <summary>
        ''' Declared WithEvents so that Handles clauses can bind to the editor's and the interface
        ''' object's events.
        ''' </summary>
        Public WithEvents RTB As clsRichEdit_SR
        Private WithEvents ifc As clsRichTextBoxIfc
        ''' <summary>
        ''' Keeps the most recent key event for later handling.
        ''' </summary>
        Private LastKeyEventArgs As KeyEventArgs

#End Region


    End Class
End Class
