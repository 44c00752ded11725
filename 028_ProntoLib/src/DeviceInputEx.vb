' Turns three sources of device notifications into events raised on this window's thread: driver
' events from a DeviceInput, WM_DEVICECHANGE port messages, and shell file-change notifications
' registered in the constructor. Driver events arrive on DeviceInput's worker thread, are queued
' under a lock and announced by a posted message, and WndProc dequeues one per message.
' Storage-card insertion is reported only when the driver event and the file-system notification
' agree, tracked by a counter that both paths update. USB sticks are reported from the file
' notification alone.
Imports System
Imports System.Collections.Generic
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic

Friend Class DeviceInputEx
 Inherits MessageWindow

#Region "Constants"

    ''' <summary>
    ''' Posted once per queued event, so each one handled in WndProc matches exactly one Dequeue.
    ''' </summary>
    Private Const UM_EVENT_AVAILABLE As Int32 = &H8001
#End Region

#Region "Property variables"
    Private WithEvents inp As DeviceInput = New DeviceInput
Private disposed As Boolean = False
Private evt_queue As Queue(Of DeviceEvent) = New Queue(Of DeviceEvent)
    ''' <summary>
    ''' Counts how many of the two card sources (driver event, file-system notification) currently
    ''' report the card inserted; kept within 0 to 2 so repeated notices from one source cannot
    ''' stand in for the other.
    ''' </summary>
    Private sd_counter As Int32 = 0
    ''' <summary>
    ''' Last inserted state reported through OnMediaChanged, so the event fires only on a change.
    ''' </summary>
    Private cardInserted As Boolean = False
#End Region

#Region "Events"
    Public Event OnDeviceEvent(ByVal DevEvent As DeviceEvent)
    Public Event OnPortChange(ByVal Arrival As Boolean, ByVal PortName As String)
    Public Shared Event OnMediaChanged(ByVal Path As String, ByVal Inserted As Boolean)
#End Region

#Region "Private functions"
    ''' <summary>
    ''' Example: starting at 0, a driver insert gives 1 with no event, and the matching file notice
    ''' gives 2 and raises inserted. On removal, the first notice from either source drops it to 1
    ''' and raises removed, and the second only lowers it to 0.
    ''' </summary>
    Private Sub OnCardChanged(ByVal inserted As Boolean, ByVal fileSys As Boolean)
        If (Not fileSys) Then
            If (inserted) Then
                If sd_counter < 2 Then sd_counter += 1
            Else
                If sd_counter > 0 Then sd_counter -= 1
            End If
        Else
            If (inserted) Then
              If (sd_counter < 2) Then sd_counter += 1
            Else
              If (Not inserted AndAlso sd_counter > 0) Then sd_counter -= 1
            End If
        End If

        If (Not cardInserted AndAlso sd_counter = 2) Then
            cardInserted = True
            RaiseEvent OnMediaChanged(StorageCardDirectory, True)
        ElseIf (cardInserted AndAlso sd_counter < 2) Then
            cardInserted = False
            RaiseEvent OnMediaChanged(StorageCardDirectory, False)
        End If
    End Sub
#End Region

