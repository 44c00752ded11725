' Expands the six-character token in Sechs.value into an output string in ÜW. It first looks the
' token up in the paired lists l6 and e6, then falls back to a fixed table of literal keys. Many
' table entries copy the key unchanged, others give a longer literal, and some build the result
' from vier, Drei, Zwei or Fünf plus a suffix. Every hit sets x to 7, and a few hits also call
' FES, FeC or FeUS after ÜW is set. When nothing matches, ÜW and x keep their earlier values, so
' callers must set them beforehand or test x afterwards.
Option Strict Off
Option Explicit On

Imports Pronto

Partial Module bks2txt_bas

    ''' <summary>
    ''' Takes no arguments and returns nothing; it reads Sechs and the other token values and writes
    ''' ÜW and x, all of which are held outside this procedure.
    ''' </summary>
    Private Sub SechsA()

        ' l6 and e6 are parallel lists: the item at index iW in e6 is the expansion for the key at
        ' the same index in l6, so e6 needs an item for every index of l6. An empty l6 goes
        ' straight to the fixed table.
        For iW = 0 To l6.Count - 1

            ' The list is searched before the Select Case, so an l6 entry overrides a fixed case
            ' with the same key, and on duplicate keys the lowest index wins. CStr turns the e6
            ' item into a string whatever type it is stored as.
            If Sechs.value = l6.Item(iW) Then
                ÜW = CStr(e6.Item(iW))
                x = 7
                ' Leaving here keeps the fixed table from running after a list hit and overwriting
                ' ÜW.
                Exit Sub
            End If
        Next

        ' Keys are compared as exact strings, which is why both casings of "ct53du" are listed in
        ' one case.
        Select Case Sechs.value

            Case "abusus", "akzept" ' Ok

                ÜW = Sechs.value
                x = 7

            Case "ambitj"
                ÜW = "ambition"
                x = 7

            Case "azof)b"
                ÜW = "azofarb"
                x = 7

            Case "bambus", "biblio", "bonbon", "blasph" 'Ok
                ÜW = Sechs.value
                x = 7

            Case "ct53du", "ct53dU"
                ÜW = "entscheidung"
                x = 7
                ' The follow-up call runs only after ÜW holds the new value, so FES sees the
                ' expanded word; the FES, FeC and FeUS calls further down use the same order.
                FES()

            Case "damnum", "datums", "diplom", "direkt", "durton" 'Ok
                ÜW = Sechs.value
                x = 7

            Case "diam+t"
                ÜW = "diamant"
                x = 7

            Case "diaph+"
                ÜW = "diaphan"
                x = 7

            Case "dioph+"
                ÜW = "diophan"
                x = 7

            Case "dimcsj"
                ÜW = "dimension"
                x = 7
                FES()
            Case "disk+t"
                ÜW = "diskant"
                x = 7

            Case "di'ctj"
                ÜW = "diction"
                x = 7

            Case "dompt2"
                ÜW = "dompteu"
                x = 7

            Case "d0n}rr"
                ÜW = "dienstherr"
                x = 7

            Case "dir>ct"
                ÜW = "dirigent"
                x = 7

            Case "d#tk/}"
                ÜW = "dichtkunst"
                x = 7

            Case "d%ktop"
                ÜW = "desktop"
                x = 7

            Case "effekt", "epilep" 'Ok
                ÜW = Sechs.value
                x = 7

            Case "ep>rap"
                ÜW = "epigrap"
                x = 7
            Case "fabrik", "fregat" 'Ok
                ÜW = Sechs.value
                x = 7


            Case "fr%'co"
                ÜW = "fresco"
                x = 7


            Case "globus", "goethe", "goslar", "grafik", "grafit" ' ok
                ÜW = Sechs.value
                x = 7

            ' Results built from vier.value depend on that value already being set for the current
            ' token; here the output is vier.value followed by "herr".
            Case "gutsrr"
                ÜW = vier.value & "herr"
                x = 7
            Case "hospiz" 'OK
                ÜW = Sechs.value
                x = 7

            Case "hobb'y"
                ÜW = vier.value & "y"
                x = 7
            Case "irrt8m"
                ÜW = vier.value & "üm"
                x = 7

            Case "joseph" 'ok
                ÜW = Sechs.value
                x = 7
            Case "j7us:{"
                ÜW = "jerusalem"
                x = 7

            Case "kambod", "kritik", "kultus"
                ÜW = Sechs.value
                x = 7
            Case "kais7s"
                ÜW = vier.value & "ers"
                x = 7

            Case "koblcz"
                ÜW = "koblenz"
                x = 7

            ' Keeps the key's last character, so after vier.value the result ends in "ern" for
            ' "konz7n" and in "ert" for "konz7t".
            Case "konz7n", "konz7t"
                ÜW = vier.value & "er" & Right(Sechs.value, 1)
                x = 7

            Case "k7amik"
                ÜW = "keramik"
                x = 7

            Case "k7nsp*"
                ÜW = "kernspin"
                x = 7


            ' Right takes the last four characters, "rbis", so ÜW becomes "kürbis".
            Case "k8rbis"
                ÜW = "kü" & Right(Sechs.value, 4)
                x = 7


            Case "laptop" 'ok
                ÜW = Sechs.value
                x = 7

            Case "leas*g"
                ÜW = vier.value & "ing"
                x = 7

            Case "lobb'y"
                ÜW = vier.value & "y"
                x = 7
            Case "magnet", "metaph", "monroe", "museum" ' Ok
                ÜW = Sechs.value
                x = 7
                FES()


            Case "musi'c"
                ÜW = vier.value & "c"
                x = 7

            Case "newton" 'ok
                ÜW = Sechs.value
                x = 7

            Case "nirgcd"
                ÜW = vier.value & "end"
                x = 7
            Case "numlo$"
                ÜW = "numlock"
                x = 7

            Case "objekt", "obulus", "omnibu", "outfit"
                ÜW = Sechs.value
                x = 7
            Case "plasma", "primus" 'oK
                ÜW = Sechs.value
                x = 7


            Case "ph+tom"
                ÜW = "phantom"
                x = 7

            ' Builds on Zwei.value instead of vier.value; each case names the value it uses as its
            ' prefix.
            Case "pl1sib"
                ÜW = Zwei.value & "ausib"
                x = 7

            Case "p?tr@t"
                ÜW = "porträt"
                x = 7

            Case "random", "reptil", "return", "ruptur" 'ok
                ÜW = Sechs.value
                x = 7

            Case "ratsrr"
                ÜW = vier.value & "herr"
                x = 7

            Case "re'c?d"
                ÜW = "record"
                x = 7

            Case "ronmct"
                ÜW = "ronment"
                x = 7

            Case "rrgott"
                ÜW = "herrgott"
                x = 7

            Case "r9ntgc"
                ÜW = "röntgen"
                x = 7
            Case "slogan", "spratz", "spirit", "splitt", "spritz" 'Ok
                ÜW = Sechs.value
                x = 7

            Case "scsibl"
                ÜW = "sensibl"
                x = 7

            Case "skyett"
                ÜW = "skelett"
                x = 7

            ' The output is Drei.value followed by "eiß".
            Case "spl3'~"
                ÜW = Drei.value & "eiß"
                x = 7
            Case "spra'y"
                ÜW = "spray"
                x = 7
            Case "sprohr"
                ÜW = "sprachrohr"
                x = 7

            ' Mid from position 3 drops the first two characters and gives "ysop", so ÜW becomes
            ' "sysop".
            Case "s'ysop"
                ÜW = "s" & Mid(Sechs.value, 3)
                x = 7

            Case "th7mik"
                ÜW = Zwei.value & "ermik"
                x = 7

            ' The output is Fünf.value followed by "er".
            Case "trigg7"
                ÜW = Fünf.value & "er"
                x = 7

            Case "tro$nu"
                ÜW = "trocknung"
                x = 7
                FES() ' oder ng
            Case "tyefon"
                ÜW = "telefon"
                x = 7

            Case "upgrad" 'ok
                ÜW = Sechs.value
                x = 7

            Case "umkr3s"
                ÜW = vier.value & "eis"
                x = 7
            Case "waggon" 'OK
                ÜW = Sechs.value
                x = 7


            Case "widmus"
                ÜW = Fünf.value & "ngs"
                x = 7


            Case "widr>k"
                ÜW = "widrigkeit"
                x = 7
                ' This entry is followed by FeC instead of FES.
                FeC()

            Case "wimp7n"
                ÜW = vier.value & "ern"
                x = 7

            Case "wittgc"
                ÜW = Fünf.value & "en"
                x = 7


            Case "yektro"
                ÜW = "elektro"
                x = 7
            Case "zirkus", "zitrus" 'Ok
                ÜW = Sechs.value
                x = 7

            Case "zw*grr"
                ÜW = "zwingherr"
                x = 7

            Case "4amois"
                ÜW = "chamois"
                x = 7

            Case "4irurg"
                ÜW = "chirurg"
                x = 7

            Case "4ri}us"
                ÜW = "christus"
                x = 7

            Case "5irmrr"
                ÜW = "schirmherr"
                x = 7
            Case ";fr0d>"
                ÜW = "befriedig"
                x = 7
                ' This entry is followed by FeUS after ÜW is set.
                FeUS()

            Case ";k+nt5"
                ÜW = "bekanntschaft"
                x = 7

            Case "+tisep"
                ÜW = "antisep"
                x = 7

            ' Mid from position 2 drops the leading apostrophe, so "'class" gives "class"; the
            ' other three keys work the same way.
            Case "'class", "'craft", "'crash", "'culum" 'Ok
                ÜW = Mid(Sechs.value, 2)
                x = 7

            Case "'cob:t"
                ÜW = "cobalt"
                x = 7
            ' These two keys give only a four-letter stem, with both apostrophes removed.
            Case "'cr'yp"
                ÜW = "cryp"
                x = 7
            Case "'cr'ys"
                ÜW = "crys"
                x = 7
            Case "'curs?"
                ÜW = "cursor"
                x = 7
            Case "'quat5"
                ÜW = "quatsch"
                x = 7
            Case "'quet5"
                ÜW = "quetsch"
                x = 7
            Case "'qu0t5"
                ÜW = "quietsch"
                x = 7
            Case "'qu)dt"
                ÜW = "quardt"
                x = 7
            ' This is the last entry. A key that matches no case leaves the Select Case with ÜW
            ' and x unchanged.
            Case "&r@t5c"
                ÜW = "gerätschaften"
                x = 7


        End Select

    End Sub
End Module
