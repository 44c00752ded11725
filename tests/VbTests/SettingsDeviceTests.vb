Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' 015_Pronto: the main menu's screens on the device and its OS, in the running program: the memory
''' screen (settings > memory) and the battery calibration (settings > calibration > battery),
''' driven by the device stand-in's keys as a user presses them.
''' </summary>
<Collection("Pronto started")>
Public Class SettingsDeviceTests

    Public Sub New(ByVal start As StartFixture)
        BackToMainMenu(start)
    End Sub

    ''' <summary>Clicks a main-menu item as the menu does and waits until the dialog it opens is active.</summary>
    Private Shared Function Open(ByVal item As String) As Form
        OnUi(Function()
                 CType(M(Pronto.Globals.ProntoMenu, item), MenuItem).PerformClick()
                 Return Nothing
             End Function)
        Assert.True(WaitFor(Function() Pronto.FormReader.ActiveForm IsNot Nothing AndAlso Pronto.FormReader.ActiveForm.pF IsNot Pronto.Globals.ProntoMenu AndAlso Focused() IsNot Nothing), item & ": no dialog")
        Return Pronto.FormReader.ActiveForm.pF
    End Function

    ''' <summary>D3 moves on until the control has the focus.</summary>
    Private Shared Sub FocusOn(ByVal c As Control)
        For i As Integer = 1 To 12
            If CBool(OnUi(Function() Focused() Is c)) Then Exit Sub
            ProntoDevice.DeviceKeys.RunLine("D3")
            WaitFor(Function() Focused() Is c, 1)
        Next
        Assert.Same(c, OnUi(Function() Focused()))
    End Sub

    Private Shared Function MB(ByVal text As String) As Double
        Return Double.Parse(text.Substring(0, text.IndexOf("MB")), Pronto.Strings.MyCultureInfo)
    End Function

    ''' <summary>
    ''' Memory (with EditLocalize): the screen lists the machine's processes, this one among them;
    ''' picked in the list, its 32 MB slot is shown as program and DLLs, heap and free space that add
    ''' up to the slot; the usable RAM the screen shows for the note-taker ends with the slot.
    ''' </summary>
    <Fact>
    Public Sub Memory_ListsProcesses_SlotOfPickedOne_UsableRamWithinSlot()
        Dim flag As FieldInfo = GetType(Pronto.Config).GetField("_editlocalize", BindingFlags.Static Or BindingFlags.NonPublic)
        Dim me_ As String = IO.Path.GetFileName(Environment.GetCommandLineArgs()(0)).ToLower
        flag.SetValue(Nothing, True)
        Try
            Dim dlg As Form = Open("MI_Memory")
            Assert.IsType(Of Pronto.RAM)(dlg)
            Dim list As ListBox = CType(M(dlg, "LB_processes"), ListBox)
            Dim names As List(Of String) = CType(OnUi(Function() list.Items.Cast(Of Object).Select(Function(p) p.ToString().ToLower).ToList()), List(Of String))
            Assert.True(names.Count > 1, "no processes listed")
            Dim mine As Integer = names.FindIndex(Function(n) n.StartsWith(me_ & " (0x"))
            Assert.True(mine >= 0, me_ & " is not listed")
            FocusOn(list)
            For i As Integer = 0 To names.Count
                Dim at As Integer = CInt(OnUi(Function() list.SelectedIndex))
                If at = mine Then Exit For
                ProntoDevice.DeviceKeys.RunLine(If(at < mine, "joystick right", "joystick left"))
                WaitFor(Function() list.SelectedIndex <> at, 2)
            Next
            Assert.Equal(mine, OnUi(Function() list.SelectedIndex))
            Dim slot As Double = CDbl(OnUi(Function() MB(CType(M(dlg, "TB_DLLs"), TextBox).Text) + MB(CType(M(dlg, "TB_Heap"), TextBox).Text) +
                                                      MB(CType(M(dlg, "TB_virtual_free"), TextBox).Text) +
                                                      MB(CType(M(dlg, "TB_virtual_free"), TextBox).Text.Split("+"c)(1).Trim())))
            Assert.InRange(slot, 31.97, 32.03)
            Assert.InRange(Pronto.Tools.Memory.FreeRamInKb, 30000, 32768)
            ProntoDevice.DeviceKeys.RunLine("lspace")
            Assert.True(WaitFor(Function() dlg.IsDisposed OrElse Not dlg.Visible), "OK did not close the screen")
        Finally
            flag.SetValue(Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Battery calibration: the device's gauge starts uncalibrated; start calibration runs it to
    ''' "ready for learning", start learning asks for the charger to be pulled, discharges, asks
    ''' for it back, charges and ends "finished"; reopened, the dialog shows the kept result.
    ''' </summary>
    <Fact>
    Public Sub BatteryCalibration_CalibrationAndLearningRunTheirSteps_ResultKept()
        Assert.True(CBool(OnUi(Function() CType(M(Pronto.Globals.ProntoMenu, "MI_CalBat"), MenuItem).Enabled)), "calibrate battery is disabled")
        Dim dlg As Form = Open("MI_CalBat")
        Dim str As Object = M(dlg, "str")
        Dim info As TextBox = CType(M(dlg, "TB_Info"), TextBox)
        ' The dialog follows the device only while it is active: a low-battery warning is closed.
        Dim says = Function(what As String) As Boolean
                       Dim deadline As Date = Date.Now.AddSeconds(20)
                       Do
                           If CStr(OnUi(Function() Shown())) <> "" Then ProntoDevice.DeviceKeys.RunLine("D4")
                           If WaitFor(Function() info.Text = CStr(M(str, what)), 1) Then Return True
                       Loop While Date.Now < deadline
                       Return False
                   End Function
        Try
            Assert.True(says("ReadyForCalibration"), info.Text)
            FocusOn(CType(M(dlg, "BT_StartCal"), Control))
            ProntoDevice.DeviceKeys.RunLine("space")
            Assert.True(says("CalibrationInProgress"), info.Text)
            Assert.True(says("ReadyForLearning"), info.Text)
            FocusOn(CType(M(dlg, "BT_StartAccLearning"), Control))
            ProntoDevice.DeviceKeys.RunLine("space")
            Assert.True(says("RemoveACPower"), info.Text)
            ProntoDevice.DeviceKeys.RunLine("ac off")
            Assert.True(says("LearningStep_1"), info.Text)
            Assert.True(says("AcPowerMissing"), info.Text)
            ProntoDevice.DeviceKeys.RunLine("ac on")
            Assert.True(says("LearningStep_2"), info.Text)
            Assert.True(says("LearningFinished"), info.Text)
            ProntoDevice.DeviceKeys.RunLine("lspace")
            Assert.True(WaitFor(Function() Not dlg.Visible), "OK did not close the dialog")
            Open("MI_CalBat")
            Assert.True(says("LearningFinished"), info.Text)
        Finally
            ProntoDevice.DeviceKeys.RunLine("ac on")
            OnUi(Function()
                     dlg.Hide()
                     Return Nothing
                 End Function)
        End Try
    End Sub
End Class
