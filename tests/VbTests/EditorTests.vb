Imports System.Reflection
Imports Xunit
Imports Pronto

''' <summary>
''' The Editor's jobs, run in the started program (Loader creates the Editor because Editor.xml is
''' installed); the text store is the RichEdCt stand-in (stubs/RichEdCt).
''' </summary>
<Collection("Pronto started")>
Public Class EditorTests

    Private ReadOnly start As StartFixture

    Public Sub New(ByVal start As StartFixture)
        Me.start = start
        ' As the main menu's Editor item does (AppManager_On_MenuItemClick): the Editor loads when first shown.
        Ui(Sub() If Not Ed.Created Then CallOn(Ed, "ShowMe"))
    End Sub

    '''<summary>Runs an action on the program's UI thread (the main menu's; the Editor is made there).</summary>
    Private Shared Sub Ui(ByVal action As MethodInvoker)
        Pronto.Globals.ProntoMenu.Invoke(action)
    End Sub

    Private Shared ReadOnly Property Ed As Editor
        Get
            Return Editor.MyInstance
        End Get
    End Property

    ''' <summary>Runs a private member of the Editor (or of another object) on the Editor's UI thread.</summary>
    Private Shared Function CallOn(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim result As Object = Nothing
        Ui(New MethodInvoker(Sub()
                                        Dim t As Type = target.GetType()
                                        Dim m As MethodInfo = t.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                                        Dim p As PropertyInfo = If(m Is Nothing, t.GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public), Nothing)
                                        If p IsNot Nothing Then
                                            result = p.GetValue(target, Nothing)
                                        Else
                                            Dim a(m.GetParameters().Length - 1) As Object
                                            For i As Integer = 0 To a.Length - 1
                                                a(i) = If(i < args.Length, args(i), m.GetParameters()(i).DefaultValue)
                                            Next
                                            result = m.Invoke(target, a)
                                        End If
                                    End Sub))
        Return result
    End Function

    Private Shared Function NewFile(ByVal name As String, ByVal text As String) As clsRichEdit_SR
        Dim fp As Editor.API.FileParameters = Nothing
        Ui(New MethodInvoker(Sub() fp = Editor.API.NewFile("\Flashdisk\" & name, Editor.API.FileFormat.TXT, text, False, False)))
        Return fp.Fparams.textbox
    End Function

    '''<summary>The Editor's foreground file (FParam) and its text box (TB).</summary>
    Private Shared Function FParam() As clsFParam
        Return CType(CallOn(Ed, "FParam"), clsFParam)
    End Function

    Private Shared Function TB() As clsRichEdit_SR
        Return FParam().textbox
    End Function

    '''<summary>The whole text of the foreground file as the control keeps it (lines end in Cr).</summary>
    Private Shared Function ForegroundText() As String
        Dim t As String = ""
        Ui(New MethodInvoker(Sub() t = TB().RichTextBox.GetText(0, TB().length)))
        Return t
    End Function

    '''<summary>UTF-8, ANSI (Windows-1252 without a byte-order mark, as on the device) and RTF are saved and read back.</summary>
    <Fact>
    Public Sub SaveAsUtf8AnsiAndRtf_ReopenGivesTheSameText()
        Assert.NotNull(Ed)
        Dim text As String = "The house is in the city." & vbCrLf & "Grüße {aus} C:\Temp"
        Dim box As clsRichEdit_SR = NewFile("h006_files.txt", text)
        Assert.Equal(text.Replace(vbLf, ""), ForegroundText())
        For Each f In {New With {.name = "/Temp/h006.utf8.txt", .type = enEditorFileType.UTF8},
                       New With {.name = "/Temp/h006.ansi.txt", .type = enEditorFileType.AnsiText},
                       New With {.name = "/Temp/h006.rtf", .type = enEditorFileType.RTF}}
            Dim err As Integer = -1
            Ui(Sub() err = box.save_file(f.name, New clsEditorFileType(f.type), FParam().BRFsettings, False, ""))
            Assert.Equal(0, err)
            Assert.True(IO.File.Exists(f.name), f.name)
            CallOn(Ed, "open_file", f.name, False, False)
            Assert.Equal(f.name, FParam().fullname)
            Assert.Equal(text.Replace(vbLf, ""), ForegroundText())
        Next
        Assert.Equal(text, IO.File.ReadAllText("/Temp/h006.utf8.txt"))
        Assert.Equal(System.Text.Encoding.GetEncoding(1252).GetBytes(text), IO.File.ReadAllBytes("/Temp/h006.ansi.txt"))
    End Sub

    '''<summary>BRF is written through the braille translator as ASCII braille and comes back as braille cells.</summary>
    <Fact>
    Public Sub SaveAsBrf_ReopenGivesTheTextInBraille()
        Dim box As clsRichEdit_SR = NewFile("h006_brf.txt", "The house is in the city.")
        Dim err As Integer = -1
        Ui(Sub() err = box.save_file("/Temp/h006.brf", New clsEditorFileType(enEditorFileType.BRF), FParam().BRFsettings, False, ""))
        Assert.Equal(0, err)
        CallOn(Ed, "open_file", "/Temp/h006.brf", False, False)
        Assert.Equal("/Temp/h006.brf", FParam().fullname)
        Dim back As String = ""
        Ui(Sub() back = TB().DecontractContent(ForegroundText()))
        Assert.StartsWith("the house is in the city.", back.ToLower())
    End Sub

    '''<summary>File, new: the FileSaveOrNew dialog's answer creates the empty file of the chosen type and opens it.</summary>
    <Fact>
    Public Sub NewFile_CreatesTheFileOfTheChosenTypeAndOpensIt()
        If IO.File.Exists("/Temp/h006_new.brf") Then IO.File.Delete("/Temp/h006_new.brf")
        Dim data As New clsDlgSaveOrNew_data
        data.init("\Temp\", "h006_new", New clsEditorFileType(enEditorFileType.BRF), BrailleCoding.BrailleServices.ContentLCID)
        Assert.False(CBool(CallOn(Ed, "CreateNewFile", data)))
        Assert.True(IO.File.Exists("/Temp/h006_new.brf"))
        Assert.EndsWith("h006_new.brf", FParam().fullname)
    End Sub

    '''<summary>Search, replace, bookmark, and a marked sentence copied and pasted at the end.</summary>
    <Fact>
    Public Sub SearchReplaceBookmarkAndCopyPasteSentence()
        Dim box As clsRichEdit_SR = NewFile("h006_edit.txt", "One cat sat. The dog ran. End.")
        Dim found As Integer
        Ui(Sub()
               box.cursor = 0
               found = box.find(New clsDlgSearchData With {.SearchFor = "DOG"})
               box.replace(found, 3, "cow")
               box.SetBookmark()
               box.cursor = 0
           End Sub)
        Assert.Equal(17, found)
        Assert.Equal("One cat sat. The cow ran. End.", ForegroundText())
        Ui(Sub() box.JumpToBookmark())
        Assert.Equal(17, box.cursor)
        Ui(Sub()
               CallOn(box, "mark_sentence")
               box.copy()
               box.cursor = box.length
               box.paste()
           End Sub)
        Assert.Equal("One cat sat. The cow ran. End.The cow ran. ", ForegroundText())
    End Sub

    ''' <summary>Edit, replace (the menu's DoReplace) opens on the box for the searched text, its replace box follows the check box, its OK opens the replace dialog on the found text; File, open opens on the files.</summary>
    <Fact>
    Public Sub OpenAndReplaceDialogs_OpenOnTheirMainControl()
        NewFile("h006_find.txt", "Text.")
        ' File, open starts on the list of files, too.
        CallOn(Ed, "DoFileOpen")
        Dim open = CType(CallOn(Ed, "frmFileOpen"), FileOpen)
        Assert.True(FocusArrives(CType(CallOn(open, "LB_Files"), Control)))
        Ui(Sub() open.BT_Cancel.PerformClick())
        CallOn(Ed, "DoReplace")
        Dim dlg = CType(CallOn(Ed, "frmSearchReplace"), SearchReplace)
        Assert.True(FocusArrives(dlg.TB_SearchFor))
        ' The replace check box enables the box for the replacement (as the dialog's key toggles it).
        Dim enabled(1) As Boolean
        Ui(Sub()
               dlg.CB_Replace.Checked = False
               enabled(0) = dlg.TB_Replace.Enabled
               dlg.CB_Replace.Checked = True
               enabled(1) = dlg.TB_Replace.Enabled
           End Sub)
        Assert.Equal({False, True}, enabled)
        Ui(Sub()
               dlg.TB_SearchFor.Text = "Text"
               dlg.TB_Replace.Text = "Word"
               dlg.BT_OK.PerformClick()
           End Sub)
        Dim rep = CType(CallOn(Ed, "frmReplace"), Replace)
        Assert.True(FocusArrives(rep.TB_Found))
        Ui(Sub() rep.BT_Cancel.PerformClick())
    End Sub

    Private Shared Function FocusArrives(ByVal c As Control) As Boolean
        Dim focused As Boolean = False
        For i As Integer = 1 To 50
            Ui(Sub() focused = c.Focused)
            If focused Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    '''<summary>Print (Editor.print): both pages go through the dialog, the preview and a braille profile to the printer port's file.</summary>
    <Fact>
    Public Sub PrintTwoPages_SendsThemToThePrinterPort()
        Dim out As String = "/Temp/h006_printer.out"
        IO.File.Delete(out)
        Environment.SetEnvironmentVariable("PRONTO_PRINTER", out)
        NewFile("h006_print.txt", "Page one." & ChrW(12) & "Page two.")
        Dim preview As PrintPreview = Nothing
        Ui(Sub()
               PrinterProfile.Profiles.Clear()
               PrinterProfile.Profiles.Add(New PrinterProfile.Profile With {.Name = "Embosser"})
               PrinterProfile.SaveProfiles()
               CallOn(Ed, "print")
               Dim dlg = CType(GetType(StandardDialogs.PrintText).GetField("dlg", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), StandardDialogs.PrintText)
               dlg.BtOK.PerformClick()
               preview = CType(CallOn(dlg, "frmPreview"), PrintPreview)
               Assert.Equal(2, preview.LB_Pages.Items.Count)
               preview.BT_Print.PerformClick()
           End Sub)
        Assert.Equal("Page one." & ChrW(12) & "Page two." & ChrW(12) & ChrW(26), IO.File.ReadAllText(out))
    End Sub
    Private Shared Function LogSince(ByVal start As Long) As String
        Using s As New IO.FileStream(ProntoDevice.DeviceLog.Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            s.Position = start
            Return New IO.StreamReader(s).ReadToEnd
        End Using
    End Function

    ''' <summary>Read from cursor speaks the text sentence by sentence; the braille display follows with the line at the cursor.</summary>
    <Fact>
    Public Sub ReadFromCursor_SpeaksSentenceBySentence()
        NewFile("h006_read.txt", "First sentence here. Second one follows. Third ends it.")
        Dim start As Long = New IO.FileInfo(ProntoDevice.DeviceLog.Path).Length
        Ui(Sub()
               TB().cursor = 0
               CallOn(Ed, "MI_ReadFromCursor_Click", Nothing, EventArgs.Empty)
           End Sub)
        Dim deadline As Date = Date.Now.AddSeconds(20)
        Do While Date.Now < deadline AndAlso Not LogSince(start).Contains(" BRAILLE ⡞⠓⠊⠗⠙⠀⠑⠝⠙⠎")
            Threading.Thread.Sleep(200)
        Loop
        Dim log As String = LogSince(start)
        Dim lines = log.Split(ChrW(10)).Where(Function(l) l.Contains(" SPEECH ")).ToList()
        Dim first = lines.FindIndex(Function(l) l.Contains("First sentence here."))
        Dim second = lines.FindIndex(Function(l) l.Contains("Second one follows."))
        Dim third = lines.FindIndex(Function(l) l.Contains("Third ends it."))
        Assert.True(first >= 0 AndAlso first < second AndAlso second < third, log)
        Assert.Contains(" BRAILLE ⡞⠓⠊⠗⠙⠀⠑⠝⠙⠎", log)
    End Sub
    ''' <summary>Grade 2 in the Editor: contract the whole file with the English translator and decontract it back.</summary>
    <Fact>
    Public Sub Grade2_ContractAndDecontractWholeFile()
        NewFile("h006_g2.txt", "The house is in the city.")
        Dim contracted As String = "", back As String = ""
        Ui(Sub()
               clsGrade2Translator.ActualTranslator = clsGrade2Translator.AvailableTranslators.First(Function(t) t.Name = "USA English contracted braille")
               CallOn(Ed, "MBGrade2Contract_done", DialogResult.OK)
           End Sub)
        contracted = ForegroundText()
        Ui(Sub() CallOn(Ed, "MBGrade2Decontract_done", DialogResult.OK))
        back = ForegroundText()
        ' What liblouis (en-us-g2.ctb) gives: lou_translate --forward en-us-g2.ctb
        Assert.Equal(",! h|se is 9 ! c;y4", contracted)
        Assert.Equal("The house is in the city.", back)
    End Sub
    ''' <summary>Saving a file whose storage medium is no longer there (File, save) is refused with its message.</summary>
    <Fact>
    Public Sub SaveOnMissingMedium_IsRefusedWithItsMessage()
        NewFile("h006_medium.txt", "Some text.")
        Ui(Sub() FParam().fullname = "\Stick\Letters\h006.txt")
        Dim start As Long = New IO.FileInfo(ProntoDevice.DeviceLog.Path).Length
        Dim data = CallOn(Ed, "GetSaveOrNewData", False)
        Dim result As Integer = CInt(CallOn(Ed, "SaveFile", data, False))
        Assert.Equal(3, result)
        Assert.False(IO.Directory.Exists("/Stick"))
        Threading.Thread.Sleep(500)
        Assert.Contains("SPEECH Storagemedium Stick is not available", LogSince(start))
    End Sub
    ''' <summary>Writes a zip package (an Office file) from part names and their XML.</summary>
    Private Shared Sub WritePackage(ByVal file As String, ByVal ParamArray parts() As String)
        IO.File.Delete(file)
        Using z As New IO.Compression.ZipArchive(IO.File.Create(file), IO.Compression.ZipArchiveMode.Create)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Using w As New IO.StreamWriter(z.CreateEntry(parts(i)).Open())
                    w.Write("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & parts(i + 1))
                End Using
            Next
        End Using
    End Sub

    Private Const Rels As String = "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">"
    Private Const DocRel As String = "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target="

    ''' <summary>Word (docx, through doc2txt.exe) and PowerPoint (pptx, through DocreaderWCE.dll) files open read-only with their text.</summary>
    <Fact>
    Public Sub OpenDocxAndPptx_ShowsTheirText()
        WritePackage("/Temp/h006.docx",
            "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>",
            "_rels/.rels", Rels & DocRel & """word/document.xml""/></Relationships>",
            "word/document.xml", "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body><w:p><w:r><w:t>Dear reader,</w:t></w:r></w:p><w:p><w:r><w:t>the letter.</w:t></w:r></w:p></w:body></w:document>")
        WritePackage("/Temp/h006.pptx",
            "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Override PartName=""/ppt/presentation.xml"" ContentType=""application/vnd.openxmlformats-officedocument.presentationml.presentation.main+xml""/><Override PartName=""/ppt/slides/slide1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.presentationml.slide+xml""/></Types>",
            "_rels/.rels", Rels & DocRel & """ppt/presentation.xml""/></Relationships>",
            "ppt/_rels/presentation.xml.rels", Rels & "<Relationship Id=""rId2"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/slide"" Target=""slides/slide1.xml""/></Relationships>",
            "ppt/presentation.xml", "<p:presentation xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><p:sldIdLst><p:sldId id=""256"" r:id=""rId2""/></p:sldIdLst></p:presentation>",
            "ppt/slides/slide1.xml", "<p:sld xmlns:p=""http://schemas.openxmlformats.org/presentationml/2006/main"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main""><p:cSld><p:spTree>" &
                "<p:sp><p:nvSpPr><p:cNvPr id=""2"" name=""Body""/><p:cNvSpPr/><p:nvPr><p:ph idx=""1""/></p:nvPr></p:nvSpPr><p:spPr/><p:txBody><a:p><a:r><a:t>Second point</a:t></a:r></a:p></p:txBody></p:sp>" &
                "<p:sp><p:nvSpPr><p:cNvPr id=""3"" name=""Title""/><p:cNvSpPr/><p:nvPr><p:ph type=""title""/></p:nvPr></p:nvSpPr><p:spPr/><p:txBody><a:p><a:r><a:t>First title</a:t></a:r></a:p></p:txBody></p:sp>" &
                "</p:spTree></p:cSld></p:sld>")
        CallOn(Ed, "open_file", "\Temp\h006.docx", False, False)
        Assert.Equal("\Temp\h006.docx", FParam().fullname)
        Assert.Equal("Dear reader," & vbCr & "the letter." & vbCr, ForegroundText())
        CallOn(Ed, "open_file", "\Temp\h006.pptx", False, False)
        Assert.Equal("\Temp\h006.pptx", FParam().fullname)
        Assert.Equal("First title" & vbCr & vbCr & "Second point" & vbCr & ChrW(12), ForegroundText())
    End Sub
    ''' <summary>A password-protected pptx asks for its password (InputBox); a wrong one is refused and asked again, the right one opens it.</summary>
    <Fact>
    Public Sub OpenProtectedPptx_AsksForThePasswordUntilItIsRight()
        ' EditorTests.locked.pptx: one slide "Secret plan", ECMA-376 agile encryption, password "secret".
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "EditorTests.locked.pptx"), "/Temp/h006_locked.pptx", True)
        CallOn(Ed, "open_file", "\Temp\h006_locked.pptx", False, False)
        Dim box = CType(GetType(StandardDialogs.InputBox).GetField("InputBoxObject", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), StandardDialogs.InputBox)
        For Each password As String In {"wrong", "secret"}
            Ui(Sub()
                   Assert.True(box.Visible)
                   box.TB_Input.Text = password
                   box.BtOK.PerformClick()
               End Sub)
        Next
        Assert.False(box.Visible)
        Assert.Equal("\Temp\h006_locked.pptx", FParam().fullname)
        Assert.Equal("Secret plan" & vbCr & ChrW(12), ForegroundText())
    End Sub

    ''' <summary>A changed file is backed up into the suspend folder when the device asks to sleep.</summary>
    <Fact>
    Public Sub SuspendRequest_BacksUpTheChangedFile()
        Dim box As clsRichEdit_SR = NewFile("h006_suspend.txt", "Kept text.")
        Dim deny As Boolean = False
        Dim backup As String = ""
        Ui(Sub()
               box.cursor = box.length
               box.insert(" More.")
               Dim args() As Object = {deny}
               GetType(Editor).GetMethod("AppManager_On_RequestSuspend", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Ed, args)
               deny = CBool(args(0))
               backup = FParam().TempFileName
           End Sub)
        Assert.False(deny)
        Assert.StartsWith(EditorSettings.FilePath_SuspendBackup, backup)
        Assert.EndsWith("_h006_suspend.txt", backup)
        Assert.Equal("Kept text. More.", IO.File.ReadAllText(backup))
    End Sub
    ''' <summary>Previous file swaps the two front files; the list of loaded files brings the chosen one to the front.</summary>
    <Fact>
    Public Sub PreviousFileAndFileList_BringAFileToTheFront()
        NewFile("h006_a.txt", "A")
        NewFile("h006_b.txt", "B")
        Ui(Sub() CallOn(Ed, "MenuFileLast_Click", Nothing, EventArgs.Empty))
        Assert.Equal("\Flashdisk\h006_a.txt", FParam().fullname)
        Ui(Sub()
               CallOn(Ed, "MenuFileList_Click", Nothing, EventArgs.Empty)
               Dim list = CType(CallOn(Ed, "frmFileList"), FileList)
               Assert.Equal("\Flashdisk\h006_b.txt", list.LB_Files.SelectedItem)
               list.BT_OK.PerformClick()
           End Sub)
        Assert.Equal("\Flashdisk\h006_b.txt", FParam().fullname)
        Assert.Equal("B", ForegroundText())
    End Sub
    ''' <summary>Typing contracted: a word typed in contracted braille goes through Grade2Input and is written in print.</summary>
    <Fact>
    Public Sub TypeContracted_WordIsWrittenInPrint()
        NewFile("h006_g2type.txt", "The ")
        Dim text As String = ""
        Ui(Sub()
               clsGrade2Translator.ActualTranslator = clsGrade2Translator.AvailableTranslators.First(Function(t) t.Name = "USA English contracted braille")
               TB().cursor = TB().length
               CallOn(TB(), "insert_char_contracted", "h"c, False)
           End Sub)
        Dim input = CType(CallOn(Ed, "frmGrade2Input"), Grade2Input)
        ' Once the box has the focus, the word is typed on at its end (nothing selected, so nothing is replaced).
        Dim caret As Integer = -1
        For i As Integer = 1 To 50
            Ui(Sub() If input.TB_Text.Focused Then caret = input.TB_Text.SelectionStart + 100 * input.TB_Text.SelectionLength)
            If caret >= 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(1, caret)
        Ui(Sub()
               Assert.Equal("h", input.TB_Text.Text)
               input.TB_Text.Text &= "|se "
               input.BT_OK.PerformClick()
           End Sub)
        Assert.Equal("The house ", ForegroundText())
    End Sub
    '''<summary>Save As that closes the file afterwards leaves the next file's forced Save As in place, so that file's original is not written over.</summary>
    <Fact>
    Public Sub SaveAsAndClose_KeepsTheNextFilesForcedSaveAs()
        IO.File.Delete("/Temp/saveas_b.txt")
        NewFile("saveas_a.txt", "A")
        Ui(Sub() FParam().forceSaveAs = True)
        NewFile("saveas_b.txt", "B")
        Dim data As New clsDlgSaveOrNew_data With {.result = DialogResult.OK}
        data.init("\Temp\", "saveas_b", New clsEditorFileType(enEditorFileType.AnsiText), BrailleCoding.BrailleServices.ContentLCID)
        Ui(Sub() FParam().closeAfterSaveAs = True)
        CallOn(Ed, "frmFileSaveOrNew_done", data, False)
        Assert.Equal("\Flashdisk\saveas_a.txt", FParam().fullname)
        Assert.True(FParam().forceSaveAs)
    End Sub
    '''<summary>In the Save As dialog's name box, delete word left at the end of "my letter b" removes only "b".</summary>
    <Fact>
    Public Sub SaveAsNameBox_DeleteWordLeftRemovesOneWord()
        NewFile("wordleft.txt", "W")
        CallOn(Ed, "DoFileSaveAs")
        Dim dlg = CType(CallOn(Ed, "frmFileSaveOrNew"), FileSaveOrNew)
        Dim box As Object = CType(M(M(dlg, "FormReader"), "Controls"), ArrayList).Cast(Of Object).First(Function(c) M(c, "C") Is dlg.TB_Name)
        Ui(Sub() dlg.TB_Name.Text = "my letter b")
        Ui(Sub() dlg.TB_Name.SelectionStart = 11)
        CallOn(box, "del_word_left")
        Assert.Equal("my letter ", dlg.TB_Name.Text)
        Ui(Sub() dlg.BT_Cancel.PerformClick())
    End Sub
    '''<summary>Typing "hi " in the Save As name box: character echo spells h and i, word echo says "hi" at the space.</summary>
    <Fact>
    Public Sub SaveAsNameBox_EchoesCharactersOrTheWordAsSet()
        NewFile("echo.txt", "W")
        Dim shown As Long = LogLength()
        CallOn(Ed, "DoFileSaveAs")
        Dim dlg = CType(CallOn(Ed, "frmFileSaveOrNew"), FileSaveOrNew)
        Assert.True(WaitFor(Function() SpokenSince(shown).Contains("textbox.")), "the name box was not presented")
        Dim echo As Integer = Keyboard.settings.KeyboardEcho
        Try
            For Each mode In {clsRichEdit_SR.enKbdEcho.charact, clsRichEdit_SR.enKbdEcho.word}
                Keyboard.settings.KeyboardEcho = mode
                Dim log As Long = LogLength()
                For Each key In {"dots 1 2 5", "wait 500", "dots 2 4", "wait 500", "space", "wait 500"}
                    ProntoDevice.DeviceKeys.RunLine(key)
                Next
                Dim said As String() = If(mode = clsRichEdit_SR.enKbdEcho.word, {"hi"}, {"h", "i"})
                Assert.True(WaitFor(Function() said.All(Function(w) SpokenSince(log).Contains(w)), 5), mode.ToString & " echo: " & String.Join(" | ", SpokenSince(log)))
                Assert.Equal(mode = clsRichEdit_SR.enKbdEcho.charact, SpokenSince(log).Contains("h"))
            Next
        Finally
            Keyboard.settings.KeyboardEcho = echo
            Ui(Sub() dlg.BT_Cancel.PerformClick())
        End Try
    End Sub
End Class
