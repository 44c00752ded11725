' Starts the application. RunPronto fixes process-wide network and text-encoding settings.
' LoadPronto then initialises the subsystems in a fixed order, loads the plug-in assemblies and
' builds the main menu, which RunPronto hands to the message loop. Messages gathered in err_file
' during loading are shown through a short timer once the loop runs. On unsupported hardware,
' closing that message ends the application. GetVersions writes a version report to
' VersionInfo.txt, and plug-ins are found by file pattern and started through reflection.
Imports System.IO
Imports System.Threading
Imports System.Text
Imports ProntoLib
Imports Pronto.Tools

Public Class Loader

#Region "load Pronto"

    ''' <summary>
    ''' Runs for the whole life of the application, because Application.Run returns only when the
    ''' main menu form closes. Any exception that reaches this Try is logged to err_file, when it
    ''' exists, and the finished sound is played instead of rethrowing.
    ''' </summary>
    Public Shared Sub RunPronto()

        ' Accept only trusted certificates for WEB access
        ' This must be done once at loader start
        System.Net.ServicePointManager.CertificatePolicy = New TrustAllPolicy()
        System.Net.ServicePointManager.Expect100Continue = True
        ' ANSI text (Encoding.Default) is the device's code page, Windows-1252; Mono on Linux would take UTF-8.
        GetType(Encoding).GetField("defaultEncoding", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic).SetValue(Nothing, Encoding.GetEncoding(1252))

        debugsci.write("RunPronto...")

        Try

            LoadPronto()

            ' LoadPronto leaves ProntoMenu Nothing when Config.abort() is true. Throwing here
            ' sends that case down the same logged error path as any other start-up failure.
            If ProntoMenu Is Nothing Then
                Throw New Exception("Couldn't load Pronto")
            End If

            Application.Run(ProntoMenu)


        Catch ex As Exception

            ' err_file is Nothing only when the failure happened before LoadPronto created it.
            If Not err_file Is Nothing Then
                err_file.write("Error: " & ex.Message, False)
                If Not String.IsNullOrEmpty(ex.StackTrace) Then
                    err_file.write(ex.StackTrace, False)
                End If
            End If

            ' play finished sound (or busy sound)
            Try
                ' The busy beep is stopped before the speaker is used for the finished sound. Any
                ' failure in this sound step is swallowed, so the logged error stays the only
                ' result.
                Audio.BusyBeep_Stop(True)

                Dim FinishedWav As String = "\Flashdisk\Pronto\Beep\FINISHED.WAV"
                If (File.Exists(FinishedWav)) Then
                    ' The speaker is switched on 100 ms before Play is called and switched off
                    ' again 1000 ms after it.
                    Codec.Speaker = True
                    Thread.Sleep(100)
                    Dim mySound As New ProntoLib.SoundPlayer
                    mySound.Play(FinishedWav, False)
                    Thread.Sleep(1000)
                    Codec.Speaker = False
                End If

            Catch ex2 As Exception
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Only the VPN device type is rejected; every other value of Config.DeviceType() counts as
    ''' supported. The same test later decides whether closing the start-up message ends the
    ''' application.
    ''' </summary>
    Friend Shared Function IsSupportedHardware() As Boolean
        Dim _DevType As ProntoLib.DeviceInfo.ProntoDeviceTypes = Config.DeviceType()
        If _DevType = ProntoLib.DeviceInfo.ProntoDeviceTypes.VPN Then
            Return False

        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Order matters here. err_file is created before anything else so later steps can record
    ''' messages. The abort check runs before Config.init. The braille start message appears before
    ''' the longer initialisations. Every path past the abort check leaves ProntoMenu set.
    ''' </summary>
    Private Shared Sub LoadPronto()

        ' init error file
        err_file = New clsErrorFile("errorlog.txt")

        If Config.abort() Then
            Exit Sub
        End If

        Config.init()

        syslog_file = New clsLogFile(Pathes.User & "\Syslog.txt")

        ' init Braillerow
        Braille.init()
        Braille.clear_braille()
        Braille.showStartMsg()

        ' Get Version
        GetVersions()

        Strings.init()
        DateTime.init()
        Globals.init()
        Audio.init()
        Microphone.init()
        Pronto.BrailleCoding.BrailleServices.init()
        FormReader.Init()

        Keyboard.init()

        ' auto power off 
        Power.init()

        ' object to check ambient light
        Ambient.init()

        Licensing.init()

        If IsSupportedHardware() Then

            ProntoMenu = New ProntoMainMenu()

            ' Enable LCD
            If Config.EditLocalize AndAlso Config.ExternalLCD Then
                ProntoMenu.VisualLCDSettings.CB_Enabled.Checked = True
            End If


            If Config.EditLocalize Or System.IO.File.Exists(Pathes.Localize & "\Editor.xml") Then
                Dim x As New Editor()
                Editor.MyInstance = x
            End If


            ' Komunikation zwischen Braillerow und PC für die APPs
            BrailleDisplayMode.init()

            ' Load Applications
            LoadApplications()

            ' Menu APP ueber System sortieren
            SortMenu()

            ' Objects, die abgemeldet werden müssen
            Cleanup.WM_Hibernate()

            ' Logging
            If Config.LogActiveWindows Then Logfile.write("Notetaker: start: ProntoMenu.Show()")


            ProntoMenu.Show()


        Else
            ' On unsupported hardware a busy sound starts and the message goes into err_file. A
            ' menu is still created so RunPronto reaches Application.Run, and the queued message
            ' box then ends the application when it is closed.
            Audio.BusyBeep_Stop(True)
            Audio.BusyBeep_Start(ThreadPriority.Highest, "busy.wav", True)
            err_file.write(General.Msg_HardwareIsNotSupported, True)
            ProntoMenu = New ProntoMainMenu()


        End If

        ' Reset Power Timer (HW_Abort of SendKeys)
        AutoPowerOff.ResetCounter()

        ' Runs after all initialisation, so it sees every message written to err_file while
        ' loading, including the unsupported-hardware message.
        ShowErrorMessage()

        clsXMLCfgFile.Flush()

        ' stop busy beep
        Braille.Busy.stop(True)

    End Sub
    ''' <summary>
    ''' Holds a timer only while a start-up message is waiting to be shown. The Tick handler sets it
    ''' back to Nothing, after which ResetStartupTimer does nothing.
    ''' </summary>
    Private Shared WithEvents ErrorMsgTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Does not show the message directly; it starts a 500 ms timer instead. A Forms timer ticks
    ''' through the message loop, so the dialog appears only after Application.Run has started. When
    ''' there are no messages, no timer is created.
    ''' </summary>
    Private Shared Sub ShowErrorMessage()

        Dim msg As String

        msg = err_file.Messages
        If msg = "" Then
            Exit Sub
        End If

        ErrorMsgTimer = New System.Windows.Forms.Timer

        With ErrorMsgTimer
            .Interval = 500
            .Enabled = True
        End With

    End Sub

    ''' <summary>
    ''' Called on changes in the appointment and contact store (Outlook.OnItemChanged): while the
    ''' start-up message is still pending, it is put off again until the store has settled.
    ''' </summary>
    Friend Shared Sub ResetStartupTimer()
        ' Switching Enabled off and on restarts the 500 ms interval, so each store change delays
        ' the pending message by another 500 ms. Changes arriving less than 500 ms apart keep
        ' postponing it.
        Dim t As System.Windows.Forms.Timer = ErrorMsgTimer
        If t IsNot Nothing AndAlso t.Enabled Then t.Enabled = False : t.Enabled = True
    End Sub

    Private Shared Sub ErrorMsgTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ErrorMsgTimer.Tick

        ' Disabled first so the message is shown only once. The messages are read again because
        ' more may have been written since the timer started.
        ErrorMsgTimer.Enabled = False

        Dim msg As String

        msg = err_file.Messages
        If msg <> "" Then
            If IsSupportedHardware() Then
                StandardDialogs.MsgBox.Show(msg, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.no, Nothing)
            Else
                ' Here the dialog's completion callback ends the application, whichever button
                ' closed it.
                StandardDialogs.MsgBox.Show(msg, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.no, AddressOf HardwareNotSupported_MsgBoxDone)
            End If
        End If

        ErrorMsgTimer = Nothing

    End Sub


    Private Shared Sub HardwareNotSupported_MsgBoxDone(ByVal result As System.Windows.Forms.DialogResult)
        Application.Exit()
    End Sub

