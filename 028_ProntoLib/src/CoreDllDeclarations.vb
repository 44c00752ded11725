''' <summary>
''' Message queue (coredll) and shell change notification (aygshell) calls, used by DeviceInput and
''' DeviceInputEx.
''' </summary>
Friend Module CoreDllDeclarations

    ''' <summary>
    ''' Fields are laid out in the order of the native MSGQUEUEOPTIONS. The caller sets dwSize to
    ''' the structure's size before passing it to CreateMsgQueue, and bReadAccess marshals as a
    ''' 4-byte BOOL.
    ''' </summary>
    Friend Structure MSGQUEUEOPTIONS
        Public dwSize As Integer
        Public dwFlags As Integer
        Public dwMaxMessages As Integer
        Public cbMaxMessage As Integer
        Public bReadAccess As Boolean
    End Structure

    ''' <summary>
    ''' Every function in this module forwards its arguments unchanged to NativeMethods, so failure
    ''' values are the native call's own.
    ''' </summary>
    Friend Function CreateMsgQueue(ByVal name As String, ByRef options As MSGQUEUEOPTIONS) As IntPtr
        Return NativeMethods.CreateMsgQueue(name, options)
    End Function

    ''' <summary>
    ''' Reads one message of at most size bytes into buffer. bytesRead and flags come back by
    ''' reference, and timeout is in milliseconds.
    ''' </summary>
    Friend Function ReadMsgQueue(ByVal queue As IntPtr, ByVal buffer As IntPtr, ByVal size As Integer, ByRef bytesRead As Integer, ByVal timeout As Integer, ByRef flags As Integer) As Boolean
        Return NativeMethods.ReadMsgQueue(queue, buffer, size, bytesRead, timeout, flags)
    End Function

    Friend Function CloseMsgQueue(ByVal queue As IntPtr) As Boolean
        Return NativeMethods.CloseMsgQueue(queue)
    End Function

    ''' <summary>
    ''' The change notifications are delivered to the window given by hwnd.
    ''' </summary>
    Friend Function SHChangeNotifyRegister(ByVal hwnd As IntPtr, ByRef entry As NativeStructures.SHCHANGENOTIFYENTRY) As Integer
        Return NativeMethods.SHChangeNotifyRegister(hwnd, entry)
    End Function

    Friend Function SHChangeNotifyDeregister(ByVal hwnd As IntPtr) As Boolean
        Return NativeMethods.SHChangeNotifyDeregister(hwnd)
    End Function

    ''' <summary>
    ''' Frees a notification that was received through the registration above.
    ''' </summary>
    Friend Sub SHChangeNotifyFree(ByVal notify As IntPtr)
        NativeMethods.SHChangeNotifyFree(notify)
    End Sub

End Module
