' Turns one abbreviated token held in the shared variable wort into its written-out form and
' leaves the result in the shared variable ÜW. An external word list named by Liste is searched
' first, and a matching line ends the routine at once. Next, tokens whose second character is a
' dot get three fixed substitutions and are returned without reaching the table. Last, a large
' Select Case maps exact tokens either to full words or back to themselves. All input and output
' passes through module-level fields, so wort has to be set before Worte runs, and a token matched
' nowhere leaves ÜW unassigned.
Partial Module bks2txt_bas

    ''' <summary>
    ''' Order decides priority: a word-list hit wins over the dot rule and over every built-in table
    ''' entry, and the dot rule wins over the table.
    ''' </summary>
    Private Sub Worte()
        '-------------------------------------------------------------
        'Ausdrücke, die in der Textdatei stehen können!
        '-------------------------------------------------------------

        '-------------------------------------------------------------
        'Fall 8: Es gibt eine Wörterliste
        '-------------------------------------------------------------
        If KurzschriftDHelper.Dir(Liste) <> "" Then
            'Länge der Kurzschrift feststellen
            WLen = Len(wort) + 1
            ' WLen, set just above, is the token length plus one, so that the prefix compared
            ' below includes the separating space; the file number from FreeFile is kept in the
            ' shared DatLst for the read loop.
            DatLst = KurzschriftDHelper.FreeFile()
            KurzschriftDHelper.FileOpen(DatLst, Liste, KurzschriftDHelper.OpenMode.Input)

            ' Lines are read in file order and the first matching line wins, so a later duplicate
            ' entry for the same token never takes effect.
            Do Until KurzschriftDHelper.EOF(DatLst)
                LSTWort = KurzschriftDHelper.LineInput(DatLst)
                ' A line matches only when it starts with the token followed by a space. With wort
                ' = "abc", WLen = 4, the line "abc xyz" matches, while "abcd xyz" and a bare "abc"
                ' with nothing after it do not.
                If Left(LSTWort, WLen) = wort & " " Then
                    'wort Gefunden
                    tf = InStr(LSTWort, " ")
                    ' tf is the first space in the line. For "abc xyz" it is 4, so Mid from
                    ' position 5 gives ÜW = "xyz". If wort itself held a space, that earlier space
                    ' would be found instead and the rest of the token would become part of ÜW.
                    If tf <> 0 Then
                        ÜW = Mid(LSTWort, tf + 1)
                        ' The file is closed before the early exit; leaving without this would
                        ' keep the file number open after Worte returns.
                        KurzschriftDHelper.FileClose(DatLst)
                        Exit Sub
                    End If
                End If
            Loop
            ' Reached after the whole list has been read with no match, so the lookup continues
            ' with the dot rule and then the table.
            KurzschriftDHelper.FileClose(DatLst)
        End If

        'Internetadressen,EMail-Adressen und Pfadnamen wiederherstellen!
        If Mid(wort, 2, 1) = "." Then
            'Ü.dwörter ersetzen
            wort = KurzschriftDHelper.ProntoRe_place(wort, ".qf.", ".prof.")
            ' This runs only when the token's second character is a dot; a one-character token
            ' yields an empty Mid and skips it. The three ProntoRe_place calls run in this fixed
            ' order, and their result is returned directly as ÜW without passing through the
            ' Select Case.
            wort = KurzschriftDHelper.ProntoRe_place(wort, ".4r.", ".chr.")
            wort = KurzschriftDHelper.ProntoRe_place(wort, ".'8.", ".ü.")
            ÜW = wort : Exit Sub
        End If

        ' Each Case compares the whole token, so a single-character key such as "a" matches only
        ' when wort is exactly that character. The first matching Case is the only one that runs.
        Select Case wort

        ' The entries from here through the "z" group map a token to itself, so these tokens get a
        ' defined ÜW instead of falling through to Case Else.
        Case "alu", "anm", "asu" : ÜW = wort

        Case "baku", "bantu", "basf", "bijou", "bzw" : ÜW = wort

        Case "cdu", "csu" : ÜW = wort
        Case "dirk", "du" : ÜW = wort
        Case "eagle" : ÜW = wort
        Case "filou" : ÜW = wort

        Case "gdb", "ggf", "ggfl", "ggmbh" : ÜW = wort

        Case "hbl", "hlu", "hh", "hrg", "hrk", "hrsg.", "hwk", "htm", "html" : ÜW = wort
        Case "ibm", "igor" : ÜW = wort
        Case "jgg", "jwg" : ÜW = wort
        Case "kfg", "kfz", "kkh", "kmh", "kmk", "kruse" : ÜW = wort
        Case "latz", "lbv", "lh", "lzh" : ÜW = wort
        Case "nanu" : ÜW = wort
        Case "olg", "olga", "oslo" : ÜW = wort
        Case "pgdn", "pgup", "phdr", "ph.d", "ph.d.", "ph.dr.", "pilatus", "pkv", "pkw", "pkws" : ÜW = wort
        Case "rgb", "rtf", "rufus", "rwth" : ÜW = wort
        Case "sgb", "sgg" : ÜW = wort
        Case "tabu", "tnt" : ÜW = wort
        Case "usw" : ÜW = wort
        Case "vbdos", "vb-dos", "vdk", "vgh", "vwgo", "vwvfg" : ÜW = wort
        Case "wbh", "who", "wodu", "wvl" : ÜW = wort
        Case "zwar", "zwo" : ÜW = wort

        ' From here on, single letters, digits and symbol sequences expand to full words. Several
        ' tokens share a stem with different endings, as in the "y", "9" and ";" groups.
        Case "a" : ÜW = "aber"
        Case "aq,z", "aqzu" : ÜW = "allzu"
        Case "absn" : ÜW = "absondern"
        Case "abspe" : ÜW = "abSPRACHE"
        Case "abspC" : ÜW = "abSPRACHEN"
        Case "ac" : ÜW = "allen"
        Case "acf" : ÜW = "allenfalls"
        Case "ae" : ÜW = "alle"
        Case "aesamt" : ÜW = "allesamt"
        Case "ae,{" : ÜW = "alledem"
        Case "aff>k" : ÜW = "affigkeit"
        Case "ahnrr" : ÜW = "ahnherr"
        Case "ao" : ÜW = "also"
        Case "aq,zm" : ÜW = "allzumal"
        Case "aq,zsr" : ÜW = "allzusehr"
        ' This result comes from vier.value rather than from a literal, as does the "from" entry
        ' further down.
        Case "atze" : ÜW = vier.value
        Case "a4tm" : ÜW = "achtmal"
        Case "a{" : ÜW = "allem"

        Case "b" : ÜW = "bei"
        Case "ba'yr2th" : ÜW = "bayreuth"
        Case "blc" : ÜW = "blinden"
        Case "ble" : ÜW = "blinde"
        Case "blekuh" : ÜW = "blindekuh"
        ' The result keeps its own internal capitals, and AnfangGroß is set to 0 right after ÜW.
        ' The GHz, gGmbH, KHz, MHz, SightCity, StGB, StVG, StVO, VzFB and WordStar entries follow
        ' the same pattern.
        Case "bli$st>a"
            ÜW = "BliStA"
            AnfangGroß = 0
        Case "bl7" : ÜW = "blinder"
        Case "bl*kc" : ÜW = "blinken"
        Case "bl%" : ÜW = "blindes"
        Case "bl{" : ÜW = "blindem"
        Case "bm" : ÜW = "beim"
        Case "b}" : ÜW = "bist"
        ' "bantu" is also listed earlier as mapping to itself, so both the contracted and the full
        ' form give the same ÜW.
        Case "b+tu" : ÜW = "bantu"

        Case "c" : ÜW = "sich"

        Case "d" : ÜW = "das"
        Case "dams" : ÜW = "damals"
        Case "da,zm" : ÜW = "dazumal"
        Case "dd" : ÜW = "dadurch"
        Case "df" : ÜW = "dafür"
        Case "djak)ta" : ÜW = "djakarta"
        Case "dm" : ÜW = "damit"
        Case "dn" : ÜW = "denn"
        Case "dr" : ÜW = "dir"
        Case "drittcm" : ÜW = "drittenmal"
        Case "drit(m" : ÜW = "drittemal"
        Case "dr3m" : ÜW = "dreimal"
        Case "dz" : ÜW = "dazu"
        Case "d1" : ÜW = "darauf"
        Case "d1bc" : ÜW = "dauben"
        Case "d1be" : ÜW = "daube"
        Case "d1hin", "d1h*" : ÜW = "daraufhin"
        Case "d1phin", "d1ph*" : ÜW = "dauphin"
        Case "d4" : ÜW = "doch"
        Case "d8nu" : ÜW = "dünung"

        Case "e" : ÜW = "den"
        ' Two spellings lead to the same result, so either form of the token yields "earth".
        Case "earth", "e)th" : ÜW = "earth"
        Case "ec" : ÜW = "denen"
        Case "ew>7" : ÜW = "ewiger"
        Case "ebcf" : ÜW = "ebenfalls"
        Case "ehems" : ÜW = "ehemals"
        Case "yisabeth" : ÜW = "elisabeth"
        Case "eosr" : ÜW = "ebensosehr"
        Case "eow>" : ÜW = "ebensowenig"

        Case "f" : ÜW = "für"
        Case "from" : ÜW = vier.value
        Case "f8nfm" : ÜW = "fünfmal"

        Case "g" : ÜW = "gegen"
        Case "G$HZ"
            ÜW = "GHz"
            AnfangGroß = 0
        Case "g$gmb>h"
            ÜW = "gGmbH"
            AnfangGroß = 0
        Case "g4f" : ÜW = "gleichfalls"
        Case "g8(" : ÜW = "güte"

        Case "h" : ÜW = "hatt"
        Case "hc" : ÜW = "hatten"
        Case "he" : ÜW = "hatte"
        Case "he}" : ÜW = "hattest"
        Case "h*,z" : ÜW = "hinzu"
        Case "hr,z" : ÜW = "hierzu"
        Case "ht" : ÜW = "hat"
        Case "h}" : ÜW = "hast"

        Case "i" : ÜW = "ihr"
        Case "ic" : ÜW = "ihren"
        Case "ie" : ÜW = "ihre"
        Case "igtw" : ÜW = "irgendetwas"
        Case "igyc" : ÜW = "irgendwelchen"
        Case "igye" : ÜW = "irgendwelche"
        Case "igy7" : ÜW = "irgendwelcher"
        Case "igy%" : ÜW = "irgendwelches"
        Case "ih" : ÜW = "ihn"
        Case "ihc" : ÜW = "ihnen"
        Case "i7" : ÜW = "ihrer"
        Case "i%" : ÜW = "ihres"
        Case "i{" : ÜW = "ihrem"

        Case "j" : ÜW = "jetzt"
        Case "jdcf" : ÜW = "jedenfalls"
        Case "jems" : ÜW = "jemals"
        ' The result is "jes" plus everything from the third character on. For example, "j%u"
        ' gives "jesu", "j%us" gives "jesus" and "j%um" gives "jesum".
        Case "j%u", "j%us", "j%um"
            ÜW = "jes" & Mid(wort, 3)

        Case "k" : ÜW = "kann"
        Case "kr9sus" : ÜW = "krösus"
        Case "k}" : ÜW = "kannst"
        Case "k(}" : ÜW = "konntest"
        Case "K$HZ"
            ÜW = "KHz"
            AnfangGroß = 0

        Case "l" : ÜW = "lässt"

        Case "m" : ÜW = "man"
        ' Both "mp3" and "MP3" are listed, so the token stays unchanged in either spelling.
        Case "malibu", "mbh", "mde", "mdk", "mhs", "mks", "mm", "mp3", "MP3", "mpg", "mus", "muse"
            ÜW = wort
        Case "mehrhc" : ÜW = "mehrheiten"
        Case "mehrms" : ÜW = "mehrmals"
        Case "m*im" : ÜW = "minimal"
        Case "mr" : ÜW = "mir"
        ' "malibu" is already listed above as mapping to itself, so this contracted form ends up
        ' with the same result.
        Case "m:ibu" : ÜW = "malibu"
        Case "M$HZ"
            ÜW = "MHz"
            AnfangGroß = 0

        Case "n" : ÜW = "nicht"
        Case "nd" : ÜW = "nachdem"
        Case "notf" : ÜW = "notfalls"
        Case "nr" : ÜW = "nur"
        Case "ns" : ÜW = "nichts"
        Case "num7us" : ÜW = "numerus"
        Case "nwk" : ÜW = "notwendigkeit"
        Case "n4ms" : ÜW = "nochmals"
        Case "n0ms" : ÜW = "niemals"
        Case "n2h" : ÜW = "neuheit"
        Case "n2hc" : ÜW = "neuheiten"
        Case "n2nm" : ÜW = "neunmal"
        Case "n2_" : ÜW = "neulich"

        Case "o" : ÜW = "oder"
        Case "oc" : ÜW = "worden"

        Case "p" : ÜW = "so"
        ' The result appends "al" to the token, so "paarm" becomes "paarmal"; "paarm>e" has its
        ' own entry just below.
        Case "paarm" : ÜW = wort & "al"
        Case "paarm>e" : ÜW = "paarmalige"
        Case "pa~us" : ÜW = "passus"
        Case "p1lus" : ÜW = "paulus"
        Case "p7u" : ÜW = "peru"
        Case "p'n" : ÜW = "so'n"
        Case "p,2,p" : ÜW = "sowieso"

        Case "q" : ÜW = "voll"
        Case "qc" : ÜW = "vollen"
        Case "qe" : ÜW = "volle"
        Case "qnto" : ÜW = "pronto"
        Case "q7" : ÜW = "voller"
        Case "q{" : ÜW = "vollem"
        Case "q%" : ÜW = "volles"

        Case "r" : ÜW = "der"
        Case "rr" : ÜW = "herr"
        Case "r$w" : ÜW = "rückwärts"

        Case "s" : ÜW = "sie"
        Case "se4sm" : ÜW = "sechsmal"
        Case "sd" : ÜW = "sind"
        Case "sight$city"
            ÜW = "SightCity"
            AnfangGroß = 0
        Case "sn" : ÜW = "sondern"
        Case "spe" : ÜW = "sprache"
        Case "sr" : ÜW = "sehr"
        Case "st>gb"
            ÜW = "StGB"
            AnfangGroß = 0
        Case "st>vg"
            ÜW = "StVG"
            AnfangGroß = 0
        Case "st>vo"
            ÜW = "StVO"
            AnfangGroß = 0
        Case "s0bcm" : ÜW = "siebenmal"

        Case "t" : ÜW = "mit"
        Case "tg" : ÜW = "trag"
        Case "tw" : ÜW = "etwas"

        Case "u" : ÜW = "und"
        Case "uc" : ÜW = "wurden"
        Case "ue" : ÜW = "wurde"
        Case "uet" : ÜW = "wurdet"
        Case "ue}" : ÜW = "wurdest"
        Case "u!,o" : ÜW = "und/oder"

        Case "v" : ÜW = "von"
        Case "vm" : ÜW = "vom"
        ' "vn" gives the same result as the single letter "v".
        Case "vn" : ÜW = "von"
        Case "VORms" : ÜW = "vormals"
        Case "VORnh76" : ÜW = "vornherein"
        Case "VORw" : ÜW = "vorwärts"
        Case "vt" : ÜW = "vielleicht"
        Case "vz>fb"
            ÜW = "VzFB"
            AnfangGroß = 0
        Case "v0rm" : ÜW = "viermal"

        Case "w" : ÜW = "was"
        Case "wd" : ÜW = "wird"
        Case "wn" : ÜW = "wenn"
        Case "wng4" : ÜW = "wenngleich"
        Case "wns" : ÜW = "wenns"
        Case "wn5on" : ÜW = "wennschon"
        Case "word$star"
            ÜW = "WordStar"
            AnfangGroß = 0
        Case "wo,z" : ÜW = "wozu"
        Case "wr" : ÜW = "wir"
        Case "w7fq" : ÜW = "werfall"
        Case "w>ht" : ÜW = "wight"
        Case "w>wam" : ÜW = "wigwam"
        Case "w}" : ÜW = "wirst"
        Case "w#" : ÜW = "wich"

        Case "x" : ÜW = "immer"

        Case "y" : ÜW = "welch"
        Case "yc" : ÜW = "welchen"
        Case "y{" : ÜW = "welchem"
        Case "ye" : ÜW = "welche"
        Case "yfm" : ÜW = "elfmal"
        Case "y7" : ÜW = "welcher"
        Case "y%" : ÜW = "welches"

        Case "z" : ÜW = "zu"
        Case "zm" : ÜW = "zum"
        Case "zn" : ÜW = "zunächst"
        Case "zr" : ÜW = "zur"
        Case "zwo(" : ÜW = "zwote"
        Case "zw3m" : ÜW = "zweimal"
        Case "zw9lfm" : ÜW = "zwölfmal"
        Case "z=nm" : ÜW = "zehnmal"

        Case "1" : ÜW = "auf"
        Case "1t5" : ÜW = "autsch"

        Case "2" : ÜW = "wie"
        Case "2,p" : ÜW = "wieso"

        Case "3" : ÜW = "als"

        Case "4" : ÜW = "durch"
        Case "4c" : ÜW = "möchten"
        Case "4e" : ÜW = "möchte"
        Case "4et" : ÜW = "möchtet"
        Case "4e}" : ÜW = "möchtest"

        Case "5" : ÜW = "schon"

        Case "6" : ÜW = "ein"
        Case "6m" : ÜW = "einmal"
        Case "6m>" : ÜW = "einmalig"
        Case "6w" : ÜW = "einwärts"

        Case "7" : ÜW = "er"
        Case "7blet" : ÜW = "erblindet"
        Case "7bletc" : ÜW = "erblindeten"
        Case "7blet7" : ÜW = "erblindeter"
        Case "7blet%" : ÜW = "erblindetes"
        Case "7ble(" : ÜW = "erblindete"
        Case "7b5" : ÜW = "erbschaft"
        Case "7b5c" : ÜW = "erbschaften"
        Case "7bgt" : ÜW = "erbringt"

        Case "8" : ÜW = "über"
        Case "8c" : ÜW = "würden"
        Case "8e" : ÜW = "würde"
        Case "8et" : ÜW = "würdet"
        Case "8h" : ÜW = "überhaupt"

        Case "9" : ÜW = "sein"
        Case "9c" : ÜW = "seinen"
        Case "9e" : ÜW = "seine"
        Case "9s" : ÜW = "seins"
        Case "9{" : ÜW = "seinem"
        Case "9%" : ÜW = "seines"
        Case "9%g4c" : ÜW = "seinesgleichen"

        Case "0" : ÜW = "die"
        Case "0dm" : ÜW = "wiedermal"

        Case "@c" : ÜW = "hätten"
        Case "@e" : ÜW = "hätte"
        Case "@" : ÜW = "hätt"
        Case "@d" : ÜW = "während"
        Case "@e" : ÜW = "hätte"
        Case "@e}" : ÜW = "hättest"

        Case ";c" : ÜW = "besonderen"
        Case ";e" : ÜW = "besondere"
        Case ";h" : ÜW = "besonderheit"
        Case ";hc" : ÜW = "besonderheiten"
        Case ";s" : ÜW = "besonders"
        Case ";7" : ÜW = "besonderer"
        Case ";%" : ÜW = "besonderes"
        Case ";{" : ÜW = "besonderem"

        ' This entry and "!," further down produce punctuation ("&" and "/") instead of a word.
        Case "!u" : ÜW = "&"

        Case "!)c" : ÜW = "wären"
        Case "!)e" : ÜW = "wäre"
        Case "!)e}" : ÜW = "wärest"

        Case ",ams" : ÜW = "abermals"
        Case ",kc" : ÜW = "können"
        Case ",k(" : ÜW = "könnte"
        Case ",zm" : ÜW = "zumal"
        Case ",1m8pf>k" : ÜW = "aufmüpfigkeit"
        Case ",1w" : ÜW = "aufwärts"
        Case ",7cf" : ÜW = "anderenfalls"

        Case "." : ÜW = "des"
        Case "!," : ÜW = "/"
        Case ",zlt" : ÜW = "zuletzt"
        Case ",zw>" : ÜW = "zuwenig"
        Case ",/d~" : ÜW = "unterdessen"
        Case ";nxh" : ÜW = "benommenheit"
        Case ";}cf" : ÜW = "bestenfalls"

        Case ":" : ÜW = "um"

        Case "-" : ÜW = "im"

        ' The leading apostrophe is part of the key and is dropped from the result.
        Case "'clou" : ÜW = "clou"

        Case "(" : ÜW = "ihm"

        Case ")" : ÜW = "war"
        Case ")e" : ÜW = "ware"
        Case ")c" : ÜW = "waren"
        Case ")}" : ÜW = "warst"

        Case "=" : ÜW = "mehr"

        Case "/" : ÜW = "unter"

        Case "+" : ÜW = "an"
        Case "+bl*kc" : ÜW = "anblinken"
        Case "+he" : ÜW = "anhatte"
        Case "+hc" : ÜW = "anhatten"
        Case "+son}c" : ÜW = "ansonsten"
        Case "+sp" : ÜW = "ansprach"
        Case "+spc" : ÜW = "ansprachen"
        Case "+spe" : ÜW = "ansprache"

        Case "?" : ÜW = "vor"

        Case "*" : ÜW = "in"
        Case "*dividuc" : ÜW = "individuen"
        Case "*d~" : ÜW = "indessen"
        Case "*fged~" : ÜW = "infolgedessen"
        Case "*gb7t" : ÜW = "ingbert"
        Case "*s;e" : ÜW = "insbesondere"

        Case "}" : ÜW = "ist"
        Case "}attd~" : ÜW = "stattdessen"
        Case "}s" : ÜW = "stets"

        Case "{" : ÜW = "dem"

        Case "#" : ÜW = "ich"

        Case "~" : ÜW = "dass"

        Case "|" : ÜW = "auch"
        Case "|fh_c" : ÜW = "ausführlichen"
        Case "|fh_e" : ÜW = "ausführliche"
        Case "|fh_7" : ÜW = "ausführlicher"
        Case "|fh_{" : ÜW = "ausführlichem"
        Case "|fh_%" : ÜW = "ausführliches"
        Case "|gc" : ÜW = "äugen"
        Case "|gl6" : ÜW = "äuglein"
        Case "|&l6"
            ÜW = "äugelein"
            x = 4
        Case "|sn" : ÜW = "aussondern"
        Case "|sp3c" : ÜW = "ausspeien"
        Case "|sp)u" : ÜW = "aussparung"
        Case "|sp)uc" : ÜW = "aussparungen"
        Case "|ssn" : ÜW = "ausbessern"
        Case "|ssu" : ÜW = "ausbesserung"

        Case "@dd~" : ÜW = "währenddessen"
        Case "@t5" : ÜW = "ätsch"

        ' The bare "&" is its own key; tokens that only start with "&", such as "&w", need their
        ' own entries.
        Case "&" : ÜW = "gewesen"
        Case "&rade,z" : ÜW = "geradezu"
        Case "&w" : ÜW = "geworden"

        ' This is the only branch that leaves ÜW unassigned; it sets xx to 1 instead.
        Case Else
            xx = 1

        End Select
    End Sub


End Module
