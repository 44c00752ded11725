Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text

Friend Class BRF

	Public Sub New()
		MyBase.New()

		'Dieser Aufruf ist für Windows Form-Designer erforderlich.
		InitializeComponent()

		'Hinzufügungen nach dem Aufruf von InitializeComponent()
		MyNew()
	End Sub

	Public Class BRFSettings
		Public Shared StripFormatting As Boolean = True
		Public Shared AddFormatting As Boolean = True
		Public Shared CharsPerLine As Integer = 40
		Public Shared LinesPerPage As Integer = 26
		Public Shared AddPageNumbers As Boolean = True
		Public Shared Allow8Dots As Boolean = False
		Public Shared SpeakText As Boolean = True
		Public Shared Translator As String = ""

		Friend Sub write2File(ByVal filename As String)
			Global.Pronto.FormReader.WriteUserData(Me, filename, "")
		End Sub
	End Class

	Private Shared sett As BRFSettings
	Private Const xmlFile As String = "Editor.xml"
	Private Shared AllBrfTranslators As New Generic.List(Of BrailleCoding.BrailleCodeObject)
	Public Shared CurrentTranslator As BrailleCoding.BrailleCodeObject = Nothing
	''' <summary>
	''' If no saved translator matches, the first one is used. With an empty list,
	''' CurrentTranslator keeps its value.
	''' </summary>
	Friend Shared Sub init()
		sett = New BRFSettings
		Global.Pronto.FormReader.ReadUserData(sett, xmlFile, "")
		Dim index As Integer = -1
		BrailleCoding.BrailleServices.getBRFCodes(AllBrfTranslators, index, BRFSettings.Translator)
		If index >= 0 Then
			CurrentTranslator = AllBrfTranslators(index)
		ElseIf AllBrfTranslators.Count > 0 Then
			CurrentTranslator = AllBrfTranslators(0)
		End If
	End Sub
	Public Class translators
		''' <summary>
		''' translates an ASCII Braillestring to Unicode Braille
		''' </summary>
		''' <param name="AbString">the ASCII-String with optional uppercase identifier:</param>
		''' <returns>the same string in Unicode Braille</returns>
		''' <remarks></remarks>
		Public Shared Function AsciiBrailleToUnicode(ByVal AbString As String) As String
			Dim sb As New System.Text.StringBuilder(AbString.Length)
			Dim ch As Char
			Dim b As Integer

			For Each ch In AbString
				b = AscW(ch)
				If b >= Asc("a"c) AndAlso b <= Asc("z"c) Then
					' Lower case letters are folded onto upper case so that both index the
					' same cell. For example, 'a' (97) becomes 65, which is index 33, the cell
					' ⠁.
					b = b - 32
				End If
				' Only codes 32 to 95 ('_') are mapped, giving indexes 0 to 63. Anything else,
				' such as a form feed or '{', is copied unchanged.
				If b >= Asc(" "c) And b <= Asc("_"c) Then
					sb.Append(ASCIIbrlToUnicodeBrl(b - Asc(" "c)))
				Else
					sb.Append(ch)
				End If
			Next ch

			Return sb.ToString
		End Function


		''' <summary>
		''' translates an Unicode-Braille string to ASCII-Braille
		''' </summary>
		''' <param name="unicodeString">the unicode string</param>
		''' <param name="upperCase">convert lower case letters to uppercase letters</param>
		''' <param name="uppercaseExt">convert lower case extended dots ascii to uppercase</param>
		''' <returns>the same string in ASCII-Braille</returns>
		''' <remarks></remarks>
           Public Shared Function UnicodeBrailleToAscii(ByVal unicodeString As String, _
                                                        ByVal upperCase As Boolean, ByVal uppercaseExt As Boolean) As String
               ' The reverse table is built on the first call, before it is indexed below.
               If New String(UnicodeBrlToASCIIbrl) = New String(CType(Nothing, Char())) Then
                   'Tabelle einmalig umkehren
                   createUnicodeToAsciiBrailleTable()
               End If

               Dim sb As New System.Text.StringBuilder(unicodeString.Length)
               Dim ch, ch1 As Char
               Dim b As Integer

               For Each ch In unicodeString
                   b = AscW(ch)
                   ch1 = ch
                   ' Unicode Braille occupies U+2800 to U+28FF, and dots 7 and 8 are bits 6 and
                   ' 7. Clearing them maps every cell onto the 64-entry six-dot table. For
                   ' example, U+28C1 becomes U+2801, which is index 1.
                   If b >= &H2800 AndAlso b <= &H28FF Then
                       If b >= &H2840 Then 'cell uses dots 7 or 8
                           b = b And Not &HC0  'clear dots 7 and 8 (b6 and b7)
                       End If
                       ch1 = UnicodeBrlToASCIIbrl(b - &H2800)
                   End If
                   'transfer uppercase indicators if requested
                   If upperCase AndAlso Char.IsLower(ch1) Then ch1 = Char.ToUpper(ch1)
                   ' Only '{', '|', '}' and '~' lie above 'z'. Clearing bit 5 turns them into
                   ' '[', '\', ']' and '^'; for example, '{' (123) becomes '[' (91).
                   If uppercaseExt AndAlso ch1 > "z"c Then ch1 = ChrW(AscW(ch1) And Not 32)
                   sb.Append(ch1)
               Next ch

               Return sb.ToString
           End Function

           'indexed by (unicode - &H2800)
           Private Shared UnicodeBrlToASCIIbrl() As Char = Nothing

           Private Shared Sub createUnicodeToAsciiBrailleTable()
               Dim i As Integer
               Dim ch As Char
               Dim b As Integer
               Dim j As Integer
               Dim ct(63) As Char

               For i = 0 To 63
                   ch = ASCIIbrlToUnicodeBrl(i)
                   b = i + 32 'ascii code for the representation of Unicode-Brl
                   ' The reverse table stores the codes '@' to '^' (64 to 94) as 96 to 126, so
                   ' letters come back in lower case. '_' (95) stays as it is.
                   If b >= Asc("@"c) And b < Asc("_"c) Then
                       b = b + 32  'store letters as lower case
                   End If
                   ' A space in the forward table stands for the blank cell U+2800, so it fills
                   ' index 0.
                   If ch = " "c Then j = 0 Else j = AscW(ch) - &H2800
                   ct(j) = ChrW(b)
               Next i

               UnicodeBrlToASCIIbrl = ct
           End Sub

           'indexed by ascii - 32
           Private Shared ASCIIbrlToUnicodeBrl() As Char = { _
               " "c, "⠮"c, "⠐"c, "⠼"c, "⠫"c, "⠩"c, "⠯"c, "⠄"c, _
               "⠷"c, "⠾"c, "⠡"c, "⠬"c, "⠠"c, "⠤"c, "⠨"c, "⠌"c, _
               "⠴"c, "⠂"c, "⠆"c, "⠒"c, "⠲"c, "⠢"c, "⠖"c, "⠶"c, _
               "⠦"c, "⠔"c, "⠱"c, "⠰"c, "⠣"c, "⠿"c, "⠜"c, "⠹"c, _
               "⠈"c, "⠁"c, "⠃"c, "⠉"c, "⠙"c, "⠑"c, "⠋"c, "⠛"c, _
               "⠓"c, "⠊"c, "⠚"c, "⠅"c, "⠇"c, "⠍"c, "⠝"c, "⠕"c, _
               "⠏"c, "⠟"c, "⠗"c, "⠎"c, "⠞"c, "⠥"c, "⠧"c, "⠺"c, _
               "⠭"c, "⠽"c, "⠵"c, "⠪"c, "⠳"c, "⠻"c, "⠘"c, "⠸"c}

	End Class

       Private Shared Function stripPageNumber(ByVal line As String, _
                         ByRef settings As BrailleCoding.BRFparameters, _
                         ByRef minSpaces As Integer, _
                         ByVal translator As BrailleCoding.BrailleCodeObject) As String

           Dim hasPageNumber As Boolean = False
           Dim j As Integer
           line = line.TrimEnd()
           If settings.stripPageNumbers AndAlso line.Length >= 1 Then
               ' The candidate is the last word after the last space. It must decontract to a
               ' positive integer, or the line is kept whole.
               j = line.LastIndexOf(" "c) + 1
               If j > 0 Then
                   Dim mightBePageNumber As String = line.Substring(j)
                   Dim asBraille As String = CType(translator.Decontract(translators.AsciiBrailleToUnicode(mightBePageNumber)), String)
                   Dim pageNumber As Integer = -1
                   Try
                       pageNumber = Integer.Parse(asBraille)
                   Catch ex As Exception
                   End Try
                   If pageNumber > 0 Then
                       Dim leftLine As String
                       Dim spaceBetween As Integer
                       leftLine = line.Substring(0, j).TrimEnd
                       ' This counts the gap of spaces. For example, in "text   12", j is 7 and
                       ' leftLine is "text", giving 3 spaces.
                       spaceBetween = j - leftLine.Length
                       If spaceBetween >= settings.minSpacesBeforePageNumber Then
                           ' minSpaces keeps the smallest gap seen. readFile later adopts it as
                           ' the spacing before page numbers.
                           If spaceBetween < minSpaces Then minSpaces = spaceBetween
                           hasPageNumber = True
                           line = leftLine
                       End If
                   End If
               End If
           End If
           ' One checked line without a valid page number clears the flag. Callers test this
           ' flag, so stripping stays off for the rest of the file.
           If Not hasPageNumber Then
               settings.stripPageNumbers = False
           End If
           Return line
       End Function

	''' <summary>
	''' reads in an brf-file and converts it to unicode
	''' </summary>
	''' <param name="brfFile">the BRF input file to be converted to unicode</param>
	''' <param name="outputFile">the unicode output file</param>
	''' <param name="settings">settings to control the file operation </param>
	''' <param name="translator">translator for finding out/stripping page numbers in  old file</param>
	''' <returns>True if the file was converted</returns>
	''' <remarks>works currently for both formatted and unformatted files if stripFormattingonOpen is specified true
	'''  unformatted files are always copied as they are.</remarks>
	Public Shared Function readFile(ByVal brfFile As String, ByVal outputFile As String, ByRef settings As BrailleCoding.BRFparameters, _
											  ByVal translator As BrailleCoding.BrailleCodeObject) As Boolean
		'copy a file in BRF-format into a unicode file 
		'while optionally stripping and/or analyzing old formatting
		settings = getBRFparameters()
		Dim succeeded As Boolean
		Dim reader As System.IO.StreamReader = Nothing
		Dim writer As System.IO.StreamWriter = Nothing
		Try
			reader = New System.IO.StreamReader(brfFile)
			writer = New System.IO.StreamWriter(outputFile, False, New System.Text.UnicodeEncoding)
			Dim pb() As Char = {ChrW(&HC)}
			Dim lines, nextLine, nextnextLine As String
			Dim lnc, zwLnc As Integer
			Dim uppercaseCellsDetected, ExtendedCellsDetected As Boolean
			Dim zl As Integer
			Dim fblPageNumber, maxLength, FormatPageNumber As Integer
			nextLine = Nothing : nextnextLine = Nothing
			lnc = 10 : uppercaseCellsDetected = False : ExtendedCellsDetected = False
			zwLnc = 0 : maxLength = 0
			fblPageNumber = 25 : zl = 1 : FormatPageNumber = 20
			settings.includePageBreaks = False
			settings.stripPageNumbers = True
			settings.minSpacesBeforePageNumber = 2
			lines = reader.ReadLine
			If Not lines Is Nothing AndAlso _
				settings.stripPageNumbers AndAlso settings.stripFormatOnOpen AndAlso Not translator Is Nothing Then
				lines = stripPageNumber(lines, settings, FormatPageNumber, translator)
			End If
			While Not lines Is Nothing
				' Only the first 10 lines are scanned for case and extended codes, or fewer if
				' both kinds turn up. The last character seen decides each flag.
				If lnc > 0 Then
					Dim ch As Char
					For Each ch In lines
						If Char.IsUpper(ch) Then
							settings.usesUpperCaseCodes = True
							uppercaseCellsDetected = True
						ElseIf Char.IsLower(ch) Then
							settings.usesUpperCaseCodes = False
							uppercaseCellsDetected = True
						ElseIf "["c <= ch AndAlso ch <= "^"c Then
							settings.usesUpperExtCodes = True
							ExtendedCellsDetected = True
						ElseIf "{"c <= ch AndAlso ch <= "~"c Then
							settings.usesUpperExtCodes = False
							ExtendedCellsDetected = True
						End If
					Next
					If uppercaseCellsDetected AndAlso ExtendedCellsDetected Then
						lnc = 0
					Else
						lnc = lnc - 1
					End If
				End If


				If lines.Length > maxLength Then maxLength = lines.Length
				If nextLine Is Nothing Then
					nextLine = reader.ReadLine
				End If
				Dim AsTxt As String = translators.AsciiBrailleToUnicode(lines)

				' Without stripping, every line is written as converted, and form feeds pass
				' through unchanged.
				If Not settings.stripFormatOnOpen Then
					writer.WriteLine(AsTxt)
				Else 'Formatting has to be converted/stripped: 

					'since we have already read ahead, check the next line for page breaks:
					If Not nextLine Is Nothing AndAlso nextLine.Length > 0 Then
						'check for page breaks:
						Dim pos As Integer = nextLine.IndexOf(ChrW(&HC))
						If pos > 0 Then
							'there is a page break in the line before -> save it for the next round
							'and keep the beginning of the line
							'a line with a page break wouldn't be processed and written at all
							nextnextLine = nextLine.Substring(pos)
							' When the form feed ends the line, the following line is
							' appended. This lets the next round see a line that begins with
							' the page break.
							If nextnextLine.Length = 1 Then nextnextLine = nextnextLine + reader.ReadLine
							nextLine = nextLine.Substring(0, pos)
						ElseIf pos = 0 Then
							'the nextLine starts with a page break, currentline is the end of a page
							If zl >= fblPageNumber Then
								If zl > fblPageNumber Then fblPageNumber = zl
								settings.includePageBreaks = True
								If settings.stripPageBreaks Then
									nextLine = nextLine.Substring(1) 'skip the page break
								End If
							End If
							' A form feed at the very end of the file leaves nothing more to
							' process.
							If nextLine = "" AndAlso reader.EndOfStream Then
								'the last page was fully read
								nextLine = Nothing
							ElseIf settings.stripPageNumbers AndAlso Not translator Is Nothing Then
								nextLine = stripPageNumber(nextLine, settings, FormatPageNumber, translator)
							End If
							zl = 0
						End If
					End If

					'now process the current line checking for empty lines etc
					If lines.TrimEnd = "" Then
						' Empty lines are only counted here. They are written before the next
						' non-empty line, so trailing empty lines are dropped.
						zwLnc = zwLnc + 1
					Else
						While zwLnc > 0
							writer.WriteLine()
							zwLnc = zwLnc - 1
						End While
						' Lines are joined with a space into paragraphs. A line is closed only
						' when the next line is empty.
						If nextLine IsNot Nothing AndAlso nextLine.Length > 0 AndAlso _
							 nextLine.Chars(0) = ChrW(&HC) Then
							'the current line contains only part of the original line:
							writer.Write(AsTxt & " "c)
							' The form feed is removed so that it is not carried into the
							' text.
							nextLine = nextLine.Substring(1)
						ElseIf nextLine Is Nothing Then
							writer.Write(AsTxt)
						ElseIf nextLine.Length > 0 Then
							writer.Write(AsTxt & " "c)
						Else
							writer.WriteLine(AsTxt)
						End If

					End If
				End If
				zl = zl + 1

				' This rotates the read-ahead. nextLine holds something at the top of the loop
				' only when a split line was queued.
				lines = nextLine
				If Not nextnextLine Is Nothing Then
					nextLine = nextnextLine
					nextnextLine = Nothing
				Else
					nextLine = Nothing
				End If
			End While
			' Width and page length guesses are adopted only within 20 to 60 and 10 to 40.
			' Otherwise the values from getBRFparameters remain.
			If maxLength >= 20 AndAlso maxLength <= 60 Then settings.lineWidth = maxLength
			If fblPageNumber >= 10 AndAlso fblPageNumber <= 40 Then settings.pageLength = fblPageNumber
			' FormatPageNumber starts at 20, so it drops below 20 only if at least one page
			' number was stripped.
			If settings.stripPageNumbers AndAlso FormatPageNumber < 20 Then settings.minSpacesBeforePageNumber = FormatPageNumber

			' True means the conversion ran to the end. Any exception skips this line and
			' returns False.
			succeeded = True
		Catch ex As Exception

		Finally
			If Not reader Is Nothing Then reader.Close()
			If Not writer Is Nothing Then writer.Close()
		End Try
           Return succeeded
       End Function

	Public Shared Function saveFile(ByVal unicodeBrlFile As String, ByVal brfFile As String, ByRef settings As BrailleCoding.BRFparameters, _
										  ByVal Translator As BrailleCoding.BrailleCodeObject, _
										  Optional ByRef cursorQuery As BrailleCoding.brfCursorDetails = Nothing) As Boolean
		'writes the unicodeFile as brfFile while formatting optionally according to settings
		'utilized part of that code for converting only one page at cursor position
		settings = getBRFparameters()

		Dim succeeded As Boolean
		Dim unicodeReader As System.IO.StreamReader = Nothing
		Dim brfWriter As System.IO.StreamWriter = Nothing
		Try
			unicodeReader = New System.IO.StreamReader(unicodeBrlFile, New System.Text.UnicodeEncoding)
			If cursorQuery Is Nothing Then brfWriter = New System.IO.StreamWriter(brfFile, False)
			Dim Unicodeline As String = "" : Dim brfLine As String = ""
			Dim line As String = ""
			Dim page, lineInPage As Integer
			Dim charCount As Integer
			Dim lineCount As Integer
			Dim headerBuffer As String
			page = 1 : lineInPage = 1 : charCount = 0
			Dim partOfOriginalLine As Boolean : partOfOriginalLine = True  'still on the first page
			Unicodeline = unicodeReader.ReadLine
			While Not Unicodeline Is Nothing
				' charCount and cc count characters of the source, with one extra for each
				' line end. cursorQuery.position is compared against these counts.
				lineCount = Unicodeline.Length  'needed to calculate the current index in the original file
				If Not settings.formatOnSave Then
					' Unformatted saving always writes upper case letters and upper extended
					' codes.
					line = translators.UnicodeBrailleToAscii(Unicodeline, True, True)
					If Not brfWriter Is Nothing Then brfWriter.WriteLine(line)
				Else
					Dim cc As Integer = charCount 'the current character position of a line starts with the contents of the current buffer
					Do
						Dim chars As Integer = settings.lineWidth
						' Only the first line of each page carries a number, and that line's
						' text width shrinks by the header. For example, a width of 40 with a
						' 5-cell header leaves 35.
						If lineInPage = 1 AndAlso settings.includePageNumbers AndAlso Not Translator Is Nothing Then
							'add the page number
							headerBuffer = New String(" "c, settings.minSpacesBeforePageNumber) & _
								 Translator.Contract(page.ToString, True).content
							chars = chars - headerBuffer.Length
						Else
							headerBuffer = ""
						End If

						If Unicodeline.Length > chars Then
							'remove the part of the line exceeding the character width to the next line
							Dim i As Integer
							' Breaks at the last space at or before chars. If that space is at
							' index 0 or there is none, the line is cut hard at chars.
							i = Unicodeline.LastIndexOf(" "c, chars)
							If i >= 1 Then chars = i
							'try not breaking up a word
						Else
							chars = Unicodeline.Length
						End If
						brfLine = Unicodeline.Substring(0, chars) 'either the length of the Unicodeline or chars
						If headerBuffer.Length > 0 Then 'add the page number
							' PadLeft fills the gap so that the number ends at column
							' lineWidth. For example, 30 cells of text at width 40 give a
							' header padded to 10.
							brfLine = brfLine + _
								headerBuffer.PadLeft(settings.lineWidth - brfLine.Length)
						End If
						If Not brfWriter Is Nothing Then
							line = translators.UnicodeBrailleToAscii(brfLine, True, True)
						End If
						Dim restLength As Integer = Unicodeline.Length - chars
						Unicodeline = Unicodeline.Substring(chars).TrimStart 'remove the next line/the rest of the line

						' Every page after the first starts with a form feed.
						' partOfOriginalLine stays True until the first page overflows.
						If lineInPage = 1 AndAlso Not partOfOriginalLine AndAlso _
							settings.includePageBreaks AndAlso Not brfWriter Is Nothing Then line = ChrW(&HC) + line 'page break at the start of a new page

						If Not brfWriter Is Nothing Then brfWriter.WriteLine(line)

						If Not cursorQuery Is Nothing AndAlso _
							cursorQuery.position >= cc AndAlso cursorQuery.position <= cc + chars Then

							cursorQuery.page = page : cursorQuery.line = lineInPage
							cursorQuery.column = cursorQuery.position - cc + 1
							' In cursor mode there is no writer, so leaving the loop here
							' writes nothing.
							Exit While
						End If
						' The difference counts the spaces consumed at the wrap point.
						cc = cc + chars + (restLength - Unicodeline.Length)
						lineInPage = lineInPage + 1
						If lineInPage > settings.pageLength Then
							page += 1 : lineInPage = 1
							partOfOriginalLine = False 'a new page begins
						End If
					Loop Until Unicodeline = ""
				End If
				charCount += lineCount + 1
				Unicodeline = unicodeReader.ReadLine
			End While
			' The last page is filled with empty lines up to pageLength and closed with a form
			' feed.
			If Not brfWriter Is Nothing AndAlso settings.formatOnSave Then 'writes full pages:
				Do While lineInPage <= settings.pageLength AndAlso (lineInPage > 1 OrElse page = 1)
					brfWriter.WriteLine()
					lineInPage += 1
				Loop
				brfWriter.Write(ChrW(&HC))
			End If
			succeeded = True
		Catch ex As Exception
		Finally
			If Not unicodeReader Is Nothing Then unicodeReader.Close()
			If Not brfWriter Is Nothing Then brfWriter.Close()
		End Try
		Return succeeded
	End Function

       Public Shared Function getBRFparameters() As BrailleCoding.BRFparameters
           Dim settings As New BrailleCoding.BRFparameters
           settings.formatOnSave = BRFSettings.AddFormatting
           settings.includePageBreaks = BRFSettings.AddFormatting
           ' Page numbers require both the formatting option and the page number option.
           settings.includePageNumbers = BRFSettings.AddFormatting And BRFSettings.AddPageNumbers
           settings.lineWidth = BRFSettings.CharsPerLine
           settings.pageLength = BRFSettings.LinesPerPage
           settings.stripFormatOnOpen = BRFSettings.StripFormatting
           settings.stripPageBreaks = BRFSettings.StripFormatting
           settings.stripPageNumbers = BRFSettings.StripFormatting
           settings.minSpacesBeforePageNumber = 3
           settings.usesUpperCaseCodes = True
           settings.usesUpperExtCodes = True
           Return settings
	End Function


	Public Event done(ByVal result As System.Windows.Forms.DialogResult)

       Private WithEvents FormReader As FormReader
	Private Sub MyNew()
           FormReader = New FormReader(Me, False)
		With FormReader
			.LocalizeControls(xmlFile, Nothing)
			.SetDefaultButton(Me.BT_OK)
			.SetCancelButton(Me.BT_Cancel)
		End With
	End Sub

	Public Overloads Sub Show()
		' UpdateVisibility depends on the checkbox state and the list contents that
		' fillControls sets.
		fillControls()
		UpdateVisibility()
		MyBase.Show()
           CB_StripFormatting.Focus()
	End Sub

	Private Sub BtSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
		' The controls must be read before the settings are written, or the file would store
		' the old values.
		readControls()
		sett.write2File(xmlFile)
		Editor.SuppressEditorMessage = True
		Me.Hide()
		RaiseEvent done(System.Windows.Forms.DialogResult.OK)
	End Sub
	Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
		Editor.SuppressEditorMessage = True
		Me.Hide()
		RaiseEvent done(System.Windows.Forms.DialogResult.Cancel)
	End Sub

	Private Sub CB_AddFormatting_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_AddFormatting.CheckedChanged
		UpdateVisibility()
	End Sub

	Private Sub UpdateVisibility()
		Dim ch As Boolean = CB_AddFormatting.Checked
		Dim tr As Boolean = LB_Translator.Items.Count > 0
		TB_CharsPerLine.Enabled = ch
		TB_LinesPerPage.Enabled = ch
		' Page numbers are contracted with a translator, so they need both formatting and at
		' least one translator.
		CB_PageNumbers.Enabled = ch And tr
		CB_Speak.Enabled = tr
		LB_Translator.Enabled = tr
	End Sub

	Private Sub fillControls()
		CB_StripFormatting.Checked = BRFSettings.StripFormatting
		CB_AddFormatting.Checked = BRFSettings.AddFormatting
		TB_CharsPerLine.Text = BRFSettings.CharsPerLine.ToString
		TB_LinesPerPage.Text = BRFSettings.LinesPerPage.ToString
		CB_PageNumbers.Checked = BRFSettings.AddPageNumbers
		CB_Allow8Dots.Checked = BRFSettings.Allow8Dots
		CB_Speak.Checked = BRFSettings.SpeakText
		' With no name match, the first translator is selected. The Try covers an empty list.
		Dim k As Integer = 0
		LB_Translator.SuspendLayout()
		LB_Translator.Items.Clear()
		Dim brfTranslator As BrailleCoding.BrailleCodeObject
		For Each brfTranslator In AllBrfTranslators
			LB_Translator.Items.Add(brfTranslator)
			' Translator names are matched without regard to case.
			If brfTranslator.TranslatorName.content.ToLower = BRFSettings.Translator.ToLower Then
				k = LB_Translator.Items.Count - 1 'currentTranslator
			End If
		Next
		Try
			LB_Translator.SelectedIndex = k
		Catch ex As Exception
			'Translator not found
		End Try
		LB_Translator.ResumeLayout()
	End Sub

	Private Sub readControls()
		BRFSettings.StripFormatting = CB_StripFormatting.Checked
		BRFSettings.AddFormatting = CB_AddFormatting.Checked
		Dim i As Integer
		i = read_int(TB_CharsPerLine.Text)
		' Out-of-range widths fall back to 40 and page lengths to 26, the same as the
		' defaults.
		If i < 5 Or i > 100 Then i = 40
		BRFSettings.CharsPerLine = i
		i = read_int(TB_LinesPerPage.Text)
		If i < 2 Or i > 100 Then i = 26
		BRFSettings.LinesPerPage = i
		BRFSettings.AddPageNumbers = CB_PageNumbers.Checked
		BRFSettings.Allow8Dots = CB_Allow8Dots.Checked
		BRFSettings.SpeakText = CB_Speak.Checked
		' Falls back to the first list entry when nothing is selected.
		If Not LB_Translator.SelectedItem Is Nothing Then
			CurrentTranslator = CType(LB_Translator.SelectedItem, BrailleCoding.BrailleCodeObject)
		ElseIf LB_Translator.Items.Count > 0 Then
			CurrentTranslator = CType(LB_Translator.Items(0), BrailleCoding.BrailleCodeObject)
		Else
			CurrentTranslator = Nothing
		End If
		If Not CurrentTranslator Is Nothing Then
			BRFSettings.Translator = CurrentTranslator.TranslatorName.content
		Else
			BRFSettings.Translator = ""
		End If
	End Sub

End Class
