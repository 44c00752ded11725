' Implements a voice recorder form that lists recordings in a folder on the storage card, records
' new ones named by date and counter, and plays back the selected file. Requests come from menu
' items, global device keys, files offered by the app manager and list activation. Most of these
' end in start_recording or start_playback, which start the SoundRecorder and register a
' completion callback through Audio.pause. The status property is the shared state: changing it
' updates the menu items and the shutdown-prevention timer, and the completion callbacks set it
' back to free. Recording format, quality and time live in oSet, which is read from Voice.xml at
' startup and written back by the dialog result handlers.
Option Explicit On 
Option Strict On
Imports Pronto
Imports ProntoLib
Imports Audio = Pronto.Audio
Imports System.IO
Imports System.Windows.Forms


Imports System.Drawing



Namespace VoiceRecorder

Public Class Voice
    Inherits Form


    Private SoundRecorder As SoundRecorder

#Region " Types and Constants "

    ''' <summary>
    ''' free means idle. start_playback sets playing and special_playback, and record_file sets
    ''' recording. The R key starts a new recording only while the status is free.
    ''' </summary>
    Private Enum enStatus
        free
        playing
        recording
        special_playback
    End Enum
    ''' <summary>
    ''' Values 0 to 2 match the Quality and stereoQuality numbers stored by the format dialog.
    ''' Normal has no case in Record, so it keeps the Normal sample and bit rate.
    ''' </summary>
    Private Enum enQuality
        Normal
        Good
        VeryGood
    End Enum

#End Region

#Region " VARIABLES "

    Private WithEvents MyFiles As clsFiles

    Private WithEvents RecTimeDlg As RecordTime
    Private WithEvents RecFormatDlg As RecordFormat


    Private oSet As Voice_Settings
    Private str As Voice_Strings


    ''' <summary>
    ''' Set when the R key arrives while the form is not active, so the form hides itself after the
    ''' following playback or recording finishes. Any other global key, a main-menu launch or an
    ''' offered file clears it.
    ''' </summary>
    Private AutoHide As Boolean = False
    Private SpeakFileName As Boolean = False
    ''' <summary>
    ''' True after a W1, W3, W4, Up or Down key. The next list speech event then plays the selected
    ''' audio file, so moving through the list plays each file.
    ''' </summary>
    Private PlayWavFile As Boolean = False


    Private _status As enStatus = enStatus.free
    Private WithEvents FormReader As Pronto.FormReader
    Private WithEvents AppManager As Pronto.AppManager

    ''' <summary>
    ''' Fixed target of the card ID recording, which is always recorded as WAV.
    ''' </summary>
    Private sCardID As String = "\Storage Card\CardID.wav"

#End Region

    ''' <summary>
    ''' The setter acts only on a real change, so assigning the current value again triggers neither
    ''' the menu update nor the shutdown timer switch.
    ''' </summary>
    Private Property status() As enStatus
        Get
            Return _status
        End Get
        Set(ByVal value As enStatus)
            If value <> _status Then
                _status = value
                SetMenuAndButtonStatus()
                SetShutDownStatus(_status)
            End If
        End Set
    End Property


#Region " Constructor "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()

    End Sub
#End Region


