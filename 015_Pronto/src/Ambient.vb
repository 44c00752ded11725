''' <summary>
''' Passes temperature, pressure, altitude and compass readings from ProntoLib.Ambient through a
''' first-in-first-out queue, with at most one device request outstanding at a time. Each Requ* call
''' or SetAltitude queues an entry, mutes every older entry and calls update, which issues the
''' device request for the head entry. The device events reach OnValueAvailable, which converts the
''' value, calls back the head entry only if it is unmuted, then dequeues it and starts the next
''' one. Altitude comes from a piecewise-linear pressure table corrected by offsets in settings,
''' which are kept in Pronto.xml.
''' </summary>
Friend Class Ambient


#Region " ----------- To Be Impl by Client -----------"
    ''' <summary>
    ''' Kept in Pronto.xml. AltitudeForBarometer is divided by 100 before use, so it holds
    ''' hundredths of the unit calc_altitude returns. dPressure holds a pressure offset in
    ''' thousandths, as written by SetDPressure and divided by 1000 when read.
    ''' </summary>
    Public Class AmbientSettings
        Public AltitudeForBarometer As Integer = 0
        Public dPressure As Integer = 0
    End Class
#End Region

#Region " ----------- internals -----------"
    ''' <summary>
    ''' One queued request. speak turns False once a newer request is queued; a muted entry is still
    ''' dequeued by a device event but never calls back.
    ''' </summary>
    Private Class list_data
        Public type As enRequType
        Public speak As Boolean
        Public cbkfn As CallbackFn
        Public Sub New(ByVal type As enRequType, ByVal speak As Boolean, ByVal callbkfn As CallbackFn)
            Me.type = type
            Me.speak = speak
            Me.cbkfn = callbkfn
        End Sub
    End Class
    ''' <summary>
    ''' True from the moment a device request is issued for RequList(0) until an event or a failure
    ''' dequeues it, so update never issues a second one.
    ''' </summary>
    Private Shared pending As Boolean
    Friend Shared settings As AmbientSettings
    Private Shared RequList As ArrayList
    ''' <summary>
    ''' A single shared target, so a later SetAltitude overwrites the target of one still queued.
    ''' </summary>
    Private Shared WantedAltitude As Double
#End Region


#Region " ----------- setup and settings -----------"
    ''' <summary>
    ''' Must run before any Requ* call or SetAltitude, since RequList and settings stay Nothing
    ''' until it does.
    ''' </summary>
    Friend Shared Sub init()
        AddHandler ProntoLib.Ambient.OnCompassAvailable, AddressOf a_OnAngleAvailable
        AddHandler ProntoLib.Ambient.OnTemperatureAvailable, AddressOf a_OnTemperatureAvailable
        AddHandler ProntoLib.Ambient.OnPressureAvailable, AddressOf a_OnPressureAvailable
        RequList = New ArrayList
        pending = False
        settings = New AmbientSettings
        FormReader.ReadUserData(settings, "Pronto.xml", "")
    End Sub
    Public Shared Sub SaveSettings()
        FormReader.WriteUserData(settings, "Pronto.xml", "")
    End Sub
#End Region

#Region " ----------- MAIN interface -----------"
    Private Sub New()
        'all Shared
    End Sub
    Private Enum enRequType
        temp
        press
        alti
        compass
        setAltitude
    End Enum
    Public Delegate Sub CallbackFn(ByVal value As Double)
    Public Shared Sub RequTemp(ByVal callbackFn As Ambient.CallbackFn)
        AddRequest(enRequType.temp, callbackFn)
    End Sub
    Public Shared Sub RequPressure(ByVal callbackFn As Ambient.CallbackFn)
        AddRequest(enRequType.press, callbackFn)
    End Sub
    Public Shared Sub RequAltitude(ByVal callbackFn As Ambient.CallbackFn)
        AddRequest(enRequType.alti, callbackFn)
    End Sub
    Public Shared Sub RequCompass(ByVal callbackFn As Ambient.CallbackFn)
        AddRequest(enRequType.compass, callbackFn)
    End Sub
    Public Shared Sub SetAltitude(ByVal altitude As Double, ByVal callbackFn As Ambient.CallbackFn)
        WantedAltitude = altitude
        AddRequest(enRequType.setAltitude, callbackFn)
    End Sub
    Public Shared Sub Compass_ResetCalibration()
        Try
            ProntoLib.Ambient.ResetCompassCalibration()
        Catch
        End Try
    End Sub
    Public Shared Sub Compass_Recalibrate()
        Try
            ProntoLib.Ambient.RecalibrateCompass()
        Catch
        End Try
    End Sub
#End Region

#Region " ----------- queue requests satisfy first in first out basis -----------"
    ''' <summary>
    ''' Muting before adding means only the newest caller is answered. For example, RequTemp
    ''' followed by RequAltitude queues two entries; each still uses up one device reading, but only
    ''' the altitude callback fires.
    ''' </summary>
    Private Shared Sub AddRequest(ByVal type As enRequType, ByVal callbk As CallbackFn)
        mute_existing_requests()
        RequList.Add(New list_data(type, True, callbk))
        update()
    End Sub
    Private Shared Sub mute_existing_requests()
        Dim l As list_data
        For Each l In RequList
            l.speak = False
        Next
    End Sub
    Private Shared Sub update()
        ' temp, press, alti and setAltitude all use the combined pressure and temperature request;
        ' only compass has its own.
        If Not pending AndAlso RequList.Count > 0 Then
            Dim l As list_data = DirectCast(RequList(0), list_data)
            pending = True
            Try
                Select Case l.type
                    Case enRequType.compass
                        ProntoLib.Ambient.RequestCompass()
                    Case Else
                        ProntoLib.Ambient.RequestPressureAndTemperature()
                End Select
            Catch
                ' A failed request is dropped without a callback, and the next entry is tried at
                ' once, recursing until one starts or the queue is empty.
                RequList.RemoveAt(0)
                pending = False
                update()
            End Try
        End If
        If pending Then
            busy.ambient = enBusyStatus.busy
        Else
            busy.ambient = enBusyStatus.free
        End If
    End Sub
