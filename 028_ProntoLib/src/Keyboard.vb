Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The device keyboard as the driver runs it (mode, layout, auto-repeat) and the low-level keyboard
''' hook through which the keys of an attached PC keyboard reach the program (OnKey).
''' </summary>
Public Class Keyboard

    ''' <summary>
    ''' How the driver treats an attached PC keyboard: Disabled hands its keys to nobody but the
    ''' braille keyboard emulation, disPC passes them on as PC keys.
    ''' </summary>
    Public Enum KeyboardMode As Integer
        Disabled = 0
        disPC = 1
    End Enum

    Public Delegate Sub OnKeyEventHandler(ByVal ch As Char, ByVal vk As UInteger, ByVal keyId As Integer, ByRef consume As Boolean)
    ''' <summary>
    ''' Raised for every key going down or up (keyId: WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN, WM_SYSKEYUP).
    ''' A handler that sets consume keeps the key from the window.
    ''' </summary>
    Public Shared Event OnKey As OnKeyEventHandler

    Private Const WH_KEYBOARD_LL As Integer = 20
    Private Const MAPVK_VK_TO_CHAR As Integer = 2
    Private Const VK_SHIFT As Integer = &H10
    Private Const VK_CAPITAL As Integer = &H14

    Private Shared hookHandle As IntPtr = IntPtr.Zero
    ' Kept in a field so the delegate lives as long as the hook.
    Private Shared hookProc As Global.ProntoDevice.HookProc
    Private Shared _layouts As KeyboardLayoutCollection
    Private Shared _autorepeatInitialDelay As Integer = 500
    Private Shared _autorepeatRate As Integer = 10

    Private Sub New()
    End Sub

    Public Shared Property Mode() As KeyboardMode
        Get
            Return DriverAPI.KbdMode
        End Get
        Set(ByVal value As KeyboardMode)
            DriverAPI.KbdMode = value
        End Set
    End Property

    ''' <summary>
    ''' The keyboard layout files (*.kl, *.akl) in the Keyboard folder of the Pronto directory.
    ''' </summary>
    Public Shared ReadOnly Property Layouts() As KeyboardLayoutCollection
        Get
            If _layouts Is Nothing Then
                _layouts = New KeyboardLayoutCollection(Path.Combine(Utilities.ProntoDirectory, "Keyboard"))
            End If
            Return _layouts
        End Get
    End Property

    ''' <summary>Milliseconds a key is held before it repeats.</summary>
    Public Shared Property AutorepeatInitialDelay() As Integer
        Get
            Return _autorepeatInitialDelay
        End Get
        Set(ByVal value As Integer)
            _autorepeatInitialDelay = value
        End Set
    End Property

    ''' <summary>Repeats per second while a key is held.</summary>
    Public Shared Property AutorepeatRate() As Integer
        Get
            Return _autorepeatRate
        End Get
        Set(ByVal value As Integer)
            _autorepeatRate = value
        End Set
    End Property

    ''' <summary>
    ''' Installs the low-level keyboard hook once; True when it is in place.
    ''' </summary>
    Friend Shared Function InstallHook() As Boolean
        If hookHandle <> IntPtr.Zero Then Return True
        hookProc = AddressOf HookCallback
        hookHandle = NativeMethods.SetWindowsHookEx(WH_KEYBOARD_LL, hookProc, IntPtr.Zero, 0)
        Return hookHandle <> IntPtr.Zero
    End Function

    ''' <summary>
    ''' lParam points to a KBDLLHOOKSTRUCT: vkCode, scanCode, flags, time.
    ''' </summary>
    Private Shared Function HookCallback(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
        If nCode < 0 Then Return NativeMethods.CallNextHookEx(hookHandle, nCode, wParam, lParam)
        Dim vk As UInteger = CUInt(Marshal.ReadInt32(lParam, 0))
        Dim ch As Char = ChrW(NativeMethods.MapVirtualKey(CInt(vk), MAPVK_VK_TO_CHAR))
        If Char.IsLetter(ch) Then
            Dim shift As Boolean = (NativeMethods.GetKeyState(VK_SHIFT) And &H8000) <> 0
            Dim caps As Boolean = (NativeMethods.GetKeyState(VK_CAPITAL) And 1) <> 0
            If shift = caps Then ch = Char.ToLower(ch)
        End If
        Dim consume As Boolean = False
        RaiseEvent OnKey(ch, vk, wParam.ToInt32(), consume)
        If consume Then Return 1
        Return NativeMethods.CallNextHookEx(hookHandle, nCode, wParam, lParam)
    End Function

End Class