#Region " New()      Load        ShowMe "
    ''' <summary>
    ''' Order matters here. Strings and settings must be loaded from Voice.xml before
    ''' JumpLastRecordedFile, which builds the folder path from str.VoicePath and
    ''' str.VoiceFoldername. MyFiles also needs the FormReader to create its list box wrapper.
    ''' </summary>
    Private Sub MyNew()
        str = New Voice_Strings()
        oSet = New Voice_Settings

        AppManager = New Pronto.AppManager(Me)
        AppManager.AddMenuItem("Voicerecorder", Pronto.AppManager.MenuSection.main, 1000)
        FormReader = New Pronto.FormReader(Me, False)
        FormReader.LocalizeControls("Voice.xml", Nothing)
        FormReader.LocalizeStrings(str, "Voice.xml", "")
        Pronto.FormReader.ReadUserData(oSet, "Voice.xml", "")

        MyFiles = New clsFiles(FormReader, LB_Files)
        JumpLastRecordedFile()


        Me.SoundRecorder = New SoundRecorder

        RecTimeDlg = New RecordTime(str)
        RecFormatDlg = New RecordFormat(str)

        ' Init the RecChannel for the mic to internal microphone
        SoundChip.InternalMicrophoneInit(True)

    End Sub
    ''' <summary>
    ''' Brings the form forward and puts focus on the file list, then refreshes the menu items for
    ''' the current status.
    ''' </summary>
    Private Sub ShowMe()
        If Me.Visible = False Then
            Me.Show()
        End If
        Me.BringToFront()

        LB_Files.Focus()
        SetMenuAndButtonStatus()

    End Sub
#End Region

#Region " Menu handling "

    Private Sub MI_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Delete.Click
        Dim sf As String = ActualFile()
        ' Write protection is checked before the selection, so a protected card reports that even
        ' when nothing is selected.
        If IsCardWriteProtected() Then
            StandardDialogs.MsgBox.Show(str.Msg_CardWriteProtected, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, Nothing)
            Return
        End If

        If sf = "" Then
            Audio.SpeakerSystem.speak(str.Msg_CouldntDeleteFile, Nothing, False)
        ElseIf File.Exists(sf) Then
            ' The confirmation is asynchronous. DoDeleteFile receives the answer and calls
            ' ActualFile again, so it deletes whatever is selected at that moment.
            StandardDialogs.MsgBox.Show(str.MB_DeleteFile.Replace("_FILE_", Path.GetFileName(sf)), _
             StandardDialogs.MsgBox.enButtons.YesNo, StandardDialogs.MsgBox.enDefaultBt.BtNo, _
             AddressOf DoDeleteFile)
        End If

    End Sub

    ''' <summary>
    ''' Callback for the overwrite question. Only OK records the card ID again; any other answer
    ''' leaves the existing file.
    ''' </summary>
    Private Sub OverrideCardID(ByVal res As DialogResult)
        Select Case res
            Case Windows.Forms.DialogResult.OK
                record_file(sCardID, True)
            Case Else
                ' don't do anything 
        End Select
    End Sub
    Private Sub miRecCardID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRecCardID.Click
        ' Without a storage card the user only hears a message. An existing card ID is overwritten
        ' only after confirmation.
        If Directory.Exists("\Storage Card") Then
            If File.Exists(sCardID) Then
                StandardDialogs.MsgBox.Show( _
                    str.Msg_CardIDOverride, str.Msg_CardIDOverride, _
                    StandardDialogs.MsgBox.enButtons.OKCancel, _
                    StandardDialogs.MsgBox.enDefaultBt.BtOK, _
                    AddressOf OverrideCardID)
            Else
                record_file(sCardID, True)
            End If
        Else
            Audio.SpeakerSystem.speak(str.Msg_CouldntFindStorageCard, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Takes the number between the last "_" and the last "." of each timalarm* name; the largest
    ''' one plus 1 is the next. With no match, iMax goes from -1 to 0 and the result is timalarm_00.wav.
    ''' </summary>
    Private Function GetTimAlarmFile() As String
        Dim sFiles() As String
        Dim sTemp As String = Nothing

        ' Only the Beep folder is searched. ToString("00") pads to two digits but does not cut, so
        ' a maximum of 99 gives timalarm_100.wav.
        sFiles = Directory.GetFiles(Pronto.Strings.Pathes.Beep + "\", "timalarm*")

        Dim pi As Integer
        Dim pe As Integer
        Dim iMax As Integer = -1

        For Each sTemp In sFiles
            pi = sTemp.LastIndexOf("_"c)
            If pi >= 0 Then
                pe = sTemp.LastIndexOf("."c)
                If pe >= 0 Then
                    If pe >= pi Then
                        iMax = Math.Max(iMax, CInt(sTemp.Substring(pi + 1, pe - pi)))
                    End If
                End If
            End If
        Next
        iMax += 1

        Return Pronto.Strings.Pathes.Beep + "\timalarm_" + iMax.ToString("00") + ".wav"
    End Function
    Private Sub miRecAlarm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miRecAlarm.Click
        ' Each alarm recording gets a new numbered file, so earlier alarm files are kept.
        Dim sAlarmFile As String = GetTimAlarmFile()

        record_file(sAlarmFile, True)

    End Sub

    ''' <summary>
    ''' Encodes the current format as the dialog index. WAV is 0 and MP3 with quality q is q+1; with
    ''' a two-channel USB microphone, Stereo = 1 adds 4. For example, stereo MP3 at quality 2 with
    ''' Stereo = 1 gives 3 + 4 = 7. RecFormatDlg_OnDialogResult reverses this mapping.
    ''' </summary>
    Private Sub mi_RecFormat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mi_RecFormat.Click
        Dim inIndex As Integer = 0
        Dim bStereo As Boolean = False

        ' Two channels from the USB microphone switch both the dialog and the settings used to the
        ' stereo set.
        If ProntoLib.SoundRecorder.Instance.GetMicChannels("USB") = 2 Then
            bStereo = True
            Select Case oSet.stereoEncoding
                Case "WAV"
                    inIndex = 0
                Case "MP3"
                    inIndex = oSet.stereoQuality + 1
            End Select
            If oSet.Stereo = 1 Then
                inIndex += 4
            End If
        Else
            Select Case oSet.Encoding
                Case "WAV"
                    inIndex = 0
                Case "MP3"
                    inIndex = oSet.Quality + 1
            End Select
        End If

        RecFormatDlg.Show(inIndex, bStereo)

    End Sub

    Private Sub MI_Record_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Record.Click
        start_recording()
    End Sub

    Private Sub mi_Time_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mi_Time.Click
        RecTimeDlg.Show(oSet.RecordTime)
    End Sub

    Private Sub MI_PlayShownFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_PlayShownFile.Click
        PlaySelectedFile()
    End Sub

    Private Sub ShowSelectedFile()
        Dim fn As String = ActualFile()
        If fn <> "" Then
            SpeakFileName = True
            FormReader.GotInfo()
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
    End Sub
    Private Sub PlaySelectedFile()
        Dim FN As String = ActualFile()

        If FN <> "" Then
            start_playback(FN, True)
        Else
            Audio.beep(Audio.enBeep.err, False)
        End If
    End Sub
    ''' <summary>
    ''' start_playback sets playing before special_playback. The items are therefore already
    ''' disabled when special_playback arrives, even though it has no case of its own.
    ''' </summary>
    Private Sub SetMenuAndButtonStatus()
        Select Case status
            Case enStatus.free
                MI_PlayShownFile.Enabled = True
                MI_Record.Enabled = True
            Case enStatus.playing
                MI_PlayShownFile.Enabled = False
                MI_Record.Enabled = False
            Case enStatus.recording
                MI_PlayShownFile.Enabled = False
                MI_Record.Enabled = False
        End Select
    End Sub

