''' <summary>
''' Monitors the battery and turns readings into warning and suspend events, and also holds the
''' persisted power settings and the localized battery messages. init must run first: it passes the
''' empty and resume thresholds to the power library, loads settings and strings, and starts a
''' one-minute timer. Each tick checks mains power and battery state. While the battery reports
''' empty, the tick switches to one-second checks and moves a shared counter from a first shutdown
''' warning, through a final one, to a suspend request. Charge clamps the library's percentage for
''' display, and percent_warning raises low-battery events when the charge falls through fixed
''' steps.
''' </summary>
Friend Class Power

#Region "    public properties / methods"

    ''' <summary>
    ''' Suspend moves this from ProntoIsOn through SuspendRequested and Suspending to WokeUp, and
    ''' the suspend retry timer stops only once it is back at ProntoIsOn.
    ''' </summary>
    Friend Enum enStatus
        ProntoIsOn
        SuspendRequested
        Suspending
        WokeUp
    End Enum

    Friend Shared Status As enStatus = enStatus.ProntoIsOn

    ''' <summary>
    ''' Depends on init having created the settings instance first.
    ''' </summary>
    Friend Shared Sub SaveSettings()
        FormReader.WriteUserData(settings, "Pronto.xml", "")
    End Sub

#End Region

#Region "    private properties / methods"

    ''' <summary>
    ''' Defaults. The fields are Shared, so AutoPowerOff reads Power.PowerSettings directly rather
    ''' than through the settings instance.
    ''' </summary>
    Friend Class PowerSettings
        Public Shared AutoPowerOffEnabled As Boolean = True
        Public Shared AutoPowerOffMinutes As Integer = 10
        Public Shared AutoPowerOffBeep As Boolean = True

        Public Shared WriteLogFile As Boolean = False

        Public Shared FlashDiskDelaySeconds As Integer = 5
    End Class
    Private Shared settings As PowerSettings

    ''' <summary>
    ''' Default message templates with _X_ and _CHARGESTATE_ placeholders, which init localizes from
    ''' MainMenu.xml.
    ''' </summary>
    Friend Class Power_Strings
        Public Shared accu_X_percent_CHARGESTATE_brl As String = "_X_% accu _CHARGESTATE_"
        Public Shared accu_X_percent_CHARGESTATE_sp As String = "accu _X_ percent, _CHARGESTATE_"
        Public Shared accu_quickcharge As String = "quickcharge"
        Public Shared accu_preservecharge As String = "preservecharge"
        Public Shared accu_warn_X_percent_brl As String = "w: _X_% accu please charge!"
        Public Shared accu_warn_X_percent_sp As String = "accu _X_ percent, please charge!"
        Public Shared accu_switchoff_soon_brl As String = "w: switching off soon!"
        Public Shared accu_switchoff_soon_sp As String = "Pronto will switch off soon!"
        Public Shared accu_switchoff_now_brl As String = "w: off! Charge!"
        Public Shared accu_switchoff_now_sp As String = "Pronto is switching off! Please charge!"

    End Class
    Friend Shared strings As Power_Strings

#End Region

#Region "    Init"

    ''' <summary>
    ''' Config holds millivolts, which are converted to volts, so Battery_mV_Empty = 7250 gives
    ''' 7.25, and a zero value selects the per-device default; init passes the result to the library
    ''' as BattEmptyVoltage.
    ''' </summary>
    Private Shared Function WarningVoltage() As Double
        If Config.Battery_mV_Empty <> 0 Then
            WarningVoltage = Config.Battery_mV_Empty / 1000
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.Pronto3G__zagros_ Then
            WarningVoltage = 3.65 '3.646
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.MobileBraille_ Then
            WarningVoltage = 7.25 '7.244
        Else
            WarningVoltage = 7.2
        End If
    End Function
    ''' <summary>
    ''' Lies between the warning and suspend levels in every default set, e.g. 3.65 &gt; 3.62 &gt;
    ''' 3.59 for the Pronto3G type; crossing it gives the first shutdown warning.
    ''' </summary>
    Private Shared Function SuspendWarningVoltage() As Double
        If Config.Battery_mV_SuspendWarning <> 0 Then
            SuspendWarningVoltage = Config.Battery_mV_SuspendWarning / 1000
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.Pronto3G__zagros_ Then
            SuspendWarningVoltage = 3.62 '3.6178
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.MobileBraille_ Then
            SuspendWarningVoltage = 7.2
        Else
            SuspendWarningVoltage = 7.1
        End If
    End Function
    ''' <summary>
    ''' At or below this level the tick raises the final shutdown warning and starts the countdown
    ''' to a suspend request.
    ''' </summary>
    Private Shared Function SuspendVoltage() As Double
        If Config.Battery_mV_Suspend <> 0 Then
            SuspendVoltage = Config.Battery_mV_Suspend / 1000
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.Pronto3G__zagros_ Then
            SuspendVoltage = 3.59 '3.5913
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.MobileBraille_ Then
            SuspendVoltage = 7.15 '7.1517
        Else
            SuspendVoltage = 7
        End If
    End Function
    ''' <summary>
    ''' The defaults equal the warning level, so the library is given the same voltage for resuming
    ''' as for empty.
    ''' </summary>
    Private Shared Function ResumeVoltage() As Double
        If Config.Battery_mV_Resume <> 0 Then
            ResumeVoltage = Config.Battery_mV_Resume / 1000
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.Pronto3G__zagros_ Then
            ResumeVoltage = 3.65 '3.646
        ElseIf Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.MobileBraille_ Then
            ResumeVoltage = 7.25 '7.244
        Else
            ResumeVoltage = 7.2
        End If
    End Function


    ''' <summary>
    ''' A PIC communication failure is logged and not rethrown, so settings, strings and the timer
    ''' are still set up.
    ''' </summary>
    Public Shared Sub init()
        Try
            Pronto.ProntoLib2.PowerManagement.BattEmptyVoltage = WarningVoltage()
            Pronto.ProntoLib2.PowerManagement.ResumeVoltage = ResumeVoltage()
        Catch ex As Exception
            Globals.err_file.write("Error: PIC-communication in Power.init(): " & ex.ToString, False)
        End Try
        settings = New PowerSettings
        FormReader.ReadUserData(settings, "Pronto.xml", "")

        strings = New Power_Strings
        FormReader.LocalizeStrings_Shared(strings, "MainMenu.xml", "", Nothing)

        PowerManagementTimer = New Timer
        PowerManagementTimer.Interval = 60000
        PowerManagementTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Restarts the shutdown countdown from zero; without it cnt would stay at 6 and the next tick
    ''' would request suspend again.
    ''' </summary>
    Public Shared Sub init_after_suspend()
        cnt = 0
    End Sub

