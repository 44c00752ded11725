Imports System.Collections
Imports System.Math
Imports KurzschriftDHelper
Partial Module bks2txt_bas


    ''' <summary>
    ''' Looks up the eight-character token Acht.value, first in the paired lists l8 and e8 and then
    ''' in a fixed set of special cases. On any hit it stores the result in ÜW and sets x to 9.
    ''' Otherwise it leaves ÜW and x unchanged.
    ''' </summary>
    Private Sub AchtA()

        For iW = 0 To l8.Count - 1
            ' l8 and e8 are used as parallel lists: the index matched in l8 picks the result in
            ' e8, so both need the same order and length. Only the first match counts.
            If Acht.value = l8(iW) Then
                ÜW = CType(e8(iW), String)
                ' Exit Sub keeps the Select Case below from running, so a list entry wins over a
                ' special case with the same text.
                x = 9 : Exit Sub
            End If
        Next iW

        Select Case Acht.value
            Case "mikrofon", "publikum"
                ÜW = Acht.value : x = 9 : FES()
            ' Mid is 1-based, so Mid("pap'yrus", 5) yields "yrus", which is appended to
            ' Drei.value.
            Case "pap'yrus" : ÜW = Drei.value + Mid(Acht.value, 5) : x = 9
            Case "VORVORlt" : ÜW = "vorvorletzt" : x = 9
            ' Right with 6 keeps "ykloid", giving "zykloid".
            Case "z'ykloid" : ÜW = "z" + Right(Acht.value, 6) : x = 9
        End Select
    End Sub


    ''' <summary>
    ''' Runs the same two-stage lookup for the seven-character token Sieben.value using l7 and e7,
    ''' and sets x to 8 on a hit.
    ''' </summary>
    Private Sub SiebenA()

        For iW = 0 To l7.Count - 1
            If Sieben.value = l7(iW) Then
                ÜW = CType(e7(iW), String)
                x = 8 : Exit Sub

            End If
        Next iW

        Select Case Sieben.value
            ' These tokens are passed through to ÜW unchanged.
            Case "basedow", _
 "bhagwan", _
 "diskont", _
 "hewlett", _
 "humbold", _
 "katarrh", _
 "leasing", _
 "magirus", _
 "omnibus"
                ÜW = Sieben.value : x = 8


            Case "direktj"
                ÜW = "direktion" : x = 8 : FES()

            Case "frceti5"
                ÜW = "frenetisch" : x = 8

            Case "fre'quc" : ÜW = "frequen" : x = 8 : FeZ()

            Case "fr1nhof" : ÜW = "fraunhof" : x = 8

            ' Builds "hy", then the last character of vier.value, then the last three characters
            ' of Sieben.value, for example "rid" for "h'ybrid".
            Case "h'ybrid", "h'ydrid" : ÜW = "hy" + Right(vier.value, 1) + Right(Sieben.value, 3) : x = 8

            Case "lograph" : ÜW = Sieben.value : x = 8

            Case "la'yout" : ÜW = Zwei.value + Right(Sieben.value, 4) : x = 8

            Case "meqitus" : ÜW = "mellitus" : x = 8

            Case "mciskus" : ÜW = "meniskus" : x = 8

            Case "mikrof#" : ÜW = Sechs.value + "ich" : x = 8

            Case "milit@r" : ÜW = Fünf.value + "är" : x = 8

            Case "molek8l" : ÜW = Fünf.value + "ül" : x = 8

            Case "m)ket*g" : ÜW = "marketing" : x = 8

            ' Mid from 2 drops the first character, so the result is "or" + "gasmus".
            Case "?gasmus" : ÜW = "or" + Mid(Sieben.value, 2) : x = 8

            Case "pegasus" : ÜW = Sieben.value : x = 8

            Case "phosph?" : ÜW = Sechs.value + "or" : x = 8

            Case "p)lamct" : ÜW = "parlament" : x = 8 : FES()

            Case "ph@nomc" : ÜW = "phänomen" : x = 8

            Case "rudolph" : ÜW = Sieben.value : x = 8

            Case "sampl*g" : ÜW = Fünf.value + "ing" : x = 8

            Case "s'ymbol" : ÜW = "s" + Mid(Sieben.value, 3) : x = 8

            Case "triumph" : ÜW = Sieben.value : x = 8

            Case "train*g" : ÜW = Fünf.value + "ing" : x = 8 : FES()

            Case "upgrade" : ÜW = Sieben.value : x = 8

            Case "wett7ss" : ÜW = vier.value + "erbesser" : x = 8

            Case "z'yklus" : ÜW = "zyklus" : x = 8

            Case "z9libat" : ÜW = "zö" + Right(Sieben.value, 5) : x = 8 : FES()

            Case "4ri}oph" : ÜW = "christoph" : x = 8

            Case "'camph7" : ÜW = "campher" : x = 8

            Case "'comte~" : ÜW = "comtess" : x = 8

            Case "'cotton" : ÜW = Mid(Sieben.value, 2) : x = 8

            Case "'c'y'cl" : ÜW = "cycl" : x = 8

            Case "*t7rupt" : ÜW = "interrupt" : x = 8

            Case "@skulap" : ÜW = "ä" + Right(Sieben.value, 6) : x = 8
        End Select

    End Sub


End Module
