' Shows live battery readings in a form and records them to a semicolon-separated log file. While
' the form is active, Timer1 refreshes the fields through fill_controls. OK saves the WriteLogFile
' setting only when it changed and switches LogFileTimer to match. Each LogFileTimer tick, and
' each low-battery or shutdown event, calls the shared write_log, which builds one row and hands
' it to write_to_file; write_to_file adds the header only when the file is new.
Imports System.IO
Imports Pronto.ProntoLib2

Friend Class BatterySettings
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()

    End Sub

#End Region
    ''' <summary>
    ''' The FormReader localizes the controls and wires the default and cancel buttons; Timer1_Tick
    ''' checks its Active flag before refreshing.
    ''' </summary>
    Private WithEvents FormReader As FormReader

    Private Sub MyNew()

        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With

        ' InitLogfile runs once, from the constructor, so the power event handlers are attached
        ' once for the life of this form instance.
        CB_WriteLogfile.Enabled = True
        InitLogfile()

        ' Battery level is editable only in conversational style; the current field is editable
        ' only when localization editing is configured.
        If Config.UI_Style = Config.enUI_Style.conversational Then
            TB_Level.Enabled = True
        Else
            TB_Level.Enabled = False
        End If

        TB_Current.Enabled = Config.EditLocalize

    End Sub

    Friend Overloads Sub Show()

        MyBase.Show()
        ' The fields are filled right after showing, so they do not wait for the first Timer1
        ' tick.
        fill_controls()

        CB_WriteLogfile.Checked = Power.PowerSettings.WriteLogFile
        If Config.UI_Style = Config.enUI_Style.conversational Then
            TB_Level.Focus()
        Else
            TB_Charge.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Refreshing runs only while the form has focus; Deactivate stops Timer1 again.
    ''' </summary>
    Private Sub Power_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Timer1.Enabled = True
    End Sub

    Private Sub Power_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Timer1.Enabled = False
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped during the refresh and restarted afterwards, so a slow refresh
        ' cannot overlap the next tick.
        Timer1.Enabled = False
        If FormReader.Active Then
            fill_controls()
        End If
        Timer1.Enabled = True
    End Sub

    Private Sub fill_controls()

        ' If reading Power.Charge throws, the level shows "0%" instead of failing the whole
        ' refresh.
        Try
            TB_Level.Text = (Power.Charge.ToString & "%")
        Catch ex As Exception
            TB_Level.Text = "0%"
        End Try

        ' Only the voltage is formatted with the application culture; the other readings use the
        ' default ToString.
        TB_Voltage.Text = PowerManagement.BatteryVoltage.ToString(Strings.MyCultureInfo)
        TB_Charge.Text = PowerManagement.BatteryCharge.ToString
        TB_Capacity.Text = PowerManagement.BatteryCapacity.ToString
        TB_Current.Text = PowerManagement.Current.ToString
        CB_BattEmpty.Checked = PowerManagement.BattIsEmpty
        CB_ChargeDone.Checked = PowerManagement.ChargeDone

        ' Unit suffixes are added only in conversational style, so in other styles the fields hold
        ' bare numbers.
        If Config.UI_Style = Config.enUI_Style.conversational Then
            TB_Voltage.Text += " volts"
            TB_Charge.Text += " mAh"
            TB_Capacity.Text += " mAh"
            TB_Current.Text += " mA"
        End If
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click

        ' Settings are saved only when the checkbox differs from the stored value; the log timer
        ' is then switched to the new value.
        If CB_WriteLogfile.Checked <> Power.PowerSettings.WriteLogFile Then
            Power.PowerSettings.WriteLogFile = CB_WriteLogfile.Checked

            Power.SaveSettings()
            LogFileTimer.Enabled = Power.PowerSettings.WriteLogFile
        End If

        Me.Hide()

    End Sub


    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    '---------------------BatteryLevel LogFile------------------------------------------
    '-----------------------------------------------------------------------------------
    Private Sub InitLogfile()
        AddHandler Power.LoBattWarning, AddressOf LowBatt
        AddHandler Power.ShutDownWarning, AddressOf ShutDown

        LogFileTimer.Enabled = Power.PowerSettings.WriteLogFile
    End Sub

    Private Sub LowBatt(ByVal percent As Integer)
        write_log("LowBatt " & percent.ToString & "%")
    End Sub

    Private Sub ShutDown(ByVal level As Integer)
        ' Level 0 logs an upcoming shutdown and level 1 logs one in progress; any other level
        ' writes nothing.
        Select Case level
            Case 0
                write_log("Will ShutDown Soon")
            Case 1
                write_log("Is Shutting Down")
        End Select
    End Sub

    Private Sub LogFileTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogFileTimer.Tick
        write_log()
    End Sub

    Friend Shared Sub write_log(Optional ByVal warning As String = "")
        ' When logging is off this returns at once, so event handlers and timer ticks do no work.
        If Power.PowerSettings.WriteLogFile = False Then Exit Sub

        ' Date and time use the short formats of the current culture, so their text depends on the
        ' device's regional settings.
        Dim thistime As System.DateTime = ProntoLib.Clock.LocalTime
        Dim s As String
        s = thistime.ToShortDateString & ";"
        s &= thistime.ToShortTimeString & ";"

        s &= PowerManagement.BatteryVoltage.ToString & ";"

        s &= PowerManagement.Current & ";"


        s &= PowerManagement.BatteryCharge.ToString & ";"

        s &= PowerManagement.BatteryCapacity & ";"

        If PowerManagement.BattIsEmpty = True Then
            s &= "1"
            s &= ";"
        Else
            s &= "0"
            s &= ";"
        End If

        If PowerManagement.ChargeDone = True Then
            s &= "1"
            s &= ";"
        Else
            s &= "0"
            s &= ";"
        End If

        If PowerManagement.ACPower = True Then
            s &= "1"
            s &= ";"
        Else
            s &= " 0"
            s &= ";"
        End If


        Select Case PowerManagement.ChargerState
            Case PowerManagement.ChargerStates.Charge
                s &= "1"
                s &= ";"

            Case PowerManagement.ChargerStates.Done
                s &= "0"
                s &= ";"

            Case Else
                s &= "-1"
                s &= ";"
        End Select


        ' UserChargeState is 2 on AC power with charging done, 1 on AC power otherwise, and 0 on
        ' battery.
        If PowerManagement.ACPower Then
            If PowerManagement.ChargeDone Then
                s &= "2" ' this is buggy, because ChargeDone comes always 1 min to late after switching from cradle to battery
            Else
                s &= "1"
            End If
        Else
            s &= "0"
        End If
        s &= ";"

        s &= Power.Charge.ToString

        ' The Warning field is added for a non-empty warning, and always on devices other than MK2000.
        If warning <> "" OrElse Config.DeviceType <> ProntoLib.DeviceInfo.ProntoDeviceTypes.MK2000 Then
            s &= ";" & warning
        End If

        ' On MK2000 with an empty warning no Warning field is written, so such rows have one field
        ' fewer than the header.
        Dim header As String
        If Config.DeviceType = ProntoLib.DeviceInfo.ProntoDeviceTypes.MK2000 Then
            header = "Date;Time;Voltage(V);Current(mA);Charge(mAh);Capacity(mAh);IsEmpty;IsFull; ACPower;ChargeState;UserChargeState;UserPercent;Warning"
        Else
            If PowerManagement.ADC_IsCalibrated Then
                s &= ";ADC_1"
            Else
                s &= ";ADC_0"
            End If
            ' The progress and completion flags share one field: "BQ_" is followed by two digits,
            ' for example ";BQ_10" when offset calibration is running but not yet complete. The D_
            ' and L_ fields work the same way.
            If PowerManagement.BQ_OffsetCalibrationIsRunning Then
                s &= ";BQ_1"
            Else
                s &= ";BQ_0"
            End If
            If PowerManagement.BQ_IsCalibrated Then
                s &= "1"
            Else
                s &= "0"
            End If
            If PowerManagement.Accu_DischargingInProgress Then
                s &= ";D_1"
            Else
                s &= ";D_0"
            End If
            If PowerManagement.Accu_DischargingComplete Then
                s &= "1"
            Else
                s &= "0"
            End If
            If PowerManagement.Accu_LearningInProgress Then
                s &= ";L_1"
            Else
                s &= ";L_0"
            End If
            If PowerManagement.Accu_LearningComplete Then
                s &= "1"
            Else
                s &= "0"
            End If

            header = "Date;Time;Voltage(V);Current(mA);Charge(mAh);Capacity(mAh);IsEmpty;IsFull; ACPower;ChargeState;UserChargeState;UserPercent;Warning;ADC-calibrated,BQ_cal_progr/compl,Disch_prog/compl,Learn_prog/compl"
        End If

        ' The header is passed on every call but written only when the file is created.
        write_to_file(s, header)
    End Sub


    Private Shared Sub write_to_file(ByVal s As String, ByVal header As String)
        Dim path As String = "\Storage Card\acculog.txt"

        Dim sw As StreamWriter = Nothing
        ' Any exception while opening or writing is swallowed, so a missing or full storage card
        ' never surfaces to the caller.
        Try
            If Not File.Exists(path) Then
                sw = File.AppendText(path)
                sw.WriteLine(header)
            Else
                sw = File.AppendText(path) 'Else open file
            End If
            sw.WriteLine(s) ' write line to logfile
        Catch logex As Exception
        End Try
        ' If AppendText threw, sw is still Nothing; Close then throws, and that exception is
        ' caught here too.
        Try
            sw.Close() ' Close
        Catch ex As Exception
        End Try

    End Sub
End Class
