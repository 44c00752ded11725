' Receives driver events on a dedicated thread and republishes them as OnDeviceEvent. The
' constructor allocates a 256-byte buffer, creates a readable message queue, registers it with
' DriverAPI and starts InputProc. InputProc blocks on the queue and builds a DeviceEvent from each
' message, and Dispose reverses these steps.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Friend Class DeviceInput

#Region "Property variables"
    Private thInput As System.Threading.Thread = Nothing
    Private hmsq_queue_read As IntPtr
    Private pto_event_ptr As IntPtr
    Private inp_th_running As Boolean = True
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised on the input thread, so handlers have to move their work to another thread
    ''' themselves.
    ''' </summary>
    Friend Event OnDeviceEvent(ByVal DevEvent As DeviceEvent)
#End Region

#Region "Private functions"
    Private Sub InputProc()
        ' leggi eventi e solleva l'evento relativo
        Dim dwSize As Integer
        Do While (inp_th_running)
          If ReadMsgQueue(
              hmsq_queue_read, _
              pto_event_ptr, _
              256, _
              dwSize, _
              -1, _
              0 _
          ) Then
            ' The one buffer is overwritten by every read, so the event is built from it before
            ' the loop reads again.
            Dim evt As DeviceEvent = DeviceEvent.FromIntPtr(pto_event_ptr)
            If (Not evt Is Nothing) Then
              RaiseEvent OnDeviceEvent(evt)
            End If
          Else
            ' Failed reads land here, including those after Dispose closes the queue; the loop
            ' then exits once it sees the cleared flag.
            System.Threading.Thread.Sleep(10)
          End If
        Loop
    End Sub
#End Region

#Region "Constructor/destructor"
    Public Sub New()
        ' alloca spazio per le strutture dati
        pto_event_ptr = Marshal.AllocHGlobal(256)
        ' crea la message queue
        Dim msq_options As New MSGQUEUEOPTIONS
        msq_options.dwSize = Marshal.SizeOf(msq_options)
        msq_options.dwFlags = 0&
        msq_options.dwMaxMessages = 32
        ' Matches the 256-byte buffer passed to ReadMsgQueue.
        msq_options.cbMaxMessage = 256
        msq_options.bReadAccess = True
        hmsq_queue_read = CreateMsgQueue(vbNullString, msq_options)
        If hmsq_queue_read = System.IntPtr.Zero Then
            Throw New Exception("Could not create message queue")
        End If
        ' registra ausiliario
        DriverAPI.RegisterIO(hmsq_queue_read, DriverAPI.REGISTER_ID.DEVICE_INPUT)
        ' avvia thread lettura input
        thInput = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf InputProc))
        thInput.IsBackground = True
        thInput.Priority = Threading.ThreadPriority.Highest
        thInput.Start()
    End Sub

    Private Disposed As Boolean = False
    Public Sub Dispose()
        ' Closing the queue after clearing the flag wakes the reader blocked with an infinite
        ' timeout, so it can leave the loop. The buffer is freed only after the join or abort,
        ' when the thread no longer reads into it.
        If (Not Disposed) Then
            ' deregistra ausiliario
            DriverAPI.UnregisterIO()
            ' esci dal loop
            inp_th_running = False
            ' libera sincrone bloccanti
            CloseMsgQueue(hmsq_queue_read)
            ' aspetta la terminazione del thread
            If (Not thInput.Join(1000)) Then
                thInput.Abort()
            End If
            ' dealloca
            Marshal.FreeHGlobal(pto_event_ptr)
            hmsq_queue_read = IntPtr.Zero
            Disposed = True
        End If
    End Sub
#End Region

End Class
