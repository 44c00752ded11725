''' <summary>
''' The battery as the driver reports it: its current state and its calibration.
''' </summary>
Public Class Battery

    ''' <summary>
    ''' The private constructor keeps Battery from being created; all its readings and commands are
    ''' shared members of the two nested classes.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Live readings. Each property goes through DriverAPI.BatteryParameters on every access, and
    ''' nothing is cached in this class, so two reads in a row may report different moments.
    ''' </summary>
    Public Class CurrentState
        Private Sub New()
        End Sub

        ''' <summary>Millivolts.</summary>
        Public Shared ReadOnly Property Voltage() As Integer
            Get
                ' The value is returned exactly as DriverAPI reports it, with no scaling or
                ' conversion here.
                Return DriverAPI.BatteryParameters.Voltage
            End Get
        End Property

        ''' <summary>Milliamperes.</summary>
        Public Shared ReadOnly Property Current() As Integer
            Get
                ' The value is passed through unchanged, and no sign or scaling is applied here,
                ' so its direction convention is whatever DriverAPI reports.
                Return DriverAPI.BatteryParameters.Current
            End Get
        End Property

        ''' <summary>
        ''' Capacity and Charge carry no unit in this code; they are returned as the driver
        ''' parameters hold them.
        ''' </summary>
        Public Shared ReadOnly Property Capacity() As Integer
            Get
                Return DriverAPI.BatteryParameters.Capacity
            End Get
        End Property

        Public Shared ReadOnly Property Charge() As Integer
            Get
                Return DriverAPI.BatteryParameters.Charge
            End Get
        End Property

        ''' <summary>
        ''' The three flags below are independent reads of the same driver parameters, and this
        ''' class applies no consistency between them.
        ''' </summary>
        Public Shared ReadOnly Property ACConnected() As Boolean
            Get
                Return DriverAPI.BatteryParameters.ACConnected
            End Get
        End Property

        Public Shared ReadOnly Property Charging() As Boolean
            Get
                Return DriverAPI.BatteryParameters.Charging
            End Get
        End Property

        Public Shared ReadOnly Property BatteryEmpty() As Boolean
            Get
                Return DriverAPI.BatteryParameters.BatteryEmpty
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Calibration groups three things: status flags read from DriverAPI.BatteryCalibration, two
    ''' voltage thresholds that can be read and written through DriverAPI, and start/stop commands
    ''' for the calibration and learning processes.
    ''' </summary>
    Public Class Calibration
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property BatteryFull() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.BatteryFull
            End Get
        End Property

        Public Shared ReadOnly Property VoltageReferenceCalibrated() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.VoltageReferenceCalibrated
            End Get
        End Property

        ''' <summary>
        ''' The public names differ from the driver fields. CalibrationProcess* maps to the
        ''' MonitoringChipCalibration* fields, and LearningProcess* maps to the
        ''' BatteryLearningCapacityProcess* fields.
        ''' </summary>
        Public Shared ReadOnly Property CalibrationProcessComplete() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.MonitoringChipCalibrationComplete
            End Get
        End Property

        Public Shared ReadOnly Property CalibrationProcessRunning() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.MonitoringChipCalibrationRunning
            End Get
        End Property

        Public Shared ReadOnly Property LearningProcessRunning() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.BatteryLearningCapacityProcessRunning
            End Get
        End Property

        Public Shared ReadOnly Property LearningProcessComplete() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.BatteryLearningCapacityProcessComplete
            End Get
        End Property

        ''' <summary>
        ''' The property name is spelled with three n's, and callers must use it as spelled.
        ''' </summary>
        Public Shared ReadOnly Property DischargeProcessRunnning() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.BatteryDischargeProcessRunning
            End Get
        End Property

        Public Shared ReadOnly Property DischargeProcessComplete() As Boolean
            Get
                Return DriverAPI.BatteryCalibration.BatteryDischargeProcessComplete
            End Get
        End Property

        ''' <summary>Millivolts.</summary>
        Public Shared Property EmptyVoltageLevel() As Integer
            Get
                Return DriverAPI.BatteryEmptyVoltage
            End Get
            Set(ByVal value As Integer)
                ' The value goes straight to DriverAPI with no range check in this class, so any
                ' validation is left to DriverAPI or the driver.
                DriverAPI.BatteryEmptyVoltage = value
            End Set
        End Property

        ''' <summary>Millivolts.</summary>
        Public Shared Property SuspendVoltageLevel() As Integer
            Get
                Return DriverAPI.BatterySuspendVoltage
            End Get
            Set(ByVal value As Integer)
                ' As with EmptyVoltageLevel, the value is written through without checks here.
                DriverAPI.BatterySuspendVoltage = value
            End Set
        End Property

        ''' <summary>
        ''' Start and Stop share one toggle call and differ only in the flag. Nothing here checks
        ''' whether a process is already running, so read CalibrationProcessRunning first if that
        ''' matters.
        ''' </summary>
        Public Shared Sub StartCalibrationProcess()
            DriverAPI.ToggleBatteryCalibrationProcess(True)
        End Sub

        Public Shared Sub StopCalibrationProcess()
            DriverAPI.ToggleBatteryCalibrationProcess(False)
        End Sub

        ''' <summary>
        ''' The learning process follows the same pattern: one toggle call, with True to start and
        ''' False to stop.
        ''' </summary>
        Public Shared Sub StartLearningProcess()
            DriverAPI.ToggleBatteryLearningProcess(True)
        End Sub

        Public Shared Sub StopLearningProcess()
            DriverAPI.ToggleBatteryLearningProcess(False)
        End Sub
    End Class

End Class
