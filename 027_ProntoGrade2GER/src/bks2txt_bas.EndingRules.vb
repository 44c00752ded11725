' Nachbereitung post-processes the word ÜW in place, in a fixed order. It first normalises
' capitalisation. It then resolves "-ck" and "/ck" markers and a leading "ck" after a quote or
' parenthesis. Next it passes a fixed list of fragment pairs to ProntoRe_place. Last it completes
' abbreviated endings, testing them from ten characters down to two, and the first match ends the
' method. ÜW, the loop variables and the ending holders are all declared outside this method, so
' callers read the result from ÜW afterwards.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module bks2txt_bas
	
	''' <summary>
	''' Every ending branch leaves through Exit Sub, so at most one ending rule applies per call; a
	''' word that matches none keeps only the earlier changes.
	''' </summary>
	Private Sub Nachbereitung()
        Dim GroßBst As Integer
        ' One-character holder for each character read during the case scan below.
        Dim t As New clsMyFixedString(1)


        ' Only words longer than three characters are checked. Counting starts at position 2, so
        ' the first character is never tested, and it becomes a space when the word is rewritten.
        If Len(ÜW) > 3 Then
            GroßBst = 0
            For i = 2 To Len(ÜW)
                t.Value = Mid(ÜW, i, 1)
                ' A character counts when UCase leaves it unchanged, which holds for capitals and
                ' also for digits, spaces and punctuation. Example: " ABc" counts A and B, giving
                ' 2, and becomes " Abc".
                If t.Value = UCase(t.Value) Then
                    GroßBst = GroßBst + 1
                End If
            Next i
            ' A count of 0, or of 3 or more, leaves the case of the word untouched.
            If GroßBst = 1 Or GroßBst = 2 Then
                ÜW = " " & UCase(Mid(ÜW, 2, 1)) & LCase(Mid(ÜW, 3))
            End If
        End If '  3.11.2005,18:20:03

        ' Each pass handles one marker, and a "/ck" position wins when both kinds occur. The
        ' separator stays, "ck" is dropped, the next character is capitalised and the rest
        ' lowercased, so " Haus-ckTÜR" becomes " Haus-Tür". Each pass removes two characters, so
        ' the loop ends.
        Do
            tf = InStr(ÜW, "-ck")
            tf0 = InStr(ÜW, "/ck")
            If tf0 <> 0 Then
                tf = tf0 'Ersatz 16.06.2001
            End If
            If tf = 0 Then
                Exit Do
            End If
            ÜW = Left(ÜW, tf) & UCase(Mid(ÜW, tf + 3, 1)) & LCase(Mid(ÜW, tf + 4))
        Loop
        ' After a space and double quote, "ck" is dropped and the next character capitalised. A
        ' hyphen right after "ck" is first turned into "ver", so ' "ck-bot' becomes ' "Verbot'.
        If Left(ÜW, 4) = " " & Chr(34) & "ck" Then
            If Mid(ÜW, 5, 1) = "-" Then
                ÜW = Left(ÜW, 4) & "ver" & Mid(ÜW, 6)
            End If
            ÜW = " " & Chr(34) & UCase(Mid(ÜW, 5, 1)) & Mid(ÜW, 6)
        End If
        ' Same handling after an opening parenthesis, but without the hyphen case.
        If Left(ÜW, 4) = " " & Chr(40) & "ck" Then
            ÜW = " " & Chr(40) & UCase(Mid(ÜW, 5, 1)) & Mid(ÜW, 6)
        End If
        ÜW = ProntoRe_place(ÜW, "Ll", "Pro")
        ÜW = ProntoRe_place(ÜW, "ngng", "ng")
        ÜW = ProntoRe_place(ÜW, "+ung", "+u")
        ÜW = ProntoRe_place(ÜW, "+'", "+")
        ' Unlike "+ung", "-ung" is handed to ProntoRe_place only when it forms the last four
        ' characters of the word.
        If Right(ÜW, 4) = "-ung" Then
            ÜW = ProntoRe_place(ÜW, "-ung", "-u")
        End If


        WLen = Len(ÜW)
        ÜW = ProntoRe_place(ÜW, "barkb", "barkeitb")
        ÜW = ProntoRe_place(ÜW, "bmm", "bnis")
        ÜW = ProntoRe_place(ÜW, "bssen", "bsamen")
        ÜW = ProntoRe_place(ÜW, "chmig", "chmalig")
        ÜW = ProntoRe_place(ÜW, "dhliche", "dheitliche")
        ÜW = ProntoRe_place(ÜW, "ermm", "ernis")
        ÜW = ProntoRe_place(ÜW, "fmig", "fmalig")
        ÜW = ProntoRe_place(ÜW, "fmm", "fnis")
        ÜW = ProntoRe_place(ÜW, "gmm", "gnis")
        ÜW = ProntoRe_place(ÜW, "hks", "hkeits")
        ÜW = ProntoRe_place(ÜW, "hmm", "hnis")
        ÜW = ProntoRe_place(ÜW, "hrmig", "hrmalig")
        ÜW = ProntoRe_place(ÜW, "igks", "igkeits")
        ÜW = ProntoRe_place(ÜW, "kscher", "kschafter")
        ÜW = ProntoRe_place(ÜW, "kschler", "kschaftler")
        ÜW = ProntoRe_place(ÜW, "ksser", "ksamer")
        ÜW = ProntoRe_place(ÜW, "ksses", "ksames")
        ÜW = ProntoRe_place(ÜW, "lsser", "lsamer")
        ÜW = ProntoRe_place(ÜW, "mmses", "nisses")
        ÜW = ProntoRe_place(ÜW, "nhl", "nheitl")
        ÜW = ProntoRe_place(ÜW, "rhlich", "rheitlich")
        ÜW = ProntoRe_place(ÜW, "rrr", "rherr")
        ÜW = ProntoRe_place(ÜW, "rsse", "rsame")
        ÜW = ProntoRe_place(ÜW, "rssst", "rsamst")
        ÜW = ProntoRe_place(ÜW, "snw", "snotwendig")
        ÜW = ProntoRe_place(ÜW, "tjs", "tions")
        ÜW = ProntoRe_place(ÜW, "tmm", "tnis")

        ÜW = ProntoRe_place(ÜW, "-ll", "-pro")
        ÜW = ProntoRe_place(ÜW, "-mm", "-ex")
        ÜW = ProntoRe_place(ÜW, "-ss", "-ent")
        ÜW = ProntoRe_place(ÜW, "", "-ent")

        ' These endings and the length WLen are taken after the infix expansions above run. The
        ' Select Case blocks therefore test the ending of the expanded word.
        WLen = Len(ÜW)
        ' These holders take the last two to ten characters of the word as it stands after all
        ' fragment pairs have been applied.
        Zwei.Value = Right(ÜW, 2)
        Drei.Value = Right(ÜW, 3)
        vier.Value = Right(ÜW, 4)
        Fünf.Value = Right(ÜW, 5)
        Sechs.Value = Right(ÜW, 6)
        Sieben.Value = Right(ÜW, 7)
        Acht.Value = Right(ÜW, 8)
        Neun.Value = Right(ÜW, 9)
        Zehn.Value = Right(ÜW, 10)

        ' A longer ending is handled before any shorter ending it contains. Here the last eight
        ' characters "lichkeit" are kept and "eit" is inserted before them, so "...nhlichkeit"
        ' becomes "...nheitlichkeit".
        Select Case Zehn.Value
            Case "nhlichkeit"
                ÜW = Left(ÜW, WLen - 8) & "eit" & Right(ÜW, 8)
                Exit Sub
        End Select

        ' The left part ends in "m", and "ög" plus "lichkeit" follow it, giving "...möglichkeit".
        Select Case Neun.Value
            Case "mlichkeit"
                ÜW = Left(ÜW, WLen - 8) & "ög" & Right(ÜW, 8)
                Exit Sub
        End Select

        ' Dropping the final "en" and adding "aften" turns "...denschen" into "...denschaften".
        Select Case Acht.Value
            Case "denschen", "henschen"
                ÜW = Left(ÜW, WLen - 2) & "aften"
                Exit Sub
        End Select

        Select Case Sieben.Value
            Case "erschen"
                ÜW = Left(ÜW, WLen - 2) & "aften"
                Exit Sub
            Case "mmensch"
                ÜW = ÜW & "aft"
                Exit Sub
        End Select

        Select Case Sechs.Value
            ' The last four characters "lich" stay, and "eit" goes before them: "...nheitlich".
            Case "nhlich"
                ÜW = Left(ÜW, WLen - 4) & "eit" & Right(ÜW, 4)
                Exit Sub
            ' "al" goes before the last four characters, so "...imigem" becomes "...imaligem".
            Case "imigem", "imigen", "imiger", "imiges", "nmigem", "nmigen", "nmiger", "nmiges", _
                 "tmigem", "tmigen", "tmiger", "tmiges"
                ÜW = Left(ÜW, WLen - 4) & "al" & Right(ÜW, 4)
                Exit Sub
            Case "chtsch", "densch", "gansch", "gensch", "hensch", "sensch", "wensch"
                ÜW = ÜW & "aft"
                Exit Sub
            ' All six characters go, then "sam" and the kept "sten" are added, so "langsssten"
            ' becomes "langsamsten".
            Case "sssten"
                ÜW = Left(ÜW, WLen - 6) & "sam" & Right(ÜW, 4)
                Exit Sub
            Case "barken", "berken", "samken", "telken" 'Ersatz 9.11.2005
                ÜW = Left(ÜW, WLen - 2) & "eiten"
                Exit Sub
            Case "dschen", "gschen", "kschen"
                ÜW = Left(ÜW, WLen - 2) & "aften"
                Exit Sub
        End Select
        Select Case Fünf.Value
            Case "sowig"
                ÜW = Left(ÜW, WLen - 2) & "enig"
                Exit Sub
            Case "chhen", "chken", "mthen"
                ÜW = Left(ÜW, WLen - 2) & "eiten"
                Exit Sub
            Case "chsch", "ersch", "llsch", "ntsch", "tesch", "ätsch"
                ÜW = ÜW & "aft"
                Exit Sub
            ' The first letter stays, "ss" becomes "sam" and the last two characters stay, so
            ' "langssen" becomes "langsamen".
            Case "dssem", "dssen", "dsser", "dsses", _
                 "gssem", "gssen", "gsser", "gsses", _
                 "hssem", "hssen", "hsser", "hsses", _
                 "kssem", "kssen", "ksser", "ksses", _
                 "lssem", "lssen", "lsser", "lsses", _
                 "nssem", "nssen", "nsser", "nsses"
                ÜW = Left(ÜW, WLen - 4) & "sam" & Right(ÜW, 2)
                Exit Sub
            Case "mmigk"
                ÜW = ÜW & "eit"
                Exit Sub
            Case "nmige", "tmige"
                ÜW = Left(ÜW, WLen - 3) & "al" & Right(ÜW, 3)
                Exit Sub
            Case "migem"
                ÜW = Left(ÜW, WLen - 4) & "al" & Right(ÜW, 4)
                Exit Sub
            Case "stmig"
                ÜW = Left(ÜW, WLen - 2) & "alig"
                Exit Sub
            ' "ng" is inserted after the "u", so "...uenen" becomes "...ungenen".
            Case "uenem", "uenen", "uener", "uenes"
                ÜW = Left(ÜW, WLen - 4) & "ng" & Right(ÜW, 4)
                Exit Sub
            Case "ssste"
                ÜW = Left(ÜW, WLen - 4) & "amste"
                Exit Sub
        End Select
        Select Case vier.Value
            Case "bhen", "gken", "lhen", "nhen", "rhen"
                ÜW = Left(ÜW, WLen - 2) & "eiten"
                Exit Sub
            Case "auth", "bark", "belk", "derk", "euth", "ssth", "telk", "terk"
                ÜW = ÜW & "eit"
                Exit Sub
            Case "dsch", "fsch", "gsch", "psch"
                ÜW = ÜW & "aft"
                Exit Sub
            ' Only the "m" of "migk" stays, followed by "aligkeit".
            Case "migk"
                ÜW = Left(ÜW, WLen - 3) & "aligkeit"
                Exit Sub
            Case "dsse", "gsse", "hsse", "ksse", "lsse", "nsse"
                ÜW = Left(ÜW, WLen - 3) & "same"
                Exit Sub
            ' All four characters of "mmse" are replaced by "nisse".
            Case "mmse"
                ÜW = Left(ÜW, WLen - 4) & "nisse"
                Exit Sub
            Case "stms"
                ÜW = Left(ÜW, WLen - 1) & "als"
                Exit Sub
            Case "gssu", "nssu"
                ÜW = Left(ÜW, WLen - 2) & "amung"
                Exit Sub
            Case "ielm"
                ÜW = ÜW & "al"
                Exit Sub
            Case "nwig"
                ÜW = Left(ÜW, WLen - 2) & "enig"
                Exit Sub
            Case "tenf"
                ÜW = ÜW & "alls"
                Exit Sub
            Case "imig", "nmig"
                ÜW = Left(ÜW, WLen - 2) & "alig"
                Exit Sub
        End Select
        'z.B. demm
        If InStr(Vokal, Left(Drei.Value, 1)) = 0 Then
            ' This applies when the character before a final "mm" is not found in Vokal; the "mm"
            ' then becomes "nis", so the three-character rules below never see that ending.
            If Right(Drei.Value, 2) = "mm" Then
                ÜW = Left(ÜW, WLen - 2) & "nis"
                Exit Sub
            End If
        End If
        Select Case Drei.Value
            Case "rlt"
                ÜW = Left(ÜW, WLen - 2) & "letzt"
                Exit Sub
            Case "chm"
                ÜW = ÜW & "al"
                Exit Sub
            Case "auu", "euu", "hnu", "htu", "ppu", "ünu"
                ÜW = ÜW & "ng"
                Exit Sub
            Case "dss", "gss", "hss", "kss", "lss", "nss", "rss"
                ÜW = Left(ÜW, WLen - 2) & "sam"
                Exit Sub
            ' "ssk" and "tms" lose all three characters before their full form is added, whereas
            ' the "dss" group keeps its first letter.
            Case "ssk"
                ÜW = Left(ÜW, WLen - 3) & "samkeit"
                Exit Sub
            Case "tms"
                ÜW = Left(ÜW, WLen - 3) & "tmals"
                Exit Sub
            Case "chk", "dth", "eth", "euh", "fth", "kth", "lth", "mth", "pph", "ssh", "tth", "ägh"
                ÜW = ÜW & "eit"
                Exit Sub
        End Select
        ' Two-character endings only append text; if none matches, the ending rules leave the word
        ' as it is.
        Select Case Zwei.Value
            Case "bu", "du", "fu", "gu", "hu", "ku", "lu", "mu", "nu", "ru", "su", "tu", "zu"
                ÜW = ÜW & "ng"
                Exit Sub
            Case "bh", "dh", "fh", "gh", "gk", "hh", "lh", "mh", "nh", "rh", "zh", "ßh"
                ÜW = ÜW & "eit"
                Exit Sub
            Case "dm", "gm", "nm", "sm", "tm"
                ÜW = ÜW & "al"
                Exit Sub
            Case "bw", "dw", "fw", "gw", "hw", "lw", "mw", "nw", "pw", "sw", "tw"
                ÜW = ÜW & "ärts"
                Exit Sub
            Case "sf"
                ÜW = ÜW & "alls"
                Exit Sub
        End Select

    End Sub
	
End Module
