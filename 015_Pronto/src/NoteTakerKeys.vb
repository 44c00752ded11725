' Turns raw key-state reports from braille, position, system and joystick keys into chords. Every
' key pressed since the first one is gathered as NT_keys flags in keys_pressed, and releases are
' collected in keys_released. When the two sets match, keysReleased reports the whole chord with
' its start time and duration, and the state is reset. A timer started at the first key can raise
' intermediate while the chord is still held, and the later release is then not reported.
' clsExtBrlKeys feeds an external display's keys into this logic and republishes finished chords
' through a shared event.
Imports ProntoLib
Imports Pronto.Tools

Friend Class NoteTakerKeys

    ''' <summary>
    ''' Raised from the timer while keys are still held. The event carries IsIntermediate set and a
    ''' duration just above the hold interval.
    ''' </summary>
    Public Event intermediate(ByVal ie As clsDeviceKeys)
    Public Event keysReleased(ByVal ie As clsDeviceKeys)

    ''' <summary>
    ''' TimeStamp of the first key of the current chord. Durations are measured from it, in the
    ''' units the callers pass.
    ''' </summary>
    Private start_time As Long

    ' Keys, die gedrückt werden
    Friend keys_pressed As NT_keys
    ' Keys, die anschliessend losgelassen werden
    Private keys_released As NT_keys

    ' Wert des positionalen Keys #21 - #100
    Private PositionKeyEx As Integer

    ' Keys, die noch gedrückt sind
    Private keys_actual As NT_keys

#Region "Timer"

    Private WithEvents timer1 As New Timer

