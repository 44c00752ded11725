Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Two small DAISY 2.02 books (an ncc.html each, with headings and page numbers) under
''' \Storage Card\Daisy, the DAISY reader's default bookshelf.
''' </summary>
Public Class DaisyBooks
    Implements IDisposable

    Public Shared ReadOnly Shelf As String = "/Storage Card/Daisy"
    Public Shared ReadOnly River As String = "river" & Process.GetCurrentProcess.Id
    Private Shared ReadOnly Atlas As String = "atlas" & Process.GetCurrentProcess.Id

    Public Sub New()
        Write(River, "River Book", "1 River Book", "p 1", "1 Chapter One", "2 The Spring", "p 2", "1 Chapter Two", "p 3", "2 The Delta", "p 4")
        Write(Atlas, "Atlas of Stars", "1 Atlas of Stars", "1 Northern Sky", "1 Southern Sky")
    End Sub

    ''' <summary>Items are "N text" for a heading hN, "p N" for page N.</summary>
    Private Shared Sub Write(ByVal folder As String, ByVal title As String, ByVal ParamArray items() As String)
        Dim body As New Text.StringBuilder
        For i As Integer = 0 To items.Length - 1
            Dim k As String = items(i).Split(" "c)(0), t As String = items(i).Substring(k.Length + 1)
            If k = "p" Then
                body.AppendFormat("<span class=""page-normal"" id=""p{0}""><a href=""a.smil#p{0}"">{1}</a></span>", i, t).AppendLine()
            Else
                body.AppendFormat("<h{0} id=""h{1}""><a href=""a.smil#h{1}"">{2}</a></h{0}>", k, i, t).AppendLine()
            End If
        Next
        Directory.CreateDirectory(Shelf & "/" & folder)
        File.WriteAllText(Shelf & "/" & folder & "/ncc.html", "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
            "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""xhtml1-transitional.dtd"">" & vbLf &
            "<html xmlns=""http://www.w3.org/1999/xhtml""><head><title>" & title & "</title>" &
            "<meta name=""dc:title"" content=""" & title & """ /><meta name=""dc:format"" content=""Daisy 2.02"" /></head><body>" & vbLf &
            body.ToString & "</body></html>" & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d As String In {Shelf & "/" & River, Shelf & "/" & Atlas}
            Directory.Delete(d, True)
        Next
        File.Delete("/Pronto/User/DaisyBookmarks/" & River & ".txt")
    End Sub
End Class

''' <summary>
''' 006_QuaneRexDaisyPlayer, the DAISY reader, as the running program holds it: the DaisyApp its Loader
''' made, opened from the main menu item "Daisy Reader", driven through its menu items and dialogs on the
''' program's UI thread. Every action goes to the book server (the daisyserver.exe stand-in, a process of
''' its own); what it announces is translated by the reader and spoken, so the tests read the speech in
''' the device log. The plug-in comes from \Pronto, so its members are reached by name.
''' </summary>
<Collection("Pronto started")>
Public Class DaisyTests
    Implements IClassFixture(Of DaisyBooks)

    Private ReadOnly app As Form
    Private logStart As Long

    Public Sub New(ByVal start As StartFixture, ByVal books As DaisyBooks)
        Assert.True(start.Shown, "the main menu was not shown")
        Assert.Contains("Daisy Reader", start.MainMenuTexts)
        ClickMainMenu("Daisy Reader")
        app = CType(OnUi(Function() Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType.FullName = "QuaneRexDaisyPlayer.DaisyReader.DaisyApp")), Form)
        WaitFor(Function() CBool(M(Player, "ServerStarted")))
    End Sub