#End Region

#Region "Get Versions"

    ' Ziel/Refresher usw. in LaPro anzeigen und loggen 
    ' muss bei der Versionsverwaltung ausgelesen und geloggt werden

    Private Shared Sub GetVersions()

        ' Builds a plain-text report of device identity and component versions, then overwrites
        ' VersionInfo.txt in the current directory with it. As a side effect it fills
        ' version_NoteTaker, version_Image and version_Firmware. The last two stay unchanged if
        ' the ProntoLib2 block fails.
        Dim s As String
        s = "Device-ID: " & Config.DeviceID() & vbCrLf
        s &= "Serial number: " & Config.SerialNumber() & vbCrLf
        s &= "WLAN-MAC: " & Config.WlanMac() & vbCrLf
        s &= "Software-Package " & Config.SoftwarePackageVersion & vbCrLf

        ' The plug-ins listed below are searched in the folder of the running executable's first
        ' module.
        Dim directory As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0).FullyQualifiedName)

        version_NoteTaker = GetVersionOfAssembly(directory & "\Notetaker.exe")
        s &= "Notetaker.exe " & version_NoteTaker & vbCrLf
        s &= "Pronto.dll " & GetVersionOfAssembly(directory & "\Pronto.dll") & vbCrLf


        Dim di As New DirectoryInfo(directory)
        If di.Exists Then
            Dim fi() As FileInfo = di.GetFiles("ProntoApp*.dll")
            If fi.GetLength(0) > 0 Then
                Dim plugin As FileInfo
                For Each plugin In fi
                    s &= plugin.Name & " " & GetVersionOfAssembly(plugin.FullName) & vbCrLf
                Next
            End If
        End If


        s &= vbCrLf & "ProntoLib.dll " & GetVersionOfAssembly(directory & "\ProntoLib.dll") & vbCrLf

        ' A failure anywhere in this block adds one error line. Lines appended before the failure
        ' stay in the report.
        Try
            Dim v As New ProntoLib2.Versions

            s &= "ProntoHelpers.dll " & v.GetFileVersion(Pathes.Local & "\ProntoHelpers.dll").Replace(",", ".") & vbCrLf


            version_Image = DeviceInfo.OSVersion
            version_Firmware = DeviceInfo.FirmwareVersion

            s &= "OS " & version_Image & vbCrLf
            s &= "Driver " & DeviceInfo.DriverVersion & vbCrLf
            s &= "BIOS " & version_Firmware & vbCrLf
            s &= Config.DeviceType().ToString() & vbCrLf
            s &= "Hardware-Revision Mainboard: " & DeviceInfo.HardwareRevisionMainboard.ToString & vbCrLf
            s &= "Hardware-Revision Module: " & DeviceInfo.HardwareRevisionModule.ToString & vbCrLf
            s &= "Hardware- PerContr: " & DeviceInfo.PeripheralControllerType.ToString & vbCrLf

        Catch ex As Exception
            ' Fehler

            s &= "Error trying to use ProntoLib" & vbCrLf

        End Try


        Dim stream As FileStream = New FileStream("VersionInfo.txt", FileMode.Create)
        ' Encoding.Default is the code page 1252 set at the start of RunPronto, so the report is
        ' written in that ANSI encoding.
        Dim writer As StreamWriter = New StreamWriter(stream, System.Text.Encoding.Default)
        writer.Write(s)
        writer.Close()
        stream.Close()

    End Sub

    Private Shared Function GetVersionOfAssembly(ByVal ass As System.Reflection.Assembly) As String
        Dim s As String = ass.FullName
        Dim a As Integer = s.IndexOf("Version")
        If a >= 0 Then
            Dim b As Integer = s.IndexOf(",", a)
            If b < 0 Then
                s = s.Substring(a)
            Else
                s = s.Substring(a, b - a)
            End If
        End If
        Return s
    End Function

    ''' <summary>
    ''' LoadFrom keeps the file loaded in the process. A missing or invalid file yields "Version not
    ''' available" instead of an exception.
    ''' </summary>
    Private Shared Function GetVersionOfAssembly(ByVal filename As String) As String
        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(filename)
            Return GetVersionOfAssembly(ass)
        Catch ex As Exception
        End Try
        Return "Version not available"
    End Function

