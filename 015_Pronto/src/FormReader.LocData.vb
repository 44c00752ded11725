' Builds localized speech and braille descriptions of keyboard shortcuts, and reads and writes the
' tagged strings that hold a control's or menu item's localized text. GetShortcut joins two parts:
' device-key text from ScDevBrlDis, which decodes key codes through ReformatNumbers,
' JanusReformatBNumbers and NavsticStrings, and PS/2 keyboard text from ScQwert, which names keys
' through GetLocalizedName. Each clsLocData instance parses its tagged string in ReadXmlStr into
' braille, speech, wave, shortcut and other fields. Save writes those fields back in the same
' tagged form to the registered configuration file. ScItem holds the parsed shortcut key lists and
' is rebuilt by refresh, so sc must exist before any parse.
Imports System.Xml
Imports System.IO
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Resources
Imports ProntoLib.Config


Partial Public Class FormReader

#Region "Localisation"

	Partial Public Class clsLocData

#Region "Strings for shortcuts in menus, dialogs, etc."
		''' <summary>
		''' Takes the QS strings for speech and the QB strings for braille. An unlisted name comes
		''' back unchanged, except that in speech mode a one-character name goes through
		''' GetSpellText with 1 as its second argument.
		''' </summary>
		Private Function GetLocalizedName(ByVal name As String, ByVal speech As Boolean) As String

			If speech Then
				Select Case name
					Case "space"
						Return Strings.Localization.QS_Space
					Case "back"
						Return Strings.Localization.QS_Back
					Case "insert"
						Return Strings.Localization.QS_Insert
					Case "delete"
						Return Strings.Localization.QS_Delete
					Case "home"
						Return Strings.Localization.QS_Home
					Case "end"
						Return Strings.Localization.QS_End
					Case "prior"
						Return Strings.Localization.QS_Prior
					Case "next"
						Return Strings.Localization.QS_Next
					Case "up"
						Return Strings.Localization.QS_Up
					Case "down"
						Return Strings.Localization.QS_Down
					Case "left"
						Return Strings.Localization.QS_Left
					Case "right"
						Return Strings.Localization.QS_Right
					Case "escape"
						Return Strings.Localization.QS_Escape
					Case "return"
						Return Strings.Localization.QS_Return
					Case Else
						If name.Length = 1 Then
							Return Audio.SpeakerSystem.GetSpellText(name.Chars(0), 1)
						Else
							Return name
						End If
				End Select
			Else
				Select Case name
					Case "space"
						Return Strings.Localization.QB_Space
					Case "back"
						Return Strings.Localization.QB_Back
					Case "insert"
						Return Strings.Localization.QB_Insert
					Case "delete"
						Return Strings.Localization.QB_Delete
					Case "home"
						Return Strings.Localization.QB_Home
					Case "end"
						Return Strings.Localization.QB_End
					Case "prior"
						Return Strings.Localization.QB_Prior
					Case "next"
						Return Strings.Localization.QB_Next
					Case "up"
						Return Strings.Localization.QB_Up
					Case "down"
						Return Strings.Localization.QB_Down
					Case "left"
						Return Strings.Localization.QB_Left
					Case "right"
						Return Strings.Localization.QB_Right
					Case "escape"
						Return Strings.Localization.QB_Escape
					Case "return"
						Return Strings.Localization.QB_Return
					Case Else
						Return name
				End Select
			End If

		End Function


		''' <summary>
		''' The LocData argument, not Me, is the object whose shortcut lists are decoded. The
		''' device, braille and display part comes first and the PS/2 part second. The localized OR
		''' word is added only when both parts are non-empty and ShowScQ is set.
		''' </summary>
		Public Function GetShortcut(ByVal speech As Boolean, _
																ByVal LocData As clsLocData, _
																ByVal ShowScDevice As Boolean, _
																ByVal ShowScBrl As Boolean, _
																ByVal ShowScDisplay As Boolean, _
																ByVal ShowScQ As Boolean, _
																ByVal UseQuotes As Boolean) As String
			Dim wScBrl As String
			Dim wScQ As String

			' get device, braille and display shortcuts and qwerty shortcuts
			wScBrl = ScDevBrlDis(speech, LocData, ShowScDevice, ShowScBrl, ShowScDisplay, UseQuotes)
			wScQ = ScQwert(speech, LocData, UseQuotes)

			If ShowScQ And (wScQ <> "") Then
				' there is also a PS/2 keyboard shortcut to speak or display

				If wScBrl <> "" Then
					' also add an OR between braille and qwerty shortcut
					If speech Then wScBrl &= Strings.Localization.S_Shortcut_OR Else wScBrl &= Strings.Localization.B_Shortcut_OR
				End If

				' add qwerty shortcut
				wScBrl &= wScQ

			End If

			GetShortcut = wScBrl

		End Function

		''' <summary>
		''' Decodes each comma-separated entry of LocData.DeviceKeyShortcuts(True, False). An entry
		''' is a run of key letters, each followed by its own digits or quoted character, and
		''' decoded keys are joined with the AND word. Surviving entries are quoted one by one when
		''' UseQuotes is set and joined with the OR word.
		''' </summary>
		Private Function ScDevBrlDis(ByVal speech As Boolean, ByVal LocData As clsLocData, _
																 ByVal ShowScDevice As Boolean, _
																 ByVal ShowScBraille As Boolean, _
																 ByVal ShowScDisplay As Boolean, _
																 ByVal UseQuotes As Boolean) As String

			Dim s As String, sw As String
			Dim keychar As String, display As String
			Dim hasnavi As Boolean, hasbrl As Boolean, hasdisp As Boolean, i As Integer
			Dim myAnd, myOr As String         ' standard word for AND, OR in shortcuts

			If speech Then
				myAnd = Strings.Localization.S_Shortcut_AND
				myOr = Strings.Localization.S_Shortcut_OR
			Else
				myAnd = Strings.Localization.B_Shortcut_AND
				myOr = Strings.Localization.B_Shortcut_OR
			End If


			sw = ""
			For Each s In LocData.DeviceKeyShortcuts(True, False).Split(CChar(","))
				hasnavi = False
				hasbrl = False
				hasdisp = False
				display = ""
				i = 0
				' Each case moves i past its letter and past whatever follows it, partly through
				' the ByRef index of the helpers, so the next pass starts on the next key letter.
				Do While i < s.Length
					' i points to the current key letter abbreviation
					Select Case s.Chars(i)
						Case "B"c  'Braille key
							i += 1
							hasbrl = True
							keychar = ""
							' A quoted character after B, as in "B'a'12", is the character the
							' braille chord produces. i += 3 skips the character and its closing
							' quote, so dot decoding resumes at index 4.
							If s.Chars(i) = "'"c Then
								If speech Then
									keychar = Audio.SpeakerSystem.GetSpellText(s.Chars(i + 1), 1) & " "       ' add to be spoken char
								Else
									keychar = s.Chars(i + 1)
								End If
								i += 3             ' to point beyond closing quote char
							End If

							' The conversational style names thumb keys and dot numbers and puts
							' the character after them. The other style prints raw key codes and
							' puts the character first.
							If Config.UI_Style = Config.enUI_Style.conversational Then
								Dim jdots As String = JanusReformatBNumbers(speech, s, (keychar <> ""), i)
								display &= jdots
								If keychar <> "" Then
									If jdots <> "" Then display &= "+"
									display &= keychar
								End If
							Else

								' For "B'a'12" this yields dots "B1B2" and display "a+B1B2". An s
								' among the digits becomes B9.
								Dim dots As String = ReformatNumbers(s, i, "0"c, "9"c, "B")
								If keychar <> "" Then
									display &= keychar
									If dots <> "" Then display &= "+"
								End If
								display &= dots
							End If

						Case "D"c  'Display key
							hasdisp = True
							i += 1
							display &= ReformatNumbers(s, i, "1"c, "6"c, "D")
						Case "W"c  'Joystick/Navigator/Track key
							hasnavi = True
							i += 1
							display &= NavsticStrings(speech, s, i)
						Case "S"c  'Enter/Spell key
							hasnavi = True
							i += 1
							display &= ReformatNumbers(s, i, "1"c, "4"c, "S")
						Case "R"c
							hasnavi = True
							i += 1
							display &= "R"

						' The P itself is kept, and the following digits are appended with an
						' empty prefix, so "P12" shows as "P12".
						Case "P"c  'Chord
							hasdisp = True
							i += 1
							display &= "P"
							display &= ReformatNumbers(s, i, "0"c, "9"c, "")
						' Unknown characters are skipped one at a time. They still get an AND word
						' after them if the entry continues.
						Case Else
							i += 1
					End Select
					' The AND word goes only between keys, because the loop exits as soon as the
					' index reaches the end of the entry.
					If i >= s.Length Then Exit Do
					display &= myAnd
				Loop
				' One disabled key class suppresses the whole entry even if it also holds enabled
				' keys. For example, "B12D3" with ShowScDisplay off shows nothing.
				If display <> "" And hasbrl And Not ShowScBraille Then display = ""
				If display <> "" And hasdisp And Not ShowScDisplay Then display = ""
				If display <> "" And hasnavi And Not ShowScDevice Then display = ""

				If display <> "" Then
					If UseQuotes Then display = """" & display & """"
					If sw = "" Then
						sw &= display
					Else
						sw &= myOr & display
					End If
				End If
			Next

			ScDevBrlDis = sw
		End Function

		''' <summary>
		''' Decodes each string of LocData.QwertyKeyShortcuts(True, False). The key name sits
		''' between the first character and the next apostrophe, and one-letter modifier codes
		''' follow it. Modifier labels are written first and the key name last, entries are joined
		''' with the OR word, and quotes wrap the whole result once.
		''' </summary>
		Private Function ScQwert(ByVal speech As Boolean, ByVal LocData As clsLocData, ByVal UseQuotes As Boolean) As String
			Dim s As String
			Dim key As String = ""
			Dim i As Integer
			Dim c As Char
			Dim myOr As String
			Dim myAnd As String
			Dim localizedShift As String
			Dim localizedAlt As String
			Dim localizedCtrl As String
			Dim localizedAltGr As String
			Dim localizedWin As String

			Dim scText As String = ""

			' set standard names

			If speech Then
				myOr = Strings.Localization.S_Shortcut_OR
				myAnd = Strings.Localization.S_Shortcut_AND
				localizedShift = Strings.Localization.QS_Shift
				localizedAlt = Strings.Localization.QS_Alt
				localizedCtrl = Strings.Localization.QS_Control
				localizedAltGr = Strings.Localization.QS_AltGr
				localizedWin = Strings.Localization.QS_Win
			Else
				myOr = Strings.Localization.B_Shortcut_OR
				myAnd = Strings.Localization.B_Shortcut_AND
				localizedShift = Strings.Localization.QB_Shift
				localizedAlt = Strings.Localization.QB_Alt
				localizedCtrl = Strings.Localization.QB_Control
				localizedAltGr = Strings.Localization.QB_AltGr
				localizedWin = Strings.Localization.QB_Win
			End If

			For Each s In LocData.QwertyKeyShortcuts(True, False)
				i = 0
				key = ""
				If scText <> "" Then scText &= myOr
				' Starting at 1 skips the entry's first character; the name ends at the next
				' apostrophe, which is consumed.
				i = 1
				Do While i < s.Length
					c = s.Chars(i)
					i += 1
					If c = "'"c Then Exit Do      ' leave qwerty shortcut loop
					key &= c
				Loop

				' compose key shortcut
				key = GetLocalizedName(key, speech)
				Do While i < s.Length

					' For "'F4'a", the key "F4" stays unchanged because it is neither listed nor
					' one character long. The a is last, so the text is the Alt label followed by
					' F4, while "'x'ac" gives the AltGr label. Labels are joined with no separator
					' of their own, and digits 1 to 4 become "S1+" plus the AND word.
					Select Case s.Chars(i)
						Case "1"c
							scText &= "S1+" & myAnd
						Case "2"c
							scText &= "S2+" & myAnd
						Case "3"c
							scText &= "S3+" & myAnd
						Case "4"c
							scText &= "S4+" & myAnd
						Case "s"c
							scText &= localizedShift
						Case "a"c
							' This extra step, together with the one at the loop end, moves past
							' both letters of ac.
							If s.Length > i + 1 AndAlso s.Chars(i + 1) = "c"c Then
								' AltGr
								scText &= localizedAltGr
								i += 1
							Else
								scText &= localizedAlt
							End If

						Case "c"c   ' Control
							scText &= localizedCtrl

						Case "w"c
							scText &= localizedWin

					End Select

					i += 1
				Loop

				scText &= key
			Next

			If (scText <> "") And UseQuotes Then scText = """" & scText & """"
			Return scText
		End Function

		'-----------------------
		' local string helper functions
		Private Function ReformatNumbers(ByVal s As String, ByRef i As Integer,
																		 ByVal min As Char, ByVal max As Char, ByVal specifier As String) As String

			' Copies the run of characters from index i that lie between min and max, each
			' prefixed with specifier, with s written as specifier plus 9. i is left on the first
			' character outside the run, which is the caller's next key letter. The method returns
			' empty when i is already at the end, and an exception ends the scan with what was
			' built so far.
			Dim c As Char, r As String = ""

			Try
				If i >= s.Length Then Return ""
				Do
					c = s.Chars(i)
					If c = "s"c Then
						r &= specifier & "9"
					ElseIf (c >= min) And (c <= max) Then
						r &= specifier & c
					Else
						Exit Do
					End If
					i += 1
				Loop While i < s.Length
			Catch
			End Try
			Return r

		End Function


		''' <summary>
		''' 0, 9 and s name the left, right or any thumb key, and the last one seen wins. 1 to 8 are
		''' dots, separated by a space for speech and a hyphen for braille. For "B0125" in braille
		''' with no quoted character, i enters at 1 and leaves at 5. The result is the left-thumb
		''' label, a plus, the plural dot label and 1-2-5.
		''' </summary>
		Private Function JanusReformatBNumbers(ByVal speech As Boolean, ByVal s As String, ByVal hasChar As Boolean, ByRef i As Integer) As String

			Dim c As Char, r As String = "", thumb As String = ""
			Dim dots As Integer = 0

			Try
				If i >= s.Length Then Return r
				Do
					c = s.Chars(i)
					If c = "0"c Then
						thumb = Strings.Localization.KeyName_leftThumbKey
					ElseIf c = "9"c Then
						thumb = Strings.Localization.KeyName_rightThumbKey
					ElseIf c = "s"c Then
						thumb = Strings.Localization.KeyName_anyThumbKey
					ElseIf (c >= "1"c) And (c <= "8"c) Then
						If r <> "" Then
							If speech Then
								r &= " "
							Else
								r &= "-"
							End If
						End If
						r &= c
						dots += 1
					Else
						Exit Do
					End If
					i += 1
				Loop While i < s.Length

				' The singular or plural dot label is added only when no quoted character follows,
				' since the character itself then describes the chord.
				If Not hasChar Then
					If dots = 1 Then
						r = Strings.Localization.KeyDesc_dot & r
					ElseIf dots > 1 Then
						r = Strings.Localization.KeyDesc_dots & r
					End If
				End If

				If thumb <> "" Then
					' add thumb key
					If r <> "" Then
						r = "+" & r
					End If
					r = thumb & r
				End If

			Catch
			End Try
			Return r
		End Function

		''' <summary>
		''' Digits 1 to 5 become the up, left, down, right and middle names from the speech or
		''' braille set, appended without separators. i is left on the first other character.
		''' </summary>
		Private Function NavsticStrings(ByVal speech As Boolean, ByVal s As String, ByRef i As Integer) As String

			Dim c As Char, r As String = ""

			Do
				c = s.Chars(i)
				If (c >= "1") And (c <= "5") Then
					' speak navistik key with its location
					If speech Then
						Select Case c
							Case "1"c
								r &= Strings.Localization.S_NavisticUp
							Case "2"c
								r &= Strings.Localization.S_NavisticLeft
							Case "3"c
								r &= Strings.Localization.S_NavisticDown
							Case "4"c
								r &= Strings.Localization.S_NavisticRight
							Case "5"c
								r &= Strings.Localization.S_NavisticMiddle
						End Select
					Else
						Select Case c
							Case "1"c
								r &= Strings.Localization.B_NavisticUp
							Case "2"c
								r &= Strings.Localization.B_NavisticLeft
							Case "3"c
								r &= Strings.Localization.B_NavisticDown
							Case "4"c
								r &= Strings.Localization.B_NavisticRight
							Case "5"c
								r &= Strings.Localization.B_NavisticMiddle
						End Select

					End If
					i += 1
				Else
					Exit Do
				End If
			Loop While i < s.Length
			Return r
		End Function
