' Turns raw device input from ProntoLib events (braille keys, display keys, joystick, system keys,
' sensor, volume knob and PS/2 keyboard) into clsDeviceKeys and clsPS2Keys objects and hands them
' to a fixed chain of consumers. Device events are merged into shared bit fields, and AddToList
' queues a full snapshot of them. timer1 drains that queue into NoteTakerKeys, whose intermediate
' and released events come back through key_input.add. key_input.add counts quick repeats, can
' hold back chords made only of system keys, and dispatches through send_new_iedata2. PS/2 keys
' take their own path from pronto_keys_OnKeyboard through send_new_PS2data to send_new_PS2data2.
' init must run before any event arrives, because it creates settings, the queue, the timers and
' the handler wiring that every path depends on.
Imports Pronto.BrailleCoding
Imports Pronto.Braille
Imports System.Text
Imports ProntoLib
Imports ProLib = ProntoLib.Keyboard


Public Class Keyboard

    ''' <summary>
    ''' Raised before any filtering. A handler that sets EatKey to True ends the call at once, so
    ''' debounce state is not updated and On_PS2Key_Postprocess is not raised.
    ''' </summary>
    Public Shared Event On_PS2Key_Preprocess(ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)
    ''' <summary>
    ''' Raised at the end of each pronto_keys_OnKeyboard call that was not cut short earlier.
    ''' ProntoKeyData is Nothing when the key was dropped as a bounce duplicate, because no
    ''' clsPS2Keys is built on that path.
    ''' </summary>
    Public Shared Event On_PS2Key_Postprocess(ByVal ProntoKeyData As clsPS2Keys, ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)


    ''' <summary>
    ''' The setter also switches the ProntoLib keyboard: Disabled while in braille mode and disPC
    ''' otherwise. pronto_keys_OnFnKey toggles this property, and init sets it to False so the
    ''' keyboard starts in disPC mode.
    ''' </summary>
    Friend Shared Property QwertKbd_inBrlMode() As Boolean
        Get
            Return _QwertKbd_inBrlMode
        End Get
        Set(ByVal Value As Boolean)
            _QwertKbd_inBrlMode = Value
            If Value Then
                ProntoLib.Keyboard.Mode = ProntoLib.Keyboard.KeyboardMode.Disabled
            Else
                ProntoLib.Keyboard.Mode = ProntoLib.Keyboard.KeyboardMode.disPC
            End If
        End Set
    End Property
    Private Shared _QwertKbd_inBrlMode As Boolean = False
    Private Shared FnIsPressed As Boolean = False

    ''' <summary>
    ''' When True, pronto_keys_OnKeyboard returns at once without raising either event and leaves
    ''' EatKey as the caller passed it.
    ''' </summary>
    Friend Shared Ignore_OnKeyboard As Boolean = False   'Needed for RemoteSR Client

    ''' <summary>
    ''' Localized command table loaded by InitAbstractionTables into Commands under the section name
    ''' "Commands".
    ''' </summary>
    Private Shared KeyboardAbstraction_Filename As String = "KeyboardAbstraction.xml"

    Friend Shared settings As KeyboardSettings
    ''' <summary>
    ''' The order of steps matters. settings must be read first because SetKeyboardLayout,
    ''' key_input.init and the autorepeat setup all read it. The queue and timer1 must exist before
    ''' handlers can call AddToList. Commands stays Nothing until InitAbstractionTables runs at the
    ''' end.
    ''' </summary>
    Friend Shared Sub init()
        'Setup keyboard settings from XML or defaults
        settings = New KeyboardSettings
        ' Values stored in Pronto.xml overwrite the field defaults that KeyboardSettings.New has
        ' already applied.
        FormReader.ReadUserData(settings, "Pronto.xml", "")

        'Limit settings
        If Config.OneHandMode_Enable = False Then
            ' Forces one-hand mode off whenever the configuration disables it, whatever the saved
            ' setting says.
            settings.OneHandMode = False
        End If

        'Set Layout from setting file
        Keyboard.SetKeyboardLayout(settings.Layout)

        For Each kl As KeyboardLayout In ProntoLib.Keyboard.Layouts
            If kl.Name.ToLower = settings.Layout.ToLower Then
                ProntoLib.Keyboard.Layouts.CurrentLayout = kl
                Exit For
            End If
        Next

        ' Must run before ConvertToBaseKey or ConvertToShiftedKey is called, because both loop
        ' over MyShiftedKeys.
        Init_MyShiftedKeys()

        ' Creates device_keys (the NoteTakerKeys that timer1_Tick feeds) plus the retain and
        ' keystroke timers. It reads settings.keytime_long, so settings must already be loaded.
        key_input.init()

        ' From here on, each device event goes first to BrailleDisplayMode.keys inside the handler
        ' and reaches the queue only if that call returns False.
        AddHandler ProntoLib.ProntoInputEx.OnBrailleKeys, AddressOf pronto_keys_OnBrailleKeys
        AddHandler ProntoLib.ProntoInputEx.OnDisplayKeys, AddressOf pronto_keys_OnDisplayKeys
        AddHandler ProntoLib.ProntoInputEx.OnJoystick, AddressOf pronto_keys_OnJoystick
        AddHandler ProntoLib.ProntoInputEx.OnKey, AddressOf pronto_keys_OnSysKey
        AddHandler ProntoLib.ProntoInputEx.OnSensor, AddressOf pronto_keys_OnSensor
        AddHandler ProntoLib.ProntoInputEx.OnPotentiometer, AddressOf OnPotentiometer
        AddHandler ProntoLib.ProntoInputEx.OnKeyboard, AddressOf pronto_keys_OnKeyboard
        AddHandler ProntoLib.ProntoInputEx.OnFnKey, AddressOf pronto_keys_OnFnKey
        AddHandler ProntoLib.ProntoInputEx.OnInputChanged, AddressOf pronto_keys_OnInputChanged


        'Start timer for main polling of KeysCollections
        lst = New ArrayList
        ' Polls lst every 50 ms. It starts enabled so that, with no active form, timer1_Tick can
        ' keep watching for release events. AddToList re-enables it after it has been switched
        ' off.
        timer1 = New Timer
        timer1.Interval = 50
        timer1.Enabled = True

        'Set Keyboard Mask for Suspend
        Try
            ' Any exception from the suspend-mask calls is swallowed so initialization carries on.
            ProntoLib2.ProntoInputEx.WriteSKeyMask(127)
            ProntoLib2.ProntoInputEx.WriteSKeyWakeupMask(127)
        Catch ex As Exception

        End Try

        ' Assigning through the property runs its setter, which puts the ProntoLib keyboard into
        ' disPC mode.
        QwertKbd_inBrlMode = False


        'Setup Autorepeat
        Try
            ' Settings values are in milliseconds for the delay and repeats per second for the
            ' rate. Any exception from the library setters is ignored.
            ProLib.AutorepeatInitialDelay = settings.AutoRepeatDelay
            ProLib.AutorepeatRate = settings.AutoRepeatRate
        Catch ex As Exception

        End Try

        'Init Joystic Autorepeat Timer
        AR_Joystic_Timer = New Timer
        ' Stays off until pronto_keys_OnJoystick arms it for a held direction.
        AR_Joystic_Timer.Enabled = False

        InitAbstractionTables()

    End Sub


    ''' <summary>
    ''' Compares names case-insensitively and takes the first match. When no layout matches, it
    ''' returns False and leaves CurrentLayout unchanged; for example, "german" selects a layout
    ''' named "German".
    ''' </summary>
    Friend Shared Function SetKeyboardLayout(ByVal name As String) As Boolean
        For Each kl As KeyboardLayout In ProntoLib.Keyboard.Layouts
            If kl.Name.ToLower = name.ToLower Then
                ProntoLib.Keyboard.Layouts.CurrentLayout = kl
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Clears lastkey and reinitializes NoteTakerKeys, so the first key after resume never counts
    ''' as a repeat of a key pressed before suspend.
    ''' </summary>
    Friend Shared Sub init_after_suspend()
        key_input.init_after_suspend()
    End Sub

    ''' <summary>
    ''' Reflects the lock that KeyboardLock toggles with the S23 chord.
    ''' </summary>
    Friend Shared Function IsLocked() As Boolean
        Return key_input.KeyboardLocked
    End Function

    ''' <summary>
    ''' Injected device keystrokes are always queued and sent one per KeystrokeTimer tick, never
    ''' directly.
    ''' </summary>
    Friend Shared Sub SendKeystroke(ByVal ie_data As clsDeviceKeys)
        key_input.SendKeystroke(ie_data)
    End Sub

    Friend Shared Sub SendKeystroke(ByVal e As clsPS2Keys)
        key_input.SendKeystroke(e)
    End Sub

    ''' <summary>
    ''' Lets BrailleDisplayMode see the raw key count. Nothing is queued here whether or not the
    ''' event is consumed.
    ''' </summary>
    Friend Shared Sub pronto_keys_OnInputChanged(ByVal KeyCnt As Integer, ByVal timeStamp As Long)
        Static lastVal As Integer = 0
        If BrailleDisplayMode.keys.OnInputChanged(KeyCnt, timeStamp) Then
            'Key is consumed
        Else
            lastVal = KeyCnt
        End If
    End Sub

    ''' <summary>
    ''' Keys can hold internal braille keys, or, when bit &amp;H10000 is set, keys rerouted by
    ''' pronto_keys_OnSysKey. The two sources are kept in separate static slots and ORed, so holding
    ''' dots 1+2 (3) while the system path reports &amp;H100 yields &amp;H103. An unchanged combined
    ''' value returns early, so the queue gets one entry per real change.
    ''' </summary>
    Friend Shared Sub pronto_keys_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        If BrailleDisplayMode.keys.OnKeys(ProntoLib.BrailleDisplayMode.KeyTypes.BrailleKeys, Keys, TimeStamp) Then
            'Key is consumed
        Else
            ' OneHand.OnBrailleKeys may strip bits &H3FF from Keys (passed ByRef) while it
            ' collects a two-part chord. The code below then continues with whatever bits remain.
            If settings.OneHandMode Then
                If OneHand.OnBrailleKeys(Keys, TimeStamp, SysKeys) Then Exit Sub
            End If

            Static Braillekey_Ext As Integer = 0
            Static Braillekey_Int As Integer = 0
            Static OldKeys As Integer = 0
            If Keys And &H10000 Then Braillekey_Ext = Keys And &HFFFF Else Braillekey_Int = Keys
            Keys = Braillekey_Int Or Braillekey_Ext

            If Keys = OldKeys Then Exit Sub
            OldKeys = Keys

            ' Bits 0-7 are the dots. Bits 8-9 are multiplied by 64 and land in bits 14-15 (&H100
            ' becomes &H4000 and &H200 becomes &H8000), because bits 8-13 of BrailleKeys belong to
            ' the display keys.
            Dim BrlKeys As Integer = Keys And &HFF
            Dim xKeys As Integer = Keys And &H300
            xKeys *= 64

            ' Mode 1 leaves the dot bits as they came. Mode 2 remaps them through ToMode2 before
            ' they are stored.
            Select Case settings.BrlKbdMode
                Case 1
                    'Braille Input 6-dot
                Case 2
                    'Braille Input 8-dot
                    ToMode2(BrlKeys)
            End Select

            'Reset Braillekeys
            BrailleKeys = BrailleKeys And &HFFFF3F00
            'Add keys
            BrailleKeys = BrailleKeys Or BrlKeys Or xKeys
            ' Type 0 entries are delivered to NoteTakerKeys.OnBrailleKeyChange together with the
            ' current SensorValue.
            AddToList(0, TimeStamp)
        End If
    End Sub

    ''' <summary>
    ''' Moves each input bit to a new position: 1→64, 2→1, 4→2, 8→128, 16→8, 32→16, 64→4, 128→32.
    ''' For example, fingers = 3 (bits 1 and 2) becomes 64 Or 1 = 65. The result replaces the ByRef
    ''' argument.
    ''' </summary>
    Private Shared Sub ToMode2(ByRef fingers As Integer)
        Dim ret As Integer = 0

        'Set Braille Cell
        If fingers And 1 Then
            ret = ret Or 64
        End If
        If fingers And 2 Then
            ret = ret Or 1
        End If
        If fingers And 4 Then
            ret = ret Or 2
        End If
        If fingers And 8 Then
            ret = ret Or 128
        End If
        If fingers And 16 Then
            ret = ret Or 8
        End If
        If fingers And 32 Then
            ret = ret Or 16
        End If
        If fingers And 64 Then
            ret = ret Or 4
        End If
        If fingers And 128 Then
            ret = ret Or 32
        End If

        fingers = ret
    End Sub

    ''' <summary>
    ''' Display keys are shifted into bits 8-13 of BrailleKeys. For example, Keys = 5 becomes
    ''' &amp;H500, and the mask &amp;HFFFFC0FF first clears any display keys stored earlier. The
    ''' braille dots and extra bits are kept.
    ''' </summary>
    Private Shared Sub pronto_keys_OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        If BrailleDisplayMode.keys.OnKeys(ProntoLib.BrailleDisplayMode.KeyTypes.DisplayKeys, Keys, TimeStamp) Then
            'Key is consumed
        Else
            Dim DispKeys As Integer = Keys * 256

            'Reset current Displaykeys
            BrailleKeys = BrailleKeys And &HFFFFC0FF
            'Add keys
            BrailleKeys = BrailleKeys Or DispKeys
            AddToList(0, TimeStamp)
        End If
    End Sub


    ''' <summary>
    ''' Only the low five bits of Dir are used. Dir = 0 means every direction is released, so the
    ''' repeat timer stops.
    ''' </summary>
    Friend Shared Sub pronto_keys_OnJoystick(ByVal Dir As Integer, ByVal TimeStamp As Long)
        Dir = Dir And &H1F
        If BrailleDisplayMode.keys.OnKeys(ProntoLib.BrailleDisplayMode.KeyTypes.Joystick, Dir, TimeStamp) Then
            'Key is consumed
        Else
            Direction = Dir
            AddToList(1, TimeStamp)

            If Dir = 0 Then AR_Joystic_Timer.Enabled = False ' Aufhören: Wenn Dir=0 bedeutet das, dass alle Richtungsknöpfe losgelassen wurden

            ' Repeating starts only when autorepeat is on, a direction is held and the rate is
            ' nonzero. The rate is later a divisor in the timer tick. The first repeat waits
            ' AutoRepeatDelay ms.
            If settings.AutoRepeat And Dir <> 0 And settings.AutoRepeatRate <> 0 Then
                AR_Joystic_Direction = Dir
                AR_Joystic_Timestamp = TimeStamp
                With AR_Joystic_Timer : .Interval = settings.AutoRepeatDelay : .Enabled = True : End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' Direction and timestamp the repeat timer replays. The timestamp is advanced by the timer
    ''' itself, not by the device.
    ''' </summary>
    Shared AR_Joystic_Direction As Integer
    Shared AR_Joystic_Timestamp As Long
    Private Shared WithEvents AR_Joystic_Timer As Timer

    ''' <summary>
    ''' Each tick moves the synthetic timestamp forward by the interval that just elapsed, then sets
    ''' the interval to 1000 \ AutoRepeatRate. With a delay of 1000 and a rate of 4, the first
    ''' repeat is stamped +1000 and later ones +250 each. It queues a release and then a press one
    ''' tick later, so NoteTakerKeys sees a fresh key each time. Exceptions are swallowed.
    ''' </summary>
    Private Shared Sub AR_Joystic_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles AR_Joystic_Timer.Tick
        Try
            AR_Joystic_Timestamp += AR_Joystic_Timer.Interval
            AR_Joystic_Timer.Interval = 1000 \ settings.AutoRepeatRate
            Direction = 0
            AddToList(1, AR_Joystic_Timestamp)
            Direction = AR_Joystic_Direction
            AddToList(1, AR_Joystic_Timestamp + 1)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Two system-key bits are rerouted as extra braille keys. Bit &amp;H20 is tested on its own,
    ''' while &amp;H40 counts only when it is the sole bit set. For example, SystemKeys = &amp;H21
    ''' gives ISK = &amp;H100 and leaves &amp;H01 as the system value.
    ''' </summary>
    Friend Shared Sub pronto_keys_OnSysKey(ByVal SystemKeys As Integer, ByVal TimeStamp As Long)
        If BrailleDisplayMode.keys.OnSystemKeys(SystemKeys, TimeStamp) Then
            'Key is consumed
        Else
            Static SyskeysStandard As Integer = 0
            '////////////////////////////////////////

            Static old_syskeys1 As Integer = 0

            'evtl. testbasierte Keys:
            Dim ISK As Integer = 0
            If SystemKeys And &H20 Then
                ISK = ISK Or &H100 'S1.1
                SystemKeys = SystemKeys And &HFFFFFFDF
            End If
            If SystemKeys = &H40 Then
                ISK = ISK Or &H200 'S1.3
                SystemKeys = SystemKeys And &HFFFFFFBF
            End If
            '///////////////////////////////////////

            If ISK <> SyskeysStandard Then
                pronto_keys_OnBrailleKeys(ISK Or &H10000, TimeStamp)
                SyskeysStandard = ISK
            End If

            ' The remaining system-key value is de-duplicated against the previous call, so a
            ' repeated value neither resets the suspend timer nor gets queued.
            If SystemKeys = old_syskeys1 Then Exit Sub
            old_syskeys1 = SystemKeys

            'Reset SuspendRequest Timer
            Suspend.Reset_SuspendRequestTimer()

            SysKeys = SystemKeys
            AddToList(2, TimeStamp)
        End If
    End Sub

    ''' <summary>
    ''' The sensor value travels in type 0 entries together with the current BrailleKeys, so a
    ''' sensor change is delivered through the same OnBrailleKeyChange path.
    ''' </summary>
    Private Shared Sub pronto_keys_OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)
        If BrailleDisplayMode.keys.OnKeys(ProntoLib.BrailleDisplayMode.KeyTypes.Sensor, CInt(Sensor), TimeStamp) Then
            'Key is consumed
        Else
            SensorValue = Sensor
            AddToList(0, TimeStamp)
        End If
    End Sub

    ''' <summary>
    ''' Maps the potentiometer directly to master volume. This event is not offered to
    ''' BrailleDisplayMode and is never queued.
    ''' </summary>
    Private Shared Sub OnPotentiometer(ByVal value As Integer)
        Audio.Mixer.MasterVolume = value
    End Sub

    ''' <summary>
    ''' Turns one keyboard event into a clsPS2Keys, tracking modifier state itself in static flags,
    ''' and decides through EatKey whether the system still sees the key.
    ''' </summary>
    Private Shared Sub pronto_keys_OnKeyboard(ByVal VirtualKey As Integer, ByVal KeyType As Integer, ByVal Character As Char, ByRef EatKey As Boolean)
        '///////////////////////
        'RemoteSR Client:
        'No Action on OnKeyboard
        If Ignore_OnKeyboard Then Exit Sub

        RaiseEvent On_PS2Key_Preprocess(VirtualKey, KeyType, Character, EatKey)
        If EatKey = True Then Exit Sub

        'Ignore Fn+b
        If FnIsPressed And Character = "b" Then
            EatKey = True
            Exit Sub
        End If

        Static curr_RCtrl_state As Boolean = False
        Static curr_LWin_state As Boolean = False
        Static curr_Ralt_state As Boolean = False
        Static curr_Shift_state As Boolean = False
        Static curr_RWin_state As Boolean = False
        Static curr_CapsLock_state As Boolean = False

        Dim KeyData As clsPS2Keys = Nothing
        ' Bit 0 of KeyType clear means a press (make code). Set means a release.
        Dim IsMakecode As Boolean = (KeyType And 1) = 0

        Static LastVirtKey As Integer = 0
        Static LastKeyType As Integer = 0
        Static LastTime As Integer = 0

        'evtl. Doppelter Key wegen Tastenprellen
        If VirtualKey = LastVirtKey AndAlso KeyType = LastKeyType _
            AndAlso IsMakecode = True AndAlso Environment.TickCount - LastTime < 100 Then
            EatKey = True
        Else
            Dim KeyCode As Keys = VirtualKey

            'Speichern des aktuellen Status der Zustaende
            'wenn es sich um einen modifier handelt
            Select Case CType(VirtualKey, Keys)
                Case Keys.Menu
                    curr_Ralt_state = IsMakecode
                Case Keys.ControlKey
                    curr_RCtrl_state = IsMakecode
                Case Keys.ShiftKey
                    curr_Shift_state = IsMakecode
                Case Keys.LWin
                    curr_LWin_state = IsMakecode
                Case Keys.RWin
                    curr_RWin_state = IsMakecode
                Case Keys.CapsLock, Keys.Capital
                    curr_CapsLock_state = IsMakecode
            End Select

            'Test, dass alle Modifier je einzeln erfasst werden
            If curr_RCtrl_state Then
                KeyCode = KeyCode Or Keys.Control
            End If
            If curr_Shift_state Then
                KeyCode = KeyCode Or Keys.Shift
            End If
            If curr_Ralt_state Then
                KeyCode = KeyCode Or Keys.Alt
            End If

            KeyData = New clsPS2Keys(IsMakecode, KeyCode, Character, curr_LWin_state, curr_RWin_state, curr_CapsLock_state)
            ' The clsPS2Keys constructor sets IsAutoRepeat. Enter never repeats. A repeat that is
            ' not allowed is not sent on, and because ForwardToWinControl is False it also ends up
            ' eaten in the last branch below.
            Dim is_AutoRepeat As Boolean = settings.AutoRepeat
            If KeyData.KeyCode = Keys.Enter Then is_AutoRepeat = False
            If KeyData.IsAutoRepeat And Not is_AutoRepeat Then
                KeyData.ForwardToWinControl = False
            Else
                key_input.send_new_PS2data(KeyData)
            End If

            'System key combinations are not passed on
            If KeyCode = (Keys.Control Or Keys.Alt Or Keys.Back) Then
                EatKey = True
            ElseIf KeyCode = (Keys.Control Or Keys.Escape) Then
                EatKey = True
            ElseIf KeyCode = (Keys.Alt Or Keys.Tab) Then
                EatKey = True
            ElseIf KeyCode = (Keys.Alt Or Keys.Escape) Then
                EatKey = True
            ElseIf (KeyCode And Keys.Alt) <> 0 And (KeyCode And Keys.Control) = 0 And KeyCode <> (Keys.Menu Or Keys.Alt) Then
                EatKey = True
            Else
                EatKey = Not KeyData.ForwardToWinControl
            End If
        End If

        'Speichern der zuletzt angezeigten virt. Taste
        LastVirtKey = VirtualKey
        LastKeyType = KeyType
        LastTime = Environment.TickCount

        RaiseEvent On_PS2Key_Postprocess(KeyData, VirtualKey, KeyType, Character, EatKey)
    End Sub


    ''' <summary>
    ''' Scan code 0 reports Fn itself (flag 1 press, flag 0 release), and the stored state feeds the
    ''' Fn+b filter in pronto_keys_OnKeyboard. Scan code 50 with flag bit 0 set toggles the
    ''' braille/QWERTY keyboard mode and announces the new mode.
    ''' </summary>
    Private Shared Sub pronto_keys_OnFnKey(ByVal ScanCode As Integer, ByVal Flags As Integer, ByVal TimeStamp As Long)
        If ScanCode = 0 And Flags = 1 Then
            FnIsPressed = True
        ElseIf ScanCode = 0 And Flags = 0 Then
            FnIsPressed = False
        ElseIf ScanCode = 50 AndAlso (Flags And 1) = 1 Then
            QwertKbd_inBrlMode = Not QwertKbd_inBrlMode

            'Braille-Kbd-Mode und Qwertz-Kbd-Mode umschalten
            If QwertKbd_inBrlMode Then
                Audio.SpeakerSystem.speak(Strings.General.Msg_KeyboardBrailleMode, Nothing, False)
            Else
                Audio.SpeakerSystem.speak(Strings.General.Msg_KeyboardQwertMode, Nothing, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Stores a snapshot of all four shared values at this moment, so each entry carries the
    ''' complete device state, not only the part that changed. The busy flag stays set until
    ''' timer1_Tick empties the queue.
    ''' </summary>
    Private Shared Sub AddToList(ByVal evtType As Integer, ByVal TimeStamp As Long)
        lst.Add(New clsLstData(evtType, BrailleKeys, SensorValue, Direction, SysKeys, TimeStamp))
        timer1.Enabled = True
        busy.ProntoInputTimer = True
    End Sub

    ''' <summary>
    ''' One queued input event. evtType 0, 1 or 2 selects which NoteTakerKeys method receives it in
    ''' timer1_Tick.
    ''' </summary>
    Private Class clsLstData
        Public TimeStamp As Long
        Public Sub New(ByVal evtType As Integer, ByVal BrailleKeys As Integer, ByVal SensorValue As Integer, ByVal Direction As Integer, ByVal SysKeys As Integer, ByVal TimeStamp As Long)
            Dim ret As New DateTime

            With Me
                .evtType = evtType
                .BK = BrailleKeys
                .SV = SensorValue
                .Dir = Direction
                .SK = SysKeys
                .TimeStamp = TimeStamp
            End With
        End Sub
        Public evtType As Integer
        Public BK As Integer
        Public SV As Integer
        Public Dir As Integer
        Public SK As Integer
    End Class
    ''' <summary>
    ''' FIFO shared by AddToList (producer) and timer1_Tick (consumer).
    ''' </summary>
    Private Shared lst As ArrayList
    Private Shared WithEvents timer1 As Timer
    ''' <summary>
    ''' BrailleKeys bits 0-7 hold the dots, bits 8-13 the display keys and bits 14-15 the two extra
    ''' keys.
    ''' </summary>
    Private Shared BrailleKeys As Integer
    Private Shared SensorValue As Integer
    Private Shared Direction As Integer
    Private Shared SysKeys As Integer
    ''' <summary>
    ''' The static flag keeps a tick from running again while an earlier one is still dispatching.
    ''' </summary>
    Private Shared Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        Static flag_isrunning As Boolean = False
        Static last_counted_lst_index As Integer = 0
        If flag_isrunning Then Exit Sub
        flag_isrunning = True

        ' With no active form the queue is kept, not drained. Only entries added since the last
        ' look are examined, and only the newest of them. A foreground-window check is requested
        ' when that newest entry is a full release.
        If FormReader.ActiveForm Is Nothing Then
            'Da keine Activeform wird weder NTKeys zugewiesen noch Braillezeile angesteuert.

            Dim ShowModeDialog As Boolean = False
            If lst.Count > last_counted_lst_index Then
                'Check for ShowDialog
                Dim q As clsLstData
                q = lst.Item(lst.Count - 1)
                Dim i As Integer
                ' i ends up 1 only for a type 0 entry with BK = 0. It is then ANDed with 1 when SV
                ' is 0, so the first branch needs both braille keys and sensor to be zero.
                If q.evtType = 0 AndAlso q.BK = 0 Then
                    i = 1
                Else
                    i = 0
                End If
                If (i And If(q.SV = 0, 1, 0)) Then
                    ShowModeDialog = True
                ElseIf q.evtType = 1 AndAlso q.Dir = 0 Then
                    ShowModeDialog = True
                ElseIf q.evtType = 2 AndAlso q.SK = 0 Then
                    ShowModeDialog = True
                End If
            End If

            'Check ID if Last Key was a centre Key release
            If ShowModeDialog Then
                If Config.CheckForegroundWindow Then
                    FormReader.CheckForegroundWindow()
                End If
            End If

            last_counted_lst_index = lst.Count
            flag_isrunning = False
            Exit Sub
        Else
            ' With a form present the timer stops while the whole queue is dispatched. Entries
            ' that handlers add during dispatch are picked up by the same loop.
            timer1.Enabled = False
        End If

        While lst.Count > 0
            Dim itm As clsLstData
            itm = lst.Item(0)

            Select Case itm.evtType
                Case 0
                    key_input.device_keys.OnBrailleKeyChange(itm.BK, itm.SV, itm.TimeStamp)

                Case 1
                    key_input.device_keys.OnJoyKeyChange(itm.Dir, itm.TimeStamp)

                Case 2
                    key_input.device_keys.OnSysKeyChange(itm.SK, itm.TimeStamp)
            End Select
            lst.RemoveAt(0)
        End While

        ' Re-enabled only if entries remain. Otherwise the busy flag is cleared, and AddToList
        ' switches the timer back on for the next event.
        If lst.Count > 0 Then timer1.Enabled = True Else busy.ProntoInputTimer = False
        last_counted_lst_index = lst.Count
        flag_isrunning = False

    End Sub

    'Umstellung auf MyShiftedKeys
    Private Shared MyShiftedKeys As ArrayList

    ''' <summary>
    ''' Each entry is two characters, the shifted character first and the unshifted base key second.
    ''' Layouts not listed here leave the list empty, so both conversion functions then return False
    ''' for every character. The layout comes from Config.KeyboardLayout, not from settings.Layout.
    ''' </summary>
    Private Shared Sub Init_MyShiftedKeys()

        MyShiftedKeys = New ArrayList

        With MyShiftedKeys
            Select Case Config.KeyboardLayout
                Case "German"
                    'You have to read this not as "Shiftkey + |baskey" but for example for
                    '"*+" from right to left in this way: "+*" you have "+" as basic key and
                    'the original output of the input is "*" this is very important for the
                    'method which calls this list
                    .Add("*+")
                    .Add("'#")
                    .Add("_-")
                    .Add(":.")
                    .Add(";,")
                    .Add("><")
                    .Add("°^")
                    .Add("!1")
                    .Add("""2")
                    .Add("§3")
                    .Add("$4")
                    .Add("%5")
                    .Add("&6")
                    .Add("/7")
                    .Add("(8")
                    .Add(")9")
                    .Add("=0")
                    .Add("?ß")
                Case "US", "United Kingdom"
                    'For more pronto-strokes this "shiftKey + baskey" list must be overflown
                    .Add(":;")
                    .Add("""'")
                    .Add(">.")
                    .Add("<,")
                    .Add("?/")
                    .Add("{[")
                    .Add("}]")
                    .Add("!1")
                    .Add("@2")
                    .Add("#3")
                    .Add("$4")
                    .Add("%5")
                    .Add("^6")
                    .Add("&7")
                    .Add("*8")
                    .Add("(9")
                    .Add(")0")
                    .Add("_-")
                    .Add("+=")
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Returns the first match by linear scan. With the German list, "*" gives "+" and True. A
    ''' character not in the list is returned unchanged with False.
    ''' </summary>
    Friend Shared Function ConvertToBaseKey(ByVal ShiftedKey As Char, ByRef BaseKey As Char) As Boolean
        For Each comb As String In MyShiftedKeys
            If comb.Chars(0) = ShiftedKey Then
                BaseKey = comb.Chars(1)
                Return True
            End If
        Next

        BaseKey = ShiftedKey
        Return False
    End Function

    ''' <summary>
    ''' Reverse lookup on the second character. With the German list, "7" gives "/" and True. Any
    ''' other character comes back unchanged with False.
    ''' </summary>
    Friend Shared Function ConvertToShiftedKey(ByVal BaseKey As Char, ByRef ShiftedKey As Char) As Boolean
        For Each comb As String In MyShiftedKeys
            If comb.Chars(1) = BaseKey Then
                ShiftedKey = comb.Chars(0)
                Return True
            End If
        Next

        ShiftedKey = BaseKey
        Return False
    End Function


    '++++++++++++++++++
    'Abstraction Tables
    Public Shared Commands As clsCommands

    ''' <summary>
    ''' Defaults from clsCommands are always created first. The localized file then overrides them,
    ''' except in screenreader style when the file does not exist and EditLocalize is off.
    ''' </summary>
    Private Shared Sub InitAbstractionTables()
        Commands = New clsCommands
        If Not Config.UI_Style = Config.enUI_Style.screenreader Or (System.IO.File.Exists(Strings.Pathes.Localize(-1) & "\" & KeyboardAbstraction_Filename) Or Config.EditLocalize) Then
            FormReader.LocalizeStrings_Shared(Commands, KeyboardAbstraction_Filename, "Commands", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each field lists alternative shortcuts separated by commas. A device entry matches
    ''' clsDeviceKeys.DeviceKeyString or its "Bs" variant: "B9" marks the L key, "0" the R key, then
    ''' the dots, "D" display keys, "W" joystick, "S" system keys and "P" followed by the
    ''' routing-key count. Quoted entries match clsPS2Keys.PS2KeyString, with s, c, a or w suffixes
    ''' for the modifiers.
    ''' </summary>
    Public Class clsCommands
        Public Help As String = "B926,B9026,'f1'"

        Public Scoll_Left As String = "D2"
        Public Scoll_Right As String = "D5"

        'Pronto menu navigation
        Public Menu_Open As String = "B935,B9035"
        Public Menu_Close As String = "B35,B935,B9035,B78,B978,B9078,D4"
        ''' <summary>
        ''' For example, "B93" matches the L key plus dot 3, "D1" display key 1, "W1" joystick up
        ''' and "'up'" the PS/2 Up arrow.
        ''' </summary>
        Public Menu_Prev As String = "B3,B93,B903,D1,W1,'up'"
        Public Menu_Next As String = "B6,B96,B906,D3,W3,'down'"
        Public Menu_MoveToParent As String = "B1,B91,B901,D13,W2,'left'"
        Public Menu_OpenChild As String = "B4,B94,B904,D46,W4,'right'"
        Public Menu_ActivateItem As String = "B9,B90,D6,W5,P1,'return'"
        Public Menu_First As String = "B91237,B901237,'home','home'c"
        Public Menu_Last As String = "B94568,B904568,'end','end'c"

        'Dialog Controls navigation
        Public Dialog_Prev As String = "B913,B9013,D13,W1,B3,B93,B903,D1,'tab's,'up'"
        Public Dialog_Next As String = "B946,B9046,D46,W3,B6,B96,B906,D3,'tab','down'"

        'Button
        Public Button_Activate As String = "B9,B0,B90,D6,W5,P1,'return','space'"
        Public Button_ActivateDefaultButton As String = "B9,B90,D6,W5,'return'"
        Public Button_ActivateCancelButton As String = "B978,B9078,D4,'escape'"

        'CheckBox
        Public CheckBox_Toggle As String = "B0,B901,B91,B1,B904,B94,B4,W2,W4,P1,'left','right','space'"
        Public CheckBox_Check As String = ""
        Public CheckBox_Uncheck As String = ""

        'ListBox
        Public List_Prev As String = "B1,B91,B901,D1,W2,'left'"
        Public List_Next As String = "B4,B94,B904,D3,W4,'right'"
        Public List_First As String = "B91237,B901237,'home','home'c"
        Public List_Last As String = "B94568,B904568,'end','end'c"

        'Trees
        Public Tree_Prev As String = "B93,B903,W1,D1,'up'"
        Public Tree_Next As String = "B96,B906,W3,D3,'down'"
        Public Tree_First As String = "B91237,B901237,'home','home'c"
        Public Tree_Last As String = "B94568,B904568,'end','end'c"
        Public Tree_MoveToParent As String = "B91,B901,W2,D4,'left','back'"
        Public Tree_OpenChild As String = "B94,B904,W4,'right'"
        Public Tree_ActivateItem As String = "B9,B90,W5,D6,P1,'return'"
        Public Tree_ToggleMarkingOfItem As String = "B0,B936,'space'"
        Public Tree_ClearMarkings As String = "B978,B9078,D4,'escape'"
        Public Tree_MarkPrev As String = "'up's"
        Public Tree_MarkNext As String = "'down's"
        Public Tree_MarkToFirst As String = "'home's,'home'sc"
        Public Tree_MarkToLast As String = "'end's,'end'sc"

        'Clipboard
        Public CopyToClipboard As String = "B9148,B90148,'c'c"
        Public PasteFromClipboard As String = "B912368,B9012368,'v'c"

        'TextControls navigation
        Public Char_Prev As String = "B91,B901,W2,'left'"
        Public Char_Next As String = "B94,B904,W4,'right'"
        Public Char_Current As String = "B914,B9014"
        Public Word_Prev As String = "B92,B902,'left'c"
        Public Word_Next As String = "B95,B905,'right'c"
        Public Word_Current As String = "B925,B9025"
        Public SpeakWholeText As String = "B9123456,B90123456"

        'Text delete
        Public Del_CharPrev As String = "B917,B9017"
        Public Del_CharCurrent As String = "B9147,B90147,B947,B9047"
        Public Del_WordLeft As String = "B927,B9027"
        Public Del_WordRight As String = "B957,B9057"
        Public Del_WordCurrent As String = "B9257,B90257"
        Public Del_MarkedBlock As String = "B97,B907"

        Public Delete As String = "'delete'"

        Public TextBox_BeginningOfText As String = "B9123,B90123,D12,'home'"
        Public TextBox_EndOfText As String = "B9456,B90456,D23,'end'"
        Public TextBox_DelToBeginning As String = "B91237,B901237"

        Public Review_BrlCode As String = ""
        Public BackSpace As String = "Bs17,'back'"
        Public BackSpace_B7 As String = "B7"
        Public CarriageReturn As String = "Bs458,'return'"
        Public CarriageReturn_B8 As String = "B8"
        ''' <summary>
        ''' Routing entries combine groups in DeviceKeyString order: "B7P1" is dot 7 held together
        ''' with exactly one routing key.
        ''' </summary>
        Public RoutingButtonDelete As String = "B7P1,B97P1,B907P1"
        Public TextBox_LinePrev As String = "W1,D1,'up'"
        Public TextBox_LineNext As String = "W3,D3,'down'"

        ''' <summary>
        ''' "Bs" entries match both the L and L+R forms, because IsCommand rewrites "B90" and "B9"
        ''' to "Bs" before comparing.
        ''' </summary>
        Public TextBox_LineLeft As String = "Bs12"
        Public TextBox_LineRight As String = "Bs45"

        Public MsgBox_Exit As String = "B9,B0,B90,B978,B9078,D4,D5,D6,W5,P1,'escape','return','space'"
        Public MsgBox_Navigate As String = "D2,D5,D12,D23"


        Public SpkSettingUp As String = "B4,Bs4,W4,D3"
        Public SpkSettingDown As String = "B1,Bs1,W2,D1"

        Public AbortSpeechOutput As String = "D16"

   End Class 'clsCommands 


#Region "Settings"
    '++++++++++++++++++++++

    'Deklarationsreihenfolge = Reihenfolge der Default-Overviews im dialog
    Friend Class KeyboardSettings
        'Pronto keys settings
        Public keytime_long As Integer = 450
        ''' <summary>
        ''' Milliseconds for IsPressedVeryLong. Holding S4 this long gets through while the keyboard
        ''' is locked.
        ''' </summary>
        Public keytime_verylong As Integer = 1000

        'Intern Keyboard navigation settings
        Public BrlKbdMode As Integer = 1 '6 or 8 dot modus
        Public B7_IsBackspace As Boolean = True
        Public B8_IsCarriageReturn As Boolean = True

        Public SpeedInput As Boolean = True
        Public OneHandMode As Boolean = False

        'Keyboard Echo settings
        Public CapsLockBeep As Boolean = True
        Public KeyboardEcho As Integer = 3 'Old Style
        Public DeleteEcho As Integer = 0 'new Style Delete-Echo

        'AutoRepeat settings
        Public AutoRepeat As Boolean = False
        ''' <summary>
        ''' Delay in ms before joystick or keyboard autorepeat starts. AutoRepeatRate is in repeats
        ''' per second, so the default 4 gives 250 ms steps.
        ''' </summary>
        Public AutoRepeatDelay As Integer = 1000
        Public AutoRepeatRate As Integer = 4

        'Keyboard layout
        Public Layout As String = Config.KeyboardLayout

        'Autokeyboard
        Public Autoscroll As Boolean = False
        ''' <summary>
        ''' Milliseconds between fake scroll keys. SpeedUp and SlowDown keep it within 500 to 10000.
        ''' </summary>
        Public AutoscrollInterval As Integer = 2000

        ''' <summary>
        ''' Runs before FormReader.ReadUserData, so saved values still override these conversational
        ''' defaults.
        ''' </summary>
        Public Sub New()
            'If Conversational mode default settings
            If Config.UI_Style = Config.enUI_Style.conversational Then
                B7_IsBackspace = True
                B8_IsCarriageReturn = True
                SpeedInput = False
            End If
        End Sub
    End Class


    '+++++++++++++++++++++++++++++++++++++++
#End Region

#Region "Key input"
    '++++++++++++++

    Private Class key_input


        Friend Shared WithEvents device_keys As NoteTakerKeys
        ''' <summary>
        ''' Assigned to intermediate events in dev_keys_intermediate.
        ''' </summary>
        Private Shared last_sender As Object
        Private Shared lastkey As Keyboard.clsDeviceKeys
        ''' <summary>
        ''' Retain_timer's starting interval is replaced by keytime_long on the first call to add.
        ''' </summary>
        Public Shared Sub init()
            lastkey = Nothing
            device_keys = New NoteTakerKeys
            device_keys.init()

            Retain_timer = New Timer
            Retain_timer.Interval = settings.keytime_long + 1
            Retain_timer.Enabled = False

            KeystrokeTimer = New Timer
            KeystrokeTimer.Interval = 10
            KeystrokeTimer.Enabled = False

            'External Keys
            AddHandler clsExtBrlKeys.On_ExternalKeys, AddressOf ext_keys_keysReleased
        End Sub
        ''' <summary>
        ''' Only repeat tracking and NoteTakerKeys are reset. A held system chord, queued keystrokes
        ''' and the lock state carry over across suspend.
        ''' </summary>
        Public Shared Sub init_after_suspend()
            lastkey = Nothing
            device_keys.init()
        End Sub

        Private Shared retained_Skey As Keyboard.clsDeviceKeys = Nothing

        Friend Shared KeyboardLocked As Boolean = False

        Private Shared WaitingKeystrokes As New ArrayList


        ''' <summary>
        ''' A key equal to the previous one and starting within keytime_long ms of it gets multi =
        ''' previous + 1. With 450 ms, D2 at 1000 then 1300 gives multi 1, and another at 1700 gives
        ''' 2, because each is measured from the one before.
        ''' </summary>
        Public Shared Sub add(ByVal ie As clsDeviceKeys)
            If Not lastkey Is Nothing Then
                If ie.is_similar(lastkey) Then
                    If ie.start_time - lastkey.start_time <= settings.keytime_long Then
                        ie.multi = lastkey.multi + 1
                    Else
                        ie.multi = 0
                    End If
                Else
                    ie.multi = 0
                End If
            Else
                ie.multi = 0
            End If
            lastkey = ie

            Retain_timer.Interval = settings.keytime_long
            Retain_timer.Enabled = False
            ' While a system-only chord is held, a repeat of the previous key replaces it and
            ' restarts the wait, so only the latest, higher-count version is sent. Any other key
            ' first sends the held chord, then goes on.
            If Not retained_Skey Is Nothing Then
                If ie.multi > 0 Then
                    retained_Skey = ie
                    Retain_timer.Enabled = True
                    Exit Sub
                Else
                    send_new_iedata(retained_Skey)
                    retained_Skey = Nothing
                End If
            End If

            ' A chord made only of system keys is held back for keytime_long ms so that a
            ' following repeat can raise its count before anything acts on it.
            If ie.system_keys_only Then
                'Nur System-Keys, warten ob es sich um Braille zeichen handelt
                retained_Skey = ie
                Retain_timer.Enabled = True
            Else
                send_new_iedata(ie)
            End If
        End Sub

        Private Shared Flag_Suppress_S1_Key As Boolean = False

        Private Shared WithEvents Retain_timer As Timer
        ''' <summary>
        ''' Without an active form the timer stays enabled and retries on the next interval, so the
        ''' held chord is not lost.
        ''' </summary>
        Private Shared Sub Retain_timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Retain_timer.Tick
            If FormReader.ActiveForm Is Nothing Then Exit Sub

            Retain_timer.Enabled = False

            If Not retained_Skey Is Nothing Then
                send_new_iedata(retained_Skey)
                retained_Skey = Nothing
            End If
        End Sub

        Friend Shared Sub SendKeystroke(ByVal ie_data As clsDeviceKeys)
            WaitingKeystrokes.Add(ie_data)
            KeystrokeTimer.Enabled = True
        End Sub
        Friend Shared Sub SendKeystroke(ByVal e As clsPS2Keys)
            send_new_PS2data(e)
        End Sub

        ''' <summary>
        ''' Sending directly while keystrokes are still queued would overtake them, so in that case
        ''' the new item joins the end of the queue.
        ''' </summary>
        Private Shared Sub send_new_iedata(ByVal ie_data As clsDeviceKeys)
            If WaitingKeystrokes.Count = 0 Then
                'fast, empty buffer, directly execute current item
                send_new_iedata2(ie_data)
            Else
                'in the immediate past a previous item was timer-sent, wait for the next tick
                'the next tick ensures that prev keystroke action has now terminated with the performing of specific app activity
                'ensures also that the present buffer item is inserted in the end of the buffer
                WaitingKeystrokes.Add(ie_data)
                KeystrokeTimer.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' An item stays in the static list until send_new_PS2data2 returns for it. A call made
        ''' during that processing therefore finds two items and leaves its own item for the outer
        ''' loop to send next, in order.
        ''' </summary>
        Friend Shared Sub send_new_PS2data(ByVal e As clsPS2Keys)
            Static PS2data_list As ArrayList = New ArrayList
            PS2data_list.Add(e)

            If PS2data_list.Count < 2 Then
                While PS2data_list.Count > 0
                    Dim itm As clsPS2Keys = PS2data_list.Item(0)
                    itm.Handled = False
                    send_new_PS2data2(itm)
                    PS2data_list.RemoveAt(0)
                End While
            Else
                'Delay for processing Ctrl+Shift+(Left|Right)
                'It will be send with the next key.
            End If
        End Sub

        Private Shared WithEvents KeystrokeTimer As Timer
        ''' <summary>
        ''' Sends at most one queued item every 10 ms, giving each keystroke's action a tick to
        ''' finish first, and stops once the queue is empty.
        ''' </summary>
        Private Shared Sub ON_KeystrokeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeystrokeTimer.Tick
            If WaitingKeystrokes.Count > 0 Then
                Dim keystroke As Object = WaitingKeystrokes.Item(0)
                WaitingKeystrokes.RemoveAt(0)

                If TypeOf keystroke Is clsDeviceKeys Then
                    send_new_iedata2(keystroke)
                ElseIf TypeOf keystroke Is clsPS2Keys Then
                    send_new_PS2data2(keystroke)
                End If
            End If
            If WaitingKeystrokes.Count <= 0 Then
                KeystrokeTimer.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' The first consumer that sets consumed ends the chain. The order is the lock check,
        ''' BrailleDisplayMode, GFunctions, audio kill, abort check, GFunctions2, Autoscroll,
        ''' StatusBox, unobtrusive message, AppManager and finally FormReader.ProntoKeyInfo.
        ''' </summary>
        Friend Shared Sub send_new_iedata2(ByVal ie_data As clsDeviceKeys)
            Dim consumed As Boolean = False

            ' After Fn+F1..F8 in send_new_PS2data2, the matching S1 device events are dropped:
            ' intermediate ones silently, and the first final one also clears the flag.
            If ie_data.device_keys = NT_keys.FNa And Flag_Suppress_S1_Key Then
                If ie_data.IsIntermed Then
                    Exit Sub
                Else
                    Flag_Suppress_S1_Key = False
                    Exit Sub
                End If

            End If

            If KeyboardLock(ie_data) Then Exit Sub

            'reset Autopoweroff LastInputTime (every activity will reset the dialog)
            AutoPowerOff.ResetCounter()

            'Conversational mode functions:
            If Config.UI_Style = Config.enUI_Style.conversational Then
                ' In conversational style a lone dot 7 or dot 8 gets the L key added, so it
                ' matches the L-key shortcut variants rather than being read as a plain dot.
                If settings.B7_IsBackspace AndAlso ie_data.device_keys = NT_keys.dot7 Then
                    ie_data.device_keys = ie_data.device_keys Or NT_keys.L
                ElseIf settings.B8_IsCarriageReturn AndAlso ie_data.device_keys = NT_keys.dot8 Then
                    ie_data.device_keys = ie_data.device_keys Or NT_keys.L
                End If
            End If

            If BrailleDisplayMode.keys.gotKeyData(ie_data) Then Exit Sub

            'Giga functions:
            Globals.ProntoMenu.GFunctions(ie_data, consumed)
            If consumed Then Exit Sub


            'Abort speech and sound output ....
            Audio.Manager.kill(Audio.enPriority.NORMAL, False)

            ' Speech and sound are already stopped one line above, so this shortcut is simply
            ' consumed without reaching any consumer after it.
            If ie_data.IsCommand(Keyboard.Commands.AbortSpeechOutput) Then
                consumed = True
            Else
                'ALT speech:
                Globals.ProntoMenu.GFunctions2(ie_data, consumed)
                If consumed Then Exit Sub
                'ALT speech end

                'Autoscroll
                Autoscroll.CheckKeystroke(ie_data, consumed)
                If consumed Then Exit Sub

                ' The form type is checked by name before the cast, so the cast runs only for a
                ' StatusBox.
                If Not (FormReader.ActiveForm Is Nothing) AndAlso CType(FormReader.ActiveForm.pF, Object).GetType.Name = "StatusBox" Then
                    CType(FormReader.ActiveForm.pF, StandardDialogs.StatusBox).ON_GlobalKeys(ie_data, consumed)
                    If consumed Then Exit Sub
                End If

                If FormReader.UnobtrusiveMessage.IsActive Then
                    FormReader.UnobtrusiveMessage.ProntoKeyInfo(ie_data, consumed)
                    If consumed Then Exit Sub
                End If

                'Handle prontokeys by modaless dialogs
                AppManager.OfferGlobalKeys(ie_data, consumed)
                If consumed Then Exit Sub

                FormReader.ProntoKeyInfo(ie_data)

            End If

        End Sub

        ''' <summary>
        ''' PS/2 counterpart of send_new_iedata2. Consumers mark e.Handled to stop the chain.
        ''' </summary>
        Friend Shared Sub send_new_PS2data2(ByVal e As clsPS2Keys)
            If KeyboardLock(e) Then Exit Sub

            'reset Autopoweroff LastInputTime (every activity will reset the dialog)
            AutoPowerOff.ResetCounter()

            ' Output is interrupted only on presses and only when COR_running is False.
            If e.IsMakeCode AndAlso Audio.Manager.COR_running = False Then
                Audio.Manager.kill(Audio.enPriority.NORMAL, False)
            End If

            If e.IsCommand(Keyboard.Commands.AbortSpeechOutput) Then
                e.Handled = True
            ElseIf e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F8 AndAlso device_keys.keys_pressed = NT_keys.FNa Then
                If e.IsMakeCode Then
                    Flag_Suppress_S1_Key = True
                Else
                    'Use profiles
                    Globals.ProntoMenu.Profiles.UseProfile(e.KeyCode - Keys.F1 + 1)
                End If
                e.Handled = True
            Else

                'RemoteSR Client:
                If Not (FormReader.ActiveForm Is Nothing) AndAlso CType(FormReader.ActiveForm.pF, Object).GetType.Name = "frmRemoteSR" Then
                    'Auf jeden Fall Eventaufruf von clsRemoteSRApp, sonst keine Fernsteuerung möglich
                    FormReader.ActiveForm.RaiseEvent_ON_PS2Key(Nothing, e)
                End If

                If e.Handled Then
                    e.ForwardToWinControl = False
                    Exit Sub
                End If

                'Only Windwoskey (Win or Win+Ctrl)
                Static last_was_Winkey As Boolean = False
                If e.KeyCode = Keys.LWin Or e.KeyCode = Keys.RWin Then
                    If Not e.LWin And Not e.RWin Then
                        If Not last_was_Winkey Then
                            'WinTaste + anderen Tasten werden ohne S3 funktion weitergegeben
                            'alleinige WinTaste: Giganavigation
                            Globals.ProntoMenu.S3_long_functionality()
                        End If
                        last_was_Winkey = False
                    End If
                    e.Handled = True
                    Exit Sub
                Else
                    If e.LWin Or e.RWin Then
                        last_was_Winkey = True
                    End If
                End If

                'Handle capslock
                If e.KeyCode = Keys.CapsLock Or e.KeyCode = Keys.Capital Then
                    e.Handled = True
                    If e.IsMakeCode Then
                        clsPS2Keys._CapsLockStatus = Not clsPS2Keys._CapsLockStatus
                        If settings.CapsLockBeep Then
                            If clsPS2Keys._CapsLockStatus Then
                                'Capslock On
                                Audio.beep(Audio.enBeep.CapslockOn, True)
                            Else
                                'Capslock Off
                                Audio.beep(Audio.enBeep.CapslockOff, True)
                            End If
                        End If
                    End If

                    Exit Sub
                End If

                ' While the lock is on, a press that can print text gives a warning beep.
                ' Modifiers, delete-like, control and arrow keys are exempt.
                If e.IsMakeCode Then
                    If settings.CapsLockBeep AndAlso clsPS2Keys.CapsLockStatus Then
                        Select Case e.KeyCode
                            Case Keys.Menu, Keys.Shift, Keys.ShiftKey
                            Case Keys.Control, Keys.ControlKey
                                'Either capslock, we now have a changed state
                            Case Keys.Delete, Keys.Back, Keys.Apps
                                'Or we have a delete-like key which will erase the possible rest string
                            Case Keys.Escape, Keys.Enter, Keys.Tab, Keys.Space
                                'Or we have a key which doesn't really change the text on screen
                            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                                'Or we have a movement key (mainly Space is counted here as it is begin_Word)
                            Case Else
                                'Inform user about non-printing capslock string
                                Audio.beep(Audio.enBeep.CapslockOnWarning, False)
                        End Select
                    End If
                End If

                'ALT speech:
                If Not (FormReader.ActiveForm Is Nothing) AndAlso CType(FormReader.ActiveForm.pF, Object).GetType.Name = "StatusBox" Then
                    CType(FormReader.ActiveForm.pF, StandardDialogs.StatusBox).ON_GlobalPS2Keys(e)
                    If e.Handled Then Exit Sub
                End If
                If FormReader.UnobtrusiveMessage.IsActive Then
                    FormReader.UnobtrusiveMessage.PS2KeyInfo(e)
                    If e.Handled Then Exit Sub
                End If
                'Handle prontokeys by modaless dialogs
                AppManager.OfferGlobalPS2Keys(e)
                'Here additional consuming of a Windows key not yet consumed by the apps;
                'consuming is done to prevent windows messages in the start menu
                If e.LWin Or e.RWin Then e.Handled = True
                If e.Handled Then Exit Sub

                FormReader.PS2KeyInfo(e)

            End If
        End Sub

        ''' <summary>
        ''' Returns True when the key must be dropped. With power on or just woken, S23 toggles the
        ''' lock and announces it. While locked, every other key gets an error beep and message,
        ''' except S4 held very long. In other power states keys are dropped by the lock flag alone,
        ''' silently, and cannot toggle it.
        ''' </summary>
        Private Shared Function KeyboardLock(ByVal ie As clsDeviceKeys) As Boolean
            Dim ret As Boolean = False

            Dim ie_string As String = ie.DeviceKeyString
            If Power.Status = Power.enStatus.ProntoIsOn Or Power.Status = Power.enStatus.WokeUp Then
                If ie.DeviceKeyString = "S23" Then
                    KeyboardLocked = Not KeyboardLocked
                    If Audio.Manager.COR_running = False Then
                        Audio.Manager.kill(Audio.enPriority.NORMAL, False)
                        If KeyboardLocked Then
                            Audio.SpeakerSystem.speak(Strings.General.Msg_KeyboardLocked, Nothing, True)
                        Else
                            Audio.SpeakerSystem.speak(Strings.General.Msg_KeyboardUnlocked, Nothing, True)
                        End If
                    End If
                    ret = True
                ElseIf KeyboardLocked Then
                    If ie.DeviceKeyString = "S4" AndAlso ie.IsPressedVeryLong Then
                        ret = False
                    Else
                        If Audio.Manager.COR_running = False Then
                            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
                            Audio.beep(Audio.enBeep.err, False)

                            Audio.SpeakerSystem.speak(Strings.General.Msg_Error_KeyboardIsLocked, Nothing, False)

                        End If
                        ret = True
                    End If
                Else
                    ret = False
                End If
            Else
                If KeyboardLocked Then
                    ret = True
                Else
                    ret = False
                End If
            End If

            KeyboardLock = ret
        End Function

        ''' <summary>
        ''' The keyboard cannot toggle the lock. While locked, all PS/2 events are dropped, with
        ''' feedback only on presses so a key gives one warning and not two.
        ''' </summary>
        Private Shared Function KeyboardLock(ByVal e As clsPS2Keys) As Boolean
            Dim ret As Boolean = False
            If Power.Status = Power.enStatus.ProntoIsOn Or Power.Status = Power.enStatus.WokeUp Then
                If KeyboardLocked Then
                    If e.IsMakeCode Then
                        If Audio.Manager.COR_running = False Then
                            Audio.Manager.kill(Audio.enPriority.NORMAL, False)
                            Audio.beep(Audio.enBeep.err, False)

                            Audio.SpeakerSystem.speak(Strings.General.Msg_Error_KeyboardIsLocked, Nothing, False)

                        End If
                    End If
                    ret = True
                Else
                    ret = False
                End If
            Else
                If KeyboardLocked Then
                    ret = True
                Else
                    ret = False
                End If
            End If
            Return ret
        End Function


        Private Shared Sub dev_keys_intermediate(ByVal ie As clsDeviceKeys) Handles device_keys.intermediate
            ie.sender = last_sender
            add(ie)
        End Sub

        ''' <summary>
        ''' Released chords are discarded while no form is active, and otherwise tagged with that
        ''' form as sender.
        ''' </summary>
        Private Shared Sub dev_keys_keysReleased(ByVal ie As clsDeviceKeys) Handles device_keys.keysReleased
            If FormReader.ActiveForm Is Nothing Then Exit Sub
            ie.sender = FormReader.ActiveForm
            add(ie)
        End Sub

        ''' <summary>
        ''' External keys skip the active-form check and keep the sender they arrived with.
        ''' </summary>
        Public Shared Sub ext_keys_keysReleased(ByVal ie As clsDeviceKeys)
            add(ie)
        End Sub

    End Class 'End key_input


    '++++++++++++++++++++++++++++++++++++++++++++++++++++
#End Region

#Region "Autoscroll"
    '++++++++++++++++++

    Friend Class Autoscroll

        Private Shared WithEvents Timer As New Timer

        ''' <summary>
        ''' A long press of either scroll key starts or stops autoscroll. While it runs, a double
        ''' press of Right (multi 1) speeds it up and is consumed. A triple press (multi 2) slows it
        ''' down but still scrolls. Left does the opposite. Every short scroll press restarts the
        ''' interval.
        ''' </summary>
        Friend Shared Sub CheckKeystroke(ByVal ie_data As clsDeviceKeys, ByRef consumed As Boolean)
            If consumed Then Exit Sub
            If Not settings.Autoscroll Then Exit Sub

            ' Keeps the faked key from Timer_Tick from being taken as a user command.
            If flag_IsMyOwnKeystroke Then Exit Sub


            'Is Scroll_Right or Scroll_Left
            If ie_data.IsCommand(Keyboard.Commands.Scoll_Right) Then
                If ie_data.IsPressedLong Then
                    StartStop()
                    consumed = True
                Else
                    If Timer.Enabled Then
                        If ie_data.multi = 1 Then
                            SpeedUp()
                            consumed = True
                        ElseIf ie_data.multi = 2 Then
                            SlowDown()
                        End If

                        RestartTimer()
                    End If
                End If
            ElseIf ie_data.IsCommand(Keyboard.Commands.Scoll_Left) Then
                If ie_data.IsPressedLong Then
                    StartStop()
                    consumed = True
                Else
                    If Timer.Enabled Then
                        If ie_data.multi = 1 Then
                            SlowDown()
                            consumed = True
                        ElseIf ie_data.multi = 2 Then
                            SpeedUp()
                        End If

                        RestartTimer()

                    End If
                End If
            End If

        End Sub

        Private Shared Sub StartStop()
            If Timer.Enabled = False Then
                Timer.Interval = settings.AutoscrollInterval
                Timer.Enabled = True
            Else
                Timer.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' The step shrinks as the interval shrinks: 5000 becomes 4600, 2100 becomes 1900, 600
        ''' becomes 500. At 500 or below nothing is subtracted and the floor keeps 500.
        ''' </summary>
        Private Shared Sub SpeedUp()
            If settings.AutoscrollInterval > 6000 Then
                settings.AutoscrollInterval -= 500
            ElseIf settings.AutoscrollInterval > 4000 Then
                settings.AutoscrollInterval -= 400
            ElseIf settings.AutoscrollInterval > 2000 Then
                settings.AutoscrollInterval -= 200
            ElseIf settings.AutoscrollInterval > 500 Then
                settings.AutoscrollInterval -= 100
            End If

            If settings.AutoscrollInterval < 500 Then
                settings.AutoscrollInterval = 500
            End If
        End Sub

        ''' <summary>
        ''' The step grows with the interval: 1950 becomes 2050, while 9800 becomes 10300 and is
        ''' then clamped to 10000.
        ''' </summary>
        Private Shared Sub SlowDown()
            If settings.AutoscrollInterval < 2000 Then
                settings.AutoscrollInterval += 100
            ElseIf settings.AutoscrollInterval < 4000 Then
                settings.AutoscrollInterval += 200
            ElseIf settings.AutoscrollInterval < 6000 Then
                settings.AutoscrollInterval += 400
            ElseIf settings.AutoscrollInterval < 10000 Then
                settings.AutoscrollInterval += 500
            End If

            If settings.AutoscrollInterval > 10000 Then
                settings.AutoscrollInterval = 10000
            End If
        End Sub

        ''' <summary>
        ''' Disabling first makes the new interval count from now rather than from the last tick.
        ''' </summary>
        Private Shared Sub RestartTimer()
            Timer.Enabled = False
            Timer.Interval = settings.AutoscrollInterval
            Timer.Enabled = True
        End Sub

        Private Shared flag_IsMyOwnKeystroke As Boolean = False
        ''' <summary>
        ''' Builds a fake D2 or D5 key, D2 only when Scoll_Right is exactly "D2". Its 100 ms
        ''' duration is below the default long-press threshold. It is sent straight to
        ''' send_new_iedata2, bypassing add, the retain timer and the keystroke queue.
        ''' </summary>
        Private Shared Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
            Dim s As New clsDeviceKeys
            With s
                ' Fields not covered by the file keep their defaults. Autoscroll.Timer_Tick
                ' compares Scoll_Right with "D2" to choose which key to fake.
                If Commands.Scoll_Right = "D2" Then
                    .device_keys = NT_keys.D2
                Else
                    .device_keys = NT_keys.D5
                End If
                .start_time = 0
                .duration = 10 * 10
                .sender = Nothing
                .IsIntermediate = False
            End With
            'Block Autoscroll when sending e fake key to stop autoscroll by next key
            flag_IsMyOwnKeystroke = True
            key_input.send_new_iedata2(s)
            flag_IsMyOwnKeystroke = False

        End Sub

    End Class


#End Region

    ''' <summary>
    ''' One device chord: which keys were down (device_keys bit flags), when it started, how long it
    ''' lasted in ms, and how many quick repeats preceded it.
    ''' </summary>
    Public Class clsDeviceKeys
        Friend sender As Object
        Friend start_time As Long
        Friend duration As Long
        ''' <summary>
        ''' Number of immediate repeats counted by key_input.add; count returns multi + 1, so a
        ''' double press gives 2.
        ''' </summary>
        Friend multi As Integer
        Friend device_keys As NT_keys = NT_keys.None
        ''' <summary>
        ''' Used by cr_pos instead of the bit position when the CR_Extended flag is set.
        ''' </summary>
        Friend PositionKeyEx As Integer = 0
        Friend IsIntermediate As Boolean = False
        Friend Class clsPDkeys
            Public BrlDev As clsBrlOutDev = Nothing
            Public Plist As ArrayList = New ArrayList
        End Class
        Public Function IsPressedLong() As Boolean
            Return Me.duration > settings.keytime_long
        End Function
        Public Function IsPressedVeryLong() As Boolean
            Return Me.duration > settings.keytime_verylong
        End Function

        Public Function count() As Integer
            Return multi + 1
        End Function
        ''' <summary>
        ''' Builds the key string that clsCommands entries are compared with, groups in the order B,
        ''' D, W, S, R, P. L with dots 1 and 2 gives "B912", D1+D3 gives "D13". Routing keys give
        ''' their count, not positions. The result is cached in per-instance statics until
        ''' device_keys changes.
        ''' </summary>
        Public Function DeviceKeyString() As String
            Static key_str As String = ""
            Static Last_device_keys As NT_keys = NT_keys.None
            If device_keys = Last_device_keys Then Return key_str

            Dim w As NT_keys = device_keys
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder

            If w And NT_keys.braille Then
                sb.Append("B")
                If w And NT_keys.L Then sb.Append("9")
                If w And NT_keys.R Then sb.Append("0")
                If w And NT_keys.dot1 Then sb.Append("1")
                If w And NT_keys.dot2 Then sb.Append("2")
                If w And NT_keys.dot3 Then sb.Append("3")
                If w And NT_keys.dot4 Then sb.Append("4")
                If w And NT_keys.dot5 Then sb.Append("5")
                If w And NT_keys.dot6 Then sb.Append("6")
                If w And NT_keys.dot7 Then sb.Append("7")
                If w And NT_keys.dot8 Then sb.Append("8")
            End If

            If w And NT_keys.D_all Then
                sb.Append("D")
                If w And NT_keys.D1 Then sb.Append("1")
                If w And NT_keys.D2 Then sb.Append("2")
                If w And NT_keys.D3 Then sb.Append("3")
                If w And NT_keys.D4 Then sb.Append("4")
                If w And NT_keys.D5 Then sb.Append("5")
                If w And NT_keys.D6 Then sb.Append("6")
            End If


            If w And NT_keys.joy_all Then
                sb.Append("W")
                If w And NT_keys.joy_up Then sb.Append("1")
                If w And NT_keys.joy_left Then sb.Append("2")
                If w And NT_keys.joy_down Then sb.Append("3")
                If w And NT_keys.joy_right Then sb.Append("4")
                If w And NT_keys.joy_push Then sb.Append("5")
            End If


            If w And NT_keys.FN Then
                sb.Append("S")
                If w And NT_keys.FNa Then sb.Append("1")
                If w And NT_keys.FNb Then sb.Append("2")
                If w And NT_keys.FNc Then sb.Append("3")
                If w And NT_keys.FNd Then sb.Append("4")
            End If

            If w And NT_keys.Rec Then
                sb.Append("R")
            End If

            If w And NT_keys.CR_all Then
                sb.Append("P")
                'cursor routing
                sb.Append(Me.cr_cnt.ToString)
            End If


            Last_device_keys = device_keys
            key_str = sb.ToString
            Return key_str
        End Function
        Public Function IsIntermed() As Boolean
            Return IsIntermediate
        End Function

        ''' <summary>
        ''' Moves device bit positions to dot bit positions: bit 0 to 8, 1 to 16, 2 to 32, 3 to 128,
        ''' 4 to 1, 5 to 2, 6 to 4, 7 to 64. A low byte of 1 gives 8.
        ''' </summary>
        Public Function brl_dots() As Byte
            Dim ret As Byte

            Dim i As Byte = device_keys And &HFF
            ret = 0
            If CBool(i And 1) Then ret = ret Or 8
            If CBool(i And 2) Then ret = ret Or 16
            If CBool(i And 4) Then ret = ret Or 32
            If CBool(i And 8) Then ret = ret Or 128
            If CBool(i And 16) Then ret = ret Or 1
            If CBool(i And 32) Then ret = ret Or 2
            If CBool(i And 64) Then ret = ret Or 4
            If CBool(i And 128) Then ret = ret Or 64

            brl_dots = ret

        End Function

        ''' <summary>
        ''' The default or the given translator's G0 tables are loaded first because dots_to_char
        ''' reads whichever tables are current.
        ''' </summary>
        Public Function brl_char(Optional ByVal translator As Pronto.BrailleCoding.BrailleCodeObject = Nothing) As Char
            If translator Is Nothing Then
                BrailleServices.SetDefaultG0Tables()
            Else
                translator.SetG0Tables()
            End If
            Return Pronto.Braille.Tables.dots_to_char(Me.brl_dots)
        End Function

        ''' <summary>
        ''' Adds the dot pattern to U+2800, the start of the Unicode Braille Patterns block. With 8
        ''' dots not allowed, bits 6 and 7 are removed first, so &amp;H41 becomes U+2801. No dots
        ''' gives a plain space.
        ''' </summary>
        Public Function unicode_brl_char() As Char
            'Liefert 000000 bis 111111 für 6Punkt Zeichen und
            '000000 bis 11111111 für 8 Punkt Zeichen
            Dim ret As Byte = Me.brl_dots
            If ret = 0 Then
                Return " "c
            End If

            If BRF.BRFSettings.Allow8Dots = False Then
                ret = ret And &H3F
            End If
            Return ChrW(ret + &H2800)
        End Function

        Public Function IsCommand(ByVal ShortcutDefinition As String) As Boolean
            Dim DeviceKeyString As String = Me.DeviceKeyString
            Dim DeviceKeyString2 As String
            If Config.UI_Style = Config.enUI_Style.conversational Then
                ' "B90" is replaced before "B9", so "B9012" becomes "Bs12" and matches
                ' TextBox_LineLeft, not "Bs012". Conversational style also folds R alone ("B0")
                ' into "Bs".
                DeviceKeyString2 = DeviceKeyString.Replace("B90", "Bs").Replace("B9", "Bs").Replace("B0", "Bs")
            Else
                DeviceKeyString2 = DeviceKeyString.Replace("B90", "Bs").Replace("B9", "Bs")
            End If

            Dim def As String
            For Each def In ShortcutDefinition.Split(","c)
                def = def.Trim
                If def = DeviceKeyString OrElse def = DeviceKeyString2 Then
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' The sender becomes the braille device only when it is a clsBrlOutDev. Otherwise the
        ''' internal device is used. Plist gets one entry per pressed routing key, in cr_pos order.
        ''' </summary>
        Friend Function get_PDkeys() As clsPDkeys
            Dim pdk As New clsPDkeys
            If Not (sender Is Nothing) AndAlso sender.GetType.Name = "clsBrlOutDev" Then
                pdk.BrlDev = sender
            Else
                pdk.BrlDev = BrlDev_intern
            End If
            Dim i As Integer = 0
            Dim n As Integer = Me.cr_cnt
            While i < n
                pdk.Plist.Add(Me.cr_pos(i))
                i += 1
            End While
            Return pdk
        End Function

        ''' <summary>
        ''' With no routing keys pressed, n = 0 and Dim x(-1) yields an empty array.
        ''' </summary>
        Public Function Positionkeys() As Integer()
            Dim i As Integer = 0
            Dim n As Integer = Me.cr_cnt
            Dim x(n - 1) As Integer
            While i < n
                x(i) = Me.cr_pos(i)
                i += 1
            End While
            Return x
        End Function

        ''' <summary>
        ''' True only for a nonempty chord with no bits outside the mask. The two sibling functions
        ''' apply the same test with the fingers and FN masks.
        ''' </summary>
        Friend Function brl_keys_only() As Boolean
            If Not device_keys = NT_keys.None And (device_keys And NT_keys.braille) = device_keys Then
                Return True
            Else
                Return False
            End If
        End Function
        Friend Function finger_keys_only() As Boolean
            If Not device_keys = NT_keys.None And (device_keys And NT_keys.fingers) = device_keys Then
                Return True
            Else
                Return False
            End If
        End Function
        Friend Function system_keys_only() As Boolean
            If Not device_keys = NT_keys.None And (device_keys And NT_keys.FN) = device_keys Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Conversational: with neither L nor R set and any bit of mask 136 present, L is added.
        ''' Screenreader: when only low-byte bits are set, the chord is cut to dots 1-6, unless it
        ''' is a lone dot 7 or dot 8 that the settings map to backspace or return.
        ''' </summary>
        Friend Sub Set6DotInput()

            If Config.UI_Style = Config.enUI_Style.conversational Then
                If (device_keys And NT_keys.LR) = 0 AndAlso (device_keys And CType(136, NT_keys)) <> 0 Then
                    device_keys = device_keys Or NT_keys.L
                End If
            ElseIf Config.UI_Style = Config.enUI_Style.screenreader Then
                If (device_keys And CType(-256, NT_keys)) = 0 Then
                    If device_keys = NT_keys.dot7 AndAlso settings.B7_IsBackspace Then
                        'nothing
                    ElseIf device_keys = NT_keys.dot8 AndAlso settings.B8_IsCarriageReturn Then
                        'nothing
                    Else
                        device_keys = device_keys And NT_keys.dots1to6
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Walks every bit from CR_0 up to &amp;H2000000000000000, doubling each step, and counts
        ''' those set in device_keys.
        ''' </summary>
        Friend Function cr_cnt() As Integer
            Dim c As Integer = 0
            Dim Bit As NT_keys = NT_keys.CR_0
            Do
                If Bit And device_keys Then c += 1
                Bit = CType(Bit * 2, NT_keys)
            Loop While Bit <= &H2000000000000000L

            Return c

        End Function

        ''' <summary>
        ''' Returns the bit offset from CR_0 of the num-th set routing bit, counting from 0. With
        ''' offsets 2 and 5 set, cr_pos(0) = 2, cr_pos(1) = 5 and cr_pos(2) = -1. With CR_Extended
        ''' set, any match returns PositionKeyEx - 1 instead.
        ''' </summary>
        Friend Function cr_pos(ByVal num As Integer) As Integer
            'returns Number (0==first) of CR which is pressed

            Dim c As Integer = 0 'for counting all CR keys above
            Dim i As Integer = 0 'for counting pressed Keys above
            Dim Bit As NT_keys = NT_keys.CR_0
            Do
                If Bit And device_keys Then
                    If c = num Then
                        If device_keys And NT_keys.CR_Extended Then
                            Return PositionKeyEx - 1
                        Else
                            Return i
                        End If
                    Else
                        c += 1
                    End If
                End If
                Bit = CType(Bit * 2, NT_keys)
                i += 1
            Loop While Bit <= &H2000000000000000L

            Return -1
        End Function
        ''' <summary>
        ''' Yields a character only for a braille-only chord that includes L. Everything else yields
        ''' an empty string.
        ''' </summary>
        Friend Function command_char() As String
            If Me.brl_keys_only AndAlso (device_keys And NT_keys.L) <> 0 Then
                Return (Me.brl_char.ToString)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Only the exact key set is compared. Timing is judged separately in key_input.add.
        ''' </summary>
        Friend Function is_similar(ByRef ie2 As Keyboard.clsDeviceKeys) As Boolean
            If ie2.device_keys = Me.device_keys Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class
    ''' <summary>
    ''' Keyboard event built from the modifier state that pronto_keys_OnKeyboard tracks. CapsLock
    ''' holds whether the CapsLock key is down; _CapsLockStatus is the shared lock toggle.
    ''' </summary>
    Public Class clsPS2Keys
        Inherits KeyEventArgs

        Public Shared ReadOnly Property CapsLockStatus() As Boolean
            Get
                Return _CapsLockStatus
            End Get
        End Property


        ''' <summary>
        ''' Ctrl, Alt, a Win key or a held CapsLock key makes it a non-character. Shift does not.
        ''' Letters are judged by key code and digits by the character.
        ''' </summary>
        Public Function IsCharacter() As Boolean
            If Character = ChrW(0) Then
                Return False
            ElseIf (Me.Control OrElse Me.Alt OrElse Me.LWin OrElse Me.RWin OrElse Me.CapsLock) Then
                Return False
            End If

            Select Case KeyCode
                Case Keys.A To Keys.Z
                    Return True
                Case Else
                    If Me.Character >= "0"c And Me.Character <= "9"c Then Return True
            End Select

            Return False
        End Function


        Public Function IsCommand(ByVal ShortcutDefinition As String) As Boolean
            Dim PS2KeyString As String = Me.PS2KeyString

            Dim def As String
            For Each def In ShortcutDefinition.Split(","c)
                If def.Trim = PS2KeyString Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Named keys become the quoted lowercase enum name, such as "'pageup'". Other keys give
        ''' the quoted character, and keys with no character give "NoCharacter". Suffixes follow in
        ''' the order s, c, a, w, so Ctrl+Home gives "'home'c".
        ''' </summary>
        Public Function PS2KeyString() As String
            Dim sb As New System.Text.StringBuilder

            Select Case KeyCode
                Case Keys.Back, Keys.Enter, Keys.Escape, Keys.Tab, Keys.Delete, Keys.Insert, Keys.Space, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, _
                    Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.F1, Keys.F2, Keys.F3, Keys.F4, Keys.F5, Keys.F6, Keys.F7, Keys.F8, Keys.F9, Keys.F10, Keys.F11, Keys.F12
                    sb.Append("'"c)
                    sb.Append(KeyCode.ToString.ToLower)
                    sb.Append("'"c)
                Case Else
                    If Not Me.Character = ChrW(0) Then
                        sb.Append("'"c)
                        sb.Append(Me.Character)
                        sb.Append("'"c)
                    Else
                        Return "NoCharacter"
                    End If
            End Select

            If Shift Then sb.Append("s"c)
            If Control Then sb.Append("c"c)
            If Alt Then sb.Append("a"c)
        If LWin Or RWin Then sb.Append("w"c)

        Return sb.ToString

    End Function

    Public ReadOnly IsMakeCode As Boolean
    Friend ForwardToWinControl As Boolean = False
    Friend ReadOnly IsAutoRepeat As Boolean = False
    Public ReadOnly LWin As Boolean
    Public ReadOnly RWin As Boolean


    Public ReadOnly CapsLock As Boolean
    Friend Shared _CapsLockStatus As Boolean = False


    Public ReadOnly Character As Char
    Private Shared LastKeydata As Keys = 0

    ''' <summary>
    ''' A press with the same key data as the previous press, with no release between, is an
    ''' autorepeat. Holding A gives three presses, and the second and third are marked. Any release
    ''' resets the shared LastKeydata to 0.
    ''' </summary>
    Friend Sub New(ByVal IsMakeCode As Boolean, ByVal keydata As Keys, ByVal character As Char, ByVal LWin As Boolean, ByVal RWin As Boolean, ByVal CapsLock As Boolean)
        MyBase.New(keydata)
        Me.IsMakeCode = IsMakeCode
        Me.Character = character
        Me.LWin = LWin
        Me.RWin = RWin
        Me.CapsLock = CapsLock
        If IsMakeCode Then
            Me.IsAutoRepeat = (keydata = LastKeydata)
            LastKeydata = keydata
        Else
            LastKeydata = 0
        End If

        Me.Handled = False
    End Sub
    ''' <summary>
    ''' Infers the lock state from a typed character and Shift. Uppercase without Shift or lowercase
    ''' with Shift means the lock is on. For symbols the shifted-key table decides: on the US list,
    ''' "!" without Shift means on. Characters in neither table leave the state unchanged. It beeps
    ''' only when the state changes to on.
    ''' </summary>
    Friend Shared Sub CheckCapslockStatus(ByVal keyChar As Char, ByVal shift As Boolean)
        Dim b As Char
        Dim old As Boolean = _CapsLockStatus

        Select Case keyChar
            Case "A"c To "Z"c
                _CapsLockStatus = Not shift
                'Small letters, or we have to compute
            Case "a"c To "z"c
                _CapsLockStatus = shift
            Case Else
                If ConvertToBaseKey(keyChar, b) Then
                    _CapsLockStatus = Not shift

                    'Small letters, or we have to compute
                ElseIf ConvertToShiftedKey(keyChar, b) Then
                    _CapsLockStatus = shift

                    'Digit or Special character: no change.
                Else
                    Return
                End If

        End Select

        If Not _CapsLockStatus = old AndAlso _CapsLockStatus AndAlso settings.CapsLockBeep Then
            Audio.beep(Audio.enBeep.CapslockOnWarning, True)
        End If

    End Sub

    End Class 'End clsPS2Keys

#Region "OneHand"
    ''' <summary>
    ''' Lets one hand type an eight-dot chord in two parts: the first chord sets left-column bits,
    ''' the second sets right-column bits, and the combined chord is sent on the second full
    ''' release. KeyboardOneHand.settings assigns each physical key its function.
    ''' </summary>
    Private Class OneHand
        Private Enum KeyCodes
            B1 = 1
            B2 = 2
            B3 = 4
            B4 = 8
            B5 = 16
            B6 = 32
            B7 = 64
            B8 = 128
            B9 = 256
            B0 = 512
            B_all = &H3FF
        End Enum


        ''' <summary>
        ''' status 0 collects the first part, and 1 waits for or collects the second part.
        ''' </summary>
        Shared status As Integer = 0
        Shared LeftKeys As Integer = 0
        Shared RightKeys As Integer = 0
        Shared LeftPlaceh As Boolean = False
        Shared RightPlaceh As Boolean = False
        Shared MacroKeys As Integer = 0

        Private Shared WithEvents timer As New Timer

        Private Shared Sub Reset()
            status = 0
            LeftKeys = 0
            RightKeys = 0
            LeftPlaceh = False
            RightPlaceh = False
            MacroKeys = 0
        End Sub

        ''' <summary>
        ''' Strips the physical key bits &amp;H3FF from Keys (ByRef) and returns False on every
        ''' path, so the caller continues with only the remaining bits while a chord is being built.
        ''' The nested call at the end is protected by changeEvent and returns with Keys intact, so
        ''' the combined chord is processed normally.
        ''' </summary>
        Friend Shared Function OnBrailleKeys(ByRef Keys As Integer, ByVal TimeStamp As Long, ByVal SysKeys As Integer) As Boolean
            Static OldValue As Integer = 0

            Dim inOneHandEvent As Boolean = False

            Dim pressedkey As Integer

            ' With system keys down and nothing collected yet, the event passes through untouched.
            If SysKeys <> 0 And status = 0 And LeftKeys = 0 And LeftPlaceh = False Then
                'everything like normal, inputEvent                
            Else
                'OneHandEvent

                Static changeEvent As Boolean = False
                If changeEvent Then Exit Function

                'Detect pressed key
                pressedkey = Keys And &H3FF
                Keys = Keys And Not &H3FF

                'Evtl door_states enfernen (ignore)
                pressedkey = pressedkey And Not InKeys(KeyboardOneHand.KeyFunctions.ignore)

                ' A full release after keys were down closes a part. Macro keys are first
                ' converted into a complete left part and finish at once, and an unknown macro
                ' beeps. A second release, or a left part with a placeholder key, sends the chord
                ' 100 ms earlier. A first release arms the timeout.
                If pressedkey = 0 AndAlso OldValue <> 0 Then
                    If MacroKeys <> 0 Then
                        'Macro key entry
                        'Convert Macro key to left part
                        LeftKeys = ConvertMacro(MacroKeys)
                        If LeftKeys = 0 Then
                            Audio.beep(Audio.enBeep.CapsLock, True)
                        End If
                        RightKeys = 0
                        status = 1
                    End If

                    If status = 1 OrElse (LeftKeys <> 0 And LeftPlaceh = True) Then
                        'second release, input key
                        changeEvent = True
                        Keyboard.pronto_keys_OnBrailleKeys(LeftKeys Or RightKeys Or Keys, TimeStamp - 100)
                        changeEvent = False
                        Reset()
                        OnBrailleKeys = False
                    Else
                        'first release, start delay
                        status = 1

                        'start  timer
                        timer.Interval = KeyboardOneHand.settings.timeout
                        timer.Enabled = True
                    End If

                ElseIf pressedkey Then 'Something pressed
                    timer.Enabled = False

                    ' The same functions set different bits per part: B14 gives 1 on the left and
                    ' 8 on the right, B78 gives 64 or 128, and B90 gives 256 or 512.
                    If status = 0 Then
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B14) Then LeftKeys = LeftKeys Or 1
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B25) Then LeftKeys = LeftKeys Or 2
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B36) Then LeftKeys = LeftKeys Or 4
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B78) Then LeftKeys = LeftKeys Or 64
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B90) Then LeftKeys = LeftKeys Or 256
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.empty) Then LeftPlaceh = True

                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.macro) Then
                            'Convert Macros
                            MacroKeys = MacroKeys Or pressedkey

                        End If
                    Else
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B14) Then RightKeys = RightKeys Or 8
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B25) Then RightKeys = RightKeys Or 16
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B36) Then RightKeys = RightKeys Or 32
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B78) Then RightKeys = RightKeys Or 128
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.B90) Then RightKeys = RightKeys Or 512
                        If pressedkey And InKeys(KeyboardOneHand.KeyFunctions.empty) Then RightPlaceh = True

                    End If
                End If
                OldValue = pressedkey
                OnBrailleKeys = inOneHandEvent

            End If
        End Function


        ''' <summary>
        ''' Returns a mask of the physical keys assigned to the given function: if B2 and B5 are
        ''' both assigned to it, the mask is 2 Or 16 = 18.
        ''' </summary>
        Private Shared Function InKeys(ByVal keyfunction As KeyboardOneHand.KeyFunctions) As Integer
            Dim ret As Integer = 0

            If KeyboardOneHand.settings.B1 = keyfunction Then ret = ret Or 1
            If KeyboardOneHand.settings.B2 = keyfunction Then ret = ret Or 2
            If KeyboardOneHand.settings.B3 = keyfunction Then ret = ret Or 4
            If KeyboardOneHand.settings.B4 = keyfunction Then ret = ret Or 8
            If KeyboardOneHand.settings.B5 = keyfunction Then ret = ret Or 16
            If KeyboardOneHand.settings.B6 = keyfunction Then ret = ret Or 32
            If KeyboardOneHand.settings.B7 = keyfunction Then ret = ret Or 64
            If KeyboardOneHand.settings.B8 = keyfunction Then ret = ret Or 128
            If KeyboardOneHand.settings.B9 = keyfunction Then ret = ret Or 256
            If KeyboardOneHand.settings.B0 = keyfunction Then ret = ret Or 512

            Return ret
        End Function

        ''' <summary>
        ''' Only the keys assigned to the macro function count. The first pair whose input equals
        ''' them gives the output chord. Without a match it returns 0, and the caller beeps.
        ''' </summary>
        Private Shared Function ConvertMacro(ByVal macrokeys As Integer) As Integer

            'Delete all but macro keybits
            macrokeys = macrokeys And InKeys(KeyboardOneHand.KeyFunctions.macro)

            'Search in list of macros
            Dim Macro_List As List(Of Integer) = GetMacros()
            ' The list is flat, input and output alternating, so the loop steps by 2 and reads the
            ' output at i + 1.
            For i As Integer = 0 To Macro_List.Count - 2 Step 2
                If Macro_List(i) = macrokeys Then
                    Return Macro_List(i + 1)
                End If
            Next

            Return 0
        End Function


        ''' <summary>
        ''' Parses settings.macros as comma-separated "input=output" pairs. Pairs where either side
        ''' decodes to 0, including entries without "=", are skipped.
        ''' </summary>
        Private Shared Function GetMacros() As List(Of Integer)
            Dim ret As New List(Of Integer)
            Dim kin, kout As Integer
            'Reading Macros from Settings

            Dim splitstr As String
            For Each splitstr In KeyboardOneHand.settings.macros.Split(","c)
                ReadMacro(splitstr, kin, kout)
                If kin <> 0 And kout <> 0 Then
                    ret.Add(kin)
                    ret.Add(kout)
                End If
            Next

            Return ret
        End Function

        Private Shared Sub ReadMacro(ByVal str As String, ByRef kin As Integer, ByRef kout As Integer)
            kin = 0
            kout = 0

            Dim i As Integer = str.IndexOf("=")
            If i >= 0 Then
                Dim s1 As String = str.Substring(0, i)
                Dim s2 As String = str.Substring(i + 1)
                ReadMacroItem(s1, kin)
                ReadMacroItem(s2, kout)
            End If
        End Sub

        ''' <summary>
        ''' Each digit present sets one bit (1→1 up to 9→256, 0→512). Presence matters, not count,
        ''' so "112" gives 3 and "145" gives 1 + 8 + 16 = 25.
        ''' </summary>
        Private Shared Sub ReadMacroItem(ByVal s As String, ByRef val As Integer)
            val = 0

            If s.IndexOf("1") >= 0 Then val += 1
            If s.IndexOf("2") >= 0 Then val += 2
            If s.IndexOf("3") >= 0 Then val += 4
            If s.IndexOf("4") >= 0 Then val += 8
            If s.IndexOf("5") >= 0 Then val += 16
            If s.IndexOf("6") >= 0 Then val += 32
            If s.IndexOf("7") >= 0 Then val += 64
            If s.IndexOf("8") >= 0 Then val += 128
            If s.IndexOf("9") >= 0 Then val += 256
            If s.IndexOf("0") >= 0 Then val += 512
        End Sub

        ''' <summary>
        ''' When the second part does not come in time, the partial chord is discarded and a beep
        ''' signals it.
        ''' </summary>
        Private Shared Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
            'Timer elapsed
            timer.Enabled = False

            Reset()

            Audio.beep(Audio.enBeep.CapsLock, True)
        End Sub

    End Class


#End Region
End Class
