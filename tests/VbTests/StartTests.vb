Imports System.Threading
Imports Xunit

''' <summary>
''' Runs Pronto.Loader.RunPronto (what Notetaker's Sub Main calls) once on its own thread, as the
''' program starts, against the program installed in /Pronto (MONO_IOMAP=all). Shared by the
''' tests of the "Pronto started" collection.
''' </summary>
Public Class StartFixture
    Implements IDisposable

    Public ReadOnly Shown As Boolean
    Public ReadOnly StartErrors As String = ""
    Public ReadOnly MainMenuTexts As New List(Of String)
    Private ReadOnly ui As Thread

    Public Sub New()
        ' RunPronto writes start-up errors to errorlog.txt in the working directory; only what this
        ' start adds counts.
        Dim errorlog As String = IO.Path.GetFullPath("errorlog.txt")
        Dim logged As Long = If(IO.File.Exists(errorlog), New IO.FileInfo(errorlog).Length, 0)
        ui = New Thread(AddressOf Pronto.Loader.RunPronto)
        ui.IsBackground = True
        ui.Start()
        Dim deadline As Date = Date.Now.AddSeconds(90)
        Do While Date.Now < deadline AndAlso ui.IsAlive
            Dim m As Form = Pronto.Globals.ProntoMenu
            If m IsNot Nothing AndAlso m.Visible Then
                Shown = True
                m.Invoke(New MethodInvoker(Sub() CollectTexts(m.Menu.MenuItems(0))))
                Exit Do
            End If
            Thread.Sleep(200)
        Loop
        If IO.File.Exists(errorlog) Then
            Using f As New IO.FileStream(errorlog, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                f.Seek(logged, IO.SeekOrigin.Begin)
                StartErrors = New IO.StreamReader(f).ReadToEnd()
            End Using
        End If
    End Sub

    Private Sub CollectTexts(ByVal parent As MenuItem)
        For Each mi As MenuItem In parent.MenuItems
            MainMenuTexts.Add(mi.Text)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim m As Form = Pronto.Globals.ProntoMenu
        If Shown Then m.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
        ui.Join(10000)
    End Sub
End Class

''' <summary>One running program (Loader.RunPronto) shared by the tests that need it.</summary>
<CollectionDefinition("Pronto started")>
Public Class ProntoStartedCollection
    Implements ICollectionFixture(Of StartFixture)
End Class

<Collection("Pronto started")>
Public Class StartTests

    Private ReadOnly start As StartFixture

    Public Sub New(ByVal start As StartFixture)
        Me.start = start
    End Sub

    <Fact>
    Public Sub RunPronto_ShowsMainMenuWithoutStartErrors()
        Assert.True(start.Shown, "the main menu was not shown")
        Assert.Equal("", start.StartErrors)
    End Sub

    ''' <summary>Loader finds ProntoAppQuaneRexMainMenuApps.dll's QuaneRexMainMenuApps.Loader.</summary>
    <Fact>
    Public Sub LoadApplications_AddsPluginItemsToMainMenu()
        Assert.Contains("LookupWord", start.MainMenuTexts)
        Assert.Contains("Welcome", start.MainMenuTexts)
    End Sub
End Class