#End Region


    ''' <summary>
    ''' Once set, the final release of the chord raises no keysReleased.
    ''' </summary>
    Private intermed_sent As Boolean

    Sub New()
        init()
    End Sub

    ''' <summary>
    ''' Resets the chord state after each complete release. PositionKeyEx and start_time are kept
    ''' and overwritten by the next chord.
    ''' </summary>
    Sub init()
        keys_pressed = NT_keys.None
        keys_released = NT_keys.None
        update_keys_act()
        timer1.Enabled = False
        intermed_sent = False
    End Sub

    ''' <summary>
    ''' brl and pos are full current states, not changes, so a zero value means that whole group is
    ''' now up. TestFirstKey runs before any key is added, so it sees an empty keys_pressed only for
    ''' the first key of a chord.
    ''' </summary>
    Sub OnBrailleKeyChange(ByVal brl As Integer, ByVal pos As Integer, ByVal TimeStamp As Long)

        If brl <> 0 Or pos <> 0 Then
            TestFirstKey(TimeStamp, False)
        End If

        ' Lookup for released
        If brl = 0 Then
            ' Only group state is known, so all pressed braille keys are marked released together.
            ' Pressed keys are never removed mid-chord. Pressing dot1, then adding dot2, then
            ' releasing both reports dot1 and dot2.
            keys_released = keys_released Or (keys_pressed And NT_keys.AllBraille)
        Else
            keys_pressed = keys_pressed Or NT_conv_brl(brl)
        End If

        If pos = 0 Then
            keys_released = keys_released Or (keys_pressed And CType(&H2003FFFF00000000L, NT_keys))
        Else
            keys_pressed = keys_pressed Or NT_conv_pos(pos)
        End If

        If brl = 0 And pos = 0 Then
            TestAllReleased(TimeStamp)
        End If

        update_keys_act()
    End Sub

    ''' <summary>
    ''' Exactly FNd alone as the first key of a chord selects keytime_verylong. FNd together with
    ''' FNa, or FNd added later, keeps the timer interval chosen when the chord began.
    ''' </summary>
    Sub OnSysKeyChange(ByVal sys As Integer, ByVal TimeStamp As Long)

        Dim slow As Boolean = False

        Dim b As NT_keys = NT_conv_sys(sys)

        ' Bits outside the five mapped system keys convert to None, so a report such as 32 is
        ' handled as a release.
        If b = NT_keys.None Then
            ' Keys released
            keys_released = keys_released Or (keys_pressed And CType(&H7C00L, NT_keys))
            TestAllReleased(TimeStamp)

        Else
            If b = NT_keys.FNd Then
                slow = True
            End If

            TestFirstKey(TimeStamp, slow)

            ' Keys pressed
            keys_pressed = keys_pressed Or NT_conv_sys(sys)

        End If

        update_keys_act()

    End Sub

    ''' <summary>
    ''' Joystick bits outside the five mapped directions still count as a press: they start the
    ''' timer but add no key.
    ''' </summary>
    Sub OnJoyKeyChange(ByVal j As Integer, ByVal TimeStamp As Long)
        If j = 0 Then
            ' Keys released
            keys_released = keys_released Or (keys_pressed And NT_keys.joy_all)
            TestAllReleased(TimeStamp)

        Else
            TestFirstKey(TimeStamp, False)
            ' Keys pressed
            keys_pressed = keys_pressed Or NT_conv_joy(j)
        End If
        update_keys_act()
    End Sub
    ' testet, ob jetzt die erste Taste runtergedrückt wurde
    Private Sub TestFirstKey(ByVal TimeStamp As Long, ByVal slow As Boolean)
        ' Acts only for the first key of a chord. Later keys leave the running timer and
        ' start_time untouched.
        If keys_pressed = NT_keys.None Then
            ' first key pressed
            start_time = TimeStamp
            timer1.Enabled = False
            ' MsgBox alle Pfzte und Sticks loslassen (PDA ausschalten)
            If slow Then
                timer1.Interval = settings.keytime_verylong
            Else
                timer1.Interval = settings.keytime_long
            End If

            timer1.Enabled = True
            intermed_sent = False
        End If
    End Sub
    ' testet, ob alles Keys los sind
    Private Sub TestAllReleased(ByVal TimeStamp As Long)
        ' keys_released is only ever built from bits of keys_pressed, so it is a subset, and this
        ' numeric comparison is true exactly when every pressed key is up. For example, after
        ' pressing dot1 and FNa and then releasing the braille keys, nothing is reported until FNa
        ' also goes up.
        If keys_released >= keys_pressed Then

            timer1.Enabled = False

            If Not intermed_sent Then

                ' if intermediate hasn't already been sent, send keys now
                Dim ie As New clsDeviceKeys()
                With ie
                    .device_keys = keys_pressed
                    .PositionKeyEx = PositionKeyEx
                    .start_time = start_time
                    ' Example: first press at 1000 and final release at 1350 give a duration of
                    ' 350.
                    .duration = TimeStamp - start_time
                    .sender = Nothing

                End With
                RaiseEvent keysReleased(ie)

            End If
            ' Runs even when the release event was suppressed, so the next key starts a fresh
            ' chord.
            init()
        End If
    End Sub

    Private Sub timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer1.Tick
        ' With no active form the timer keeps running and checks again one interval later.
        If FormReader.ActiveForm Is Nothing Then
        Else
            ' Stopped first, so each chord gets at most one intermediate event.
            timer1.Enabled = False
            test_and_throw_input_event(stat_enum.intermed)
        End If


    End Sub
    Private Sub test_and_throw_input_event(ByVal stat As stat_enum)

        If stat = stat_enum.up Then
            ' Sollte nicht vorkommen
        Else
            Dim keys As NT_keys = keys_pressed
            Select Case keys
                Case NT_keys.None

                Case Else
                    ' An intermediate event is raised only when no pressed bit lies outside one of
                    ' the three masks. Other combinations raise nothing here and are still
                    ' reported on release.
                    If (keys And Not CType(&H3C00L, NT_keys)) = NT_keys.None OrElse (keys And Not CType(&H1F000000L, NT_keys)) = NT_keys.None OrElse (keys And Not CType(&H4000L, NT_keys)) = NT_keys.None Then

                        Dim IKY As New clsDeviceKeys()

                        With IKY
                            .device_keys = keys_pressed
                            .start_time = start_time
                            ' The real hold time is not measured here, so the duration is set just
                            ' above the threshold: an interval of 1000 gives 1001.
                            .duration = timer1.Interval + 1
                            .sender = Nothing
                            .IsIntermediate = True
                        End With

                        RaiseEvent intermediate(IKY)

                        ' For Rec alone the flag stays clear, so Rec produces both an intermediate
                        ' event and, later, a keysReleased event.
                        If keys <> NT_keys.Rec Then
                            intermed_sent = True
                        End If

                    End If
            End Select
        End If

    End Sub

    Private Sub update_keys_act()
        ' Keys pressed in this chord and not yet released are published to busy.DeviceKeys.
        keys_actual = keys_pressed And (Not keys_released)  'nur bei RES CR rec auf LB keys=rec
        busy.DeviceKeys = keys_actual
    End Sub


    ''' <summary>
    ''' Maps bits 0 to 7 to dot1 to dot8, bits 8 to 13 to D1 to D6, and bits 14 and 15 to L and R.
    ''' Higher bits are ignored. For example, 259 (256 + 2 + 1) gives dot1, dot2 and D1.
    ''' </summary>
    Private Function NT_conv_brl(ByVal b As Integer) As NT_keys
        Dim tmp As NT_keys = NT_keys.None
        If b And 1 Then tmp = tmp Or NT_keys.dot1
        If b And 2 Then tmp = tmp Or NT_keys.dot2
        If b And 4 Then tmp = tmp Or NT_keys.dot3
        If b And 8 Then tmp = tmp Or NT_keys.dot4
        If b And 16 Then tmp = tmp Or NT_keys.dot5
        If b And 32 Then tmp = tmp Or NT_keys.dot6
        If b And 64 Then tmp = tmp Or NT_keys.dot7
        If b And 128 Then tmp = tmp Or NT_keys.dot8

        If b And 256 Then tmp = tmp Or NT_keys.D1
        If b And 512 Then tmp = tmp Or NT_keys.D2
        If b And 1024 Then tmp = tmp Or NT_keys.D3
        If b And 2048 Then tmp = tmp Or NT_keys.D4
        If b And 4096 Then tmp = tmp Or NT_keys.D5
        If b And 8192 Then tmp = tmp Or NT_keys.D6

        If b And 16384 Then tmp = tmp Or NT_keys.L
        If b And 32768 Then tmp = tmp Or NT_keys.R

        Return tmp
    End Function

    ''' <summary>
    ''' Accepts one position at a time. Values 1 to 18 map to CR_0 to CR_17. Any other value, such
    ''' as 25, sets CR_Extended and stores the raw value in PositionKeyEx. Zero never arrives here
    ''' because the caller treats it as a release.
    ''' </summary>
    Private Function NT_conv_pos(ByVal s As Integer) As NT_keys
        Dim tmp As NT_keys = NT_keys.None

        Select Case s
            Case 1 : tmp = tmp Or NT_keys.CR_0
            Case 2 : tmp = tmp Or NT_keys.CR_1
            Case 3 : tmp = tmp Or NT_keys.CR_2
            Case 4 : tmp = tmp Or NT_keys.CR_3
            Case 5 : tmp = tmp Or NT_keys.CR_4
            Case 6 : tmp = tmp Or NT_keys.CR_5
            Case 7 : tmp = tmp Or NT_keys.CR_6
            Case 8 : tmp = tmp Or NT_keys.CR_7
            Case 9 : tmp = tmp Or NT_keys.CR_8
            Case 10 : tmp = tmp Or NT_keys.CR_9
            Case 11 : tmp = tmp Or NT_keys.CR_10
            Case 12 : tmp = tmp Or NT_keys.CR_11
            Case 13 : tmp = tmp Or NT_keys.CR_12
            Case 14 : tmp = tmp Or NT_keys.CR_13
            Case 15 : tmp = tmp Or NT_keys.CR_14
            Case 16 : tmp = tmp Or NT_keys.CR_15
            Case 17 : tmp = tmp Or NT_keys.CR_16
            Case 18 : tmp = tmp Or NT_keys.CR_17
                ' Notetaker Keys 21 - 100
            Case Else : PositionKeyEx = s : tmp = tmp Or NT_keys.CR_Extended
        End Select

        Return tmp
    End Function

    ''' <summary>
    ''' Bits 1, 2, 4, 8 and 16 map to FNa to FNd and Rec. Any higher bit is dropped.
    ''' </summary>
    Private Function NT_conv_sys(ByVal s As Integer) As NT_keys
        Dim tmp As NT_keys = NT_keys.None
        If s And 1 Then : tmp = tmp Or NT_keys.FNa
        End If
        If s And 2 Then : tmp = tmp Or NT_keys.FNb
        End If
        If s And 4 Then : tmp = tmp Or NT_keys.FNc
        End If
        If s And 8 Then : tmp = tmp Or NT_keys.FNd
        End If

        If s And 16 Then : tmp = tmp Or NT_keys.Rec
        End If
        Return tmp
    End Function

    Private Function NT_conv_joy(ByVal j As Integer) As NT_keys
        Dim tmp As NT_keys = NT_keys.None
        If j And 1 Then : tmp = tmp Or NT_keys.joy_up
        End If
        If j And 2 Then : tmp = tmp Or NT_keys.joy_left
        End If
        If j And 4 Then : tmp = tmp Or NT_keys.joy_down
        End If
        If j And 8 Then : tmp = tmp Or NT_keys.joy_right
        End If
        If j And 16 Then : tmp = tmp Or NT_keys.joy_push
        End If
        Return tmp
    End Function

