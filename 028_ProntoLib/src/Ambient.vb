Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

''' <summary>
''' Ambient implements methods for recieving Pressure, Temperature and Compass data from IrDA transceiver.
''' </summary>
''' <version> 5.0 </version>
Public Class Ambient

    ''' <summary>
    ''' Stores compass calibration data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CompassCalibrationData
        ''' <summary>Minimal compass X value.</summary>
        Public Xmin As Integer = Integer.MaxValue
        ''' <summary>Maximum compass X value.</summary>
        Public Xmax As Integer = Integer.MinValue
        ''' <summary>Mininum compass Y value.</summary>
        Public Ymin As Integer = Integer.MaxValue
        ''' <summary>Maximum compass Y value.</summary>
        Public Ymax As Integer = Integer.MinValue
        ''' <summary>X scale factor</summary>
        Public Xsf As Double = 1
        ''' <summary>Y scale factor</summary>
        Public Ysf As Double = 1
        ''' <summary>X ofsset</summary>
        Public Xoff As Double = 0
        ''' <summary>Y offset</summary>
        Public Yoff As Double = 0
        ''' <summary>
        ''' Saves calibration data.
        ''' </summary>
        ''' <param name="Path">The name of the XML file where calibration data will be stored.
        ''' <para>It should start with '\' character, like</para>
        ''' <para>Save("\filename.xml")</para></param>
        ''' <remarks></remarks>
        Public Sub Save(Optional ByVal Path As String = "\compass_calibration.xml")
            Dim SaveData As New XmlSerializer(GetType(CompassCalibrationData))
            ' Path is appended directly to the user directory, so it needs its leading backslash.
            ' The serializer writes the public fields.
            Dim tw As New XmlTextWriter(Utilities.UserDirectory + Path, New UTF8Encoding)
            SaveData.Serialize(tw, Me)
            tw.Close()
        End Sub

        ''' <summary>
        ''' Loads calibration data.
        ''' </summary>
        ''' <param name="Path">The name of the XML file where calibration data stored.
        ''' <para>It should start with '\' character, like</para>
        ''' <para>Load("\filename.xml")</para></param>
        ''' <returns>CompassCalibrationData instance</returns>
        ''' <remarks></remarks>
        Public Shared Function Load(Optional ByVal Path As String = "\compass_calibration.xml") As CompassCalibrationData
            ' Any failure, such as a missing or unreadable file, yields a default instance with no
            ' samples, so Recalibrate does nothing until readings arrive.
            Try
                Dim LoadData As New XmlSerializer(GetType(CompassCalibrationData))
                Using sr As New StreamReader(Utilities.UserDirectory + Path)
                    Dim Obj As CompassCalibrationData = LoadData.Deserialize(sr)
                    Return Obj
                End Using
            Catch ex As Exception
                Return New CompassCalibrationData
            End Try
        End Function

        ''' <summary>
        ''' Reset calibration data and (optionaly) save calibration data to file.
        ''' </summary>
        ''' <param name="Save">If it is true then save calibration data to file.</param>
        ''' <remarks></remarks>
        Public Sub ResetCalibration(Optional ByVal Save As Boolean = True)
            ' The min fields start at MaxValue and the max fields at MinValue, so the first sample
            ' after a reset becomes both the min and the max.
            Xmin = Integer.MaxValue
            Xmax = Integer.MinValue
            Ymin = Integer.MaxValue
            Ymax = Integer.MinValue
            Xsf = 1
            Ysf = 1
            Xoff = 0
            Yoff = 0
            If Save Then Me.Save()
        End Sub

        ''' <summary>
        ''' Calculate compass calibration data based on obtained min/max X,Y values.
        ''' </summary>
        ''' <param name="Save">If it is true then save calibration data to file.</param>
        ''' <remarks></remarks>
        Public Sub Recalibrate(Optional ByVal Save As Boolean = True)
            ' Any axis still holding its start value means no compass sample has been seen, so the
            ' current scale and offset are left as they are.
            If Xmin = Integer.MaxValue Then Return
            If Xmax = Integer.MinValue Then Return
            If Ymin = Integer.MaxValue Then Return
            If Ymax = Integer.MinValue Then Return

            Xsf = 1
            Ysf = 1

            ' Each scale is the ratio of the other axis range to this one, clamped to at least 1,
            ' so only the axis with the smaller range is stretched. An axis with no range keeps
            ' scale 1, which also avoids dividing by zero.
            If Xmax <> Xmin Then
                Xsf = CDbl(Ymax - Ymin) / CDbl(Xmax - Xmin)
                If Xsf < 1 Then Xsf = 1
            End If

            If Ymax <> Ymin Then
                Ysf = CDbl(Xmax - Xmin) / CDbl(Ymax - Ymin)
                If Ysf < 1 Then Ysf = 1
            End If

            ' The offset is multiplied by the scale because it is added after X is scaled, so the
            ' midpoint of the range maps to 0. Example: X from -100 to 300 and Y from -50 to 150
            ' give Xsf 1 and Ysf 2, so Xoff = (200 - 300) * 1 = -100 and Yoff = (100 - 150) * 2 =
            ' -100.
            Xoff = ((Xmax - Xmin) / 2 - Xmax) * Xsf
            Yoff = ((Ymax - Ymin) / 2 - Ymax) * Ysf

            If Save Then
                Me.Save()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Loads calibration data for Pressure and Temperature.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class PTCalibrationData
        Protected cd As NativeStructures.AMBIENT_CAL_PARAMS
        Public sens1 As Integer
        Public off1 As Integer
        Public tcs As Integer
        Public tco As Integer
        Public tref As Integer
        Public tempsens As Integer


        Public Sub New()
            cd = DriverAPI.AmbientCalibrationParameters
            ' Each value is a bit field unpacked from the four driver words. The masks keep every
            ' result small enough for Short.
            sens1 = CType(cd.cal_data_0 >> 1 And &H7FFF, Short)
            ' off1 is 12 bits: the low 6 bits of cal_data_2 are the high half and the low 6 bits
            ' of cal_data_3 are the low half.
            off1 = CInt((cd.cal_data_2 And &H3F) << 6) Or CInt(cd.cal_data_3 And &H3F)
            tcs = CType(cd.cal_data_3 >> 6 And &H3FF, Short)
            tco = CType(cd.cal_data_2 >> 6 And &H3FF, Short)
            ' tref is 11 bits: 10 bits from cal_data_1, with bit 0 of cal_data_0 as bit 10.
            tref = CType(cd.cal_data_1 >> 6 And &H3FF, Short) Or CInt((cd.cal_data_0 And 1) << 10)
            tempsens = CType(cd.cal_data_1 And &H3F, Short)
        End Sub
    End Class

    ''' <summary>
    ''' Shared property, stores compass calibration data.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ccd As CompassCalibrationData = CompassCalibrationData.Load
    ''' <summary>
    ''' Shared property, stores Pressure and Temperature calibration data.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ptcd As New PTCalibrationData

    ''' <summary>
    ''' This event occurs when compass bearing angle is available.
    ''' </summary>
    ''' <param name="Angle">Obtained compass angle converted to Double.</param>
    ''' <remarks></remarks>
    Public Shared Event OnCompassAvailable(ByVal Angle As Double)
    ''' <summary>
    ''' This event occurs when atmospheric pressure value is available.
    ''' </summary>
    ''' <param name="Pressure">Obtained pressure value converted to Double.</param>
    ''' <remarks></remarks>
    Public Shared Event OnPressureAvailable(ByVal Pressure As Double)
    ''' <summary>
    ''' This event occurs when atmospheric pressure and temperature raw values are available.
    ''' </summary>
    ''' <param name="RawPressure">Obtained raw pressure value converted to Integer.</param>
    ''' <param name="RawTemperature">Obtained raw temperature value converted to Integer.</param>
    ''' <remarks></remarks>
    Public Shared Event OnRawPressAndRawTemp(ByVal RawPressure As Integer, ByVal RawTemperature As Integer)
    ''' <summary>
    ''' This event occurs when temperature value is available.
    ''' </summary>
    ''' <param name="Temperature">Obtained temperature value converted to Double.</param>
    ''' <remarks></remarks>
    Public Shared Event OnTemperatureAvailable(ByVal Temperature As Double)
    ''' <summary>
    ''' This event occurs when compass reading X and Y raw values are available.
    ''' </summary>
    ''' <param name="X">Obtained compass X raw value.</param>
    ''' <param name="Y">Obtained compass Y raw value.</param>
    ''' <remarks></remarks>
    Public Shared Event OnCompassXYAvailable(ByVal X As Integer, ByVal Y As Integer)
    ''' <summary>
    ''' This event occurs when maximum or minimum compass X and Y values changed.
    ''' </summary>
    ''' <param name="Xmin">Minimum compass X value.</param>
    ''' <param name="Xmax">Maximum compass X value.</param>
    ''' <param name="Ymin">Minimum compass Y value.</param>
    ''' <param name="Ymax">Maximum compass Y value.</param>
    ''' <remarks></remarks>
    Public Shared Event OnCompassMiniMaxChanged(ByVal Xmin As Integer, ByVal Xmax As Integer, ByVal Ymin As Integer, ByVal Ymax As Integer)

    ''' <summary>
    ''' This method raises IrDA dongle to start obtaining the pressure and temperature data in background.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RequestPressureAndTemperature()
        ' The call only starts the request. Values arrive later through OnDeviceEvent as events.
        DriverAPI.AmbientRequest()
    End Sub

    ''' <summary>
    ''' This method raises IrDA dongle to start obtaining the compass bearing angle in background.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RequestCompass()
        DriverAPI.CompassRequest()
    End Sub

    ''' <summary>
    ''' This method resets compass calibration data to the default state and saves them to file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ResetCompassCalibration()
        ccd.ResetCalibration(True)
    End Sub

    ''' <summary>
    ''' This mwthod recalculates compass calibration data based on measured min/max X,Y values and saves them to file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub RecalibrateCompass()
        ccd.Recalibrate(True)
    End Sub

    ''' <summary>
    ''' This is an internal method. Please do not call it directly.
    ''' </summary>
    ''' <param name="DevEvent">Internal.</param>
    ''' <remarks></remarks>
    Private Shared Sub OnDeviceEvent(ByVal DevEvent As DeviceEvent)

        With DevEvent
            ' Events with other ids are ignored.
            Select Case .Id
                Case NativeConstants.DRV_EVENT_ID.EVID_AMBIENT_DATA
                    Dim ed As NativeStructures.AMBIENT_EV_DATA = .Data

                    RaiseEvent OnRawPressAndRawTemp(ed.pressure, ed.temperature)

                    ' ----- temperature -------------
                    ' dt = D2 - Tref (20224)
                    Dim Tref As Integer = 8 * ptcd.tref + 20224
                    ' dt is reused by the pressure step below, so the temperature must be computed
                    ' first.
                    Dim dt As Integer = ed.temperature - Tref
                    ' TEMP = 200 + (dt * (TEMPSENS + 50)) / 1024, in 0.1 C
                    Dim Temperature As Double = (200 + dt * (ptcd.tempsens + 50) / 1024) / 10

                    RaiseEvent OnTemperatureAvailable(Temperature)

                    ' -------- pressure --------------
                    ' OFF = OFF1 * 2^2 + (TCO - 512) * dt / 2^12
                    Dim Offset As Double = ptcd.off1 * 4 + (ptcd.tco - 512) * dt / 4096

                    ' SENS = SENS1 + ((TCS * dt) / (2 ^ 10))  + (6144 * 4)
                    Dim Sensivity As Double = ptcd.sens1 + ptcd.tcs * dt / 1024 + 24576

                    ' P = (((SENS * D1) / 2 ^ 14) - OFF) / 10
                    '   = (((SENS * D1) / 2 ^ 15 * 2 - OFF) / 10
                    ' D1 = 7168 = 16 * 448
                    '   = ((((SENS * (D1 - 7168)) / 2 ^ 15 * 2) - OFF) / 10
                    Dim D1 As Double
                    Dim P3 As Double
                    Dim P4 As Double
                    D1 = ed.pressure

                    P3 = Sensivity * (D1 - 7168) / 16384
                    P4 = P3 - Offset
                    ' With D1 = 7168 and an offset of 0, P4 is 0 and the result is 2500 / 10 =
                    ' 250.
                    Dim Pressure As Double = (((P4 * 10) / 32) + 2500) / 10

                    RaiseEvent OnPressureAvailable(Pressure)

                Case NativeConstants.DRV_EVENT_ID.EVID_COMPASS_DATA
                    Dim Angle As Double
                    Dim Edata As NativeStructures.COMPASS_EV_DATA = .Data

                    ' At first, handle compass min/max
                    Dim X, Y As Integer

                    X = Edata.cx
                    Y = Edata.cy

                    ' For this device type the axes are turned a quarter turn, (X, Y) becoming (Y,
                    ' -X). This happens before min/max tracking, so the stored calibration belongs
                    ' to the turned frame.
                    If DeviceInfo.DeviceType = DeviceInfo.ProntoDeviceTypes.PRONTO_40 Then
                        ' Pronto 4.0 requires X,Y change
                        Dim OldX As Integer = X
                        X = Y
                        Y = -OldX
                    End If

                    RaiseEvent OnCompassXYAvailable(X, Y)

                    Dim MinMaxChanged As Boolean = False

                    ' Min/max only widen here and are kept in memory only. Scale and offset are
                    ' not recomputed or saved until RecalibrateCompass runs.
                    If ccd.Xmin > X Then
                        ccd.Xmin = X
                        MinMaxChanged = True
                    End If
                    If ccd.Xmax < X Then
                        ccd.Xmax = X
                        MinMaxChanged = True
                    End If
                    If ccd.Ymin > Y Then
                        ccd.Ymin = Y
                        MinMaxChanged = True
                    End If
                    If ccd.Ymax < Y Then
                        ccd.Ymax = Y
                        MinMaxChanged = True
                    End If

                    If MinMaxChanged Then
                        RaiseEvent OnCompassMiniMaxChanged(ccd.Xmin, ccd.Xmax, ccd.Ymin, ccd.Ymax)
                    End If

                    ' obtain true X,Y
                    Dim tx, ty As Double
                    tx = X * ccd.Xsf + ccd.Xoff
                    ty = Y * ccd.Ysf + ccd.Yoff

                    ' The angle is measured clockwise from +Y, with +X at 90. Example: tx = 1, ty
                    ' = 1 gives 45, and tx = -1, ty = 1 gives 315. If both tx and ty are 0, no
                    ' branch matches and Angle stays 0.
                    If tx = 0 And ty > 0 Then
                        Angle = 0
                    ElseIf tx = 0 And ty < 0 Then
                        Angle = 180
                    ElseIf tx > 0 AndAlso ty >= 0 Then
                        Angle = 90 + Math.Atan(ty / tx) * -180 / Math.PI
                    ElseIf tx < 0 AndAlso ty >= 0 Then
                        Angle = 270 + Math.Atan(ty / tx) * -180 / Math.PI
                    ElseIf tx < 0 AndAlso ty < 0 Then
                        Angle = 270 + Math.Atan(ty / tx) * -180 / Math.PI
                    ElseIf tx > 0 AndAlso ty < 0 Then
                        Angle = 90 + Math.Atan(ty / tx) * -180 / Math.PI
                    End If

                    ' The tx < 0 branches approach 360 as tx nears 0, so this folds 360 back to 0.
                    If Angle >= 360 Then Angle -= 360

                    RaiseEvent OnCompassAvailable(Angle)
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Object initializer, subscribes to the ProntoInputEx.OnDeviceEvent after compass calibration data are loaded from file and PT calibration data from the driver.
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' The shared field initializers run before this line, so the compass file is loaded and
        ' the driver calibration is read before any event can arrive.
        AddHandler ProntoInputEx.OnDeviceEvent, AddressOf OnDeviceEvent
    End Sub

End Class
