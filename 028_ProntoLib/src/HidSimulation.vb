Imports System.Threading

''' <summary>
''' Types keyboard reports (8-byte HID key reports) on the host connected over USB or Bluetooth, one
''' every delay milliseconds, reporting progress and the driver's connection messages.
''' </summary>
Public Class HidSimulation

    ''' <summary>
    ''' All three events are raised on the worker thread, not on the thread that called
    ''' SimulationBegin.
    ''' </summary>
    Public Event OnSimulationDone()
    Public Event OnProgress(ByVal percent As Integer)
    Public Event OnSimulationStatus(ByVal msgID As BrailleDisplayMode.HID_MSG_ID)

    ''' <summary>
    ''' Shared single instance, created on first use by Instance.
    ''' </summary>
    Private Shared _instance As HidSimulation
    Private worker As Thread
    Private cancelled As Boolean

    Private Sub New()
        ' The constructor runs only through Instance, so status messages from ProntoInputEx are
        ' forwarded once, to the single instance.
        AddHandler ProntoInputEx.OnHidSimMessage, AddressOf OnHidSimMessage
    End Sub

    Public Shared ReadOnly Property Instance() As HidSimulation
        Get
            If _instance Is Nothing Then _instance = New HidSimulation
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' The driver's integer message id is cast to HID_MSG_ID with no range check, so unknown ids
    ''' pass through as bare numbers.
    ''' </summary>
    Private Sub OnHidSimMessage(ByVal msgID As Integer)
        RaiseEvent OnSimulationStatus(CType(msgID, BrailleDisplayMode.HID_MSG_ID))
    End Sub

    Public Sub SimulationBegin(ByVal keys As List(Of Byte()), ByVal channel As BrailleDisplayMode.Channels, Optional ByVal delay As Integer = 40)
        ' A call made while a run is still alive is ignored, not queued.
        If worker IsNot Nothing AndAlso worker.IsAlive Then Exit Sub
        cancelled = False
        ' The key list is copied so that later changes to the caller's list do not affect the run.
        ' The byte arrays inside the list are still shared with the caller.
        worker = New Thread(Sub() Run(New List(Of Byte())(keys), channel, delay))
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub SimulationCancel()
        ' Cancel only sets a flag, which the loop checks before each report. The run therefore
        ' stops within about one delay, and OnSimulationDone is still raised.
        cancelled = True
    End Sub

    Private Sub Run(ByVal keys As List(Of Byte()), ByVal channel As BrailleDisplayMode.Channels, ByVal delay As Integer)
        Dim packet As New NativeStructures.HID_KEY_PACKET
        ' One 8-byte report buffer is reused for every key.
        packet.keyData.report = New Byte(7) {}
        If channel = BrailleDisplayMode.Channels.USB Then
            packet.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_USB_HID_SIM_KEY
        Else
            packet.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_BT_HID_SIM_KEY
        End If
        For i As Integer = 0 To keys.Count - 1
            If cancelled Then Exit For
            Array.Clear(packet.keyData.report, 0, 8)
            ' Short entries are zero-padded because the buffer was cleared first, and long entries
            ' are cut to 8 bytes. For example, a 3-byte entry fills bytes 0 to 2, and bytes 3 to 7
            ' stay 0.
            Array.Copy(keys(i), packet.keyData.report, Math.Min(8, keys(i).Length))
            packet.hdr.time_stamp = Environment.TickCount
            ' A failed send ends the run early; the remaining keys are skipped.
            If Not DriverAPI.BrailleDisplayModeLow.SendKeys(packet) Then Exit For
            ' Long arithmetic keeps (i+1)*100 from overflowing. For 3 keys the reports are 33, 66
            ' and 100.
            RaiseEvent OnProgress(CInt((i + 1) * 100L \ keys.Count))
            Thread.Sleep(delay)
        Next
        ' Raised in every outcome: all keys sent, cancelled, or stopped by a failed send.
        RaiseEvent OnSimulationDone()
    End Sub

End Class