End Class


''' <summary>
''' Keeps the last braille and sensor state of one external display, so each change passes the
''' complete state on to its NoteTakerKeys instance.
''' </summary>
Friend Class clsExtBrlKeys

    ''' <summary>
    ''' Shared by all instances. Subscribers tell displays apart by the sender set to the display
    ''' device.
    ''' </summary>
    Public Shared Event On_ExternalKeys(ByVal ie As clsDeviceKeys)

    Private WithEvents ntkeys As New NoteTakerKeys
    Private BrlDev As Braille.clsBrlOutDev

    Private BrailleKeys As Integer
    Private SensorKeys As Integer

    Public Sub New(ByVal BrlDevice As Braille.clsBrlOutDev)
        Me.BrlDev = BrlDevice
        BrailleKeys = 0
        SensorKeys = 0
    End Sub

    Public Sub OnDisplayKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        ' Display keys move up by eight bits into the D1 to D6 range. With Keys = 3, the value 768
        ' sets D1 and D2.
        Dim shiftedKeys As Integer = Keys * 256
        ' The Short literal widens with sign extension, so only the six D bits are cleared. Dots,
        ' L, R and higher bits keep their state.
        BrailleKeys = BrailleKeys And &HC0FFS
        BrailleKeys = BrailleKeys Or shiftedKeys
        ntkeys.OnBrailleKeyChange(BrailleKeys, SensorKeys, TimeStamp)
    End Sub

    Public Sub OnSensor(ByVal Sensor As Short, ByVal TimeStamp As Long)
        SensorKeys = Sensor
        ntkeys.OnBrailleKeyChange(BrailleKeys, SensorKeys, TimeStamp)
    End Sub

    ''' <summary>
    ''' These three forward directly to the pronto_keys handlers and do not pass through ntkeys
    ''' chord tracking.
    ''' </summary>
    Public Sub brl_OnBrailleKeys(ByVal Keys As Integer, ByVal TimeStamp As Long)
        pronto_keys_OnBrailleKeys(Keys, TimeStamp)
    End Sub
    Public Sub brl_OnJoystick(ByVal Direction As Integer, ByVal TimeStamp As Long)
        pronto_keys_OnJoystick(Direction, TimeStamp)
    End Sub
    Public Sub brl_OnKey(ByVal Keys As Integer, ByVal TimeStamp As Long)
        pronto_keys_OnSysKey(Keys, TimeStamp)
    End Sub

    ''' <summary>
    ''' Only finished chords are forwarded. Intermediate events from ntkeys are not handled in this
    ''' class.
    ''' </summary>
    Private Sub ntkeys_keysReleased(ByVal ie As clsDeviceKeys) Handles ntkeys.keysReleased
        ie.sender = BrlDev

        RaiseEvent On_ExternalKeys(ie)
    End Sub

End Class
