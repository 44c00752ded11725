Partial Module bks2txt_bas


    ''' <summary>
    ''' Expands the five-character key in Fünf.value into plain text in ÜW and sets x to 6. The
    ''' loaded exception list is tried first, then the built-in table. If neither matches, ÜW and x
    ''' keep their previous values and no flag routine runs.
    ''' </summary>
    Private Sub FünfA()

        ' l5 and e5 are parallel lists. e5 must hold at least as many items as l5, because the
        ' expansion is read from e5 at the same index that matched in l5. An empty l5 skips this
        ' loop entirely.
        For iW = 0 To l5.Count - 1

            ' The first matching index wins, so a duplicate key later in l5 is never used. A hit
            ' here also bypasses the built-in table below, so a loaded entry overrides the
            ' expansion given there.
            If Fünf.value = l5(iW) Then
                ÜW = e5(iW)
                ' BKS2TXT continues each expansion pass with wort = Mid$(wort, x), so x = 6 drops
                ' exactly the five key characters. For example, Mid$("aqtagbuch", 6) is "buch".
                ' The caller sets x to 0 before each pass and uses 2 when x is still 0 afterwards.
                x = 6
                ' Leaving here means a key found in the loaded list never triggers FES, FeUS or
                ' the other flag routines that the same key would get in the Select Case below.
                Exit Sub
            End If

        Next iW

        ' Only the first Case clause that matches is taken. A flag routine is called only after ÜW
        ' has been set, so it runs with the expansion already in place.
        Select Case Fünf.value
            ' These keys are spelled the same in braille and in plain text, so ÜW takes Fünf.value
            ' unchanged.
            Case "aggre", "aktiv", "aphro"
                ÜW = Fünf.value
                ' BKS2TXT calls this procedure only when AchtA, SiebenA and SechsA left ÜW empty.
                ' It calls vierA, dreiA, zweiA and EinsA only while ÜW is still empty, so a match
                ' here keeps the shorter tables away from this position of wort.
                x = 6
            Case "ab,rt"
                ÜW = "abfahrt"
                x = 6
                ' FES is called after both ÜW and x = 6 are set, so it runs with both values in
                ' place.
                FES()
            Case "adre~"
                ÜW = "adress"
                x = 6
            ' The keys "ahlus", "b0tus", "f8gus", "ladus", "l3}us", "mydus", "regus" and "ttlus"
            ' all end in "us", and each expands to text ending in "ungs".
            Case "ahlus"
                ÜW = "ahlungs"
                x = 6
            ' Appends to the key itself, so "ahndu" becomes "ahnd" plus "u" plus "ng" = "ahndung".
            Case "ahndu"
                ÜW = Fünf.value & "ng"
                x = 6
                FES()
            Case "akzct"
                ÜW = "akzent"
                x = 6
            ' The "q" comes out as "ll" in several written-out expansions here. Examples are
            ' "aqtag" to "alltag", "biq)d" to "billard", "driq#" to "drillich", "heq>k" to
            ' "helligkeit", "iqusj" to "illusion" and "koqeg" to "kolleg".
            Case "aqtag"
                ÜW = "alltag"
                x = 6
                FES()

            ' The same pass-through applies here, with no flag routine called.
            Case "basis", "beach", "birth", "blaff", "blatt", "blatz", _
                "blitz", "blubb", "board", "bonus", "bowle", "break", "brush"
                ÜW = Fünf.value
                x = 6

            ' In the written-out expansions, a "7" in the key appears as "er". Examples are
            ' "bagg7" to "bagger", "spcd7" to "spender", "nux7n" to "nummern" and "7furt" to
            ' "erfurt". The keys that append to vier.value add "er" in the same place.
            Case "bagg7"
                ÜW = "bagger"
                x = 6
            ' BKS2TXT turns every "]" into "}" before any table runs, so an input "ba])d" arrives
            ' here as "ba})d". In the written-out expansions a "}" comes out as "st", as in
            ' "ju}us" to "justus", "pf*g}" to "pfingst" and "we}7n" to "western".
            Case "ba})d"
                ÜW = "bastard"
                x = 6
            ' A ")" in the key stands for "ar" in the expansion. Examples are "bulg)" to "bulgar",
            ' "k)bid" to "karbid", "ph)ma" to "pharma" and "g)b)d" to "garbard". "moz)t" appends
            ' "art" to Drei.value.
            Case "biq)d"
                ÜW = "billard"
                x = 6
            ' A "5" comes out as "sch" in keys such as "bi5of" to "bischof", "klat5" to "klatsch",
            ' "wur5t" to "wurscht" and "5litt" to "schlitt". In keys ending in "5" it often
            ' becomes "schaft", as in "graf5" to "grafschaft".
            Case "bi5of"
                ÜW = "bischof"
                x = 6
                FES()
            Case "blczt"
                ÜW = "blindenzeit"
                x = 6
            ' This result is built from Zwei.value, not from Fünf.value, so it depends on what
            ' Zwei.value holds when this runs. The branches below that start from Drei.value or
            ' vier.value depend on those values in the same way.
            Case "bl8ff"
                ÜW = Zwei.value & "üff"
                x = 6
            ' In this Select Case, each "@", "8" and "9" in a key appears in the expansion as "ä",
            ' "ü" and "ö". For example, "bl@ff" gives "bläff", "gr8bl" gives "grübl" and "kn9pf"
            ' gives "knöpf".
            Case "bl@ff"
                ÜW = "bläff"
                x = 6
            Case "bl@tt"
                ÜW = "blätt"
                x = 6
            ' If vier.value holds "bott", the result is "bottich". A "#" also stands for "ich" in
            ' the written-out "driq#" to "drillich" and "spr#t" to "spricht".
            Case "bott#"
                ÜW = vier.value & "ich"
                x = 6
            ' BKS2TXT splits a final ")" off a word as a quotation mark before expansion. So a
            ' word that ends in "bulg)" reaches these tables without that ")". The same split
            ' applies to a final "?", ":" or "-" in keys such as "curs?", "lumb:" and "http:".
            Case "bulg)"
                ÜW = "bulgar"
                x = 6
            ' A "1" in the key comes out as "au". Examples are "b1mlg" to "baumlang", "gl1bc" to
            ' "glauben", "h1srr" to "hausherr", "kn1t5" to "knautsch" and "&l1nt" to "gelaunt".
            Case "b1mlg"
                ÜW = "baumlang"
                x = 6
            Case "b1ml|"
                ÜW = "baumläu"
                x = 6
            ' "b1m5c" and "b1m5e" differ only in their last character, and so do their expansions,
            ' "baumaschinen" and "baumaschine". A final "c" ends in "en" also in "kolbc" to
            ' "kolben" and "fr0dc" to "frieden".
            Case "b1m5c"
                ÜW = "baumaschinen"
                x = 6
            Case "b1m5e"
                ÜW = "baumaschine"
                x = 6
            Case "b1m57"
                ÜW = "baumscher"
                x = 6
            Case "b1m5u"
                ÜW = "baumschu"
                x = 6
            Case "b8rg5"
                ÜW = "bürgschaft"
                x = 6
            Case "b0tus"
                ÜW = "bietungs"
                x = 6
            Case "ctgyt"
                ÜW = "entgelt"
                x = 6
            ' The final "(" adds one more "e" than "ctgyt" does, giving "entgelte" instead of
            ' "entgelt". "gb'y(" also ends in "e", giving "gbyte".
            Case "ctgy("
                ÜW = "entgelte"
                x = 6
            Case "curs?"
                ÜW = "cursor"
                x = 6

            Case "daphn", "dbase", "debug", "depot", "dikap", "diszi", "doubl", "draht"
                ÜW = Fünf.value
                x = 6
                FeUS()

            Case "david"
                ÜW = Fünf.value
                x = 6
            Case "draht"
                ÜW = Fünf.value
                FeUS()
            ' A ":" stands for "al" in "di:og" to "dialog", "p:+dt" to "palandt", "5i$s:" to
            ' "schicksal" and ":ph?n" to "alphorn". "lumb:" and "spir:" append "al" to vier.value.
            Case "di:og"
                ÜW = "dialog"
                x = 6
            Case "de~7t"
                ÜW = "dessert"
                x = 6
            Case "domrr"
                ÜW = "domherr"
                x = 6
            ' A "y" comes out as "el" in keys such as "doppy" to "doppel", "frevy" to "frevel",
            ' "sp0gy" to "spiegel", "ctgyt" to "entgelt" and "mydus" to "meldungs". "musky"
            ' appends "el" to vier.value.
            Case "doppy"
                ÜW = "doppel"
                x = 6
                FeUS()
            Case "dre4s"
                ÜW = "drechs"
                x = 6
            Case "driq#"
                ÜW = "drillich"
                x = 6
            Case "dr@ng"
                ÜW = Zwei.value & "äng"
                x = 6
                FeUS()
            Case "dusl>"
                ÜW = "duslig"
                x = 6
            Case "d5/gy"
                ÜW = "dschungel"
                x = 6
            ' A ">" stands for "ig" in "d>it:" to "digital", "fr>id" to "frigid", "g8lt>" to
            ' "gültig", "dusl>" to "duslig" and "t@t>k" to "tätigkeit".
            Case "d>it:"
                ÜW = "digital"
                x = 6

            Case "eklip", "epiph", "epson"
                ÜW = Fünf.value
                x = 6
            ' An apostrophe in a key produces no letter. "eas'y" gives "easy", "h'ymn" gives
            ' "hymn", "o'xid" gives "oxid" and "gb'y(" gives "gbyte".
            Case "eas'y"
                ÜW = "easy"
                x = 6
            Case "egb7t"
                ÜW = "egbert"
                x = 6

            Case "faibl", _
                 "flikt", "flipp", "flirt", "fratz", "front", "fokus", "freak"
                ÜW = Fünf.value
                x = 6
            Case "filt7"
                ÜW = vier.value & "er"
                x = 6
                FeUS()
            ' If Drei.value holds "flu", this gives "flucht". A "4" comes out as "ch" in the
            ' written-out "dre4s" to "drechs", "spru4" to "spruch" and "5le4t" to "schlecht".
            Case "flu4t"
                ÜW = Drei.value & "cht"
                x = 6
                FES()
            Case "fresp"
                ÜW = "fragesprach"
                x = 6
            Case "frevy"
                ÜW = "frevel"
                x = 6
            Case "fruNG"
                ÜW = "fragung"
                x = 6
            ' The three "fr3h" keys differ only in their last character, which picks the ending.
            ' "c" gives "freiheiten", "s" gives "freiheits" and "_" gives "freiheitlich". The "3"
            ' stands for "ei", as in "fr3rr" to "freiherr".
            Case "fr3hc"
                ÜW = "freiheiten"
                x = 6
            Case "fr3hs"
                ÜW = "freiheits"
                x = 6
            Case "fr3h_"
                ÜW = "freiheitlich"
                x = 6
            Case "fr3rr"
                ÜW = "freiherr"
                x = 6
            Case "fr0dc"
                ÜW = "frieden"
                x = 6
                FES()
            Case "fr>id"
                ÜW = "frigid"
                x = 6
            Case "fr*gs"
                ÜW = "frings"
                x = 6
            Case "fugg7"
                ÜW = vier.value & "er"
                x = 6
            Case "f8gus"
                ÜW = "fügungs"
                x = 6
            Case "f9rd7"
                ÜW = "förder"
                x = 6
                FeUS()
            Case "f9rm>"
                ÜW = "förmig"
                x = 6
            Case "f?mat"
                ÜW = "format"
                x = 6
            ' A "+" stands for "an" in keys such as "f+tom" to "fantom", "isl+d" to "island",
            ' "r+dom" to "random", "w+dlu" to "wandlung" and "m+d+t" to "mandant".
            Case "f+tom"
                ÜW = "fantom"
                x = 6
            Case "f@lt>"
                ÜW = "fältig"
                x = 6
                FeUS()

            ' Unlike the pass-through groups above, each of these three keys also calls FES after
            ' ÜW and x are set.
            Case "gagat", "glatz", "griff"
                ÜW = Fünf.value
                x = 6
                FES()
            Case "gb'y("
                ÜW = "gbyte"
                x = 6
            Case "gl1bc"
                ÜW = "glauben"
                x = 6
                FES()
            Case "gl0d7"
                ÜW = "glieder"
                x = 6
                FeUS()
            Case "gl@nz"
                ÜW = "glänz"
                x = 6
            ' When AnfangGroß is nonzero, BKS2TXT uppercases the first letter of the whole word
            ' and lowercases the rest, which would turn "GmbH" into "Gmbh". With 0 the capitals
            ' stay unless WKS = 1 lowercases the word. A "$" capital requested earlier for the
            ' same word is cancelled as well.
            Case "gmb>h"
                ÜW = "GmbH"
                x = 6
                ' "GmbH" is the only expansion in this table with its own capitals, and AnfangGroß
                ' is set to 0 in this branch only.
                AnfangGroß = 0
            Case "graf5"
                ÜW = "grafschaft"
                x = 6
            ' "graph" passes through unchanged like the "g" group above, but it calls no flag
            ' routine.
            Case "graph"
                ÜW = Fünf.value
                x = 6
            Case "gr8bl"
                ÜW = "grübl"
                x = 6
            Case "gr8by"
                ÜW = "grübel"
                x = 6
            Case "gurgy"
                ÜW = "gurgel"
                x = 6
            Case "g4sp>"
                ÜW = "gleichsprachig"
                x = 6
            Case "g8ldc"
                ÜW = "gülden"
                x = 6
            Case "g8lt>"
                ÜW = "gültig"
                x = 6
            Case "g)b)d"
                ÜW = "garbard"
                x = 6

            Case "haspy"
                ÜW = "haspel"
                x = 6
            Case "hct5y"
                ÜW = "hentschel"
                x = 6
            Case "heq>k"
                ÜW = "helligkeit"
                x = 6
                FES()
            Case "hilfs"
                ÜW = Fünf.value
                x = 6
            ' If vier.value holds "hobb", this gives "hobbie". In written-out keys a "0" stands
            ' for "ie", as in "fr0dc" to "frieden", "sp0gy" to "spiegel" and "s0mcs" to "siemens".
            Case "hobb0"
                ÜW = vier.value & "ie"
                x = 6
            Case "hoe4}"
                ÜW = "hoechst"
                x = 6
            Case "holg7"
                ÜW = vier.value & "er"
                x = 6
            Case "http:"
                ÜW = Fünf.value
                x = 6
            Case "h1srr"
                ÜW = "hausherr"
                x = 6
            Case "h8rth"
                ÜW = "hürth"
                x = 6
            ' A "/" stands for "un" in "h/d7t" to "hundert", "j/gf7" to "jungfer", "spr/g" to
            ' "sprung", "urk/d" to "urkund" and "'co/t" to "count".
            Case "h/d7t"
                ÜW = "hundert"
                x = 6
            Case "h'ymn"
                ÜW = "hymn"
                x = 6
            Case "h@rmt"
                ÜW = "härmt"
                x = 6

            Case "irmtr", "islam"
                ÜW = Fünf.value
                x = 6
            Case "ik)us"
                ÜW = "ikarus"
                x = 6
            Case "isl+d"
                ÜW = "island"
                x = 6
            Case "isl@n"
                ÜW = "islän"
                x = 6
            Case "iqusj"
                ÜW = "illusion"
                x = 6
                FES()

            Case "jean-", "jugos"
                ÜW = Fünf.value
                x = 6
            Case "jugcd"
                ÜW = "jugend"
                x = 6
            Case "ju}us"
                ÜW = "justus"
                x = 6
            Case "j8rgc"
                ÜW = "jürgen"
                x = 6
            Case "j/gf7"
                ÜW = "jungfer"
                x = 6

            Case "kapsl", "kirgi", _
                 "klapp", "klith", "knopf", "knosp", "koeff", "kolum", "kratz"
                ÜW = Fünf.value
                x = 6
            Case "klat5"
                ÜW = "klatsch"
                x = 6
            Case "kl*ik"
                ÜW = "klinik"
                x = 6
            Case "klusj"
                ÜW = vier.value & "ion"
                x = 6
            ' If Drei.value holds "kna", this gives "knatsch", following the same pattern as the
            ' written-out "knut5" to "knutsch" further down.
            Case "knat5"
                ÜW = Drei.value & "tsch"
                x = 6
            Case "knir5"
                ÜW = vier.value & "sch"
                x = 6
            Case "kn1t5"
                ÜW = "knautsch"
                x = 6
            Case "kn9pf"
                ÜW = "knöpf"
                x = 6
            Case "knut5"
                ÜW = "knutsch"
                x = 6
            Case "kolbc"
                ÜW = "kolben"
                x = 6
            Case "koqeg"
                ÜW = "kolleg"
                x = 6
            Case "kr2zu"
                ÜW = "kreuzung"
                x = 6
                FES()
            ' An "x" comes out as "mm" in "kx+do" to "kommando", "nux7n" to "nummern" and "6kxcs"
            ' to "einkommens". In the last one the leading "6" stands for "ein".
            Case "kx+do"
                ÜW = "kommando"
                x = 6
            Case "k?pus"
                ÜW = "korpus"
                x = 6
            Case "k:'yp"
                ÜW = "kalyp"
                x = 6
            Case "k)bid"
                ÜW = "karbid"
                x = 6

            Case "laboe", "lepti", "loppt", "lotus"
                ÜW = Fünf.value
                x = 6
            Case "ladus"
                ÜW = "ladungs"
                x = 6
            Case "losjs"
                ÜW = "losions"
                x = 6
            Case "lumb:"
                ÜW = vier.value & "al"
                x = 6
            Case "l24tu"
                ÜW = "leuchtung"
                x = 6
                FES()
            Case "l3dc5"
                ÜW = "leidenschaft"
                x = 6
                FES()
            Case "l3}us"
                ÜW = "leistungs"
                x = 6
            Case "l8tjc"
                ÜW = "lütjen"
                x = 6
            Case "l0gc5"
                ÜW = "liegenschaft"
                x = 6
                FES()

            Case "makro", "matik", "media", "metik", "mimik", "mirko", _
                "murks", "musku"
                ÜW = Fünf.value
                x = 6
            ' BKS2TXT turns "[" into "{" before the tables run, so an input "mosl[" arrives as
            ' "mosl{". If vier.value holds "mosl", the result is "moslem".
            Case "mosl{"
                ÜW = vier.value & "em"
                x = 6
            Case "monat"
                ÜW = Fünf.value
                x = 6
                FES()
            Case "moz)t"
                ÜW = Drei.value & "art"
                x = 6
            Case "musec"
                ÜW = vier.value & "en"
                x = 6
            Case "musky"
                ÜW = vier.value & "el"
                x = 6
            Case "mutt7"
                ÜW = vier.value & "er"
                x = 6
                Fe5S()
            Case "mydus"
                ÜW = "meldungs"
                x = 6
            Case "m8sli"
                ÜW = "müsli"
                x = 6
            Case "m+d+t"
                ÜW = "mandant"
                x = 6
            Case "m*de}"
                ÜW = "mindest"
                x = 6

            Case "nux7n"
                ÜW = "nummern"
                x = 6
            Case "n8gus"
                ÜW = "nügungs"
                x = 6
            Case "n0m+d"
                ÜW = "niemand"
                x = 6
                FES()
            Case "n<tzt"
                ÜW = "nachtzeit"
                x = 6

            Case "osziq"
                ÜW = vier.value & "ll"
                x = 6
            Case "o'xid"
                ÜW = "oxid"
                x = 6

            Case "pfiff", "photo", "platt", "puzzl"
                ÜW = Fünf.value
                x = 6
            Case "patct"
                ÜW = "patent"
                x = 6
                ' Both flag routines run for "patent", with Fe0r called before FeUS.
                Fe0r()
                FeUS()
            Case "pf*g}"
                ÜW = "pfingst"
                x = 6
            Case "ph+ta"
                ÜW = "phanta"
                x = 6
            Case "ph)ma"
                ÜW = "pharma"
                x = 6
            Case "po$et"
                ÜW = "pocket"
                x = 6
            Case "ps'y4"
                ÜW = "psych"
                x = 6
            Case "p:+dt"
                ÜW = "palandt"
                x = 6
            ' Fe5 runs before FES, the same order used for "5w+g7" to "schwanger".
            Case "p)tn7"
                ÜW = "partner"
                x = 6
                Fe5()
                FES()

            ' Each of these keys also calls FeUS. A word ending in "rwth-" reaches expansion
            ' without its hyphen, because BKS2TXT splits a final "-" off as punctuation. The same
            ' holds for "jean-".
            Case "reset", "rumpf", "rwth-"
                ÜW = Fünf.value
                x = 6
                FeUS()
            Case "rad0s"
                ÜW = Drei.value & "ies"
                x = 6
            Case "regus"
                ÜW = "regungs"
                x = 6
            Case "rek?d"
                ÜW = Drei.value & "ord"
                x = 6
            Case "r8ffy"
                ÜW = "rüffel"
                x = 6
            Case "r8hru"
                ÜW = "rührung"
                x = 6
                FES()
            Case "r9ntg"
                ÜW = "röntg"
                x = 6
            Case "r+dom"
                ÜW = "random"
                x = 6

            Case "simul", "skulp", "slash", "spatz", "speed", "speer", "spion", _
                "spitz", "split", "spott", "spree", "spurt"
                ÜW = Fünf.value
                x = 6
            Case "seemn"
                ÜW = vier.value & "ann"
                x = 6
                FES()
            Case "spatl"
                ÜW = "sprachatl"
                x = 6
            Case "spcd7"
                ÜW = "spender"
                x = 6
            Case "spc}>"
                ÜW = "spenstig"
                x = 6
            ' If Drei.value holds "spe", this gives "spec". The apostrophe adds nothing, and only
            ' the "c" is kept.
            Case "spe'c"
                ÜW = Drei.value & "c"
                x = 6
            Case "spir:"
                ÜW = vier.value & "al"
                x = 6
            Case "sprcg"
                ÜW = Drei.value & "eng"
                x = 6
            Case "spro4"
                ÜW = "sproch"
                x = 6
            Case "spru4"
                ÜW = "spruch"
                x = 6
                FES()
            Case "spr3z"
                ÜW = "spreiz"
                x = 6
            Case "spr8h"
                ÜW = Drei.value & "üh"
                x = 6
            Case "spr9d"
                ÜW = Drei.value & "öd"
                x = 6
            Case "spr9s"
                ÜW = Drei.value & "ös"
                x = 6
            Case "spr/g"
                ÜW = "sprung"
                x = 6
                FES()
            Case "spr*g"
                ÜW = "spring"
                x = 6
            Case "spr#t"
                ÜW = "spricht"
                x = 6
            Case "spurc"
                ÜW = "spuren"
                x = 6
            Case "sp3su"
                ÜW = "speisung"
                x = 6
            Case "sp347"
                ÜW = "speicher"
                x = 6
                FeUS()
            Case "sp9tt"
                ÜW = "spött"
                x = 6
            Case "sp0gy"
                ÜW = "spiegel"
                x = 6
            Case "sp@tz"
                ÜW = "spätz"
                x = 6
            Case "s'ymp"
                ÜW = "symp"
                x = 6
            ' Right(…, 3) keeps the last three characters, so "s'ynt" gives "s" & "ynt" = "synt".
            Case "s'ynt"
                ÜW = "s" & Right(Fünf.value, 3)
                x = 6
            Case "s0mcs"
                ÜW = "siemens"
                x = 6
            Case "sp*dy"
                ÜW = "spindel"
                x = 6

            Case "tritt"
                ÜW = Fünf.value
                x = 6
                FES()
            ' Appends to the key itself, so "tilgu" becomes "tilgung".
            Case "tilgu"
                ÜW = Fünf.value & "ng"
                x = 6
                FES()
            ' Right(…, 2) appends "xt" to whatever Zwei.value holds, so the first part of the
            ' result does not come from Fünf.value.
            Case "te'xt"
                ÜW = Zwei.value & Right(Fünf.value, 2)
                x = 6
            Case "ttlus"
                ÜW = "ttlungs"
                x = 6
            Case "t@t>k"
                ÜW = "tätigkeit"
                x = 6

            Case "umk=r"
                ÜW = "umkehr"
                x = 6
                FeUS()
            Case "umlck"
                ÜW = "umlenk"
                x = 6
                FeUS()
            Case "uml1f"
                ÜW = Drei.value & "auf"
                x = 6
                FeUS()
            Case "urk/d"
                ÜW = "urkund"
                x = 6
                FeUS()
            Case "urt3l"
                ÜW = "urteil"
                x = 6
                ' Both flag routines run for "urteil", with FES called before FeUS.
                FES()
                FeUS()

            Case "virus", "viszi"
                ÜW = Fünf.value
                x = 6

            Case "waadt", "whirl", "whisk", "white", "wodka"
                ÜW = Fünf.value
                x = 6
            Case "we4sl"
                ÜW = "wechsl"
                x = 6
                FeUS()
            Case "we}7n"
                ÜW = "western"
                x = 6
            Case "witt7"
                ÜW = vier.value & "er"
                x = 6
                FeUS()
            Case "wur5t"
                ÜW = "wurscht"
                x = 6
            ' An "rr" stands for "herr" in "domrr" to "domherr", "fr3rr" to "freiherr", "h1srr" to
            ' "hausherr", "wytrr" to "weltherr" and "z)crr" to "zarenherr".
            Case "wytrr"
                ÜW = "weltherr"
                x = 6
                Fe5S()
            Case "w+dlu"
                ÜW = "wandlung"
                x = 6
                FES()
            Case "w+dt5"
                ÜW = "wandtschaft"
                x = 6
                FES()
            Case "w*dow"
                ÜW = "window"
                x = 6
                FES()
            Case "w@rts"
                ÜW = "wärts"
                x = 6

            Case "zibet", "zivil", "zoomt", "zurrt"
                ÜW = Fünf.value
                x = 6
            Case "zwirn"
                ÜW = Fünf.value
                x = 6
                FES()
            Case "zed7n"
                ÜW = Drei.value & "ern"
                x = 6
            Case "zw7&b"
                ÜW = "zwischenergeb"
                x = 6
            Case "zw9lf"
                ÜW = "zwölf"
                x = 6
            Case "zw+z>"
                ÜW = "zwanzig"
                x = 6
            Case "z)crr"
                ÜW = "zarenherr"
                x = 6
                Fe5S()

            ' A "3" stands for "ei" here and in "l3dc5" to "leidenschaft", "sp347" to "speicher",
            ' "urt3l" to "urteil" and ";r3t5" to "bereitschaft".
            Case "3de4s"
                ÜW = "eidechs"
                x = 6
            ' Mid(…, 2) drops the leading "4", so "4iffr" gives "ch" & "iffr" = "chiffr".
            Case "4iffr"
                ÜW = "ch" & Mid(Fünf.value, 2)
                x = 6
                Fe0r()

            ' The leading "5" is replaced by "sch": "5litt" gives "schlitt" and "5watz" gives
            ' "schwatz".
            Case "5litt", "5midt", "5naps", "5nurr", "5ritt", "5watz"
                ÜW = "sch" & Mid(Fünf.value, 2)
                x = 6
            ' Most keys ending in "u" that expand to text ending in "ung" also call FES, as this
            ' one does. "&w*nu" to "gewinnung" and "sp3su" to "speisung" do not.
            Case "5affu"
                ÜW = "schaffung"
                x = 6
                FES()
            Case "5i$s:"
                ÜW = "schicksal"
                x = 6
                FES()
            Case "5le4t"
                ÜW = "schlecht"
                x = 6
                FES()
            Case "5l8~y"
                ÜW = "schlüssel"
                x = 6
                FeUS()
            Case "5m0g~"
                ÜW = "schmiegsam"
                x = 6
            Case "5n9rk"
                ÜW = "schnörk"
                x = 6
            Case "5w+g7"
                ÜW = "schwanger"
                x = 6
                Fe5()
                FES()
            Case "5@ft>"
                ÜW = "schäftig"
                x = 6
                FeUS()
            ' The three-character prefix "5w@" is replaced as a whole by "schwä". For example,
            ' "5w@rz" gives "schwä" & "rz" = "schwärz", and "5w@tz" gives "schwätz".
            Case "5w@rz", "5w@tz"
                ÜW = "schwä" & Right(Fünf.value, 2)
                x = 6
                FeUS()

            Case "6kxcs"
                ÜW = "einkommens"
                x = 6
            Case "7furt"
                ÜW = "erfurt"
                x = 6
            Case "7}tag"
                ÜW = "ersttag"
                x = 6
                FES()
            Case "8hrus"
                ÜW = "ührungs"
                x = 6
            Case "9ffnu"
                ÜW = "öffnung"
                x = 6
                FES()
            Case "0dhol"
                ÜW = "wiederhol"
                x = 6
                FeUS()

            Case ",tspe"
                ÜW = "mitsprache"
                x = 6
            Case ":ph?n"
                ÜW = "alphorn"
                x = 6
            ' A leading ";" becomes "be" throughout this part of the table. Examples are ";fri}"
            ' to "befrist", ";legu" to "belegung" and ";tr0b" to "betrieb".
            Case ";fri}"
                ÜW = "befrist"
                x = 6
            Case ";fr3u"
                ÜW = "befreiung"
                x = 6
                FES()
            Case ";leg5"
                ÜW = "belegschaft"
                x = 6
                FES()
            Case ";legu"
                ÜW = "belegung"
                x = 6
                FES()
            Case ";redt"
                ÜW = "beredt"
                x = 6
            Case ";r3t5"
                ÜW = "bereitschaft"
                x = 6
                FES()
            Case ";samu"
                ÜW = "besamung"
                x = 6
                FES()
            Case ";tonu"
                ÜW = "betonung"
                x = 6
                FES()
            Case ";w9lk"
                ÜW = "bewölk"
                x = 6
                FeUS()
            Case ";tr0b"
                ÜW = "betrieb"
                x = 6
                FES()
            Case ";,#>u"
                ÜW = "berichtigung"
                x = 6
                FES()
            Case "+w:t5"
                ÜW = "anwaltschaft"
                x = 6
                FES()
            ' This key differs from "+w:t5" only in its third character. ")" gives "anwartschaft"
            ' where ":" gives "anwaltschaft", and both call FES.
            Case "+w)t5"
                ÜW = "anwartschaft"
                x = 6
                FES()
            Case "+&bot"
                ÜW = "angebot"
                x = 6
                FES()
            Case "*,h75"
                ÜW = "inhaberschaft"
                x = 6
            Case "/ebch"
                ÜW = "unebenheit"
                x = 6
            Case "!hdl7"
                ÜW = "händler"
                x = 6

            ' Mid(…, 2) drops the leading apostrophe, so "'club" becomes "club".
            Case "'caps", "'ceph", "'club", "'cour"
                ÜW = Mid(Fünf.value, 2)
                x = 6
            ' The literal "capt" is the same text that Mid$(Fünf.value, 2) would produce for this
            ' key.
            Case "'capt"
                ÜW = "capt"
                x = 6
            Case "'co/t"
                ÜW = "count"
                x = 6
            Case "'xibl"
                ÜW = Mid(Fünf.value, 2)
                x = 6
            Case "'qu@l"
                ÜW = "quäl"
                x = 6

            ' The leading "&" becomes "ge", so "&burt" gives "ge" & "burt" = "geburt".
            Case "&birg", "&blum", "&burt"
                ÜW = "ge" & Mid(Fünf.value, 2)
                x = 6
                FES()
            Case "&bl8m"
                ÜW = "geblüm"
                x = 6
            Case "&b8hr"
                ÜW = "gebühr"
                x = 6
            Case "&l1nt"
                ÜW = "gelaunt"
                x = 6
            Case "&n%us"
                ÜW = "genesungs"
                x = 6
            Case "&sp7r"
                ÜW = "gesperr"
                x = 6
            Case "&s+dt"
                ÜW = "gesandt"
                x = 6
            ' "&zwit" gives "ge" & "zwit" = "gezwit". Unlike the "&" group above, it calls no flag
            ' routine.
            Case "&zwit"
                ÜW = "ge" & Mid(Fünf.value, 2)
                x = 6
            Case "&w*nu"
                ÜW = "gewinnung"
                x = 6

            ' Right(…, 4) keeps everything after the leading "}", which becomes "st". For example,
            ' "}atus" gives "st" & "atus" = "status".
            Case "}atus", "}raff", "}ream", "}roph"
                ÜW = "st" & Right(Fünf.value, 4)
                x = 6
            Case "}rol4"
                ÜW = "strolch"
                x = 6
            Case "}r9mt"
                ÜW = "strömt"
                x = 6
            ' Two of the rules above combine here. "@" becomes "ä" and the apostrophe is dropped,
            ' so "@g'yp" gives "ägyp".
            Case "@g'yp"
                ÜW = "ägyp"
                x = 6

        End Select

    End Sub


End Module
