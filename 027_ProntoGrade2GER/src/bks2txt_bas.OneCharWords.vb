' Expands a one-character shorthand word into German text using shared module state. EinsA reads
' the global wort and writes the expansion to ÜW. Some branches also set x and then call Fe0r and
' FeUS. The # branch instead turns the letters that follow into digits, and it may shorten or
' uppercase wort.
Partial Module bks2txt_bas

	Private Sub EinsA()

		Einzeichen.value = wort

		Select Case Einzeichen.value
			' Letters in this list expand to themselves; the digits and symbols below stand for
			' German letter groups.
			Case "b", "g", "l", "m", "p", "r", "s", "t", "z"
				ÜW = Einzeichen.value
				x = 2
				Fe0r()
				FeUS()
			Case "c"
				ÜW = "en"
			Case "q"
				ÜW = "ll"
			Case "x"
				ÜW = "mm"
				Fe0r()
				FeUS()
			Case "y"
				ÜW = "el"
				FeUS()
			Case "1"
				ÜW = "au"
				x = 2
				FeUS()
			Case "2"
				ÜW = "eu"
				x = 2
				FeUS()
			Case "3"
				ÜW = "ei"
				x = 2
				FeUS()
			Case "4"
				ÜW = "ch"
			Case "5"
				ÜW = "sch"
			Case "6"
				ÜW = "ein"
			Case "7"
				ÜW = "er"
				x = 2
				FeUS()
			Case "8"
				ÜW = "ü"
			Case "9"
				ÜW = "ö"
			Case "0"
				ÜW = "ie"
			Case "~"
				ÜW = "ss"
				x = 2
				Fe0r()
				FeUS()
			Case "?"
				ÜW = "or"
			Case "*"
				ÜW = "in"
				x = 2
				Fe0r()
				FeUS()
			Case "+"
				ÜW = "an"
			Case "/"
				ÜW = "un"
			Case "="
				ÜW = "eh"
				x = 2
				FeUS()
			Case "("
				ÜW = "te"
			Case ")"
				ÜW = "ar"
			Case ":"
				ÜW = "al"
			Case ";"
				ÜW = "be"
			Case ">"
				ÜW = "ig"
				x = 2
				FeUS()
			Case "<"
				ÜW = "ach"
			Case "$"
				ÜW = "ck"
			Case "|"
				ÜW = "äu"
			Case "_"
				ÜW = "lich"
			Case "@"
				ÜW = "ä"
			Case "#"
				ÜW = ""
				' A trailing quote followed by e is cut off and remembered, so a euro sign can be
				' added after the number.
				If Right(wort, 2) = CStr(Chr(34)) & "e" Then
					Euroaktiv = 1
					wort = Left(wort, Len(wort) - 2)
				End If
				WLen = CShort(Len(wort))
				' InStr returns 1 for an empty search string, so only the WLen > 1 test sends a
				' lone # to ich.
				If InStr("abcdefghij", LCase(Mid(wort, 2, 1))) > 0 And WLen > 1 Then
					wort = Mid(wort, 2)
					WLen -= CShort(1)
					wort = KurzschriftDHelper.ProntoRe_place(wort, "!,", "/")
					i = 0
					tf = 0
					' The letters a to j become the digits 1 to 9 and 0, so #bc gives 23. A dash,
					' slash or Chr(7) ends the number, and an apostrophe copies the next character
					' unchanged.
					Do Until i = WLen
						i += CShort(1)
						z.value = LCase(Mid(wort, CInt(i), 1))
						Select Case z.value
							Case "a"
								ÜW &= "1"
							Case "b"
								ÜW &= "2"
							Case "c"
								ÜW &= "3"
							Case "d"
								ÜW &= "4"
							Case "e"
								ÜW &= "5"
							Case "f"
								ÜW &= "6"
							Case "g"
								ÜW &= "7"
							Case "h"
								ÜW &= "8"
							Case "i"
								ÜW &= "9"
							Case "j"
								ÜW &= "0"
							Case ",", "!", ".", ":"
								ÜW &= z.value
							Case "-", "/", Chr(7)
								ÜW &= z.value
								Exit Do
							Case "'"
								If i < WLen Then
									i += CShort(1)
									ÜW &= Mid(wort, CInt(i), 1)
									tf = 1
								End If
						End Select
					Loop
					' i is taken before the euro text is appended, so x points just past the
					' number in wort, or one further if an apostrophe was used.
					i = CShort(Len(ÜW) + 1)


					If Euroaktiv Then ÜW = ÜW + " €" : Euroaktiv = 0


					x = CShort(i + tf)
					If Mid(wort, CInt(x), 1) = ">" Then
						x += CShort(1)
						wort = UCase(wort)
					End If
				Else
					ÜW = "ich"
				End If

			Case "{"
				ÜW = "em"
			Case "}"
				ÜW = "st"
				x = 2
				FeUS()
			Case "&"
				ÜW = "ge"
			Case "%"
				ÜW = "es"
		End Select

	End Sub

End Module