#Region "Base class overrides"
    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        Select Case (m.Msg)
            Case UM_EVENT_AVAILABLE
                Dim evt As DeviceEvent = Nothing
                SyncLock evt_queue
                    evt = evt_queue.Dequeue
                End SyncLock
                If (Not evt Is Nothing) Then
                    ' Card events are kept out of OnDeviceEvent and fed into the counter instead.
                    If (evt.Id = DRV_EVENT_ID.EVID_EXTERNAL_CARD) Then
                        ' gestisco internamente perche' non c e modo di distinguere da programma se SD CARD montata
                        OnCardChanged(CType(evt.Data, EXTERNAL_CARD_EVENT_DATA).Inserted, False)
                    Else
                        RaiseEvent OnDeviceEvent(evt)
                    End If
                End If
            Case WM_DEVICECHANGE
                Dim wParam As Integer = CType(m.WParam, System.IntPtr).ToInt32
                Dim lParam As Integer = CType(m.LParam, System.IntPtr).ToInt32
                Select Case (wParam)
                    Case DBT_DEVICEARRIVAL, DBT_DEVICEREMOVECOMPLETE
                        Try
                            ' Offset 4 is the device type field of the DEV_BROADCAST_HDR that
                            ' LParam points to.
                            Dim dbv_type As Integer = Marshal.ReadInt32(m.LParam, 4)
                            Select Case (dbv_type)
                                Case DBT_DEVTYP_PORT
                                    ' In DEV_BROADCAST_PORT the name follows three 32-bit fields,
                                    ' hence 12 bytes past the start.
                                    Dim name_ptr As New IntPtr(m.LParam.ToInt64 + 12&)
                                    Dim port_name As String = Marshal.PtrToStringUni(name_ptr)
                                    If (wParam = DBT_DEVICEARRIVAL) Then
                                        RaiseEvent OnPortChange(True, port_name)
                                    Else
                                        RaiseEvent OnPortChange(False, port_name)
                                    End If
                            End Select
                        Catch ex As Exception
                        End Try
                    Case &H8001, &H8003
                        ' niente
                End Select
            ' Handles the file-change notifications from the registration in the constructor;
            ' LParam points to a FILECHANGENOTIFY that is freed in the Finally whatever happens.
            Case &H8101
                ' introdotto per intercettare l'inserimento della scheda di memoria
                If (m.LParam <> IntPtr.Zero) Then
                    Try

                        ' Matches Stick followed by any digits anywhere in the name, so paths such
                        ' as Stick or Stick2 count. These are reported at once, bypassing the
                        ' counter.
                        Dim rgxStick As New Regex("Stick[0-9]*")
                        Dim fc As FILECHANGENOTIFY = CType(Marshal.PtrToStructure(m.LParam, GetType(FILECHANGENOTIFY)), FILECHANGENOTIFY)
                        ' Bit &H8 is treated as an arrival and &H4 below as a removal. The path in
                        ' dwItem1 gets a leading backslash before it is compared
                        ' case-insensitively with StorageCardDirectory.
                        If ((fc.fci.wEventId And &H8) = &H8) Then
                            Dim ptr_new_path As New IntPtr(fc.fci.dwItem1)
                            Dim new_path As String = Marshal.PtrToStringUni(ptr_new_path)
                            Dim new_full_path As String = "\" & new_path

                            If (String.Compare(new_full_path, StorageCardDirectory, True) = 0) Then
                                ' e' la SD
                                OnCardChanged(True, True)
                            Else
                                ' controlla se e' uno stick USB
                                Dim m1 As Match = rgxStick.Match(new_path)
                                ' Se e' uno dei dispositivi, solleva direttamente l'evento perche' non abbiamo altri modi per
                                ' rispondere in tempo all'inserimento
                                If (m1.Success) Then
                                    RaiseEvent OnMediaChanged(new_full_path, True)
                                End If
                            End If
                        ElseIf ((fc.fci.wEventId And &H4) = &H4) Then
                            ' Take the structure again and cast it. Then get the
                            ' pointer in the structure and convert.
                            Dim ptr_del_path As New IntPtr(fc.fci.dwItem1)
                            Dim del_path As String = Marshal.PtrToStringUni(ptr_del_path)
                            Dim del_full_path As String = "\" & del_path

                            If (String.Compare(del_full_path, StorageCardDirectory, True) = 0) Then
                                ' e' la SD
                                OnCardChanged(False, True)
                            Else
                                ' controlla se e' uno stick USB
                                Dim m1 As Match = rgxStick.Match(del_path)
                                ' Se e' uno dei dispositivi, solleva direttamente l'evento perche' non abbiamo altri modi per
                                ' rispondere in tempo alla rimozione
                                If (m1.Success) Then
                                    RaiseEvent OnMediaChanged(del_full_path, False)
                                End If
                            End If
                        ElseIf ((fc.fci.wEventId And &H1000) = &H1000) Then

                        ElseIf ((fc.fci.wEventId And &H2000) = &H2000) Then

                        End If
                    Catch ex As Exception
                    Finally
                        ' Free the notification handle.
                        ' If this is not done a resource leak will occur.
                        SHChangeNotifyFree(m.LParam)
                    End Try
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
#End Region

#Region "Event handlers"
    Private Sub inp_OnDeviceEvent(ByVal DevEvent As DeviceEvent) Handles inp.OnDeviceEvent
        ' In termini di tempo di risposta e' piu' veloce postare un messaggio in coda
        ' che lanciare direttamente Invoke
        Static f As Microsoft.WindowsCE.Forms.Message
        ' f is Static and reused across calls; only HWnd and Msg are set, and the event itself
        ' travels through the queue.
        f.HWnd = Hwnd
        f.Msg = UM_EVENT_AVAILABLE
        ' Enqueue runs on DeviceInput's thread and Dequeue on the window thread, hence the lock on
        ' both sides.
        SyncLock evt_queue
            evt_queue.Enqueue(DevEvent)
        End SyncLock
        ' PostMessage returns without waiting, so the input thread goes straight back to reading.
        PostMessage(f)
    End Sub
#End Region

#Region "Constructor/destructor"
    Public Sub New()
        ' registra notifiche USB e card
        Dim pNotificationEntry As New SHCHANGENOTIFYENTRY()

        ' Watch events in the root directory.
        pNotificationEntry.dwEventMask = &H8 Or &H4 Or &H1000 Or &H2000
        ' Watch recursively.
        pNotificationEntry.fRecursive = 1
        ' Watch the root of the device
        pNotificationEntry.pszWatchDir = "\"

        ' Register for SHChangeNotify.
        Dim hNotify As Int32
        hNotify = SHChangeNotifyRegister(Hwnd, pNotificationEntry)

        If (hNotify <> 1) Then
            ' qualcosa e' andato male
        End If

        ' initialize
        If (IO.Directory.Exists(StorageCardDirectory)) Then
            cardInserted = True
            sd_counter = 2
        Else
            cardInserted = False
            sd_counter = 0
        End If
    End Sub

    ''' <summary>
    ''' Shadows hides rather than overrides the base Dispose, so this runs only when called through
    ''' a DeviceInputEx reference. The input thread is stopped first, so nothing more is posted to
    ''' the window before it is destroyed.
    ''' </summary>
    Public Shadows Sub Dispose()
        If (Not disposed) Then
            ' libera
            inp.Dispose()
            ' disregistra
            SHChangeNotifyDeregister(Hwnd)
            MyBase.Dispose()
            disposed = True
        End If
    End Sub
#End Region

End Class