#End Region


#Region " ----------- Altitude constants and Conversions -----------"
    ''' <summary>
    ''' Adds the gap between 1013.21 and the pressure that calc_p_norm finds for
    ''' AltitudeForBarometer/100. For example, 50000 gives altitude 500 and a pressure of about
    ''' 954.66, so about 58.55 is added.
    ''' </summary>
    Private Shared Function p_norm(ByVal p_abs As Double) As Double
        Dim r As Double = p_abs + (1013.21 - calc_p_norm(settings.AltitudeForBarometer / 100))
        p_norm = r
    End Function
    ''' <summary>
    ''' Altitude = v - p*k/10, with a steeper slope at lower pressure. 1013.21 falls in the last
    ''' band: 8207 - 8207.001 is about 0. 954.65 falls in the band below 1006: 8710 - 8209.99 is
    ''' about 500. Neighbouring bands meet: both give 58.4 at 1006.
    ''' </summary>
    Private Shared Function calc_altitude(ByVal p_norm As Double) As Double
        Dim r, k, v As Double
        If p_norm < 349.17 Then
            k = 210
            v = 15464
        ElseIf p_norm < 400.56 Then
            k = 186
            v = 14626
        ElseIf p_norm < 450 Then
            k = 168
            v = 13905
        ElseIf p_norm < 499.17 Then
            k = 154
            v = 13275
        ElseIf p_norm < 550 Then
            k = 142
            v = 12676
        ElseIf p_norm < 600 Then
            k = 132
            v = 12127
        ElseIf p_norm < 650 Then
            k = 123
            v = 11587
        ElseIf p_norm < 700 Then
            k = 116
            v = 11132
        ElseIf p_norm < 748 Then
            k = 109
            v = 10642
        ElseIf p_norm < 800 Then
            k = 104
            v = 10268
        ElseIf p_norm < 850 Then
            k = 98
            v = 9788
        ElseIf p_norm < 897.5 Then
            k = 94
            v = 9448
        ElseIf p_norm < 947.5 Then
            k = 90
            v = 9089
        ElseIf p_norm < 1006 Then
            k = 86
            v = 8710
        Else
            k = 81
            v = 8207
        End If
        r = v - p_norm * k / 10
        calc_altitude = r
    End Function
    ''' <summary>
    ''' Inverts calc_altitude by stepping 0.01 from 1013.21. It moves down while the altitude is
    ''' below the target, then up while it is above, and stops at the first pressure whose altitude
    ''' is not above the target. Cost grows with the distance: about 5,860 steps for altitude 500.
    ''' </summary>
    Private Shared Function calc_p_norm(ByVal altitude As Double) As Double
        Dim r As Double
        r = 1013.21
        While calc_altitude(r) < altitude
            r -= 0.01
        End While
        While calc_altitude(r) > altitude
            r += 0.01
        End While
        calc_p_norm = r
    End Function
    ''' <summary>
    ''' dPressure works out to (p_abs - pressure at WantedAltitude) * 1000, rounded by CInt. For
    ''' example, p_abs 950 with WantedAltitude 500 gives about -4660, so calc_altitude(950 + 4.66)
    ''' later returns about 500.
    ''' </summary>
    Private Shared Sub SetDPressure(ByVal p_abs As Double)
        Dim p_norm As Double
        p_norm = p_abs + (1013.21 - calc_p_norm(WantedAltitude))
        settings.dPressure = CInt((p_norm - 1013.21) * 1000)
        SaveSettings()
    End Sub
