' Converts the shorthand-coded German text held in the module-level string b into plain text,
' which it builds up in TxtStr. BKS2TXT takes one space-delimited word at a time from b. For each
' word it strips markers for capitals, brackets, quotes, punctuation, section and percent signs
' into module-level state. It then expands known prefixes and endings and translates what is left
' piece by piece through AchtA down to EinsA, before reassembling the word and appending it. The
' state (ÜW, Vs, VordemWort, WKS, AnfangGroß, SatzZeichen, SatzZeichen2, Gedankenstrich, xx) is
' shared between these steps and with the called routines, and the output step at label 31 must
' clear it before the next word. Control moves by GoTo: label 1 starts a word, 10 runs the ending
' tables, 29 ends the prefix cascade, 30 repeats the translation loop and 31 builds the output.
Partial Module bks2txt_bas

    Sub BKS2TXT()
        ' Collects the digits and decimal points built from a number-coded word; it is reset for
        ' every word that enters the number branch.
        Dim Ziffern As String

        ' The consonant and vowel sets are loaded afresh on each call, and TxtStr is cleared so
        ' text from an earlier conversion never carries over.
        Konso = "bcdfghjklmnpqrstvwxyzß"
        Vokal = "aeiouäöü"
        TxtStr = ""

        ' Tabs are deleted outright rather than turned into spaces, so two codes separated only by
        ' a tab end up as one word.
        b = KurzschriftDHelper.ProntoRe_place(b, vbTab, "")

        ' Adding one trailing space means every word, the last one included, ends in a space that
        ' the InStr at label 1 can find. An empty or all-blank input becomes a single space and
        ' leaves TxtStr empty.
        b = Trim(b) & " "
        If b = " " Then
            TxtStr = ""
            Exit Sub
        End If

        ' Runs on the whole input before any word is split off, so each "nr. " comes out as "Nr.
        ' ".
        b = KurzschriftDHelper.ProntoRe_place(b, "nr. ", "Nr. ") 'Abkürzung Nummer

        ' The ",?" code becomes the marker "VOR" before word processing, unless the input holds
        ' "#,?" (a number). Prefix cases such as "VORct" and "VORlt" depend on this marker. Any
        ' "VOR" still left at the end is lowered to "vor" once the loop has finished.
        If InStr(b, "#,?") = 0 Then b = KurzschriftDHelper.ProntoRe_place(b, ",?", "VOR")  'Wichtiges WK vorgezogen
        If InStr(b, "#,=") = 0 Then b = KurzschriftDHelper.ProntoRe_place(b, ",=", "mehr") 'Wichtiges WK vorgezogen

        ' Square brackets in the input are turned into braces. The only "[" and "]" in the output
        ' are the ones the code adds itself through VordemWort and SatzZeichen.
        b = KurzschriftDHelper.ProntoRe_place(b, "[", "{") 'Schweifklammern
        b = KurzschriftDHelper.ProntoRe_place(b, "]", "}")

