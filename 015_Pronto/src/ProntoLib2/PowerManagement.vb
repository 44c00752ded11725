' Exposes battery and charger readings and calibration controls as shared members that query or
' call ProntoLib.Battery on every access and keep no state of their own. Voltages are converted
' between the library's integer values and volts by a factor of 1000 in both directions. The
' calibration and learning start and stop calls discard any exception the library throws, so
' callers learn the outcome only by polling the matching status properties.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace ProntoLib2
Public Class PowerManagement

    ''' <summary>
    ''' Fault is declared, but ChargerState maps the library's Charging flag only to Charge or Done.
    ''' </summary>
    Public Enum ChargerStates
        Charge
        Done
        Fault
    End Enum
    ''' <summary>
    ''' The library value is divided by 1000.0, so a reading of 3700 gives 3.7.
    ''' </summary>
    Public Shared ReadOnly Property BatteryVoltage() As Double
        Get
            Return ProntoLib.Battery.CurrentState.Voltage / 1000.0
        End Get
    End Property

    Public Shared ReadOnly Property BatteryCharge() As Integer
        Get
            Return ProntoLib.Battery.CurrentState.Charge
        End Get
    End Property

    Public Shared ReadOnly Property BatteryCapacity() As Integer
        Get
            Return ProntoLib.Battery.CurrentState.Capacity
        End Get
    End Property

    Public Shared ReadOnly Property Current() As Integer
        Get
            Return ProntoLib.Battery.CurrentState.Current
        End Get
    End Property

    Public Shared ReadOnly Property ACPower() As Boolean
        Get
            Return ProntoLib.Battery.CurrentState.ACConnected
        End Get
    End Property

    ''' <summary>
    ''' Any state that is not charging reports Done, whether the battery is full or the charger is
    ''' unplugged.
    ''' </summary>
    Public Shared ReadOnly Property ChargerState() As ChargerStates
        Get
            If ProntoLib.Battery.CurrentState.Charging Then
                Return ChargerStates.Charge
            Else
                Return ChargerStates.Done
            End If
        End Get
    End Property

    Public Shared ReadOnly Property ChargePercent() As Integer
        Get
            Dim charge As Integer = ProntoLib.Battery.CurrentState.Charge
            Dim capacity As Integer = ProntoLib.Battery.CurrentState.Capacity

            ' Guards the division below against a zero or negative capacity, which would divide by
            ' zero or flip the sign, and reports such a battery as full.
            If (capacity <= 0) Then
                Return 100
            End If

            ' Multiplication binds before integer division, so charge 1234 and capacity 2000 give
            ' 123400 \ 2000 = 61, truncated rather than rounded.
            Dim percent As Integer = 100 * charge \ capacity

            If (percent < 0) Then
                percent = 0
            End If

            ' A charge reported above capacity, for example 2100 of 2000, yields 105 before this
            ' clamp.
            If (percent > 100) Then
                percent = 100
            End If

            Return percent
        End Get
    End Property

    Public Shared ReadOnly Property ChargeDone() As Boolean
        Get
            Return ProntoLib.Battery.Calibration.BatteryFull
        End Get
    End Property

    Public Shared ReadOnly Property BattIsEmpty() As Boolean
        Get
            Return ProntoLib.Battery.CurrentState.BatteryEmpty
        End Get
    End Property

    ''' <summary>
    ''' The setter converts back with CInt(value * 1000), which rounds to the nearest integer, so
    ''' 3.45 is stored as 3450 and anything finer than a thousandth is lost.
    ''' </summary>
    Public Shared Property BattEmptyVoltage() As Double
        Get
            Return ProntoLib.Battery.Calibration.EmptyVoltageLevel / 1000.0
        End Get
        Set(ByVal value As Double)
            ProntoLib.Battery.Calibration.EmptyVoltageLevel = CInt(value * 1000)
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the library's SuspendVoltageLevel, using the same factor of 1000 as
    ''' BattEmptyVoltage.
    ''' </summary>
    Public Shared Property ResumeVoltage() As Double
        Get
            Return ProntoLib.Battery.Calibration.SuspendVoltageLevel / 1000.0
        End Get
        Set(ByVal value As Double)
            ProntoLib.Battery.Calibration.SuspendVoltageLevel = CInt(value * 1000)
        End Set
    End Property

    Public Shared ReadOnly Property ADC_IsCalibrated() As Boolean
        Get
            Return ProntoLib.Battery.Calibration.VoltageReferenceCalibrated
        End Get
    End Property

    Public Shared ReadOnly Property BQ_IsCalibrated() As Boolean
        Get
            Return ProntoLib.Battery.Calibration.CalibrationProcessComplete
        End Get
    End Property

    Public Shared ReadOnly Property BQ_OffsetCalibrationIsRunning() As Boolean
        Get
            Return ProntoLib.Battery.Calibration.CalibrationProcessRunning
        End Get
    End Property

    ''' <summary>
    ''' Any exception from the library is caught and dropped, so a failed start returns like a
    ''' successful one; poll BQ_OffsetCalibrationIsRunning or BQ_IsCalibrated to learn the result.
    ''' </summary>
    Public Shared Sub BQ_StartCalibration()
        Try
            ProntoLib.Battery.Calibration.StartCalibrationProcess()
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared Sub BQ_StopCalibration()
        Try
            ProntoLib.Battery.Calibration.StopCalibrationProcess()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions are discarded here too, so Accu_LearningInProgress and Accu_LearningComplete are
    ''' the only way to see the actual state.
    ''' </summary>
    Friend Shared Sub Accu_StartLearningProcess()
        Try
            ProntoLib.Battery.Calibration.StartLearningProcess()
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared Sub Accu_StopLearningProcess()
        Try
            ProntoLib.Battery.Calibration.StopLearningProcess()
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared ReadOnly Property Accu_LearningInProgress As Boolean
        Get
            Return ProntoLib.Battery.Calibration.LearningProcessRunning
        End Get
    End Property

    Friend Shared ReadOnly Property Accu_LearningComplete As Boolean
        Get
            Return ProntoLib.Battery.Calibration.LearningProcessComplete
        End Get
    End Property

    Friend Shared ReadOnly Property Accu_DischargingInProgress As Boolean
        Get
            ' The library member is spelled DischargeProcessRunnning, and the call must match that
            ' spelling exactly.
            Return ProntoLib.Battery.Calibration.DischargeProcessRunnning
        End Get
    End Property

    Friend Shared ReadOnly Property Accu_DischargingComplete As Boolean
        Get
            Return ProntoLib.Battery.Calibration.DischargeProcessComplete
        End Get
    End Property
End Class
End Namespace
