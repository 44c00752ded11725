''' <summary>
''' Holds the decontraction routines and their state as module-level variables that stay alive
''' between calls. Start_Decontract reads the file named by Cmmd twice. In the first pass it counts
''' uppercase letters and stops if it finds any. In the second pass it normalizes each line, rejoins
''' words hyphenated across lines and runs BKS2TXT, writing each result to Cmmd &amp; ".txt" and
''' adding it to Vollschrift. BKS2Txt_Init_Decontract loads the word-part list into the keyed lists
''' l2 to l8 and e2 to e8, which must be filled before decontraction runs.
''' </summary>
Module bks2txt_frm
    Public Cmmd As String
    Dim Datin, DatZwei, Datout As Short
    Dim tmp As String
    Dim Dtn As Integer
    Dim DtnStr As String

    Dim c, i, tf As Short
    Dim pp As String
    Dim RegCodeAnforderung As String
    Dim RegCodeAusDatei As String
    Dim RegCodeDatei As String
    Dim Eingabe As String
    Dim Suchwort As String
    Dim Vollschrift As String
    Dim Unb As String
    Dim Kurzschrift As String
    Dim x, Zeilenzahl, jjj, jj As Short
    Dim TrennWort As String
    Dim TeilWortListe As String
    Dim b0 As String
    Dim zeile As String

    Public Sub Start_Decontract()
        ' Any runtime error jumps to Reg_Ok and ends the routine without output or a raised error.
        On Error GoTo Reg_Ok
        jj = Nothing 'Unbekanntes Kurzschriftwort
        'EOF-Zaehler
        Datin = FreeFile()
        FileOpen(Datin, Cmmd, OpenMode.Input)
        While Not EOF(Datin)
            b = LineInput(Datin)
            If b <> "" Then 'Leerzeilenschutz()
                For i = 1 To Len(b) 'Zwei Großbuchstaben = Buchstabiersystem
                    tmp = Mid(b, i, 1) ' Taste suchen
                    tf = InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜ", tmp) 'Taste gefunden
                    ' One uppercase letter is enough to stop before the second pass; the letters
                    ' checked include Ä, Ö and Ü.
                    If tf Then jj = jj + 1
                Next
            End If
        End While 'eof-datin'
        ' FileClose without arguments closes every open file, not only Datin.
        FileClose()
        If jj <> 0 Then Exit Sub

        Datin = FreeFile()
        FileOpen(Datin, Cmmd, OpenMode.Input)
        Datout = FreeFile()
        FileOpen(Datout, Cmmd & ".txt", OpenMode.Output)
        'EOF-Zaehler

        jj = Nothing 'Unbekanntes Kurzschriftwort
        While Not EOF(Datin)
            b = LineInput(Datin)
            b = ProntoRe_place(b, Chr(10), "")
            b = ProntoRe_place(b, Chr(12), "")
            b = ProntoRe_place(b, ChrW(199), "&")
            b = ProntoRe_place(b, Chr(96), "@")
            b = ProntoRe_place(b, ChrW(223), "~")
            b = ProntoRe_place(b, ChrW(228), "@")
            b = ProntoRe_place(b, ChrW(246), "9")
            b = ProntoRe_place(b, ChrW(252), "8")
            b = ProntoRe_place(b, Chr(127), "_")
            ' These replacements run in order, so later patterns see the output of earlier ones.
            b = ProntoRe_place(b, """@", Chr(7))
            b = Trim(b)
            '-------
            b = TrennWort & b 'Trennwort und Eingabewort zusammen
            TrennWort = ""
            WLen = Len(b)
            ' A line ending in "-" right after a letter keeps its last word for the next line. For
            ' example, "ab Haus-" leaves "ab" and carries "Haus", which joins "tür" to give
            ' "Haustür". On the last line the hyphen is kept.
            If Right(b, 1) = "-" And WLen > 1 And Not EOF(Datin) Then
                If Mid(b, WLen - 1, 1) <> " " Then
                    tf = InStrRev(b, " ") 'Letztes Leerz. suchen
                    If tf > 0 Then
                        'Letzes Trennwort gefunden
                        TrennWort = Mid(b, tf + 1, WLen - tf - 1)
                        b = Left(b, tf - 1)
                    Else
                        'Str ist nur ein Trennwort
                        TrennWort = Left(b, WLen - 1)
                        b = ""
                    End If
                End If
            End If
            jjj = jjj + 1
            If jjj = 30 Then jjj = 0

            TxtStr = ""
            ' Removes the trailing " u" that Translators.Decontract appends to the text before
            ' decontraction.
            If b.EndsWith(" u") Then
                b = Left(b, Len(b) - 2)
                WLen = Len(b)
            End If
            If b <> "" Then
                BKS2TXT()
            End If

            If jj = 0 Then Vollschrift = Vollschrift & TxtStr & vbCrLf
            ' Once Vollschrift grows past 63000 characters, jj is set and no further lines are
            ' added to it, but lines are still written to the output file.
            If Len(Vollschrift) > 63000 Then jj = 1
            TxtStr = ProntoRe_place(TxtStr, Chr(7), "@")
            PrintLine(Datout, TxtStr)
        End While
        'Eingabedatei EOF schon erfaßt
        FileClose()
        If jj <> 0 Then Exit Sub
        Exit Sub

Reg_Ok:
    End Sub
    Public Sub BKS2Txt_Init_Decontract()
        pp = strFilePath
        Liste = pp & "bks2txt.lst"
        TeilWortListe = pp & "bks2txt.lsw"
        If Dir(TeilWortListe) <> "" Then
            Datin = FreeFile()
            FileOpen(Datin, TeilWortListe, OpenMode.Input)
            Do While Not EOF(Datin)
                zeile = LineInput(Datin)
                tf = InStr(zeile, " ") ' Trennzeichen suchen
                ' The position of the first space gives the key length, so a space at position 3
                ' to 9 stores a key of 2 to 8 characters; other lines are skipped.
                Select Case tf
                    Case 3 'zweiBuchstaben
                        l2.Add(Left(zeile, 2))
                        ' Each l list and its e list are filled in step, so the same index links a
                        ' key to its following text.
                        e2.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 4 'DreiBuchstaben
                        l3.Add(Left(zeile, 3))
                        e3.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 5 'VierBuchstaben
                        l4.Add(Left(zeile, 4))
                        e4.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 6 'FünfBuchstaben
                        l5.Add(Left(zeile, 5))
                        e5.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 7 'SechsBuchstaben
                        l6.Add(Left(zeile, 6))
                        e6.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 8 'SiebenBuchstaben
                        l7.Add(Left(zeile, 7))
                        e7.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                    Case 9 'AchtBuchstaben
                        l8.Add(Left(zeile, 8))
                        e8.Add(Mid(zeile, tf + 1)) 'Nachfolgewort
                End Select
            Loop
            FileClose(Datin)
        End If
    End Sub
End Module
