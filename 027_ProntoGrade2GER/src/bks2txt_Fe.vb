Partial Module bks2txt_bas

    ' The follow-up checks that the word-part tables call after a match (ÜW holds the expansion,
    ' x the position in wort where the rest starts). Each one reads the sign of an ending or a
    ' joining letter that may follow the stem, adds its print form to ÜW and moves x past it,
    ' so the next pass does not take that sign for the start of another contraction. Several
    ' run one after the other: "w~" with FeC, Fe5, FES reads "w~c5s" as "wissenschafts".

    Private Sub Folgt(ByVal zeichen As String, ByVal endung As String)
        If Mid(wort, x, Len(zeichen)) = zeichen Then
            ÜW &= endung
            x += Len(zeichen)
        End If
    End Sub

    ''' <summary>A joining "s" (Fugen-s), as in "praktikums".</summary>
    Private Sub FES()
        Folgt("s", "s")
    End Sub

    Private Sub FeU()
        Folgt("u", "ung")
    End Sub

    Private Sub FeUS()
        FeU()
        FES()
    End Sub

    Private Sub FeH()
        Folgt("h", "heit")
    End Sub

    Private Sub FeHS()
        FeH()
        FES()
    End Sub

    Private Sub Fe5()
        Folgt("5", "schaft")
    End Sub

    Private Sub Fe5S()
        Fe5()
        FES()
    End Sub

    Private Sub FeC()
        Folgt("c", "en")
    End Sub

    Private Sub Fe0r()
        Folgt("0r", "ier")
    End Sub

    Private Sub FeX()
        Folgt("x", "nis")
    End Sub

    Private Sub Fet()
        Folgt("t", "t")
    End Sub

    Private Sub FeZ()
        Folgt("z", "z")
    End Sub

    Private Sub FeJ()
        Folgt("j", "ion")
    End Sub

    ''' <summary>"dckm" is "denkm(al)": the m stands for "mal" unless a vowel follows.</summary>
    Private Sub FeMal()
        If InStr("aeiou@98", Mid(wort, x, 1)) = 0 OrElse Mid(wort, x, 1) = "" Then ÜW &= "al"
    End Sub

End Module
