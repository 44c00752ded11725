' Drives text-to-speech on Windows CE by running an external speech server process per engine and
' talking to it through window messages, with a simulated mode and an in-process multi-speaker
' mode as alternatives. Init resolves the engine to a server executable and helper library, builds
' a quoted command line, and StartServer launches it and waits on a named event for the server's
' startup result before finding its window. After that, Speak, ShutUp and the voice properties
' send or post messages to that window. Speech progress comes back as messages to WndProc, or as
' MultiSpeaker events, and both are raised as the same public events carrying the cookie from the
' last Speak. engType picks the route for every call, and srvWnd being nonzero means a server is
' running; a runtime error from the server triggers a restart with the stored command line.
Imports System.Windows.Forms
Imports System.Reflection
Imports System.XML
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports Message = Microsoft.WindowsCE.Forms.Message
Imports Microsoft.VisualBasic
Public Class Speaker
    Inherits MessageWindow

    ''' <summary>
    ''' Chooses how each call is routed; DUMMY is both the starting value and the value held while
    ''' no real engine is usable, in which case speech events are simulated locally.
    ''' </summary>
    Private Enum EngineVendor
        ACAPELA = 0
        BABEL = 1
        EVVELIO = 2
        ELAN = 3
        ELOQUENCE = 4
        IVO = 5
        LOQUENDO = 6
        ROSA = 7
        SAKRAMENT = 8
        SMP = 9
        NUANCE = 10
        INTTS = 11
        DUMMY = 12
    End Enum
    ''' <summary>
    ''' Receives the result of CreateProcess; the field order and sizes must match the native
    ''' structure, since it is passed by reference to coredll.
    ''' </summary>
    Private Structure PROCESS_INFORMATION
        Dim ProcessHandle As IntPtr
        Dim ThreadHandle As IntPtr
        Dim ProcessId As Integer
        Dim ThreadId As Integer
    End Structure

    ''' <summary>
    ''' Values accepted by SvrGetParam, SvrSetParam and SrvHasParam, each of which maps one value to
    ''' its own SSCS code.
    ''' </summary>
    Private Enum ParameterType
        Volume = 1
        Rate = 2
        Pitch = 3
        Intonation = 4
        Breathiness = 5
        HeadSize = 6
        Roughness = 7
    End Enum

    ''' <summary>
    ''' Codes carried in WParam of UM_CLIENT_COMMAND. The getters and setters for each voice
    ''' parameter are consecutive pairs starting at SSC_FIRST, so Volume is 101/102 and Roughness is
    ''' 113/114, followed by the seven capability queries at 115 to 121. SSC_SERVER_HWND is the only
    ''' code that arrives at WndProc; the others are sent to the server.
    ''' </summary>
    Private Enum SSCS
        SSC_RESERVED = 0
        SSC_SERVER_HWND = 1

        SSC_SHUT_UP = 10

        SSC_FIRST = 101

        SSC_GET_VOLUME = (SSC_FIRST)
        SSC_SET_VOLUME = (SSC_FIRST + 1)

        SSC_GET_RATE = (SSC_FIRST + 2)
        SSC_SET_RATE = (SSC_FIRST + 3)

        SSC_GET_PITCH = (SSC_FIRST + 4)
        SSC_SET_PITCH = (SSC_FIRST + 5)

        SSC_GET_INTONATION = (SSC_FIRST + 6)
        SSC_SET_INTONATION = (SSC_FIRST + 7)

        SSC_GET_BREATHINESS = (SSC_FIRST + 8)
        SSC_SET_BREATHINESS = (SSC_FIRST + 9)

        SSC_GET_HEAD_SIZE = (SSC_FIRST + 10)
        SSC_SET_HEAD_SIZE = (SSC_FIRST + 11)

        SSC_GET_ROUGHNESS = (SSC_FIRST + 12)
        SSC_SET_ROUGHNESS = (SSC_FIRST + 13)

        SSC_HAS_VOLUME = (SSC_FIRST + 14)
        SSC_HAS_RATE = (SSC_FIRST + 15)
        SSC_HAS_PITCH = (SSC_FIRST + 16)
        SSC_HAS_INTONATION = (SSC_FIRST + 17)
        SSC_HAS_BREATHINESS = (SSC_FIRST + 18)
        SSC_HAS_HEAD_SIZE = (SSC_FIRST + 19)
        SSC_HAS_ROUGHNESS = (SSC_FIRST + 20)
    End Enum

    ''' <summary>
    ''' NoError is 1, not 0, and every failure is negative; StartServer depends on this because a
    ''' zero result from the server event is treated as Unexpected rather than as success.
    ''' </summary>
    Public Enum TTSError
        NoError = 1
        ServerError = -1
        CannotCreateWindow = -2
        CannotLoadHelper = -3
        CannotFindFunctions = -4
        InitializationFailed = -5
        InvalidLicense = -6
        Runtime = -7
        EngineNotSupported = -20
        CannotStartServer = -21
        Timeout = -22
        ServerUnreachable = -23
        AlreadyInitialized = -24
        Unexpected = -25
        InvalidConfigFile = -26
        InvalidMultiSpeakerPreset = -27
    End Enum

    ''' <summary>
    ''' Standard Windows message numbers: WM_CLOSE shuts the server window in Dispose, and
    ''' WM_SETTEXT carries the text to speak.
    ''' </summary>
    Private Const WM_CLOSE As Integer = &H10
    Private Const WM_QUIT As Integer = &H12

    Private Const WM_SETTEXT As Integer = &HC

    Private Const WM_APP As Integer = &H8000
    ''' <summary>
    ''' Works out to &amp;H8001, in the application-defined range, and is used in both directions:
    ''' commands to the server and the server-handle notice back to WndProc.
    ''' </summary>
    Private Const UM_CLIENT_COMMAND As Integer = (WM_APP + 1)


    ''' <summary>
    ''' Return codes of WaitForSingleObject as used by StartServer, and the startup wait of 20000 ms
    ''' (20 seconds) for the server to signal srvEvent.
    ''' </summary>
    Private Const WAIT_OBJECT_0 As Integer = 0
    Private Const WAIT_TIMEOUT As Integer = 258
    Private Const WAIT_FAILED As Integer = -1
    Private Const SRV_TIMEOUT As Integer = 20000


    ''' <summary>
    ''' Server command line with eight quoted fields, in this order: this window's handle, helper
    ''' library path, data path, language, voice, technology number, code page and license file.
    ''' StartServer also uses the whole string as the server window title when it looks the window
    ''' up.
    ''' </summary>
    Private Const SRV_CMD_FORMAT As String = """{0}"" ""{1}"" ""{2}"" ""{3}"" ""{4}"" ""{5}"" ""{6}"" ""{7}"""
    ''' <summary>
    ''' {0} is the vendor folder name chosen in GetEngineInfo; DLL_PATH_FORMAT adds the helper
    ''' library file name under the same folder.
    ''' </summary>
    Private Const SRV_PATH_FORMAT As String = "\Pronto\Speech\{0}\TTSServer.exe"
    Private Const DLL_PATH_FORMAT As String = "\Pronto\Speech\{0}\{1}"
    ''' <summary>
    ''' Engine identifiers accepted by Init; GetEngineInfo compares them against the upper-cased
    ''' engine name, and INTTTS_SRV is recognised only by the XML Init and GetLicenseInfo.
    ''' </summary>
    Private Const BABEL_TTF_SRV As String = "BAB_TTF_SRV"
    Private Const BABEL_NLPE_SRV As String = "BAB_NLPE_SRV"
    Private Const ELO_SRV As String = "ELO_SRV"
    Private Const IVO_SRV As String = "IVO_SRV"
    Private Const ELAN_SRV As String = "ELAN_SRV"
    Private Const SAK_SRV As String = "SAK_SRV"
    Private Const LOQ_SRV As String = "LOQ_SRV"
    Private Const EVVELIO_TTS_SRV As String = "BTTS_SRV"
    Private Const ROSA_SRV As String = "ROSA_SRV"
    Private Const ACAP_SRV As String = "ACAP_SRV"
    Private Const SMP_SRV As String = "SMP_SRV"
    Private Const NUAN_SRV As String = "NUAN_SRV"
    Private Const INTTTS_SRV As String = "INT_TTS_SRV"

    ''' <summary>
    ''' Speech progress messages handled in WndProc; in the DUMMY route Speak and ShutUp post them
    ''' to this window themselves.
    ''' </summary>
    Friend Const UM_SPEECH_START As Integer = &H401
    Friend Const UM_WORD_MARKER As Integer = &H402
    Friend Const UM_SPEECH_END As Integer = &H403
    Friend Const UM_SPEECH_ERR As Integer = &H404

    ''' <summary>
    ''' Inserted around every backslash by InsertWordMarkers, so that the backslash in the caller's
    ''' text sits outside the tagged-text section.
    ''' </summary>
    Private Const TTEXT_START As String = " \{@TaggedText=true "
    Private Const TTEXT_END As String = " \@TaggedText=false "

    ''' <summary>
    ''' Word marker inserted by InsertWordMarkers; {0} is the offset in the original text where the
    ''' marked word begins.
    ''' </summary>
    Private Const WORD_MARKER As String = " \k{0} "
    Private engType As EngineVendor = EngineVendor.DUMMY
    ''' <summary>
    ''' Cookie from the latest Speak. Every speech event reports it, including events still pending
    ''' from an earlier Speak call.
    ''' </summary>
    Private crtCookie As Object = Nothing
    ''' <summary>
    ''' Nonzero only while a server window is known. Init refuses to start a second server while it
    ''' is set, and every server call checks it before sending.
    ''' </summary>
    Private srvWnd As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Kept from Init so that WndProc can restart the same server with the same command line after
    ''' a runtime error.
    ''' </summary>
    Private crtSrvPath As String = String.Empty
    Private crtCmdLine As String = String.Empty
    ''' <summary>
    ''' Auto-reset event created in New. StartServer waits on it for the server's startup result.
    ''' </summary>
    Private srvEvent As IntPtr = Nothing

    Public Event OnSpeechStart(ByVal Cookie As Object)
    Public Event OnWordMarker(ByVal Index As Integer, ByVal Cookie As Object)
    Public Event OnSpeechEnd(ByVal Cookie As Object)
    Public Event OnServerRestarting()
    Public Event OnError(ByVal err As TTSError)

    ''' <summary>
    ''' Converts messages from the server, and from the simulated route, into public events.
    ''' UM_SPEECH_ERR also handles recovery from server failures.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case UM_SPEECH_START
                RaiseEvent OnSpeechStart(crtCookie)
            Case UM_WORD_MARKER
                RaiseEvent OnWordMarker(m.WParam.ToInt32, crtCookie)
            Case UM_SPEECH_END
                RaiseEvent OnSpeechEnd(crtCookie)
            Case UM_CLIENT_COMMAND
                Select Case m.WParam.ToInt32
                    Case SSCS.SSC_SERVER_HWND
                        ' The server reports its own window handle this way, which can replace the
                        ' handle that StartServer found by title.
                        srvWnd = m.LParam
                End Select
            Case UM_SPEECH_ERR
                Dim cnt As Integer
                ' The vendor is saved and engType is forced to DUMMY, so calls made during the
                ' error handling and restart take the simulated route. The vendor is restored only
                ' if the restart succeeds.
                Dim eng As EngineVendor = engType

                engType = EngineVendor.DUMMY

                ' -7 is TTSError.Runtime, the only code that causes a restart; any other code
                ' leaves the speaker in DUMMY mode and is only reported.
                If (CType(m.WParam, Integer) = -7) Then ' Restart server

                    cnt = 0
                    ' Polls every 10 ms, about 401 times (roughly 4 seconds), for the failed
                    ' server window to go away before a new server is launched. The restart goes
                    ' ahead even if the window is still there.
                    Do
                        If (Not IsWindow(srvWnd)) Then
                            Exit Do
                        End If

                        System.Threading.Thread.Sleep(10)
                        cnt = cnt + 1
                    Loop While cnt <= 400
                    
                    srvWnd = IntPtr.Zero

                    RaiseEvent OnServerRestarting()

                    Dim startRes As TTSError = StartServer()

                    If (startRes = TTSError.NoError) Then
                        engType = eng
                    End If

                    ' The result of the restart is always reported through OnError, including
                    ' NoError when the restart succeeded.
                    RaiseEvent OnError(startRes)
                Else
                    RaiseEvent OnError(CType(m.WParam.ToInt32, TTSError))
                End If
        End Select
    End Sub