1:
        ' tf is the position of the first space, so the current word is everything before it. xx
        ' is cleared here, and a later value of 123 marks a word that must skip Nachbereitung.
        Wortteil = "" : tf = InStr(b, " ") : xx = 0 'auseinanderziehen der Übersetzung

        ' b is trimmed on the left after each word, so tf is 1 only if b is empty. The loop then
        ' ends because b is empty.
        If tf > 1 Then 'NUN Alle Wörter durchgehen
            ' The word is cut off, and b is moved on past the space before any processing. This is
            ' why tf can be reused later for other positions.
            wort = RTrim(Left$(b, tf - 1))
            b = LTrim(Mid$(b, tf + 1))

            ' Compares the leading character (as held in Einzeichen) with the second and third
            ' characters of the word. If all three are the same, the word is copied unchanged as
            ' ÜW and goes straight to the output step.
            Einzeichen.value = wort 'Prüfen ob nämliches zeichen 3 x hintereinander
            'sonst Codefehler
            If Einzeichen.value = Mid(wort, 2, 1) _
            And Einzeichen.value = Mid(wort, 3, 1) Then
                ÜW = wort
                ' Skips all translation. Markers such as AnfangGroß or WKS that were set earlier
                ' still apply at the output step.
                GoTo 31
            End If

        'ÖFFNEN

            If Right$(wort, 2) = "'." Then 'am ende mehrerer Punkte
                wort = Left$(wort, Len(wort) - 2)
                If Dauergroß <> 0 Then
                    wort = UCase(wort)
                    Dauergroß = 0
                End If
            End If

            ' A trailing "'-" sets Gedankenstrich, and the output step then appends " -" after the
            ' word and its punctuation.
            If Right$(wort, 2) = "'-" Then 'am ende mehrerer Punkte
                Gedankenstrich = 1
                wort = Left$(wort, Len(wort) - 2)
            End If
            ' A single trailing apostrophe is dropped here, after the two-character "'." and "'-"
            ' endings have been checked, so those are not cut short.
            If Right$(wort, 1) = "'" Then wort = Left$(wort, Len(wort) - 1)
            ' A leading "$" sets AnfangGroß. At output the first letter is uppercased and the rest
            ' lowercased, and the WKS=1 lowercasing is suppressed.
            If Left$(wort, 1) = "$" Then AnfangGroß = 1 : wort = Mid$(wort, 2) 'großer anfangsbuchstabe

            ' With "'$", the rest of the word is uppercased directly into ÜW and wort is emptied,
            ' so no table can translate it. WKS=1 still lowers it at output unless AnfangGroß is
            ' set.
            If Left$(wort, 2) = "'$" Then ÜW = UCase(Mid(wort, 3)) : wort = "" : WKS = 1 '90grad gedrehtes schreiben

            ' A two-character code "'x" is handled here in full: "'1" gives "au", "'3" gives "ei",
            ' and any other character is output as itself. Flow then goes straight to the output
            ' step.
            If Len(wort) = 2 And Left$(wort, 1) = "'" Then
                Einzeichen.value = Right$(wort, 1)
                If Einzeichen.value = "1" Then
                    ÜW = "au"
                ElseIf Einzeichen.value = "3" Then
                    ÜW = "ei"
                Else
                    ÜW = Mid(wort, 2) 'Zahlen 1-9 in Spalte 2 eigen. Zeichen eigentlich bei knack (nicht sinnvoll in pronto)
                End If
            ElseIf Len(wort) > 3 And Left$(wort, 1) = "'" And Mid$(wort, 3, 2) = ":\" Then
                ' For a code such as "'ab:\rest", Vs takes "ab:" (the three characters after the
                ' apostrophe) and wort keeps "rest". No table runs after this branch; at output Vs
                ' is put in front of ÜW.
                Vs = Mid$(wort, 2, 3) : wort = Mid$(wort, 5) 'Kein Vorsatz

            Else

                ' The "'n" and "'s" endings are removed before translation, and WKS remembers
                ' them. The output step adds them back after the translated word, so the tables
                ' never see them.
                If Right$(wort, 2) = "'n" Then wort = Left$(wort, Len(wort) - 2) : WKS = 3 'n ohne apostroph
                If Right$(wort, 2) = "'s" Then wort = Left$(wort, Len(wort) - 2) : WKS = 2 'S ohne apostroph

                ' Number branch: the word starts with "#" followed by one of ",;:/?+=(*)". A bare
                ' "#" also gets in, because InStr with an empty search string returns 1. It then
                ' leaves Ziffern empty and continues to the normal rules.
                If Left$(wort, 1) = "#" And InStr(",;:/?+=(*)", Mid$(wort, 2, 1)) > 0 Then
                    ' If the special list file exists, it is searched first, and a listed spelling
                    ' wins over the digit conversion.
                    If KurzschriftDHelper.Dir(Liste) <> "" Then
                        ' The extra 1 covers the space that must follow the word in a list line.
                        ' Without it, "#,a" would also match a line for "#,ab".
                        WLen = Len(wort) + 1
                        DatLst = KurzschriftDHelper.FreeFile()
                        KurzschriftDHelper.FileOpen(DatLst, Liste, KurzschriftDHelper.OpenMode.Input)
                        While Not KurzschriftDHelper.EOF(DatLst)
                            LSTWort = KurzschriftDHelper.LineInput(DatLst)
                            ' A list line has the form "code translation", and everything after
                            ' its first space becomes ÜW.
                            If Left$(LSTWort, WLen) = wort & " " Then
                                tf = InStr(LSTWort, " ")
                                If tf <> 0 Then
                                    ÜW = Mid$(LSTWort, tf + 1)
                                    KurzschriftDHelper.FileClose(DatLst)
                                    ' The file is closed before the jump. xx=123 makes the output
                                    ' step skip Nachbereitung for list hits.
                                    xx = 123
                                    GoTo 31
                                End If
                            End If
                        End While
                        ' Reached only when no line matched, so the file is closed on both paths.
                        KurzschriftDHelper.FileClose(DatLst) 'überprüfung auf spezialliste
                    End If

                    xx = 0 : Ziffern = ""
                    ' Starts at the second character, which skips the leading "#".
                    For i = 2 To Len(wort)
                        Einzeichen.value = Mid(wort, i, 1)
                        ' A "#" inside the word becomes a decimal point. For example "#,#;" gives
                        ' "1", then ".", then "2", that is "1.2".
                        If Einzeichen.value = "#" Then Ziffern &= "." 'Zahlen ohne # simulieren
                        ' xx tracks the character class: 0 means punctuation digits so far, -1
                        ' means a letter digit was seen, and -2 means the text switched back. A
                        ' punctuation digit after letter digits adds one more point.
                        If Ziffern <> "" And xx = -1 And Asc(Einzeichen.value) < 96 Then Ziffern &= "." : xx = -2
                        ' The first switch from punctuation to a letter (ASCII code above 96) adds
                        ' a point. So "#,a" gives "1", then ".", then "1", that is "1.1". Switches
                        ' only happen once Ziffern is non-empty, so a leading letter adds none.
                        If Ziffern <> "" And xx = 0 And Asc(Einzeichen.value) > 96 Then Ziffern &= "." : xx = -1

                        ' Letters a to j and the signs ",;:/?+=(*)" both map to the digits 1, 2, 3
                        ' … 9, 0 in that order. Any other character adds nothing.
                        Select Case Einzeichen.value
                            Case ",", "a" : Ziffern &= "1"
                            Case ";", "b" : Ziffern &= "2"
                            Case ":", "c" : Ziffern &= "3"
                            Case "/", "d" : Ziffern &= "4"
                            Case "?", "e" : Ziffern &= "5"
                            Case "+", "f" : Ziffern &= "6"
                            Case "=", "g" : Ziffern &= "7"
                            Case "(", "h" : Ziffern &= "8"
                            Case "*", "i" : Ziffern &= "9"
                            Case ")", "j" : Ziffern &= "0"
                        End Select
                    Next
                    ' A non-empty result is output as it is, with Nachbereitung skipped. An empty
                    ' one falls through to the normal rules.
                    If Ziffern <> "" Then
                        ÜW = Ziffern : xx = 123 : GoTo 31
                    End If
                End If 'Ende Zahlenvariante

                ' A trailing "#j)" is dropped and WKS=4 makes the output step append " %".
                If Right$(wort, 3) = "#j)" Then wort = Left$(wort, Len(wort) - 3) : WKS = 4

                ' Same percent marker followed by one closing character. The marker is removed and
                ' the last character kept, for example "x#j)." becomes "x." with WKS=4. The "." is
                ' split off further down, so the output reads "x %.".
                vier.value = Right$(wort, 4)
                Select Case vier.value      'offene sammlung
                    Case "#j).", "#j),", "#j)=", "#J)!", "'j)?"
                        wort = Left$(wort, Len(wort) - 4) & Right$(wort, 1) : WKS = 4
                End Select