#End Region


#Region " ----------- event handlers -----------"
    Private Shared Sub a_OnAngleAvailable(ByVal Angle As Double)
        OnValueAvailable(enRequType.compass, Angle)
    End Sub
    Private Shared Sub a_OnTemperatureAvailable(ByVal temp As Double)
        OnValueAvailable(enRequType.temp, temp)
    End Sub
    Private Shared Sub a_OnPressureAvailable(ByVal Pressure As Double)
        OnValueAvailable(enRequType.press, Pressure)
    End Sub
    Private Shared Sub OnValueAvailable(ByVal eventtype As enRequType, ByVal value As Double)
        If Not pending Then Exit Sub
        If RequList.Count < 1 Then
            Exit Sub
        End If
        Dim l As list_data = DirectCast(RequList(0), list_data)
        ' An unmuted head waits for its own kind of event: temperature for temp, pressure for
        ' press, alti and setAltitude. A non-matching event leaves it pending. A muted head skips
        ' this check and is dequeued by whatever event comes first.
        If l.speak Then
            Select Case l.type
                Case enRequType.temp
                    If eventtype <> enRequType.temp Then
                        Exit Sub
                    End If
                Case enRequType.press
                    If eventtype <> enRequType.press Then
                        Exit Sub
                    End If
                    value = p_norm(value)
                Case enRequType.alti
                    If eventtype <> enRequType.press Then
                        Exit Sub
                    End If
                    ' Uses the raw pressure corrected by dPressure, not p_norm, so
                    ' AltitudeForBarometer has no effect on altitude.
                    value = calc_altitude(value - settings.dPressure / 1000)
                Case enRequType.setAltitude
                    If eventtype <> enRequType.press Then
                        Exit Sub
                    End If
                    ' Calibration runs only while the entry is unmuted, so a SetAltitude followed
                    ' by another request before its reading arrives never updates dPressure.
                    SetDPressure(value)
                    value = calc_altitude(value - settings.dPressure / 1000)
                Case enRequType.compass
                    If eventtype <> enRequType.compass Then
                        Exit Sub
                    End If
                    ' Reverses the direction, e.g. 90 becomes 270.
                    value = 360 - value
            End Select
            If Not l.cbkfn Is Nothing Then
                l.cbkfn(value)
            End If
        End If
        ' Runs for muted entries too, then starts the next request.
        RequList.RemoveAt(0)
        pending = False
        update()
    End Sub
#End Region

End Class
