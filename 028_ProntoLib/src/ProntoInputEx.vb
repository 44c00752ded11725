''' <summary>
''' Turns low-level driver events and a global keyboard hook into shared, typed events, so no
''' instance is ever created. One shared DeviceInputEx feeds inp_OnDeviceEvent. That handler first
''' forwards every raw event on the Friend OnDeviceEvent. It then switches on the event id, casts
''' the payload to the matching structure and raises one event for each kind. Braille key, display
''' key and sensor states are raised only when they differ from the last values seen. OnKeyboard
''' fires only if the shared constructor managed to install the keyboard hook.
''' </summary>
Public Class ProntoInputEx

	''' <summary>
	''' The values equal the Windows WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN and WM_SYSKEYUP message
	''' ids, so KbdHookEvent casts the hook's key id straight to this enum.
	''' </summary>
	Public Enum KeyAction
		KeyUp = &H101
		KeyDown = &H100
		SysKeyUp = &H105
		SysKeyDown = &H104
	End Enum


#Region "Private variables"
	''' <summary>
	''' One instance serves the whole class, and the Handles clauses below bind its events. Every
	''' subscriber therefore shares a single device input source.
	''' </summary>
	Private Shared WithEvents inp As New DeviceInputEx
#End Region

#Region "Events"
#Region "Delegates"
	Public Delegate Sub OnAudioEventHandler(ByVal AudioFlags As NativeConstants.AUDIO_DATA_FLAGS, ByVal TimeStamp As Long)
	Public Delegate Sub OnBrailleKeysEventHandler(ByVal Keys As Integer, ByVal TimeStamp As Long)
	Public Delegate Sub OnDisplayKeysEventHandler(ByVal Keys As Integer, ByVal TimeStamp As Long)
	Public Delegate Sub OnSensorEventHandler(ByVal Sensor As Short, ByVal TimeStamp As Long)
	Public Delegate Sub OnKeyEventHandler(ByVal Keys As Integer, ByVal TimeStamp As Long)
	Public Delegate Sub OnJoystickEventHandler(ByVal Direction As Integer, ByVal TimeStamp As Long)
	Public Delegate Sub OnFnKeyEventHandler(ByVal ScanCode As Integer, ByVal Flags As Integer, ByVal TimeStamp As Long)
	''' <summary>
	''' EatKey is ByRef so that a handler's choice flows back through KbdHookEvent to the hook's
	''' consume flag.
	''' </summary>
	Public Delegate Sub OnKeyboardEventHandler(ByVal VirtualKey As Integer, ByVal keyAction As KeyAction, ByVal Character As Char, ByRef EatKey As Boolean)
	Public Delegate Sub OnInputChangedEventHandler(ByVal pressedKeyCount As Integer, ByVal TimeStamp As Long)
	Public Delegate Sub OnPotentiometerEventHandler(ByVal Data As Integer)
	Public Delegate Sub OnPortChangeEventHandler(ByVal Arrival As Boolean, ByVal PortName As String)
	Public Delegate Sub OnMediaChangedEventHandler(ByVal Path As String, ByVal Inserted As Boolean)
	Public Delegate Sub OnCardChangeEventEventHandler(ByVal inserted As Boolean)
	Public Delegate Sub OnHidSimMessageEventHandler(ByVal msgID As Integer)
#End Region

