' Browses, measures and extracts the contents of zip archives through a native zip library, and
' zips a file or directory or unzips a whole archive on a thread-pool thread. The shared listing
' members read every archive entry into ZipArchive_Item objects, which are cached per archive path
' and last-write time. The asynchronous operations run the library calls off the UI thread and
' report back by posting WM_APP-range messages to this MessageWindow. WndProc turns each message
' into an event on the window's thread. Messages that carry more than two numbers put a StateData
' in one of ten arInfo slots and send the slot index in WParam; WndProc empties the slot once it
' has read it. Unzip can be resumed: the existing-file and wrong-password events carry the entry
' index, so a handler can call Unzip again from that entry with an overwrite choice.
Imports System.Drawing
Imports System.Threading
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices

Namespace Tools

<CLSCompliant(True)> _
Public Class Zip
    Inherits MessageWindow

#Region "Underlying API"

    ''' <summary>
    ''' One archive entry, or a folder made up from the paths of deeper entries. Directory holds the
    ''' parent path inside the archive and Name the last path segment.
    ''' </summary>
    Public Class ZipArchive_Item
        Public ZipFileFullname As String = ""
        Public Name As String = ""
        Public Directory As String = ""
        Public IsFile As Boolean = False ' is no directory
        Public LastAccessTime As Date
        Public CreationTime As Date
        Public LastWriteTime As Date
        ''' <summary>
        ''' Resume point for a folder extraction by UnzipItem: after a failed entry it holds that
        ''' entry's index, and the next call for the same item starts its scan there instead of at
        ''' 0.
        ''' </summary>
        Public UnzipFolder_LastIndex As Integer = 0
        Public UnzipFolder_LastFile As String = ""
        Friend Size_Compressed As Integer = 0
        Friend Size_Uncompressed As Integer = 0
        Public Attributes As IO.FileAttributes = IO.FileAttributes.Archive
        ''' <summary>
        ''' -1 means the folder totals have not been computed yet; one ZipArchive_GetFolderSize call
        ''' fills both this and the compressed total.
        ''' </summary>
        Private _foldersize As Long = -1
        Private _foldersize_comp As Long = -1
        ''' <summary>
        ''' For a file this is the entry's uncompressed size. For a folder the first read walks the
        ''' whole archive and caches the result, so later reads of Size or SizeCompressed cost
        ''' nothing.
        ''' </summary>
        Public ReadOnly Property [Size](Optional ByVal DoBusyBeep As Boolean = True) As Long
            Get
                If IsFile Then
                    Return Size_Uncompressed
                Else
                    If _foldersize < 0 Then
                        ' The folder's full archive path is built with separators trimmed, e.g.
                        ' Directory "" and Name "docs" give "\docs", which is trimmed to "docs".
                        ZipArchive_GetFolderSize(ZipFileFullname, CStr(Directory & IO.Path.DirectorySeparatorChar & Name).Trim(IO.Path.DirectorySeparatorChar), _foldersize, _foldersize_comp, Nothing, Nothing, DoBusyBeep)
                    End If
                    Return _foldersize
                End If
            End Get
        End Property
        Public ReadOnly Property [SizeCompressed](Optional ByVal DoBusyBeep As Boolean = True) As Long
            Get
                If IsFile Then
                    Return Size_Compressed
                Else
                    If _foldersize_comp < 0 Then
                        ZipArchive_GetFolderSize(ZipFileFullname, CStr(Directory & IO.Path.DirectorySeparatorChar & Name).Trim(IO.Path.DirectorySeparatorChar), _foldersize, _foldersize_comp, Nothing, Nothing, DoBusyBeep)
                    End If
                    Return _foldersize_comp
                End If
            End Get
        End Property
        Public Sub New(ByVal ZipFileFullname As String)
            Me.ZipFileFullname = ZipFileFullname
        End Sub
        ''' <summary>
        ''' Marks the kind of entry, e.g. "readme.txt zFil" or "docs zDir".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim str As String = Me.Name
            If Not Me.IsFile Then
                str &= " zDir"
            Else
                str &= " zFil"
            End If
            Return str

        End Function

    End Class
    ''' <summary>
    ''' Returns the direct children of Path inside the archive, folders first and then files.
    ''' Folders come from explicit directory entries at this level and from the first path segment
    ''' of any deeper entry. Path "" lists the archive root.
    ''' </summary>
    Public Shared Function ZipArchive_GetItems(ByVal Fullname As String, ByVal Path As String) As ArrayList

        Dim alret As New ArrayList
        Dim alfolder As New ArrayList
        Dim zi As ZipArchive_Item
        Dim ofolder As ZipArchive_Item
        ' The list comes from the one-archive cache, so browsing the same unchanged archive again
        ' does not reopen it.
        Dim allst As ArrayList = GetAllItems(Fullname)
        For Each zi In allst

            If zi.Directory = Path Then
                If zi.IsFile Then
                    alret.Add(zi)
                Else
                    'folder
                    For Each ofolder In alfolder
                        ' An explicit directory entry replaces a folder already made up from a
                        ' deeper path, so the entry's own times and attributes are shown.
                        If zi.Name = ofolder.Name Then
                            alfolder.Remove(ofolder)
                            Exit For
                        End If
                    Next
                    alfolder.Add(zi)
                End If
            Else
                Dim p As String = Path
                ' The trailing separator stops "a" from matching a sibling such as "ab": with Path
                ' "a" the prefix is "a\", and "ab\x" does not start with it.
                If p <> "" Then p &= IO.Path.DirectorySeparatorChar
                If zi.Directory.StartsWith(p) Then
                    'subdirectory
                    Dim s As String = zi.Directory.Substring(p.Length)
                    Dim i As Integer = s.IndexOf(IO.Path.DirectorySeparatorChar)
                    If i >= 0 Then s = s.Substring(0, i)
                    Dim b As Boolean = False
                    For Each ofolder In alfolder
                        If s = ofolder.Name Then
                            b = True
                            Exit For
                        End If
                    Next
                    If Not b Then
                        ' A folder made up this way has no entry of its own, so it takes the
                        ' archive file's own times; if they cannot be read the dates are left at
                        ' their defaults.
                        ofolder = New ZipArchive_Item(Fullname)
                        ofolder.Directory = Path
                        ofolder.Name = s
                        Try
                            Dim fi As New System.IO.FileInfo(Fullname)
                            ofolder.LastWriteTime = fi.LastWriteTime
                            ofolder.CreationTime = fi.CreationTime
                            ofolder.LastAccessTime = fi.LastAccessTime
                        Catch ex As Exception

                        End Try
                        alfolder.Add(ofolder)
                    End If

                End If
            End If

        Next
        ' Folders go before files in the returned list.
        alfolder.AddRange(alret)
        Return alfolder
    End Function
    ''' <summary>
    ''' Walks every entry to total the files and folders at or below Path (Path "" means the whole
    ''' archive). All four ByRef outputs are reset to 0 first. For the whole archive it also counts
    ''' top-level folders that exist only as part of deeper paths.
    ''' </summary>
    Public Shared Sub ZipArchive_GetFolderSize(ByVal Fullname As String, ByVal Path As String, ByRef size As Long, ByRef size_compressed As Long, ByRef filecnt As Integer, ByRef dircnt As Integer, Optional ByVal DoBusyBeep As Boolean = True)
        If DoBusyBeep Then Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)
        filecnt = 0
        dircnt = 0
        size = 0
        size_compressed = 0
        Dim r As Integer
        Dim al As New ArrayList

        ' Index -1 asks the library for the entry count, which comes back in ze.index; the same
        ' pattern opens every loop over entries here.
        Dim hz As Integer = Zip.ZipWrapper.OpenZip(Fullname, Nothing)
        Dim ze As New Zip.ZipWrapper.Entry
        Zip.ZipWrapper.GetZipItem(hz, -1, ze)
        Dim maxindex As Integer = ze.index
        For r = 0 To maxindex - 1
            ze = New ZipWrapper.Entry()
            Zip.ZipWrapper.GetZipItem(hz, r, ze)
            Dim item As Zip.ZipArchive_Item = ConvertZipItem(ze, Fullname)
            ' Matches the folder itself or anything below it, using the separator so "docs" does
            ' not match "docs2".
            If Path = "" OrElse item.Directory = Path OrElse item.Directory.StartsWith(Path & IO.Path.DirectorySeparatorChar) Then
                If item.IsFile Then
                    filecnt += 1
                    size += item.Size_Uncompressed
                    size_compressed += item.Size_Compressed
                Else
                    dircnt += 1
                End If

            End If
            ' al collects first path segments: a new one is added only when the entry's directory
            ' does not start with any segment already collected, and their number is added to
            ' dircnt at the end.
            If Path = "" Then

                Dim b As Boolean = False
                For Each s As String In al
                    If item.Directory.StartsWith(s) Then
                        b = True
                        Exit For
                    End If
                Next
                If Not b Then
                    Dim s As String = item.Directory
                    Dim i As Integer = s.IndexOf(IO.Path.DirectorySeparatorChar)
                    If i >= 0 Then s = s.Substring(0, i)
                    al.Add(s)
                End If
            End If
        Next

        Zip.ZipWrapper.CloseZipU(hz)
        dircnt += al.Count
        If DoBusyBeep Then Audio.BusyBeep_Stop(False)
    End Sub
    ''' <summary>
    ''' Builds an item from a native entry. The name is a fixed 260-char buffer that ends at the
    ''' first NUL.
    ''' </summary>
    Private Shared Function ConvertZipItem(ByVal ze As ZipWrapper.Entry, ByVal ZipFileFullName As String) As ZipArchive_Item
        Dim ret As New ZipArchive_Item(ZipFileFullName)
        Dim s As String = ""
        Dim c As Char
        For Each c In ze.name
            If c = Chr(0) Then Exit For
            s &= c
        Next
        ret.Name = IO.Path.GetFileName(s)

        ret.Directory = IO.Path.GetDirectoryName(s)
        ' A directory entry's name ends with a separator, so GetFileName gives "". The trailing
        ' character is cut and the name split again, e.g. "docs\sub\" gives Name "sub" and
        ' Directory "docs".
        If ret.Name = "" Then
            'it is a directory
            ret.IsFile = False
            ret.Name = IO.Path.GetFileName(s.Substring(0, s.Length - 1))
            ret.Directory = IO.Path.GetDirectoryName(s.Substring(0, s.Length - 1))
        Else
            ret.IsFile = True
        End If
        ret.Size_Compressed = ze.comp_size
        ret.Size_Uncompressed = ze.unc_size
        ret.CreationTime = ZipWrapper.GetDateTime(ze.ctime)
        ret.LastWriteTime = ZipWrapper.GetDateTime(ze.mtime)
        ret.LastAccessTime = ZipWrapper.GetDateTime(ze.atime)
        ' The native attribute bits are cast directly to FileAttributes.
        ret.Attributes = CType(ze.attr, IO.FileAttributes)
        Return ret
    End Function
    ''' <summary>
    ''' Extracts one file entry to DestFile, or every entry under a folder item into DestFile,
    ''' opening the archive with the password when one is given. The return value is the library's
    ''' result for the last extraction tried, or 0 when nothing was extracted. In the folder case a
    ''' non-zero result stops the loop and records where to resume.
    ''' </summary>
    Public Shared Function UnzipItem(ByVal ZipItem As ZipArchive_Item, ByVal DestFile As String, ByVal Password As String, ByVal overwrite As Boolean) As Integer
        Dim back As Integer = 0

        Dim pwarr As Byte()
        ' An empty password opens the archive with no key instead of with a single NUL byte.
        If Password = "" Then
            pwarr = Nothing
        Else
            pwarr = ConvertStringToByteArray(Password)
        End If

        Dim hz As Integer = ZipWrapper.OpenZip(ZipItem.ZipFileFullname, pwarr)

        Dim ze As New Zip.ZipWrapper.Entry
        Zip.ZipWrapper.GetZipItem(hz, -1, ze)
        Dim maxindex As Integer = ze.index
        If ZipItem.IsFile Then
            Dim r As Integer
            For r = 0 To maxindex - 1

                ze = New ZipWrapper.Entry()
                Zip.ZipWrapper.GetZipItem(hz, r, ze)
                ' Only Directory and Name are compared, so the archive path given here is not
                ' needed.
                Dim item As Zip.ZipArchive_Item = ConvertZipItem(ze, "")
                If item.Directory = ZipItem.Directory AndAlso item.Name = ZipItem.Name Then
                    back = ZipWrapper.UnzipItem(hz, r, DestFile)
                    Exit For
                End If
            Next
        Else
            Dim folder As String = ZipItem.Directory
            If folder <> "" Then folder &= IO.Path.DirectorySeparatorChar
            folder &= ZipItem.Name

            Dim r As Integer
            ' Starts at UnzipFolder_LastIndex, so a repeated call continues after the entry that
            ' failed last time.
            For r = ZipItem.UnzipFolder_LastIndex To maxindex - 1

                ze = New ZipWrapper.Entry()
                Zip.ZipWrapper.GetZipItem(hz, r, ze)
                Dim item As Zip.ZipArchive_Item = ConvertZipItem(ze, "")
                ' Entries whose full path is absolute or contains ".." are passed over.
                If (item.Directory = folder OrElse item.Directory.StartsWith(folder & IO.Path.DirectorySeparatorChar)) AndAlso IsEntryNameWithinBase(item.Directory & IO.Path.DirectorySeparatorChar & item.Name) Then
                    ' Rebuilds the path relative to the extracted folder. Example: folder "docs\sub",
                    ' entry Directory "docs\sub\a", Name "x.txt", DestFile "\Temp\out" gives
                    ' "\Temp\out\a\x.txt".
                    Dim target As String = DestFile & item.Directory.Substring(folder.Length)
                    If target <> "" Then target &= IO.Path.DirectorySeparatorChar
                    target &= item.Name
                    ' Recorded before extraction so the clean-up below knows whether this path was
                    ' already there as a directory.
                    Dim direxists As Boolean = IO.Directory.Exists(target)
                    ' With overwrite set, an existing file is removed first. If the delete fails,
                    ' the file still exists and the check below skips that entry.
                    If IO.File.Exists(target) And overwrite Then
                        Try
                            IO.File.Delete(target)
                        Catch ex As Exception

                        End Try
                    End If
                    If Not IO.File.Exists(target) Then
                        back = ZipWrapper.UnzipItem(hz, r, target)
                        ' A non-zero result counts as failure: the index and target are kept for a
                        ' later retry, and the partly written file is removed.
                        If back <> 0 Then
                            ZipItem.UnzipFolder_LastIndex = r
                            ZipItem.UnzipFolder_LastFile = target
                            Try
                                If IO.File.Exists(target) Then
                                    IO.File.Delete(target)
                                End If
                                If Not direxists Then
                                    ' Directory.Delete without recursion only removes an empty
                                    ' directory. A non-empty one throws, and the exception is
                                    ' swallowed together with any other clean-up error.
                                    IO.Directory.Delete(IO.Path.GetDirectoryName(target))
                                End If
                            Catch ex2 As Exception

                            End Try

                            Exit For
                        End If
                    End If
                End If
            Next

        End If

        Zip.ZipWrapper.CloseZipU(hz)
        Return back
    End Function
    ''' <summary>
    ''' An empty path makes GetAllItems drop its cached list, so the next listing rereads the
    ''' archive.
    ''' </summary>
    Public Shared Sub Flush_CachedItems()
        GetAllItems("")
    End Sub
    ''' <summary>
    ''' Keeps one archive's entries in Static locals shared by every call. The list is reused while
    ''' the same path is asked for and its last-write time is unchanged; otherwise it is rebuilt. ""
    ''' clears the cache, and a missing file gives an empty list. The cached ArrayList itself is
    ''' returned, not a copy.
    ''' </summary>
    Private Shared Function GetAllItems(ByVal Fullname As String) As ArrayList
        Static list As New ArrayList
        Static ZipFile As String = ""
        Static ZipFilelastwrite_Date As Date
        If Fullname = "" Then
            list.Clear()
            ZipFile = ""
        Else
            Dim refreshitems As Boolean = True
            If Fullname = ZipFile AndAlso IO.File.Exists(Fullname) Then
                Dim tmpFile As New IO.FileInfo(Fullname)

                If tmpFile.LastWriteTime.Equals(ZipFilelastwrite_Date) Then refreshitems = False

            End If
            If refreshitems = True Then
                If IO.File.Exists(Fullname) = True Then

                    Dim tmpFile As New IO.FileInfo(Fullname)
                    ZipFile = Fullname
                    ZipFilelastwrite_Date = tmpFile.LastWriteTime
                    list.Clear()


                    ' Opened without a password, since only entry headers are read here.
                    Dim hz As Integer = ZipWrapper.OpenZip(Fullname, Nothing)
                    Dim ze As New ZipWrapper.Entry
                    Zip.ZipWrapper.GetZipItem(hz, -1, ze)
                    Dim maxindex As Integer = ze.index
                    Dim i As Integer
                    For i = 0 To maxindex - 1

                        ze = New ZipWrapper.Entry()
                        Zip.ZipWrapper.GetZipItem(hz, i, ze)
                        Dim item As ZipArchive_Item = ConvertZipItem(ze, Fullname)
                        list.Add(item)

                    Next
                    Zip.ZipWrapper.CloseZipU(hz)
                Else
                    ZipFile = ""
                    list.Clear()
                End If

            End If
        End If
        Return list
    End Function

    ''' <summary>
    ''' Declarations of the native zip library's entry points. Handles from CreateZIP are closed
    ''' with CloseZipZ, and handles from OpenZip with CloseZipU.
    ''' </summary>
    <CLSCompliant(False)> _
    Private Class ZipWrapper

        <CLSCompliant(False)> _
        <StructLayoutAttribute(LayoutKind.Sequential)> Public Structure FileTime
            Dim LowTime As UInt32
            Dim HighTime As UInt32
        End Structure 'FileTime

        Public Declare Function CreateZIP Lib "ziphelper.dll" Alias "InitZip" (ByVal fileName As String, ByVal password() As Byte) As Integer

        Public Declare Function ZipAdd Lib "ziphelper.dll" Alias "AddFile" (ByVal hz As Integer, ByVal destination As String, ByVal fileName As String) As Integer

        Public Declare Function ZipAddFolder Lib "ziphelper.dll" Alias "AddFolder" (ByVal hz As Integer, ByVal destination As String) As Integer

        Public Declare Function CloseZipZ Lib "ziphelper.dll" Alias "TerminateZip" (ByVal hz As Integer) As Integer

        ''' <summary>
        ''' Fills ze for the entry at index; with index -1 the code reads the total entry count from
        ''' ze.index.
        ''' </summary>
        Public Declare Function GetZipItem Lib "ziphelper.dll" Alias "ReturnZipItem" (ByVal hz As Integer, ByVal index As Integer, ByRef ze As Entry) As Integer
        Public Declare Function OpenZip Lib "ziphelper.dll" Alias "OpenArchive" (ByVal fileName As String, ByVal password() As Byte) As Integer
        Public Declare Function SetUnzipBaseDir Lib "ziphelper.dll" Alias "UnzipBaseDir" (ByVal hz As Integer, ByVal dir As String) As Integer
        Public Declare Function UnzipItem Lib "ziphelper.dll" Alias "UnCompressItem" (ByVal hz As Integer, ByVal index As Integer, ByVal fileName As String) As Integer

        Public Declare Function CloseZipU Lib "ziphelper.dll" Alias "TerminateZipU" (ByVal hz As Integer) As Integer

        Public Shared Function GetDateTime(ByVal FileTime As FileTime) As Date
            ' Joins the halves into one 64-bit count of 100-ns intervals, e.g. HighTime 1 and
            ' LowTime 0 give 4294967296. FromFileTime converts it to local time.
            Dim dt As Date = System.DateTime.FromFileTime(CType((FileTime.HighTime), Long) << 32 Or (FileTime.LowTime))
            Return dt
        End Function
        ''' <summary>
        ''' Returns the entry name up to its first NUL character.
        ''' </summary>
        Public Shared Function GetName(ByVal Entry As Entry) As String
            Dim s As String = ""
            Dim c As Char
            For Each c In Entry.name
                If c = Chr(0) Then Exit For
                s &= c
            Next
            Return s
        End Function

        <CLSCompliant(False)> _
        Public Structure Entry
            Dim index As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> Dim name() As Char
            Dim attr As UInt32
            Dim atime As FileTime
            Dim ctime As FileTime
            Dim mtime As FileTime
            Dim comp_size As Integer
            Dim unc_size As Integer
        End Structure
    End Class
#End Region

    ''' <summary>
    ''' Result code from the library's extraction call that UnZipFileInternal treats as a wrong
    ''' password.
    ''' </summary>
    Private Const ERR_PASSWORD As Integer = &H1000

#Region "Event Declarations"

    'Declare public events 
    Public Event OnStart(ByVal Operation As PZipOperation)
    ''' <summary>
    ''' ElapsedTime is whole seconds, taken from the message's LParam.
    ''' </summary>
    Public Event OnEnd(ByVal Operation As PZipOperation, ByVal ElapsedTime As Double)
    Public Event OnProgress(ByVal Filename As String, ByVal FileNumber As Integer, _
                            ByVal TotalNumberOfFiles As Integer, ByVal Operation As PZipOperation)
    Public Event OnError(ByVal ErrorDFZ As PZipError, ByVal Source As String)
    Public Event OnCorrupt(ByVal source As String)
    Public Event OnNotEnoughSpace(ByVal FreeSpace As Long, ByVal RequiredSpace As Long)
    ''' <summary>
    ''' index is the archive entry that failed, so a handler can call Unzip again from it with a new
    ''' password.
    ''' </summary>
    Public Event OnWrongPassword(ByVal Dest As String, ByVal Source As String, _
                            ByVal FileName As String, ByVal operation As PZipOperation, _
                            ByVal TotalNumber As Integer, ByVal index As Integer, _
                            ByVal overwrite As PZipOverwrite)
    ''' <summary>
    ''' index is the entry whose target already exists; calling Unzip with it and OverWriteThis or
    ''' Skip resumes from that entry.
    ''' </summary>
    Public Event OnExistingFile(ByVal Dest As String, ByVal Source As String, ByVal FileName As String, ByVal operation As PZipOperation, ByVal TotalNumber As Integer, ByVal index As Integer, ByVal Password As String)


