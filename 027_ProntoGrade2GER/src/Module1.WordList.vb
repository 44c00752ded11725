' Looks up the word held in the module variable `a` in a fixed table and, on a hit, either leaves
' it unchanged or rewrites it into a shorter replacement string, in some cases also setting
' `fertig`. The routine takes no arguments and returns nothing, so the caller must put the word in
' `a` before calling and read `a` and `fertig` afterwards. Select Case stops at the first Case
' that matches, so a word listed more than once is handled by its earliest listing. A word found
' in no Case leaves both `a` and `fertig` as they were.
Imports Pronto
Partial Module Module1
    Private Sub worte()

        Select Case a
            ' These groups only set `fertig` to 1 and never touch `a`, so the caller gets the word
            ' back unchanged along with that flag value.
            Case "$c", "k8rbismus"
                fertig = 1
            Case "aktie", "amadeus", "ard", "beere", "boie", "beach", "bistro"
                fertig = 1
            Case "dalag", "el", "dragee", "dragees", "ge'ysir"
                fertig = 1
            Case "feeling", "f8rze", "nanu", "taiga", "tralala"
                fertig = 1
            Case "mal", "geh", "e'x", "e'xil", "e'xit", "mm", "pro"
                fertig = 1
            Case "seel", "zug", "zuse", "ma'ximal", "fragil", "rain"
                fertig = 1
            Case "'yvonne", "llo'yd", "dezimal", "lasagne", "sago"
                fertig = 1
            Case "amphibie"
                fertig = 1
            ' Truncating groups begin here: `a` is cut to a fixed-length prefix and `fertig` gets
            ' the number tied to the group. For example, "hauste" becomes "h" with `fertig` = 21.
            Case "hauste", "hausten", "nichte", "vera", "verb", "verben", "verdi", "verena", "veronika", "ver-", "vers", "verse", "versen"
                a = Left(a, 1)
                fertig = 21
            Case "dung", "danko", "haust", "handl", "g@sten", "rachen", "warten", "weiden", "wenden"
                a = Left(a, 1)
                fertig = 21
            Case "doch", "komm"
                a = Left(a, 1)
                fertig = 31
            Case "also", "allem", "allen", "alles", "beim", "das", "denn", "e'xems", "e'xeme", "e'xem", "e'xemen", "man", "sehr", "sie", "sind", "und", "was", "wirst"
                a = Left(a, 1)
                fertig = 40
            Case "kann", "kannst", "l@~t", "oder", "jedoch"
                a = Left(a, 1)
                fertig = 51
            Case "julie", "abgaben", "brailler", "d@nemark", "f8rze", "f8rzen", "hilfst"
                ' Left with length 4 keeps four characters, so "julie" becomes "juli" and
                ' "d@nemark" becomes "d@ne", each with `fertig` = 51.
                a = Left(a, 4)
                fertig = 51
            Case "zuber", "tagein", "ruhen", "brecht", "abhaust", "baden", "bader", "bades", "emsen", "g@nsen"
                ' Here three characters are kept, so "zuber" becomes "zub" with `fertig` = 41.
                a = Left(a, 3)
                fertig = 41
            Case "willi", "pferden", "speisen", "m9cht", "tunichtgut", "ehen", "eher"
                ' Here two characters are kept, so "willi" becomes "wi" with `fertig` = 31.
                a = Left(a, 2)
                fertig = 31
            Case "angeht", "angel", "angele", "angela", "angelika", "anger"
                ' Every member of this group gets the same fixed string, whichever word matched.
                ' Any of the "angel" forms becomes "+g".
                a = "+g"
                fertig = 41
            Case "auschwitz", "aus", "auster", "autoren"
                a = "1"
                fertig = 31
            Case "achte", "achteten", "achtete", "achtet", "achten"
                a = "a4"
                fertig = 41
            Case "ente", "enten", "enter", "entlein", "entertaste", "entertainer"
                a = "c"
                fertig = 31
            Case "diese", "diesem", "diesen", "dieses"
                a = "0"
                fertig = 51
            Case "sooft", "sowas", "soviel", "sobald", "soso", "sodass", "sogleich", "sodann", "soeben", "sofern", "sogar", "somit", "soweit", "sowie", "sowohl", "sozusagen"
                a = ",p"
                fertig = 30
            Case "unter", "untere", "unterem", "unteren", "unterer", "unteres", "unterst", "unterste", "unterstem", "untersten", "unterster", "unterstes"
                a = ",/"
                fertig = 61
            Case "volle", "vollen", "voller", "volles"
                a = ",q"
                fertig = 51
            Case "eingabe", "eingaben"
                ' Mid(a, 4, 3) takes characters 4 to 6, which are "gab" in both words. As a result
                ' "eingabe" and "eingaben" both become "6gab", with `fertig` = 71.
                a = "6" + Mid(a, 4, 3)
                fertig = 71
            Case "gmbh"
                ' From here on, most cases replace `a` without assigning `fertig`. In those cases
                ' `fertig` keeps whatever value it held before the call.
                a = "$gmb$h"
            Case "stgb"
                a = "$st>gb"
            Case "$'q", "$'x", "$'y"
                ' Right(a, 1) keeps only the last letter, so "$'q" becomes "$q".
                a = "$" & Right(a, 1)
            Case "alldem"
                a = "aq,{"
            Case "alledem"
                a = "ae,{"
            Case "allhier"
                a = "aqhr"
            Case "ausl9ser"
                a = "|l9s7"
            Case "dasselbe"
                a = Left(a, 4) + "ybe"
            Case "einssein"
                a = "6ss6"
            Case "ebendasselbe"
                a = "ebcdassybe"
            Case "massachussets", "massachussetts"
                ' Mid(a, 11) keeps the ending from character 11 on, so either spelling keeps its
                ' own tail. "massachussets" becomes "maáa4uáets" and "massachussetts" becomes
                ' "maáa4uáetts".
                a = "maáa4uá" + Mid(a, 11)
            Case "moden"
                a = "modc"
            Case "modenschau"
                a = "modc51"
            Case "kastanie"
                a = "ka}+ie"
            Case "gerung"
                a = "g7u"
            Case "esskastanie"
                a = "eáka}+ie"
            Case "hausse"
                a = "h1áe"
            Case "modemacher"
                ' Left(a, 5) keeps "modem", so the result is "modem<7".
                a = Left(a, 5) + "<7"
            Case "modemachern"
                a = Left(a, 5) + "<7n"
            Case "modemagazin"
                ' Left(a, 9) keeps "modemagaz", so the result is "modemagaz*".
                a = Left(a, 9) + "*"
            Case "modemanager"
                a = Left(a, 5) + "+ag7"
            Case "suffragette"
                a = "suffra&t("
            Case "trag9die"
                ' Mid(a, 4) is "g9die", so "trag9die" becomes "tg9die".
                a = "t" + Mid(a, 4)
            Case "abzugleiten"
                a = "ab,zgl3tc"
            Case "allesamt"
                a = "a" + Mid(a, 4)
            Case "aussagesatz"
                a = "|sgesz"
            Case "aussagesatzes"
                a = "|sgesz%"
            Case "dem"
                a = "{"
            Case "ist"
                a = "}"
            Case "da~"
                a = "~"
            Case "die"
                a = "0"
            Case "aussages@tze"
                a = "|sge!sze"
            Case "aussages@tzen"
                a = "|sge!szc"
            Case "arekanuss"
                a = ")ekanuá"
            Case "austria"
                ' Mid(a, 5) is "ria", so the result is "1}ria".
                a = "1}" + Mid(a, 5)
            Case "hat", "dir", "mir", "nur", "sondern", "vielleicht", "vom", "wir", "wird", "zur", "zum"
                ' The first and last letters are joined. For example, "hat" becomes "ht",
                ' "sondern" becomes "sn" and "vielleicht" becomes "vt".
                a = Left(a, 1) + Right(a, 1)
            Case "gentleman", "gentlemen"
                a = "gc" + Mid(a, 4)
            Case "unterstes"
                a = "ü/}%"
            Case "blumensamen"
                a = "blumcsamc"
            Case "grassamen"
                ' Left(a, 7) keeps "grassam", so the result is "grassamc".
                a = Left(a, 7) + "c"
            Case "getreidesamen"
                a = "&tr3desamc"
            Case "kehricht"
                a = "k=r#t"
            Case "intarsie"
                a = "*t)sie"
            Case "formal"
                a = "f?" + Mid(a, 4)
            Case "verm9chte", "verm9chtet"
                ' Mid(a, 9) keeps the inflection ending. "verm9chte" becomes "-4e" and
                ' "verm9chtet" becomes "-4et".
                a = "-4" + Mid(a, 9)
            Case "nirgends", "nirgendwo"
                ' Mid(a, 8) is "s" for "nirgends" and "wo" for "nirgendwo". This gives "nirgcds"
                ' and "nirgcdwo".
                a = "nirgcd" + Mid(a, 8)
            Case "jetztzeit"
                a = ",jzt"
            Case "nicht"
                a = "n"
            Case "absondern"
                ' "abs" plus "n" gives "absn".
                a = Left(a, 3) + "n"
            Case "aussondern"
                a = "|sn"
            Case "nasenst8bern", "nasenst8bers"
                ' The final letter is appended, so "nasenst8bern" becomes "nasc}8b7n".
                a = "nasc}8b7" + Right(a, 1)
            Case "nasenst8ber"
                a = "nasc}8b7"
            Case "schaftstiefel"
                a = "5aft}0fy"
            Case "stiefelschaft"
                a = "}0fy5aft"
            Case "schaftstiefels", "schaftstiefeln"
                a = "5aft}0fy" + Right(a, 1)
            Case "au'~erdem"
                a = "1'~7,{"
            Case "nisse"
                a = "niáe"
            Case "gemusst"
                a = "&mát"
            Case "bering"
                a = "b7*g"
            Case "aufhatten"
                a = ",1hc"
            Case "habenichts", "habenichtse"
                ' Mid(a, 10) is "s" or "se". This yields ",hens" for "habenichts" and ",hense" for
                ' "habenichtse".
                a = ",hen" + Mid(a, 10)
            Case "immersion"
                a = "ix7sj"
            Case "langobarde"
                a = "l+gob)de"
            Case "langobarden"
                a = "l+gob)dc"
            Case "wiesenrain"
                a = "w0scrain"
            Case "hattrick"
                a = "hattri$"
            Case "beringstra~e"
                a = "b7*g}ra'~e"
            Case "matth@us"
                ' Only `fertig` is set here, so "matth@us" comes back unchanged.
                fertig = 1
            Case "dennschon"
                a = "dn5on"
            Case "teint"
                a = "t3nt"
            Case "anhat"
                a = "+ht"
            Case "arbeitsam"
                a = ")bá"
            Case "der"
                ' Only the last letter is kept, so "der" becomes "r".
                a = Right(a, 1)
            Case "aber", "jetzt", "l@sst"
                a = Left(a, 1)
            Case "allenfalls"
                a = "acf"
            Case "dazubleiben"
                a = "da,zbbc"
            Case "dazustehen"
                a = "da,z}=c"
            Case "beize"
                a = "b3ze"
            Case "beizen"
                a = "b3zc"
            Case "bist"
                a = "b}"
            Case "damit", "dadurch", "zun@chst"
                ' The first and third letters are joined. For example, "damit" becomes "dm",
                ' "dadurch" becomes "dd" and "zun@chst" becomes "zn".
                a = Left(a, 1) + Mid(a, 3, 1)
            Case "etwas"
                a = "tw"
            Case "angelangt"
                a = "+&lgt"
            Case "verbleicht"
                a = "-bl34t"
            Case "w8rd"
                a = "w8rd"
                fertig = 1
            Case "stella"
                a = "}eqa"
            Case "ihnen"
                a = "ihc"
            Case "indem"
                a = "*,{"
            Case "cafes"
                ' Left(a, 3) is "caf", so "cafes" becomes "'caf%".
                a = "'" + Left(a, 3) + "%"
            Case "cremen"
                a = "'cr{c"
            Case "amalie"
                ' "am" plus ":ie" gives "am:ie".
                a = Left(a, 2) + ":ie"
            Case "daneman"
                a = "d+eman"
            Case "eugenie"
                a = "2gcie"
            Case "geh@uses"
                a = "&h|s%"
            Case "apfelgeh@uses"
                a = "apfy&h|s%"
            Case "ger@ten"
                a = "&r@tc"
            Case "geradeheraus"
                ' Mid(a, 3, 5) takes characters 3 to 7, here "radeh". The result is "&radeh71s".
                ' In the next case the same slice of "geradeso" is "rades", which gives
                ' "&rades,p".
                a = "&" + Mid(a, 3, 5) + "71s"
            Case "geradeso"
                a = "&" + Mid(a, 3, 5) + ",p"
            Case "schlimmstenfalls"
                a = "5lix}cf"
            Case "demgegen8ber"
                a = ",{g8"
            Case "desselben"
                a = "d%sybc"
            Case "diagnosen"
                ' Left(a, 7) is "diagnos", so the result is "diagnosc".
                a = Left(a, 7) + "c"
            Case "kapernaum"
                ' Mid(a, 6) is "naum", so the result is "kap7naum".
                a = "kap7" + Mid(a, 6)
            Case "ernten"
                a = "7ntc"
            Case "energien"
                a = "c7gic"
            Case "knigge"
                a = "kn>&"
            Case "so"
                a = "p"
            Case "ebensosehr"
                a = "eosr"
            Case "als"
                a = "3"
            Case "an"
                a = "+"
            Case "andernfalls"
                a = ",7nf"
            Case "anderenfalls"
                a = ",7cf"
            Case "allzusehr"
                a = "aq,zsr"
            Case "dazumal"
                a = "da,zm"
            Case "auch"
                a = "|"
            Case "dennoch"
                a = "dcn4"
            Case "des"
                a = "."
            Case "ebenfalls"
                a = "ebcf"
            Case "gleichfalls"
                a = "g4f"
            Case "bestenfalls"
                a = ";}cf"
            Case "bestie"
                a = ";}ie"
            Case "ihm"
                a = "("
            Case "ihn"
                a = "ih"
            Case "im"
                a = "-"
            Case "immer"
                a = "x"
            Case "insoweit"
                a = "*,pwt"
            Case "insofern"
                a = "*,pf7n"
            Case "jedenfalls"
                a = "jdcf"
            Case "jemals"
                ' "jem" plus "s" gives "jems".
                a = Left(a, 3) + "s"
            Case "keinesfalls"
                a = "k6%f"
            Case "mehr"
                a = "="
            Case "nachdem", "8berhaupt"
                ' Character 1 is joined to character 5. This gives "nd" for "nachdem" and "8h" for
                ' "8berhaupt".
                a = Left(a, 1) + Mid(a, 5, 1)
            Case "notfalls"
                ' Only the first four characters are kept, so "notfalls" becomes "notf".
                a = Left(a, 4)
            Case "reistopf"
                ' Mid(a, 4) is "stopf", so the result is "r3stopf".
                a = "r3" + Mid(a, 4)
            Case "reklamen"
                ' Left(a, 5) is "rekla", so the result is "reklac".
                a = Left(a, 5) + "c"
            Case "schon"
                a = "5"
            Case "sich"
                a = "c"
            Case "sowieso"
                a = "p,2,p"
            Case "geh@usen"
                a = "&h|sc"
            Case "wieso"
                a = "2,p"
            Case "woanders"
                a = "wo,7s"

        End Select
    End Sub

End Module