#Region "Events definitions"

	Friend Shared Event OnDeviceEvent(ByVal DevEvent As DeviceEvent)
	Public Shared Event OnBrailleKeys As OnBrailleKeysEventHandler
	Public Shared Event OnDisplayKeys As OnDisplayKeysEventHandler
	Public Shared Event OnSensor As OnSensorEventHandler
	Public Shared Event OnKey As OnKeyEventHandler
	Public Shared Event OnJoystick As OnJoystickEventHandler
	Public Shared Event OnFnKey As OnFnKeyEventHandler
	Public Shared Event OnKeyboard As OnKeyboardEventHandler
	Public Shared Event OnInputChanged As OnInputChangedEventHandler
	Public Shared Event OnPotentiometer As OnPotentiometerEventHandler
	Public Shared Event OnAudio As OnAudioEventHandler

	Friend Shared Event OnNDISUIOEvent(ByVal notificationType As NativeConstants.NDISUIO_NOTIFICATIONS, ByVal device As NativeConstants.NDIS_DEVICE, ByVal Data As Object)
	Friend Shared Event OnWZCEvent(ByVal notificationType As NativeConstants.WZC_NOTIFICATION, ByVal device As NativeConstants.NDIS_DEVICE, ByVal Data As NativeStructures.WZC_EV_DATA)
	Friend Shared Event OnBTEvent(ByVal eventId As NativeConstants.BT_EVENT_ID, ByVal btEvent As NativeStructures.BT_EVENT_UNION)
	Friend Shared Event OnBrlDispModeEvent(ByVal ev As NativeStructures.BRLDISP_MODE_EV_DATA)

	Public Shared Event OnPortChange As OnPortChangeEventHandler
	Public Shared Event OnMediaChanged As OnMediaChangedEventHandler
	Public Shared Event OnCardChangeEvent As OnCardChangeEventEventHandler
	Public Shared Event OnHidSimMessage As OnHidSimMessageEventHandler