#End Region

#Region "Constant Declarations"

    ''' <summary>
    ''' Private message numbers in the application range. WParam holds an operation code, an error
    ''' code, an arInfo slot or a byte count, depending on the message.
    ''' </summary>
    Private Const WM_APP As Integer = &H8000&
    Private Const MSG_PROGRESS As Integer = WM_APP + 1
    Private Const MSG_ERROR As Integer = WM_APP + 2
    Private Const MSG_START As Integer = WM_APP + 3
    Private Const MSG_END As Integer = WM_APP + 4
    Private Const MSG_CORRUPT As Integer = WM_APP + 5
    Private Const MSG_NOTENOUGHSPACE As Integer = WM_APP + 6
    Private Const MSG_WRONGPASSWORD As Integer = WM_APP + 7
    Private Const MSG_FILEEXISTS As Integer = WM_APP + 8

#End Region

    ''' <summary>
    ''' Ten slots shared by the worker threads, which fill them, and WndProc, which reads and
    ''' empties them.
    ''' </summary>
    Private arInfo As ArrayList
    Private WithEvents zWrapper As ZipWrapper
    ''' <summary>
    ''' Shared by all instances. It is set when work is queued and on start or progress messages,
    ''' and any other message clears it.
    ''' </summary>
    Private Shared IsBusy As Boolean = False
    ''' <summary>
    ''' Polled by the zip and unzip loops; StopAsyncOperation sets it and each new operation clears
    ''' it.
    ''' </summary>
    Private Shared StopOperation As Boolean = False

    ''' <summary>
    ''' Carries an operation's parameters to its worker thread, or a message's details from a worker
    ''' to WndProc through an arInfo slot.
    ''' </summary>
    Private Class StateData
        Public Dest As String
        Public Source As String
        Public FileNumber As Integer
        Public TotalNumber As Integer
        Public FileName As String
        Public Size As Long
        Public FreeSpace As Long
        Public Password As String
        Public Index As Integer
        Public Operation As PZipOperation
        Public OverWrite As PZipOverwrite
    End Class

    Public Enum PZipError As Byte
        DirectoryNotFound = 0
        FileNotFound = 1
        ZipNotFound = 2
    End Enum

    Public Enum PZipOperation As Integer
        ZipFile = 0
        ZipDirectory = 1
        UnZip = 2
        Idle = 3
    End Enum

    Public Enum PZipOverwrite As Integer
        None = 0
        OverWriteAll = 1
        OverWriteThis = 2
        Skip = 3
    End Enum

    ''' <summary>
    ''' Runs on the thread that owns the window, so every event is raised there and not on the
    ''' worker thread.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Select Case m.Msg
            ' Only start and progress keep the busy flag set; end, error and every other message
            ' clear it.
            Case MSG_START, MSG_PROGRESS
                IsBusy = True
            Case Else
                IsBusy = False
        End Select
        Select Case m.Msg
            Case MSG_START
                RaiseEvent OnStart(CType(m.WParam.ToInt32, PZipOperation))
            Case MSG_PROGRESS
                ' The slot is read and then emptied, so FindPosition can hand it out again. An
                ' empty slot raises no event.
                Dim si As StateData = CType(arInfo(CInt(m.WParam)), StateData)
                arInfo(CInt(m.WParam)) = Nothing
                If Not si Is Nothing Then
                    RaiseEvent OnProgress(si.FileName, si.FileNumber, si.TotalNumber, si.Operation)
                End If
            Case MSG_ERROR
                RaiseEvent OnError(CType(m.WParam.ToInt32, PZipError), Nothing)
            Case MSG_END
                RaiseEvent OnEnd(CType(m.WParam.ToInt32, PZipOperation), m.LParam.ToInt64)
                ' The end of an operation frees every slot, including those whose messages were
                ' never read.
                EmptyList(arInfo)
            Case MSG_CORRUPT
                Dim si As StateData = CType(arInfo(CInt(m.WParam)), StateData)
                arInfo(CInt(m.WParam)) = Nothing
                RaiseEvent OnCorrupt(si.Source)
            Case MSG_NOTENOUGHSPACE
                ' The free and required byte counts come straight from WParam and LParam.
                RaiseEvent OnNotEnoughSpace(m.WParam.ToInt32, m.LParam.ToInt32)
            Case MSG_WRONGPASSWORD
                Dim si As StateData = CType(arInfo(m.WParam.ToInt32), StateData)
                arInfo(m.WParam.ToInt32) = Nothing
                ' LParam carries the entry index, which is passed on in the event's index
                ' argument.
                Dim overw As Int32 = m.LParam.ToInt32
                RaiseEvent OnWrongPassword(si.Dest, si.Source, si.FileName, si.Operation, si.TotalNumber, overw, si.OverWrite)

            Case MSG_FILEEXISTS
                Dim si As StateData = CType(arInfo(m.WParam.ToInt32), StateData)
                arInfo(m.WParam.ToInt32) = Nothing
                Dim overw As Int32 = m.LParam.ToInt32
                RaiseEvent OnExistingFile(si.Dest, si.Source, si.FileName, si.Operation, si.TotalNumber, overw, si.Password)
        End Select
        MyBase.WndProc(m)
    End Sub

#Region "Zip and unzip handling code"

    ''' <summary>
    ''' The ten Nothing entries let slots be assigned by index; the list is wrapped as synchronized
    ''' because worker threads and the UI thread both write to it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        arInfo = ArrayList.Synchronized(New ArrayList(10))
        zWrapper = New ZipWrapper()
        For i = 0 To 9
            arInfo.Add(Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Queues compression of one file into a new archive. Every path returns False, so the outcome
    ''' is known only from the events.
    ''' </summary>
    Function ZipFile(ByVal SrcFile As String, ByVal DestFile As String, ByVal Password As String) As Boolean

        If IsBusy Then
            Return False
        End If

        StopOperation = False

        If Not IO.File.Exists(SrcFile) Then
            ' Error code 1 is PZipError.FileNotFound.
            PostMessage(Message.Create(Me.Hwnd, MSG_ERROR, CType(1, IntPtr), IntPtr.Zero))
            Return False
        End If

        Dim fi As New IO.FileInfo(SrcFile)
        Dim size As Long = fi.Length
        ' Compares the uncompressed source size with the free space on the destination's drive, so
        ' even a file that would compress well is refused when it does not fit uncompressed.
        Dim freespace As Long = GetFreeDiskSpace(IO.Path.GetDirectoryName(DestFile))
        If size > freespace Then
            PostMessage(Message.Create(Me.Hwnd, MSG_NOTENOUGHSPACE, CType(freespace, IntPtr), CType(size, IntPtr)))
            Return False
        End If

        'Create object holding all info needed
        Dim si As New StateData
        si.Source = SrcFile
        si.Dest = DestFile
        si.Size = fi.Length
        si.FreeSpace = freespace
        si.Password = Password
        si.Operation = PZipOperation.ZipFile

        'Queue the actual method
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf Me.ZipFileInternal), si)

        'Set IsBusy flag
        IsBusy = True

        Return False
    End Function

    ''' <summary>
    ''' Queues compression of a whole directory tree, checking its total size against the
    ''' destination's free space first. Like ZipFile it always returns False.
    ''' </summary>
    Function ZipDir(ByVal SrcDir As String, ByVal DestFile As String, ByVal Password As String) As Boolean

        If IsBusy Then
            Return False
        End If

        StopOperation = False

        If Not IO.Directory.Exists(SrcDir) Then
            ' Error code 0 is PZipError.DirectoryNotFound.
            PostMessage(Message.Create(Me.Hwnd, MSG_ERROR, CType(0, IntPtr), IntPtr.Zero))
            Return False
        End If

        Dim di As New IO.DirectoryInfo(SrcDir)
        Dim size As Long = GetDirectorySize(di)
        Dim freespace As Long = GetFreeDiskSpace(IO.Path.GetDirectoryName(DestFile))
        If size > freespace Then
            PostMessage(Message.Create(Me.Hwnd, MSG_NOTENOUGHSPACE, CType(freespace, IntPtr), CType(size, IntPtr)))
            Return False
        End If

        'Create object holding all info needed
        Dim si As New StateData
        si.Source = SrcDir
        si.Dest = DestFile
        si.Size = size
        si.FreeSpace = freespace
        si.Password = Password
        si.Operation = PZipOperation.ZipDirectory

        'Queue the actual method
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf Me.ZipDirInternal), si)

        'Set IsBusy flag
        IsBusy = True

        Return False
    End Function

    ''' <summary>
    ''' Checks the archive and queues extraction into DestFolder. index -1 starts a new run; any
    ''' other index resumes at that entry, with totalNumber as the end of the entry range. Invalid
    ''' input is reported through events, and the method always returns False.
    ''' </summary>
    Function Unzip(ByVal SrcFile As String, ByVal DestFolder As String, ByVal Password As String, ByVal totalNumber As Integer, ByVal index As Integer, ByVal overwrite As PZipOverwrite) As Boolean
        If IsBusy Then
            Return False
        End If
        StopOperation = False

        Try
            If Not IO.File.Exists(SrcFile) Then
                PostMessage(Message.Create(Me.Hwnd, MSG_ERROR, CType(2, IntPtr), IntPtr.Zero))
                Return False
            End If

            Dim ze As New Zip.ZipWrapper.Entry
            ' The archive is opened only to read its entry count and is closed again at once.
            Dim hz As Integer = ZipWrapper.OpenZip(SrcFile, Nothing)
            ZipWrapper.GetZipItem(hz, -1, ze)
            ZipWrapper.CloseZipU(hz)
            Dim maxindex As Integer = ze.index

            'Create object holding all info needed
            Dim si As New StateData
            Dim pos As Integer = FindPosition()
            si.Source = SrcFile
            si.Operation = PZipOperation.UnZip

            ' An archive with no entries is reported as corrupt. The StateData goes in a slot so
            ' WndProc can name the source file.
            If maxindex <= 0 AndAlso pos >= 0 Then
                arInfo(pos) = si
                PostMessage(Message.Create(Me.Hwnd, MSG_CORRUPT, CType(pos, IntPtr), IntPtr.Zero))
                Return False
            End If

            ' The free space is taken from the drive of DestFolder's parent path.
            Dim freespace As Long = GetFreeDiskSpace(IO.Path.GetDirectoryName(DestFolder))
            Dim fi As New IO.FileInfo(SrcFile)
            Dim size As Long = fi.Length

            Dim si2 As New StateData
            si2.Source = SrcFile
            si2.Dest = DestFolder
            si2.FreeSpace = freespace
            si2.Index = index
            si2.Size = size
            si2.Password = Password
            si2.Operation = PZipOperation.UnZip
            si2.TotalNumber = totalNumber
            si2.OverWrite = overwrite

            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf Me.UnZipFileInternal), si2)
            IsBusy = True
        Catch ex As Exception
            Dim si2 As New StateData
            Dim pos As Integer = FindPosition()
            si2.Source = SrcFile
            si2.Operation = PZipOperation.UnZip
            If pos >= 0 Then
                arInfo(pos) = si2
                PostMessage(Message.Create(Me.Hwnd, MSG_CORRUPT, CType(pos, IntPtr), IntPtr.Zero))
            End If
        End Try


        Return False


    End Function

    ''' <summary>
    ''' Worker for ZipFile: creates the archive, adds the single file at the root under its own
    ''' name, and posts start, one progress message (1 of 1) and end.
    ''' </summary>
    Private Sub ZipFileInternal(ByVal state As Object)

        Dim si As StateData = CType(state, StateData)

        PostMessage(Message.Create(Me.Hwnd, MSG_START, CType(0, IntPtr), IntPtr.Zero))

        Dim tStart As Long
        Dim tEnd As Long

        Thread.CurrentThread.Priority = ThreadPriority.BelowNormal

        tStart = System.Environment.TickCount
        Dim hz As Int32 = ZipWrapper.CreateZIP(si.Dest, ConvertStringToByteArray(si.Password))

        ZipWrapper.ZipAdd(hz, IO.Path.GetFileName(si.Source), si.Source)

        SendProgress(si.Source, 1, 1, PZipOperation.ZipFile)

        ZipWrapper.CloseZipZ(hz)

        tEnd = System.Environment.TickCount
        ' TickCount difference in ms divided by 1000 and rounded to whole seconds, e.g. 2600 ms
        ' gives 3.
        Dim elapsedTime As Long = (tEnd - tStart) / 1000
        PostMessage(Message.Create(Me.Hwnd, MSG_END, CType(0, IntPtr), CType(elapsedTime, IntPtr)))
        EmptyList(arInfo)

    End Sub

    ''' <summary>
    ''' Worker for ZipDir. It counts the entries first so progress can show a total, then adds the
    ''' tree under the source directory's own name.
    ''' </summary>
    Private Sub ZipDirInternal(ByVal state As Object)
        Dim hz As Integer = 0
        Dim si As StateData = CType(state, StateData)

        Dim filecount As Integer
        ' FileCount adds to the value passed in, which starts at 0 here.
        Me.FileCount(si.Source, filecount)

        Thread.CurrentThread.Priority = ThreadPriority.BelowNormal

        'begin operation
        PostMessage(Message.Create(Me.Hwnd, MSG_START, CType(1, IntPtr), IntPtr.Zero))

        Dim tStart As Long
        Dim tEnd As Long
        tStart = System.Environment.TickCount


        hz = ZipWrapper.CreateZIP(si.Dest, ConvertStringToByteArray(si.Password))

        ' The top folder in the archive is the source directory's last name, e.g. "\My
        ' Documents\Notes" gives entries under "Notes". The stop flag can end this early, and the
        ' archive is still closed and end is still posted.
        ZipDirInternal1(si.Source, IO.Path.GetFileName(si.Source), hz, filecount, 0)

        ZipWrapper.CloseZipZ(hz)
        tEnd = System.Environment.TickCount
        Dim elapsedTime As Long = (tEnd - tStart) / 1000

        PostMessage(Message.Create(Me.Hwnd, MSG_END, CType(1, IntPtr), CType(elapsedTime, IntPtr)))

    End Sub

    ''' <summary>
    ''' Posts a progress message through a free slot. If all ten slots are taken, that progress
    ''' message is dropped.
    ''' </summary>
    Private Sub SendProgress(ByVal fileName As String, ByVal fileNumber As Integer, _
                             ByVal totalFiles As Integer, ByVal operation As PZipOperation)

        Dim si As New StateData
        si.FileName = fileName
        si.FileNumber = fileNumber
        si.TotalNumber = totalFiles
        si.Operation = operation


        Dim pos As Integer = FindPosition()

        If pos >= 0 Then
            arInfo(pos) = si
            PostMessage(Message.Create(Me.Hwnd, MSG_PROGRESS, CType(pos, IntPtr), IntPtr.Zero))
        End If

    End Sub

    ''' <summary>
    ''' Adds the files of PathName under RelativePath, then recurses into each subdirectory.
    ''' currentFileNumber is ByRef so numbering runs on across the tree. An empty directory gets one
    ''' folder entry and one progress step, matching FileCount; e.g. a root with two files and one
    ''' empty subdirectory gives steps 1, 2, 3 of 3.
    ''' </summary>
    Private Function ZipDirInternal1(ByVal PathName As String, _
                                ByVal RelativePath As String, _
                                    ByVal hz As Integer, _
                                    ByVal totalNumberOfFiles As Integer, _
                                    ByRef currentFileNumber As Integer) As Integer

        'zip in this order where <root> is the directory specified by the initial zip call:
        '<root> contents of that directory
        '<subdir> contents of the subdirectory
        'add a folder entry in case of no files
        'proceed to subdir
        Dim tmp2 As String 'a tmp string to pass into the ZipAdd

        Dim fs As String()

        fs = System.IO.Directory.GetFiles(PathName)

        If fs.Length = 0 Then
            ZipWrapper.ZipAddFolder(hz, RelativePath)
            currentFileNumber += 1
            SendProgress(RelativePath, currentFileNumber, totalNumberOfFiles, PZipOperation.ZipDirectory)
        Else
            Dim s As String
            For Each s In System.IO.Directory.GetFiles(PathName)
                ' Stopping ends this level's file loop, and the checks in every enclosing loop
                ' unwind the recursion.
                If StopOperation Then Exit For
                currentFileNumber += 1
                SendProgress(s, currentFileNumber, totalNumberOfFiles, PZipOperation.ZipDirectory)
                tmp2 = RelativePath & "\" & IO.Path.GetFileName(s)
                ZipWrapper.ZipAdd(hz, tmp2, s)

            Next
        End If
        Dim dirtoadd As String
        For Each dirtoadd In System.IO.Directory.GetDirectories(PathName)
            If StopOperation Then Exit For
            If dirtoadd <> String.Empty Then
                ZipDirInternal1(dirtoadd, RelativePath & "\" & IO.Path.GetFileName(dirtoadd), hz, totalNumberOfFiles, currentFileNumber)
            End If
        Next

    End Function

    ''' <summary>
    ''' Worker for Unzip. It extracts entries from si.Index up to the end of the range and stops at
    ''' the first entry that needs the user: an existing file, a wrong password or lack of space.
    ''' Each stop posts a message with the entry index and no end message.
    ''' </summary>
    Private Sub UnZipFileInternal(ByVal state As Object)
        Dim si As StateData = CType(state, StateData)

        Dim hz As Integer = 0

        Dim tEnd As Long
        Dim i As Integer
        Dim index As Integer
        Dim maxindex As Integer
        Dim ze As New Zip.ZipWrapper.Entry
        Dim returnValue As Long = 0

        Dim totalUncompressedSize As Long = 0

        ' Static locals keep their values between calls on this instance, so a resumed run reports
        ' time elapsed since the original start.
        Static tmpstarttime As Long
        Static skiptime As Integer = 0

        Dim canceled As Boolean = False
        Thread.CurrentThread.Priority = ThreadPriority.BelowNormal

        If si.Index >= si.TotalNumber Then
            'This branch should never happen
            tEnd = CLng(System.Environment.TickCount)
            Dim elapsedTime As Long = (tEnd - tmpstarttime) / 1000
            PostMessage(Message.Create(Me.Hwnd, MSG_END, CType(2, IntPtr), CType(elapsedTime, IntPtr)))
        Else
            hz = ZipWrapper.OpenZip(si.Source, ConvertStringToByteArray(si.Password))
            index = si.Index
            ZipWrapper.GetZipItem(hz, index, ze)

            ' A fresh run: the -1 call returned the entry count, extraction starts at entry 0, and
            ' only here are the start time and the start message set.
            If index = -1 Then
                maxindex = ze.index
                index = index + 1 'increased at this position to prevent index -1
                tmpstarttime = System.Environment.TickCount
                'Send the start message
                PostMessage(Message.Create(Me.Hwnd, MSG_START, CType(2, IntPtr), IntPtr.Zero))
            Else
                maxindex = si.TotalNumber
            End If


            ZipWrapper.SetUnzipBaseDir(hz, si.Dest)


            ' Skip resumes just past the entry the user chose not to overwrite.
            If si.OverWrite = PZipOverwrite.Skip Then
                index = index + 1
            End If

            For i = index To maxindex - 1
                If StopOperation Then Exit For

                ZipWrapper.GetZipItem(hz, i, ze)
                If Not IsEntryNameWithinBase(ZipWrapper.GetName(ze)) Then Continue For
                ' Existing targets are checked unless the choice was OverWriteAll, or this is the
                ' resumed entry itself with OverWriteThis. E.g. resuming at entry 5 with
                ' OverWriteThis overwrites entry 5 but stops again at entry 6 if it exists too.
                If si.OverWrite <> PZipOverwrite.OverWriteAll AndAlso Not (i = index AndAlso si.OverWrite = PZipOverwrite.OverWriteThis) Then
                    Dim tmp As String = ZipWrapper.GetName(ze)
                    tmp = tmp.Replace("/", "\")
                    If IO.File.Exists(si.Dest & "\" & tmp) Then
                        skiptime = 0

                        Dim si2 As New StateData
                        si2.FileName = tmp
                        si2.Operation = PZipOperation.UnZip
                        si2.Dest = si.Dest
                        si2.Source = si.Source
                        si2.TotalNumber = maxindex
                        si2.Password = si.Password

                        Dim Position As Integer = FindPosition()

                        If Position >= 0 Then
                            arInfo(Position) = si2
                            ' LParam carries the entry index so the handler can resume from this
                            ' entry.
                            PostMessage(Message.Create(Me.Hwnd, MSG_FILEEXISTS, CType(Position, IntPtr), CType(i, IntPtr)))
                        End If
                        ZipWrapper.CloseZipU(hz)
                        canceled = True
                        Exit For
                    End If
                End If
                ' Extracts using the entry's own name buffer; the base directory was set on the
                ' handle beforehand.
                returnValue = ZipWrapper.UnzipItem(hz, i, New String(ze.name))


                'returnvalue persists on filesize 0

                If returnValue = ERR_PASSWORD Then
                    Dim si2 As New StateData
                    Dim Position As Integer
                    Position = FindPosition()
                    si2.FileName = ZipWrapper.GetName(ze)
                    ' Removes any file left at the destination by the failed attempt before asking
                    ' for a new password.
                    Dim tmp As String = si.Dest
                    If tmp <> "" Then tmp &= IO.Path.DirectorySeparatorChar
                    tmp &= si2.FileName
                    If IO.File.Exists(tmp) Then
                        Try
                            IO.File.Delete(tmp)
                        Catch ex As Exception

                        End Try
                    End If

                    si2.Dest = si.Dest
                    si2.Source = si.Source
                    si2.Operation = PZipOperation.UnZip
                    si2.TotalNumber = maxindex
                    si2.OverWrite = si.OverWrite
                    If Position >= 0 Then
                        arInfo(Position) = si2
                        PostMessage(Message.Create(Me.Hwnd, MSG_WRONGPASSWORD, CType(Position, IntPtr), CType(i, IntPtr)))
                    End If
                    ZipWrapper.CloseZipU(hz)
                    canceled = True
                    Exit For
                End If

                ' The space check uses a running total of uncompressed sizes and is made after the
                ' entry has been written; e.g. with 1000 bytes free, entries of 600 and 500 bytes
                ' stop on the second one.
                totalUncompressedSize += ze.unc_size
                If si.FreeSpace > totalUncompressedSize Then
                    ' Progress numbers are 1-based, from the index the library reported for the
                    ' entry.
                    SendProgress(ZipWrapper.GetName(ze), ze.index + 1, maxindex, PZipOperation.UnZip)
                Else
                    Dim si2 As New StateData
                    si2.Size = ze.unc_size
                    si2.FreeSpace = si.FreeSpace
                    si2.Operation = PZipOperation.UnZip
                    Dim position As Integer = FindPosition()
                    If position >= 0 Then
                        arInfo(position) = si2
                        PostMessage(Message.Create(Me.Hwnd, MSG_NOTENOUGHSPACE, CType(si.FreeSpace, IntPtr), CType(ze.unc_size, IntPtr)))
                    End If
                    ZipWrapper.CloseZipU(hz)
                    canceled = True
                    Exit For
                End If

            Next

            ' Every path that set canceled has already closed the handle.
            If Not canceled Then ZipWrapper.CloseZipU(hz)

            tEnd = CLng(System.Environment.TickCount)
            Dim elapsedTime As Long = (tEnd - tmpstarttime) / 1000

            ' End is posted only when the run was not cut short, so a resumed call is needed to
            ' finish.
            If si.FreeSpace > totalUncompressedSize And Not canceled Then
                PostMessage(Message.Create(Me.Hwnd, MSG_END, CType(2, IntPtr), CType(elapsedTime, IntPtr)))
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Rejects entry names that would leave the extraction folder: after mapping '/' to '\', a
    ''' leading backslash, any colon, or any ".." segment fails. E.g. "docs/x.txt" passes, while
    ''' "a/../b" and "C:x" do not. Nothing counts as within.
    ''' </summary>
    Private Shared Function IsEntryNameWithinBase(ByVal entryName As String) As Boolean
        If entryName Is Nothing Then Return True
        Dim n As String = entryName.Replace("/"c, "\"c)
        If n.StartsWith("\") OrElse n.IndexOf(":"c) >= 0 Then Return False
        Dim part As String
        For Each part In n.Split("\"c)
            If part.Trim() = ".." Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The password is sent as ASCII with a trailing zero byte, e.g. "Ab1" becomes 4 bytes: A, b,
    ''' 1, 0. An empty string compares equal to Nothing and yields Nothing.
    ''' </summary>
    Private Shared Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
        If stringToConvert = Nothing Then
            Return Nothing
        Else
            Dim ret As Byte() = System.Text.Encoding.ASCII.GetBytes(stringToConvert)
            ' The upper bound becomes the old length, so the array gains exactly one slot for the
            ' terminating zero.
            ReDim Preserve ret(ret.Length)
            ret(ret.Length - 1) = 0
            Return ret
        End If
    End Function

    ''' <summary>
    ''' Adds to NumberofFiles the number of files in the tree, counting each empty directory as one,
    ''' to match the steps ZipDirInternal1 reports.
    ''' </summary>
    Private Sub FileCount(ByVal PathName As String, ByRef NumberofFiles As Integer)

        NumberofFiles = NumberofFiles + (System.IO.Directory.GetFiles(PathName).Length)

        Dim fs As String()
        fs = System.IO.Directory.GetFiles(PathName)
        If fs.Length = 0 Then
            NumberofFiles = NumberofFiles + 1
        End If
        Dim s As String
        For Each s In System.IO.Directory.GetDirectories(PathName)
            If s.Length > 0 Then
                FileCount(s, NumberofFiles)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sums file lengths through the whole tree; the inner test checks the parent's subdirectory
    ''' count, which is non-zero whenever the loop body runs.
    ''' </summary>
    Private Function GetDirectorySize(ByVal Directory As System.IO.DirectoryInfo) As Long
        Dim TotalSize As Long = 0
        Dim fi As System.IO.FileInfo
        For Each fi In Directory.GetFiles()
            TotalSize += fi.Length
        Next
        Dim dir As System.IO.DirectoryInfo
        For Each dir In Directory.GetDirectories()
            If Directory.GetDirectories.Length <> 0 Then
                TotalSize += GetDirectorySize(dir)
            End If
        Next

        Return TotalSize
    End Function

    ''' <summary>
    ''' Leading backslashes are stripped before the path is given to OpenNETCF's DriveInfo, e.g.
    ''' "\Storage Card\x" becomes "Storage Card\x"; Nothing or "" becomes "\". Any failure returns
    ''' 0, which makes every space check fail for a non-empty source.
    ''' </summary>
    Private Shared Function GetFreeDiskSpace(ByVal path As String) As Long

        If path Is Nothing Then path = "\"
        If path = "" Then path = "\"
        If path = "\" Then
            'OK
        Else
            path = path.TrimStart("\"c)

        End If
        Dim di As OpenNETCF.IO.DriveInfo
        Dim retvalue As Long
        Try
            di = New OpenNETCF.IO.DriveInfo(path)
            retvalue = di.AvailableFreeSpace
        Catch ex As Exception
            retvalue = 0
        End Try
        Return retvalue
    End Function

    ''' <summary>
    ''' Reports the shared busy flag; the zip and unzip methods return at once while it is set.
    ''' </summary>
    Public Shared Function Busy() As Boolean
        Return IsBusy
    End Function

    ''' <summary>
    ''' Only sets the shared flag; the running worker sees it at its next loop check.
    ''' </summary>
    Public Shared Sub StopAsyncOperation()
        StopOperation = True
    End Sub

    ''' <summary>
    ''' Returns the first empty slot of the ten, or -1 when all ten are taken; callers then post
    ''' nothing.
    ''' </summary>
    Private Function FindPosition() As Integer
        Dim i As Integer
        For i = 0 To 9
            If arInfo.Item(i) Is Nothing Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Refills the list with ten Nothing entries so slot indexes stay valid after clearing.
    ''' </summary>
    Private Sub EmptyList(ByVal listInfo As ArrayList)
        Dim i As Integer
        listInfo.Clear()
        For i = 0 To 9
            listInfo.Add(Nothing)
        Next
    End Sub

End Class
End Namespace
