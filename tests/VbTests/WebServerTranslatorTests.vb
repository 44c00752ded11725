Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports QuaneRexTranslator
Imports Xunit

''' <summary>
''' 009_QuaneRexWebServer (remote viewer) and 012_QuaneRexTranslator in the running program, driven
''' as a user does (menu item, buttons, the offered translator command) on the program's UI thread.
''' The translator talks to the stand-in service in stubs/TranslatorService, started here.
''' </summary>
<Collection("Pronto started")>
Public Class WebServerTranslatorTests

    Public Sub New(ByVal start As StartFixture)
        Assert.True(start.Shown, "the main menu was not shown")
    End Sub

    ''' <summary>
    ''' Polls the condition every 100 ms for up to 30 s and fails the test, naming what was awaited,
    ''' once the deadline passes. The condition runs on the calling thread, so any condition that
    ''' reads controls wraps its reads in OnUi itself.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal what As String, ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(30)
        Do Until condition()
            Assert.True(Date.Now < deadline, "timed out waiting for " & what)
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>
    ''' Searches the whole control tree (the True argument) and takes the first match; a name that
    ''' matches nothing throws an IndexOutOfRangeException rather than returning Nothing.
    ''' </summary>
    Private Shared Function Ctl(ByVal frm As Form, ByVal name As String) As Control
        Return frm.Controls.Find(name, True)(0)
    End Function

    Private Shared Function Text(ByVal frm As Form, ByVal name As String) As String
        Return CStr(OnUi(Function() Ctl(frm, name).Text))
    End Function

    ''' <summary>
    ''' Depth-first search: each item is tested before its submenu, so the first item with that text
    ''' in menu order wins, and Nothing means no item at any depth carries it.
    ''' </summary>
    Private Shared Function FindItem(ByVal items As Menu.MenuItemCollection, ByVal text As String) As MenuItem
        For Each mi As MenuItem In items
            If mi.Text = text Then Return mi
            Dim found As MenuItem = FindItem(mi.MenuItems, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>One request on its own connection; returns everything the server sent before closing.</summary>
    Private Shared Function HttpGet(ByVal host As String, ByVal path As String, Optional ByVal headers As String = "") As String
        ' Each call opens a fresh connection to port 80 and reads until the server closes it; a
        ' server that never closes makes the read fail after the 10 s ReceiveTimeout instead of
        ' hanging the test.
        Using client As New TcpClient(host, 80)
            client.ReceiveTimeout = 10000
            ' Extra header lines must each end in CRLF, because the single CRLF appended after
            ' them is what ends the header block.
            Dim request As Byte() = Encoding.ASCII.GetBytes("GET " & path & " HTTP/1.1" & vbCrLf & "Host: " & host & vbCrLf & headers & vbCrLf)
            client.GetStream().Write(request, 0, request.Length)
            Return New StreamReader(client.GetStream(), Encoding.UTF8).ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub RemoteViewer_ServesPageAndBrailleLineUntilStopped()
        Dim mi As MenuItem = CType(OnUi(Function() FindItem(Pronto.Globals.ProntoMenu.Menu.MenuItems, "ProntoRemoteViewer")), MenuItem)
        Assert.NotNull(mi)
        DoUi(Sub() mi.PerformClick())
        Dim frm As Form = CType(OnUi(Function() Application.OpenForms.Cast(Of Form)().First(Function(f) f.Name = "frmWebServer")), Form)
        Dim host As String = ""
        Click(frm, "btnStart")
        Try
            ' btnStop becoming enabled is taken as the sign that the server has started.
            WaitFor("the server to start", Function() CBool(OnUi(Function() Ctl(frm, "btnStop").Enabled)))
            Dim status As String = Text(frm, "txtStatus")
            ' The host is the last space-separated word of the status text, so the status must end
            ' with the address the server listens on.
            host = status.Substring(status.LastIndexOf(" ") + 1)

            Dim page As String = HttpGet(host, "/")
            Assert.StartsWith("HTTP/1.1 200 OK", page)
            Assert.EndsWith(File.ReadAllText("/Pronto/WebServer/index.htm"), page)
            ' a "?" in a header (here the referrer's query) does not make the page a parameter request
            Assert.EndsWith(File.ReadAllText("/Pronto/WebServer/index.htm"), HttpGet(host, "/", "Referer: http://" & host & "/?brailleData" & vbCrLf))
            ' The braille line shows the status text; one request gets one reply.
            WaitFor("the braille line", Function() HttpGet(host, "/?brailleData").Contains(status))
            Dim reply As String = HttpGet(host, "/?brailleData")
            ' Splitting on "HTTP/1.1" yields one more piece than there are occurrences, so
            ' subtracting one counts status lines; exactly one means a single reply came back on
            ' this connection.
            Assert.Equal(1, reply.Split(New String() {"HTTP/1.1"}, StringSplitOptions.None).Length - 1)
        Finally
            ' Stopping in Finally keeps a failed assertion from leaving the server listening for
            ' the tests that follow.
            Click(frm, "btnStop")
        End Try
        Assert.Throws(Of SocketException)(Function() HttpGet(host, "/"))
    End Sub

    <Fact>
    Public Sub RemoteViewer_BrailleLineWithQuoteAndBackslash_StaysJson()
        ' The text holds a double quote and a backslash, the two characters JSON must escape; the
        ' expected substring shows each of them preceded by a backslash.
        Dim data As New QuaneRexWebServer.DeviceData With {.BrailleText = "say ""hi"" C:\"}
        Assert.Contains("""BrailleText"":""say \""hi\"" C:\\""", data.JSONGetBrailleData())
    End Sub

    ''' <summary>
    ''' A translator as the loader makes it, pointed at the stand-in service by the setting
    ''' PRONTO_TRANSLATOR_URL, given a command as AppManager.OfferFile hands it on.
    ''' </summary>
    Private Shared Function OfferToNewTranslator(ByVal service As TranslatorService.TranslatorServer, ByVal command As String) As Form
        Environment.SetEnvironmentVariable("PRONTO_TRANSLATOR_URL", service.Url)
        Dim frm As Form = CType(OnUi(Function() New ProntoTranslatorForm), Form)
        Offer(frm, command)
        ' A selected output language is taken as the sign that both language lists have been
        ' filled.
        WaitFor("the language lists", Function() CBool(OnUi(Function() DirectCast(Ctl(frm, "lstOutputLang"), ListBox).SelectedItem IsNot Nothing)))
        Return frm
    End Function

    Private Shared Sub Offer(ByVal frm As Form, ByVal command As String)
        ' The form's AppManager property is not public, so it is read by reflection with NonPublic
        ' instance binding; the consumed flag it sets is not checked here.
        Dim am As Pronto.AppManager = CType(frm.GetType().GetProperty("AppManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), Pronto.AppManager)
        Dim consumed As Boolean = False
        DoUi(Sub() am.SendOfferFile(command, Nothing, consumed))
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    <Fact>
    Public Sub Translator_TranslatesTheOfferedTextThroughTheService()
        Using service As New TranslatorService.TranslatorServer(FreePort())
            ' The command is the prefix, the source and target language codes joined by a dash,
            ' and the text, separated by colons.
            Dim frm As Form = OfferToNewTranslator(service, "QuaneRex_Translator:de-en:Hund und Katze")
            Click(frm, "btnTranslate")
            WaitFor("TranslateFromTo", Function() Text(frm, "txtOutput") = "dog and cat")
            ' English (its braille table, us.u2b, is installed) is offered as input too
            Assert.Contains("English", CType(OnUi(Function() DirectCast(Ctl(frm, "lstInputLang"), ListBox).Items.Cast(Of Object).Select(Function(l) l.ToString()).ToList()), List(Of String)))
            ' "auto": the service finds the input language (TranslateTo)
            Offer(frm, "QuaneRex_Translator:auto-de:chat et chien")
            ' With "auto" as the source, the input language list is disabled because the service
            ' finds the language.
            Assert.False(CBool(OnUi(Function() Ctl(frm, "lstInputLang").Enabled)))
            Click(frm, "btnTranslate")
            WaitFor("TranslateTo", Function() Text(frm, "txtOutput") = "Katze und Hund")
        End Using
    End Sub

    <Fact>
    Public Sub Translator_WithoutOutputLanguage_AsksForOne()
        Using service As New TranslatorService.TranslatorServer(FreePort())
            Dim frm As Form = OfferToNewTranslator(service, "QuaneRex_Translator:de-fr:Hund")
            ' Clearing the selection once the lists are loaded makes btnTranslate reach the check
            ' for a missing output language.
            DoUi(Sub() DirectCast(Ctl(frm, "lstOutputLang"), ListBox).SelectedIndex = -1)
            Click(frm, "btnTranslate")
            ' The first open MsgBox is taken as the one just shown; pressing its OK afterwards
            ' keeps the box from staying open for later tests.
            Dim box As Pronto.StandardDialogs.MsgBox = CType(OnUi(Function() Application.OpenForms.OfType(Of Pronto.StandardDialogs.MsgBox)().First()), Pronto.StandardDialogs.MsgBox)
            Assert.Equal("Please select an output language.", CStr(OnUi(Function() box.TbMessage.Text)))
            DoUi(Sub() box.BtOK.PerformClick())
        End Using
    End Sub

End Class
