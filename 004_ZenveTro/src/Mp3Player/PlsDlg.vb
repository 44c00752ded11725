' A playlist editor dialog that loads "\Storage Card\default.m3u" on construction and lets the
' user build, reorder, sort, open and save the list through menu entries. The list box is never
' filled directly: menu handlers change oPlaylist, and its AddedAt, Cleared, RemovedAt and
' SelectedAt events update lsFiles and the position text. Every edit sets bShouldSave, and Play or
' Close writes the list back to default.m3u before hiding the form. One OpenFileDlg serves three
' menu entries, so the filter each entry sets before Show decides how its done event is handled.
Imports ZenveTro.Mp3Player
Imports Pronto.Controls
Imports Pronto
Imports Pronto.Strings
Imports Pronto.StandardDialogs


Namespace Mp3Player
Public Class PlsDlg
    Inherits System.Windows.Forms.Form
#Region "-- Constructor --"

    ''' <summary>
    ''' InitializeComponent must run before Init, because Init hands btPlay and btClose to the
    ''' FormReader and reads lsFiles through the playlist events.
    ''' </summary>
    Public Sub New(ByVal oSettings As Options)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(oSettings)
    End Sub

#End Region

#Region "-- Public Event --"
    ''' <summary>
    ''' Raised by the Play button only when the list has items and one is selected, just before the
    ''' form hides.
    ''' </summary>
    Public Event Play()
#End Region

