Partial Module Module1

    ''' <summary>
    ''' The driver of the contraction, called by KurzschriftD.ContractText: reads the print text
    ''' from inpfile (shorthand.txt), contracts it word by word and writes the Kurzschrift to
    ''' shorthand.bks. A capital letter at the start of a word gives "$" before it, a number the
    ''' number sign "#" with the digits as a-j; every other character passes through.
    ''' </summary>
    Sub translate()
        datin = FreeFile()
        FileOpen(datin, inpfile, OpenMode.Binary)
        amain = InputString(datin, LOF(datin))
        FileClose(datin)
        datout = FreeFile()
        FileOpen(datout, strFilePath & "shorthand.bks", OpenMode.Output)
        i = 1
        Do While i <= Len(amain)
            x0 = i
            one = Mid(amain, i, 1)
            If Char.IsLetter(one) Then
                Do While i <= Len(amain) AndAlso Char.IsLetter(Mid(amain, i, 1))
                    i += 1
                Loop
                Print(datout, kurzwort(Mid(amain, x0, i - x0)))
            ElseIf Char.IsDigit(one) Then
                tmp = "#"
                Do While i <= Len(amain) AndAlso Char.IsDigit(Mid(amain, i, 1))
                    tmp &= Mid("jabcdefghi", Val(Mid(amain, i, 1)) + 1, 1)
                    i += 1
                Loop
                Print(datout, tmp)
            Else
                Print(datout, one)
                i += 1
            End If
        Loop
        FileClose(datout)
    End Sub

    ''' <summary>
    ''' One word: ä, ö, ü and ß are written @, 9, 8 and ~ as worte expects. The user's exception
    ''' list comes first, then worte. A word that worte rewrites is done (fertig = 1, or a changed);
    ''' fertig 21..71 keeps the rewritten start and contracts the word on from letter fertig \ 10.
    ''' Otherwise the letter groups are contracted and nachbesserung mends the endings.
    ''' </summary>
    Private Function kurzwort(ByVal wort As String) As String
        sign = ""
        If Char.IsUpper(wort, 0) Then sign = "$"
        a = LCase(wort).Replace("ä", "@").Replace("ö", "9").Replace("ü", "8").Replace("ß", "~")
        lst = ausnahme(a)
        If lst <> "" Then Return sign & lst
        alt = a
        fertig = 0
        worte()
        If fertig <> 1 AndAlso (fertig > 1 OrElse a = alt) Then
            fertigwort = ""
            If fertig > 1 Then
                fertigwort = a
                a = Mid(alt, fertig \ 10)
            End If
            If a <> "" Then lautgruppen()
            a = fertigwort & a
            nachbesserung()
            a = Replace(a, "~", "'~")
        End If
        Return sign & Replace(a, "á", "~")
    End Function

    ''' <summary>
    ''' Contracts the letter groups of a from left to right, the longest group first; be- and ge-
    ''' only at the start of the word, te- not there. s splices each group's sign (ar, for x
    ''' letters) into a and moves the window on; zweis and bglnrs keep a following "ss" or a b/g
    ''' that starts the next syllable out of the next group.
    ''' </summary>
    Private Sub lautgruppen()
        ym = 0
        ar = ""
        s()
        Do While ym <= Len(a)
            x = 0
            Select Case ad
                Case "sch" : ar = "5"
                Case "ein" : ar = "6"
                Case "ach" : ar = "<"
            End Select
            If ar > "" Then
                x = 3
            Else
                ' A pair whose second letter starts a doubled ll, mm or ss is left for the double.
                If InStr("|ll|mm|ss|", "|" & Mid(a, y + 1, 2) & "|") > 0 Then az = ""
                Select Case az
                    Case "au" : ar = "1"
                    Case "eu" : ar = "2"
                    Case "ei" : ar = "3"
                    Case "ch" : ar = "4"
                    Case "ie" : ar = "0"
                    Case "er" : ar = "7"
                    Case "ss" : ar = "á"
                    Case "ll" : ar = "q"
                    Case "el" : ar = "y"
                    Case "in" : ar = "*"
                    Case "an" : ar = "+"
                    Case "un" : ar = "/"
                    Case "eh" : ar = "="
                    Case "te" : If ym > 1 Then ar = "("
                    Case "ar" : ar = ")"
                    Case "al" : ar = ":"
                    Case "or" : ar = "?"
                    Case "ig" : ar = ">"
                    Case "ck" : ar = "$"
                    Case "st" : ar = "}"
                    Case "es" : ar = "%"
                    Case "em" : ar = "{"
                    Case "en" : ar = "c"
                    Case "@u" : ar = "|"
                    Case "be" : If ym = 1 Then ar = ";"
                    Case "ge" : If ym = 1 Then ar = "&"
                End Select
                If ar > "" Then x = 2
            End If
            If x > 0 Then
                zweis()
                bglnrs()
            End If
            s()
        Loop
    End Sub

    ''' <summary>
    ''' The user's contraction for word w from txt2bks.dic (lines "word contraction"), or "". The
    ''' list is read into dwbks.tmp once and again after KurzschriftD reloads the dictionaries.
    ''' </summary>
    Private Function ausnahme(ByVal w As String) As String
        If Dir(strFilePath & "dwbks.tmp") = "" AndAlso Dir(strFilePath & "dwbks.lst") <> "" Then
            datLst = FreeFile()
            FileOpen(datLst, strFilePath & "dwbks.lst", OpenMode.Input)
            datTmp = FreeFile()
            FileOpen(datTmp, strFilePath & "dwbks.tmp", OpenMode.Output)
            Do While Not EOF(datLst)
                PrintLine(datTmp, LineInput(datLst))
            Loop
            FileClose(datLst, datTmp)
        End If
        If Dir(strFilePath & "dwbks.tmp") = "" Then Return ""
        datTmp = FreeFile()
        FileOpen(datTmp, strFilePath & "dwbks.tmp", OpenMode.Input)
        Do While Not EOF(datTmp)
            tmp = LineInput(datTmp)
            If tmp.StartsWith(w & " ") Then Return Mid(tmp, Len(w) + 2)
        Loop
        Return ""
    End Function

End Module