#End Region
#End Region

	Private Sub New()
	End Sub

	''' <summary>
	''' Runs once, before the class is first used. If InstallHook returns False, the handler is
	''' never attached, OnKeyboard never fires, and the hook is not tried again.
	''' </summary>
	Shared Sub New()
		If Keyboard.InstallHook() Then
			AddHandler Keyboard.OnKey, AddressOf KbdHookEvent
		End If
	End Sub

	Public Shared ReadOnly Property Keys() As Byte()
		Get
			Return DriverAPI.Keys
		End Get
	End Property

	Private Shared Sub inp_OnDeviceEvent(ByVal devEvent As DeviceEvent) Handles inp.OnDeviceEvent
		' Raised before decoding, so internal listeners see every event. That includes the error
		' and power ids, which get no event of their own.
		RaiseEvent OnDeviceEvent(devEvent)

		' Static locals keep their values across calls and start at 0, so a first braille packet
		' with everything released raises nothing.
		Static lastBrailleKeys As Integer = 0
		Static lastDisplayKeys As Integer = 0
		Static lastSensor As Short = 0

		With devEvent
			Select Case .Id
				Case NativeConstants.DRV_EVENT_ID.EVID_AUDIO
					RaiseEvent OnAudio(CType(devEvent.Data, NativeStructures.AUDIO_EV_DATA).Flags, devEvent.TimeStamp)

				Case NativeConstants.DRV_EVENT_ID.EVID_BRAILLE_KEYS
					' Warning: this code must match DriverAPI.vb
					Dim dt As NativeStructures.BRAILLE_KEYS_EV_DATA = devEvent.Data
					With dt
						' keys_0 gives bits 0-7, and the top two bits of keys_1 shifted left by 2
						' give bits 8-9. For example, keys_0=&H05 and keys_1=&H81 give &H205,
						' while the display keys become &H81 And &H3F = &H01.
						Dim rawBrailleKeys As Integer = .keys_0 Or ((.keys_1 And &HC0) << 2)			'&H3FF
						Dim displayKeys As Integer = .keys_1 And &H3F
						Dim sensors As Short = .keys_2

						' Each of the three values is compared on its own, so one packet can raise
						' none, some or all three events. The remembered value is updated only
						' after its event is raised.
						If lastBrailleKeys <> rawBrailleKeys Then
							RaiseEvent OnBrailleKeys(rawBrailleKeys, devEvent.TimeStamp)
							lastBrailleKeys = rawBrailleKeys
						End If
						If lastDisplayKeys <> displayKeys Then
							RaiseEvent OnDisplayKeys(displayKeys, devEvent.TimeStamp)
							lastDisplayKeys = displayKeys
						End If
						If lastSensor <> sensors Then
							RaiseEvent OnSensor(sensors, devEvent.TimeStamp)
							lastSensor = sensors
						End If
					End With

				' Error and power events have no case body, so they reach listeners only through
				' OnDeviceEvent.
				Case NativeConstants.DRV_EVENT_ID.EVID_ERROR

				Case NativeConstants.DRV_EVENT_ID.EVID_JOYSTICK
					With CType(devEvent.Data, NativeStructures.JOYSTICK_EV_DATA)
						RaiseEvent OnJoystick(.direction, devEvent.TimeStamp)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_KEYBOARD
					With CType(devEvent.Data, NativeStructures.KEYBOARD_EV_DATA)
						' The low byte of scan_code goes out as the scan code and the second byte
						' as flags, and any higher bits are dropped. For example, &H0132 gives
						' scan code &H32 and flags 1. These go to OnFnKey, not OnKey.
						Dim pressed As Byte = (.scan_code And &HFF)
						Dim flags As Byte = (.scan_code And &HFF00) >> 8
						RaiseEvent OnFnKey(pressed, flags, devEvent.TimeStamp)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_INPUT_CHANGED
					With CType(devEvent.Data, NativeStructures.INPUT_CHANGED_EV_DATA)
						RaiseEvent OnInputChanged(.pressedKeyCount, devEvent.TimeStamp)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_POTENTIOMETER
					With CType(devEvent.Data, NativeStructures.POT_EV_DATA)
						' Unlike the other input events, the potentiometer event carries no
						' timestamp.
						RaiseEvent OnPotentiometer(.value)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_POWER

				Case NativeConstants.DRV_EVENT_ID.EVID_SYSTEM_KEYS
					With CType(devEvent.Data, NativeStructures.SYSTEM_KEYS_EV_DATA)
						RaiseEvent OnKey(.keys, devEvent.TimeStamp)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_NDISUIO
					With CType(devEvent.Data, NativeStructures.NDIS_EV_DATA)
						' The third argument is always Nothing for NDISUIO notifications.
						RaiseEvent OnNDISUIOEvent(.notification, .device, Nothing)
					End With

				Case NativeConstants.DRV_EVENT_ID.EVID_WZC
					Dim wzcData As NativeStructures.WZC_EV_DATA = CType(devEvent.Data, NativeStructures.WZC_EV_DATA)
					' Listeners get the whole WZC structure as well as its log id and device,
					' which are pulled out for convenience.
					RaiseEvent OnWZCEvent(wzcData.wzcLogID, wzcData.device, wzcData)

				Case NativeConstants.DRV_EVENT_ID.EVID_BT
					With CType(devEvent.Data, NativeStructures.BT_EV_DATA)
						RaiseEvent OnBTEvent(.eventID, .btEvent)
					End With
				Case NativeConstants.DRV_EVENT_ID.EVID_BRL_EMU
					Dim brlModeData As NativeStructures.BRLDISP_MODE_EV_DATA = CType(devEvent.Data, NativeStructures.BRLDISP_MODE_EV_DATA)
					RaiseEvent OnBrlDispModeEvent(brlModeData)

				Case NativeConstants.DRV_EVENT_ID.EVID_BT_HID_SIM_MSG
					With CType(devEvent.Data, NativeStructures.HID_MSG_DATA)
						RaiseEvent OnHidSimMessage(.messageID)
					End With
			End Select
		End With
	End Sub

	''' <summary>
	''' Media and port changes pass through unchanged from the shared input source.
	''' </summary>
	Private Shared Sub inp_OnMediaChanged(ByVal Path As String, ByVal Inserted As Boolean) Handles inp.OnMediaChanged
		RaiseEvent OnMediaChanged(Path, Inserted)
	End Sub
	Private Shared Sub inp_OnPortChange(ByVal Arrival As Boolean, ByVal PortName As String) Handles inp.OnPortChange
		RaiseEvent OnPortChange(Arrival, PortName)
	End Sub

	Private Shared Sub KbdHookEvent(ByVal ch As Char, ByVal vk As UInteger, ByVal keyId As Integer, ByRef consume As Boolean)
		' consume is passed by reference. Each handler sees the value left by the previous one,
		' and the last value written reaches the hook.
		RaiseEvent OnKeyboard(CInt(vk), CType(keyId, KeyAction), ch, consume)
	End Sub
End Class