#Region "-- Members --"
    Private Const sMainSection As String = "Playlist"
    Private Const sLastPls As String = "LastPlaylist"

    ''' <summary>
    ''' Dirty flag set by every edit; it is cleared only when Play or Close writes default.m3u.
    ''' </summary>
    Private bShouldSave As Boolean
    ''' <summary>
    ''' Base name the Save dialog proposes; it is "default" after New and after construction.
    ''' </summary>
    Private sLastPlaylist As String = ""
    ''' <summary>
    ''' Selection captured on each activation so Close can restore it; -1 means nothing to restore.
    ''' </summary>
    Private nLastIndex As Integer

    Private sLastMp3Path As String
    Private sLastPlaylsitPath As String
    Private sLastFolderPath As String

    ''' <summary>
    ''' Shared by Open playlist, Add file and Add folder; the ShowFoldersOnly and pattern values set
    ''' before Show select the branch in oFileDlg_done.
    ''' </summary>
    Private WithEvents oFileDlg As OpenFileDlg
    Private WithEvents oSaveDlg As SaveAsDlg
    Private WithEvents oSortDlg As SortDlg

    Private WithEvents oFR As FormReader
    Private oSettings As Options
#End Region

#Region "-- public Properties --"
    Private WithEvents oPlaylist As Playlist
    ReadOnly Property Playlist() As Playlist
        Get
            Return oPlaylist
        End Get
    End Property

    ''' <summary>
    ''' Empty when the list loaded and holds songs; otherwise a load error message or the
    ''' empty-playlist text.
    ''' </summary>
    Private sPlaylistStatus As String
    ReadOnly Property PlaylistStatus() As String
        Get
            Return sPlaylistStatus
        End Get
    End Property
#End Region

#Region "-- Init --"
    Private Sub Init(ByVal oSettings As Options)
        Me.oSettings = oSettings

        bShouldSave = False
        sLastPlaylist = "default"
        nLastIndex = -1

        sPlaylistStatus = ""

        oFR = New FormReader(Me, False)
        oFR.LocalizeControls("MediaPlayer.xml", sMainSection)

        oFR.SetDefaultButton(btPlay)
        oFR.SetCancelButton(btClose)

        oFileDlg = New OpenFileDlg
        ' Each remembered directory starts on the storage card and is updated only by a successful
        ' pick of its own kind.
        sLastFolderPath = Pathes.StorageCard
        sLastMp3Path = Pathes.StorageCard
        sLastPlaylsitPath = Pathes.StorageCard
        oFileDlg.Directory = Pathes.StorageCard

        oSaveDlg = New SaveAsDlg()
        Dim oAllowedPath As New ArrayList()
        oAllowedPath.Add(Pathes.StorageCard)
        oAllowedPath.Add("\STICK")
        ' Saving is limited to the storage card and "\STICK" roots.
        oSaveDlg.FileFilter.AllowedPathes = oAllowedPath
        oSaveDlg.FileFilter.ShowAllowedPathOnly = True
        oSaveDlg.OverwritePrompt_SaveButton = True
        oSaveDlg.DefaultExt = "m3u"

        oSortDlg = New SortDlg(oSettings)
        oPlaylist = New Playlist(oSettings.Strings)
        ' Only IOException is caught; its message becomes the status instead of stopping
        ' construction.
        Try
            oPlaylist.Load("\Storage Card\default.m3u", False)
        Catch ex As IO.IOException
            sPlaylistStatus = ex.Message
        End Try

        ' A load that succeeds but yields no songs still gets a status, e.g. an empty default.m3u
        ' gives msg_playlist_empty.
        If sPlaylistStatus = "" AndAlso Playlist.Length <= 0 Then
            sPlaylistStatus = oSettings.Strings.msg_playlist_empty
        End If

        oPlaylist.SelectFirst()
    End Sub
#End Region

#Region "-- Dialogs --"
    Private Sub miPlNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlNew.Click
        oPlaylist.Clear()
        ' Clear raises Cleared, which empties lsFiles; resetting the name makes Save propose
        ' "default" again.
        sLastPlaylist = "default"
        bShouldSave = True
    End Sub

    Private Sub miPlOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlOpen.Click
        oFileDlg.Directory = sLastPlaylsitPath
        oFileDlg.FileFilter.ShowFoldersOnly = False
        oFileDlg.FileFilter.FileSearchPattern = "*.m3u"
        oFileDlg.Show()
    End Sub

    Private Sub miPlSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlSave.Click
        ' Unlike Open, Save always starts on the storage card rather than the last playlist
        ' directory.
        oSaveDlg.Directory = Pathes.StorageCard
        oSaveDlg.Show(sLastPlaylist)
    End Sub

    Private Sub miPlAddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlAddFile.Click
        oFileDlg.Directory = sLastMp3Path
        oFileDlg.FileFilter.ShowFoldersOnly = False
        oFileDlg.FileFilter.FileSearchPattern = "*.*"
        oFileDlg.Show()
    End Sub

    Private Sub miPlAddDir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlAddDir.Click
        oFileDlg.Directory = sLastFolderPath
        oFileDlg.FileFilter.ShowFoldersOnly = True
        oFileDlg.FileFilter.FileSearchPattern = "*"
        oFileDlg.Show()
    End Sub

    Private Sub miPlRemSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlRemSel.Click
        ' Each move or remove needs a selected row; with none the click does nothing and the list
        ' stays clean.
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.RemoveSongAt(lsFiles.SelectedIndex, True)
        bShouldSave = True
    End Sub

    Private Sub miPlMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlMoveUp.Click
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.MoveUp(lsFiles.SelectedIndex)
        bShouldSave = True
    End Sub

    Private Sub miPlMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlMoveDown.Click
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.MoveDown(lsFiles.SelectedIndex)
        bShouldSave = True
    End Sub

    Private Sub miPlMoveFirst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlMoveFirst.Click
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.MoveFirst(lsFiles.SelectedIndex)
        bShouldSave = True
    End Sub

    Private Sub miPlMoveLast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlMoveLast.Click
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.MoveLast(lsFiles.SelectedIndex)
        bShouldSave = True
    End Sub

    Private Sub miPlPSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPlSort.Click
        ' Pre-fills the sort dialog from saved options so it opens on the last criteria.
        oSortDlg.cbReverseSorting.Checked = oSettings.PlaylistOptions.ReverseSorting
        oSortDlg.lsCriteria.SelectedIndex = oSettings.PlaylistOptions.SortingCriteriaIndex
        oSortDlg.lsCriteria.Focus()
        oSortDlg.Show()
    End Sub

    ''' <summary>
    ''' Capturing the index here lets Close undo any song the user clicked through while the dialog
    ''' was open. Setting the check boxes fires their CheckedChanged handlers.
    ''' </summary>
    Private Sub PlsDlg_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Setting the check boxes below only triggers a save when a value differs, because each
        ' CheckedChanged handler returns when the option already matches.
        nLastIndex = lsFiles.SelectedIndex

        cbAutoAdvance.Checked = oSettings.PlaylistOptions.AutomaticAdvance
        cbConinuosPlay.Checked = oSettings.PlaylistOptions.ContinuousPlay
        cbRandom.Checked = oSettings.PlaylistOptions.RandomPlayback
    End Sub

    Private Sub oSortDlg_sort(ByVal sortCriteria As Integer, ByVal reverse As Boolean) Handles oSortDlg.sort
        If lsFiles.SelectedIndex < 0 Then Return
        oPlaylist.Sorting(sortCriteria, reverse)
        bShouldSave = True
        oPlaylist.SortingDoneRefresh(0)
    End Sub

    Private Sub oFileDlg_done(ByVal result As OpenFileDlg.enButton, ByVal fullname As String) Handles oFileDlg.done
        If result <> OpenFileDlg.enButton.BtOpen Then Return

        ' Lowercasing the extension makes the case-sensitive Select Case match ".MP3" as ".mp3"; the
        ' path keeps its case (file names are case-sensitive here).
        ' All three menu entries share oFileDlg; the ShowFoldersOnly value they set is the only
        ' way to tell a folder pick from a file or playlist pick.
        If oFileDlg.FileFilter.ShowFoldersOnly Then
            ' Handle folder: add all valid mp3 files in folder
            sLastFolderPath = oFileDlg.Directory
            ' The chosen folder is loaded first, then every descendant in the order getAllFolders
            ' returns.
            LoadFolder(fullname)

            Dim sNewFolder As String
            Dim folders As String() = getAllFolders(fullname)
            For Each sNewFolder In folders
                LoadFolder(sNewFolder)
            Next

        Else
            Dim sExtension As String = IO.Path.GetExtension(fullname).ToLower()
            Select Case sExtension
                ' Handle file: add to playlist
                Case ".aac", ".m4a", ".mp3", ".mp4", ".wav", ".wma", ".flac", ".ogg"
                    sLastMp3Path = oFileDlg.Directory
                    LoadFile(fullname)

                Case ".m3u"
                    sLastPlaylsitPath = oFileDlg.Directory
                    ' Clearing first makes the opened file replace the list rather than extend it.
                    oPlaylist.Clear()
                    Try
                        oPlaylist.Load(fullname, False)
                    Catch ex As IO.IOException
                        ' Cleared again so nothing from the failed load remains; the Return skips
                        ' bShouldSave and leaves sLastPlaylist unchanged.
                        oPlaylist.Clear()
                        sPlaylistStatus = ex.Message
                        Pronto.StandardDialogs.MsgBox.Show(ex.Message, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
                        Return
                    End Try
                    sLastPlaylist = IO.Path.GetFileNameWithoutExtension(fullname)
                    oPlaylist.SelectFirst()
            End Select
        End If

        ' Set after any pick, including opening an .m3u, so an opened playlist is also copied to
        ' default.m3u on Play or Close.
        bShouldSave = True
    End Sub

    ''' <summary>
    ''' Depth-first, parent-before-children listing of all subfolders, excluding folderPath itself;
    ''' for root children A (containing A1) and B the result is A, A\A1, B.
    ''' </summary>
    Private Function getAllFolders(ByVal folderPath As String) As String()
        Dim rootFolder As New IO.DirectoryInfo(folderPath)
        Dim result As String() = New String() {}
        Dim folderChild As IO.DirectoryInfo

        For Each folderChild In rootFolder.GetDirectories()
            ' Upper bound result.Length grows the array by one element, and the new last slot
            ' takes the path.
            ReDim Preserve result(result.Length)
            result(result.Length - 1) = folderChild.FullName

            Dim subFolderPath As String
            For Each subFolderPath In getAllFolders(folderChild.FullName)
                ReDim Preserve result(result.Length)
                result(result.Length - 1) = subFolderPath
            Next
        Next
        Return result
    End Function

    Private Function IsWriteProtected(ByVal sFolder As String) As Boolean
        ' Write access is probed by creating and deleting a scratch file; only an IOException from
        ' Create counts as write protection.
        Dim sPath As String = IO.Path.Combine(sFolder, "testcardfile.file")
        Dim oStream As IO.FileStream
        Try : oStream = IO.File.Create(sPath)
        Catch ex As IO.IOException
            Return True
        End Try

        ' No exception -> no write protection
        oStream.Close()
        IO.File.Delete(sPath)

        Return False
    End Function

    Private Sub oSaveDlg_done(ByVal result As SaveAsDlg.enButton, ByVal fullname As String) Handles oSaveDlg.done
        If result <> SaveAsDlg.enButton.BtSave Then Return

        ' Checked before the name is updated, so a rejected save leaves sLastPlaylist as it was.
        If IsWriteProtected(IO.Path.GetDirectoryName(fullname)) Then
            Pronto.StandardDialogs.MsgBox.Show(oSettings.Strings.msg_card_write_protected, Pronto.StandardDialogs.MsgBox.enButtons.OK, Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        ' Taken before the extension is appended: "mix.txt" gives the name "mix" but is saved as
        ' "mix.txt.m3u".
        sLastPlaylist = IO.Path.GetFileNameWithoutExtension(fullname)

        Dim sExtension As String = IO.Path.GetExtension(fullname)
        ' The comparison ignores case, so "list.M3U" is saved as "list.M3U".
        If String.Compare(sExtension, ".m3u", True) <> 0 Then
            fullname &= ".m3u"
        End If

        oPlaylist.Save(fullname)
    End Sub

#End Region

#Region "-- Playback --"
    Private Sub LoadFolder(ByVal sPath As String)
        ' For each valid mp3 file in folder: Add to playlist
        Dim sFile As String
        Dim sExtension As String
        Dim oFile As MediaFile
        ' GetFiles is not recursive; subfolders are walked by the caller through getAllFolders.
        For Each sFile In IO.Directory.GetFiles(sPath)
            ' Lowercasing the whole path before taking the extension has the same effect as
            ' lowercasing the extension alone.
            sExtension = IO.Path.GetExtension(sFile.ToLower())
            Select Case sExtension
                Case ".aac", ".m4a", ".mp3", ".mp4", ".wav", ".wma", ".flac", ".ogg"
                    oFile = New MediaFile(sFile, Nothing)
                    oPlaylist.AddSong(oFile, False)

                Case Else
                    ' not a valid file
            End Select
        Next

        ' Runs once per folder, so adding a tree reselects the first song after each folder.
        oPlaylist.SelectFirst()
        bShouldSave = True
    End Sub

    Private Sub LoadFile(ByVal sPath As String)
        ' Add selected file to playlist; position: after selected, if any
        Dim oFile As New MediaFile(sPath, Nothing)

        Dim nIndex As Integer
        ' With an empty playlist there is no selection to insert after, so the file is simply
        ' appended.
        If oPlaylist.Length <= 0 Then
            ' No songs in playlist, just add new file
            oPlaylist.AddSong(oFile, True)
            bShouldSave = True
            Return
        End If

        ' Inserts right after the selection: with 5 items and row 2 selected, nIndex is 3; with
        ' row 4 selected, nIndex is 5 and the file is appended; with no selection, nIndex is 0 and
        ' it goes first.
        nIndex = lsFiles.SelectedIndex + 1
        If nIndex >= 0 And nIndex < lsFiles.Items.Count Then
            oPlaylist.InsertSong(oFile, nIndex, True)
        Else
            oPlaylist.AddSong(oFile, True)
        End If

        bShouldSave = True
    End Sub
#End Region

#Region "-- Options --"
    Private Sub cbAutoAdvance_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAutoAdvance.CheckedChanged
        ' Returning when the option already matches avoids a settings write when Activated syncs
        ' the box.
        If oSettings.PlaylistOptions.AutomaticAdvance = cbAutoAdvance.Checked Then Return

        oSettings.PlaylistOptions.AutomaticAdvance = cbAutoAdvance.Checked
        oSettings.Save(oSettings.PlaylistOptions)
    End Sub

    Private Sub cbConinuosPlay_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbConinuosPlay.CheckedChanged
        If oSettings.PlaylistOptions.ContinuousPlay = cbConinuosPlay.Checked Then Return

        oSettings.PlaylistOptions.ContinuousPlay = cbConinuosPlay.Checked
        oSettings.Save(oSettings.PlaylistOptions)
    End Sub

    Private Sub cbRandom_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbRandom.CheckedChanged
        If oSettings.PlaylistOptions.RandomPlayback = cbRandom.Checked Then Return

        oSettings.PlaylistOptions.RandomPlayback = cbRandom.Checked
        oSettings.Save(oSettings.PlaylistOptions)
    End Sub

#End Region

#Region "-- Dialog --"
    Private Sub btPlay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btPlay.Click
        ' Saving playlist if needed
        If bShouldSave Then
            ' The working list is always written to default.m3u, whatever name it was opened or
            ' saved under.
            oPlaylist.Save("\Storage Card\default.m3u")
            bShouldSave = False
        End If

        ' If something is selected, play it
        If lsFiles.Items.Count > 0 AndAlso lsFiles.SelectedIndex >= 0 Then
            RaiseEvent Play()
        End If

        ' Hidden, not closed, so the same instance and its playlist are reused on the next show.
        Me.Hide()
    End Sub

    Private Sub btClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btClose.Click
        ' Saving playlist if needed
        If bShouldSave Then
            oPlaylist.Save("\Storage Card\default.m3u")
            bShouldSave = False
        End If

        ' When dialog is open, user can switch to other songs.
        ' Notify player/form that user canncels it
        If nLastIndex > -1 Then
            ' Undoes selections made while the dialog was open by restoring the index captured on
            ' activation.
            oPlaylist.SelectAt(nLastIndex)
        End If

        Me.Hide()
    End Sub
#End Region

#Region "-- Playlist --"
    Private Sub lsFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsFiles.SelectedIndexChanged
        ' SelectAt raises SelectedAt, whose handler returns because the index already matches
        ' lsFiles.
        oPlaylist.SelectAt(lsFiles.SelectedIndex)
        ' Shows position over length, e.g. "3/10".
        tbTitle.Text = oPlaylist.Position.ToString & "/" & oPlaylist.Length.ToString
    End Sub

    Private Sub oPlaylist_AddedAt(ByVal sTitle As String, ByVal nIndex As Integer) Handles oPlaylist.AddedAt
        ' Inserting at the playlist's index keeps lsFiles rows in the same order as the playlist.
        lsFiles.Items.Insert(nIndex, sTitle)
        tbTitle.Text = oPlaylist.Position.ToString & "/" & oPlaylist.Length.ToString()
        sPlaylistStatus = ""
    End Sub

    Private Sub oPlaylist_Cleared() Handles oPlaylist.Cleared
        lsFiles.Items.Clear()
        sPlaylistStatus = oSettings.Strings.msg_playlist_empty
        tbTitle.Text = oPlaylist.Position.ToString & "/" & oPlaylist.Length.ToString()
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored so the list box never throws on a stale event.
    ''' </summary>
    Private Sub oPlaylist_RemovedAt(ByVal nIndex As Integer) Handles oPlaylist.RemovedAt
        If nIndex < 0 Then Return
        If nIndex >= lsFiles.Items.Count Then Return

        lsFiles.Items.RemoveAt(nIndex)
        If lsFiles.Items.Count <= 0 Then
            sPlaylistStatus = oSettings.Strings.msg_playlist_empty
            tbTitle.Text = oPlaylist.Position.ToString & "/" & oPlaylist.Length.ToString
            Return
        End If

        ' Keeps a row selected after removal: removing row 4 of 5 leaves 4 rows and selects row 3;
        ' removing row 1 selects the song that moved into row 1.
        If nIndex >= lsFiles.Items.Count Then
            lsFiles.SelectedIndex = nIndex - 1
        Else
            lsFiles.SelectedIndex = nIndex
        End If
        tbTitle.Text = oPlaylist.Position.ToString & "/" & oPlaylist.Length.ToString
    End Sub

    Private Sub oPlaylist_SelectedAt(ByVal nIndex As Integer) Handles oPlaylist.SelectedAt
        ' Ignores invalid indexes, and the equality check ends the echo between this handler and
        ' lsFiles_SelectedIndexChanged.
        If nIndex < 0 Then Return
        If nIndex >= lsFiles.Items.Count Then Return
        If nIndex = lsFiles.SelectedIndex Then Return

        lsFiles.SelectedIndex = nIndex
    End Sub
#End Region

End Class
End Namespace
