' Shows queued status messages one at a time on a single shared form while caller-supplied work
' runs. Each ShowInterruptable or Show call queues a job, and init displays the head job. Its
' Timer waits wait_time, calls fnDoWork, then polls fnIsWorkDone every PollingInterval until it
' reports done. DoExit then runs the callback and either starts the next job or hides the form. A
' positive quiet_time blanks the braille and speech output until Timer_quiet fires, and the Cancel
' button and most keys work only when fnInterruptWork is given.
Namespace StandardDialogs
Partial Public Class StatusBox
#Region "Global Vars references and declarations"
#Region "Public Interface"

    ''' <summary>
    ''' One queued job. ShowInterruptable sets every field except SpeakNow and always sets
    ''' showBrailleBusy to True, so only the SpeakNow default matters here.
    ''' </summary>
    Private Class clsStatusBoxData
        Public BrlMsg As String
        Public SpeechMsg As String
        Public fnDoWork As fnDoWork
        Public fnInterruptWork As fnInterruptWork
        Public fnIsWorkDone As fnStatusBox_WorkDone = Nothing
        Public callback_fn As fnStatusBoxDone = Nothing
        Public wait_time As Integer = 500
        Public quiet_time As Integer = 0
        Public DoWorkCookie As Object = Nothing
        Public PollingInterval As Integer = 500
        Public SpeakNow As Boolean = False
        Public showBrailleBusy As Boolean = False
    End Class

    ''' <summary>
    ''' DoExit sets preoccupied only when jobs remain, and init at once replaces it with
    ''' wait_before_starting_DoWork.
    ''' </summary>
    Private Enum enStatus
        free
        wait_before_starting_DoWork
        regular_testing_IsWorkDone
        preoccupied
    End Enum

    Private Shared SB_DataList As New ArrayList
    ''' <summary>
    ''' Created on first use and reused; when the queue empties, the form is hidden, not discarded.
    ''' </summary>
    Private Shared SB_Object As StatusBox

    Public Delegate Sub fnDoWork(ByVal cookie As Object)
    Public Delegate Sub fnInterruptWork()
    Public Delegate Function fnStatusBox_WorkDone() As Boolean
    Public Delegate Sub fnStatusBoxDone(ByVal DlgResult As DialogResult)

    Public Shared Sub ShowInterruptable(ByVal BrlMsg As String, ByVal SpeechMsg As String, _
            ByVal fnDoWork As fnDoWork, ByVal DoWorkCookie As Object, ByVal fnInterruptWork As fnInterruptWork, _
            Optional ByVal fn_IsWorkDone As fnStatusBox_WorkDone = Nothing, _
            Optional ByVal callback_fn As fnStatusBoxDone = Nothing, _
            Optional ByVal wait_time As Integer = 500, Optional ByVal quiet_time As Integer = 0, _
            Optional ByVal polling_interval As Integer = 500)

        If SB_Object Is Nothing Then
            SB_Object = New StatusBox
        End If

        Dim sbData As New clsStatusBoxData
        With sbData
            .BrlMsg = BrlMsg
            .SpeechMsg = SpeechMsg
            .fnDoWork = fnDoWork
            .fnInterruptWork = fnInterruptWork
            .fnIsWorkDone = fn_IsWorkDone
            .callback_fn = callback_fn
            .wait_time = wait_time
            .quiet_time = quiet_time
            .DoWorkCookie = DoWorkCookie
            .PollingInterval = polling_interval
            .showBrailleBusy = True
        End With
        SB_DataList.Add(sbData)

        ' Only a job arriving at an empty queue starts here; later jobs wait until DoExit reaches
        ' them.
        If SB_DataList.Count = 1 Then
            SB_Object.init(sbData)
        End If
    End Sub

    Public Shared Sub Show(ByVal BrlMsg As String, ByVal SpeechMsg As String, _
            ByVal fnDoWork As fnDoWork, ByVal DoWorkCookie As Object, _
            Optional ByVal fn_IsWorkDone As fnStatusBox_WorkDone = Nothing, _
            Optional ByVal callback_fn As fnStatusBoxDone = Nothing, _
            Optional ByVal wait_time As Integer = 500, Optional ByVal quiet_time As Integer = 0, _
            Optional ByVal polling_interval As Integer = 500)
        ' Passes no fnInterruptWork, so the Cancel button stays hidden and only scroll keys are
        ' passed on.
        ShowInterruptable(BrlMsg, SpeechMsg, fnDoWork, DoWorkCookie, Nothing, fn_IsWorkDone, _
            callback_fn, wait_time, quiet_time, polling_interval)
    End Sub

    Public Shared Sub SetNewMessage(ByVal BrlMsg As String, Optional ByVal SpeechMsg As String = "")
        If Not SB_Object Is Nothing Then
            With SB_Object
                If .FreezeContent Then Exit Sub
                ' And binds tighter than Or. The text is replaced when the braille message
                ' changes, or when a non-empty, different speech message is given; an empty
                ' SpeechMsg keeps the old spoken text.
                If .MyData.BrlMsg <> BrlMsg Or SpeechMsg <> "" And SpeechMsg <> .MyData.SpeechMsg Then
                    .MyData.BrlMsg = BrlMsg
                    If SpeechMsg <> "" And SpeechMsg <> .MyData.SpeechMsg Then
                        .MyData.SpeechMsg = SpeechMsg
                        .MyData.SpeakNow = True
                    End If
                    ' Calling the quiet tick shows the new text at once and ends any quiet period
                    ' early.
                    .Timer_quiet_Tick(Nothing, Nothing)
                End If
            End With
        End If
    End Sub

    Friend Shared Function IsFree() As Boolean
        Return SB_Object Is Nothing OrElse SB_Object.Status = enStatus.free
    End Function

    ''' <summary>
    ''' When False, Timer ticks no longer bring the form to the front.
    ''' </summary>
    Private Shared keepStatusBoxFocused As Boolean = True
    Friend Shared Property KeepFocused() As Boolean
        Get
            Return keepStatusBoxFocused
        End Get
        Set(ByVal Value As Boolean)
            keepStatusBoxFocused = Value
        End Set
    End Property