#End Region

#Region "data elements, in each clsLocData instance, i.e. for each localised information"
		''' <summary>
		''' Empty means no configuration file: IsLocalisable returns False and Save does nothing.
		''' </summary>
		Private XMLFileName As String = ""
		Private NewHelpText As String = ""
		''' <summary>
		''' Records only whether a {hlp} section exists.
		''' </summary>
		Private HasHelpText As Boolean = False
		Private NewAutoSpeechText As String = ""
		Private HasAutoSpeechText As Boolean = False
		Private UseNewXML As Boolean = True
#End Region

#Region "List of all shortcut, help and AutoSpeech Localizations for faster access"

		Friend IsLocalisableListBox As Boolean = False
#End Region

#Region "Constructor and Destructor"

		Friend Sub New(ByVal xmlStr As String)
			' constructor for clsLocData instance to be read from xml string
			XMLFileName = ""
			' sc is created before ReadXmlStr because the parse ends by refreshing it.
			sc = New ScItem()
			ReadXmlStr(xmlStr)
		End Sub
		''' <summary>
		''' Reads the string under section and key through GetOrInitString with def as the fallback.
		''' It keeps the file name, section and key so Save writes back to the same entry. Unlike
		''' the menu item constructor, this one also runs CheckListBox.
		''' </summary>
		Friend Sub New(ByVal contr As clsControl, ByVal XmlFile As clsXMLCfgFile, ByVal section As String, ByVal key As String, ByVal def As String)
			' constructor for clsLocData instance which needs to be associated with an xml file
			Dim xmlstr As String = ""

			control = contr
			XMLFileName = XmlFile.FileName
			Me.section = section
			Me.key = key
			xmlstr = XmlFile.GetOrInitString(section, key, def)
			sc = New ScItem()
			ReadXmlStr(xmlstr)
			CheckListBox()
		End Sub
		Friend Sub New(ByVal mi As System.Windows.Forms.MenuItem, ByVal XmlFile As clsXMLCfgFile, ByVal section As String, ByVal key As String, ByVal def As String)
			' constructor for clsLocData instance which needs to be associated with an xml file
			Dim xmlstr As String = ""

			menuitem = mi
			XMLFileName = XmlFile.FileName
			Me.section = section
			Me.key = key
			xmlstr = XmlFile.GetOrInitString(section, key, def)
			sc = New ScItem()
			ReadXmlStr(xmlstr)
		End Sub


#End Region

#Region "public functions to query object attributes"
		Friend Sub Save()
			' save information to file
			Dim XmlFile As clsXMLCfgFile
			Dim xml As String

			' The file is looked up again by name, so an unregistered file means nothing is
			' written.
			If XMLFileName = "" Then Exit Sub ' not associated with file
			XmlFile = clsXMLCfgFile.GetXmlFile(XMLFileName)
			If XmlFile Is Nothing Then Exit Sub ' file not registered

			' compose xml element
			xml = ""
			' Untagged text reloads into both fields, with speech losing any ampersand. When the
			' fields differ, both are tagged.
			If braille = speech Then
				xml &= braille
			Else
				xml &= "{brl}" & braille
				xml &= "{sp}" & speech
			End If
			If wave <> "" Then xml &= "{wav}" & wave
			If shortcut <> "" Then xml &= "{sc}" & shortcut
			If help <> "" Then xml &= "{hlp}" & help		' this also forces a reload of helptext
			NewHelpText = ""
			If AutoSpeech <> "" Then xml &= "{asp}" & AutoSpeech		' this also forces a reload of AutoSpeechtext
			NewAutoSpeechText = ""
			If AutoWave <> "" Then xml &= "{awa}" & AutoWave
			If remark <> "" Then xml &= "{rem}" & remark

			' The entry is written first, then the whole file is saved.
			XmlFile.WriteConfigInfo(section, key, xml)
			XmlFile.SaveConfigInfo()
		End Sub
		Friend Function IsLocalisable() As Boolean
			IsLocalisable = (XMLFileName <> "")
		End Function

		Friend Function IsMenuItem() As Boolean
			Return (Not menuitem Is Nothing)
		End Function
		''' <summary>
		''' For a menu item, this rebuilds the shortcut lists from the current fields and shows the
		''' braille text. Any other owner handles its own refresh through UpdateLocalisation.
		''' </summary>
		Friend Sub update()
			' refresh caller (update speech, braille, show shortcut, wav, )
			If IsMenuItem() Then
				' refresh shortcut information
				sc.refresh(braille, shortcut)
				' refresh menu text
				menuitem.Text = GetBraille()

			Else
				control.UpdateLocalisation()
			End If
		End Sub
#End Region

#Region "private functions"
		''' <summary>
		''' Text before the first tag belongs to com, and each later {tag} sends the text up to the
		''' next { into that tag's builder; a repeated tag appends to the same builder. A brace
		''' group that is not a known tag is kept literally: for "Hi{xyz}yo", the end is reached
		''' with key xyz, so { is appended to com and the index rewinds to the brace. Then "xyz}yo"
		''' is reread as plain text, and com becomes "Hi{xyz}yo".
		''' </summary>
		Private Sub ReadXmlStr(ByVal xmlString As String)
			' read xml loc string, parse it and store data in local attributes

			' definition of major command items
			Dim key As New Text.StringBuilder()
			Dim lastText As New Text.StringBuilder()
			Dim isInCommand As Boolean
			Dim idx As Integer, len As Integer

			Dim lastBrl As New System.Text.StringBuilder()
			Dim lastSp As New System.Text.StringBuilder()
			Dim lastWav As New System.Text.StringBuilder()
			Dim lastSc As New System.Text.StringBuilder()
			Dim lastHlp As New System.Text.StringBuilder()
			Dim lastAsp As New System.Text.StringBuilder()
			Dim lastAwa As New System.Text.StringBuilder()
			Dim lastRem As New System.Text.StringBuilder()

			Dim lastCom As New System.Text.StringBuilder()

			' Tracks the section that received text last; it gets the restored brace and any text
			' found under an empty key.
			Dim lastObj As System.Text.StringBuilder = lastCom

			key.Append("com")
			Dim EndOfCommand As Boolean = False
			Dim EndOfLastCommand As Integer = -1

			idx = 0
			len = xmlString.Length
			Do While idx < len
				Dim c As Char = xmlString.Chars(idx)

				If Not isInCommand Then
					If c = "{"c Then
						EndOfCommand = True   ' end of current command revealed
						isInCommand = True ' entering command
					Else
						lastText.Append(c)
					End If
				Else
					If c = "}"c Then
						isInCommand = False ' leaving command
					Else
						key.Append(c)
					End If
				End If

				' A section closes at the next { or at the last character. At that moment key
				' still holds the name of the tag that opened it, and lastText holds its text.
				If EndOfCommand OrElse idx + 1 >= len Then
					Dim elem As System.Text.StringBuilder = Nothing
					Dim val As Integer

					If key.Length <= 3 Then
						' all commands are up to 3 characters. This is easily transferred into an integer
						Dim i As Integer
						val = 0
						' push all characters in integer to compare faster
						For i = 0 To key.Length - 1
							' Each character shifts in by seven bits, so distinct ASCII names of
							' up to three characters get distinct numbers. For example, "sp" gives
							' 115*128+112 = 14832.
							val = 128 * val + AscW(key.Chars(i))
						Next

						Select Case val
							Case Asc("c"c) * 128 * 128 + Asc("o"c) * 128 + Asc("m"c)
								elem = lastCom
							Case Asc("b"c) * 128 * 128 + Asc("r"c) * 128 + Asc("l"c)
								elem = lastBrl
							Case Asc("s"c) * 128 + Asc("p"c)
								elem = lastSp
							Case Asc("w"c) * 128 * 128 + Asc("a"c) * 128 + Asc("v"c)
								elem = lastWav
							Case Asc("s"c) * 128 + Asc("c"c)
								elem = lastSc
							Case Asc("h"c) * 128 * 128 + Asc("l"c) * 128 + Asc("p"c)
								elem = lastHlp
							Case Asc("a"c) * 128 * 128 + Asc("s"c) * 128 + Asc("p"c)
								elem = lastAsp
							Case Asc("a"c) * 128 * 128 + Asc("w"c) * 128 + Asc("a"c)
								elem = lastAwa
							Case Asc("r"c) * 128 * 128 + Asc("e"c) * 128 + Asc("m"c)
								elem = lastRem
							' An empty key, left by the rewind for an unknown tag, sends the text
							' to the section active before it.
							Case 0
								elem = lastObj
						End Select
					End If

					If Not elem Is Nothing Then
						' we found a command, store lasttext in its item
						elem.Append(lastText)

						' from now on, store data in the current item
						lastObj = elem
						' Marks the brace to rewind to if the next group proves not to be a tag.
						EndOfLastCommand = idx
					Else
						' The group is not a tag, so the consumed brace is restored and reading
						' restarts just after it as plain text.
						lastObj.Append("{"c)
						idx = EndOfLastCommand
						isInCommand = False ' leaving command
					End If

					key.Length = 0
					lastText.Length = 0
					EndOfCommand = False

				End If
				idx += 1

			Loop

			If lastCom.Length > 0 Then
				' default text, use it for braille and speech if these are missing
				If lastBrl.Length = 0 Then lastBrl.Append(lastCom)
				' Speech drops the ampersands that mark access keys in Windows Forms menu text.
				If lastSp.Length = 0 Then lastSp.Append(lastCom.Replace("&", ""))

			End If

			braille = lastBrl.ToString
			speech = lastSp.ToString
			wave = lastWav.ToString
			shortcut = lastSc.ToString
			AutoWave = lastAwa.ToString
			remark = lastRem.ToString
			' help text and autospeech text is not handled here because it will be loaded on demand
			sc.refresh(braille, shortcut)

			HasHelpText = lastHlp.Length > 0
			HasAutoSpeechText = lastAsp.Length > 0

		End Sub
		''' <summary>
		''' Finds sections by position instead of parsing. The first index of each tag, plus 0 and
		''' the string length, are sorted, and each section runs to the next position. Missing tags
		''' give -1, sort to the front and are skipped, and only the first occurrence of a tag is
		''' seen. For "Open{hlp}Opens a file{rem}x", {hlp} at 4 is followed by 21, so HelpText is
		''' the 12 characters from index 9.
		''' </summary>
		Private Sub ReadXmlStr_HelpAndAutoSpeech(ByVal xmlString As String, ByRef HelpText As String, ByRef AutoSpeechText As String)
			' read xml loc string, parse it and store data in local attributes
			HelpText = ""
			AutoSpeechText = ""
			If xmlString = "" Then Exit Sub

			' definition of major command items
			Dim CommandPos(9) As Integer

			Dim i As Integer

			CommandPos(0) = 0
			CommandPos(1) = xmlString.IndexOf("{brl}")
			CommandPos(2) = xmlString.IndexOf("{sp}")
			CommandPos(3) = xmlString.IndexOf("{wav}")
			CommandPos(4) = xmlString.IndexOf("{sc}")
			CommandPos(5) = xmlString.IndexOf("{hlp}")
			CommandPos(6) = xmlString.IndexOf("{asp}")
			CommandPos(7) = xmlString.IndexOf("{awa}")
			CommandPos(8) = xmlString.IndexOf("{rem}")
			CommandPos(9) = xmlString.Length

			Array.Sort(CommandPos)

			' get help and autospeech text
			For i = 0 To 8
				' When two neighbours are equal, such as a tag at index 0 beside the fixed 0, only
				' the later one is used. The +5 skips the tag, as {hlp} and {asp} are both five
				' characters long.
				If CommandPos(i) < 0 OrElse CommandPos(i + 1) <= CommandPos(i) Then
				Else
					Dim cmd As String = xmlString.Substring(CommandPos(i))
					If cmd.StartsWith("{hlp}") Then
						HelpText = xmlString.Substring(CommandPos(i) + 5, CommandPos(i + 1) - CommandPos(i) - 5)
					ElseIf cmd.StartsWith("{asp}") Then
						AutoSpeechText = xmlString.Substring(CommandPos(i) + 5, CommandPos(i + 1) - CommandPos(i) - 5)
					End If
				End If
			Next

		End Sub
#End Region

#Region "Shortcuts"

		Partial Friend Class ScItem
			'----------------------------------------------------------------------
			' shortcut information
			' verify if code and/or char input is a shortcut for the current context

			Friend DevKeyStr As ArrayList
			Private DevKeyStrIe As ArrayList
			Friend QKeyStr As ArrayList

			'-------------------------------------------------------------------------
			'	constructor
			Public Sub New()
				' initialize empty collections
				DevKeyStr = New ArrayList()
				DevKeyStrIe = New ArrayList()
				QKeyStr = New ArrayList()
			End Sub
			'-------------------------------------------------------------------------
			'	Init shortcut information from braille and shortcut field
			'-------------------------------------------------------------------------
			Public Sub refresh(ByVal braille As String, ByVal shortcut As String)
				' reset existing shortcut collections
				DevKeyStr.Clear()
				' All three lists are emptied so that nothing from an earlier shortcut value
				' remains when readXml runs.
				DevKeyStrIe.Clear()
				QKeyStr.Clear()
				readXml(shortcut)
			End Sub

			'-------------------------------------------------------------------------
			'		quickly verify for device key shortcut
			'-------------------------------------------------------------------------
			Public Function IsDevKeyShortcut_fast(ByVal DevKeyStr As String, ByVal DevKeyStr1 As String, ByVal DevKeyStr2 As String) As Boolean

				' Leading hyphens on stored entries are ignored, so "--abc" matches "abc". A match
				' with any of the three candidates counts.
				For Each key As String In DevKeyStrIe
					key = key.TrimStart("-".ToCharArray)
					If key = DevKeyStr OrElse key = DevKeyStr1 OrElse key = DevKeyStr2 Then Return True

				Next
				Return False
			End Function
			'-------------------------------------------------------------------------
			'		quickly verify for qKey shortcut
			'-------------------------------------------------------------------------
			Public Function IsPS2KeyShortcut_fast(ByVal QKeyString As String) As Boolean

				For Each key As String In QKeyStr
					' A stored entry matches the exact string or the string with one leading
					' hyphen.
					If key = QKeyString Or key = "-" & QKeyString Then Return True
				Next

				Return False
			End Function
		End Class

#End Region


	End Class

#End Region

End Class
