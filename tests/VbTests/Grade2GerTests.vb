Imports System.IO
Imports Xunit

''' <summary>
''' The German grade-2 translator (027, "Kurzschrift Deutsch"), as the program joins it: the
''' Pronto.GradeTwo handed out by ProntoGrade2_GER.Translators.init, and the translator files that
''' BrailleServices loads from \Pronto. Runs against the installed program (MONO_IOMAP=all;
''' \Pronto is /Pronto), as the start tests do.
''' </summary>
Public Class Grade2GerTests

    ''' <summary>What Loader.LoadPronto does before anything loads a translator: error log, Config.</summary>
    Private Shared Sub AsAtStart()
        If Pronto.Globals.err_file Is Nothing Then
            Pronto.Globals.err_file = New Pronto.clsErrorFile("errorlog.txt")
            Pronto.Config.init()
        End If
    End Sub

    Private Shared Function Kurzschrift() As Pronto.GradeTwo
        AsAtStart()
        Return CType(ProntoGrade2_GER.Translators.init()(0), Pronto.GradeTwo)
    End Function

    <Fact>
    Public Sub Sentence_ContractsToKurzschriftAndBack()
        Dim ger As Pronto.GradeTwo = Kurzschrift()
        ' und -> u, ist -> }, es -> %, schon -> 5, ie -> 0, er -> 7, ei -> 3, "$" before a capital.
        Dim contracted As String = ger.DoContract("Und dann ist es schon wieder Zeit")
        Assert.Equal("$u d+n } % 5 w0d7 $z3t", contracted)
        Assert.Equal("Und dann ist es schon wieder Zeit", ger.DoDecontract(contracted))
    End Sub

    <Fact>
    Public Sub EmptyTextStaysEmpty_DigitsGetTheNumberSign()
        Dim ger As Pronto.GradeTwo = Kurzschrift()
        Assert.Equal("", ger.DoContract(""))
        Assert.Equal("", ger.DoDecontract(""))
        Assert.Equal("#bjbd", ger.DoContract("2024"))
        Assert.Equal("2024", ger.DoDecontract("#bjbd"))
    End Sub

    <Fact>
    Public Sub LoadTranslators_ListsTheTranslatorsOfBothAssemblies()
        AsAtStart()
        Dim names As List(Of String) = Pronto.BrailleCoding.BrailleServices.LoadTranslators().Select(Function(t) t.ToString()).ToList()
        Assert.Contains("USA English contracted braille", names)
        Assert.Contains("USA English uncontracted braille", names)
        Assert.Contains("German Kurzschrift", names)
    End Sub

    <Fact>
    Public Sub ExceptionDictionaries_AreReloadedWhenASaveNamesThem()
        Dim ger As Pronto.GradeTwo = Kurzschrift()
        Dim txt2bks As String = Pronto.Strings.Pathes.User & "\txt2bks.dic"
        Dim bks2txt As String = Pronto.Strings.Pathes.User & "\bks2txt.dic"
        Dim app As New Pronto.AppManager(New Form())
        Assert.Equal("z3t", ger.DoContract("zeit"))
        Assert.Equal("zeit", ger.DoDecontract("z3t"))
        Try
            File.WriteAllText(txt2bks, "zeit zt" & vbCrLf)
            File.WriteAllText(bks2txt, "z3t zeitpunkt" & vbCrLf)
            app.Notify_FileSaved(txt2bks)
            app.Notify_FileSaved(bks2txt)
            Assert.Equal("zt", ger.DoContract("zeit"))
            Assert.Equal("zeitpunkt", ger.DoDecontract("z3t"))
        Finally
            File.Delete(txt2bks)
            File.Delete(bks2txt)
            app.Notify_FileSaved(bks2txt)
        End Try
        Assert.Equal("z3t", ger.DoContract("zeit"))
    End Sub

    <Fact>
    Public Sub Words_DecontractToTheirFullForm()
        Dim ger As Pronto.GradeTwo = Kurzschrift()
        Assert.Equal("allerletzt", ger.DoDecontract("allerlt"))
        Assert.Equal("lebensnotwendig", ger.DoDecontract("lebensnw"))
        Assert.Equal("igelfell", ger.DoDecontract("igyfell"))
        Assert.Equal("baum", ger.DoDecontract("b1m"))
        ' A bracketed word after a number is finished like any other ("bmm" -> "bnis").
        Assert.Equal("12 [erlebnis]", ger.DoDecontract("#,; '=erlebmm'="))
    End Sub

End Class
