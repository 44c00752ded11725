' Expands a shorthand code held in Zwei.value into its written form in ÜW. The routine first
' searches the parallel lists l2 and e2, so entries there take priority. Only when that search
' finds nothing does it fall back to a fixed table of codes in a Select Case. A hit sets x to 3,
' and many table entries also call one or more Fe helpers after setting ÜW, in the order written.
' When neither source matches, ÜW and x are left as they were, so callers see values from earlier
' work.
Partial Module bks2txt_bas
    ''' <summary>
    ''' Looks up Zwei.value first in l2 and then in the built-in cases, and the first match decides
    ''' the result. It depends on l2 and e2 being aligned index for index, with e2 at least as long
    ''' as l2. It also depends on wort being set, for the "hs" case.
    ''' </summary>
    Private Sub zweiA()

        ' 87 im BUCH
        For iW = 0 To l2.Count - 1
            ' A linear scan returns the earliest matching index, so if a code appears twice in l2,
            ' the e2 text of the later entry is never used. An empty l2 skips the loop and goes
            ' straight to the Select Case.
            If Zwei.value = l2(iW) Then
                ÜW = e2(iW)    ' eintrag weil gefunden
                ' x is set to 3 here just as in the table cases below, so a caller cannot tell
                ' from x which source produced ÜW.
                x = 3
                ' Leaving here skips the Select Case, which is what lets an l2 entry override a
                ' built-in code such as "ab".
                Exit Sub
            End If
        Next

        ' if not found for + kv
        Select Case Zwei.value
            ' Some codes, like "ab" here and "hn", "->" and "'s" below, map to themselves: ÜW gets
            ' Zwei.value unchanged, yet x is still set to 3 so the code counts as matched.
            Case "ab" : ÜW = Zwei.value : x = 3
            Case "a4" : ÜW = "ach" : x = 3
            Case "a6" : ÜW = "allein" : x = 3
            Case "a7" : ÜW = "aller" : x = 3
            Case "a%" : ÜW = "alles" : x = 3
            ' An apostrophe before a letter yields just that letter, e.g. "'a" becomes "a"; this
            ' pattern repeats down the alphabet.
            Case "'a" : ÜW = "a" : x = 3
            Case "bb" : ÜW = "bleib" : x = 3
            Case "bd" : ÜW = "beid" : x = 3
            Case "bf" : ÜW = "brief" : x = 3
            ' Helper calls after ÜW run just for this case and in the written order, here FeUS
            ' after ÜW is set to "bring", so they run with the new ÜW in place.
            Case "bg" : ÜW = "bring" : x = 3 : FeUS()
            Case "bl" : ÜW = "blind" : x = 3 : FeH() : FES()
            Case "'b" : ÜW = "b" : x = 3
            Case "b$" : ÜW = "b" : x = 3
            Case "'c" : ÜW = "c" : x = 3
            ' Select Case compares the whole string, so this three-character code matches only
            ' when Zwei.value is exactly "ddd".
            Case "ddd" : ÜW = "dadurch" : x = 3
            Case "dk" : ÜW = "dank" : x = 3 : FeC()
            Case "dt" : ÜW = "demokrat" : x = 3
            Case "dz" : ÜW = "dazu" : x = 3
            Case "d4" : ÜW = "doch" : x = 3
            Case "d5" : ÜW = "deutsch" : x = 3
            Case "d8" : ÜW = "darüber" : x = 3
            Case "d$" : ÜW = "druck" : x = 3 : FES()
            Case "'d" : ÜW = "d" : x = 3
            Case "d<" : ÜW = "dach" : x = 3 : FeUS() : FES()

            Case "'e" : ÜW = "e" : x = 3
            Case "fd" : ÜW = "freund" : x = 3
            Case "ff" : ÜW = "hoff" : x = 3 : FeUS()
            Case "fg" : ÜW = "folg" : x = 3 : FeUS() : FES()
            Case "fh" : ÜW = "führ" : x = 3 : FeUS()
            Case "fq" : ÜW = "fall" : x = 3
            Case "fr" : ÜW = "frag" : x = 3
            Case "f>" : ÜW = "fertig" : x = 3 : FeUS()
            Case "f<" : ÜW = "fach" : x = 3 : FeUS()
            Case "'f" : ÜW = "f" : x = 3
            Case "gb" : ÜW = "gibt" : x = 3         ' nur in kv
            Case "gd" : ÜW = "grund" : x = 3
            Case "gf" : ÜW = "geschäft" : x = 3 : FES()
            Case "gg" : ÜW = "gelegen" : x = 3 : FeHS() : FeH()
            Case "g$" : ÜW = "glück" : x = 3 : FeUS() : FES()
            Case "gw" : ÜW = "gegenwart" : x = 3
            Case "gz" : ÜW = "ganz" : x = 3
            Case "g4" : ÜW = "gleich" : x = 3 : FeUS() : FES()
            Case "g5" : ÜW = "gesellschaft" : x = 3 : FES()
            Case "g8" : ÜW = "gegenüber" : x = 3
            Case "g~" : ÜW = "groß" : x = 3
            Case "'g" : ÜW = "g" : x = 3
            Case "hd" : ÜW = "hand" : x = 3
            Case "hf" : ÜW = "haft" : x = 3 : FeUS()
            Case "hn" : ÜW = Zwei.value : x = 3 ' nur in kv
            Case "hp" : ÜW = "haupt" : x = 3
            ' The single-line If covers both assignments. With a wort of length 5, ÜW becomes
            ' "heits" and x is 3; with length 4 or less, neither is set and the previous values of
            ' ÜW and x remain.
            Case "hs" : If Len(wort) > 4 Then ÜW = "heits" : x = 3  ' nur in kv
            Case "'h" : ÜW = "h" : x = 3
            Case "i(" : ÜW = "ite" : x = 3
            Case "'i" : ÜW = "i" : x = 3
            Case "jd" : ÜW = "jed" : x = 3
            Case "jg" : ÜW = "jugend" : x = 3
            Case "jh" : ÜW = "jahrhundert" : x = 3
            Case "jr" : ÜW = "jahr" : x = 3 : FES()
            Case "jt" : ÜW = "jahrtausend" : x = 3
            Case "jz" : ÜW = "jahrzehnt" : x = 3
            Case "j4" : ÜW = "jedoch" : x = 3
            Case "'j" : ÜW = "j" : x = 3
            Case "kf" : ÜW = "kraft" : x = 3
            Case "kp" : ÜW = "kapital" : x = 3
            Case "kx" : ÜW = "komm" : x = 3 : FeC() : FES()
            Case "kz" : ÜW = "kurz" : x = 3
            Case "'k" : ÜW = "k" : x = 3
            Case "lb" : ÜW = "leb" : x = 3 : FeUS() : FeC() : FES()
            Case "lg" : ÜW = "lang" : x = 3
            Case "l4" : ÜW = "leicht" : x = 3
            Case "'l" : ÜW = "l" : x = 3
            Case "l%" : ÜW = "les" : x = 3 : FeUS() ' kv
            Case "mk" : ÜW = "musik" : x = 3
            Case "ml" : ÜW = "material" : x = 3
            Case "mn" : ÜW = "mann" : x = 3
            Case "mq" : ÜW = "materiell" : x = 3
            Case "mt" : ÜW = "mittel" : x = 3
            Case "m5" : ÜW = "maschin" : x = 3
            Case "m<" : ÜW = "mach" : x = 3 : FeUS()
            Case "m_" : ÜW = "möglich" : x = 3
            Case "'m" : ÜW = "m" : x = 3
            Case "nb" : ÜW = "neben" : x = 3
            Case "nh" : ÜW = "nehm" : x = 3 : FeC() : FES() : FeUS() ' kv
            Case "nm" : ÜW = "nahm" : x = 3 : FES() ' kv
            Case "nt" : ÜW = "natur" : x = 3
            Case "nx" : ÜW = "nommen" : x = 3 ' war "kommen"
            Case "nz" : ÜW = "nutz" : x = 3 : FeUS() ' kv
            Case "n4" : ÜW = "noch" : x = 3
            Case "n/" : ÜW = "nun" : x = 3
            Case "n-" : ÜW = "nicht-" : x = 3
            Case "'n" : ÜW = "n" : x = 3
            Case "n_" : ÜW = "natürlich" : x = 3
            Case "n}" : ÜW = "nächst" : x = 3
            Case "oe" : ÜW = "ohne" : x = 3
            Case "o}" : ÜW = "ost" : x = 3
            Case "'o" : ÜW = "o" : x = 3
            Case "pg" : ÜW = "paragraf" : x = 3
            Case "ph" : ÜW = "philosoph" : x = 3
            Case "pk" : ÜW = "politik" : x = 3
            Case "pn" : ÜW = "person" : x = 3
            Case "pt" : ÜW = "punkt" : x = 3
            Case "pv" : ÜW = "privat" : x = 3
            Case "pz" : ÜW = "platz" : x = 3
            Case "p5" : ÜW = "politisch" : x = 3
            Case "p_" : ÜW = "plötzlich" : x = 3
            Case "'p" : ÜW = "p" : x = 3
            Case "'q" : ÜW = "q" : x = 3
            Case "rg" : ÜW = "regier" : x = 3 : FeUS()
            Case "rb" : ÜW = "rehabilit" : x = 3
            Case "rk" : ÜW = "republik" : x = 3
            Case "rt" : ÜW = "recht" : x = 3 : FES()
            Case "r$" : ÜW = "rück" : x = 3
            Case "'r" : ÜW = "r" : x = 3
            Case "sg" : ÜW = "sag" : x = 3 : FeUS()
            Case "sl" : ÜW = "sozial" : x = 3
            Case "sp" : ÜW = "sprach" : x = 3
            Case "sz" : ÜW = "satz" : x = 3 : FeUS()
            Case "s4" : ÜW = "solch" : x = 3
            Case "s<" : ÜW = "sach" : x = 3 : FeUS()
            Case "s}" : ÜW = "selbst" : x = 3
            Case "tf" : ÜW = "treff" : x = 3
            Case "tg" : ÜW = "trag" : x = 3 : FES()
            Case "tk" : ÜW = "technik" : x = 3 : FeC()
            Case "tz" : ÜW = "trotz" : x = 3
            Case "t5" : ÜW = "technisch" : x = 3
            Case "'t" : ÜW = "t" : x = 3
            Case "'u" : ÜW = "u" : x = 3
            Case "vh" : ÜW = "verhältnis" : x = 3
            Case "vk" : ÜW = "volk" : x = 3 : FES()
            Case "vl" : ÜW = "viel" : x = 3
            Case "'v" : ÜW = "v" : x = 3
            Case "wg" : ÜW = "weg" : x = 3 : FeUS()
            Case "wh" : ÜW = "wahr" : x = 3 : FeH() : FES()
            Case "wk" : ÜW = "wirk" : x = 3 : FeUS() : FeC()
            Case "wl" : ÜW = "wohl" : x = 3
            Case "wq" : ÜW = "will" : x = 3 : FeC() : FES()
            Case "wt" : ÜW = "weit" : x = 3
            Case "w5" : ÜW = "wirtschaft" : x = 3 : FES()
            Case "w<" : ÜW = "wach" : x = 3 : FES() : FeUS()
            Case "w_" : ÜW = "wesentlich" : x = 3
            Case "w~" : ÜW = "wiss" : x = 3 : FeC() : Fe5() : FES()
            Case "'w" : ÜW = "w" : x = 3

            ' xy: mmel in Kommel
            Case "xy" : ÜW = "mmel" : x = 3 : FES()

            Case "'x" : ÜW = "x" : x = 3

            Case "y4" : ÜW = "elch" : x = 3

            Case "'y" : ÜW = "y" : x = 3
            Case "zl" : ÜW = "zahl" : x = 3 : FeUS()
            Case "zs" : ÜW = "zusammen" : x = 3
            Case "zt" : ÜW = "zeit" : x = 3 : FES() : FeUS()
            Case "zw" : ÜW = "zwischen" : x = 3
            Case "z$" : ÜW = "zurück" : x = 3
            Case "'z" : ÜW = "z" : x = 3

                ' neue negationen von 1
            Case "1f" : ÜW = "auf" : x = 3
            Case "1s" : ÜW = "aus" : x = 3

                ' fehler in eichenstr
            Case "3b", "3d", "3l", "3s"
                ÜW = "ei" & Right(Zwei.value, 1)
                x = 3


                ' "ei"   nochmal getestet, da bug mit ste_st
            Case "34" : ÜW = "eich" : x = 3 : FeUS()
            Case "4k" : ÜW = "charakter" : x = 3
            Case "5b" : ÜW = "schreib" : x = 3 : FeUS()
            Case "5g" : ÜW = "schlag" : x = 3 : FES()
            Case "5t" : ÜW = "schrift" : x = 3
            Case "5z" : ÜW = "schatz" : x = 3
            Case "54" : ÜW = "schlecht" : x = 3
            Case "56" : ÜW = "schein" : x = 3 : FeUS()
            Case "5>" : ÜW = "schwierig" : x = 3
            Case "5~" : ÜW = "schließ" : x = 3

            Case "7#" : ÜW = "erich" : x = 3 ' neu weil kv

            Case "8g" : ÜW = "üg" : x = 3
            Case "9l" : ÜW = "öl" : x = 3
            Case "95" : ÜW = "ösch" : x = 3
            Case "9_" : ÜW = "öffentlich" : x = 3 : FeUS()
            Case "0n" : ÜW = "ien" : x = 3
            Case "@b", "@r"
                ÜW = "ä" & Right(Zwei.value, 1)
                x = 3 : FeX()
            Case "@_" : ÜW = "ähnlich" : x = 3
            Case "?t" : ÜW = "ort" : x = 3 : Fe5() : FES()
            Case ":t" : ÜW = "alt" : x = 3
            Case ")b" : ÜW = "arbeit" : x = 3 : FeUS()
            Case "-|" : ÜW = "-aus" : x = 3
            Case "->" : ÜW = Zwei.value : x = 3
            ' In Visual Basic a doubled quote inside a string is one quote character. So this case
            ' matches a quote followed by ">" and yields ">" alone; the "<" and "+" cases work the
            ' same way.
            Case """>" : ÜW = ">" : x = 3
            Case """<" : ÜW = "<" : x = 3
            Case "!5" : ÜW = "istisch" : x = 3
            Case "!)" : ÜW = "wär" : x = 3
            Case "!|" : ÜW = "bräuch" : x = 3
            Case "<t" : ÜW = "acht" : x = 3 : FeUS()
            Case "~j" : ÜW = "ssion" : x = 3
            Case "_t" : ÜW = "licht" : x = 3 : FeUS()
            Case "}t" : ÜW = "staat" : x = 3 : FES()
            Case "}#" : ÜW = "stich" : x = 3 ' fehlte bei stichwort
            Case "'s" : ÜW = Zwei.value : x = 3
            Case "'+" : ÜW = "+" : x = 3

            Case "'-" : ÜW = "-" : x = 3
            Case "'*" : ÜW = "*" : x = 3
            ' Unlike the other apostrophe codes, "'~" does not echo its second character but gives
            ' "ß", and it also calls FeUS.
            Case "'~" : ÜW = "ß" : x = 3 : FeUS()

            ' Codes starting with a comma expand to common words and stems, e.g. ",u" to "und";
            ' several of them also call helpers.
            Case ",a" : ÜW = "aber" : x = 3
            Case ",b" : ÜW = "bei" : x = 3
            Case ",d" : ÜW = "dürf" : x = 3
            Case ",e" : ÜW = "setz" : x = 3 : Fet() : FeUS()
            Case ",f" : ÜW = "für" : x = 3 ' nichts kv
            Case ",g" : ÜW = "gegen" : x = 3
            Case ",h" : ÜW = "hab" : x = 3
            Case ",i" : ÜW = "sitz" : x = 3 : FeUS()
            Case ",k" : ÜW = "könn" : x = 3
            Case ",l" : ÜW = "lass" : x = 3 : FeUS()
            Case ",m" : ÜW = "müss" : x = 3
            Case ",n" : ÜW = "nicht" : x = 3
            Case ",o" : ÜW = "woll" : x = 3
            Case ",p" : ÜW = "so" : x = 3
            Case ",q" : ÜW = "voll" : x = 3
            ' This case calls four helpers, Fet, FeUS, FeC and FES, in that order after ÜW is set.
            Case ",r" : ÜW = "fahr" : x = 3 : Fet() : FeUS() : FeC() : FES()
            Case ",s" : ÜW = "soll" : x = 3
            Case ",t" : ÜW = "mit" : x = 3
            Case ",u" : ÜW = "und" : x = 3
            Case ",v" : ÜW = "von" : x = 3
            Case ",w" : ÜW = "werd" : x = 3
            Case ",x" : ÜW = "immer" : x = 3
            Case ",y" : ÜW = "stell" : x = 3 : FeU() : FES()
            Case ",z" : ÜW = "zu" : x = 3
            Case ",1" : ÜW = "auf" : x = 3
            Case ",2" : ÜW = "wie" : x = 3
            Case ",3" : ÜW = "weis" : x = 3 : FeUS() : FeHS() : FeH()
            Case ",4" : ÜW = "durch" : x = 3
            Case ",5" : ÜW = "schrieb" : x = 3
            Case ",6" : ÜW = "einander" : x = 3
            Case ",7" : ÜW = "ander" : x = 3
            Case ",8" : ÜW = "über" : x = 3
            Case ",9" : ÜW = "mög" : x = 3 : FeC() : FES()
            Case ",0" : ÜW = "spiel" : x = 3
            Case ",#" : ÜW = "richt" : x = 3 : FES() : FeUS()
            Case ",/" : ÜW = "unter" : x = 3
            Case ",*" : ÜW = "interess" : x = 3 : FeC() : FES()

            Case ",)" : ÜW = "war" : x = 3
            Case ",{" : ÜW = "dem" : x = 3
            Case ",}" : ÜW = "stand" : x = 3 : FES()
            Case ",~" : ÜW = "sprech" : x = 3
            Case ",|" : ÜW = "brauch" : x = 3 : FES()
            Case ",&" : ÜW = "gewesen" : x = 3

            ' Codes starting with "!" often give the umlaut form of a comma code: ",l" "lass"
            ' against "!l" "läss", and ",r" "fahr" against "!r" "fähr". ",d" and "!d" both give
            ' "dürf", but only "!d" calls FeX.
            Case "!d" : ÜW = "dürf" : x = 3 : FeX()
            Case "!h" : ÜW = "häb" : x = 3
            Case "!i" : ÜW = "ismus" : x = 3
            Case "!l" : ÜW = "läss" : x = 3
            Case "!n" : ÜW = "ation" : x = 3
            Case "!q" : ÜW = "völl" : x = 3
            Case "!r" : ÜW = "fähr" : x = 3
            Case "!v" : ÜW = "ativ" : x = 3
            Case "!@" : ÜW = "ität" : x = 3 : FES()
            Case "!}" : ÜW = "ständ" : x = 3 : FeX()
            Case """+" : ÜW = "+" : x = 3
            Case "!7" : ÜW = "änder" : x = 3 : FeUS()
            ' This is the last table entry. A code that passes End Select unmatched sets nothing,
            ' so ÜW and x keep whatever they held before the call.
            Case "!," : ÜW = "/" : x = 3

        End Select

    End Sub




End Module
