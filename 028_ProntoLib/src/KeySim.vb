Imports System.Threading

''' <summary>
''' Types a list of braille keystrokes on the connected host in braille display mode: each
''' keystroke (braille key bits) is sent pressed and then released, one every delay milliseconds.
''' </summary>
Public Class KeySim

    ''' <summary>
    ''' Shared single instance, created lazily by Instance; running doubles as the cancel flag and
    ''' the busy flag.
    ''' </summary>
    Private Shared _instance As KeySim
    Private worker As Thread
    Private running As Boolean

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As KeySim
        Get
            If _instance Is Nothing Then _instance = New KeySim
            Return _instance
        End Get
    End Property

    Public ReadOnly Property IsSimulationRunning() As Boolean
        Get
            Return running
        End Get
    End Property

    Public Sub SimulationBegin(ByVal keystrokes() As UInt32, Optional ByVal delay As Integer = 40)
        ' running is set before the thread starts, so a second call made right away is refused.
        ' The keystrokes array is used as given, not copied.
        If running OrElse keystrokes Is Nothing Then Exit Sub
        running = True
        ' Background thread, so an unfinished run does not keep the process alive.
        worker = New Thread(Sub() Run(keystrokes, delay))
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub SimulationStop()
        ' Stopping only clears the flag. The loop notices it at the next keystroke, after
        ' finishing the current press/release pair.
        running = False
    End Sub

    Private Sub Run(ByVal keystrokes() As UInt32, ByVal delay As Integer)
        Try
            Dim keys As New NativeStructures.BDM_BRAILLE_KEYS
            For Each k As UInt32 In keystrokes
                If Not running Then Exit For
                ' The header id is set on each pass, and the same structure is reused for the
                ' press and the release.
                keys.hdr.id = NativeConstants.DRV_EVENT_ID.EVID_BDM_BRAILLE_KEYS
                keys.hdr.time_stamp = Environment.TickCount
                keys.keyData.keyBytes = k
                ' If the press fails, the run stops without sending a release for that key.
                If Not DriverAPI.BrailleDisplayModeLow.SendKeys(keys) Then Exit For
                Thread.Sleep(delay)
                keys.hdr.time_stamp = Environment.TickCount
                ' Zero key bits form the release report. Its send result is not checked.
                keys.keyData.keyBytes = 0
                DriverAPI.BrailleDisplayModeLow.SendKeys(keys)
                Thread.Sleep(delay)
            Next
        Finally
            ' running is cleared here even on an early exit or an exception, so
            ' IsSimulationRunning turns False. Each keystroke takes about 2×delay: 10 keystrokes
            ' at 40 ms take roughly 800 ms.
            running = False
        End Try
    End Sub

End Class