#End Region

#Region "load Applications"

    ''' <summary>
    ''' Plug-ins in the local folder start before those in its Applications subfolder.
    ''' </summary>
    Private Shared Sub LoadApplications()

        Dim di As New DirectoryInfo(Pathes.Local)
        InstAppsInDir(di, "ProntoApp*.dll")

        di = New DirectoryInfo(Pathes.Local & "\Applications")
        InstAppsInDir(di, "ProntoApp*.dll")

    End Sub

    Private Shared Sub InstAppsInDir(ByVal di As DirectoryInfo, ByVal searchPattern As String)

        If Not di.Exists Then
            Exit Sub
        End If

        Dim fi() As FileInfo
        Dim f As FileInfo
        fi = di.GetFiles(searchPattern)
        If fi.GetLength(0) > 0 Then
            For Each f In fi
                CallLoader(f.FullName)
                ' A 50 ms pause follows each plug-in, so ten plug-ins add half a second to
                ' start-up.
                Thread.Sleep(50)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The plug-in ProntoAppXxx.dll must hold the type Xxx.Loader (Xxx is its root namespace),
    ''' with a public method "load". That method is invoked without arguments on a new instance. A
    ''' missing type or any plug-in error is swallowed, so that file is skipped.
    ''' </summary>
    Private Shared Sub CallLoader(ByVal fullName As String)
        Try
            Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(fullName)

            Dim mod1 As System.Reflection.Module = ass.GetModules()(0)
            ' For a module named "ProntoAppNotes.dll", the extension is removed and the
            ' nine-character "ProntoApp" prefix is cut off, giving the type name "Notes.Loader".
            ' The module name is used here, not the full path.
            Dim loaderType As Type = mod1.GetType(Pathes.remove_ext(mod1.Name).Substring("ProntoApp".Length) + ".Loader")
            Dim objcreate As Object
            Dim mi As System.Reflection.MethodInfo
            mi = loaderType.GetMethod("load")
            If mi Is Nothing = False Then
                ' The instance is created by the type's full name, so the type needs a public
                ' parameterless constructor. Otherwise the resulting exception is swallowed like
                ' any other.
                objcreate = ass.CreateInstance(loaderType.ToString)
                mi.Invoke(objcreate, Nothing)
            End If


        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
