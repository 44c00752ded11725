' Publishes the device's braille display contents through an embedded web server. The constructor
' localizes the form, registers a settings menu item and subscribes to display updates. It also
' gives the server a one-time JSON description of the device. Start and Stop drive the server, and
' the server's events then set the buttons, status text, shared page lock and AppState.
' OnDisplayData pushes each new text, cursor and selection as JSON under that lock, but only while
' AppState is RUNNING.
Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Pronto
Imports ProntoLib
Imports Braille = Pronto.Braille
Imports System.IO
Public Class frmWebServer
    Inherits Form
    Private Enum State
        RUNNING
        STOPED
    End Enum

    Private devData As DeviceData
    Private Const NO_DATA As String = "No Data Available"
    Private WithEvents FormReader As Pronto.FormReader
    Private WithEvents AppManager As AppManager
    Private MI_RemoteViewer As MenuItem
    Private WithEvents webServer As WebServer
    ''' <summary>
    ''' The server's page lock, assigned only in webServer_ServerStarted; it is Nothing until then.
    ''' </summary>
    Private WSLock As Object
    Private oStrings As Strings
    Private chkLCD As CheckBox
    ''' <summary>
    ''' Gates OnDisplayData; only the server's NetStatusChange event changes it, and it starts as
    ''' STOPED.
    ''' </summary>
    Private AppState As State


    Sub New()
        Me.InitializeComponent()
        AppManager = New AppManager(Me)
        MI_RemoteViewer = New MenuItem
        MI_RemoteViewer.Text = "ProntoRemoteViewer"
        Me.AddToSettingsMenu()
        FormReader = New Pronto.FormReader(Me, False)
        oStrings = New Strings()
        With FormReader
            .LocalizeControls("WebServer.xml", Nothing)
            .LocalizeStrings(oStrings, "WebServer.xml", "")
        End With
        devData = New DeviceData
        AddHandler Visual_Display.NewData, AddressOf OnDisplayData
        AppState = State.STOPED
        txtStatus.Text = oStrings.no_data

        webServer = New WebServer(80, "\Pronto\WebServer\", "\Pronto\WebServer\", "index.htm")
        devData.DeviceType = RetrieveProntoModel()
        devData.CellsNumber = 0
        ' An internal braille device takes precedence over an external one; with neither, the
        ' count stays 0.
        If Braille.GetInternalBrailleDevice IsNot Nothing Then
            devData.CellsNumber = Braille.GetInternalBrailleDevice.CellCount
        ElseIf Braille.GetExternalBrailleDevice IsNot Nothing Then
            devData.CellsNumber = Braille.GetExternalBrailleDevice.CellCount
        End If
        ' Device info is captured once here, so DeviceType and CellsNumber must be set before this
        ' line.
        webServer.UpdateDeviceData = devData.JSONGetDeviceInfo
        btnStart.Enabled = True
        btnStop.Enabled = False
        chkLCD = Visual_Display.GetCheckBox

    End Sub
    Private Sub AddToSettingsMenu()
        AppManager.AddMenuItem(MI_RemoteViewer, AppManager.MenuSection.settings, 1000)
    End Sub
    Private Sub OnDisplayData(ByVal txt As String, ByVal curPos As Integer, ByVal selStart As Integer, ByVal selLength As Integer)
        ' While stopped, updates are dropped rather than queued, so the page only reflects text
        ' received after the server reports it is up.
        If AppState = State.STOPED Then Exit Sub
        devData.BrailleText = txt + " "
        devData.CursorPosition = curPos
        devData.SelectionStart = selStart
        devData.SelectionLength = selLength
        ' SyncLock on Nothing throws, so this path needs ServerStarted to have assigned WSLock
        ' before NetStatusChange reports True.
        SyncLock WSLock
            webServer.UpdateBrailleData = devData.JSONGetBrailleData
        End SyncLock
    End Sub
    Private Sub ShowMe()
        If Not Visible Then
            Show()
        End If
        BringToFront()
        txtStatus.Focus()
    End Sub
    ''' <summary>
    ''' Declared without As, so the result is an Object holding a display name; e.g.
    ''' PRONTO_18_BRAILLE_BOX_18 gives "Pronto!18", while Panther, PRONTO_70 and unlisted types give
    ''' "UNKNOWN".
    ''' </summary>
    Private Function RetrieveProntoModel()
        Select Case Pronto.Config.DeviceType()
            Case DeviceInfo.ProntoDeviceTypes.PANTHER10
                Return "UNKNOWN"
            Case DeviceInfo.ProntoDeviceTypes.PANTHER10_BRAILLE_BOX
                Return "UNKNOWN"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_18
                Return "Pronto!18"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_18_BRAILLE_BOX_18
                Return "Pronto!18"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_40
                Return "Pronto!40"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_70
                Return "UNKNOWN"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_QS
                Return "Pronto!QS"
            Case DeviceInfo.ProntoDeviceTypes.PRONTO_UNDEFINED
                Return "UNKNOWN"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function
    Private Sub webServer_NetStatusChange(ByVal Status As Boolean) Handles webServer.NetStatusChange
        If Status Then
            AppState = State.RUNNING
        Else
            AppState = State.STOPED
        End If
    End Sub
    Private Sub webServer_RequestPageUpdate(ByVal Path As String, ByVal Page As String) Handles webServer.RequestPageUpdate

    End Sub
    Private Sub webServer_ServerStarted(ByVal ServerAddress As System.Net.IPAddress, ByVal ServerPort As System.Int32) Handles webServer.ServerStarted
        txtStatus.Text = String.Format(oStrings.ip_address, webServer.MyIpAddress.ToString())
        WSLock = webServer.WebPageLock
        btnStart.Enabled = False
        btnStop.Enabled = True
    End Sub

    Private Sub webServer_ServerStopped() Handles webServer.ServerStopped
        txtStatus.Text = oStrings.no_data
        btnStart.Enabled = True
        btnStop.Enabled = False
    End Sub

    Private Sub webServer_WebConnection(ByVal HostIP As System.String, ByVal HostName As System.String) Handles webServer.WebConnection

    End Sub
    ''' <summary>
    ''' Any menu item raised through AppManager opens the form; mi is not checked.
    ''' </summary>
    Private Sub AppManager_On_MenuItemClick(ByVal mi As MenuItem) Handles AppManager.On_MenuItemClick
        ShowMe()
    End Sub

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' The LCD checkbox is ticked here and unticked on Stop; the buttons themselves change only
        ' in the server's started and stopped handlers.
        chkLCD.Checked = True
        webServer.Start()
        txtStatus.Focus()
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
        chkLCD.Checked = False
        webServer.Stop()
        txtStatus.Focus()
    End Sub
End Class

Public Class Loader
    Public Shared Sub load()
        ' The form is built only when the localization file exists; it is not shown here, and the
        ' settings menu item registered in its constructor opens it.
        If File.Exists(Pronto.Strings.Pathes.Localize(-1) + "\WebServer.xml") Then
            Dim frm As New frmWebServer
        End If
    End Sub
End Class
