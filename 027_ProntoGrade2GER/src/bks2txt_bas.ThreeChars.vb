Partial Module bks2txt_bas
    ''' <summary>
    ''' Decodes the three-character group in Drei.value. The results go into ÜW and x, not a return
    ''' value. x is 4 when ÜW stands for all three characters and 3 when it stands only for the
    ''' first two. For example, "b+k" gives ÜW "bank" with x 4, and "aff" gives "af" with x 3.
    ''' </summary>
    Private Sub dreiA()
        ' l3 and e3 are read as parallel lists by the same index, so e3 must hold at least as many
        ' items as l3, in matching order. If a group appears twice in l3, the first index wins. An
        ' empty l3 skips the loop and leaves the whole decision to the Select Case.
        For iW = 0 To l3.Count - 1
            ' Each pass compares the group with one entry of l3 by index iW, counting up from 0
            ' and stopping at the first equal entry, so the e3 item at that same index supplies
            ' ÜW. CStr turns that e3 item into text before it is stored, so e3 may hold any items
            ' that convert to text. If l3 and e3 fall out of step, a group decodes to the
            ' expansion stored at its index in e3, whatever that is.
            If Drei.value = l3.Item(iW) Then
                ÜW = CStr(e3.Item(iW))
                ' Every group found through l3 gets x 4, however long its e3 text is. The table
                ' therefore cannot give the x 3 outcome. A group that must leave its third
                ' character uncovered, such as "aff", has to be handled by a Case below and kept
                ' out of l3, because an l3 entry would match first.
                x = 4
                ' Leaving here means the Select Case below never runs. A group found in l3
                ' therefore overrides any Case for the same text, and none of the Fe routines are
                ' called for it.
                Exit Sub
            End If
        Next iW
        ' Only the first Case whose list holds the group runs. There is no Case Else, so a group
        ' with no Case here leaves ÜW and x exactly as they were before this call.
        Select Case Drei.value
            ' Cases with x 3 set ÜW from the first two characters only. Besides this one, "ebb",
            ' "eff", the ten fr groups, "iff", "mxu", "off", "ont", "uff", "um5", "1bb" and "7bb"
            ' do the same. Every other Case that assigns x sets it to 4.
            Case "aff"
                ÜW = "af"
                x = 3
            ' Groups in this Case decode to themselves: ÜW is copied from Drei.value, so "aal"
            ' gives "aal" with x 4. The same identity rule recurs in later Cases that differ only
            ' in which follow-up routine, if any, they call, for example "ahn" and "amt" just
            ' below.
            Case "aal", "aar", "aas", "akt", "air", "akt"
                ÜW = Drei.value
                x = 4
            Case "ahn"
                ÜW = Drei.value
                x = 4
                ' The follow-up call runs only after ÜW and x have been assigned, so their new
                ' values are in place when it starts.
                FeUS()
            Case "amt"
                ÜW = Drei.value
                x = 4
                FES()
            Case "bag", "bla", "ble", "bli", "blo", "blu"
                ÜW = Drei.value
                x = 4
            Case "ba$"
                ÜW = "back"
                x = 4
            Case "baq"
                ÜW = "ball"
                x = 4
                FeUS()
            Case "bby"
                ÜW = "bbel"
                x = 4
            Case "bl1"
                ÜW = "blau"
                x = 4
            Case "bl2"
                ÜW = "bleu"
                x = 4
            Case "bl3"
                ÜW = "blei"
                x = 4
            Case "bl8"
                ÜW = "blü"
                x = 4
            Case "bl9"
                ÜW = "blö"
                x = 4
            Case "bl0"
                ÜW = "blie"
                x = 4
            Case "bl*"
                ÜW = "blin"
                x = 4
            Case "bl>"
                ÜW = "blig"
                x = 4
            Case "bl@"
                ÜW = "blä"
                x = 4
            Case "bl|"
                ÜW = "bläu"
                x = 4
            Case "bl{"
                ÜW = "blem"
                x = 4
            Case "bus"
                ÜW = Drei.value
                x = 4
                ' FeC is reached from four Cases here. In "h7z" it is followed by FES, and in the
                ' other three it is the only follow-up, always after ÜW and x have been set.
                FeC()
            Case "bu4"
                ÜW = "buch"
                x = 4
                FeUS()
            Case "b1m"
                ÜW = "baum"
                x = 4
            Case "b14"
                ÜW = "bauch"
                x = 4
            Case "b3z"
                ÜW = "beiz"
                x = 4
            Case "b7g"
                ÜW = "berg"
                x = 4
                FeUS()
            Case "b7n"
                ÜW = "bern"
                x = 4
            Case "b+d"
                ÜW = "band"
                x = 4
            Case "b+k"
                ÜW = "bank"
                x = 4
            Case "b+n"
                ÜW = "bann"
                x = 4
            ' "b)m" and "b)t" share one assignment: the fixed prefix "bar" is joined to
            ' Right(Drei.value, 1), the group's last character, giving "barm" and "bart". The many
            ' later Cases built the same way, such as "k7l" giving "kerl" or "w)b" giving "warb",
            ' rely on the last character of each listed group also being the last letter wanted in
            ' ÜW.
            Case "b)m", "b)t"
                ÜW = "bar" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "b*d"
                ÜW = "bind"
                x = 4
                FeUS()
            Case "b/t"
                ÜW = "bunt"
                x = 4
            Case "b|m"
                ÜW = "bäum"
                x = 4
            Case "cgy"
                ÜW = "engel"
                x = 4
                FES()
            Case "cnt"
                ÜW = "ennt"
                x = 4
            Case "ctz"
                ÜW = "entz"
                x = 4
            Case "dog", "dom", "duk", "dww"
                ÜW = Drei.value
                x = 4
            Case "dck"
                ÜW = "denk"
                x = 4
                FeUS()
            Case "dcz"
                ÜW = "denz"
                x = 4
                FeUS()
            Case "dr3"
                ÜW = "drei"
                x = 4
            Case "du5"
                ÜW = "dusch"
                x = 4
            Case "d34"
                ÜW = "deich"
                x = 4
            Case "d8p"
                ÜW = "düp"
                x = 4
                ' Fe0r is reached from just two groups in this routine, "d8p" here and "s?t". In
                ' both it runs after ÜW and x are set, and for "s?t" it is followed by FeUS.
                Fe0r()
            Case "d8x"
                ÜW = "dümm"
                x = 4
            ' Here the prefix has only two letters, so "d8r" becomes "dür" and "d8s" becomes
            ' "düs", three output letters for three source characters. FeC is reached for both
            ' groups, and only after ÜW and x hold these values.
            Case "d8r", "d8s"
                ÜW = "dü" & Right(Drei.value, 1)
                x = 4
                FeC()
            ' Only one group is listed, so Right(Drei.value, 1) is always "n" and ÜW is always
            ' "dien", the same text a fixed literal would give. "t0f", "r/d", "h:t", "k3m", "m)k",
            ' "w0s" and "})t" are single-group Cases written the same way, giving "tief", "rund",
            ' "halt", "keim", "mark", "wies" and "start".
            Case "d0n"
                ÜW = "die" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "d*g"
                ÜW = "ding"
                x = 4
                FeUS()
            Case "d?n"
                ÜW = "dorn"
                x = 4
            Case "d=n"
                ÜW = "dehn"
                x = 4
            Case "d)f"
                ÜW = "darf"
                x = 4
                FES()
            Case "d)m"
                ÜW = "darm"
                x = 4
                FES()
            Case "d/g"
                ÜW = "dung"
                x = 4
            Case "d@4"
                ÜW = "däch"
                x = 4
                FES()
            Case "d|m"
                ÜW = "däum"
                x = 4
            Case "d#t"
                ÜW = "dicht"
                x = 4
                ' When a group calls more than one Fe routine, they run in the order written here.
                FES()
                FeUS()
            ' Left(Drei.value, 2) takes the first two characters, so "ebb" gives "eb" and "eff"
            ' gives "ef". With x 3, the doubled third letter is not counted as covered.
            Case "ebb", "eff"
                ÜW = Left(Drei.value, 2)
                x = 3
            Case "egg", "ehr"
                ÜW = Drei.value
                x = 4
            Case "e4t"
                ÜW = "echt"
                x = 4
            ' All ten groups give only "fr" with x 3. The third character is not decoded by this
            ' match.
            Case "fra", "fri", "fro", "fru", "fr?", "fr@", "fr8", "fr9", "fr0", "fr|"
                ÜW = "fr"
                x = 3
            Case "fts"
                ÜW = Drei.value
                x = 4
            ' ÜW can hold letters that appear nowhere in the group. "ffn" gives "hoffn", with "ho"
            ' before the group's own letters, and "rrn" and "srr" further down give "herrn" and
            ' "sherr". x is still 4, because it counts source characters covered, not letters
            ' produced.
            Case "ffn"
                ÜW = "hoffn"
                x = 4
                FeUS()
            ' ÜW here is built from Zwei.value, which this routine reads but never sets, so the
            ' result depends on what the caller left in Zwei. If Zwei.value held "fa", ÜW would
            ' become "fass". The same dependence holds for "iff", "ph?" and "ph:", the only other
            ' Cases that read Zwei.value.
            Case "fa~"
                ÜW = Zwei.value & "ss"
                x = 4
                FeUS()
            Case "fd5"
                ÜW = "freundschaft"
                x = 4
                FES()
            Case "fe}"
                ÜW = "fest"
                x = 4
            Case "fi5"
                ÜW = "fisch"
                x = 4
            Case "fqs"
                ÜW = "falls"
                x = 4
            ' These fr groups are not in the x 3 list above, so each is decoded in full. "fr1"
            ' gives "frau" with x 4, whereas "fr8" from that list yields only "fr" with x 3.
            ' Whether the third character is decoded therefore depends on the exact character, not
            ' on the shared "fr" start.
            Case "fr{"
                ÜW = "frem"
                x = 4
            Case "fr+"
                ÜW = "fran"
                x = 4
            Case "fr<"
                ÜW = "frach"
                x = 4
            Case "fr1"
                ÜW = "frau"
                x = 4
            Case "fr2"
                ÜW = "freu"
                x = 4
            Case "fr3"
                ÜW = "frei"
                x = 4
            Case "fyd", "fys"
                ÜW = "fel" & Right(Drei.value, 1)
                x = 4
            Case "f6d"
                ÜW = "feind"
                x = 4
                FeUS()
            Case "f7n"
                ÜW = "fern"
                x = 4
                FeUS()
            Case "f=l"
                ÜW = "fehl"
                x = 4
                FeUS()
                FES()
            Case "f?m", "f?t"
                ÜW = "for" & Right(Drei.value, 1)
                x = 4
            Case "f*d"
                ÜW = "find"
                x = 4
                FeUS()
            Case "f+g"
                ÜW = "fang"
                x = 4
                FeUS()
            Case "f/k"
                ÜW = "funk"
                x = 4
            Case "f:t", "f:z"
                ÜW = "fal" & Right(Drei.value, 1)
                x = 4
                FeUS()
                FES()
            Case "f:5"
                ÜW = "falsch"
                x = 4
            Case "f@d"
                ÜW = "fäd"
                x = 4
            Case "gas", "gut"
                ÜW = Drei.value
                x = 4
                FeUS()
            Case "ga}"
                ÜW = "gast"
                x = 4
            Case "gyd"
                ÜW = "geld"
                x = 4
            Case "g3z"
                ÜW = "geiz"
                x = 4
            Case "g8q"
                ÜW = "güll"
                x = 4
            Case "g8t"
                ÜW = "güt"
                x = 4
                FeUS()
            Case "g8("
                ÜW = "güte"
                x = 4
            Case "g9t"
                ÜW = "göt"
                x = 4
            Case "g+g", "g+s"
                ÜW = "gan" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "g|l"
                ÜW = "gäul"
                x = 4
            Case "htm", "hot", "hut"
                ÜW = Drei.value
                x = 4
                FES()
            Case "hol"
                ÜW = Drei.value
                x = 4
                FeUS()
            Case "hex"
                ÜW = "hemm"
                x = 4
                FeUS()
            Case "hym"
                ÜW = "helm"
                x = 4
            Case "h1c"
                ÜW = "hauen"
                x = 4
                ' Besides ÜW and x, this case also sets xx. The only other case in this routine
                ' that does so is "mi~".
                xx = 123
            Case "h1t"
                ÜW = "haut"
                x = 4
            Case "h3m", "h3z"
                ÜW = "hei" & Right(Drei.value, 1)
                x = 4
                ' FeX is called from four Cases in this routine. For "h3m" and "h3z" it follows
                ' the assignment directly. In "sp)" it runs after FeUS, in "z2g" before FeUS, and
                ' "z34" calls it alone.
                FeX()
            Case "h7z"
                ÜW = "herz"
                x = 4
                FeC()
                FES()
            Case "h9r"
                ÜW = "hör"
                x = 4
            Case "h:b"
                ÜW = "halb"
                x = 4
            Case "h:t"
                ÜW = "hal" & Right(Drei.value, 1)
                x = 4
                FES()
                FeUS()
            Case "h/d"
                ÜW = "hund"
                x = 4
                FES()
            Case "h+s"
                ÜW = "hans"
                x = 4
            Case "h)m", "h)n", "h)t"
                ÜW = "har" & Right(Drei.value, 1)
                x = 4
            Case "h?n"
                ÜW = "horn"
                x = 4
            Case "h>h"
                ÜW = "high"
                x = 4
            Case "h|f", "h|s"
                ÜW = "häu" & Right(Drei.value, 1)
                x = 4
            Case "h@s"
                ÜW = "häs"
                x = 4
            Case "h{d"
                ÜW = "hemd"
                x = 4
            Case "ium"
                ÜW = Drei.value
                x = 4
            ' "ebb" and "eff" take their first two letters from Drei.value, but this Case copies
            ' Zwei.value whole. ÜW therefore equals "if" only when Zwei.value holds exactly that
            ' text. x 3 is set either way.
            Case "iff"
                ÜW = Zwei.value
                x = 3
            ' "irn" is written out as a literal, which equals Drei.value in this Case, so ÜW is
            ' the group itself.
            Case "irn"
                ÜW = "irn"
                x = 4
                ' Fet is called only from this Case in this routine, and only after ÜW and x have
                ' been set.
                Fet()
            Case "isj"
                ÜW = "ision"
                x = 4
                FES()
            Case "itz"
                ÜW = Drei.value
                x = 4
            Case "i2r"
                ÜW = "ieur"
                x = 4
            Case "jet", "job"
                ÜW = Drei.value
                x = 4
            Case "jal"
                ÜW = "ional"
                x = 4
            Case "jeq"
                ÜW = "ionell"
                x = 4
            Case "j/g"
                ÜW = "jung"
                x = 4
            Case "kon", "kuh", "kur"
                ÜW = Drei.value
                x = 4
            Case "kcn"
                ÜW = "kenn"
                x = 4
                FeUS()
            ' "kMM" is the only group here that contains capital letters, yet ÜW is the lower-case
            ' "komm". Whether a group typed with different letter case also reaches this Case
            ' depends on the Option Compare mode that governs string comparison in Select Case.
            Case "kMM"
                ÜW = "komm"
                x = 4
            Case "ko4"
                ÜW = "koch"
                x = 4
            Case "ktj"
                ÜW = "ktion"
                x = 4
                FES()
            Case "k1f"
                ÜW = "kauf"
                x = 4
                FES()
            Case "k3m"
                ÜW = "kei" & Right(Drei.value, 1)
                x = 4
            Case "k7l", "k7n"
                ÜW = "ker" & Right(Drei.value, 1)
                x = 4
            Case "k9n"
                ÜW = "kön"
                x = 4
            Case "k=r"
                ÜW = "kehr"
                x = 4
                FES()
            Case "k*d", "k*g"
                ÜW = "kin" & Right(Drei.value, 1)
                x = 4
            Case "k?b", "k?n"
                ÜW = "kor" & Right(Drei.value, 1)
                x = 4
            Case "k+t"
                ÜW = "kant"
                x = 4
            Case "k:k", "k:t"
                ÜW = "kal" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "k/d"
                ÜW = "kund"
                x = 4
                FeUS()
            Case "leg", "lis", "lob", "log", "los", "low"
                ÜW = Drei.value
                x = 4
                FeUS()
            Case "lag"
                ÜW = Drei.value
                x = 4
                FES()
                FeUS()
            Case "lok"
                ÜW = Drei.value
                x = 4
            Case "lck"
                ÜW = "lenk"
                x = 4
                FeUS()
            Case "lo4"
                ÜW = "loch"
                x = 4
                FeUS()
            Case "lu}"
                ÜW = "lust"
                x = 4
            Case "l1b", "l1f", "l1s", "l1t"
                ÜW = "lau" & Right(Drei.value, 1)
                x = 4
                FES()
                FeUS()
            Case "l15"
                ÜW = "lausch"
                x = 4
            Case "l3d", "l3p", "l3t"
                ÜW = "lei" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "l7n"
                ÜW = "lern"
                x = 4
            Case "l9t"
                ÜW = "löt"
                x = 4
            Case "l95"
                ÜW = "lösch"
                x = 4
                FeUS()
            Case "l0b", "l0d"
                ÜW = "lie" & Right(Drei.value, 1)
                x = 4
            Case "l=n"
                ÜW = "lehn"
                x = 4
                FeUS()
            Case "l=r"
                ÜW = "lehr"
                x = 4
            Case "l+d", "l+g"
                ÜW = "lan" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "l+z"
                ÜW = "lanz"
                x = 4
            Case "l*g", "l*k"
                ÜW = "lin" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "l@d"
                ÜW = "läd"
                x = 4
            Case "l#t"
                ÜW = "licht"
                x = 4
                FeUS()
            Case "map", "mpf"
                ÜW = Drei.value
                x = 4
            Case "mct"
                ÜW = "ment"
                x = 4
            Case "me~"
                ÜW = "mess"
                x = 4
                FeUS()
            Case "mi5"
                ÜW = "misch"
                x = 4
                FeUS()
            Case "mi~"
                ÜW = "miss"
                x = 4
                ' The same 123 is stored as for "h1c". This routine never clears xx, so after any
                ' other group xx keeps whatever value an earlier call or the caller left in it.
                xx = 123
            Case "mn5"
                ÜW = "mannschaft"
                x = 4
                FES()
            Case "mxu"
                ÜW = "mnis"
                ' x follows how many source characters ÜW covers, not how long ÜW is. Here four
                ' output letters still give x 3, while "xth" later yields the seven letters
                ' "mmtheit" with x 4.
                x = 3
            Case "myk"
                ÜW = "melk"
                x = 4
                FeC()
            Case "m7k"
                ÜW = "merk"
                x = 4
                FeUS()
            Case "m8h", "m8n"
                ÜW = "mü" & Right(Drei.value, 1)
                x = 4
            Case "m9n"
                ÜW = "mön"
                x = 4
            Case "m0f", "m0t"
                ÜW = "mie" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "m/d"
                ÜW = "mund"
                x = 4
                ' Fe5 runs before FES for "m/d". Fe5 is also called for "?g+", where it is the
                ' only follow-up.
                Fe5()
                FES()
            Case "m?d"
                ÜW = "mord"
                x = 4
                FES()
                FeUS()
            Case "m)k"
                ÜW = "mar" & Right(Drei.value, 1)
                x = 4
            ' One group can expand to a whole word. "m_k" yields the eleven letters "möglichkeit",
            ' "5>k" yields "schwierigkeit" and "fd5" yields "freundschaft", all with x 4.
            Case "m_k"
                ÜW = "möglichkeit"
                x = 4
            Case "m@d", "m@h"
                ÜW = "mä" & Right(Drei.value, 1)
                x = 4
            Case "m@n"
                ÜW = "män"
                x = 4
            Case "m|s"
                ÜW = "mäus"
                x = 4
            Case "m{o"
                ÜW = "memo"
                x = 4
            Case "nik", "nnt", "not"
                ÜW = Drei.value
                x = 4
            Case "ncn"
                ÜW = "nenn"
                x = 4
                FeUS()
            Case "n2n"
                ÜW = "neun"
                x = 4
            Case "n7v"
                ÜW = "nerv"
                x = 4
            Case "n)r"
                ÜW = "narr"
                x = 4
            Case "n?d", "n?m"
                ÜW = "nor" & Right(Drei.value, 1)
                x = 4
            Case "n<t"
                ÜW = "nacht"
                x = 4
                FES()
                FeUS()
            Case "old", "os-", "otz"
                ÜW = Drei.value
                x = 4
            Case "off"
                ÜW = "of"
                x = 3
            ' The trailing "t" is not covered, because x is 3.
            Case "ont"
                ÜW = "on"
                x = 3
            Case "put"
                ÜW = Drei.value
                x = 4
            Case "pa~"
                ÜW = "pass"
                x = 4
                FeUS()
            Case "pa$"
                ÜW = "pack"
                x = 4
                FeUS()
            Case "phy"
                ÜW = "phel"
                x = 4
            ' "ph?" and "ph:" append a fixed ending to Zwei.value rather than to a prefix taken
            ' from Drei.value. With Zwei.value "ph" they would give "phor" and "phal". Both set x
            ' 4, so the whole group counts as covered.
            Case "ph?"
                ÜW = Zwei.value & "or"
                x = 4
            Case "ph:"
                ÜW = Zwei.value & "al"
                x = 4
            Case "pl+"
                ÜW = "plan"
                x = 4
                FeUS()
            Case "pp#"
                ÜW = "ppich"
                x = 4
            Case "pyz"
                ÜW = "pelz"
                x = 4
            Case "p3t"
                ÜW = "peit"
                x = 4
            Case "p0k", "p0p"
                ÜW = "pie" & Right(Drei.value, 1)
                x = 4
            Case "p*g"
                ÜW = "ping"
                x = 4
            Case "p*s"
                ÜW = "pins"
                x = 4
            Case "p?t"
                ÜW = "port"
                x = 4
            Case "p)k"
                ÜW = "park"
                x = 4
            Case "p<t"
                ÜW = "pacht"
                x = 4
                FeUS()
            Case "p:m"
                ÜW = "palm"
                x = 4
            ' These q groups expand to text that starts with "ll": "qon" gives "llon", "q0r" gives
            ' "llier" and "q*g" gives "lling", each with x 4.
            Case "qon"
                ÜW = "llon"
                x = 4
            Case "q0r"
                ÜW = "llier"
                x = 4
            Case "q*g"
                ÜW = "lling"
                x = 4
            Case "rad", "rat", "roh", "rot", "ruf", "rum"
                ÜW = Drei.value
                x = 4
                FeUS()
            Case "ra5"
                ÜW = "rasch"
                x = 4
            Case "rcz"
                ÜW = "renz"
                x = 4
            Case "re$"
                ÜW = "reck"
                x = 4
            Case "rrn"
                ÜW = "herrn"
                x = 4
            Case "rtk"
                ÜW = "rtechnik"
                x = 4
            Case "r1m", "r1n"
                ÜW = "rau" & Right(Drei.value, 1)
                x = 4
            Case "r15"
                ÜW = "rausch"
                x = 4
            Case "r3b", "r3m", "r3t", "r3z"
                ÜW = "rei" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "r34"
                ÜW = "reich"
                x = 4
                FES()
            Case "r6>"
                ÜW = "reinig"
                x = 4
                FeUS()
            Case "r8}"
                ÜW = "rüst"
                x = 4
                FeUS()
            Case "r0b", "r0s"
                ÜW = "rie" & Right(Drei.value, 1)
                x = 4
            Case "r+d", "r+g", "r+k"
                ÜW = "ran" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "r/d"
                ÜW = "run" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "r*g"
                ÜW = "ring"
                x = 4
            Case "r=a"
                ÜW = "reha"
                x = 4
            Case "r|m", "r|s"
                ÜW = "räu" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "sil", "sub"
                ÜW = Drei.value
                x = 4
            Case "sck"
                ÜW = "senk"
                x = 4
                FeUS()
            Case "sjs"
                ÜW = "sions"
                x = 4
            Case "spa", "spo", "spu"
                ÜW = Drei.value
                x = 4
            Case "sp0"
                ÜW = "spie"
                x = 4
            Case "sp:"
                ÜW = "spal"
                x = 4
            Case "sp?"
                ÜW = "spor"
                x = 4
            Case "sp)"
                ÜW = "spar"
                x = 4
                FeUS()
                FeX()
            Case "sp@"
                ÜW = "spä"
                x = 4
            Case "srr"
                ÜW = "sherr"
                x = 4
            Case "ssp"
                ÜW = "ssprach"
                x = 4
            Case "su4"
                ÜW = "such"
                x = 4
                FeUS()
                FES()
            Case "s1g", "s1l"
                ÜW = "sau" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "s3f", "s3l"
                ÜW = "sei" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "s0g"
                ÜW = "sieg"
                x = 4
            Case "s*n", "s*t"
                ÜW = "sin" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "s?g", "s?p"
                ÜW = "sor" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "s?t"
                ÜW = "sort"
                x = 4
                Fe0r()
                FeUS()
            Case "s=n"
                ÜW = "sehn"
                x = 4
            Case "s+d", "s+g"
                ÜW = "san" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "s#t"
                ÜW = "sicht"
                x = 4
                FES()
            Case "s#7"
                ÜW = "sicher"
                x = 4
                ' FeHS appears only in this Case of the routine, where it runs ahead of FeUS.
                FeHS()
                FeUS()
            Case "s|m"
                ÜW = "säum"
                x = 4
                FeUS()
            Case "til", "tiv", "ton", "top", "tsl", "tur"
                ÜW = Drei.value
                x = 4
            Case "tag", "tum"
                ÜW = Drei.value
                x = 4
                FES()
                FeUS()
            Case "ti5"
                ÜW = "tisch"
                x = 4
            Case "tjc"
                ÜW = "tionen"
                x = 4
            Case "tjs"
                ÜW = "tions"
                x = 4
            Case "tj:"
                ÜW = "tional"
                x = 4
            Case "t15"
                ÜW = "tausch"
                x = 4
            Case "t3l"
                ÜW = "teil"
                x = 4
                FeUS()
                FES()
            Case "t8m", "t8r"
                ÜW = "tü" & Right(Drei.value, 1)
                x = 4
            Case "t9n"
                ÜW = "tön"
                x = 4
            Case "t0f"
                ÜW = "tie" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "t)n"
                ÜW = "tarn"
                x = 4
                FeUS()
            Case "t+z"
                ÜW = "tanz"
                x = 4
            Case "t|5"
                ÜW = "täusch"
                x = 4
                FeUS()
            Case "t@l", "t@n"
                ÜW = "tä" & Right(Drei.value, 1)
                x = 4
            Case "ubb", "uhr"
                ÜW = Drei.value
                x = 4
            Case "utz"
                ÜW = Drei.value
                x = 4
            Case "uce"
                ' This group is decoded only when the whole word wort is exactly these three
                ' characters. Otherwise nothing is assigned, and ÜW and x keep their earlier
                ' values.
                If wort = Drei.value Then
                    ÜW = "ungene"
                    x = 4
                End If
            ' Select Case stops at the first matching Case, so a group like "uc7" whose inner test
            ' fails is not passed on to any later Case. It leaves the routine with ÜW and x as
            ' they were. The same holds for "uce", "uc%" and ":tu".
            Case "uc7"
                If wort = Drei.value Then
                    ÜW = "ungener"
                    x = 4
                End If
            Case "uc%"
                If wort = Drei.value Then
                    ÜW = "ungenes"
                    x = 4
                End If
            Case "uff"
                ÜW = "uf"
                x = 3
            Case "um5"
                ÜW = "um"
                x = 3
            Case "v3l"
                ÜW = "veil"
                x = 4
            Case "v0r"
                ÜW = "vier"
                x = 4
            Case "was", "web"
                ÜW = Drei.value
                x = 4
            Case "wa5"
                ÜW = "wasch"
                x = 4
                FeUS()
            Case "whu"
                ÜW = "wahrung"
                x = 4
                FES()
            Case "wh~"
                ÜW = "wahrsam"
                x = 4
            Case "wyt"
                ÜW = "welt"
                x = 4
            Case "w3b", "w3h", "w3t", "w3z"
                ÜW = "wei" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "w7b", "w7f", "w7n", "w7t"
                ÜW = "wer" & Right(Drei.value, 1)
                x = 4
                FES()
                FeUS()
            ' "w7k" follows the same "wer" plus last-character rule as the four groups above and
            ' gives "werk". It has its own Case because FES is followed by Fe5S instead of FeUS.
            Case "w7k"
                ÜW = "werk"
                x = 4
                FES()
                ' Fe5S follows FES here. Its only other caller in this routine is "3gc", where it
                ' runs alone.
                Fe5S()
            Case "w9l"
                ÜW = "wöl"
                x = 4
            Case "w0s"
                ÜW = "wie" & Right(Drei.value, 1)
                x = 4
            Case "w:d", "w:z"
                ÜW = "wal" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "w+d"
                ÜW = "wand"
                x = 4
                FES()
            Case "w/d"
                ÜW = "wund"
                x = 4
                FeUS()
            Case "w/5"
                ÜW = "wunsch"
                x = 4
            Case "w=r"
                ÜW = "wehr"
                x = 4
            Case "w?k", "w?t"
                ÜW = "wor" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "w*d", "w*z"
                ÜW = "win" & Right(Drei.value, 1)
                x = 4
                FeUS()
            ' Four groups share one rule, "war" plus the last character, so "w)b", "w)m", "w)n"
            ' and "w)p" give "warb", "warm", "warn" and "warp". FeUS then runs for all four.
            Case "w)b", "w)m", "w)n", "w)p"
                ÜW = "war" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "w>7"
                ÜW = "weniger"
                x = 4
            Case "w@g", "w@n"
                ÜW = "wä" & Right(Drei.value, 1)
                x = 4
            Case "w#c"
                ÜW = "wichen"
                x = 4
            Case "w#t"
                ÜW = "wicht"
                x = 4
                FES()
            Case "w%c"
                ÜW = "wesen"
                x = 4
                FES()
            Case "xth"
                ÜW = "mmtheit"
                x = 4
            Case "zug", "zwe"
                ÜW = Drei.value
                x = 4
                FES()
            Case "zct"
                ÜW = "zent"
                x = 4
            Case "ze4"
                ÜW = "zech"
                x = 4
            Case "ztu"
                ÜW = "zeitung"
                x = 4
            Case "zw3"
                ÜW = "zwei"
                x = 4
            Case "zw0"
                ÜW = "zwie"
                x = 4
            Case "zyt"
                ÜW = "zelt"
                x = 4
            Case "z2g"
                ÜW = "zeug"
                x = 4
                FeX()
                FeUS()
            Case "z3g"
                ÜW = "zeig"
                x = 4
            Case "z34"
                ÜW = "zeich"
                x = 4
                FeX()
            Case "z7r"
                ÜW = "zerr"
                x = 4
                FeUS()
            ' "zie" plus the final character gives "zieh" for "z0h", "ziel" for "z0l", "ziem" for
            ' "z0m" and "zier" for "z0r", and each is followed by FeUS.
            Case "z0h", "z0l", "z0m", "z0r"
                ÜW = "zie" & Right(Drei.value, 1)
                x = 4
                FeUS()
            ' The prefix here is "zeh", so "z=n" gives "zehn" and "z=r" gives "zehr". No follow-up
            ' routine runs.
            Case "z=n", "z=r"
                ÜW = "zeh" & Right(Drei.value, 1)
                x = 4
            Case "z)t"
                ÜW = "zart"
                x = 4
            Case "z*s"
                ÜW = "zins"
                x = 4
            Case "z?n"
                ÜW = "zorn"
                x = 4
            Case "z|m", "z|n"
                ÜW = "zäu" & Right(Drei.value, 1)
                x = 4
            Case "z@h"
                ÜW = "zäh"
                x = 4
            ' ÜW has three letters here, "aub", yet x is 3. Only two source characters are counted
            ' as covered, and the final "b" of the group is not. "7bb" below works the same way,
            ' giving "erb" with x 3.
            Case "1bb"
                ÜW = "aub"
                x = 3
            Case "3gc"
                ÜW = "eigen"
                x = 4
                Fe5S()
            Case "4ef"
                ÜW = "chef"
                x = 4
            Case "4ip"
                ÜW = "chip"
                x = 4
            Case "41f"
                ÜW = "chauf"
                x = 4
            Case "4)t"
                ÜW = "chart"
                x = 4
            ' Right(Drei.value, 2) keeps the last two characters, so "5af" becomes "schaf", "5il"
            ' becomes "schil" and "5uh" becomes "schuh". The next Case applies the same text rule
            ' to "5on" and "5ul" but calls FeUS instead of FES, so the groups are split across two
            ' Cases.
            Case "5af", "5am", "5il", "5ub", "5uh"
                ÜW = "sch" & Right(Drei.value, 2)
                x = 4
                FES()
            Case "5on", "5ul"
                ÜW = "sch" & Right(Drei.value, 2)
                x = 4
                FeUS()
            Case "5aq"
                ÜW = "schall"
                x = 4
            Case "5ck"
                ÜW = "schenk"
                x = 4
                FeUS()
            Case "5w6"
                ÜW = "schwein"
                x = 4
                FES()
            Case "51m"
                ÜW = "schaum"
                x = 4
            Case "53d"
                ÜW = "scheid"
                x = 4
                FeUS()
            Case "57z"
                ÜW = "scherz"
                x = 4
            Case "58t"
                ÜW = "schüt"
                x = 4
            Case "59n"
                ÜW = "schön"
                x = 4
            Case "50f", "50l"
                ÜW = "schie" & Right(Drei.value, 1)
                x = 4
            Case "5>k"
                ÜW = "schwierigkeit"
                x = 4
                FES()
            Case "5:t"
                ÜW = "schalt"
                x = 4
                FeUS()
            Case "5?n"
                ÜW = "schorn"
                x = 4
            Case "5#t"
                ÜW = "schicht"
                x = 4
                FES()
                FeUS()
            Case "5@l"
                ÜW = "schäl"
                x = 4
            Case "5|m"
                ÜW = "schäum"
                x = 4
                FeUS()
            Case "6b1"
                ÜW = "einbau"
                x = 4
            Case "7bb"
                ÜW = "erb"
                x = 3
            Case "7dc"
                ÜW = "erden"
                x = 4
            Case "7n}"
                ÜW = "ernst"
                x = 4
            Case "7up"
                ÜW = "erup"
                x = 4
            Case "8n5"
                ÜW = "ünsch"
                x = 4
            Case "8pf"
                ÜW = "üpf"
                x = 4
            Case "8tz"
                ÜW = "ütz"
                x = 4
            Case "8n}"
                ÜW = "ünst"
                x = 4
            Case "9ff"
                ÜW = "öff"
                x = 4
            Case "9rg"
                ÜW = "örg"
                x = 4
            Case "9rt"
                ÜW = "ört"
                x = 4
            Case "9ru"
                ÜW = "örung"
                x = 4
                FES()
            Case "9s4"
                ÜW = "ösch"
                x = 4
            Case "0rt"
                ÜW = "iert"
                x = 4
            Case ",~u"
                ÜW = "sprechung"
                x = 4
                FES()
            Case "=nt"
                ÜW = "ehnt"
                x = 4
            Case "=rt"
                ÜW = "ehrt"
                x = 4
            ' Two-character tails again: "+gs" gives "angs" and "+ti" gives "anti". "+nt" below
            ' yields "annt", with one more "n" than this rule would give.
            Case "+gs", "+ti"
                ÜW = "an" & Right(Drei.value, 2)
                x = 4
            Case "+is"
                ÜW = "anis"
                x = 4
            Case "+nt"
                ÜW = "annt"
                x = 4
            Case "/ft"
                ÜW = "unft"
                x = 4
                FES()
            Case "?g+"
                ÜW = "organ"
                x = 4
                Fe5()
            Case "*d7"
                ÜW = "inder"
                x = 4
                FeUS()
            Case "*f?"
                ÜW = "infor"
                x = 4
            Case "*nt"
                ÜW = "innt"
                x = 4
            Case ")bs"
                ÜW = "arbeits"
                x = 4
            Case ")b0"
                ÜW = "arbie"
                x = 4
            Case ")on"
                ÜW = "aron"
                x = 4
                FES()
            Case ")zt"
                ÜW = "arzt"
                x = 4
            Case ":pt"
                ÜW = "alpt"
                x = 4
            Case ":t7"
                ÜW = "alter"
                x = 4
                FES()
            Case ":1n"
                ÜW = "alaun"
                x = 4
            Case ":0r"
                ÜW = "alier"
                x = 4
            Case ":)m"
                ÜW = "alarm"
                x = 4
            Case ":tu"
                ' The ending is decoded only when wort does not end in "G". An empty wort also
                ' passes this test. When the test fails, ÜW and x are left untouched.
                If Right(wort, 1) <> "G" Then
                    ÜW = "altung"
                    x = 4
                End If
            ' The hyphens are kept on both sides of the word, so the three-character group "-0-"
            ' becomes the five-character "-die-".
            Case "-0-"
                ÜW = "-die-"
                x = 4
            Case "-=-"
                ÜW = "-mehr-"
                x = 4
            Case ";tt"
                ÜW = "bett"
                x = 4
            Case ";,#"
                ÜW = "bericht"
                x = 4
                FES()
            Case ";fr"
                ÜW = "befrag"
                x = 4
                FeUS()
            ' "ä" plus the last two characters gives "ämt" for "@mt" and "ärm" for "@rm". "@ff"
            ' and "@tz" further down use the same rule in a Case of their own, giving "äff" and
            ' "ätz".
            Case "@mt", "@rm"
                ÜW = "ä" & Right(Drei.value, 2)
                x = 4
            Case "@nd"
                ÜW = "änd"
                x = 4
            Case "@rz"
                ÜW = "ärz"
                x = 4
            Case "!d$"
                ÜW = "drück"
                x = 4
                FeUS()
            Case "!fq"
                ÜW = "fäll"
                x = 4
            Case "!gd"
                ÜW = "gründ"
                x = 4
                FeUS()
            Case "!gw"
                ÜW = "gegenwärt"
                x = 4
            Case "!gz"
                ÜW = "gänz"
                x = 4
                FeUS()
            Case "!g~"
                ÜW = "größ"
                x = 4
            Case "!hd"
                ÜW = "händ"
                x = 4
            Case "!hf"
                ÜW = "häft"
                x = 4
            Case "!hp"
                ÜW = "häupt"
                x = 4
            Case "!jr"
                ÜW = "jähr"
                x = 4
                FeUS()
            Case "!kf"
                ÜW = "kräft"
                x = 4
            Case "!kp"
                ÜW = "kapitäl"
                x = 4
            Case "!kx"
                ÜW = "kömm"
                x = 4
            Case "!kz"
                ÜW = "kürz"
                x = 4
                FeUS()
            Case "!lg"
                ÜW = "läng"
                x = 4
                FES()
            Case "!mn"
                ÜW = "männ"
                x = 4
            Case "!nm"
                ÜW = "nähm"
                x = 4
            Case "!ns"
                ÜW = "ations"
                x = 4
            Case "!nt"
                ÜW = "natür"
                x = 4
            Case "!nz"
                ÜW = "nütz"
                x = 4
            Case "!pn"
                ÜW = "persön"
                x = 4
            Case "!pt"
                ÜW = "pünkt"
                x = 4
            Case "!pz"
                ÜW = "plätz"
                x = 4
            Case "!q>"
                ÜW = "völlig"
                x = 4
            Case "!rd"
                ÜW = "fährd"
                x = 4
                FeUS()
            Case "!sg"
                ÜW = "säg"
                x = 4
            Case "!sp"
                ÜW = "spräch"
                x = 4
                FES()
            Case "!sz"
                ÜW = "sätz"
                x = 4
            Case "!tg"
                ÜW = "träg"
                x = 4
            Case "!}>"
                ÜW = "ständig"
                x = 4
                FeUS()
            Case "!vk"
                ÜW = "völk"
                x = 4
            Case "!wh"
                ÜW = "währ"
                x = 4
                FeUS()
            Case "!zl"
                ÜW = "zähl"
                x = 4
            Case "!5z"
                ÜW = "schätz"
                x = 4
                FeUS()
            Case "!5g"
                ÜW = "schläg"
                x = 4
            Case "!,~"
                ÜW = "/ent" ' Normal "ent"
                x = 4
            Case "@ff", "@tz"
                ÜW = "ä" & Right(Drei.value, 2)
                x = 4
            Case ">ks"
                ÜW = "igkeits"
                x = 4
            ' Inside a VB string a doubled quote is one quote character, so both groups are three
            ' characters long, starting with a quote mark.
            Case """+$", """+>"
                ÜW = "+"
                ' Three source characters yield the single character "+", while x still reports
                ' all three as covered. The "'*$" and "'*>" groups at the end do the same with
                ' "*".
                x = 4
            Case "~js"
                ÜW = "ssions"
                x = 4
            Case "&bl"
                ÜW = "gebl"
                x = 4
            Case "&sp"
                ÜW = "gesp"
                x = 4
            Case "&ss"
                ÜW = "gebesser"
                x = 4
            Case "_kc"
                ÜW = "lichkeiten"
                x = 4
            Case "_ks"
                ÜW = "lichkeits"
                x = 4
            ' "st" plus the last two characters gives "stil" for "}il", "stop" for "}op" and
            ' "stuf" for "}uf". FeUS runs for all six groups.
            Case "}il", "}ol", "}on", "}op", "}rg", "}uf"
                ÜW = "st" & Right(Drei.value, 2)
                x = 4
                FeUS()
            Case "}e4"
                ÜW = "stech"
                x = 4
            Case "}ix"
                ÜW = "stimm"
                x = 4
                FeUS()
            Case "}i$"
                ÜW = "stick"
                x = 4
                FeUS()
            Case "}r2"
                ÜW = "streu"
                x = 4
                FeUS()
            Case "}r#"
                ÜW = "strich"
                x = 4
            Case "}yz"
                ÜW = "stelz"
                x = 4
            ' "stau" plus the final character gives "staub" for "}1b" and "staun" for "}1n", with
            ' x 4 and no follow-up routine.
            Case "}1b", "}1n"
                ÜW = "stau" & Right(Drei.value, 1)
                x = 4
            Case "}1u", "}1n"
                ÜW = "stauung"
                x = 4
            Case "}27"
                ÜW = "steuer"
                x = 4
                FeUS()
            Case "}3f", "}3g"
                ÜW = "stei" & Right(Drei.value, 1)
                x = 4
                FeUS()
            Case "}7n"
                ÜW = "stern"
                x = 4
            Case "}8$"
                ÜW = "stück"
                x = 4
                FES()
                FeUS()
            Case "}0g", "}0l", "}0r"
                ÜW = "stie" & Right(Drei.value, 1)
                x = 4
                FES()
            Case "})t"
                ÜW = "star" & Right(Drei.value, 1)
                x = 4
            Case "}+z"
                ÜW = "stanz"
                x = 4
            Case "}*k"
                ÜW = "stink"
                x = 4
            Case "}:t"
                ÜW = "stalt"
                x = 4
                FeUS()
            Case "~ks"
                ÜW = "samkeits"
                x = 4
            Case "{ul"
                ÜW = "emul"
                x = 4
            ' The leading apostrophe is dropped and the other two characters are copied, so ÜW is
            ' one character shorter than the group, with x 4.
            Case "'cb"
                ÜW = "cb"
                x = 4
            ' The apostrophe is part of the string literal, not the start of a comment. Both
            ' groups map to a single "*".
            Case "'*$", "'*>"
                ÜW = "*"
                x = 4
        End Select
    End Sub
End Module
