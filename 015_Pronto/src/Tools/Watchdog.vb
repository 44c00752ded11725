Imports System
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic


Namespace Tools

Friend Class Watchdog
    ''' <summary>
    ''' The numeric value of each member is what the watchdog receives in WParam. Inserting or
    ''' reordering members shifts every later value.
    ''' </summary>
    Public Enum enWatchdogCmd As Integer
        START_PRONTO = 0
        STOP_PRONTO
        RESTART_PRONTO
        UPDATE_PRONTO
        RESTORE_PRONTO
        START_REMOTE_DISP
        STOP_REMOTE_DISP
        START_PRONTO_TESTER
        STOP_PRONTO_TESTER
        BURN_OS6_IMAGE
        SHOW_WD_WINDOW
        KILL_WATCH_DOG
        CLEAN_UPDATE_PRONTO
        ERASE_PSM
        UPDATE_BOOT_LOADER
        BURN_OS5_IMAGE
        WARM_RESET
        BURN_BIOS
    End Enum

    REM --------------------------------------------------------------------------------------------
    REM Send Command to Watchdog-Service
    REM --------------------------------------------------------------------------------------------
    Public Shared Function SendCmd(ByVal cmd As enWatchdogCmd) As Integer
        ' RegisterWindowMessage returns the same id for the same name in every process, which lets
        ' the watchdog recognise the message.
        Dim msg As Int32 = RegisterWindowMessage("WM_PRONTO_WD_CONTROL")
        ' SendMessage blocks until the watchdog window has handled the message, then its result is
        ' returned.
        Dim ret As Int32 = SendMsg(msg, New IntPtr(CInt(cmd)), IntPtr.Zero)
        Return ret
    End Function

    REM --------------------------------------------------------------------------------------------
    REM Daten für Zugriff auf Window Watchdog bereitstellen.
    REM --------------------------------------------------------------------------------------------
    Private Declare Function EnumWindows Lib "CoreDLL.DLL" (ByVal enum_func As fnEnumWnd, ByVal LParam As Int32) As Int32

    Private Declare Function GetWindowTextLength Lib "CoreDLL.DLL" (ByVal Hwnd As IntPtr) As Int32

    Private Declare Function GetWindowText Lib "CoreDLL.DLL" (ByVal Hwnd As IntPtr, ByVal lpText As IntPtr, ByVal len As Int32) As Int32

    Private Declare Function RegisterWindowMessage Lib "CoreDLL.DLL" (ByVal MessageName As String) As Int32

    REM --------------------------------------------------------------------------------------------
    REM Checks if the Watchdog-Window handle is already available and ready to use.
    REM --------------------------------------------------------------------------------------------
    Private Shared HwndWatchdog As IntPtr = IntPtr.Zero
    Private Shared Function CheckHwnd() As Boolean
        REM Checken, ob HWND schon ermittelt wurde...
        If HwndWatchdog = IntPtr.Zero Then
            ' Once found, the handle is cached for the life of the process and never looked up
            ' again.
            EnumWindows(AddressOf EnumWnd, 0)
        End If
        REM ...nein: suchen
        Return HwndWatchdog <> IntPtr.Zero
    End Function

    REM --------------------------------------------------------------------------------------------
    REM Callback-Function for Windows enumeration. Searched for the Watchdog-Window and gets its
    REM handle. In case window is found searching is to be stopped, otherwise to be continued.
    REM --------------------------------------------------------------------------------------------
    Private Delegate Function fnEnumWnd(ByVal Hwnd As IntPtr, ByVal LParam As Int32) As Int32

    Private Shared Function EnumWnd(ByVal Hwnd As IntPtr, ByVal LParam As Int32) As Int32
        If Hwnd <> IntPtr.Zero Then
            Dim len As Int32 = GetWindowTextLength(Hwnd)
            If len > 0 Then
                ' The buffer holds len UTF-16 characters plus the terminating NUL, at two bytes
                ' each.
                Dim p As IntPtr = Marshal.AllocHGlobal(2 * (len + 1))
                GetWindowText(Hwnd, p, 2 * (len + 1))
                Dim str As String = Marshal.PtrToStringUni(p, len)
                Marshal.FreeHGlobal(p)
                ' The title is matched by prefix and ignores case, so the first window enumerated
                ' whose title starts this way is taken.
                If str.ToLower.StartsWith("PRONTO WatchDog".ToLower()) Then
                    HwndWatchdog = Hwnd

                    Return 0    REM --- Windows-Enumeration beenden

                End If
            End If
        End If
        Return 1           REM --- Windows-Enumeration fortsetzen
    End Function

    REM --------------------------------------------------------------------------------------------
    REM Sends a direct msg to the Watchdog-Window to trigger actions.
    REM First it has to be made sure that the handle is available.
    REM --------------------------------------------------------------------------------------------
    Private Shared Function SendMsg(ByVal msg As Integer, ByVal WParam As IntPtr, ByVal LParam As IntPtr) As Int32
        REM check if watchdog is available
        If CheckHwnd() Then
            REM build message
            Dim mymsg As Message = Message.Create(HwndWatchdog, msg, WParam, LParam)
            REM send message
            MessageWindow.SendMessage(mymsg)
            REM fetch return value
            Return (mymsg.Result).ToInt32

        Else
            ' A result of 0 cannot tell a missing watchdog apart from a command the watchdog
            ' answered with 0.
            Return 0 REM Watchdog is not available

        End If
    End Function
End Class
End Namespace