#End Region

#Region "    Charge_Status"

    ''' <summary>
    ''' Returns 0 only when the battery is empty or the library call fails, otherwise at least 1;
    ''' e.g. ChargePercent 100 with ACPower true and ChargeDone false gives 99, so a full reading
    ''' shows only when charging is done or the device is off mains.
    ''' </summary>
    Public Shared Function Charge() As Integer
        If ProntoLib2.PowerManagement.BattIsEmpty Then Return 0
        Try
            Charge = ProntoLib2.PowerManagement.ChargePercent
            If Charge <= 0 Then Charge = 1
            If Charge >= 100 Then
                If ProntoLib2.PowerManagement.ChargeDone Or Not ProntoLib2.PowerManagement.ACPower Then
                    Charge = 100
                Else
                    Charge = 99
                End If
            End If
        Catch ex As Exception
            Globals.err_file.write("Error at Charge()", False)
            Return 0
        End Try
    End Function

#End Region

#Region "    Check BatteryState / Power-Management Events"

    Public Delegate Sub LoBattWarningEventHandler(ByVal percent As Integer)
    Public Shared Event LoBattWarning As LoBattWarningEventHandler
    Public Delegate Sub ShutDownWarningEventHandler(ByVal level As Integer)
    Public Shared Event ShutDownWarning As ShutDownWarningEventHandler
    Public Delegate Sub RequestSuspendEventHandler()
    Public Shared Event RequestSuspend As RequestSuspendEventHandler

    Private Shared WithEvents PowerManagementTimer As Timer

    ''' <summary>
    ''' 0 = normal, 1 = first shutdown warning given, 2 to 5 = ticks counted after the final
    ''' warning, 6 = RequestSuspend on every tick until init_after_suspend resets it.
    ''' </summary>
    Private Shared cnt As Integer = 0
    Private Shared Sub PowerManagementTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PowerManagementTimer.Tick
        Try
            ' The counter checks come before the mains check, so connecting power after the final
            ' warning does not cancel it: from cnt = 2 the ticks go to 3, 4, 5 and 6, and the
            ' fifth tick raises RequestSuspend, about five seconds after the warning.
            If cnt = 6 Then
                RaiseEvent RequestSuspend()
            ElseIf cnt >= 2 Then
                cnt += 1
            ElseIf ProntoLib2.PowerManagement.ACPower Then
                'Power is Connected. Everything OK, 
                'reset 2-stage suspend
                cnt = 0
                PowerManagementTimer.Interval = 60000
            ElseIf ProntoLib2.PowerManagement.BattIsEmpty Then
                ' One-second checks while the battery reports empty.
                PowerManagementTimer.Interval = 1000
                percent_warning()
                ' The lower level is tested first, so a voltage below both raises only level 1;
                ' above both, cnt keeps its value.
                If ProntoLib2.PowerManagement.BatteryVoltage <= SuspendVoltage() Then
                    RaiseEvent ShutDownWarning(1)
                    cnt = 2
                ElseIf ProntoLib2.PowerManagement.BatteryVoltage <= SuspendWarningVoltage() Then
                    ' Level 0 is raised once, and later ticks at that voltage keep cnt at 1
                    ' without repeating it.
                    If cnt = 0 Then
                        RaiseEvent ShutDownWarning(0)
                    End If
                    cnt = 1
                End If
            Else
                'Power is not connected.
                PowerManagementTimer.Interval = 60000
                percent_warning()
                cnt = 0
            End If
        Catch ex As Exception
            Globals.err_file.write("Error at PowerManagementTimer_Tick()", False)
        End Try
    End Sub

    ''' <summary>
    ''' ec keeps the previous reading between calls and starts at 0, so the first call never raises
    ''' a step warning.
    ''' </summary>
    Private Shared Sub percent_warning()
        Dim values() As Integer = {10, 5, 3, 2, 1}
        Static ec As Integer = 0
        Try
            Dim percent As Integer = Pronto.ProntoLib2.PowerManagement.ChargePercent
            ' A non-positive reading is reported only when it is lower than the previous one, e.g.
            ' 3 then 0, with -1 if the battery is flagged empty and otherwise 1.
            If percent <= 0 Then
                'Error-situation.
                If percent < ec Then
                    If Pronto.ProntoLib2.PowerManagement.BattIsEmpty Then
                        RaiseEvent LoBattWarning(-1)
                    Else
                        RaiseEvent LoBattWarning(1)
                    End If
                End If
            Else
                ' At most one event per call: previous 12 and now 4 crosses both 10 and 5 but
                ' raises LoBattWarning(4) once.
                For Each valeur As Integer In values
                    If ec > valeur And percent <= valeur Then
                        RaiseEvent LoBattWarning(percent)
                        Exit For
                    End If
                Next
            End If
            ' Not reached when the library throws, so the old reading stays for the next
            ' comparison.
            ec = percent
        Catch ex As Exception
            Globals.err_file.write("Error at percent_warning()", False)
        End Try
    End Sub

#End Region

End Class
