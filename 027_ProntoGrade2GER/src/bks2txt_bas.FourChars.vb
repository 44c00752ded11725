#Region "Importe"
Imports Pronto
#End Region
Partial Module bks2txt_bas
#Region "graue Silben"
    ''' <summary>
    ''' Looks up the four-character code in vier.value. The result goes to the module-level ÜW and
    ''' x, and in three branches also xx, so a caller must read them right after this call and
    ''' before the next lookup. If nothing matches, ÜW, x and xx keep whatever values they held
    ''' before the call. Drei.value and Zwei.value are read here but never set, so they must already
    ''' be filled for the same input.
    ''' </summary>
    Private Sub vierA()
        'is=ist  tor=Tor  li=Lied  hum=Humus  luft=Luft  beu=Beute etc.
        For iW = 0 To l4.Count - 1 'Welle für größere Wortpakete-Silben vorbereiten
            ' l4 and e4 are parallel lists: a match at index iW takes its text from e4 at that
            ' same index. So e4 needs at least as many entries as l4, in the same order, and must
            ' accept index 0. The first equal entry wins, so a code listed twice in l4 yields the
            ' text paired with its earlier copy.
            If vier.value = l4.Item(iW) Then ' liegt eine größere Silbe vor
                ÜW = CStr(e4.Item(iW)) 'Übersetzung wird hier festgelegt
                ' Every table hit gets x = 5 and none of the FES/FeUS-style calls made in the
                ' Select below. A code that needs x of 3 or 4, or one of those calls, has to be a
                ' Case below rather than an l4 entry.
                x = 5 '5 bedeutet, daß Wort verkleinert und etwas Eigenleben hineingehaucht werden soll
                ' Leaving here skips the Select entirely, so an l4 entry overrides any Case with
                ' the same code.
                Return
            End If
        Next
        ' Select Case runs only the first Case whose list holds the value, so when a code appears
        ' in more than one Case, only the earlier branch ever runs. In this table x = 5 is the
        ' usual value. x = 4 goes with a ÜW that stands for the first three code characters only,
        ' e.g. "f)bc" gives "farb". x = 3 goes with one that stands for the first two only, e.g.
        ' "ctfr" gives "ent".
        Select Case vier.value
            ' These codes are plain letter sequences, so the code itself is the output; e.g.
            ' "atom" gives "atom".
            Case "adap", "adop", "ahmt", "akut", "asep", "asph", "aspi", "asu-", "atom", "atur"
                ÜW = vier.value
                x = 5
            ' This is the only output in capitals among these cases; the other literal codes come
            ' back in lower case.
            Case "akku"
                ÜW = "AKKU"
                x = 5
            ' From here on most Cases pair one code with one fixed string, and the output length
            ' need not match the code length. For example, "abcd" (four characters) gives "abend"
            ' (five), and "b1ml" further down gives an eleven-letter word. In both cases x stays
            ' 5.
            Case "abcd"
                ÜW = "abend"
                x = 5
            ' Codes ending in "us" often come out as a fragment ending in "ungs", as with "abus"
            ' to "abungs" and "ahus" to "ahungs". Each one is its own Case with its own literal,
            ' and no shared rule derives them. A new code of this kind needs a Case of its own.
            Case "abus"
                ÜW = "abungs"
                x = 5
            Case "ahus"
                ÜW = "ahungs"
                x = 5
            Case "aktj"
                ÜW = "aktion"
                x = 5
                ' These extra calls come after ÜW and x are assigned, so they run with this
                ' branch's values already in place; keep them below the assignments when adding
                ' cases.
                FES()
            ' Most branches whose output ends in "ung" follow the assignments with FES(), as
            ' "ahnung", "deutung", "heizung" and "hebung" do here. "inzahlung" further down is one
            ' that does not, so the call is decided case by case rather than by the ending.
            Case "ahnu"
                ÜW = "ahnung"
                x = 5
                FES()
            ' The output is built on Drei.value, so it is only as good as what the caller stored
            ' there for this same input. If Drei.value held "atm", for instance, ÜW would become
            ' "atmig".
            Case "atm>"
                ÜW = Drei.value + "ig"
                x = 5
                ' Only three branches here assign xx ("atm>", "guru" and "5lu~"); every other path
                ' leaves xx unchanged.
                xx = 123
            Case "av+t"
                ÜW = "avant"
                x = 5
            Case "azit"
                ÜW = vier.value
                x = 5
            Case "a~{b"
                ÜW = "assemb"
                x = 5
            ' Every code in this list is returned unchanged with x = 5, just like the "adap"
            ' group, but this group also calls FeUS() afterwards. Moving a code between the two
            ' lists changes only that extra call, not ÜW or x.
            Case "bahr", "bapt", "batz", "beat", "beer", "bibb", "bild", "bims", "birg", "birk", "blum", "blut", "bohr", "boom", "book", "boot", "bron", "bums"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "badc"
                ÜW = "baden"
                x = 5
            Case "blcd"
                ÜW = "blend"
                x = 5
            Case "ble4"
                ÜW = "blech"
                x = 5
            Case "blh:"
                ÜW = "blindhal"
                x = 5
            Case "blo$"
                ÜW = "block"
                x = 5
            Case "bl8m"
                ÜW = "blüm"
                x = 5
            Case "bl9d"
                ÜW = "blöd"
                x = 5
            Case "bl9$"
                ÜW = "blöck"
                x = 5
            Case "bl+k"
                ÜW = "blank"
                x = 5
            Case "bl+4"
                ÜW = "blanch"
                x = 5
            Case "bl*k"
                ÜW = "blink"
                x = 5
            Case "bl|g"
                ÜW = "blindäug"
                x = 5
            Case "bl@s"
                ÜW = "bläs"
                x = 5
            ' "bot5" gives the full word "botschaft", and this branch is one of those that also
            ' run FES(). The other "-schaft" outputs, such as "landschaft" or "eigenschaft", are
            ' spelled out in their own Cases in the same way.
            Case "bot5"
                ÜW = "botschaft"
                x = 5
                FES()
            Case "bo)d"
                ÜW = "board"
                x = 5
            Case "brcn"
                ÜW = "brenn"
                x = 5
                FeUS()
            Case "bru4"
                ÜW = "bruch"
                x = 5
                FES()
            Case "br8$"
                ÜW = "brück"
                x = 5
                FeUS()
            ' ÜW starts with Zwei.value here instead of a literal, so Zwei.value must already hold
            ' the right text for this input. With a Zwei.value of "br", for example, the result is
            ' "brems".
            Case "br{s"
                ÜW = Zwei.value + "ems"
                x = 5
            Case "br|n"
                ÜW = Zwei.value + "äun"
                x = 5
                FeUS()
            Case "burg"
                ÜW = vier.value
                x = 5
            ' Each of the neighbouring codes that start with "b1" carries a complete word of its
            ' own. Nothing is shared or derived between them, so changing one output never affects
            ' the others.
            Case "b1ml"
                ÜW = "baumaterial"
                x = 5
            Case "b1mn"
                ÜW = "baumann"
                x = 5
            Case "b1mt"
                ÜW = "baumittel"
                x = 5
            Case "b1rr"
                ÜW = "bauherr"
                x = 5
            Case "b1sz"
                ÜW = "bausatz"
                x = 5
            Case "b17n"
                ÜW = "bauern"
                x = 5
            Case "b17s"
                ÜW = "bauers"
                x = 5
            Case "b2g~"
                ÜW = "beugsam"
                x = 5
            Case "b34t"
                ÜW = "beicht"
                x = 5
            ' Mid(vier.value, 3) returns everything from the third character on, which for a
            ' four-character code is the last two characters. So "b8nd" gives "bü" + "nd" =
            ' "bünd". A code only fits this list if its last two characters belong unchanged in
            ' the output.
            Case "b8ff", "b8nd", "b8rg", "b8rt"
                ÜW = "bü" + Mid(vier.value, 3)
                x = 5
            Case "b*@r"
                ÜW = "binär"
                x = 5
            Case "b)ks"
                ÜW = "barkeits"
                x = 5
            Case "b)us"
                ÜW = "barungs"
                x = 5
            Case "b@rm"
                ÜW = "bärm"
                x = 5
            ' The hyphen is part of the code and stays in the output, so "csu-" comes back as
            ' "csu-". Other hyphenated codes, such as "kfz-", "pkw-" and "-gdb", are handled the
            ' same way.
            Case "csu-"
                ÜW = vier.value
                x = 5
            Case "cdus"
                ÜW = "endungs"
                x = 5
            Case "cd?p"
                ÜW = "endorp"
                x = 5
            Case "ctfr", "ctf5", "ctf7", "ct5l"
                ÜW = "ent"
                ' All four codes give only "ent" with x = 3: the last two code characters are not
                ' part of ÜW, unlike the usual x = 5 cases.
                x = 3
            Case "csiv"
                ÜW = "ensiv"
                x = 5
            Case "ckus"
                ÜW = "enkungs"
                x = 5
            Case "ctsp"
                ÜW = "ents"
                ' "ents" stands for the first three characters of "ctsp" only, hence x = 4 instead
                ' of 5.
                x = 4
            Case "ct5@"
                ÜW = "entschä"
                x = 5
            Case "'c)b"
                ÜW = "carb"
                x = 5
            ' These thirteen codes are returned as they are, with x = 5 and no helper call. Adding
            ' a code here has the same effect as giving it its own Case with ÜW = vier.value.
            Case "detf", "diop", "diph", "dipt", "disg", "disk", "disl", "disp", "dlrg", "doof", "down", "drop", "duft"
                ÜW = vier.value
                x = 5
            Case "da(v"
                ÜW = "datev"
                x = 5
            Case "dcdc"
                ÜW = "denden"
                x = 5
            ' "dckm" is the only branch in this Select that calls FeMal(). The call runs after ÜW
            ' = "denkm" and x = 5 are already set.
            Case "dckm"
                ÜW = "denkm"
                x = 5
                FeMal()
            Case "de}o"
                ÜW = "desto"
                x = 5
            Case "di@t"
                ÜW = "diät"
                x = 5
            Case "dol4"
                ÜW = "dolch"
                x = 5
            Case "do4t"
                ÜW = "docht"
                x = 5
            Case "dre5"
                ÜW = "dresch"
                x = 5
            Case "dri5"
                ÜW = "drisch"
                x = 5
            Case "dyph"
                ÜW = "delph"
                x = 5
            Case "d2tu"
                ÜW = "deutung"
                x = 5
                FES()
            Case "d5a*"
                ÜW = "dschain"
                x = 5
            Case "d5rr"
                ÜW = "deutschherr"
                x = 5
            Case "d5/k"
                ÜW = "dschunk"
                x = 5
            ' These ten codes share their first two characters and each one keeps its last two, so
            ' "d8pp" gives "dü" + "pp" = "düpp". Codes with the same start whose output does not
            ' follow this pattern, such as "d8by" or "d8nc", each have a separate Case below.
            Case "d8ft", "d8mp", "d8ne", "d8ng", "d8nk", "d8nn", "d8pp", "d8rb", "d8rr", "d8se"
                ÜW = "dü" + Mid(vier.value, 3)
                x = 5
            Case "d8by"
                ÜW = "dübel"
                x = 5
            Case "d8nc"
                ÜW = "dünen"
                x = 5
            Case "d8n&"
                ÜW = "dünge"
                x = 5
            Case "d8n}"
                ÜW = "dünst"
                x = 5
            Case "d8r}"
                ÜW = "dürst"
                x = 5
            Case "d8}7"
                ÜW = "düster"
                x = 5
            Case "d8~y"
                ÜW = "düssel"
                x = 5
            ' For a four-character code, Right(vier.value, 2) picks the same two characters as
            ' Mid(vier.value, 3). So "d9rn" yields "dö" + "rn" = "dörn", and "d9rr" yields "dörr".
            Case "d9rn", "d9rr"
                ÜW = "dö" + Right(vier.value, 2)
                x = 5
            Case "d0n}"
                ÜW = "dienst"
                x = 5
            ' "die" plus the last two code characters: "d0ph" gives "dieph" and "d0tz" gives
            ' "dietz".
            Case "d0ph", "d0tz"
                ÜW = "die" + Mid(vier.value, 3)
                x = 5
            ' Codes that contain an apostrophe come out without it, here "d'ys" to "dys". "g'ym",
            ' "h'yp", "ph'y", "s'yn", "t'yp" and "w'yg" below are each written out the same way as
            ' their own literal.
            Case "d'ys"
                ÜW = "dys"
                x = 5
            Case "d=nu"
                ÜW = "dehnung"
                x = 5
                FES()
            Case "d)bc"
                ÜW = "darben"
                x = 5
            Case "d>us"
                ÜW = "digungs"
                x = 5
            ' Here x is 3 even though ÜW is the five-letter "druck", so x does not follow the
            ' length of ÜW. Compare "ctfr", which has x = 3 with three letters, and "gybf", which
            ' has x = 4 with the four letters of "gelb".
            Case "d$sc"
                ÜW = "druck"
                x = 3
            Case "d{on"
                ÜW = "demon"
                x = 5
            Case "d%>n"
                ÜW = "design"
                x = 5
            ' Both codes output Drei.value on its own with x = 4. As in the other x = 4 branches,
            ' the fourth code character adds nothing to ÜW.
            Case "eppk", "eppt"
                ÜW = Drei.value
                x = 4
            ' Fe0r() runs for these two unchanged codes and also after "fusion", "finanz",
            ' "gramm", "mission"-style and "pension" outputs. In some branches it is called before
            ' FeUS() or FES(), and in "pcsj" it comes after FES().
            Case "easy", "edit"
                ÜW = vier.value
                x = 5
                Fe0r()
            ' Drei.value plus "em". If Drei.value were "ekz", the output would be "ekzem".
            Case "ekz{"
                ÜW = Drei.value + "em"
                x = 5
            Case "e$us"
                ÜW = "eckungs"
                x = 5
            Case "e4tu"
                ÜW = "echtung"
                x = 5
                FES()
            Case "e4us"
                ÜW = "echungs"
                x = 5
            Case "e)th"
                ÜW = "earth"
                x = 5
            Case "e~cs"
                ÜW = "essens"
                x = 5
            ' Sixteen codes are returned as they are here, with no helper call. Compare the "gift"
            ' and "haar" lists, which return codes the same way but go on to call FeUS().
            Case "fahl", "fasz", "fett", "fetz", "film", "flag", "flet", "flug", "font", "foto", "free", "fred", "froh", "fuhr", "furt", "furz"
                ÜW = vier.value
                x = 5
            Case "fe~y"
                ÜW = "fessel"
                x = 5
                FeUS()
            Case "fl35"
                ÜW = "fleisch"
                x = 5
            Case "fl@5"
                ÜW = "fläsch"
                x = 5
            Case "fq7s"
                ÜW = "fallers"
                x = 5
            Case "fre4"
                ÜW = "frech"
                x = 5
            Case "fre~"
                ÜW = "fress"
                x = 5
            ' Both codes add "sch" to Drei.value and then call FeUS(). Drei.value must match this
            ' input, or the start of the word will be wrong.
            Case "fri5", "fro5"
                ÜW = Drei.value + "sch"
                x = 5
                FeUS()
            Case "fr8h"
                ÜW = "früh"
                x = 5
            Case "fr0s"
                ÜW = "fries"
                x = 5
            Case "fr+k"
                ÜW = "frank"
                x = 5
            Case "fr{d"
                ÜW = "fremd"
                x = 5
                FeUS()
            Case "fr%k"
                ÜW = "fresk"
                x = 5
            Case "fusj"
                ÜW = "fusion"
                x = 5
                Fe0r()
            Case "f24t"
                ÜW = "feucht"
                x = 5
                FeUS()
            Case "f7cz"
                ÜW = "ferenz"
                x = 5
            ' Two helper calls run here, FES() first and FeUS() second. Keep this order as
            ' written, because FeUS() sees whatever FES() has left in shared state. With Mid,
            ' "f8nf" gives "fü" + "nf" = "fünf".
            Case "f8hl", "f8nf"
                ÜW = "fü" + Mid(vier.value, 3)
                x = 5
                FES()
                FeUS()
            Case "f9rm"
                ÜW = "förm"
                x = 5
            Case "f)bc", "f)bd", "f)be", "f)bm", "f)bp", "f)bt", "f)b>"
                ÜW = "farb"
                ' Seven codes that differ only in the fourth character share "farb" with x = 4;
                ' that fourth character does not appear in ÜW.
                x = 4
            Case "f>ur"
                ÜW = "figur"
                x = 5
            Case "f>8r"
                ÜW = "figür"
                x = 5
            ' Fe0r() runs before FeUS() here, the same pair and order as in "grax". Only "mi~j"
            ' adds a third call on top of these two.
            Case "f*+z"
                ÜW = "finanz"
                x = 5
                Fe0r()
                FeUS()
            Case "f?5t"
                ÜW = "forscht"
                x = 5
            Case "f?5u"
                ÜW = "forschung"
                x = 5
                FES()
            Case "f@l5"
                ÜW = "fälsch"
                x = 5
                FeUS()
            Case "f@rb"
                ÜW = "färb"
                x = 5
                FeUS()
            ' These twelve codes come back unchanged, and each is followed by FeUS(). None of them
            ' sets xx.
            Case "gift", "gilb", "gips", "glas", "gold", "golf", "gott", "grab", "grap", "gras", "gurk", "gurt"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "gi5t"
                ÜW = "gischt"
                x = 5
            Case "gl0d"
                ÜW = "glied"
                x = 5
                FES()
            Case "gnus"
                ÜW = "gnungs"
                x = 5
            Case "grax"
                ÜW = "gramm"
                x = 5
                Fe0r()
                FeUS()
            Case "grcz"
                ÜW = "grenz"
                x = 5
                FeUS()
            Case "gr1~"
                ÜW = "grausam"
                x = 5
            Case "gr3f"
                ÜW = "greif"
                x = 5
            Case "gr8n"
                ÜW = "grün"
                x = 5
            ' All three branches that write xx give it the same value, 123. A caller reading xx
            ' afterwards therefore cannot tell which of those codes set it.
            Case "guru"
                ÜW = vier.value
                x = 5
                xx = 123
            ' "gybf" gives the four-letter "gelb" with x = 4, so here the last code character is
            ' left out of ÜW.
            Case "gybf"
                ÜW = "gelb"
                x = 4
            Case "g7us"
                ÜW = "gerungs"
                x = 5
            Case "g8lt", "g8nt", "g8rt", "g8rz"
                ÜW = "gü" + Mid(vier.value, 3)
                x = 5
            Case "g8n}"
                ÜW = "günst"
                x = 5
            Case "g8t7"
                ÜW = "güter"
                x = 5
                FES()
            Case "g8t_"
                ÜW = "gütlich"
                x = 5
            Case "g'ym"
                ÜW = "gym"
                x = 5
            Case "g+gs"
                ÜW = "gangs"
                x = 5
            Case "g)zt"
                ÜW = "garzeit"
                x = 5
            Case "g@ns"
                ÜW = "gäns"
                x = 5
            ' Eight codes here are returned unchanged and followed by FeUS(), among them "html",
            ' which keeps its lower-case form.
            Case "haar", "heft", "hetz", "hohl", "holz", "html", "hupt", "hurt"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "hofg"
                ÜW = Drei.value
                ' Same pattern as "eppk": Drei.value with x = 4, the final "g" is not part of ÜW.
                x = 4
            Case "hdlu"
                ÜW = "handlung"
                x = 5
                FES()
            Case "hdys"
                ÜW = "handels"
                x = 5
            Case "hebu"
                ÜW = "hebung"
                x = 5
                FES()
            Case "hil4"
                ÜW = Drei.value + "ch"
                x = 5
            ' FeC() is called in only three places: here after "hirt", after the "tapp" group
            ' (following FES()), and after "5m7z" (before FES()). This means its position relative
            ' to FES() differs between branches.
            Case "hirt"
                ÜW = vier.value
                x = 5
                FeC()
            Case "hrus"
                ÜW = "hrungs"
                x = 5
            ' Drei.value plus "er"; "tim7" below builds its output the same way.
            Case "hub7"
                ÜW = Drei.value + "er"
                x = 5
            Case "huf>"
                ÜW = Drei.value
                x = 4
            Case "h3zu"
                ÜW = "heizung"
                x = 5
                FES()
            ' "her" plus the last two code characters: "h7um" gives "herum" and "h7tz" gives
            ' "hertz".
            Case "h7tz", "h7um"
                ÜW = "her" + Right(vier.value, 2)
                x = 5
            Case "h8hn", "h8nd", "h8pf"
                ÜW = "hü" + Mid(vier.value, 3)
                x = 5
            Case "h9rn"
                ÜW = "hörn"
                x = 5
            Case "h9ru"
                ÜW = "hörung"
                x = 5
                FES()
            ' "har" plus the last two characters: "h)dt" gives "hardt" and "h)rt" gives "harrt".
            Case "h)dt", "h)rt"
                ÜW = "har" + Right(vier.value, 2)
                x = 5
            Case "h'yp"
                ÜW = "hyp"
                x = 5
            Case "h@n&"
                ÜW = "hänge"
                x = 5
            Case "iffs", "impf", "ions", "irrt"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "irby"
                ÜW = "irbel"
                x = 5
            ' "irrg" outputs Drei.value with x = 4, so the trailing "g" is not part of ÜW.
            Case "irrg"
                ÜW = Drei.value
                x = 4
            Case "itt#"
                ÜW = "ittich"
                x = 5
            Case "i5us"
                ÜW = "ischungs"
                x = 5
            Case "i$lu"
                ÜW = "icklung"
                x = 5
                FES()
            Case "i}ik"
                ÜW = "istik"
                x = 5
            Case "jagd", "jazz", "jekt", "jump", "juph"
                ÜW = vier.value
                x = 5
            Case "je+s"
                ÜW = "jeans"
                x = 5
            Case "ju4z"
                ÜW = "juchz"
                x = 5
            Case "j8ng"
                ÜW = "jü" + Right(vier.value, 2)
                x = 5
                FeUS()
            ' FeH() is called only in this branch, for these ten codes. The next Case, from "kfz-"
            ' to "kopf", sets ÜW and x the same way but makes no helper call.
            Case "kapp", "kasp", "katz", "klug", "kmk-", "knob", "knos", "knus", "kult", "kurs"
                ÜW = vier.value
                x = 5
                FeH()
            Case "kfz-", "kipp", "klon", "kram", "know", "kopf"
                ÜW = vier.value
                x = 5
            Case "kaby"
                ÜW = Drei.value + "el"
                x = 5
                FeUS()
            ' FeX() is called only in this branch, after "kennt" and x = 5 have been set.
            Case "kcnt"
                ÜW = "kennt"
                x = 5
                FeX()
            Case "kcnu"
                ÜW = "kennung"
                x = 5
                FES()
            Case "kir5", "kit5"
                ÜW = Drei.value + "sch"
                x = 5
            ' Zwei.value followed by "einer". If Zwei.value held "kl", the output would be
            ' "kleiner".
            Case "kl67"
                ÜW = Zwei.value + "einer"
                x = 5
                FeUS()
            Case "kl)h"
                ÜW = "klarheit"
                x = 5
            Case "kl{p"
                ÜW = "klemp"
                x = 5
            Case "kr2z"
                ÜW = "kreuz"
                x = 5
            Case "kr9n"
                ÜW = "krön"
                x = 5
                FeUS()
            Case "kr0g"
                ÜW = "krieg"
                x = 5
                FES()
            Case "kut5"
                ÜW = "kutsch"
                x = 5
            Case "k8hl", "k8rt"
                ÜW = "kü" + Right(vier.value, 2)
                x = 5
            Case "k9n>"
                ÜW = "könig"
                x = 5
                FES()
            Case "k9pf", "k9rb", "k9tz"
                ÜW = "kö" + Right(vier.value, 2)
                x = 5
            Case "k+9n"
                ÜW = "kanön"
                x = 5
            Case "k@lb"
                ÜW = "kälb"
                x = 5
            Case "k@f>"
                ÜW = "käfig"
                x = 5
            Case "k@tz"
                ÜW = "kätz"
                x = 5
            Case "k+zl"
                ÜW = "kanzl"
                x = 5
            Case "k/d5"
                ÜW = "kundschaft"
                x = 5
            Case "k@lt"
                ÜW = "kält"
                x = 5
                FeUS()
            ' Eight codes come back unchanged and call FeUS(). Among them is "luft", which the l4
            ' table can also supply; an l4 entry always wins over this Case.
            Case "lapp", "leer", "lekt", "leon", "letz", "load", "luft", "lump"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "lat5"
                ÜW = "latsch"
                x = 5
            Case "lev7"
                ÜW = "lever"
                x = 5
            Case "ldus"
                ÜW = "ldungs"
                x = 5
            Case "li5t"
                ÜW = "lischt"
                x = 5
            Case "lit5"
                ÜW = "litsch"
                x = 5
            Case "lkus"
                ÜW = "lkungs"
                x = 5
            Case "lut5"
                ÜW = "lutsch"
                x = 5
            Case "l24t"
                ÜW = "leucht"
                x = 5
                FeUS()
            Case "l8ft"
                ÜW = "lüft"
                x = 5
                FeUS()
            Case "l9su"
                ÜW = "lösung"
                x = 5
                FES()
            Case "l+d5"
                ÜW = "landschaft"
                x = 5
                FES()
            Case "l?d5"
                ÜW = "lordschaft"
                x = 5
            Case "l=cs"
                ÜW = "lehens"
                x = 5
            Case "l|f>"
                ÜW = "läufig"
                x = 5
            ' "lä" plus the last two characters: "l@rm" gives "lärm", and FeUS() follows.
            Case "l@hm", "l@nz", "l@rm"
                ÜW = "lä" + Right(vier.value, 2)
                x = 5
                FeUS()
            ' This list of eighteen codes returns each code unchanged and calls FeUS() for every
            ' one of them.
            Case "magd", "mail", "main", "mapp", "matt", "matz", "mdk-", "metz", "milb", "mild", "molt", "mond", "moon", "moor", "moos", "muff", "murr", "musi"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "mat5", "met5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "ma5>"
                ÜW = "maschig"
                x = 5
            Case "mil4"
                ÜW = "milch"
                x = 5
            ' "mi~j" is the only branch that makes three helper calls, running Fe0r(), FeUS() and
            ' FES() in that order. ÜW is Zwei.value + "ssion", so a Zwei.value of "mi" gives
            ' "mission".
            Case "mi~j"
                ÜW = Zwei.value + "ssion"
                x = 5
                Fe0r()
                FeUS()
                FES()
            Case "mon}"
                ÜW = Drei.value + "st"
                x = 5
            Case "m6us"
                ÜW = "meinungs"
                x = 5
            Case "m8nd", "m8nz", "m8rb"
                ÜW = "mü" + Right(vier.value, 2)
                x = 5
                FeUS()
            Case "m9bl"
                ÜW = "möbl"
                x = 5
            Case "m9n4"
                ÜW = "mönch"
                x = 5
            Case "m?ph"
                ÜW = "morph"
                x = 5
            Case "m*us"
                ÜW = "minus"
                x = 5
            ' "mar" + Right("m)kt", 2) = "mar" + "kt" = "markt".
            Case "m)kt"
                ÜW = "mar" + Right(vier.value, 2)
                x = 5
            Case "m@gd"
                ÜW = "mägd"
                x = 5
            Case "napp", "netz", "news", "niol", "nobl"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "nebl", "netz"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "namc"
                ÜW = "namen"
                x = 5
                FES()
            Case "non4"
                ÜW = Drei.value
                x = 4
            ' Drei.value plus "ar"; with a Drei.value of "not", that is "notar".
            Case "not)"
                ÜW = Drei.value + "ar"
                x = 5
            Case "n2>k"
                ÜW = "neuigkeit"
                x = 5
            Case "n8ff", "n8rn"
                ÜW = "nü" + Right(vier.value, 2)
                x = 5
            ' Each code in this "n)b" family gives its own complete word with x = 5. This differs
            ' from the "f)b" family above, where all seven codes share "farb" with x = 4.
            Case "n)bc"
                ÜW = "narben"
                x = 5
            Case "n)be"
                ÜW = "narbe"
                x = 5
            Case "n)bt"
                ÜW = "narbt"
                x = 5
            Case "n)b("
                ÜW = "narbte"
                x = 5
            Case "n)b>"
                ÜW = "narbig"
                x = 5
            ' Fe5() is called only here, and it runs before FES().
            Case "n<b)"
                ÜW = "nachbar"
                x = 5
                Fe5()
                FES()
            Case "n<ss"
                ÜW = "nachbesser"
                x = 5
            Case "n<tg"
                ÜW = "nachtrag"
                x = 5
            Case "n@hr"
                ÜW = "nähr"
                x = 5
                FeUS()
            Case "obfr", "oboe", "olg-", "oszi", "ozon"
                ÜW = vier.value
                x = 5
            ' Two codes share "op" with x = 3, the same x as "ctfr" and its group.
            Case "opti", "optj"
                ÜW = "op"
                x = 3
            Case "obg4"
                ÜW = "obgleich"
                x = 5
            Case "offc"
                ÜW = Drei.value + "en"
                x = 5
            Case "op7n"
                ÜW = "opern"
                x = 5
            Case "o$us"
                ÜW = "ockungs"
                x = 5
            ' The Case list runs over three source lines, continued after each comma, and all
            ' twenty-four codes share this one branch. None of them triggers a helper call.
            Case "papp", "patz", "pepp", "pfad", "phan", "phd-", "phas",
                 "phet", "phib", "phil", "phit", "phob", "phon", "phra", "pilz", "pkw-", "plus", "pro-",
                 "puff", "pult", "pupp", "purg", "putt", "putz"
                ÜW = vier.value
                x = 5
            ' "prob" gives the same ÜW and x as the list above but also calls FeUS(), which is why
            ' it has a Case of its own.
            Case "prob"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "pcsj"
                ÜW = "pension"
                x = 5
                FES()
                Fe0r()
            Case "pfu5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "pf3f"
                ÜW = "pfeif"
                x = 5
            Case "pf7d"
                ÜW = "pferd"
                x = 5
            Case "pf)r"
                ÜW = "pfarr"
                x = 5
            Case "pha&"
                ÜW = "phage"
                x = 5
            ' Drei.value plus "ll", the same pattern as "speq" and "zwiq" further down.
            Case "phiq"
                ÜW = Drei.value + "ll"
                x = 5
            Case "phrc"
                ÜW = "phren"
                x = 5
            ' Three neighbouring codes add different endings to Zwei.value. If Zwei.value held
            ' "ph", they would give "pheren", "pherer" and "pherie".
            Case "ph7c"
                ÜW = Zwei.value + "eren"
                x = 5
            Case "ph77"
                ÜW = Zwei.value + "erer"
                x = 5
            Case "ph70"
                ÜW = Zwei.value + "erie"
                x = 5
            Case "ph'y"
                ÜW = "phy"
                x = 5
            Case "ph+e"
                ÜW = "phane"
                x = 5
            Case "ph)i"
                ÜW = "phari"
                x = 5
            Case "pl|5"
                ÜW = "pläusch"
                x = 5
            Case "pplu"
                ÜW = "pplung"
                x = 5
                FES()
            Case "pre5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "pr8f"
                ÜW = "prüf"
                x = 5
                FeUS()
            Case "pr@g"
                ÜW = "präg"
                x = 5
                FeUS()
            Case "pti5"
                ÜW = "ptisch"
                x = 5
            Case "pv'c"
                ÜW = "pvc"
                x = 5
            Case "p?tj"
                ÜW = "portion"
                x = 5
                FES()
            Case "p)ct"
                ÜW = "parent"
                x = 5
            ' "qett" and "qion" give "llett" and "llion"; only the last three letters of each code
            ' reappear in the output.
            Case "qett"
                ÜW = "llett"
                x = 5
            Case "qion"
                ÜW = "llion"
                x = 5
            Case "raff", "reha", "ribb", "ript", "risp", "robb", "rohr", "rtf-", "rufs", "ruhr"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "ram5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "regy"
                ÜW = Drei.value + "el"
                x = 5
                FeUS()
            Case "red~"
                ÜW = "redsam"
                x = 5
            Case "rosc"
                ÜW = Drei.value + "en"
                x = 5
            Case "ro/d"
                ÜW = "round"
                x = 5
            Case "rr5t"
                ÜW = "herrscht"
                x = 5
            Case "rut5"
                ÜW = "rutsch"
                x = 5
            Case "r8hm"
                ÜW = "rühm"
                x = 5
            ' "rü" plus the last two characters: "r8hr" gives "rühr" and "r8nd" gives "ründ".
            Case "r8hr", "r8nd"
                ÜW = "rü" + Right(vier.value, 2)
                x = 5
            Case "r0gy"
                ÜW = "riegel"
                x = 5
                FeUS()
            Case "r:ph"
                ÜW = "ralph"
                x = 5
            Case "r|mt"
                ÜW = "räumt"
                x = 5
            Case "r@nk", "r@nz"
                ÜW = "rä" + Right(vier.value, 2)
                x = 5
                FeUS()
            Case "r@t5"
                ÜW = "rätsch"
                x = 5
            Case "r%et"
                ÜW = "reset"
                x = 5
            ' Thirty codes continue over four source lines and are all returned as they are, with
            ' x = 5. "sekt" follows separately because it also calls FeUS().
            Case "samt", "sept", "sgb-", "show", "sibl", "sipp", "skep",
                "slim", "slip", "slog", "slot", "slow", "soft", "song", "soph",
                "sped", "spek", "spel", "sper", "speu", "spez", "spir", "spit",
                "spiz", "spon", "spri", "spro", "spru", "spur", "strg"
                ÜW = vier.value
                x = 5
            Case "sekt"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "scs?"
                ÜW = "sensor"
                x = 5
            Case "sl+g"
                ÜW = "slang"
                x = 5
            Case "soe}", "son}"
                ÜW = Drei.value + "st"
                x = 5
            Case "sol)"
                ÜW = "solar"
                x = 5
            Case "so/d"
                ÜW = "sound"
                x = 5
            Case "spcd"
                ÜW = "spend"
                x = 5
            Case "speq"
                ÜW = Drei.value + "ll"
                x = 5
            Case "spe4"
                ÜW = "spech"
                x = 5
            Case "spe7"
                ÜW = "speer"
                x = 5
            Case "spe$", "spi$"
                ÜW = Drei.value + "ck"
                x = 5
            Case "sph@"
                ÜW = "sphä"
                x = 5
            Case "spl*"
                ÜW = Drei.value + "in"
                x = 5
            Case "sprc"
                ÜW = "spren"
                x = 5
            Case "spr0"
                ÜW = "sprie"
                x = 5
            Case "spr2"
                ÜW = Drei.value + "eu"
                x = 5
            Case "spr8"
                ÜW = "sprü"
                x = 5
            Case "spr*"
                ÜW = "sprin"
                x = 5
            Case "spr+"
                ÜW = "spran"
                x = 5
            Case "spr#"
                ÜW = Drei.value + "ich"
                x = 5
            Case "spum"
                ÜW = "sprachum"
                x = 5
            Case "sp3c"
                ÜW = "speien"
                x = 5
            Case "sp3s"
                ÜW = "speis"
                x = 5
            Case "sp34"
                ÜW = "speich"
                x = 5
            Case "sp37"
                ÜW = "speier"
                x = 5
            Case "sp3}"
                ÜW = "speist"
                x = 5
            ' Only the last character is kept here. Right(vier.value, 1) on "sp7r" is "r", so ÜW
            ' becomes "sperr", and "sp7m" becomes "sperm".
            Case "sp7m", "sp7r"
                ÜW = "sper" + Right(vier.value, 1)
                x = 5
            Case "sp8l", "sp8r"
                ÜW = "spü" + Right(vier.value, 1)
                x = 5
            Case "sp0d"
                ÜW = "sprachwieder"
                x = 5
            Case "sp+c"
                ÜW = "spanen"
                x = 5
            ' "span" plus the last character: "sp+g" gives "spang" and "sp+i" gives "spani".
            Case "sp+g", "sp+i"
                ÜW = "span" + Right(vier.value, 1)
                x = 5
            ' FeU() is called only in this branch, before FES().
            Case "sp+n"
                ÜW = "spann"
                x = 5
                FeU()
                FES()
            Case "sp+u"
                ÜW = "spanung"
                x = 5
                FES()
            Case "sp+&"
                ÜW = "spange"
                x = 5
            Case "sp/d"
                ÜW = "spun" + Right(vier.value, 1)
                x = 5
            Case "sp)c"
                ÜW = "sparen"
                x = 5
            ' "sp)g" gives "spar" with x = 4. Its neighbours "sp)r" and "sp)t" append their last
            ' character and keep x = 5.
            Case "sp)g"
                ÜW = "spar"
                x = 4
            ' "spar" + Right("sp)t", 1) = "spart". In the same way, "sp)r" gives "sparr".
            Case "sp)r", "sp)t"
                ÜW = "spar" + Right(vier.value, 1)
                x = 5
            ' "spin" plus the last character gives "spina" or "spinn"; in the next Case, "sp?n"
            ' and "sp?t" give "sporn" and "sport".
            Case "sp*a", "sp*n"
                ÜW = "spin" + Right(vier.value, 1)
                x = 5
            Case "sp*:"
                ÜW = "spinal"
                x = 5
            Case "sp?n", "sp?t"
                ÜW = "spor" + Right(vier.value, 1)
                x = 5
            Case "sp%c"
                ÜW = "spesen"
                x = 5
            Case "sp@t"
                ÜW = "spät"
                x = 5
            Case "ssus"
                ÜW = "besserungs"
                x = 5
            Case "su4t"
                ÜW = "sucht"
                x = 5
            Case "syt~"
                ÜW = "seltsam"
                x = 5
            Case "szcc"
                ÜW = "szenen"
                x = 5
            Case "szce"
                ÜW = "szene"
                x = 5
            Case "szc7"
                ÜW = "szener"
                x = 5
            Case "szc)"
                ÜW = "szenar"
                x = 5
            Case "s2fz"
                ÜW = "seufz"
                x = 5
            Case "s3ts"
                ÜW = "seits"
                x = 5
            Case "s3t>"
                ÜW = "seitig"
                x = 5
                FeUS()
            Case "s8ff"
                ÜW = "sü" + Right(vier.value, 2)
                x = 5
            Case "s0ru"
                ÜW = "sierung"
                x = 5
                FES()
            Case "s*us"
                ÜW = "sinus"
                x = 5
            ' "san" plus the last two characters: "s+ft" gives "sanft" and "s+dt" gives "sandt".
            Case "s+dt", "s+ft"
                ÜW = "san" + Right(vier.value, 2)
                x = 5
            Case "s:at"
                ÜW = "salat"
                x = 5
            Case "s'yn"
                ÜW = "syn"
                x = 5
            ' These six codes are returned unchanged and then run FES() followed by FeC(). "5m7z"
            ' calls the same pair in the opposite order.
            Case "tapp", "thek", "tibl", "tipp", "tool", "trop"
                ÜW = vier.value
                x = 5
                FES()
                FeC()
            Case "tret"
                ÜW = vier.value
                x = 5
                FeUS()
            Case "tad5", "tat5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "tgus"
                ÜW = "tragungs"
                x = 5
            Case "tim7"
                ÜW = Drei.value + "er"
                x = 5
            Case "tj0r"
                ÜW = "tionier"
                x = 5
            Case "tj@r"
                ÜW = "tionär"
                x = 5
            Case "tmus"
                ÜW = "tmungs"
                x = 5
            Case "trcn"
                ÜW = "trenn"
                x = 5
                FeUS()
            Case "tr1c"
                ÜW = "trauen"
                x = 5
                FES()
            Case "tr0b"
                ÜW = "trieb"
                x = 5
                FES()
            Case "tr+s"
                ÜW = "trans"
                x = 5
            ' x = 4: "tts" leaves out the final "g".
            Case "ttsg"
                ÜW = "tts"
                x = 4
            Case "ttus"
                ÜW = "ttungs"
                x = 5
            Case "t3d>"
                ÜW = "teidig"
                x = 5
                FeUS()
            Case "t8rm"
                ÜW = "tü" + Right(vier.value, 2)
                x = 5
            Case "t)if"
                ÜW = "tarif"
                x = 5
            Case "t'yp"
                ÜW = "typ"
                x = 5
            Case "uet5"
                ÜW = "uetsch"
                x = 5
            Case "uml3"
                ÜW = "umlei"
                x = 5
            ' Zwei.value followed by "arm", with FeUS() afterwards; a Zwei.value of "um" would
            ' give "umarm".
            Case "um)m"
                ÜW = Zwei.value + "arm"
                x = 5
                FeUS()
            Case "view", "virg", "virt", "volt", "vulg"
                ÜW = vier.value
                x = 5
            Case "visj"
                ÜW = "vision"
                x = 5
                FES()
            ' Both "vomt" (Drei.value) and "vorg" ("vor") set x = 4, so their last code character
            ' is left out of ÜW.
            Case "vomt"
                ÜW = Drei.value
                x = 4
            Case "vorg"
                ÜW = "vor"
                x = 4
            Case "v7lt"
                ÜW = "verletzt"
                x = 5
            Case "v7nh"
                ÜW = "vernehm"
                x = 5
                FeUS()
            Case "v7ss"
                ÜW = "verbesser"
                x = 5
            Case "v0rt"
                ÜW = "viert"
                x = 5
            ' Fifteen codes across two source lines are returned unchanged, with no helper call.
            Case "waag", "wahl", "wapp", "wbh-", "wett", "wetz", "what",
                "wild", "wipp", "wirb", "wisp", "witz", "wolg", "wurm", "wurz"
                ÜW = vier.value
                x = 5
            Case "wirr", "wohn", "wolf"
                ÜW = vier.value
                x = 5
                FES()
                FeUS()
            Case "wirt"
                ÜW = vier.value
                x = 5
                FES()
            Case "wat5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "wa$l"
                ÜW = "wackl"
                x = 5
                FeUS()
            Case "wa5"
                ÜW = Zwei.value + "sch"
                x = 4
                FeUS()
            Case "we4s"
                ÜW = "wechs"
                x = 5
            Case "whhf"
                ÜW = "wahrhaft"
                x = 5
            Case "whsg"
                ÜW = "wahrsag"
                x = 5
                FeUS()
            Case "wit5"
                ÜW = Drei.value + "sch"
                x = 5
            Case "wi5t"
                ÜW = "wischt"
                x = 5
            Case "wurf"
                ÜW = vier.value
                x = 5
                FES()
            Case "wut5"
                ÜW = "wutsch"
                x = 5
            Case "wu4s"
                ÜW = "wuchs"
                x = 5
            Case "w3hu"
                ÜW = "weihung"
                x = 5
                FES()
            ' "wü" + Mid("w8rz", 3) = "wü" + "rz" = "würz", and FeUS() follows.
            Case "w8rg", "w8rt", "w8rz"
                ÜW = "wü" + Mid(vier.value, 3)
                x = 5
                FeUS()
            Case "w9hn"
                ÜW = "wöhn"
                x = 5
                FeUS()
            Case "w+dt"
                ÜW = "wand"
                x = 4
            Case "w*t7"
                ÜW = "winter"
                x = 5
                FES()
            Case "w'yg"
                ÜW = "wyg"
                x = 5
            ' Six codes take "wä" plus their last two characters; "w@rm", for example, gives
            ' "wärm".
            Case "w@ld", "w@lz", "w@ms", "w@nn", "w@rm", "w@hl"
                ÜW = "wä" + Right(vier.value, 2)
                x = 5
                FeUS()
            Case "w@5t"
                ÜW = "wäscht"
                x = 5
            Case "ytko"
                ÜW = "eltko"
                x = 5
            Case "yt7n"
                ÜW = "eltern"
                x = 5
            ' The middle letter comes from Zwei.value, not from vier.value. If Zwei.value ended in
            ' "t", ÜW would be "eltungs", and if it ended in "z", "elzungs".
            Case "ytus", "yzus"
                ÜW = "el" + Right(Zwei.value, 1) + "ungs"
                x = 5
            Case "y{ct"
                ÜW = "element"
                x = 5
            ' FeJ() is called only in this branch, and it runs before FES() for all twelve codes
            ' in the list.
            Case "zapf", "zeph", "zept", "ziff", "zimt", "zipp", "zirb",
                "zirk", "zisl", "zopf", "zwet", "zwir"
                ÜW = vier.value
                x = 5
                FeJ()
                FES()
            Case "zirk", "zwit"
                ÜW = vier.value
                x = 5
                FES()
            Case "zit5"
                ÜW = Drei.value + "sch"
                x = 5
            ' Drei.value plus "ck"; "spe$" and "spi$" above are built the same way.
            Case "zwa$", "zwe$"
                ÜW = Drei.value + "ck"
                x = 5
            Case "zwiq"
                ÜW = Drei.value + "ll"
                x = 5
            Case "zwi}"
                ÜW = "zwist"
                x = 5
            Case "zwi$"
                ÜW = "zwick"
                x = 5
            ' Zwei.value followed by "eig"; a Zwei.value of "zw" would give "zweig".
            Case "zw3g"
                ÜW = Zwei.value + "eig"
                x = 5
                FeUS()
            Case "zw7g"
                ÜW = "zwerg"
                x = 5
            Case "zw74"
                ÜW = "zwerch"
                x = 5
            Case "zw7&"
                ÜW = "zwerge"
                x = 5
            Case "zw+g"
                ÜW = "zwang"
                x = 5
                FES()
            Case "zw/g"
                ÜW = "zwung"
                x = 5
            Case "zw*g"
                ÜW = "zwing"
                x = 5
                FeUS()
            Case "zw*k"
                ÜW = "zwink"
                x = 5
            Case "zw*&"
                ÜW = "zwinge"
                x = 5
            Case "zw@n"
                ÜW = "zwän"
                x = 5
            Case "z34n"
                ÜW = "zeichn"
                x = 5
                FeUS()
            Case "z8nd"
                ÜW = "zünd"
                x = 5
                FeUS()
            Case "z8r#"
                ÜW = "zürich"
                x = 5
            Case "1gu}"
                ÜW = "august"
                x = 5
            Case "2gus"
                ÜW = "eugungs"
                x = 5
            Case "3gc5"
                ÜW = "eigenschaft"
                x = 5
                FES()
            Case "3ffy"
                ÜW = "eiffel"
                x = 5
            Case "3fr>"
                ÜW = "eifrig"
                x = 5
            Case "3gus"
                ÜW = "eigungs"
                x = 5
            Case "3hus"
                ÜW = "eihungs"
                x = 5
            Case "3lus"
                ÜW = "eilungs"
                x = 5
            Case "3sus"
                ÜW = "eisungs"
                x = 5
            Case "3tus"
                ÜW = "eitungs"
                x = 5
            Case "3'~u"
                ÜW = "eißung"
                x = 5
                FES()
            Case "4iff"
                ÜW = "chiff"
                x = 5
            Case "4nus"
                ÜW = "chnungs"
                x = 5
            Case "4ri~"
                ÜW = "chrisam"
                x = 5
            Case "4ri}"
                ÜW = "christ"
                x = 5
            Case "4rom"
                ÜW = "chrom"
                x = 5
            Case "47us"
                ÜW = "cherus"
                x = 5
            Case "4?rr"
                ÜW = "chorherr"
                x = 5
            ' "sch" + Mid(vier.value, 2) replaces only the first code character. So "5atz" gives
            ' "sch" + "atz" = "schatz". All nine codes call FeUS().
            Case "5atz", "5ild", "5irm", "5mir", "5mug", "5uld", "5upp", "5urk", "5utz"
                ÜW = "sch" + Mid(vier.value, 2)
                x = 5
                FeUS()
            Case "5iff"
                ÜW = "schiff"
                x = 5
                FES()
            Case "5adc"
                ÜW = "schaden"
                x = 5
                FES()
            Case "5gsz"
                ÜW = "schlagsatz"
                x = 5
            Case "5lu~"
                ÜW = "schluss"
                x = 5
                xx = 123
            Case "5l@f"
                ÜW = "schläf"
                x = 5
            Case "5m7z"
                ÜW = "schmerz"
                x = 5
                FeC()
                FES()
            Case "5n8r"
                ÜW = "schnür"
                x = 5
                FeUS()
            Case "5ulu"
                ÜW = "schulung"
                x = 5
                FES()
            Case "5w3f"
                ÜW = "schweif"
                x = 5
            Case "5w)z"
                ÜW = "schwarz"
                x = 5
            Case "5@tz"
                ÜW = "schätz"
                x = 5
                FeUS()
            Case "53du"
                ÜW = "scheidung"
                x = 5
                FES()
            ' "schü" plus the last two characters: "58rt" gives "schürt" and "58tz" gives
            ' "schütz".
            Case "58rt", "58tz"
                ÜW = "schü" + Mid(vier.value, 3)
                x = 5
            Case "59pf"
                ÜW = "schöpf"
                x = 5
                FeUS()
            Case "50f7"
                ÜW = "schiefer"
                x = 5
                FeUS()
            Case "5<tu"
                ÜW = "schachtung"
                x = 5
                FES()
            Case "5<ty"
                ÜW = "schachtel"
                x = 5
                FeUS()
            ' "er" + Right(vier.value, 3) keeps everything after the first character: "7hol" gives
            ' "erhol".
            Case "7hol", "7reg", "7rup"
                ÜW = "er" + Right(vier.value, 3)
                x = 5
                FeUS()
            ' Mid(vier.value, 2, 1) is just the second character. So "7kus" gives "er" + "k" +
            ' "ungs" = "erkungs".
            Case "7kus", "7tus"
                ÜW = "er" + Mid(vier.value, 2, 1) + "ungs"
                x = 5
            Case "7d9l"
                ÜW = "erdöl"
                x = 5
            Case "7ntc"
                ÜW = "ernten"
                x = 5
            Case "7w7b"
                ÜW = "erwerb"
                x = 5
                FES()
            Case "8pfu"
                ÜW = "üpfung"
                x = 5
                FES()
            ' The same single-character Mid as above: "8dus" gives "üdungs" and "8fus" gives
            ' "üfungs". "9hus" and "9sus" below follow this with "ö".
            Case "8dus", "8fus"
                ÜW = "ü" + Mid(vier.value, 2, 1) + "ungs"
                x = 5
            Case "8qus"
                ÜW = "üllungs"
                x = 5
            Case "8rzt"
                ÜW = "ürzt"
                x = 5
            Case "9hus", "9sus"
                ÜW = "ö" + Mid(vier.value, 2, 1) + "ungs"
                x = 5
            Case "0bus"
                ÜW = "iebungs"
                x = 5
            Case "0dga"
                ÜW = "wiederga"
                x = 5
            Case "0dh7"
                ÜW = "wiederher"
                x = 5
            Case "0ds="
                ÜW = "wiederseh"
                x = 5
            Case "0d&w"
                ÜW = "wiedergew"
                x = 5
            Case "0hus"
                ÜW = "iehungs"
                x = 5
            Case "0nus"
                ÜW = "ienungs"
                x = 5
            Case "0rus"
                ÜW = "ierungs"
                x = 5
            Case "0'~u"
                ÜW = "ießung"
                x = 5
                FES()
            Case ",rt5"
                ÜW = "fahrtechnisch"
                x = 5
            Case ",})d"
                ÜW = "standard"
                x = 5
            ' Under VB's default Option Compare Binary, Select Case compares strings
            ' case-sensitively. So this Case matches only the code with upper-case "C" and "K".
            Case "!dCK"
                ÜW = "drück"
                x = 5
            Case "!~us"
                ÜW = "ßungs"
                x = 5
            ' Mid(vier.value, 2) drops the leading apostrophe and keeps the rest: "'cad" gives
            ' "cad" and "'yph" gives "yph".
            Case "'cad", "'yph"
                ÜW = Mid(vier.value, 2)
                x = 5
            Case "'c)b"
                ÜW = "carb"
                x = 5
            Case "'c*4"
                ÜW = "cinch"
                x = 5
            Case "'xus"
                ÜW = "xus"
                x = 5
            Case "-gdb", "-mde"
                ÜW = vier.value
                x = 5
            Case "?dnu"
                ÜW = "ordnung"
                x = 5
                FES()
            Case "?gus"
                ÜW = "orgungs"
                x = 5
            Case "?ph*"
                ÜW = "orphin"
                x = 5
            Case "=rus"
                ÜW = "ehrungs"
                x = 5
            Case ":ekt"
                ÜW = "alekt"
                x = 5
            Case ":pha"
                ÜW = "alpha"
                x = 5
            Case ":trr"
                ÜW = "altherr"
                x = 5
            Case ":tus"
                ÜW = "altungs"
                x = 5
            ' "('xt" comes out as "text", spelled out as a literal rather than built from the
            ' code.
            Case "('xt"
                ÜW = "text"
                x = 5
            Case ")b75"
                ÜW = "arbeiterschaft"
                x = 5
            Case ")mut"
                ÜW = "armut"
                x = 5
                FES()
            Case ")rus"
                ÜW = "arrungs"
                x = 5
            Case ")tus"
                ÜW = "artungs"
                x = 5
            Case ")4iv"
                ÜW = "archiv"
                x = 5
            Case "+nus"
                ÜW = "annungs"
                x = 5
            Case "+0sp)"
                ÜW = "anspar"
                x = 5
            Case "+w:t"
                ÜW = "anwalt"
                x = 5
                FES()
            Case "+:og"
                ÜW = "analog"
                x = 5
            Case "+}:t"
                ÜW = "anstalt"
                x = 5
                FES()
                FeUS()
            Case "*nus"
                ÜW = "innungs"
                x = 5
            Case "*szc"
                ÜW = "inszen"
                x = 5
            Case "*tim"
                ÜW = "intim"
                x = 5
                FES()
            Case "*t7n"
                ÜW = "intern"
                x = 5
            Case "*v7s"
                ÜW = "invers"
                x = 5
            Case "*zlu"
                ÜW = "inzahlung"
                x = 5
            Case ";fr3"
                ÜW = "befrei"
                x = 5
                FeUS()
            Case ";leg"
                ÜW = "beleg"
                x = 5
            Case ";rr5"
                ÜW = "beherrsch"
                x = 5
            Case ";rt>"
                ÜW = "berechtig"
                x = 5
                FeUS()
            Case ";ton"
                ÜW = "beton"
                x = 5
            Case ";tus"
                ÜW = "betungs"
                x = 5
            Case ">ips"
                ÜW = "igips"
                x = 5
            ' As with the apostrophe codes above, "'xis" gives "xis".
            Case "'xis"
                ÜW = Mid(vier.value, 2)
                x = 5
            Case "!lg7"
                ÜW = "länger"
                x = 5
                FeUS()
            Case "!}>k"
                ÜW = "ständigkeit"
                x = 5
                FES()
            Case "#tus"
                ÜW = "ichtungs"
                x = 5
            Case "&bus"
                ÜW = "gebungs"
                x = 5
            Case "&mct"
                ÜW = "gement"
                x = 5
            Case "&m65"
                ÜW = "gemeinschaft"
                x = 5
                FES()
            Case "&m7z"
                ÜW = "gemerz"
                x = 5
            Case "&w*n"
                ÜW = "gewinn"
                x = 5
            Case "&w#c"
                ÜW = "gewichen"
                x = 5
            ' "st" + Mid(vier.value, 2) replaces only the first character, so "}adt" gives
            ' "stadt". All fifteen codes in this two-line list also call FeUS().
            Case "}adt", "}ahl", "}att", "}eph", "}epp", "}ift", "}ipp",
                "}irb", "}opf", "}rom", "}off", "}opp", "}raf", "}uhl", "}utt"
                ÜW = "st" + Mid(vier.value, 2)
                x = 5
                FeUS()
            Case "}re$"
                ÜW = "streck"
                x = 5
                FeUS()
            Case "}r3f"
                ÜW = "streif"
                x = 5
            Case "}r9m"
                ÜW = "ström"
                x = 5
                FeUS()
            Case "}3g7"
                ÜW = "steiger"
                x = 5
                FeUS()
            ' "stü" plus the last two characters: "}8lp" gives "stülp" and "}8tz" gives "stütz".
            Case "}8lp", "}8nd", "}8rm", "}8tz"
                ÜW = "stü" + Right(vier.value, 2)
                x = 5
                FeUS()
            ' "star" plus the last two characters: "})bo" gives "starbo" and "})rt" gives
            ' "starrt".
            Case "})rt", "})bo", "})br", "})nb"
                ÜW = "star" + Right(vier.value, 2)
                x = 5
            ' "starr" with x = 4, so the final "k" of the code is not part of ÜW.
            Case "})rk"
                ÜW = "starr"
                x = 4
            Case "}/dc"
                ÜW = "stunden"
                x = 5
            ' "stä" + Mid("}@dt", 3) = "städt", followed by FeUS().
            Case "}@dt", "}@rk"
                ÜW = "stä" + Mid(vier.value, 3)
                x = 5
                FeUS()
            Case "{pha"
                ÜW = "empha"
                x = 5
            Case "|bus"
                ÜW = "äubungs"
                x = 5
            Case "|mus"
                ÜW = "äumungs"
                x = 5
            Case "|'~7"
                ÜW = "äußer"
                x = 5
            Case "<tus"
                ÜW = "achtungs"
                x = 5
            Case "@rm_"
                ÜW = "ärmlich"
                x = 5
            Case "@tzt"
                ÜW = "ätzt"
                x = 5
            Case "@tz("
                ÜW = "ätzte"
                x = 5
            ' Grouping the Cases by first character is only a reading aid. Select Case compares
            ' each whole string, so where a Case sits matters only when the same code appears in
            ' more than one Case.
            Case "@rus"
                ÜW = "ärungs"
                x = 5
        End Select
    End Sub
#End Region
End Module
