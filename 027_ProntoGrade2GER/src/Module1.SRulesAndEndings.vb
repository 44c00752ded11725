' Helpers that walk the shared string a with a cursor. ym marks where the current step starts and
' x counts characters consumed beyond it. The rule subs zweis, folgteinS and bglnrs add
' replacement text to ar and advance x. s then splices ar over the consumed span, moves the cursor
' past it, and refreshes the prefix al and the lookahead slices az through aj that the rules read.
' nachbesserung rewrites the ending of a, trying 5-, 4-, 3- and then 2-character suffixes in that
' order.
Imports System


Partial Module Module1
    ''' <summary>
    ''' Letters that, found two places after a b or g, let bglnrs copy that b or g into ar.
    ''' </summary>
    Private Const b As String = "lnrs"
    Private Sub zweis()
        ' The bound requires at least one character after the ss pair, so a pair that ends the
        ' string is left alone.
        If y + x + 1 < Len(a) Then
            If Mid(a, y + x, 2) = "ss" Then
                ar = ar & "s"
                x = x + 1
            End If
        End If
    End Sub

    Private Sub folgteinS()
        ' Here at least two characters must follow the s before it is taken.
        If y + x + 1 < Len(a) Then
            If Mid(a, y + x, 1) = "s" Then
                ar = ar & "s"
                x = x + 1
            End If
        End If
    End Sub

    Private Sub bglnrs()
        If Mid(a, y + x, 1) = "b" Or Mid(a, y + x, 1) = "g" Then
            ' Reads the character two places ahead, skipping the one directly after the b or g;
            ' past the end this is empty and the rule does nothing.
            ab = (Mid(a, y + x + 2, 1))
            If ab > "" Then
                ' InStr returns a position, so any nonzero match counts as true.
                If InStr(b, ab) Then
                    ar = ar & Mid(a, y + x, 1)
                    x = x + 1
                End If
            End If
        End If
    End Sub


    Private Sub s()
        ' When a rule produced text, that text replaces the span from xm to xm+x-1 and the cursor
        ' jumps past it; otherwise the cursor moves one character. Example: a = "xyz", al = "", ym
        ' = xm = 1, x = 2, ar = "ab" gives a = "abz" and ym = 3.
        If ar > "" Then
            a = al & ar & Mid(a, xm + x)
            y = Len(ar)
            ym = ym + y
            ar = ""
        Else
            ym += 1
        End If
        xm = ym
        y = ym
        x = y
        ' A two-character string that starts with a comma loses the comma.
        If Asc(a) = 44 And Len(a) = 2 Then a = Right(a, 1)
        ' Past the end, the lookahead slices keep their previous values.
        If ym > Len(a) Then Exit Sub
        ' Slices of length 1 to 10 start at the cursor; Mid shortens them near the end instead of
        ' failing.
        yae = Asc(Mid(a, y, 1))
        az = Mid(a, y, 2)
        ad = Mid(a, y, 3)
        av = Mid(a, y, 4)
        af = Mid(a, y, 5)
        ase = Mid(a, y, 6)
        asi = Mid(a, y, 7)
        aa = Mid(a, y, 8)
        an = Mid(a, y, 9)
        aj = Mid(a, y, 10)
        ' al holds everything before the cursor for the next splice.
        al = Left(a, y - 1)
    End Sub

    Private Sub nachbesserung()
        ' x keeps the length measured before any rewrite, so every stage cuts al and ar with that
        ' length while matching Right of the current a.
        x = Len(a)
        ' Each stage needs a string longer than its suffix, so a word that is exactly an ending is
        ' never rewritten.
        If x > 5 Then
            af = Right(a, 5)
            al = Left(a, x - 5)
            Select Case af
                Case "&suce"
                    a = al + "&s/gce"
                Case "&succ"
                    a = al + "&s/gcc"
                Case "&suc{"
                    a = al + "&s/gc{"
                Case "&suc7"
                    a = al + "&s/gc7"
                Case "&suc%"
                    a = al + "&s/gc%"
            End Select
        End If
        If x > 4 Then
            av = Right(a, 4)
            al = Left(a, x - 4)
            ' Example: a = "xende" has x = 5, skips the 5-character stage, matches "ende" with al
            ' = "x" and becomes "xcde"; the shorter stages then find no match.
            Select Case av
                Case ")t70"
                    a = al + ")t7ie"
                Case ";duc"
                    a = al + ";d/gc"
                Case "b734"
                    a = al + ";r34"
                Case "d0rn"
                    a = al + "di7n"
                Case "d0rs"
                    a = al + "di7s"
                Case "ende"
                    a = al + "cde"
                Case "end{"
                    a = al + "cd{"
                Case "endc"
                    a = al + "cdc"
                Case "end7"
                    a = al + "cd7"
                Case "end%"
                    a = al + "cd%"
                Case "ends"
                    a = al + "cds"
                Case "&nde"
                    a = al + "gcde"
                Case "&nd7"
                    a = al + "gcd7"
                Case "&nd%"
                    a = al + "gcd%"
                Case "&nd{"
                    a = al + "gcd{"
                Case "&nds"
                    a = al + "gcds"
                ' These four keep their last character after the new stem.
                Case "&n7{", "&n7c", "&n77", "&n7%"
                    a = al + "gc7" + Right(av, 1)
                Case "&suc"
                    a = al + "&s/gc"
                Case "&ure"
                    a = al + "g2re"
                Case "&urc"
                    a = al + "g2rc"
                Case "&urs"
                    a = al + "g2rs"
                Case "m:ie"
                    a = al + "m:0"
                Case ",t7n"
                    a = al + "mit7n"
                Case ",t7s"
                    a = al + "mit7s"
            End Select
        End If
        If x > 3 Then
            ad = Right(a, 3)
            az = Right(a, 2)
            al = Left(a, x - 3)
            ar = Left(a, x - 2)

            Select Case ad
                Case ";lu"
                    a = al + "byu"
                Case "be}"
                    ' The rewrite is skipped when the prefix is exactly ")".
                    If Not al = ")" Then a = al + ";}"
                Case "bet"
                    If Not al = ")" Then a = al + ";t"
                Case ";le"
                    a = al + "bye"
                Case "brt"
                    a = al + "bre4t"
                Case "der"
                    a = al + "d7"
                Case "d0r"
                    a = al + "di7"
                Case "end"
                    a = al + "cd"
                Case "ene"
                    a = al + "ce"
                Case "ens"
                    a = al + "cs"
                Case "es0"
                    a = al + "%0"
                Case "&he", "&hc", "&ht"
                    a = al + "g=" + Right(ad, 1)
                Case "&ne", "&n{", "&nc", "&n7", "&n%"
                    ' sign holds the last character, which is kept after gc.
                    sign = Right(a, 1)
                    a = al + "gc" + sign
                Case "&ur"
                    a = al + "g2r"
                Case "ge}"
                    a = al + "&}"
                Case "i7t"
                    a = al + "0rt"
                Case "nie"
                    a = al + "n0"
                Case "te}"
                    a = al + "(}"
                Case ",t7"
                    a = al + "mit7"
            End Select
        End If
        If x > 2 Then
            az = Right(a, 2)
            ' al is set, but this stage uses only ar, the string without its last two characters.
            al = Left(a, x - 3)
            ar = Left(a, x - 2)
            Select Case az
                Case ";n"
                    a = ar + "bc"
                Case "%t"
                    a = ar + "e}"
                Case "en"
                    a = ar + "c"
                Case "es"
                    a = ar + "%"
                Case "&n"
                    a = ar + "gc"
                Case "st"
                    a = ar + "}"
            End Select
        End If
    End Sub
End Module