#End Region

#Region "Private Globals"
    Private WithEvents FormReader As FormReader
    Private MyData As clsStatusBoxData
    Private Status As enStatus
    ''' <summary>
    ''' True until quiet_time elapses; while it is set, braille and speech of the message are
    ''' blanked.
    ''' </summary>
    Private BeQuiet As Boolean
    ''' <summary>
    ''' Cleared by the speech output handler once the speech message is first spoken. Until then,
    ''' Timer_Tick holds back fnDoWork unless quiet_time exceeds wait_time.
    ''' </summary>
    Private FirstTime As Boolean
    ''' <summary>
    ''' Set by scroll keys for one Timer_freezeContent period, so SetNewMessage cannot replace text
    ''' the user is reading.
    ''' </summary>
    Private FreezeContent As Boolean

#End Region

#End Region

#Region "new"

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub

#End Region


    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        Status = enStatus.free
        Btcancel.Text = Strings.Buttons.Cancel
    End Sub

    ''' <summary>
    ''' Resets the per-job state and shows the form. The two-space prefix used with showBrailleBusy
    ''' must match the one in Timer_quiet_Tick.
    ''' </summary>
    Private Sub init(ByVal d As clsStatusBoxData)
        Timer.Enabled = False
        FirstTime = True
        BeQuiet = (d.quiet_time > 0)
        FreezeContent = False
        MyData = d
        If Not BeQuiet Then
            If d.showBrailleBusy Then
                TbMessage.Text = "  " & d.BrlMsg
            Else
                TbMessage.Text = d.BrlMsg
            End If
        Else
            TbMessage.Text = ""
        End If
        TbMessage.showBrailleBusy = d.showBrailleBusy
        Btcancel.Text = Strings.Buttons.Cancel
        If MyData.fnInterruptWork Is Nothing Then
            Btcancel.Enabled = False
            Btcancel.Visible = False
        Else
            Btcancel.Enabled = True
            Btcancel.Visible = True
        End If
        ' Shown before the focus is set: a hidden form's controls can't take the focus.
        MyBase.Show()
        Me.Focus()
        TbMessage.Focus()

        Status = enStatus.wait_before_starting_DoWork
        ' A Windows Forms Timer rejects intervals below 1, so a zero or negative wait_time becomes
        ' 1 ms.
        If d.wait_time > 0 Then
            Timer.Interval = d.wait_time
        Else
            Timer.Interval = 1
        End If
        Timer.Enabled = True

        If BeQuiet Then
            Timer_quiet.Interval = d.quiet_time
            Timer_quiet.Enabled = True
        Else
            Timer_quiet.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Order matters. The timers stop first, so no tick acts on the finished job. The job is
    ''' dequeued and Status set before the callback, so a Show made from the callback into an
    ''' emptied queue starts through init itself. Status is then wait_before_starting_DoWork, and
    ''' neither branch below runs. Callback exceptions are swallowed so the queue keeps moving.
    ''' </summary>
    Private Sub DoExit(ByVal result As DialogResult)
        Timer.Enabled = False
        Timer_quiet.Enabled = False
        Timer_freezeContent.Enabled = False
        SB_DataList.RemoveAt(0)
        If SB_DataList.Count > 0 Then
            Status = enStatus.preoccupied
        Else
            Status = enStatus.free
        End If
        'call callback function ...
        If Not MyData.callback_fn Is Nothing Then
            Try
                MyData.callback_fn(result)
            Catch ex As Exception
            End Try
        End If
        If Status = enStatus.free Then
            Try
                Me.Hide()
            Catch ex As Exception
            End Try
        ElseIf Status = enStatus.preoccupied Then
            Init(SB_DataList(0))
        End If
    End Sub

    ''' <summary>
    ''' Disabled on entry and re-enabled only where another tick is wanted, so ticks for one job
    ''' never overlap.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Timer.Enabled = False
        AutoPowerOff.ResetCounter()
        If keepStatusBoxFocused Then Me.BringToFront()
        Select Case Status
            Case enStatus.wait_before_starting_DoWork
                ' Example with wait_time 500, quiet_time 0 and PollingInterval 500: at 500 ms, if
                ' the speech message has not yet been spoken, fnDoWork waits another 500 ms and
                ' the check repeats. With quiet_time 1000, it would start at 500 ms regardless.
                If FirstTime AndAlso MyData.quiet_time <= MyData.wait_time Then
                Else
                    If Not MyData.fnDoWork Is Nothing Then MyData.fnDoWork(MyData.DoWorkCookie)
                    Status = enStatus.regular_testing_IsWorkDone
                End If
                Timer.Interval = MyData.PollingInterval
                Timer.Enabled = True
            Case enStatus.regular_testing_IsWorkDone
                If Not MyData.fnIsWorkDone Is Nothing Then
                    If MyData.fnIsWorkDone() Then
                        DoExit(DialogResult.OK)
                    Else
                        Timer.Enabled = True
                    End If
                Else
                    ' Without fnIsWorkDone, the box closes with Cancel one PollingInterval after
                    ' fnDoWork ran.
                    DoExit(DialogResult.Cancel)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Also called directly by SetNewMessage with Nothing arguments. Focus is reapplied only when
    ''' the reader is active and the message box already has it.
    ''' </summary>
    Private Sub Timer_quiet_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_quiet.Tick
        Timer_quiet.Enabled = False
        BeQuiet = False
        If MyData.showBrailleBusy Then
            TbMessage.Text = "  " & MyData.BrlMsg
        Else
            TbMessage.Text = MyData.BrlMsg
        End If
        If FormReader.Active AndAlso TbMessage.Focused Then
            Me.Focus()
            TbMessage.Focus()
        End If
    End Sub

    Private Sub Timer_freezeContentTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_freezeContent.Tick
        Timer_freezeContent.Enabled = False
        FreezeContent = False
    End Sub


    ''' <summary>
    ''' Before fnDoWork has run, Cancel closes the box without calling fnInterruptWork. While
    ''' polling, fnInterruptWork is called; if fnIsWorkDone exists, the box stays until it reports
    ''' done and then closes with OK.
    ''' </summary>
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        If Not MyData.fnInterruptWork Is Nothing Then
            Select Case Status
                Case enStatus.wait_before_starting_DoWork
                    DoExit(DialogResult.Cancel)
                Case enStatus.regular_testing_IsWorkDone
                    MyData.fnInterruptWork()
                    If MyData.fnIsWorkDone Is Nothing Then
                        DoExit(DialogResult.Cancel)
                    End If
            End Select
        End If
    End Sub


    Private Sub TbMessage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TbMessage.GotFocus
        TbMessage.SelectAll()
    End Sub

    Friend Sub ON_GlobalKeys(ByVal ie As Keyboard.clsDeviceKeys, ByRef consumed As Boolean)
        ' Every device key is consumed unless a branch below clears consumed and forwards the key
        ' to the active control.
        consumed = True
        If Not MyData.fnInterruptWork Is Nothing Then
            With Keyboard.Commands
                If ie.IsCommand(.Button_Activate) Then
                    If Btcancel.Focused Then
                        BtCancel_Click(Nothing, Nothing)
                    End If
                ElseIf ie.IsCommand(.Button_ActivateCancelButton) Then
                    BtCancel_Click(Nothing, Nothing)
                ElseIf ie.IsCommand(.Scoll_Left) OrElse ie.IsCommand(.Scoll_Right) Then
                    FreezeContent = True
                    ' Disabling then enabling restarts the freeze countdown on each scroll key.
                    Timer_freezeContent.Enabled = False
                    Timer_freezeContent.Enabled = True
                    consumed = False
                    FormReader.ActiveControl.GotDeviceKeyInfo(ie, consumed)
                ElseIf ie.IsCommand(.Dialog_Next) OrElse ie.IsCommand(.Dialog_Prev) Then
                    consumed = False
                    FormReader.ActiveControl.GotDeviceKeyInfo(ie, consumed)
                End If
            End With
        Else
            With Keyboard.Commands
                ' Without an interrupt function, only scrolling reaches the control, and it does
                ' not freeze the content.
                If ie.IsCommand(.Scoll_Left) OrElse ie.IsCommand(.Scoll_Right) Then
                    consumed = False
                    FormReader.ActiveControl.GotDeviceKeyInfo(ie, consumed)
                End If
            End With
        End If
    End Sub

    Friend Sub ON_GlobalPS2Keys(ByVal e As Keyboard.clsPS2Keys)
        ' Handled stays True for every key except those listed, and break codes are never passed
        ' on.
        e.Handled = True
        If Not MyData.fnInterruptWork Is Nothing Then
            If e.IsMakeCode Then
                Select Case e.KeyData
                    Case Keys.Enter
                        If Btcancel.Focused Then
                            BtCancel_Click(Nothing, Nothing)
                        End If
                    Case Keys.Escape
                        BtCancel_Click(Nothing, Nothing)
                    Case Keys.Tab, Keys.Tab + Keys.Shift, Keys.Left, Keys.Right
                        e.Handled = False
                End Select
            End If
        Else
            If e.IsMakeCode Then
                Select Case e.KeyData
                    Case Keys.Left, Keys.Right
                        e.Handled = False
                End Select
            End If
        End If
    End Sub

    Private Sub FormReader_ON_BrailleOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String) Handles FormReader.ON_BrailleOut
        ' The message box is shown without a label, and blank while quiet.
        If C.C Is TbMessage Then
            label = ""
            If BeQuiet Then
                content = ""
            End If
        End If
    End Sub

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, _
       ByRef content As String, ByRef label As String, _
       ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        If C.C Is TbMessage Then
            If BeQuiet Then
                content = ""
                label = ""
            ElseIf FirstTime Or MyData.SpeakNow Then
                content = ""
                label = MyData.SpeechMsg
                FirstTime = False
                MyData.SpeakNow = False
            End If
        End If
    End Sub

End Class
End Namespace