#Region "Helpers"

    Private ReadOnly Property Player As Object
        Get
            Return M(app, "oPlayer")
        End Get
    End Property

    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            Assert.True(Date.Now < deadline, "timed out; spoken: " & String.Join(" | ", SpokenSince(0).Skip(Math.Max(0, SpokenSince(0).Count - 12))))
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Marks where the next action's speech starts.</summary>
    Private Sub Mark()
        Thread.Sleep(300)
        logStart = LogLength()
    End Sub

    ''' <summary>Waits until these texts have been spoken since Mark, in this order, each one utterance.</summary>
    Private Sub Spoken(ByVal ParamArray texts() As String)
        WaitFor(Function()
                    Dim said As List(Of String) = SpokenSince(logStart)
                    Dim at As Integer = said.IndexOf(texts(0))
                    Do While at >= 0
                        If said.Skip(at).Take(texts.Length).SequenceEqual(texts) Then Return True
                        at = said.IndexOf(texts(0), at + 1)
                    Loop
                    Return False
                End Function)
    End Sub

    ''' <summary>Shows the book list, moves to the title and presses OK, as a user opens a book.</summary>
    Private Sub OpenBook(ByVal title As String)
        Mark()
        Click(app, "miShowBooklist")
        Dim dlg As Form = CType(M(app, "oBooks"), Form)
        Dim list As ListBox = CType(M(dlg, "lsBooks"), ListBox)
        WaitFor(Function() CBool(OnUi(Function() dlg.Visible AndAlso list.Items.Cast(Of Object).Any(Function(b) b.ToString = title))))
        DoUi(Sub() list.SelectedIndex = list.Items.Cast(Of Object).Select(Function(b) b.ToString).ToList.IndexOf(title))
        Click(dlg, "btOk")
        Spoken("Loading book, please wait", title)
        Mark()
    End Sub

    ''' <summary>Types into a shown dialog's box and presses its OK button.</summary>
    Private Sub Answer(ByVal dialog As String, ByVal box As String, ByVal text As String)
        Dim dlg As Form = CType(M(app, dialog), Form)
        WaitFor(Function() CBool(OnUi(Function() dlg.Visible)))
        Dim c As Control = CType(M(dlg, box), Control)
        DoUi(Sub() c.Text = text)
        Click(dlg, "btOk")
    End Sub
#End Region

    ''' <summary>The books on the shelf: every folder under \Storage Card\Daisy with an ncc.html.</summary>
    Private Shared Function BookCount() As String
        Return Directory.GetFiles(DaisyBooks.Shelf, "ncc.html", SearchOption.AllDirectories).Length.ToString
    End Function

    <Fact>
    Public Sub UpdateBookshelfAndBookList_ShowsBothTitlesSorted_MovingSpeaksTheTitle()
        Mark()
        Click(app, "miUpdateBookshelf")
        Spoken(BookCount(), "books on media")
        Mark()
        Click(app, "miShowBooklist")
        Dim dlg As Form = CType(M(app, "oBooks"), Form)
        Dim list As ListBox = CType(M(dlg, "lsBooks"), ListBox)
        WaitFor(Function() CBool(OnUi(Function() dlg.Visible AndAlso list.Items.Count >= 2)))
        Dim titles As List(Of String) = CType(OnUi(Function() list.Items.Cast(Of Object).Select(Function(b) b.ToString).ToList), List(Of String))
        Assert.True(titles.IndexOf("Atlas of Stars") >= 0 AndAlso titles.IndexOf("Atlas of Stars") < titles.IndexOf("River Book"), String.Join(",", titles))
        DoUi(Sub() list.SelectedIndex = titles.IndexOf("River Book"))
        Spoken("River Book")
        Click(dlg, "btCancel")
    End Sub

    <Fact>
    Public Sub NextAndPreviousHeading_LevelAndBookEnds()
        OpenBook("River Book")
        Click(app, "miElRight")
        Spoken("Chapter One")
        Mark()
        Click(app, "miElRight")
        Spoken("Chapter Two")
        Mark()
        Click(app, "miElLeft")
        Spoken("Chapter One")
        ' Level 2 stops at the subheadings too.
        Mark()
        Click(app, "miNextEl")
        Spoken("Level", "2")
        Mark()
        Click(app, "miElRight")
        Spoken("The Spring")
        Mark()
        Click(app, "miBookEnd")
        Spoken("End of book")
    End Sub

    <Fact>
    Public Sub GotoPage_AnnouncesThePage_AMissingPageDoesNotExist()
        OpenBook("River Book")
        Click(app, "miGotoPage")
        Answer("oGoto", "tbDest", "3")
        Spoken("Page", "3")
        Mark()
        Click(app, "miWhereAmI")
        Spoken("Chapter Two", "Page", "3")
        ' What is spoken is also shown, translated from the server's keys.
        Assert.EndsWith("Chapter Two Page 3", CStr(OnUi(Function() CType(M(app, "tbInfo"), Control).Text)))
        Mark()
        Click(app, "miGotoPage")
        Answer("oGoto", "tbDest", "9")
        Spoken("Page", "9", "does not exist")
    End Sub

    <Fact>
    Public Sub Bookmarks_InsertGotoNextAndRemove()
        OpenBook("River Book")
        Click(app, "miRmAllBookmarks", "miHiddenConfirm")
        Spoken("All bookmarks removed")
        Click(app, "miElRight")
        Spoken("Chapter One")
        Mark()
        Click(app, "miInsertBookmark")
        Spoken("Bookmark", "1", "inserted")
        Mark()
        Click(app, "miBookStart")
        Spoken("Beginning of book")
        Mark()
        Click(app, "miGotoBookmark")
        Answer("oGoto", "tbDest", "1")
        Spoken("Bookmark", "1", "Chapter One")
        Mark()
        Click(app, "miBookStart")
        Spoken("Beginning of book")
        Mark()
        Click(app, "miNextBookmark")
        Spoken("Bookmark", "1", "Chapter One")
        Mark()
        Click(app, "miRmBookmark")
        Answer("oGoto", "tbDest", "1")
        Spoken("Bookmark", "1", "removed")
    End Sub

    ''' <summary>A match moves there and starts playing (Player.Find reports it); Backword searches back.</summary>
    <Fact>
    Public Sub FindInBook_ForwardAndBack_FoundHeadingPlays_AbsentTextIsNotFound()
        OpenBook("River Book")
        Click(app, "miFind")
        Answer("oFind", "tbFind", "spring")
        Spoken("Found", "The Spring", "Play", "The Spring")
        WaitFor(Function() CBool(M(Player, "Playing")))
        Mark()
        Click(app, "miPlayStop")
        Spoken("Stop")
        WaitFor(Function() Not CBool(M(Player, "Playing")))
        Mark()
        Click(app, "miFind")
        Dim direction As ListBox = CType(M(M(app, "oFind"), "lsDirection"), ListBox)
        DoUi(Sub() direction.SelectedIndex = 1)
        ' "one" stands only before the spring, so the match doesn't hang on how far the book played before Stop.
        Answer("oFind", "tbFind", "one")
        Spoken("Found", "Chapter One", "Play", "Chapter One")
        Mark()
        Click(app, "miPlayStop")
        Spoken("Stop")
        DoUi(Sub() direction.SelectedIndex = 0)
        Mark()
        Click(app, "miFind")
        Answer("oFind", "tbFind", "ocean")
        Spoken("Not found")
    End Sub

    ''' <summary>The speed list is the server's range; "remember" stores the speed in the user's DaisyReader.xml.</summary>
    <Fact>
    Public Sub Speed_ChosenFromTheRange_IsAnnouncedAndRemembered()
        Click(app, "miSpeed")
        Dim dlg As Form = CType(M(app, "oSpeed"), Form)
        Dim list As ListBox = CType(M(dlg, "lsSpd"), ListBox)
        WaitFor(Function() CBool(OnUi(Function() dlg.Visible)))
        Assert.Equal("-5,10", CStr(OnUi(Function() list.Items(0).ToString & "," & list.Items(list.Items.Count - 1).ToString)))
        Dim pick As String = If(CStr(OnUi(Function() list.SelectedItem)) = "3", "4", "3")
        DoUi(Sub()
                 list.SelectedItem = pick
                 CType(M(dlg, "cbSaveSpeed"), CheckBox).Checked = True
             End Sub)
        Mark()
        Click(dlg, "btOk")
        Spoken("Speed", pick)
        Dim x As XDocument = XDocument.Load("/Pronto/User/DaisyReader.xml")
        Assert.Equal(pick, x.Root.Element("SpeedValues").Element("nSpeed").Value)
        Assert.Equal(pick, CStr(OnUi(Function() M(Player, "Speed"))))
    End Sub

    ''' <summary>The reader announces the start and stop itself; the server moves on meanwhile.</summary>
    <Fact>
    Public Sub FastForwardAndRewind_MoveAndStop()
        OpenBook("River Book")
        Click(app, "miFastForward")
        Spoken("Fast forward started")
        Thread.Sleep(1000)
        Mark()
        Click(app, "miFastForward")
        Spoken("Fast forward stopped")
        WaitFor(Function() SpokenSince(logStart).Count >= 2)
        Assert.NotEqual("River Book", SpokenSince(logStart)(1))
        Mark()
        Click(app, "miFastRewind")
        Spoken("Rewind started")
        Spoken("Beginning of book")
        Mark()
        Click(app, "miFastRewind")
        Spoken("Rewind stopped")
    End Sub

    ''' <summary>Choosing a medium stores it and restarts the server on its Daisy folder, which lists the books.</summary>
    <Fact>
    Public Sub SelectStorageMedia_RestartsTheServerOnTheChosenShelf()
        Click(app, "miSelectStorageMedia")
        Dim dlg As Form = CType(M(app, "dlgSet"), Form)
        Dim list As ListBox = CType(M(dlg, "lsBookShelves"), ListBox)
        WaitFor(Function() CBool(OnUi(Function() dlg.Visible AndAlso list.Items.Cast(Of Object).Any(Function(b) b.ToString = "Storage Card"))))
        DoUi(Sub() list.SelectedIndex = list.Items.Cast(Of Object).Select(Function(b) b.ToString).ToList.IndexOf("Storage Card"))
        Mark()
        Click(dlg, "btOK")
        Spoken(BookCount(), "books on media")
        WaitFor(Function() CBool(M(Player, "ServerStarted")))
        Dim x As XDocument = XDocument.Load("/Pronto/User/DaisyReader.xml")
        Assert.Equal("\Storage Card", x.Root.Element("Booklist").Element("BookSource").Value)
    End Sub

    ''' <summary>
    ''' The card taken out and put back, as the device signals it (key script lines "card remove" and
    ''' "card insert"): the server is told and announces it, and an inserted card's shelf is listed again.
    ''' The folder stays on disk, so the program first waits its 10 s for the removed card to unmount.
    ''' </summary>
    <Fact>
    Public Sub CardRemovedAndInserted_IsAnnounced_TheShelfIsListedAgain()
        Dim keys As String = If(Environment.GetEnvironmentVariable("PRONTO_KEYS"), "/Temp/keys.txt")
        Mark()
        File.AppendAllText(keys, "card remove" & vbLf)
        WaitFor(Function() SpokenSince(logStart).Contains("Media removed"), 25)
        Assert.False(CBool(M(Player, "CardInserted")))
        Mark()
        File.AppendAllText(keys, "card insert" & vbLf)
        Spoken("Media inserted", BookCount(), "books on media")
    End Sub

    <Fact>
    Public Sub PlayWalksTheHeadings_StopAndBookInfo()
        OpenBook("River Book")
        Click(app, "miPlayStop")
        Spoken("Play", "River Book", "Page", "1")
        Mark()
        Click(app, "miPlayStop")
        Spoken("Stop")
        WaitFor(Function() Not CBool(M(Player, "Playing")))
        Mark()
        Click(app, "miBookInfo")
        Spoken("Daisy 2 Book", "River Book", "5", "Headings", "4", "Pages")
        Mark()
        Click(app, "miCloseBook")
        Spoken("Closing book")
    End Sub
End Class