#End Region

#Region " Files and Directories "
    ''' <summary>
    ''' Returns the full path of the selected list entry. It returns an empty string when the list
    ''' is not built yet, nothing is selected, the index is out of range or the entry is a folder,
    ''' and callers treat that empty string as no file.
    ''' </summary>
    Private Function ActualFile() As String
        Dim fps As Pronto.FormReader.clsFileListBox.clsFileProps
        Dim res As String = ""

        ' is ther a current file ? -
        ' yes, return its name
        ' no return "
        If MyFiles Is Nothing Then
            Return ""
        End If

        Dim inIndex As Integer = MyFiles.FileList.SelectedIndex
        If inIndex >= 0 And inIndex < MyFiles.FileList.Items.Count Then
            fps = DirectCast(MyFiles.FileList.Items.Item(inIndex), Pronto.FormReader.clsFileListBox.clsFileProps)
            If (Not fps.isFolder) Then
                Return (fps.fi.FullName)
            End If
        End If
        ' nothing selected 
        Return ""
    End Function

    ''' <summary>
    ''' Points the list at the voice folder, reloads it without keeping the old selection and
    ''' selects the last non-folder entry in list order. Every caller here ignores the returned
    ''' path.
    ''' </summary>
    Private Function JumpLastRecordedFile() As String
        Dim fps As Pronto.FormReader.clsFileListBox.clsFileProps
        Dim res As String = ""

        MyFiles.Directory = str.VoicePath.TrimEnd(New Char() {"\"c}) + "\" + str.VoiceFoldername
        MyFiles.RefreshFileList(False)
        Dim i As Integer
        i = MyFiles.FileList.Items.Count
        ' Walks backwards, so the first file found is the last one listed. An empty or folder-only
        ' list returns an empty string and sets no selection.
        While i > 0
            i -= 1
            fps = DirectCast(MyFiles.FileList.Items.Item(i), Pronto.FormReader.clsFileListBox.clsFileProps)
            If (Not fps.isFolder) Then
                ' A failure to set the selection is ignored, and the path is still returned.
                Try
                    MyFiles.FileList.SelectedItem = fps
                Catch ex As Exception
                End Try
                Return (fps.fi.FullName)
            End If
        End While
        Return ""
    End Function

    ''' <summary>
    ''' Switches the list to the file's folder and selects the file by case-insensitive full-path
    ''' match. Returns False when the file is not found, or when any entry fails the cast or the
    ''' selection.
    ''' </summary>
    Private Function JumpToFile(ByVal fullname As String) As Boolean
        MyFiles.Directory = Path.GetDirectoryName(fullname)
        MyFiles.RefreshFileList(False)
        Dim fps As Pronto.FormReader.clsFileListBox.clsFileProps
        Try
            For Each fps In MyFiles.FileList.Items
                If (Not fps.isFolder) Then
                    If fps.fi.FullName.ToLower = fullname.ToLower Then
                        MyFiles.FileList.SelectedItem = fps
                        Return True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Only Yes deletes. Any exception, including the one File.Delete raises for an empty path, is
    ''' swallowed without a message. The spoken confirmation and the refresh that keeps the
    ''' selection happen only after success.
    ''' </summary>
    Private Sub DoDeleteFile(ByVal DlgResult As System.Windows.Forms.DialogResult)
        Dim sf As String
        Select Case DlgResult
            Case DialogResult.Yes
                Try
                    sf = ActualFile()
                    File.Delete(sf)
                    Audio.SpeakerSystem.speak(str.Msg_FileDeleted, Nothing, False)
                    MyFiles.RefreshFileList(True)


                Catch ex As Exception
                End Try
        End Select
    End Sub


#End Region

#Region " AppManager event handler "

    ' EVENT handler from AppManager and FormReader
    Private Sub AppManager_On_MenuItemClick(ByVal mi As System.Windows.Forms.MenuItem) Handles AppManager.On_MenuItemClick
        ' A main-menu launch shows the form and plays the newest recording right away. Clearing
        ' AutoHide keeps the form visible after that playback.
        ShowMe()
        JumpLastRecordedFile()
        PlaySelectedFile()
        AutoHide = False
    End Sub
    Private Sub AppManager_On_FileOffered(ByVal SelectedFile As String, ByVal MarkedFiles As System.Collections.ArrayList, ByRef consumed As Boolean) Handles AppManager.On_FileOffered
        ' Only .wav files are claimed; other extensions are left unconsumed.
        If SelectedFile.ToLower.EndsWith(".wav") Then
            ShowMe()
            JumpToFile(SelectedFile)
            PlaySelectedFile()
            consumed = True
            AutoHide = False
        End If
    End Sub
    Private Sub AppManager_On_GlobalKeys(ByVal ie As Pronto.Keyboard.clsDeviceKeys, ByRef consumed As Boolean) Handles AppManager.On_GlobalKeys
        ' The first Select only decides whether later list movement plays files. The second Select
        ' handles R.
        Dim key As String = ie.DeviceKeyString
        Select Case key
            Case "W1", _
               "W3", _
               "W4"
                PlayWavFile = True
            Case Else
                PlayWavFile = False
        End Select

        Select Case key
            Case "R"
                consumed = True

                ' if not the active then better we auto-hide in case the user 
                ' decides to only stop the mainloop, but continue to use the current app. 
                If (Not FormReader.Active) Then
                    AutoHide = True
                End If
                ShowMe()
                ' A short press plays the newest recording. A long press starts recording only
                ' when the press is not very long, the status is free and IsIntermed is set.
                If ie.IsPressedLong Then
                    If Not ie.IsPressedVeryLong And _
                      status = enStatus.free And ie.IsIntermed Then
                        start_recording()
                    End If
                Else
                    JumpLastRecordedFile()
                    PlaySelectedFile()
                End If
            Case Else
                AutoHide = False
        End Select
        ' Any global key restarts the hide countdown if it is running with AutoHide set.
        ResetHideTimer()
    End Sub
    Private Sub AppManager_On_GlobalPS2Keys(ByVal e As Pronto.Keyboard.clsPS2Keys) Handles AppManager.On_GlobalPS2Keys
        ' Only make codes count. Up and Down set PlayWavFile the same way as W1, W3 and W4.
        If e.IsMakeCode Then
            AutoHide = False
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                PlayWavFile = True
            Else
                PlayWavFile = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' For the file list, the focus announcement is muted while busy, or prefixed with the recorder
    ''' name when idle. Other announcements for the list play the selection when PlayWavFile is set
    ''' and the file ends in .wav or .mp3.
    ''' </summary>
    Private Sub FormReader_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles FormReader.ON_SpeechOut
        If C.C Is LB_Files Then
            If Pronto.FormReader.IsFocusedElementMessage Then
                If status <> enStatus.free Then
                    label = ""
                    content = ""
                Else
                    label = ""
                    content = str.Sp_Voicerecorder + ": " + content
                End If
            Else
                If PlayWavFile = True Then
                    Dim FN As String = ActualFile()
                    If FN.ToLower.EndsWith(".wav") OrElse FN.ToLower.EndsWith(".mp3") Then
                        PlaySelectedFile()
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region " FILES interface "

    ''' <summary>
    ''' Activation plays the selection unless a special playback is running. consumed is set True in
    ''' either case.
    ''' </summary>
    Private Sub FL_ifc_File_Activated(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps, ByRef consumed As Boolean) Handles MyFiles.File_Activated
        If status <> enStatus.special_playback Then
            PlaySelectedFile()
        End If
        consumed = True
    End Sub

#End Region

#Region " VOICE Interface "

    ''' <summary>
    ''' Probes the card by creating and deleting a test file. Only an IOException counts as write
    ''' protection; any other exception from File.Create reaches the caller.
    ''' </summary>
    Private Function IsCardWriteProtected() As Boolean
        Dim stfile As FileStream
        Dim sTestFile As String = Path.Combine("\Storage Card", "testcardfile.file")

        Try
            stfile = File.Create(sTestFile)
        Catch e As IOException
            Return True
        End Try
        stfile.Close()
        File.Delete(sTestFile)
        Return False
    End Function

    ''' <summary>
    ''' Chooses the sample and bit rate from the stereo or mono quality setting, then starts
    ''' SoundRecorder.record with the configured record time. The completion callback goes to
    ''' Audio.pause with the file path as cookie. Encoding defaults to MP3 and the callback to
    ''' On_RecordComplete.
    ''' </summary>
    Private Sub Record(ByVal File As String, Optional ByVal Encoding As String = Nothing, _
            Optional ByVal clb As Audio.Callback = Nothing, Optional ByVal stereoOptions As Boolean = False)
        Dim sampleRate As Integer = oSet.NormalSampleRate
        Dim bitRate As Integer = oSet.NormalBitRate


        If stereoOptions Then
            Select Case oSet.stereoQuality
                Case enQuality.Good
                    sampleRate = oSet.GoodSampleRate
                    bitRate = oSet.GoodBitRate
                Case enQuality.VeryGood
                    sampleRate = oSet.VeryGoodSampleRate
                    bitRate = oSet.VeryGoodBitRate
            End Select
        Else
            Select Case oSet.Quality
                Case enQuality.Good
                    sampleRate = oSet.GoodSampleRate
                    bitRate = oSet.GoodBitRate
                Case enQuality.VeryGood
                    sampleRate = oSet.VeryGoodSampleRate
                    bitRate = oSet.VeryGoodBitRate
            End Select
        End If

        ' Every mono recording uses 0. Stereo passes the stored Stereo value, which the format
        ' dialog writes as 0 or 1.
        Dim channelCfg As Short = 0
        If stereoOptions Then
            channelCfg = CShort(oSet.Stereo)
        End If

        Dim enc As String = "MP3"
        If Encoding IsNot Nothing Then
            enc = Encoding
        End If
        SoundRecorder.record(File, oSet.RecordTime, sampleRate, bitRate, enc, channelCfg)

        Dim clbToCall As Audio.Callback = AddressOf On_RecordComplete
        If clb IsNot Nothing Then
            clbToCall = clb
        End If
        Audio.pause(0, clbToCall, File)

    End Sub

#Region " record a wav card id and play it back "
    ''' <summary>
    ''' Expects the cookie to be the recorded file path, as Record passes it. It frees the status,
    ''' beeps and plays the new file back.
    ''' </summary>
    Private Sub OnWavRecComplete(ByVal oCookie As Object)
        status = enStatus.free
        Audio.beep(Audio.enBeep.finished, True)
        start_playback(CType(oCookie, String))
    End Sub

#End Region

    ''' <summary>
    ''' Sets status to recording before starting, so the menu items are disabled and shutdown is
    ''' held off for the whole recording. bSpecialWav forces WAV; otherwise Record's MP3 default
    ''' applies.
    ''' </summary>
    Private Sub record_file(ByVal sFile As String, Optional ByVal bSpecialWav As Boolean = False, Optional ByVal stereoOptions As Boolean = False)
        Audio.beep(Audio.enBeep.ok, False)
        status = enStatus.recording
        Audio.pause(0, Nothing, sFile)

        If bSpecialWav Then
            Record(sFile, "WAV", , stereoOptions)
        Else
            Record(sFile, , , stereoOptions)
        End If

    End Sub

    Private Sub start_recording()

        ' EVENT : user pressed recorddefault in the main menu
        StopHideTimer()
        Dim strPath As String
        strPath = Nothing
        ' getVRpath fills strPath with the recording folder, and its return code picks the action
        ' below.
        Select Case getVRpath(strPath)
            Case 0
                Dim RecFN As String
                Dim strFN As String, strPathFN As String
                ' A two-channel USB microphone selects the stereo settings for both the file
                ' extension and the encoding, so the file name and the data format agree.
                If (ProntoLib.SoundRecorder.Instance.GetMicChannels("USB") = 2) Then
                    RecFN = getRecFilename(strPath, True)
                    strPathFN = strPath + "\" + RecFN

                    If (oSet.stereoEncoding = "WAV") Then
                        record_file(strPathFN, True, True)
                    Else
                        record_file(strPathFN, False, True)
                    End If
                Else
                    RecFN = getRecFilename(strPath)
                    strPathFN = strPath + "\" + RecFN

                    If (oSet.Encoding = "WAV") Then
                        record_file(strPathFN, True)
                    Else
                        record_file(strPathFN)
                    End If
                End If

            Case 1
                ' error creating folder 
                Audio.SpeakerSystem.speak(str.Msg_CouldntCreateFolder, Nothing, False)
            Case 2
                Audio.SpeakerSystem.speak(str.Msg_CouldntFindStorageCard, Nothing, False)
            Case 3
                Audio.SpeakerSystem.speak(str.Msg_CardWriteProtected, Nothing, False)
        End Select

    End Sub
    ''' <summary>
    ''' Does nothing for a missing file, and first cuts off any running playback or recording with
    ''' ShutUp. Only .wav or .mp3 files longer than 10 bytes play; other files leave the status
    ''' unchanged, though the hide timer is already stopped. Every caller here passes True or uses
    ''' the default, so playback ends in special_playback.
    ''' </summary>
    Private Sub start_playback(ByVal fullname As String, Optional ByVal bSpecial As Boolean = True)
        ' EVENT : user pressed playback in the shown file on the 
        '         mouse down event it's not something to be done
        '         by an ordinary mortal. The mainloop has done that when it
        '         did it's GO_RECORD

        If Not File.Exists(fullname) Then
            Return
        End If

        StopHideTimer()

        If status <> enStatus.free Then
            Pronto.Audio.ShutUp()
        End If

        ' check if file fulfills the FileFilter criteria
        If fullname.ToLower.EndsWith(".wav") Or fullname.ToLower.EndsWith(".mp3") Then
            Dim fi1 As FileInfo = New FileInfo(fullname)
            If fi1.Length > 10 Then
                SoundRecorder.playback(fullname, False)
                Audio.pause(0, AddressOf On_PlayComplete, Nothing)

                ' playing is set first so that the status setter disables the menu items.
                ' special_playback then replaces it.
                status = enStatus.playing
                If bSpecial Then status = enStatus.special_playback
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when ready, with path set to the recording folder. Returns 1 when the folder
    ''' cannot be created, 2 when VoicePath does not exist and 3 when the card is write-protected;
    ''' on 2 or 3, path holds VoicePath only. The protection test always probes the storage card,
    ''' whatever VoicePath is.
    ''' </summary>
    Private Function getVRpath(ByRef path As String) As Integer
        path = str.VoicePath
        Dim di1 As New DirectoryInfo(path)
        If Not di1.Exists Then
            Return 2
        End If

        If IsCardWriteProtected() Then
            Return 3
        End If

        path = path.TrimEnd(New Char() {"\"c}) + "\" + str.VoiceFoldername
        di1 = New DirectoryInfo(path)
        If Not di1.Exists Then
            Try
                di1.Create()
            Catch ex As Exception
                Return 1
            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The prefix is the two-digit year, month and day from Clock.LocalTime. The counter starts at
    ''' 1 and rises until no file with that name and extension exists in path, so .wav and .mp3
    ''' files of the same day are numbered independently.
    ''' </summary>
    Private Function getRecFilename(ByVal path As String, Optional ByVal stereoOptions As Boolean = False) As String
        ' autogenerated filenames have the structure yymmdd_NNN
        ' the function returns a not existing filename using the autogen structure.
        Dim fn As String
        Dim ext As String = ".wav"
        If stereoOptions Then
            If oSet.stereoEncoding = "MP3" Then
                ext = ".mp3"
            End If
        Else
            If oSet.Encoding = "MP3" Then
                ext = ".mp3"
            End If
        End If
        Dim t As Date = Clock.LocalTime
        Dim s As String
        s = ((t.Year Mod 100) \ 10).ToString
        s += (t.Year Mod 10).ToString
        s += (t.Month \ 10).ToString
        s += (t.Month Mod 10).ToString
        s += (t.Day \ 10).ToString
        s += (t.Day Mod 10).ToString
        s += "_"


        Dim i As Integer = 1
        Dim sn As String = ""
        While True
            ' Builds three digits from the counter: 7 gives 007 and 42 gives 042. From 1000 on, i
            ' \ 100 yields two digits, so 1000 gives 1000.
            sn = (i \ 100).ToString
            sn += (i \ 10 Mod 10).ToString
            sn += (i Mod 10).ToString

            fn = path + "\" + s + sn + ext
            Dim exi As Boolean
            exi = File.Exists(fn)
            If Not exi Then
                Exit While
            End If
            i += 1
        End While

        ' Only the file name is returned; the caller joins it to the folder.
        Return s + sn + ext
    End Function


    ' events comming from SoundChip in case the 
    ' GOst_Play cmd completes asynchronously 

    Private Sub On_PlayComplete(ByVal oCookie As Object)

        ' Freeing the status re-enables the menu items and stops the shutdown hold. The form hides
        ' later only if the request came with AutoHide set.
        status = enStatus.free
        If AutoHide Then
            StartHideTimer()
        End If
    End Sub

    Private Sub On_RecordComplete(ByVal oCookie As Object)

        status = enStatus.free
        Audio.beep(Audio.enBeep.finished, True)

        ' Reselects the newest file so the new recording is shown.
        JumpLastRecordedFile()
        If AutoHide Then
            StartHideTimer()
        End If

    End Sub


#End Region

#Region " Hide Timer "
    ''' <summary>
    ''' AutoHide may have been cleared by a key since the timer started; in that case the timer is
    ''' just stopped.
    ''' </summary>
    Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideTimer.Tick
        If AutoHide Then
            Me.Hide()
        Else
            StopHideTimer()
        End If

    End Sub
    Private Sub StartHideTimer()
        If AutoHide Then
            HideTimer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Toggling Enabled restarts the countdown, while a stopped timer stays stopped.
    ''' </summary>
    Private Sub ResetHideTimer()
        If AutoHide And HideTimer.Enabled Then
            HideTimer.Enabled = False
            HideTimer.Enabled = True
        End If
    End Sub
    Private Sub StopHideTimer()
        HideTimer.Enabled = False
    End Sub

#End Region

    ''' <summary>
    ''' Enables the timer for every busy state so its ticks keep resetting the auto power-off
    ''' counter. free stops it.
    ''' </summary>
    Private Sub SetShutDownStatus(ByVal stat As enStatus)
        Select Case status
            Case enStatus.playing, enStatus.recording, enStatus.special_playback
                PreventFromShutdown_Timer.Enabled = True
            Case Else
                PreventFromShutdown_Timer.Enabled = False
        End Select

    End Sub

    Private Sub PreventFromShutdown_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreventFromShutdown_Timer.Tick

        ' Each tick while busy holds off the automatic power-off during long recordings or
        ' playback.
        AppManager.AutoPowerOff_ResetCounter()


    End Sub

    ''' <summary>
    ''' Automatic refresh on folder changes is on only while the form is visible and active.
    ''' Deactivate turns it off again.
    ''' </summary>
    Private Sub Voice_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        MyFiles.RefreshOnFilelistChange = False
        If Me.Visible Then
            MyFiles.RefreshOnFilelistChange = True
        End If
    End Sub

    Private Sub Voice_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        MyFiles.RefreshOnFilelistChange = False
    End Sub

#Region " RecordTime Result "
    ''' <summary>
    ''' Cancel leaves the settings untouched. OK stores the new time and writes Voice.xml at once.
    ''' </summary>
    Private Sub RecTimeDlg_OnDialogResult(ByVal dlgResult As System.Windows.Forms.DialogResult, ByVal value As Integer) Handles RecTimeDlg.OnDialogResult
        If dlgResult <> DialogResult.OK Then Return

        oSet.RecordTime = value
        Pronto.FormReader.WriteUserData(oSet, "Voice.xml", "")
    End Sub
#End Region

#Region "RecFormat Result "
    ''' <summary>
    ''' Reverses the index built in mi_RecFormat_Click. For stereo, values of 4 and above set Stereo
    ''' = 1 and are reduced by 4; then 0 is WAV and 1 to 3 are MP3 with quality 0 to 2. For example,
    ''' 6 gives Stereo = 1 and value 2, which is MP3 quality 1. A WAV choice keeps the previous
    ''' quality.
    ''' </summary>
    Private Sub RecFormatDlg_OnDialogResult(ByVal dlgResult As System.Windows.Forms.DialogResult, ByVal value As Integer, ByVal isStereo As Boolean) Handles RecFormatDlg.OnDialogResult
        If dlgResult <> DialogResult.OK Then Return

        If isStereo Then
            If value >= 4 Then
                oSet.Stereo = 1
                value -= 4
            Else
                oSet.Stereo = 0
            End If

            Select Case value
                Case 0
                    oSet.stereoEncoding = "WAV"
                Case 1
                    oSet.stereoEncoding = "MP3"
                    oSet.stereoQuality = 0
                Case 2
                    oSet.stereoEncoding = "MP3"
                    oSet.stereoQuality = 1
                Case 3
                    oSet.stereoEncoding = "MP3"
                    oSet.stereoQuality = 2
            End Select
        Else
            Select Case value
                Case 0
                    oSet.Encoding = "WAV"
                Case 1
                    oSet.Encoding = "MP3"
                    oSet.Quality = 0
                Case 2
                    oSet.Encoding = "MP3"
                    oSet.Quality = 1
                Case 3
                    oSet.Encoding = "MP3"
                    oSet.Quality = 2
            End Select
        End If
        Pronto.FormReader.WriteUserData(oSet, "Voice.xml", "")

    End Sub
#End Region



    ''' <summary>
    ''' Wraps the form reader's file list box for the form. It turns marking off, leaves automatic
    ''' refresh to the form and forwards File_Activated to it.
    ''' </summary>
    Private Class clsFiles
#Region " class clsFiles : declarations and constructor "
        Private WithEvents LB_Files As ListBox ' the list 
        Private WithEvents FL_ifc As Pronto.FormReader.clsFileListBox

        Private Sub FL_ifc_File_Activated(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps, ByRef consumed As Boolean) Handles FL_ifc.File_Activated
            RaiseEvent File_Activated(fp, consumed)
        End Sub

        Public Event File_Activated(ByVal fp As Pronto.FormReader.clsFileListBox.clsFileProps, ByRef consumed As Boolean)

        Public Sub New(ByVal FR As Pronto.FormReader, ByVal LB As ListBox)
            LB_Files = LB

            FL_ifc = FR.InitFileListBox(LB)
            FL_ifc.AllowMarking = False

            ' we do refresh Refresh ourself
            FL_ifc.RefreshOnFilelistChange = False
        End Sub
#End Region

        Public Property RefreshOnFilelistChange() As Boolean
            Get
                Return FL_ifc.RefreshOnFilelistChange
            End Get
            Set(ByVal value As Boolean)
                FL_ifc.RefreshOnFilelistChange = value
            End Set
        End Property

        ''' <summary>
        ''' The getter strips one trailing backslash except for the root, and the setter adds one.
        ''' So \A\B and \A\B\ both store \A\B\.
        ''' </summary>
        Public Property Directory() As String
            Get
                Dim sRes As String = FL_ifc.actualpath
                If sRes = "\" Then Return sRes
                If sRes.EndsWith("\") Then
                    sRes = sRes.Substring(0, sRes.Length - 1)
                End If
                Return sRes
            End Get
            Set(ByVal value As String)
                If value.EndsWith("\") Then
                    FL_ifc.actualpath = value
                Else
                    FL_ifc.actualpath = value + "\"
                End If
            End Set
        End Property

        Public ReadOnly Property FileFilter() As Pronto.FormReader.clsFileListBox.FilterSettings
            Get
                Return FL_ifc.FileFilter
            End Get
        End Property


        Public ReadOnly Property FileList() As ListBox
            Get
                Return FL_ifc.GetListBox()
            End Get
        End Property

        ''' <summary>
        ''' TryKeepSelection is passed through, and the second argument is always False here.
        ''' </summary>
        Public Sub RefreshFileList(Optional ByVal TryKeepSelection As Boolean = True)
            FL_ifc.refresh(TryKeepSelection, False)
        End Sub

        Private Function SelectedFileOrFolder() As Pronto.FormReader.clsFileListBox.clsFileProps

            If LB_Files.SelectedItem Is Nothing Then
                Return Nothing
            End If

            Return DirectCast(LB_Files.SelectedItem, Pronto.FormReader.clsFileListBox.clsFileProps)
        End Function


    End Class


End Class
End Namespace