'prozentig
                Fünf.value = Right$(wort, 5)
                ' The percent marker followed by an adjective ending becomes an uppercase
                ' "PROZENTIG…" word. WKS=1 lowers the whole word again at output.
                Select Case Fünf.value  'PROZENTIGE
                    Case "#j)>e" : wort = Left$(wort, Len(wort) - 5) & "PROZENTIGE" : WKS = 1

                    Case "#j)>7" : wort = Left$(wort, Len(wort) - 5) & "PROZENTIGER" : WKS = 1

                    Case "#j)>%" : wort = Left$(wort, Len(wort) - 5) & "PROZENTIGES" : WKS = 1

                    Case "#j)>[" : wort = Left$(wort, Len(wort) - 5) & "PROZENTIGEM" : WKS = 1

                    Case "#j)>c" : wort = Left$(wort, Len(wort) - 5) & "PROZENTIGEN" : WKS = 1

                End Select

                ' First punctuation pass. Only words longer than one character lose their last
                ' sign, so a lone "." or "," is still a word of its own.
                If Len(wort) > 1 Then
                    Einzeichen.value = Right$(wort, 1)

                    ' ")" stands for a closing quote and "+" for an exclamation mark.
                    Select Case Einzeichen.value                'Satzzeichen abtrennen
                        Case ".", "!", ",", ":", "-", "?", ";" : SatzZeichen = Einzeichen.value
                        Case ")" : SatzZeichen = """"
                        Case "+" : SatzZeichen = "!"
                    End Select

                    ' SatzZeichen is empty at the start of each word because the output step
                    ' clears it, so a non-empty value here means this pass found a sign.
                    If SatzZeichen <> "" Then wort = Left$(wort, Len(wort) - 1)

                End If

                ' After the first sign is removed, a closing "'=" or "<=" may be exposed. For
                ' example "x'=." gives SatzZeichen "]." and the output "x].".
                WLen = Len(wort) 'Nach n. dann feststellen daß das Zeichen entstand
                If WLen > 2 Then
                    If Right$(wort, 2) = "'=" Then
                        wort = Left$(wort, WLen - 2) : SatzZeichen = "]" & SatzZeichen
                    ElseIf Right$(wort, 2) = "<=" Then
                        wort = Left$(wort, WLen - 2) : SatzZeichen = "}" & SatzZeichen
                    End If
                End If

                ' Second punctuation pass, for words that end in two signs. It goes into
                ' SatzZeichen2, which the output places before SatzZeichen. "=" here stands for
                ' ")", so "abc=." is output as "abc).".
                WLen = Len(wort) 'SO auch bei weitem punkt
                If WLen > 1 Then
                    Einzeichen.value = Right$(wort, 1)

                    Select Case Einzeichen.value                'Satzzeichen abtrennen
                        Case ".", "!", ",", ":", "-", "?" : SatzZeichen2 = Einzeichen.value
                        Case ")" : SatzZeichen2 = """"
                        Case "+" : SatzZeichen2 = "!"
                        Case "=" : SatzZeichen2 = ")"
                    End Select

                    If SatzZeichen2 <> "" Then wort = Left$(wort, Len(wort) - 1)

                End If

                ' An opening "'=" or "<=" becomes "[" or "{" in front of the word. The jump skips
                ' the section marks, the leading-character checks, the time check and Worte, and
                ' goes straight to the ending tables.
                If Len(wort) > 2 Then 'WEITE SCHWEIFKLMMERN VORSATZ
                    If Left$(wort, 2) = "'=" Then wort = Mid$(wort, 3) : VordemWort = "[" : GoTo 10
                    If Left$(wort, 2) = "<=" Then wort = Mid$(wort, 3) : VordemWort = "{" : GoTo 10
                End If

                ' "00#" is checked before "0#", and it keeps the "#", so the following check
                ' cannot also match. WKS=5 puts " §§" in front at output and WKS=6 puts "§" in
                ' front.
                If Left$(wort, 3) = "00#" Then wort = Mid$(wort, 3) : WKS = 5 'ZEILENEINRÜCKUNG §§

                If Left$(wort, 2) = "0#" Then wort = Mid$(wort, 2) : WKS = 6 'ZEILENEINRÜCKUNG §

                ' Tests only the leading character. The "$", "_" and ">" cases cut that character
                ' off themselves, and the bracket and quote cases leave it to the VordemWort step
                ' below.
                If Len(wort) > 1 Then 'Vorangehendes Zeichen überprüfen

                    Einzeichen.value = wort

                    Select Case Einzeichen.value
                        Case "$" : wort = Mid(wort, 2) : AnfangGroß = 1 'großer anfangsbuchstabe
                        ' The "_" sign is only removed; no capital flag is set for it.
                        Case "_" : wort = Mid(wort, 2)                 'Großschreib Trigger
                        ' ">" marks an abbreviation. With "->" inside the word, all of it is
                        ' uppercased and "->" becomes "-", so ">abc->def" gives "ABC-DEF". With a
                        ' plain "-" inside, only the part up to the hyphen is uppercased, so
                        ' ">abc-def" gives "ABC-def".
                        Case ">" 'Abkürzungen vorangestellt

                            wort = Mid(wort, 2)
                            tf0 = InStr(wort, "->")

                            ' The empty Then branch is deliberate in effect: a "->" before the
                            ' last character sends the word to the full uppercasing below.
                            If tf0 > 0 And tf0 < Len(wort) Then
                            Else
                                tf0 = InStr(wort, "-")
                                If tf0 > 0 And tf0 < Len(wort) Then
                                    ' The jump to label 9 skips the full uppercasing, so the part
                                    ' after the hyphen stays in lower case.
                                    wort = UCase(Left(wort, tf0)) & Mid(wort, tf0 + 1)
                                    GoTo 9
                                End If
                            End If

                            ' Also reached when there is no hyphen at all, so ">abc" becomes
                            ' "ABC".
                            wort = KurzschriftDHelper.ProntoRe_place(wort, "->", "-") : wort = UCase(wort)

                        ' "(" stands for an opening quote, "=" for "(", and "<" is kept as "<";
                        ' each is written in front of the word at output.
                        Case "(" : VordemWort = """"
                        Case "=" : VordemWort = "("
                        Case "<" : VordemWort = "<"
                    End Select
9:
                    ' VordemWort can only be set at this point by the three cases just above,
                    ' because the bracket case at the top of this block jumps past here and the
                    ' output step clears it after every word. So this removes exactly that one
                    ' leading sign.
                    If VordemWort <> "" Then wort = Mid$(wort, 2) 'VOR SCHWEIFKLMMERN ERLEDIGE

                End If

                ' ":#" is turned into ":" first, so a time code matches the plain digit check
                ' below.
                wort = KurzschriftDHelper.ProntoRe_place(wort, ":#", ":") 'Zeitangaben veeinfachen

                ' A date or time such as "12.05.99" (8 characters) or "01.02.2003" (10
                ' characters), with points at positions 3 and 6, is kept as it is.
                WLen = Len(wort)
                'Zeit Zeitangaben
                If WLen = 8 Or WLen = 10 Then
                    If Mid$(wort, 3, 1) = "." And Mid$(wort, 6, 1) = "." Then
                        tmp = KurzschriftDHelper.ProntoRe_place(wort, ".", "")
                        ' The points are removed only for this test; wort itself keeps them.
                        If IsNumeric(tmp) Then
                            ÜW = wort : GoTo 31
                        End If
                    End If
                End If

                ' Worte runs with xx cleared. If xx is still 0 afterwards, the word counts as
                ' finished: xx is set to 123 so Nachbereitung is skipped, and flow goes to the
                ' output step. Any other value lets the ending and prefix tables work on wort.
                xx = 0 : Call Worte() : If xx = 0 Then xx = 123 : GoTo 31 'Einsetzen entsprechender Vorsätzte

10:
                ' The ending tables need at least three characters. They run from five-character
                ' endings down to two, and WLen is measured again after each table because a
                ' replacement changes the length.
                WLen = Len(wort)
                If WLen > 2 Then

                    ' For example "xdezim" becomes "xDEZIMAL". The expansion is uppercase, and
                    ' WKS=1 lowers it together with the rest of the word at output.
                    Fünf.value = Right$(wort, 5)
                    Select Case Fünf.value 'nach Vorsätzen

                        Case "dezim" : wort = Left$(wort, WLen - 5) & "DEZIMAL" : WKS = 1
                        Case "l|f>k" : wort = Left$(wort, WLen - 5) & "LÄUFIGKEIT" : WKS = 1

                    End Select

                    WLen = Len(wort)

                    ' Works on the result of the five-character table, so a word may be changed by
                    ' more than one table.
                    vier.value = Right$(wort, 4)
                    Select Case vier.value 'nach Vorsätzen

                        Case "o~c5" : wort = Left$(wort, WLen - 4) & "OSSENSCHAFT" : WKS = 1
                        Case "0rth" : wort = Left$(wort, WLen - 4) & "IERTHEIT" : WKS = 1
                        Case "}edt" : wort = Left$(wort, WLen - 4) & "STEDT" : WKS = 1

                    End Select

                    Drei.value = Right$(wort, 3)
                    WLen = Len(wort) 'ZWEIZEICHENENDUNGEN

                    ' Each case replaces only the shorthand ending and keeps everything before it.
                    ' For example "xlte" becomes "xLETZTE".
                    Select Case Drei.value

                        Case "bar" : wort = Left$(wort, WLen - 3) & "BAR" : WKS = 1
                        Case "b)c" : wort = Left$(wort, WLen - 3) & "BAREN" : WKS = 1
                        Case "b)e" : wort = Left$(wort, WLen - 3) & "BARE" : WKS = 1
                        Case "b)7" : wort = Left$(wort, WLen - 3) & "BARER" : WKS = 1
                        Case "b)%" : wort = Left$(wort, WLen - 3) & "BARES" : WKS = 1
                        Case "b){" : wort = Left$(wort, WLen - 3) & "BAREM" : WKS = 1
                        Case "gth" : wort = Left$(wort, WLen - 3) & "gTHEIT" : WKS = 1
                        Case "hhc" : wort = Left$(wort, WLen - 3) & "hHEITEN" : WKS = 1
                        Case "hth" : wort = Left$(wort, WLen - 3) & "hTHEIT" : WKS = 1
                        Case "khc" : wort = Left$(wort, WLen - 3) & "KHEITEN" : WKS = 1
                        Case "lte" : wort = Left$(wort, WLen - 3) & "LETZTE" : WKS = 1
                        Case "nth" : wort = Left$(wort, WLen - 3) & "nTHEIT" : WKS = 1
                        Case "n75" : wort = Left$(wort, WLen - 3) & "NERSCHAFT" : WKS = 1
                        Case "rth" : wort = Left$(wort, WLen - 3) & "RTHEIT" : WKS = 1
                        Case "r3h" : wort = Left$(wort, WLen - 3) & "REIHEIT" : WKS = 1
                        Case "sjc" : wort = Left$(wort, WLen - 3) & "SIONEN" : WKS = 1
                        Case "tjc" : wort = Left$(wort, WLen - 3) & "TIONEN" : WKS = 1
                        Case "tc5" : wort = Left$(wort, WLen - 3) & "TENSCHAFT" : WKS = 1
                        Case "t7k" : wort = Left$(wort, WLen - 3) & "TERKEIT" : WKS = 1
                        Case "t~c" : wort = Left$(wort, WLen - 3) & "TSAMEN" : WKS = 1
                        Case "t~e" : wort = Left$(wort, WLen - 3) & "TSAME" : WKS = 1
                        Case "t~7" : wort = Left$(wort, WLen - 3) & "TSAMER" : WKS = 1
                        Case "t~%" : wort = Left$(wort, WLen - 3) & "TSAMES" : WKS = 1
                        Case "t~{" : wort = Left$(wort, WLen - 3) & "TSAMEM" : WKS = 1
                        Case "zth" : wort = Left$(wort, WLen - 3) & "zTHEIT" : WKS = 1
                        Case "4th" : wort = Left$(wort, WLen - 3) & "CHTHEIT" : WKS = 1
                        Case "5hc" : wort = Left$(wort, WLen - 3) & "SCHHEITEN" : WKS = 1
                        Case "5th" : wort = Left$(wort, WLen - 3) & "SCHTHEIT" : WKS = 1
                        Case "6hc" : wort = Left$(wort, WLen - 3) & "EINHEITEN" : WKS = 1
                        Case "7n5" : wort = Left$(wort, WLen - 3) & "ERNSCHAFT" : WKS = 1
                        Case "7th" : wort = Left$(wort, WLen - 3) & "ERTHEIT" : WKS = 1
                        Case ",1w" : wort = Left$(wort, WLen - 3) & "AUFWÄRTS" : WKS = 1
                        Case "(th" : wort = Left$(wort, WLen - 3) & "TETHEIT" : WKS = 1
                        Case ")th" : wort = Left$(wort, WLen - 3) & "ARTHEIT" : WKS = 1
                        Case "&nh" : wort = Left$(wort, WLen - 3) & "GENEHM" : WKS = 1
                        Case "&wc" : wort = Left$(wort, WLen - 3) & "GEWORDENEN" : WKS = 1
                        Case "&we" : wort = Left$(wort, WLen - 3) & "GEWORDENE" : WKS = 1
                        Case "&w7" : wort = Left$(wort, WLen - 3) & "GEWORDENER" : WKS = 1
                        Case "&w%" : wort = Left$(wort, WLen - 3) & "GEWORDENES" : WKS = 1
                        Case "&w{" : wort = Left$(wort, WLen - 3) & "GEWORDENEM" : WKS = 1

                        Case "<t~" : wort = Left$(wort, WLen - 3) & "ACHTSAM" : WKS = 1
                    End Select

                    Zwei.value = Right$(wort, 2)
                    WLen = Len(wort) 'Zweizeichenendung GANZ SPEZIELLES KÖNNEN!

                    Select Case Zwei.value
                        Case "bm" : wort = Left$(wort, WLen - 2) & "BMAL" : WKS = 1
                        Case "bw" : wort = Left$(wort, WLen - 2) & "BWÄRTS" : WKS = 1
                        ' The "ch" ending is left alone for number-coded words starting with "#".
                        Case "ch" : If Left$(wort, 1) <> "#" Then wort = Left$(wort, WLen - 2) & "ENHEIT" : WKS = 1
                        Case "kh" : wort = Left$(wort, WLen - 2) & "KHEIT" : WKS = 1
                        Case "km" : wort = Left$(wort, WLen - 2) & "KMAL" : WKS = 1
                        Case "k5" : wort = Left$(wort, WLen - 2) & "KSCHAFT" : WKS = 1
                        Case "sj" : wort = Left$(wort, WLen - 2) & "SION" : WKS = 1
                        Case "tj" : wort = Left$(wort, WLen - 2) & "TION" : WKS = 1
                        Case "t~" : wort = Left$(wort, WLen - 2) & "TSAM" : WKS = 1
                        Case "uc" : wort = Left$(wort, WLen - 2) & "UNGEN" : WKS = 1
                        Case "xx" : wort = Left$(wort, WLen - 2) & "MMNIS" : WKS = 1
                        Case "5h" : wort = Left$(wort, WLen - 2) & "SCHHEIT" : WKS = 1
                        Case "6h" : wort = Left$(wort, WLen - 2) & "EINHEIT" : WKS = 1
                        Case "~k" : wort = Left$(wort, WLen - 2) & "SAMKEIT" : WKS = 1
                        Case "&w" : wort = Left$(wort, WLen - 2) & "GEWORDEN" : WKS = 1
                    End Select
                End If

                ' A trailing "?" found here replaces any sign already held in SatzZeichen, rather
                ' than being added to it.
                WLen = Len(wort) 'EINZEICHENENDUNG
                If WLen > 2 Then

                    Einzeichen.value = Right$(wort, 1)

                    Select Case Einzeichen.value
                        Case "?" : wort = Left$(wort, WLen - 1) : SatzZeichen = Einzeichen.value
                    End Select
                End If

                ' A leading "'-" becomes a hyphen in front of the word. Every other "'-" inside
                ' the word becomes a plain "-".
                If Left$(wort, 2) = "'-" Then VordemWort = "-" : wort = Mid$(wort, 3)
                wort = KurzschriftDHelper.ProntoRe_place(wort, "'-", "-")

                WLen = Len(wort)
                ' "$x" outputs only the uppercase letter. wort is emptied, so translation is
                ' skipped at label 29.
                If WLen = 2 And Left$(wort, 1) = "$" Then
                    ÜW = UCase(Right$(wort, 1)) : wort = ""
                End If

                ' Prefix cascade, longest first: seven, six, five, four, three, two and then one
                ' leading character, with each shorter test in the Case Else of the longer one.
                ' The first match sets Vs to the expanded prefix and cuts the code off wort; the
                ' rest goes to the translation loop.
                Sieben.value = wort
                Select Case Sieben.value

                    Case "as7baid" : Vs = "aserbaid" : wort = Mid(wort, 8)
                    ' Cases that set Vs to the matched text itself keep those letters literally,
                    ' so the character tables never reinterpret them.
                    Case "mailto:" : Vs = Sieben.value : wort = Mid(wort, 8)

                    Case Else
                        Sechs.value = wort
                        Select Case Sechs.value

                            ' Mid from position 6 keeps the sixth character ("g" or "&") in wort
                            ' for translation, so only five characters are treated as the prefix.
                            Case "abspeg", "abspe&" : Vs = "absprache" : wort = Mid$(wort, 6)
                            Case "advcts" : Vs = "advents" : wort = Mid$(wort, 7)
                            Case "birgit" : Vs = Sechs.value : wort = Mid$(wort, 7)
                            Case "f)bcbl" : Vs = "farbenblind" : wort = Mid$(wort, 7)
                            Case "mutt7m" : Vs = "muttermal" : wort = Mid$(wort, 7)
                            Case "r$wg+g" : Vs = "rückwärtsgang" : wort = Mid(wort, 7)
                            ' Matching is on the first six characters only, so "wladimir" outputs
                            ' "wladim" literally and translates "ir".
                            Case "vladis", "wladis", "wladim", "wladiw" : Vs = Sechs.value : wort = Mid$(wort, 7)
                            Case "!lg7@d" : Vs = "längerwährend" : wort = Mid$(wort, 7)

                            Case Else
                                Fünf.value = wort
                                Select Case Fünf.value

                                    Case "flagg", "dritt", "goeth" : Vs = Fünf.value : wort = Mid$(wort, 6)
                                    Case "acth:" : Vs = "allenthal" : wort = Mid$(wort, 6)
                                    Case "advct" : Vs = "advent" : wort = Mid$(wort, 6)
                                    Case "a4tm>" : Vs = "achtmalig" : wort = Mid$(wort, 6)
                                    Case "a4tu&" : Vs = "achtung" : wort = Mid$(wort, 5)
                                    Case "das6s" : Vs = "daseins" : wort = Mid$(wort, 6)
                                    Case "dr3m>" : Vs = "dreimalig" : wort = Mid$(wort, 6)
                                    Case "ehem>" : Vs = "ehemalig" : wort = Mid$(wort, 6)
                                    Case "f?t@d" : Vs = "fortwährend" : wort = Mid$(wort, 6)
                                    Case "optim" : Vs = Fünf.value & "al" : wort = Mid$(wort, 6)
                                    Case "t1bbl" : Vs = "taubblind" : wort = Mid$(wort, 6)
                                    Case "VORct" : Vs = "vorent" : wort = Mid$(wort, 6)
                                    Case "VORlt" : Vs = "vorletzt" : wort = Mid$(wort, 6)
                                    Case "VORm>" : Vs = "vormalig" : wort = Mid$(wort, 6)
                                    Case "VORrr" : Vs = "vorherr" : wort = Mid$(wort, 6)
                                    Case "w8r&m" : Vs = "würgemal" : wort = Mid$(wort, 6)
                                    Case "zw9lf" : Vs = "zwölf" : wort = Mid$(wort, 6)
                                    Case "7blus" : Vs = "erblindungs" : wort = Mid$(wort, 6)
                                    Case "-d1us" : Vs = "verdauungs" : wort = Mid$(wort, 6)
                                    Case "-ssus" : Vs = "verbesserungs" : wort = Mid$(wort, 6)
                                    Case "-s+dt" : Vs = "versandt" : wort = Mid$(wort, 6)
                                    Case ":fred" : Vs = "alfred" : wort = Mid$(wort, 6)
                                    Case "+spit" : Vs = "anspit" : wort = Mid$(wort, 6)
                                    Case ")muts" : Vs = "armuts" : wort = Mid$(wort, 6)
                                    Case ",1wct" : Vs = "aufwärtsent" : wort = Mid$(wort, 6)
                                    Case "|spio" : Vs = "ausspio" : wort = Mid$(wort, 6)
                                    Case "~sgus" : Vs = "entsagungs" : wort = Mid$(wort, 6)

                                    Case Else
                                        vier.value = wort
                                        Select Case vier.value

                                            ' The prefix is kept literally; only the following
                                            ' characters are translated.
                                            Case "amts", "drpv" : Vs = vier.value : wort = Mid$(wort, 5)
                                            Case "ab7n" : Vs = "abern" : wort = Mid$(wort, 5)
                                            Case "adys" : Vs = "adels" : wort = Mid$(wort, 5)
                                            Case "aezt" : Vs = "allezeit" : wort = Mid$(wort, 5)
                                            Case "aff>" : Vs = "affig" : wort = Mid$(wort, 5)
                                            Case "aqg8" : Vs = "allgü" : wort = Mid$(wort, 5)
                                            Case "aq,z" : Vs = "allzu" : wort = Mid$(wort, 5)
                                            Case "a4t~" : Vs = "achtsam" : wort = Mid$(wort, 5)
                                            Case "a6rr" : Vs = "alleinherr" : wort = Mid$(wort, 5)
                                            Case "a7lt" : Vs = "allerletzt" : wort = Mid$(wort, 5)
                                            Case "a7nw" : Vs = "allernotwendig" : wort = Mid$(wort, 5)
                                            Case "a7w>" : Vs = "allerwenig" : wort = Mid$(wort, 5)
                                            Case "a%ss" : Vs = "allesbesser" : wort = Mid$(wort, 5)
                                            Case "basl", "bitt", "bohf" : Vs = vier.value : wort = Mid(wort, 5)
                                            Case "b0g~" : Vs = "biegsam" : wort = Mid$(wort, 5)
                                            Case "cgys" : Vs = "engels" : wort = Mid$(wort, 5)
                                            Case "dam>" : Vs = "damalig" : wort = Mid$(wort, 5)
                                            Case "dat5", "dip5" : Vs = Left$(vier.value, 3) & "sch" : wort = Mid$(wort, 5)
                                            Case "d)um" : Vs = "darum" : wort = Mid$(wort, 5)
                                            Case "d@m_" : Vs = "dämlich" : wort = Mid$(wort, 5)
                                            Case "gzh_" : Vs = "ganzheitlich" : wort = Mid$(wort, 5)
                                            Case "g1t5" : Vs = "gautsch" : wort = Mid$(wort, 5)
                                            Case "g8tr" : Vs = "gegenübertr" : wort = Mid$(wort, 5)
                                            Case "m#ay" : Vs = "michael" : wort = Mid$(wort, 5)
                                            Case "n2h_" : Vs = "neuheitlich" : wort = Mid$(wort, 5)
                                            Case "n>ht" : Vs = "night" : wort = Mid$(wort, 5)
                                            Case "n@m_" : Vs = "nämlich" : wort = Mid$(wort, 5)
                                            Case "oftm" : Vs = vier.value & "al" : wort = Mid$(wort, 5)
                                            Case "qmpt" : Vs = "prompt" : wort = Mid$(wort, 5)
                                            Case "qphe" : Vs = "prophe" : wort = Mid$(wort, 5)
                                            ' Mid from position 4 keeps the fourth character, so
                                            ' "r$wt…" gives "rückwärts" followed by the
                                            ' translation of "t…".
                                            Case "r$wl", "r$wm", "r$ws", "r$wt", "r$wz" : Vs = "rückwärts" : wort = Mid(wort, 4)
                                            Case "son}" : Vs = "sonst" : wort = Mid$(wort, 5)
                                            Case "son}", "spop" : Vs = "sprachop" : wort = Mid(wort, 5)
                                            Case "t5e4" : Vs = "tschech" : wort = Mid(wort, 5)
                                            Case "qnto" : Vs = "pronto" : wort = Mid(wort, 5)
                                            Case "zw3t" : Vs = "zweit" : wort = Mid(wort, 5)
                                            Case "zw3~" : Vs = "zweisam" : wort = Mid(wort, 5)
                                            Case "1}7n" : Vs = "austern" : wort = Mid(wort, 5)
                                            Case "5lu~" : Vs = "schluss" : wort = Mid(wort, 5)
                                            Case "7bgc" : Vs = "erbringen" : wort = Mid(wort, 5)
                                            ' Only the leading "7" is replaced by "er", and "ble…"
                                            ' stays in wort for the tables.
                                            Case "7ble" : Vs = "er" : wort = Mid(wort, 2)
                                            Case "7blu" : Vs = "erblindung" : wort = Mid(wort, 5)
                                            Case "7b5s" : Vs = "erbschafts" : wort = Mid(wort, 5)
                                            Case "7dus" : Vs = "erdungs" : wort = Mid(wort, 5)
                                            Case "8bus" : Vs = "übungs" : wort = Mid(wort, 5)
                                            Case ",zrt" : Vs = "zurecht" : wort = Mid(wort, 5)
                                            Case ",1bl" : Vs = "aufbl" : wort = Mid(wort, 5)
                                            Case ",1ss" : Vs = "aufbesser" : wort = Mid(wort, 5)
                                            Case ",1wg", ",1wh", ",1wk", ",1wt" : Vs = "aufwärts" : wort = Mid(wort, 4)
                                            Case ",1zw" : Vs = "aufzw" : wort = Mid(wort, 5)
                                            Case ":ph8" : Vs = "alphü" : wort = Mid(wort, 5)
                                            Case "+amn" : Vs = "anamn" : wort = Mid(wort, 5)
                                            Case "+spi" : Vs = "anspi" : wort = Mid(wort, 5)
                                            Case "+sp3" : Vs = "anspei" : wort = Mid(wort, 5)
                                            Case "+sp8" : Vs = "anspü" : wort = Mid(wort, 5)
                                            Case "+tat" : Vs = "antat" : wort = Mid(wort, 5)
                                            Case "+wat" : Vs = "anwat" : wort = Mid(wort, 5)
                                            Case "+wet" : Vs = "anwet" : wort = Mid(wort, 5)
                                            Case ";rr5" : Vs = "beherrsch" : wort = Mid(wort, 5)
                                            Case "-n)b" : Vs = "vernarb" : wort = Mid(wort, 5)
                                            Case "&m6~" : Vs = "gemeinsam" : wort = Mid(wort, 5)
                                            Case "~gyt" : Vs = "entgelt" : wort = Mid(wort, 5)
                                            Case "})bl" : Vs = "starblind" : wort = Mid(wort, 5)
                                            Case "|'~7" : Vs = "äußer" : wort = Mid(wort, 5)
                                            ' The percent marker followed by a hyphen at the start
                                            ' of a word gives "%-".
                                            Case "#j)-" : Vs = "%-" : wort = Mid(wort, 5)

                                            Case Else
                                                Drei.value = wort
                                                Select Case Drei.value

                                                    ' These three-character codes are kept literally as
                                                    ' the prefix and the rest is translated.
                                                    Case _
                                                            "adv", "aff", "afg", "afr", _
                                                            "agf", "agg", "asz", "amn", _
                                                            "boe", "dba", "bit", "dfb", _
                                                            "dfg", "dgb", "dkv", "dkw", _
                                                            "dlg", "drk", "dtp", "dtv", _
                                                            "eas", "eoz", "eph", "fid", _
                                                            "lpt", "lzh", "mde", "mp3", "MP3"
                                                        Vs = Drei.value : wort = Mid$(wort, 4)
                                                    Case "a7o" : Vs = "aero" : wort = Mid$(wort, 4)
                                                    ' Mid from position 3 keeps the third character in
                                                    ' wort. The same is done for "m)b", "rrc", "umk",
                                                    ' ";t5" and ")cl", so that character is translated
                                                    ' with the rest.
                                                    Case "b1f" : Vs = "bau" : wort = Mid$(wort, 3)
                                                    Case "b15" : Vs = "bausch" : wort = Mid$(wort, 4)
                                                    Case "b9s" : Vs = "bös" : wort = Mid$(wort, 4)
                                                    Case "b)b" : Vs = "barb" : wort = Mid$(wort, 4)
                                                    Case "df8" : Vs = "dfü" : wort = Mid$(wort, 4)
                                                    Case "d)b" : Vs = "darb" : wort = Mid$(wort, 4)
                                                    Case "d)m" : Vs = "darm" : wort = Mid$(wort, 4)
                                                    Case "f)b" : Vs = "farb" : wort = Mid$(wort, 4)
                                                    Case "g)b" : Vs = "garb" : wort = Mid$(wort, 4)
                                                    Case "ho4" : Vs = "hoch" : wort = Mid$(wort, 4)
                                                    Case "iet" : Vs = "ihret" : wort = Mid$(wort, 4)
                                                    ' "ign" has an empty case on purpose in effect: a
                                                    ' matching word skips the two-character table, so it
                                                    ' is not expanded by the "ig" case.
                                                    Case "ign" 'UNGEK
                                                    Case "lg~" : Vs = "langsam" : wort = Mid$(wort, 4)
                                                    Case "m)b" : Vs = "mar" : wort = Mid$(wort, 3)
                                                    Case "qtz" : Vs = "protz" : wort = Mid$(wort, 4)
                                                    Case "rrc", "rr5", "rr_" : Vs = "herr" : wort = Mid$(wort, 3)
                                                    Case "umk", "uml", "umt" : Vs = "um" : wort = Mid$(wort, 3)
                                                    Case "z>m" : Vs = "zigmal" : wort = Mid$(wort, 4)
                                                    Case "5IG" : Vs = "schwierig" : wort = Mid$(wort, 4)
                                                    Case "6hc" : Vs = "einheiten" : wort = Mid$(wort, 4)
                                                    Case "78>" : Vs = "erübrig" : wort = Mid$(wort, 4)
                                                    Case "9et" : Vs = "seinet" : wort = Mid$(wort, 4)
                                                    ' Keeps the "#" in wort, so the number-coded rest
                                                    ' follows "§§ ".
                                                    Case "00#" : Vs = "§§ " : wort = Mid$(wort, 3)
                                                    Case ";sp" : Vs = "besp" : wort = Mid$(wort, 4)
                                                    Case ";tt" : Vs = "bett" : wort = Mid$(wort, 4)
                                                    Case ";t5" : Vs = "bet" : wort = Mid$(wort, 3)
                                                    Case ";)g" : Vs = "bearg" : wort = Mid$(wort, 4)
                                                    Case ":t)" : Vs = "altar" : wort = Mid$(wort, 4)
                                                    Case ",7n" : Vs = "andern" : wort = Mid$(wort, 4)
                                                    Case ",7s" : Vs = "anders" : wort = Mid$(wort, 4)
                                                    Case ",1@" : Vs = "aufhätt" : wort = Mid$(wort, 4)
                                                    Case "-6s" : Vs = "vereins" : wort = Mid$(wort, 4)
                                                    Case "-)m" : Vs = "verarm" : wort = Mid$(wort, 4)
                                                    Case "-lt" : Vs = "verletzt" : wort = Mid$(wort, 4)
                                                    Case "-ss" : Vs = "verbesser" : wort = Mid$(wort, 4)
                                                    Case "*s#" : Vs = "insich" : wort = Mid$(wort, 4)
                                                    Case "/ct" : Vs = "unent" : wort = Mid$(wort, 4)
                                                    Case "/0d" : Vs = "unwieder" : wort = Mid$(wort, 4)
                                                    Case ")cl", ")c1", ")c6" : Vs = "waren" : wort = Mid$(wort, 3)
                                                    Case "|d8" : Vs = "ausdü" : wort = Mid$(wort, 4)
                                                    Case "|gy" : Vs = "äugel" : wort = Mid$(wort, 4)
                                                    Case "&kt" : Vs = "gekonnt" : wort = Mid$(wort, 4)
                                                    Case "&ss" : Vs = "gebesser" : wort = Mid$(wort, 4)

                                                    Case Else
                                                        ' "igy" gives the uppercase "IGEL" with WKS=1
                                                        ' (lowered at output). The jump skips the two- and
                                                        ' one-character tables.
                                                        If Drei.value = "igy" Then Vs = "IGEL" : WKS = 1 : wort = Mid$(wort, 4) : GoTo 29
                                                        Zwei.value = wort
                                                        Select Case Zwei.value

                                                            Case "a5" : Vs = "asch" : wort = Mid$(wort, 3)
                                                            Case "bs" : Vs = "bis" : wort = Mid$(wort, 3)
                                                            Case "cd" : Vs = "end" : wort = Mid$(wort, 3)
                                                            Case "cg" : Vs = "eng" : wort = Mid$(wort, 3)
                                                            Case "db" : Vs = "dabei" : wort = Mid$(wort, 3)
                                                            Case "df" : Vs = "dafür" : wort = Mid$(wort, 3)
                                                            Case "dg" : Vs = "dagegen" : wort = Mid$(wort, 3)
                                                            Case "dh" : Vs = "daher" : wort = Mid$(wort, 3)
                                                            Case "dj" : Vs = "dasjenig" : wort = Mid$(wort, 3)
                                                            Case "ds" : Vs = "dasselb" : wort = Mid$(wort, 3)
                                                            Case "dv" : Vs = "davon" : wort = Mid$(wort, 3)
                                                            Case "d~" : Vs = "dessen" : wort = Mid$(wort, 3)
                                                            Case "ea" : Vs = "etwa" : wort = Mid$(wort, 3)
                                                            Case "eo" : Vs = "ebenso" : wort = Mid$(wort, 3)
                                                            Case "e5" : Vs = "esch" : wort = Mid$(wort, 3)
                                                            Case "hr" : Vs = "hier" : wort = Mid$(wort, 3)
                                                            Case "h}" : Vs = "hast" : wort = Mid$(wort, 3)
                                                            Case "ig" : Vs = "irgend" : wort = Mid$(wort, 3)
                                                            Case "i7" : Vs = "ihrer" : wort = Mid$(wort, 3)
                                                            Case "i>" : Vs = "ihrig" : wort = Mid$(wort, 3)
                                                            Case "i%" : Vs = "ihres" : wort = Mid$(wort, 3)
                                                            Case "j>" : Vs = "jetzig" : wort = Mid$(wort, 3)
                                                            Case "kt" : Vs = "konnt" : wort = Mid$(wort, 3)
                                                            Case "k-" : Vs = "kann-" : wort = Mid$(wort, 3)
                                                            Case "lt" : Vs = "letzt" : wort = Mid$(wort, 3)
                                                            Case "m~" : Vs = "muss" : wort = Mid$(wort, 3)
                                                            Case "nw" : Vs = "notwendig" : wort = Mid$(wort, 3)
                                                            Case "n>" : Vs = "nichtig" : wort = Mid$(wort, 3)
                                                            Case "o-" : Vs = "oder-" : wort = Mid$(wort, 3)
                                                            Case "ss" : Vs = "besser" : wort = Mid$(wort, 3)
                                                            Case "s}" : Vs = "selbst" : wort = Mid$(wort, 3)
                                                            Case "u-" : Vs = "und-" : wort = Mid$(wort, 3)
                                                            Case "w>" : Vs = "wenig" : wort = Mid$(wort, 3)
                                                            Case "yf" : Vs = "elf" : wort = Mid$(wort, 3)
                                                            Case "y7" : Vs = "welcher" : wort = Mid$(wort, 3)
                                                            Case "z7" : Vs = "zer" : wort = Mid$(wort, 3)
                                                            Case "3f" : Vs = "eif" : wort = Mid$(wort, 3)
                                                            Case "34" : Vs = "eich" : wort = Mid$(wort, 3)
                                                            ' The second code character is carried over, so "7b"
                                                            ' gives "erb" and "7d" gives "erd".
                                                            Case "7b", "7d" : Vs = "er" & Right$(Zwei.value, 1) : wort = Mid$(wort, 3)
                                                            Case "8c" : Vs = "würden" : wort = Mid$(wort, 3)
                                                            Case "8e" : Vs = "würde" : wort = Mid$(wort, 3)
                                                            Case "8>" : Vs = "übrig" : wort = Mid$(wort, 3)
                                                            Case "97" : Vs = "seiner" : wort = Mid$(wort, 3)
                                                            Case "0m" : Vs = "diesmal" : wort = Mid$(wort, 3)
                                                            Case "0d" : Vs = "wieder" : wort = Mid$(wort, 3)
                                                            ' Only the "0" is consumed, and the "#" stays for
                                                            ' the number-coded rest.
                                                            Case "0#" : Vs = "§ " : wort = Mid$(wort, 2)
                                                            Case ")g" : Vs = "arg" : wort = Mid$(wort, 3)
                                                            Case ")m" : Vs = "arm" : wort = Mid$(wort, 3)
                                                            Case ")t" : Vs = "art" : wort = Mid$(wort, 3)
                                                            Case ")z" : Vs = "arz" : wort = Mid$(wort, 3)
                                                            Case ")5" : Vs = "arsch" : wort = Mid$(wort, 3)
                                                            Case "|&" : Vs = "ausge" : wort = Mid$(wort, 3)
                                                            Case "{s" : Vs = "ems" : wort = Mid$(wort, 3)

                                                            Case Else
                                                                Einzeichen.value = wort
                                                                Select Case Einzeichen.value

                                                                    Case "q" : Vs = "pro" : wort = Mid(wort, 2)
                                                                    Case "x" : Vs = "ex" : wort = Mid(wort, 2)
                                                                    Case "-" : Vs = "ver" : wort = Mid(wort, 2)
                                                                    Case "~" : Vs = "ent" : wort = Mid(wort, 2)
                                                                    ' ">" inside the prefix cascade: the part up to and
                                                                    ' including the first hyphen becomes an uppercase
                                                                    ' prefix without apostrophes, and the rest is
                                                                    ' translated. Without a hyphen, the whole rest is
                                                                    ' uppercased and output directly.
                                                                    Case ">"
                                                                        wort = Mid$(wort, 2) : tf0 = InStr(wort, "-")
                                                                        If tf0 <> 0 Then
                                                                            Vs = UCase(Left$(wort, tf0)) : Vs = KurzschriftDHelper.ProntoRe_place(Vs, "'", "")
                                                                            wort = Mid$(wort, tf0 + 1)
                                                                            GoTo 29
                                                                        End If
                                                                        ÜW = UCase(wort) : GoTo 31 'Vorsatz in großbuchstaben

                                                                    Case "0" : Vs = "dies" : wort = Mid$(wort, 2)
                                                                    Case "|" : Vs = "aus" : wort = Mid$(wort, 2)

                                                                End Select
                                                        End Select
                                                End Select
                                        End Select
                                End Select
                        End Select
                End Select
29:
                ' Nothing is left to translate, for example after "'$", "$x" or a prefix that used
                ' up the whole word.
                If wort = "" Then GoTo 31

                Wortteil = ""

                ' The piece-by-piece translation runs only while ÜW is empty. Wortteil collects
                ' the translated pieces until wort is used up.
                If ÜW = "" Then
30:

                    ' x is the position where the untranslated rest starts after this pass, so it
                    ' is one more than the number of characters consumed. It is reset on every
                    ' pass.
                    x = 0 : WLen = Len(wort)

                    ' Every holder is filled again from the current remainder on each pass, so the
                    ' tables always look at the start of what is still untranslated.
                    Zehn.value = wort
                    Neun.value = wort
                    Acht.value = wort
                    Sieben.value = wort
                    Sechs.value = wort
                    Fünf.value = wort
                    vier.value = wort
                    Drei.value = wort
                    Zwei.value = wort

                    If ÜW = "" Then
                        Select Case Neun.value
                            ' x=10 consumes nine characters. For "praktikumx", Mid from position
                            ' 10 leaves "x" for the next pass.
                            Case "praktikum" : ÜW = Neun.value : x = 10 : Call FES() 'Zeiger zurückstellen!
                            Case "t57nob'yl" : ÜW = "tschernobyl" : x = 10
                        End Select
                    End If

                    If ÜW = "" Then
                        Select Case Zehn.value
                            ' A ten-character word: x=11 consumes all ten characters.
                            Case "legislatur" : ÜW = Zehn.value : x = 11
                        End Select
                    End If

                    ' Tried from the longest table to the shortest, and each one only while ÜW is
                    ' still empty. So the first table to give a result decides the piece.
                    If ÜW = "" Then AchtA()
                    If ÜW = "" Then SiebenA()
                    If ÜW = "" Then SechsA()
                    If ÜW = "" Then FünfA()
                    If ÜW = "" Then vierA()
                    If ÜW = "" Then dreiA()
                    If ÜW = "" Then zweiA()
                    If ÜW = "" Then EinsA()
                    ' If no table gives a result, the leading character is copied as it is.
                    If ÜW = "" Then ÜW = Einzeichen.value
                    Wortteil &= ÜW : ÜW = ""
                    ' If no table sets x, x=2 makes the next Mid drop exactly one character. This
                    ' guarantees the loop moves forward.
                    If x = 0 Then x = 2 'mindestens zwei verarbeitet

                    ' Mid with a position past the end returns an empty string, which ends the
                    ' loop.
                    wort = Mid$(wort, x)
                    If wort <> "" Then GoTo 30
                    ÜW = Wortteil
                End If
            End If
        End If
31:
        ' The prefix is joined first, so AnfangGroß then capitalizes the prefix's first letter.
        ' For example "hoch" plus "haus" gives "Hochhaus".
        If Vs <> "" Then ÜW = Vs & ÜW : Vs = "" 'Vorsatz anfügen

        If AnfangGroß <> 0 Then Einzeichen.value = UCase(Left$(ÜW, 1)) : ÜW = Einzeichen.value & LCase(Mid(ÜW, 2)) 'großer anfangsbuchstabe

        ' The bracket or quote is added after capitalization, so the letter after it, not the
        ' sign, is the one uppercased.
        If VordemWort <> "" Then ÜW = VordemWort & ÜW : VordemWort = "" 'VOR SCHWEIFKLMMERN ERLEDIGE

        ' Every non-empty word gets a leading space, so TxtStr starts with a space and words are
        ' separated by single spaces.
        If ÜW <> "" Then ÜW = " " & ÜW
        ' ÜW already starts with a space, so WKS=6 gives "§ word" and WKS=5 gives " §§ word".
        If WKS = 6 Then ÜW = "§" & ÜW : WKS = 0
        If WKS = 5 Then ÜW = " §§" & ÜW : WKS = 0
        ' WKS=4 appends " %". WKS=3 and 2 put back the "'n" and "'s" endings removed earlier.
        If WKS = 4 Then ÜW = ÜW & " %" : WKS = 0 'PROZENT..
        If WKS = 3 Then ÜW = ÜW & "'n" : WKS = 0
        If WKS = 2 Then ÜW = ÜW & "'s" : WKS = 0
        ' Each earlier WKS branch resets WKS to 0, so only WKS=1 reaches here. The whole word is
        ' then lowercased, including any uppercase expansions, unless a capital was requested.
        If WKS = 1 And AnfangGroß = 0 Then ÜW = LCase(ÜW)
        AnfangGroß = 0 : WKS = 0
        ' A word with no lowercase letters loses its apostrophes.
        If ÜW = UCase(ÜW) Then ÜW = KurzschriftDHelper.ProntoRe_place(ÜW, "'", "")
        ' Words marked with xx=123 (list hits, number codes, finished Worte results, and ">" words
        ' without a hyphen) are not passed to Nachbereitung.
        If xx <> 123 Then Call Nachbereitung()
        ' SatzZeichen2 comes before SatzZeichen because it was the inner sign. For example "abc=."
        ' is output as "abc).".
        TxtStr = TxtStr & ÜW & SatzZeichen2 & SatzZeichen
        If Gedankenstrich <> 0 Then TxtStr &= " -" : Gedankenstrich = 0
        ' The per-word punctuation and ÜW are cleared before the next word. The loop goes on until
        ' b is empty.
        SatzZeichen = "" : SatzZeichen2 = "" : ÜW = "" : If b <> "" Then GoTo 1

        ' Any "VOR" marker from the ",?" replacement that no table used becomes the word "vor".
        ' This also applies to every other "VOR" in the finished text.
        TxtStr = KurzschriftDHelper.ProntoRe_place(TxtStr, "VOR", "vor")

    End Sub

End Module