#Region "P/Invokes"
    ''' <summary>
    ''' Native process creation. All security, inheritance, flag, environment and directory
    ''' arguments are passed as zero, and the strings use VBByRefStr so they can be passed as VB
    ''' strings by reference.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="CreateProcess", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function CreateProcess(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef ImageName As String, _
                                           <MarshalAs(UnmanagedType.VBByRefStr)> ByRef CommandLine As String, _
                                           ByVal psa As Integer, _
                                           ByVal tsa As Integer, _
                                           ByVal InheritHandles As Integer, _
                                           ByVal CreateFlags As Integer, _
                                           ByVal Environement As Integer, _
                                           ByVal CurrDir As Integer, _
                                           ByRef StartInfo As Integer, _
                                           ByRef ProcessInformation As ProntoLib.Speaker.PROCESS_INFORMATION) As Integer
    End Function


    ''' <summary>
    ''' Looks up a top-level window by class and title. StartServer uses it to find the server
    ''' window whose title equals the command line.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="FindWindow", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function FindWindow(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef ClassName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef WindowName As String) As IntPtr
    End Function


    <DllImport("coredll", EntryPoint:="IsWindow", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function IsWindow(ByVal hWnd As IntPtr) As Boolean
    End Function


    <DllImport("coredll", EntryPoint:="CloseHandle", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function CloseHandle(ByVal Handle As IntPtr) As Integer
    End Function


    <DllImport("coredll", EntryPoint:="PostMessage", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Sub PostMsg(ByVal h As IntPtr, ByVal m As Integer, ByVal w As Integer, ByVal l As Integer)
    End Sub

    ''' <summary>
    ''' The string lParam is marshaled as a pointer to the text, which is what WM_SETTEXT expects.
    ''' The call returns after the server handles the text or after uTimeout milliseconds.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="SendMessageTimeout", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SendTextMessageTimeout(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As String, ByVal fuFlags As Integer, ByVal uTimeout As Integer, ByRef lpdwResult As Integer) As Integer
    End Function

    ''' <summary>
    ''' Windows CE call that returns the value attached to an event. StartServer reads the server's
    ''' startup result from srvEvent this way.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="GetEventData", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetEventData(ByVal hEvent As IntPtr) As Integer
    End Function


    ''' <summary>
    ''' The handle-derived lpName makes the event name unique for each Speaker window.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="CreateEvent", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function CreateEvent(ByVal lpEventAttributes As IntPtr, ByVal bManualReset As Integer, ByVal bInitialState As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpName As String) As IntPtr
    End Function


    <DllImport("coredll", EntryPoint:="WaitForSingleObject", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function WaitForSingleObject(ByVal hEvent As IntPtr, ByVal timeout As Integer) As Integer
    End Function

#End Region

    ''' <summary>
    ''' Starts in DUMMY mode with no server. Until Init succeeds, Speak and ShutUp only simulate the
    ''' start and end events.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        engType = EngineVendor.DUMMY
        crtCmdLine = Nothing
        crtSrvPath = Nothing
        crtCookie = Nothing

        srvWnd = IntPtr.Zero
        ' Not manual reset and not initially signaled, so each wait in StartServer consumes
        ' exactly one signal. The name is this window's handle in decimal, the same number placed
        ' first on the server command line.
        srvEvent = CreateEvent(IntPtr.Zero, 0, 0, Me.Hwnd.ToInt64.ToString())
    End Sub

    ''' <summary>
    ''' Frees the multi-speaker object if one exists, asks a running server to close, and releases
    ''' the startup event. WM_CLOSE is posted, not sent, so Dispose does not wait for the server to
    ''' exit.
    ''' </summary>
    Public Shadows Sub Dispose()
        Select Case engType
            Case EngineVendor.DUMMY
            Case EngineVendor.INTTS
                If Not multiSpeaker Is Nothing Then
                    multiSpeaker.Dispose()
                    multiSpeaker = Nothing
                End If
        End Select

        ' A nonzero handle converts to True here, so this block runs only when a server window is
        ' known.
        If srvWnd.ToInt32 Then
            Dim m As New Message
            m.HWnd = srvWnd
            m.Msg = WM_CLOSE
            MessageWindow.PostMessage(m)
            srvWnd = IntPtr.Zero
        End If
        CloseHandle(srvEvent)

        MyBase.Dispose()
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Returns AlreadyInitialized while a server window exists. An empty Path defaults to the
    ''' folder of this assembly, with a trailing backslash. For an unknown engine name the result is
    ''' EngineNotSupported and engType is left unchanged.
    ''' </summary>
    Public Function Init(ByVal Engine As String, ByVal Language As String, ByVal Voice As String, Optional ByVal Path As String = "", Optional ByVal CodePage As Integer = 0, Optional ByVal LicenseFile As String = "") As TTSError
        Dim res As TTSError = TTSError.NoError
        Dim serverParam As Integer

        If srvWnd.ToInt32 Then
            Return TTSError.AlreadyInitialized
        End If

        If Path = "" Then
            Path = Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
            Path = System.IO.Path.GetDirectoryName(Path) & "\"
        End If

        Dim libPath As String = Nothing
        serverParam = 0
        ' GetEngineInfo fills engType, crtSrvPath, libPath and serverParam by reference.
        ' serverParam stays 0 for every engine except the second of the two engines that share one
        ' helper library, which sets it to 1.
        If GetEngineInfo(Engine, Language, Voice, engType, crtSrvPath, libPath, serverParam) Then
            ' For example, window handle 1234, an empty path, code page 0 and no license file
            ' produce eight quoted fields with "1234" first and "" last; the same string later
            ' identifies the server window.
            crtCmdLine = String.Format(SRV_CMD_FORMAT, Hwnd.ToInt64, libPath, Path, Language, Voice, serverParam, CodePage, LicenseFile)
            res = StartServer()
        Else
            res = TTSError.EngineNotSupported
        End If

        Return res
    End Function

    ''' <summary>
    ''' Reads the engine settings from an XML file and then calls the string-based Init, except for
    ''' INTTTS_SRV, which creates a MultiSpeaker and starts no server. A missing file, unreadable
    ''' XML or a non-integer CodePage returns InvalidConfigFile before any engine state changes.
    ''' </summary>
    Public Function Init(ByVal xmlFile As String) As TTSError

        If Not File.Exists(xmlFile) Then
            Return TTSError.InvalidConfigFile
        End If

        Dim eng As String = ""
        Dim lang As String = ""
        Dim license As String = ""
        Dim path As String = ""
        Dim voice As String = ""
        Dim CP As Integer = 0
        Dim res As TTSError = TTSError.NoError

        Dim reader As XmlTextReader = Nothing
        Try
            ' XmlTextReader to parse the XML file.
            reader = New XmlTextReader(xmlFile)
            ' Clearing the resolver stops the reader from fetching external resources referenced
            ' by the file.
            reader.XmlResolver = Nothing

            Do While reader.Read()
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        ' These container elements carry no value; skipping them lets the reader
                        ' go on into their children.
                        If (String.Compare(reader.Name, "Configuration", True) = 0) OrElse _
                           (String.Compare(reader.Name, "VoiceData", True) = 0) Then
                            Continue Do
                        End If

                        ' Only the Voice element name is matched without regard to case. Engine,
                        ' LangFile, Path, Licensename and CodePage must match exactly.
                        If String.Compare(reader.Name, "Voice", True) = 0 Then
                            voice = reader.ReadElementContentAsString
                            Continue Do
                        End If

                        If String.Compare(reader.Name, "Engine", False) = 0 Then
                            eng = reader.ReadElementContentAsString
                            Continue Do
                        End If

                        If String.Compare(reader.Name, "LangFile", False) = 0 Then
                            lang = reader.ReadElementContentAsString()
                            Continue Do
                        End If

                        If String.Compare(reader.Name, "Path", False) = 0 Then
                            path = reader.ReadElementContentAsString()
                            Continue Do
                        End If

                        If String.Compare(reader.Name, "Licensename", False) = 0 Then
                            license = reader.ReadElementContentAsString()
                            Continue Do
                        End If

                        If String.Compare(reader.Name, "CodePage", False) = 0 Then
                            CP = reader.ReadElementContentAsInt()
                            Continue Do
                        End If
                End Select
            Loop
        Catch e As Exception
            res = TTSError.InvalidConfigFile
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        If (Not res = TTSError.NoError) Then
            Return res
        End If

        ' The multi-speaker route needs no server and no license. It returns NoError right away,
        ' and sub-speakers are configured afterwards through SetSubSpeaker.
        If String.Compare(eng, INTTTS_SRV) = 0 Then
            engType = EngineVendor.INTTS
            multiSpeaker = New MultiSpeaker()
        Else
            Dim li As Utilities.LicenseInfo = GetLicenseInfo(eng, lang, license)

            Dim licenseFile As String = ""

            ' If no license information comes back, Init gets an empty license file name, which
            ' becomes an empty last field on the command line.
            If Not li Is Nothing Then
                licenseFile = li.LicenseFile
            End If

            res = Init(eng, lang, voice, path, CP, licenseFile)
        End If

        Return res

    End Function

    ''' <summary>
    ''' Launches crtSrvPath with crtCmdLine and blocks for up to SRV_TIMEOUT for the startup result.
    ''' On success srvWnd holds the server window. If the process cannot be created, the result
    ''' stays CannotStartServer.
    ''' </summary>
    Private Function StartServer() As TTSError

        Dim rc As TTSError = TTSError.CannotStartServer

        Dim pi As PROCESS_INFORMATION

        If CreateProcess(crtSrvPath, crtCmdLine, 0, 0, 0, 0, 0, 0, 0, pi) Then
            Dim hResult As Integer
            ' Only the window and the event are used to talk to the server, so the process and
            ' thread handles are closed right away.
            CloseHandle(pi.ProcessHandle)
            CloseHandle(pi.ThreadHandle)


            hResult = WaitForSingleObject(srvEvent, SRV_TIMEOUT)

            Select Case hResult
                Case WAIT_OBJECT_0
                    Dim res As Integer = GetEventData(srvEvent)
                    ' Zero is not a TTSError value, so it is reported as Unexpected. Any other
                    ' value is passed on as the server's own result, where 1 means NoError.
                    If res = 0 Then
                        rc = TTSError.Unexpected
                    Else
                        rc = CType(res, TTSError)
                    End If
                Case WAIT_TIMEOUT
                    rc = TTSError.Timeout
                Case WAIT_FAILED
                    rc = TTSError.Unexpected
            End Select

            If rc = TTSError.NoError Then
                ' The server window must have class "Dialog" and a title equal to the full command
                ' line. If none is found, the startup still counts as failed, with
                ' ServerUnreachable.
                srvWnd = FindWindow("Dialog", crtCmdLine)
                If srvWnd.ToInt32 = 0 Then
                    rc = TTSError.ServerUnreachable
                End If
            End If
        End If

        Return rc

    End Function


    ''' <summary>
    ''' Maps an engine identifier, compared in upper case, to its vendor, server executable path and
    ''' helper library path. Returns False and leaves all outputs untouched for unknown names.
    ''' technology is assigned only for the two engines that share one folder.
    ''' </summary>
    Private Shared Function GetEngineInfo(ByVal engine As String, ByVal lang As String, ByVal voice As String, ByRef vendor As EngineVendor, ByRef serverPath As String, ByRef libPath As String, ByRef technology As Integer) As Boolean
        Dim res As Boolean = True

        Select Case UCase(engine)
            Case BABEL_NLPE_SRV
                vendor = EngineVendor.BABEL
                serverPath = String.Format(SRV_PATH_FORMAT, "Babel")
                libPath = String.Format(DLL_PATH_FORMAT, "Babel", "BabelHelper.dll")
                technology = 0
            Case BABEL_TTF_SRV
                vendor = EngineVendor.BABEL
                serverPath = String.Format(SRV_PATH_FORMAT, "Babel")
                libPath = String.Format(DLL_PATH_FORMAT, "Babel", "BabelHelper.dll")
                technology = 1
            Case ELO_SRV
                vendor = EngineVendor.ELOQUENCE
                ' Registers the language data before the server path is even built, so this
                ' happens as a side effect of the lookup.
                RegisterEloquenceEngine(lang, voice)
                serverPath = String.Format(SRV_PATH_FORMAT, "Eloquence")
                libPath = String.Format(DLL_PATH_FORMAT, "Eloquence", "EloquenceHelper.dll")
            Case IVO_SRV
                vendor = EngineVendor.IVO
                serverPath = String.Format(SRV_PATH_FORMAT, "IVO")
                libPath = String.Format(DLL_PATH_FORMAT, "IVO", "IVOHelper.dll")
            Case ELAN_SRV
                vendor = EngineVendor.ELAN
                serverPath = String.Format(SRV_PATH_FORMAT, "Elan")
                libPath = String.Format(DLL_PATH_FORMAT, "Elan", "ElanHelper.dll")
            Case SAK_SRV
                vendor = EngineVendor.SAKRAMENT
                serverPath = String.Format(SRV_PATH_FORMAT, "Sakrament")
                libPath = String.Format(DLL_PATH_FORMAT, "Sakrament", "sakramenttts.dll")
            Case LOQ_SRV
                vendor = EngineVendor.LOQUENDO
                serverPath = String.Format(SRV_PATH_FORMAT, "Loquendo")
                libPath = String.Format(DLL_PATH_FORMAT, "Loquendo", "LoquendoHelper.dll")
            Case EVVELIO_TTS_SRV
                vendor = EngineVendor.EVVELIO
                serverPath = String.Format(SRV_PATH_FORMAT, "Evvelio")
                libPath = String.Format(DLL_PATH_FORMAT, "Evvelio", "baumtts.dll")
            Case ROSA_SRV
                vendor = EngineVendor.ROSA
                serverPath = String.Format(SRV_PATH_FORMAT, "Rosasoft")
                libPath = String.Format(DLL_PATH_FORMAT, "Rosasoft", "RosaHelper.dll")
            Case ACAP_SRV
                vendor = EngineVendor.ACAPELA
                serverPath = String.Format(SRV_PATH_FORMAT, "Acapela")
                libPath = String.Format(DLL_PATH_FORMAT, "Acapela", "AcapelaHelper.dll")
            Case SMP_SRV
                vendor = EngineVendor.SMP
                serverPath = String.Format(SRV_PATH_FORMAT, "SMP")
                libPath = String.Format(DLL_PATH_FORMAT, "SMP", "smpttsdll.dll")
            Case NUAN_SRV
                vendor = EngineVendor.NUANCE
                serverPath = String.Format(SRV_PATH_FORMAT, "Nuance")
                libPath = String.Format(DLL_PATH_FORMAT, "Nuance", "NuanceHelper.dll")
            Case Else
                res = False
        End Select

        Return res
    End Function

    ''' <summary>
    ''' Runs the registration program for the given language data file. For chs.syn, jpn.syn and
    ''' kor.syn it registers a second library after waiting up to 1 second for the first run. An
    ''' unlisted language starts nothing.
    ''' </summary>
    Private Shared Sub RegisterEloquenceEngine(ByVal Language As String, ByVal Voice As String)
        Dim p As Process = Nothing

        Select Case Language
            Case "deu.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1031\deu.syn")
            Case "eng.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\2057\eng.syn")
            Case "fra.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1036\fra.syn")
            Case "ita.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1040\ita.syn")
            Case "ptb.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1046\ptb.syn")
            Case "esp.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1034\esp.syn")
            Case "frc.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\3084\frc.syn")
            Case "chs.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\2052\chs.syn")
                p.WaitForExit(1000)
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\2052\chsrom.dll")
            Case "esm.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\2058\esm.syn")
            Case "fin.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1035\fin.syn")
            Case "jpn.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1041\jpn.syn")
                p.WaitForExit(1000)
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1041\jpnrom.dll")
            Case "kor.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1042\kor.syn")
                p.WaitForExit(1000)
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1042\korrom.dll")
            Case "enu.syn"
                p = Process.Start("\Pronto\Speech\Eloquence\EloRegister.exe", "\Pronto\Speech\Eloquence\1033\enu.syn")
        End Select

        If p IsNot Nothing Then
            ' Waits at most 2 seconds for the last registration and then continues whether or not
            ' it finished.
            p.WaitForExit(2000)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites text so that each word is preceded by a marker holding its offset in the original
    ''' text. Nothing and "" are returned unchanged.
    ''' </summary>
    Private Shared Function InsertWordMarkers(ByVal sText As String) As String

        If sText Is Nothing Then
            Return sText
        End If

        If String.Compare(sText, "") = 0 Then
            Return sText
        End If

        ' Capacity is twice the input length. This is only a starting size, since the builder
        ' grows as markers are added.
        Dim sb As New System.Text.StringBuilder(sText.Length * 2)

        Dim i As Integer
        For i = 0 To sText.Length - 1
            Dim crt As Char = sText.Chars(i)
            Select Case crt
                ' The space is replaced by a marker for the word after it; a run of spaces gives
                ' one marker, from the last space. For "a  b", the spaces at 1 and 2 produce a
                ' single " \k3 ". A trailing space gives a marker equal to the text length.
                Case " "c
                    If i + 1 < sText.Length Then
                        If sText.Chars(i + 1) = " "c Then
                            Continue For
                        End If
                    End If

                    sb.Append(String.Format(WORD_MARKER, i + 1))
                Case "\"c
                    sb.Append(TTEXT_END)
                    sb.Append(crt)
                    sb.Append(TTEXT_START)
                Case Else
                    ' Only a text starting with an ordinary character gets a marker 0 at its
                    ' start. For "Hi you" the result is " \k0 Hi \k3 you". A text that starts with
                    ' a space or a backslash has no marker 0.
                    If i = 0 Then
                        sb.Append(String.Format(WORD_MARKER, i))
                    End If
                    sb.Append(crt)
            End Select
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Asks the server synchronously for a parameter value and returns the server's reply. With no
    ''' server window it returns the Integer default, 0.
    ''' </summary>
    Private Function SvrGetParam(ByVal ParamType As ParameterType) As Integer
        Dim msg As Message
        If srvWnd.ToInt32 Then
            msg = New Message
            msg.HWnd = srvWnd
            msg.Msg = UM_CLIENT_COMMAND
            Select Case ParamType
                Case Speaker.ParameterType.Volume
                    msg.WParam = New IntPtr(SSCS.SSC_GET_VOLUME)
                Case Speaker.ParameterType.Rate
                    msg.WParam = New IntPtr(SSCS.SSC_GET_RATE)
                Case Speaker.ParameterType.Pitch
                    msg.WParam = New IntPtr(SSCS.SSC_GET_PITCH)
                Case Speaker.ParameterType.Intonation
                    msg.WParam = New IntPtr(SSCS.SSC_GET_INTONATION)
                Case Speaker.ParameterType.Breathiness
                    msg.WParam = New IntPtr(SSCS.SSC_GET_BREATHINESS)
                Case Speaker.ParameterType.HeadSize
                    msg.WParam = New IntPtr(SSCS.SSC_GET_HEAD_SIZE)
                Case Speaker.ParameterType.Roughness
                    msg.WParam = New IntPtr(SSCS.SSC_GET_ROUGHNESS)
            End Select
            ' SendMessage blocks until the server answers and puts its reply in msg.Result, which
            ' is why the result is read right after.
            MessageWindow.SendMessage(msg)
            Return msg.Result.ToInt32
        End If
    End Function


    ''' <summary>
    ''' Posts the new value in LParam without waiting, so the caller returns before the server
    ''' applies the value and gets no result. Does nothing when no server window is known.
    ''' </summary>
    Private Sub SvrSetParam(ByVal ParamType As ParameterType, ByVal Value As Integer)
        Dim msg As Message
        If srvWnd.ToInt32 Then
            msg = New Message
            msg.HWnd = srvWnd
            msg.Msg = UM_CLIENT_COMMAND
            Select Case ParamType
                Case Speaker.ParameterType.Volume
                    msg.WParam = New IntPtr(SSCS.SSC_SET_VOLUME)
                Case Speaker.ParameterType.Rate
                    msg.WParam = New IntPtr(SSCS.SSC_SET_RATE)
                Case Speaker.ParameterType.Pitch
                    msg.WParam = New IntPtr(SSCS.SSC_SET_PITCH)
                Case Speaker.ParameterType.Intonation
                    msg.WParam = New IntPtr(SSCS.SSC_SET_INTONATION)
                Case Speaker.ParameterType.Breathiness
                    msg.WParam = New IntPtr(SSCS.SSC_SET_BREATHINESS)
                Case Speaker.ParameterType.HeadSize
                    msg.WParam = New IntPtr(SSCS.SSC_SET_HEAD_SIZE)
                Case Speaker.ParameterType.Roughness
                    msg.WParam = New IntPtr(SSCS.SSC_SET_ROUGHNESS)
            End Select
            msg.LParam = New IntPtr(Value)

            MessageWindow.PostMessage(msg)
        End If
    End Sub


    ''' <summary>
    ''' Asks the server whether it supports a parameter. Any nonzero reply means True, and without a
    ''' server window the answer is False.
    ''' </summary>
    Private Function SrvHasParam(ByVal ParamType As ParameterType) As Boolean
        Dim msg As Message
        If srvWnd.ToInt32 Then
            msg = New Message
            msg.HWnd = srvWnd
            msg.Msg = UM_CLIENT_COMMAND
            Select Case ParamType
                Case Speaker.ParameterType.Volume
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_VOLUME)
                Case Speaker.ParameterType.Rate
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_RATE)
                Case Speaker.ParameterType.Pitch
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_PITCH)
                Case Speaker.ParameterType.Intonation
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_INTONATION)
                Case Speaker.ParameterType.Breathiness
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_BREATHINESS)
                Case Speaker.ParameterType.HeadSize
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_HEAD_SIZE)
                Case Speaker.ParameterType.Roughness
                    msg.WParam = New IntPtr(SSCS.SSC_HAS_ROUGHNESS)
            End Select
            MessageWindow.SendMessage(msg)
            Return msg.Result.ToInt32() <> 0
        End If
    End Function


    ''' <summary>
    ''' Routes text by engType. DUMMY posts the start and end messages to this window, so both
    ''' events come later from WndProc, in that order. The marker route and all other server routes
    ''' hand the text to the server with a 1 second send timeout.
    ''' </summary>
    Public Sub Speak(ByVal Text As String, Optional ByVal Cookie As Object = Nothing)
        Dim r As Integer

        ' Saved before routing, so every event from this speech, whether real or simulated,
        ' carries this cookie until the next Speak replaces it.
        crtCookie = Cookie

        Select Case engType
            Case EngineVendor.DUMMY
                Dim m As New Message
                m.HWnd = Hwnd
                m.Msg = UM_SPEECH_START
                MessageWindow.PostMessage(m)

                m.Msg = UM_SPEECH_END
                MessageWindow.PostMessage(m)
            Case EngineVendor.LOQUENDO
                ' Only this vendor gets word markers added, so its word-marker indexes are offsets
                ' into the caller's text.
                Text = InsertWordMarkers(Text)
                If srvWnd.ToInt32 Then
                    SendTextMessageTimeout(srvWnd, WM_SETTEXT, 0, Text, 0, 1000, r)
                Else
                    Exit Select
                End If
            Case EngineVendor.INTTS
                multiSpeaker.Speak(Text)
            Case Else
                If srvWnd.ToInt32 Then
                    SendTextMessageTimeout(srvWnd, WM_SETTEXT, 0, Text, 0, 1000, r)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' DUMMY only simulates the end event, the multi-speaker route delegates, and server routes
    ''' post SSC_SHUT_UP without waiting for the server to act on it.
    ''' </summary>
    Public Sub ShutUp()
        Select Case engType
            Case EngineVendor.DUMMY
                Dim m As New Message
                m.HWnd = Hwnd
                m.Msg = UM_SPEECH_END
                MessageWindow.PostMessage(m)
            Case EngineVendor.INTTS
                multiSpeaker.ShutUp()
            Case Else
                If srvWnd.ToInt32 Then
                    PostMsg(srvWnd, UM_CLIENT_COMMAND, SSCS.SSC_SHUT_UP, 0)
                End If
        End Select
    End Sub

#Region "Properties"

    Public ReadOnly Property IsMultiSpeaker() As Boolean
        Get
            Return (engType = EngineVendor.INTTS)
        End Get
    End Property

    ''' <summary>
    ''' Valid only on a multi-speaker set up through the XML Init. Otherwise a SpeakerException is
    ''' thrown instead of a TTSError being returned.
    ''' </summary>
    Public Function SetSubSpeaker(ByVal xmlFile As String, ByVal preset As MultiSpeakerPreset) As TTSError
        If Not IsMultiSpeaker Then
            Throw New SpeakerException("This is not a multi-speaker", TTSError.EngineNotSupported)
        End If

        If multiSpeaker Is Nothing Then
            Throw New SpeakerException("The multi-speaker object is null.", TTSError.Unexpected)
        End If

        Return multiSpeaker.SetSubSpeaker(xmlFile, preset)
    End Function

    ''' <summary>
    ''' Created only by the XML Init for INTTTS_SRV. WithEvents connects it to the handler at the
    ''' end of the class.
    ''' </summary>
    Private WithEvents multiSpeaker As MultiSpeaker = Nothing

    ''' <summary>
    ''' Set values are clamped to 0 to 100; for example, 150 is stored as 100 and -5 as 0. DUMMY
    ''' always reports 100 and ignores sets. The preset argument is used only by the multi-speaker
    ''' route.
    ''' </summary>
    Public Property Volume(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.Volume(preset)
            End If

            If engType = EngineVendor.DUMMY Then
                Return 100
            End If

            Return SvrGetParam(Speaker.ParameterType.Volume)
        End Get
        Set(ByVal Value As Integer)
            If Value > 100 Then
                Value = 100
            End If

            If Value < 0 Then
                Value = 0
            End If


            If engType = EngineVendor.INTTS Then
                multiSpeaker.Volume(preset) = Value
            ElseIf engType <> EngineVendor.DUMMY Then
                SvrSetParam(Speaker.ParameterType.Volume, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing and 0 to 100 clamping as Volume. DUMMY always reports 100.
    ''' </summary>
    Public Property Rate(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.Rate(preset)
            End If

            If engType = EngineVendor.DUMMY Then
                Return 100
            End If

            Return SvrGetParam(Speaker.ParameterType.Rate)
        End Get
        Set(ByVal Value As Integer)
            If Value > 100 Then
                Value = 100
            End If
            If Value < 0 Then
                Value = 0
            End If

            If engType = EngineVendor.INTTS Then
                multiSpeaker.Rate(preset) = Value
            ElseIf engType <> EngineVendor.DUMMY Then
                SvrSetParam(Speaker.ParameterType.Rate, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing and 0 to 100 clamping as Volume. DUMMY always reports 100.
    ''' </summary>
    Public Property Pitch(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.Pitch(preset)
            End If

            If engType = EngineVendor.DUMMY Then
                Return 100
            End If
            Return SvrGetParam(Speaker.ParameterType.Pitch)
        End Get
        Set(ByVal Value As Integer)
            If Value > 100 Then
                Value = 100
            End If

            If Value < 0 Then
                Value = 0
            End If
            If engType = EngineVendor.INTTS Then
                multiSpeaker.Pitch(preset) = Value
            ElseIf engType <> EngineVendor.DUMMY Then
                SvrSetParam(Speaker.ParameterType.Pitch, Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the ELO_SRV server and the multi-speaker route support this. Every other engine reads 0
    ''' and ignores sets, and values are sent without clamping.
    ''' </summary>
    Public Property Intonation(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.ELOQUENCE Then
                Return SvrGetParam(Speaker.ParameterType.Intonation)
            ElseIf engType = EngineVendor.INTTS Then
                Return multiSpeaker.Intonation(preset)
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)

            If engType = EngineVendor.ELOQUENCE Then
                SvrSetParam(Speaker.ParameterType.Intonation, Value)
            ElseIf engType = EngineVendor.INTTS Then
                multiSpeaker.Intonation(preset) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing as Intonation: ELO_SRV server or multi-speaker only; otherwise 0, and the value
    ''' is not clamped.
    ''' </summary>
    Public Property Breathiness(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.ELOQUENCE Then
                Return SvrGetParam(Speaker.ParameterType.Breathiness)
            ElseIf engType = EngineVendor.INTTS Then
                Return multiSpeaker.Breathiness(preset)
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If engType = EngineVendor.ELOQUENCE Then
                SvrSetParam(Speaker.ParameterType.Breathiness, Value)
            ElseIf engType = EngineVendor.INTTS Then
                multiSpeaker.Breathiness(preset) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing as Intonation: ELO_SRV server or multi-speaker only; otherwise 0, and the value
    ''' is not clamped.
    ''' </summary>
    Public Property HeadSize(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.ELOQUENCE Then
                Return SvrGetParam(Speaker.ParameterType.HeadSize)
            ElseIf engType = EngineVendor.INTTS Then
                Return multiSpeaker.HeadSize(preset)
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If engType = EngineVendor.ELOQUENCE Then
                SvrSetParam(Speaker.ParameterType.HeadSize, Value)
            ElseIf engType = EngineVendor.INTTS Then
                multiSpeaker.HeadSize(preset) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same routing as Intonation: ELO_SRV server or multi-speaker only; otherwise 0, and the value
    ''' is not clamped.
    ''' </summary>
    Public Property Roughness(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Integer
        Get
            If engType = EngineVendor.ELOQUENCE Then
                Return SvrGetParam(Speaker.ParameterType.Roughness)
            ElseIf engType = EngineVendor.INTTS Then
                Return multiSpeaker.Roughness(preset)
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            If engType = EngineVendor.ELOQUENCE Then
                SvrSetParam(Speaker.ParameterType.Roughness, Value)
            ElseIf engType = EngineVendor.INTTS Then
                multiSpeaker.Roughness(preset) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every engine type other than the multi-speaker asks the server, DUMMY included, so the
    ''' answer is False whenever no server window is known.
    ''' </summary>
    Public ReadOnly Property HasVolume(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasVolume(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Volume)
            End If
        End Get
    End Property

    Public ReadOnly Property HasRate(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasRate(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Rate)
            End If
        End Get
    End Property

    Public ReadOnly Property HasPitch(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasPitch(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Pitch)
            End If
        End Get
    End Property

    Public ReadOnly Property HasIntonation(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasIntonation(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Intonation)
            End If
        End Get
    End Property

    Public ReadOnly Property HasBreathiness(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasBreathiness(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Breathiness)
            End If
        End Get
    End Property

    Public ReadOnly Property HasHeadSize(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasHeadSize(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.HeadSize)
            End If
        End Get
    End Property

    Public ReadOnly Property HasRoughness(Optional ByVal preset As MultiSpeakerPreset = MultiSpeakerPreset.NOT_SET) As Boolean
        Get
            If engType = EngineVendor.INTTS Then
                Return multiSpeaker.HasRoughness(preset)
            Else
                Return SrvHasParam(Speaker.ParameterType.Roughness)
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds license details only for NUAN_SRV; every other engine returns Nothing. language must
    ''' not be Nothing, because spaces in it are replaced with underscores.
    ''' </summary>
    Public Shared Function GetLicenseInfo(ByVal engine As String, ByVal language As String, ByVal voice As String) As Utilities.LicenseInfo
        Dim fmt As String
        Dim prdFmt As String
        Dim licName As String
        Dim li As Utilities.LicenseInfo = Nothing

        fmt = "{0}_{1}_{2}"

        prdFmt = "VOICE:" + fmt

        language = language.Replace(" "c, "_"c)

        licName = Nothing
        Dim mainKey As String = Nothing

        Select Case engine
            Case INTTTS_SRV
                ' no license for Internal TTS
                li = Nothing
            Case NUAN_SRV
                li = New Utilities.LicenseInfo
                li.ProductID = String.Format(prdFmt, "Nuance", language, voice)
                ' For language "US English" and voice "V", ProductID becomes "VOICE:" plus the
                ' vendor folder name plus "_US_English_V". The file is the same name plus ".lic"
                ' inside the licenses directory.
                li.LicenseFile = System.IO.Path.Combine(Utilities.LicensesDirectory, String.Format(fmt, "Nuance", language, voice) & ".lic")
        End Select
        Return li
    End Function


#Region "Multi Speaker handlers"
    ''' <summary>
    ''' Converts multi-speaker notifications into the same public events the server route raises,
    ''' with the current cookie. The word-marker index comes from the event data.
    ''' </summary>
    Private Sub multiSpeaker_OnMultiSpeakerEvent(ByVal sender As Object, ByVal eventArgs As MultiSpeaker.SpeakerDataEventArgs) Handles multiSpeaker.OnMultiSpeakerEvent
        Select Case eventArgs.Type

            Case MultiSpeaker.EventType.SOS
                RaiseEvent OnSpeechStart(crtCookie)
            Case MultiSpeaker.EventType.EOS
                RaiseEvent OnSpeechEnd(crtCookie)
            Case MultiSpeaker.EventType.WMK
                RaiseEvent OnWordMarker(eventArgs.EventData, crtCookie)
        End Select
    End Sub
#End Region
End Class
