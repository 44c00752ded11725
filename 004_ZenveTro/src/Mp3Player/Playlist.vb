' Keeps an ordered list of media files with a current selection index, loads and saves it as
' M3U-style text, and raises events so a view can mirror each add, remove, clear and selection.
' Load reads either an extended list, where each #EXTINF title line is followed by a path, or a
' plain list of paths, and resolves relative entries against the playlist's folder; a URL or an
' unresolvable entry clears the list and fails the load. Editing methods rebuild the pending pool
' that SelectRandom draws from and try to keep the current index on the same song. Sorting
' reorders and re-announces the items but leaves the selection to SortingDoneRefresh.
Imports System.IO
Imports System.Text


Namespace Mp3Player
Public Class Playlist
  ''' <summary>
  ''' Load opens this path with OpenOrCreate, so a missing default playlist is created empty and
  ''' loading it returns False; any other path is opened with Open and must exist.
  ''' </summary>
  Private Const sDefPls As String = "\Storage Card\default.m3u"
  Private Const sPlsHdr As String = "#EXTM3U"
  Private Const sInfoHdr As String = "#EXTINF:"

  Private oStrings As Strings.Strings

  Private arSongs As List(Of MediaFile)
  ''' <summary>
  ''' Boxed indices of songs SelectRandom has not yet picked in the current round; RefreshPending
  ''' resets it to 0 through Count-1 after every change to the list.
  ''' </summary>
  Private arPending As ArrayList

  ''' <summary>
  ''' -1 means nothing is selected; nCrtSong and oCrtSong are set together by SelectAt, Clear and
  ''' SortingDoneRefresh.
  ''' </summary>
  Private nCrtSong As Integer
  Private oCrtSong As MediaFile

  Public Event AddedAt(ByVal sTitle As String, ByVal nIndex As Integer)
  Public Event RemovedAt(ByVal nIndex As Integer)
  Public Event Cleared()
  Public Event SelectedAt(ByVal nIndex As Integer)

  Public ReadOnly Property Position() As Integer
    Get
      ' One-based for display, so it is 0 while nothing is selected.
      Return nCrtSong + 1
    End Get
  End Property

  Public ReadOnly Property Length() As Integer
    Get
      Return arSongs.Count
    End Get
  End Property

  Public ReadOnly Property CurrentSong() As MediaFile
    Get
      Return oCrtSong
    End Get
  End Property

  Public ReadOnly Property Songs() As List(Of MediaFile)
    Get
      Return arSongs
    End Get
  End Property

  Public ReadOnly Property IsFirst() As Boolean
    Get
      If nCrtSong = 0 Then
        Return True
      End If

      Return False
    End Get
  End Property

  Public ReadOnly Property IsLast() As Boolean
    Get
      ' On an empty list both sides are -1, so this returns True.
      If nCrtSong = arSongs.Count - 1 Then
        Return True
      End If

      Return False
    End Get
  End Property

  Public Sub New(ByVal oStrings As Strings.Strings)
    Me.oStrings = oStrings

    arSongs = New List(Of MediaFile)
    arPending = New ArrayList

    oCrtSong = Nothing
    nCrtSong = -1
  End Sub

  Private Sub RefreshPending()
    arPending.Clear()
    For i As Integer = 0 To arSongs.Count - 1
      arPending.Add(i)
    Next
  End Sub

  Public Function Load(Optional ByVal sFile As String = sDefPls, Optional ByVal clearBeforeLoad As Boolean = False) As Boolean
    Dim oMode As FileMode = FileMode.OpenOrCreate

    If String.Compare(sFile, sDefPls) <> 0 Then
      oMode = FileMode.Open
    End If

    Dim oReader As StreamReader = Nothing

    Try
      ' Reads with code page 1252, the same encoding Save writes; only an IOException, which
      ' includes a missing file or folder, becomes a False result.
      oReader = New StreamReader(New FileStream(sFile, oMode), Encoding.GetEncoding(1252))

    Catch ex As IOException
      Return False
    End Try

    Dim bOk As Boolean = False
    Dim sLine As String = oReader.ReadLine

    ' An empty file fails before any clearing, so the existing list survives; the same holds when
    ' the open fails.
    If sLine Is Nothing Then
      oReader.Close()
      Return bOk
    End If

    ' Without clearBeforeLoad the entries read below are appended to the songs already in the
    ' list.
    If clearBeforeLoad = True Then
      Clear()
    End If


    bOk = True

    ' Extended format: lines that are neither #EXTINF nor the path right after one are skipped.
    ' For "#EXTINF:123,Artist - Song" the title becomes "123,Artist - Song".
    If sLine.StartsWith(sPlsHdr) Then
      While sLine IsNot Nothing
        sLine = oReader.ReadLine
        If sLine Is Nothing Then Exit While

        If sLine.StartsWith(sInfoHdr) Then
          Dim sFullPath As String = oReader.ReadLine

          ' A final #EXTINF line with no path after it adds nothing; the next read returns Nothing
          ' and ends the loop.
          If sFullPath Is Nothing Then Continue While

          If sFullPath.StartsWith("http://") Then
            ' Clear also drops songs that were already in the list when clearBeforeLoad was False,
            ' and raises Cleared.
            Clear()

            bOk = False

            Exit While
          ElseIf System.IO.Path.IsPathRooted(sFullPath) = False Then
            Try
              ' The entry is resolved against the folder that holds the playlist file, not the
              ' working directory.
              sFullPath = ResolveRelativePlaylistPath(System.IO.Path.GetDirectoryName(sFile), sFullPath)
            Catch ex As Exception
              'invalid relative path in playlist
              Clear()
              bOk = False
              Exit While
            End Try
          End If

          Dim oMedia As New MediaFile(sFullPath, sLine.Substring(sInfoHdr.Length))
          AddSong(oMedia, False)
        End If
      End While
    Else
      While sLine IsNot Nothing
        ' Plain lists: every line must end in a supported extension, or the whole load fails. The
        ' check ignores case, and a blank line fails it.
        If sLine.StartsWith("http://") Or EndsWithSupportedExtension(sLine) = -1 Then
          Clear()

          bOk = False

          Exit While
        ElseIf System.IO.Path.IsPathRooted(sLine) = False Then
          Try
            sLine = ResolveRelativePlaylistPath(System.IO.Path.GetDirectoryName(sFile), sLine)
          Catch ex As Exception
            'invalid relative path in playlist
            Clear()
            bOk = False
            Exit While
          End Try
        End If

        ' The title keeps the backslash: "\Music\a.mp3" gives the title "\a.mp3"; a bare "a.mp3"
        ' uses the whole line.
        Dim nIndex As Integer = sLine.LastIndexOf("\")

        If nIndex = -1 Then
          Dim oMedia As New MediaFile(sLine, sLine)
          AddSong(oMedia, False)
        Else
          Dim oMedia As New MediaFile(sLine, sLine.Substring(nIndex))
          AddSong(oMedia, False)
        End If

        sLine = oReader.ReadLine
      End While
    End If

    oReader.Close()

    ' After a successful load the first song is selected; if index 0 was already current, SelectAt
    ' does nothing and no SelectedAt event is raised.
    If bOk = True Then
      RefreshPending()
      SelectFirst()
    End If

    Return bOk
  End Function

  ''' <summary>
  ''' Unlike InsertSong, no check that the file exists is made here.
  ''' </summary>
  Public Sub AddSong(ByVal oSong As MediaFile, ByVal bSelect As Boolean)
    arSongs.Add(oSong)

    ' The new item is always the last one, even if an equal item is already present.
    Dim nIdx As Integer = arSongs.Count - 1
    RefreshPending()
    RaiseEvent AddedAt(oSong.Name, nIdx)

    If bSelect Then
      SelectAt(nIdx)
    End If
  End Sub

  Public Sub InsertSong(ByVal oSong As MediaFile, ByVal nIndex As Integer, ByVal bSelect As Boolean)
    ' A song whose file is not on disk, or an index outside 0 to Count, is ignored without notice;
    ' an index equal to Count appends.
    If File.Exists(oSong.Path) = False Then
      Exit Sub
    End If

    If nIndex < 0 Or nIndex > arSongs.Count Then
      Exit Sub
    End If

    arSongs.Insert(nIndex, oSong)

    RefreshPending()

    RaiseEvent AddedAt(oSong.Name, nIndex)

    ' When selecting, this resets the current index so SelectAt is not skipped when nIndex equals
    ' the old current index. Otherwise the current index moves with its song.
    If bSelect Then
      nCrtSong = -1
      SelectAt(nIndex)
    ElseIf nCrtSong >= nIndex Then
      nCrtSong += 1
    End If
  End Sub

  ''' <summary>
  ''' Indices out of range are ignored. With the current index at 2, removing item 1 moves it to 1;
  ''' removing item 2 itself leaves it at 2, now the song that slid into that slot, while oCrtSong
  ''' still refers to the removed song.
  ''' </summary>
  Public Sub RemoveSongAt(ByVal nIndex As Integer, ByVal bSelectNext As Boolean)
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    If nIndex >= 0 Then
      If nIndex < arSongs.Count Then
        arSongs.RemoveAt(nIndex)

        If nIndex < nCrtSong Then
          nCrtSong -= 1
        End If

        RefreshPending()

        ' Once the list is empty the selection is reset before the view is told about the removal.
        If arSongs.Count = 0 Then
          nCrtSong = -1
          oCrtSong = Nothing

          RaiseEvent RemovedAt(nIndex)
        Else
          RaiseEvent RemovedAt(nIndex)

          If bSelectNext Then
            If nIndex < arSongs.Count Then
              ' Forced to -1 so the same index is reselected and SelectedAt fires. After removing
              ' the last item, nIndex equals Count and the first song is selected instead.
              nCrtSong = -1
              SelectAt(nIndex)
            Else
              SelectFirst()
            End If
          End If
        End If
      End If
    End If
  End Sub

  Public Sub Clear()
    arSongs.Clear()

    nCrtSong = -1
    oCrtSong = Nothing

    RefreshPending()

    RaiseEvent Cleared()
  End Sub

  Public Sub SelectFirst()
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    SelectAt(0)
  End Sub

  Public Sub SelectLast()
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    SelectAt(arSongs.Count - 1)
  End Sub

  Public Sub SelectNext()
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    Dim nNext As Integer = nCrtSong
    nNext += 1

    If nNext >= arSongs.Count Then
      Exit Sub
    End If

    SelectAt(nNext)
  End Sub

  Public Sub SelectPrevious()
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    Dim nPrevious As Integer = nCrtSong
    nPrevious -= 1

    If nPrevious < 0 Then
      Exit Sub
    End If

    SelectAt(nPrevious)
  End Sub

  ''' <summary>
  ''' Out-of-range indices and the already-current index are both no-ops with no event, which is why
  ''' callers set nCrtSong to -1 first to force a reselect.
  ''' </summary>
  Public Sub SelectAt(ByVal nIndex As Integer)
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    If nIndex >= 0 AndAlso nIndex < arSongs.Count Then
      If nIndex = nCrtSong Then
        Exit Sub
      End If

      nCrtSong = nIndex
      oCrtSong = arSongs.Item(nCrtSong)

      RaiseEvent SelectedAt(nCrtSong)
    End If
  End Sub

  ''' <summary>
  ''' Draws without replacement: with pending [0,1,2], drawing position 1 selects song 1 and leaves
  ''' [0,2]; once every song has been drawn the pool refills. Any add, remove or clear restarts the
  ''' round. Returns True even when SelectAt skips because the drawn song is already current.
  ''' </summary>
  Public Function SelectRandom() As Boolean
    If arPending.Count <= 0 Then
      RefreshPending()
    End If

    If arPending.Count <= 0 Then
      Return False
    End If

    ' A new Random per call is seeded from the clock, so two calls in quick succession can pick
    ' the same position.
    Dim oRandom As New Random
    Dim nIndex As Integer = oRandom.Next(0, arPending.Count)
    Dim nSong As Integer = CInt(arPending(nIndex))

    arPending.RemoveAt(nIndex)

    SelectAt(nSong)

    Return True
  End Function

  ''' <summary>
  ''' Member values 0 to 3 are the criteria numbers the comparer's Select Case tests.
  ''' </summary>
  Public Enum sortType
    sName
    sSize
    sDate
    sType
  End Enum


  ''' <summary>
  ''' Compares by name, file size, creation time or extension, with reverse swapping the two
  ''' arguments; an unknown criterion falls through and returns the default 0, so all items compare
  ''' equal.
  ''' </summary>
  Public Class SortingImplementsIComparer
    Implements IComparer(Of MediaFile)

    Private _criteria As Integer
    Private _reverse As Boolean
    Public Sub New(ByVal criteria As Integer, ByVal reverse As Boolean)
      _criteria = criteria
      _reverse = reverse
    End Sub

    Public Function Compare(ByVal x As MediaFile, ByVal y As MediaFile) As Integer Implements System.Collections.Generic.IComparer(Of MediaFile).Compare
      Select Case _criteria
        Case 0
          If _reverse = False Then
            Return String.Compare(x.Name, y.Name)
          Else
            Return String.Compare(y.Name, x.Name)
          End If

        Case 1
          Dim tmpInt As Integer
          If _reverse = False Then
            Try
              ' FileInfo.Length throws for a missing file; the catch treats such pairs as equal so
              ' the sort still completes.
              tmpInt = (New System.IO.FileInfo(x.Path)).Length.CompareTo((New System.IO.FileInfo(y.Path)).Length)
            Catch ex As Exception
              tmpInt = 0
            End Try
          Else
            Try
              tmpInt = (New System.IO.FileInfo(y.Path)).Length.CompareTo((New System.IO.FileInfo(x.Path)).Length)
            Catch ex As Exception
              tmpInt = 0
            End Try
          End If
          Return tmpInt

        Case 2
          Dim tmpInt As Integer
          If _reverse = False Then
            Try
              tmpInt = (New System.IO.FileInfo(x.Path)).CreationTime.CompareTo((New System.IO.FileInfo(y.Path)).CreationTime)
            Catch ex As Exception
              tmpInt = 0
            End Try
          Else
            Try
              tmpInt = (New System.IO.FileInfo(y.Path)).CreationTime.CompareTo((New System.IO.FileInfo(x.Path)).CreationTime)
            Catch ex As Exception
              tmpInt = 0
            End Try
          End If
          Return tmpInt

        Case 3
          If _reverse = False Then
            Return String.Compare(System.IO.Path.GetExtension(x.Path), System.IO.Path.GetExtension(y.Path))
          Else
            Return String.Compare(System.IO.Path.GetExtension(y.Path), System.IO.Path.GetExtension(x.Path))
          End If
      End Select

    End Function
  End Class

  ''' <summary>
  ''' The view is cleared and then told about every item in its new order. nCrtSong keeps its old
  ''' number, which may now name a different song, so callers follow this with SortingDoneRefresh.
  ''' </summary>
  Public Sub Sorting(ByVal sortCriteria As Integer, ByVal reverse As Boolean)
    RaiseEvent Cleared()

    Select Case sortCriteria
      Case sortType.sName
        'sort by name
        arSongs.Sort(New SortingImplementsIComparer(sortType.sName, reverse))
      Case sortType.sSize
        'by size
        arSongs.Sort(New SortingImplementsIComparer(sortType.sSize, reverse))
      Case sortType.sDate
        'by datetime
        arSongs.Sort(New SortingImplementsIComparer(sortType.sDate, reverse))
      Case sortType.sType
        'by filetype / extension
        arSongs.Sort(New SortingImplementsIComparer(sortType.sType, reverse))
      Case Else
        arSongs.Sort(New SortingImplementsIComparer(sortType.sName, reverse))
    End Select


    'Re-add sorted items
    For i As Integer = 0 To arSongs.Count - 1
      RaiseEvent AddedAt(arSongs(i).Name, i)
    Next
  End Sub

  ''' <summary>
  ''' Unlike SelectAt, this sets the index and raises SelectedAt even when nIndex already equals the
  ''' current index.
  ''' </summary>
  Public Sub SortingDoneRefresh(Optional ByVal nIndex As Integer = 0)
    If arSongs.Count <= 0 Then
      Exit Sub
    End If

    If nIndex >= 0 AndAlso nIndex < arSongs.Count Then
      nCrtSong = nIndex
      oCrtSong = arSongs.Item(nCrtSong)

      RaiseEvent SelectedAt(nCrtSong)
    End If
  End Sub

  ''' <summary>
  ''' Implemented as remove then reinsert, and the moved song becomes current. InsertSong refuses a
  ''' song whose file is no longer on disk, so such a song is dropped instead of moved.
  ''' </summary>
  Public Sub MoveUp(ByVal nIndex As Integer)
    If arSongs.Count <= 1 Then Exit Sub
    If nIndex <= 0 Then Exit Sub

    Dim nPrevious As Integer = nIndex - 1
    Dim oSong As MediaFile = arSongs(nIndex)

    RemoveSongAt(nIndex, False)
    nCrtSong = -1
    InsertSong(oSong, nPrevious, True)
  End Sub

  Public Sub MoveDown(ByVal nIndex As Integer)
    If arSongs.Count <= 1 Then Exit Sub
    If nIndex >= arSongs.Count - 1 Then Exit Sub

    Dim nNext As Integer = nIndex + 1
    Dim oSong As MediaFile = arSongs(nIndex)

    RemoveSongAt(nIndex, False)
    nCrtSong = -1
    InsertSong(oSong, nNext, True)
  End Sub

  Public Sub MoveFirst(ByVal nIndex As Integer)
    If arSongs.Count <= 1 Then Exit Sub
    If nIndex <= 0 Then Exit Sub

    Dim oSong As MediaFile = arSongs(nIndex)

    RemoveSongAt(nIndex, False)
    nCrtSong = -1
    InsertSong(oSong, 0, True)
  End Sub

  Public Sub MoveLast(ByVal nIndex As Integer)
    If arSongs.Count <= 1 Then Exit Sub
    If nIndex >= arSongs.Count - 1 Then Exit Sub

    Dim oSong As MediaFile = arSongs(nIndex)

    RemoveSongAt(nIndex, False)
    nCrtSong = -1
    ' After the removal Count is one smaller, so inserting at Count appends: with 5 songs, moving
    ' index 1 removes it, leaving 4, and inserts it at 4.
    InsertSong(oSong, arSongs.Count, True)
  End Sub

  ''' <summary>
  ''' Always writes the extended format with code page 1252, replacing any existing file, so Load
  ''' reads it back through its #EXTINF branch. If the file cannot be created the method returns
  ''' without writing.
  ''' </summary>
  Public Sub Save(Optional ByVal sFile As String = sDefPls)
    Dim oFileStream As FileStream = Nothing

    Try
      oFileStream = New FileStream(sFile, FileMode.Create)
    Catch
      Exit Sub
    End Try

    Dim oStreamWriter As StreamWriter = Nothing

    Try
      oStreamWriter = New StreamWriter(oFileStream, Encoding.GetEncoding(1252))

    Catch
      Exit Sub
    End Try


    oStreamWriter.WriteLine(sPlsHdr)

    For Each oMedia As MediaFile In arSongs
      Dim sA As String = sInfoHdr & oMedia.Name
      Dim sB As String = oMedia.Path

      oStreamWriter.WriteLine(sA)
      oStreamWriter.WriteLine(sB)
    Next

    oStreamWriter.Close()
  End Sub

  ''' <summary>
  ''' Returns the index of the first song whose path matches exactly by String.Compare, which is
  ''' case-sensitive, or -1.
  ''' </summary>
  Public Function FindSong(ByVal oMedia As MediaFile) As Integer
    If oMedia Is Nothing Then
      Return -1
    End If

    If oMedia.Path Is Nothing Then
      Return -1
    End If

    For nInd As Integer = 0 To arSongs.Count - 1
      Dim oSong As MediaFile = arSongs(nInd)

      If String.Compare(oSong.Path, oMedia.Path) = 0 Then
        Return nInd
      End If
    Next

    Return -1
  End Function

  Private Function ResolveRelativePlaylistPath(ByVal playlistPath As String, ByVal relativeFilePath As String) As String

    ' The trailing backslash makes Uri treat the last folder as a directory; without it,
    ' "C:\Music" plus "a.mp3" would resolve to "C:\a.mp3" instead of "C:\Music\a.mp3".
    If playlistPath.EndsWith("\") = False Then
      playlistPath = playlistPath & "\"
    End If

    Dim dirUri As New Uri(playlistPath)
    Dim outUri As Uri = New Uri(dirUri, relativeFilePath)
    ' With base "C:\Music\", the entry "..\Other\b.mp3" gives "C:\Other\b.mp3". Uri exceptions are
    ' not caught here; Load catches them and treats the entry as invalid.
    Return outUri.LocalPath.Replace("/"c, "\"c)

  End Function

  Private Function EndsWithSupportedExtension(ByVal sPath As String) As Integer

    ' Lowercased with the invariant culture and trimmed before each test, so "Song.MP3 " passes.
    ' The result is 1 or -1, not a Boolean.
    sPath = sPath.ToLower(System.Globalization.CultureInfo.InvariantCulture)

    If sPath.Trim.EndsWith(".aac") Or _
        sPath.Trim.EndsWith(".m4a") Or _
        sPath.Trim.EndsWith(".mp3") Or _
        sPath.Trim.EndsWith(".mp4") Or _
        sPath.Trim.EndsWith(".wav") Or _
        sPath.Trim.EndsWith(".wma") Or _
        sPath.Trim.EndsWith(".flac") Or _
        sPath.Trim.EndsWith(".ogg") Then

      Return 1
    Else
      Return -1
    End If
  End Function

End Class
End Namespace
