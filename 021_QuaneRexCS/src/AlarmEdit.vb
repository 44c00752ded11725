' Edits one alarm record in a non-modal form. Show copies the record's fields into the controls.
' OK runs read_lines, which writes back into AlarmData only when every check passes. The outcome
' goes to a caller-supplied callback instead of a modal return value. A failed check opens an
' asynchronous message box, and the error code is kept in MB_type so the box's completion handler
' can focus the control that caused it. A file dialog picks a wav or mp3 sound and plays each
' newly selected file as a preview.
Imports Pronto

Public Class AlarmEdit
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Signature of the completion callback: it receives OK after a successful save or Cancel when
    ''' the user backs out.
    ''' </summary>
    Delegate Sub AlarmEditDone(ByVal DlgResult As System.Windows.Forms.DialogResult)

    ''' <summary>
    ''' These English texts are the values held before the instance is passed to
    ''' FormReader.LocalizeStrings with Timers.xml in MyNew.
    ''' </summary>
    Private Class AlarmEdit_Strings
        Public err_InvalidName As String = "name is missing!"
        Public err_InvalidTime As String = "invalid time!"
        Public err_InvalidDaysOfWeek As String = "mark at least one weekday!"
        Public err_InvalidSoundfile As String = "invalid soundfile!"
        Public err_InvalidVolume As String = "volume must be 0..100!"
    End Class

    Private WithEvents FormReader As FormReader
    Dim str As AlarmEdit_Strings
    ''' <summary>
    ''' Record being edited; read_lines assigns its fields only after all validation succeeds, so a
    ''' rejected edit leaves it untouched.
    ''' </summary>
    Dim AlarmData As clsAlarmData
    Dim callback_fn As AlarmEditDone

    Private WithEvents OpenFile As StandardDialogs.OpenFileDlg

    ''' <summary>
    ''' Must run after InitializeComponent, because it hands BT_OK and BT_Cancel to the FormReader
    ''' and those controls only exist once the designer code has run.
    ''' </summary>
    Private Sub MyNew()
        ' init class
        str = New AlarmEdit_Strings()

        ' init localization
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("Timers.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
            .LocalizeStrings(str, "Timers.xml", "")
        End With

        OpenFile = New StandardDialogs.OpenFileDlg
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' class constructor
        MyNew()
    End Sub

    ''' <summary>
    ''' AlarmData and callback_fn must be set before fill_lines, which reads AlarmData; callback_fn
    ''' may be Nothing, which DoExit tolerates.
    ''' </summary>
    Public Overloads Sub Show(ByVal AlarmData As clsAlarmData, ByVal callback_fn As AlarmEditDone)
        With Me
            .AlarmData = AlarmData
            .callback_fn = callback_fn

            .fill_lines()

            .Show()
            .Focus()
            .CB_Active.Focus()
        End With
    End Sub

    Private Sub fill_lines()
        With AlarmData
            Me.CB_Active.Checked = .Active
            Me.TB_Name.Text = .Name
            Me.TB_Time.Text = Time2HMStr(.mytime)

            ' set bitmask
            Me.CB_Su.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Su) <> 0
            Me.CB_Mo.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Mo) <> 0
            Me.CB_Tu.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Tu) <> 0
            Me.CB_We.Checked = (.daymask And clsAlarmData.enDaysOfWeek.We) <> 0
            Me.CB_Th.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Th) <> 0
            Me.CB_Fr.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Fr) <> 0
            Me.CB_Sa.Checked = (.daymask And clsAlarmData.enDaysOfWeek.Sa) <> 0

            Me.CB_SoundOn.Checked = .SoundOn
            Me.TB_SoundFile.Text = .SoundFile
            Me.TB_Volume.Text = .SoundVolume.ToString()
        End With
    End Sub


    ''' <summary>
    ''' Returns 0 on success or the code of the first failing check, 1 to 5, matching the MB
    ''' constants; checks run in a fixed order, so an empty name hides a bad time.
    ''' </summary>
    Private Function read_lines() As Integer
        ' name is missing
        If TB_Name.Text = "" Then Return 1

        Dim b As Boolean
        ' Str2Time reports parse success through b rather than by throwing.
        Dim new_time As Date = Str2Time(TB_Time.Text, b)
        If b = False Then Return 2

        ' save days of week
        Dim new_daysOfWeek As clsAlarmData.enDaysOfWeek = clsAlarmData.enDaysOfWeek.none
        If Me.CB_Su.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Su
        If Me.CB_Mo.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Mo
        If Me.CB_Tu.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Tu
        If Me.CB_We.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.We
        If Me.CB_Th.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Th
        If Me.CB_Fr.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Fr
        If Me.CB_Sa.Checked = True Then new_daysOfWeek = new_daysOfWeek Or clsAlarmData.enDaysOfWeek.Sa
        ' If no weekday box is checked the mask stays none and the check fails with code 3.
        If new_daysOfWeek = clsAlarmData.enDaysOfWeek.none Then Return 3

        ' Lowercasing makes the extension test case-insensitive, so a file ending in WAV is
        ' accepted like one ending in wav.
        Dim ext As String = Strings.Pathes.get_ext(TB_SoundFile.Text).ToLower()

        ' check sound
        If (Not IO.File.Exists(TB_SoundFile.Text)) OrElse _
            ((ext <> "wav" AndAlso ext <> "mp3")) Then
            Return 4
        End If

        ' check volume 
        Dim new_SoundVolume As Integer
        ' Text that is not an integer or does not fit Int32 throws and is reported with the same
        ' code 5 as a range error; for example "abc" and "150" both return 5, while "100" passes.
        Try
            new_SoundVolume = Convert.ToInt32(TB_Volume.Text)
        Catch ex As Exception
            Return 5
        End Try
        If new_SoundVolume < 0 OrElse new_SoundVolume > 100 Then Return 5

        ' save alarmdata
        With AlarmData
            .Active = Me.CB_Active.Checked
            .Name = Me.TB_Name.Text
            .mytime = new_time

            .daymask = new_daysOfWeek

            .SoundOn = Me.CB_SoundOn.Checked
            .SoundFile = Me.TB_SoundFile.Text
            .SoundVolume = new_SoundVolume
        End With

        Return 0  ' no error
    End Function

    ''' <summary>
    ''' On a non-zero code the form stays open and only the message box appears; the callback is not
    ''' invoked.
    ''' </summary>
    Private Sub DoSaveAndExit()
        Dim ret_val As Integer = read_lines()

        Select Case ret_val
            Case 0
                DoExit(Windows.Forms.DialogResult.OK)

            Case Else
                ShowMB(ret_val)
        End Select
    End Sub

    ''' <summary>
    ''' The callback runs before the form hides; the form is hidden, not closed, so the same
    ''' instance can be shown again.
    ''' </summary>
    Private Sub DoExit(ByVal result As System.Windows.Forms.DialogResult)
        If Not callback_fn Is Nothing Then callback_fn(result)

        Me.Hide()
    End Sub

    ' msg definitions
    Private Class MB
        Public Const InvalidName As Integer = 1
        Public Const InvalidTime As Integer = 2
        Public Const InvalidDaysOfWeek As Integer = 3
        Public Const InvalidSoundFile As Integer = 4
        Public Const InvalidVolume As Integer = 5
    End Class

    ' mbox fields
    Private MB_type As Integer

    Private Sub ShowMB(ByVal type As Integer)
        Dim Msg As String = ""
        Me.MB_type = type

        ' select error message
        Select Case type
            ' A code outside 1 to 5 leaves Msg as an empty string.
            Case MB.InvalidName : Msg = str.err_InvalidName
            Case MB.InvalidTime : Msg = str.err_InvalidTime
            Case MB.InvalidDaysOfWeek : Msg = str.err_InvalidDaysOfWeek
            Case MB.InvalidSoundFile : Msg = str.err_InvalidSoundfile
            Case MB.InvalidVolume : Msg = str.err_InvalidVolume
        End Select

        ' and show error message
        Pronto.StandardDialogs.MsgBox.Show(Msg, _
            StandardDialogs.MsgBox.enButtons.OK, _
            StandardDialogs.MsgBox.enDefaultBt.BtOK, _
            AddressOf Me.MB_done)
    End Sub

    ''' <summary>
    ''' The result is not examined, since the box offers only an OK button.
    ''' </summary>
    Private Sub MB_done(ByVal result As System.Windows.Forms.DialogResult)
        ' focus control that caused the error
        Select Case Me.MB_type
            Case MB.InvalidName : Me.TB_Name.Focus()
            Case MB.InvalidTime : Me.TB_Time.Focus()
            Case MB.InvalidDaysOfWeek : Me.CB_Su.Focus()
            Case MB.InvalidSoundFile : Me.TB_SoundFile.Focus()
            Case MB.InvalidVolume : Me.TB_Volume.Focus()
        End Select
    End Sub

    Private Sub On_FileListSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Static keeps the path across calls, so reselecting the file just previewed does not
        ' replay it; the comparison ignores case.
        Static last_played_file As String = ""  ' full path to soundfile that was last played

        ' play file
        Try
            Dim fp As FormReader.clsFileListBox.clsFileProps = CType(DirectCast(sender, System.Windows.Forms.ListBox).SelectedItem, FormReader.clsFileListBox.clsFileProps)
            ' Folder entries are skipped; any exception in the preview, such as a cast failure, is
            ' caught and ignored.
            If Not fp.isFolder Then
                ' if we don't alreay play the same file
                If Not (fp.fi.FullName.ToLower() = last_played_file.ToLower()) Then

                    ' play file
                    Audio.play_wav_or_mp3(fp.fi.FullName, False)
                    last_played_file = fp.fi.FullName
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With an empty filename it selects the first entry, if any, and returns False; otherwise it
    ''' selects the first entry whose name matches ignoring case and returns True, or returns False
    ''' when none matches or an exception occurs.
    ''' </summary>
    Private Function SelectItem(ByVal FileList As System.Windows.Forms.ListBox, ByVal filename As String) As Boolean
        Try
            If filename = "" Then
                If FileList.Items.Count > 0 Then FileList.SelectedIndex = 0
                Return False
            End If

            Dim fp As FormReader.clsFileListBox.clsFileProps
            For Each fp In FileList.Items
                If fp.name.ToLower() = filename.ToLower() Then
                    FileList.SelectedItem = fp
                    Return True
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoSaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoExit(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' The dialog starts in the Beep folder and lists only wav and mp3 files, then tries to
    ''' preselect the file currently named in TB_SoundFile.
    ''' </summary>
    Private Sub BT_SoundFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SoundFile.Click
        With OpenFile
            .Directory = Strings.Pathes.Beep
            .SetShownButtons(StandardDialogs.OpenFileDlg.enShownButtons.OpenCancel, StandardDialogs.OpenFileDlg.enButton.BtOpen, "")
            .FileFilter.FileSearchPattern = "*.wav,*.mp3"
            .RefreshFileList(True)

            ' select current soundfile
            SelectItem(.FileList, System.IO.Path.GetFileName(TB_SoundFile.Text))

            ' on selection changed play asociated wav
            RemoveHandler .FileList.SelectedIndexChanged, AddressOf On_FileListSelectionChanged
            ' Removing the handler before adding it keeps one subscription even when the button is
            ' clicked repeatedly.
            AddHandler .FileList.SelectedIndexChanged, AddressOf On_FileListSelectionChanged

            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Only the Open button copies the chosen path; the path is not checked here, since read_lines
    ''' validates it when OK is pressed.
    ''' </summary>
    Private Sub OpenFile_done(ByVal result As StandardDialogs.OpenFileDlg.enButton, ByVal fullname As String) Handles OpenFile.done
        Select Case result
            Case StandardDialogs.OpenFileDlg.enButton.BtOpen
                Me.TB_SoundFile.Text = fullname
        End Select
    End Sub


End Class
