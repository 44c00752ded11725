' Runs an interactive search-and-replace over the rich edit control in the search data. Show
' collects every match position from the cursor into a growing array, then shows the current match
' in context. Skip and Replace step through the array, and Replace All loops it to the end. Each
' replacement shifts the stored positions of later matches, and when the array runs out or the
' user cancels, the form hides and raises done.
Imports System.Threading

Friend Class Replace
	Inherits System.Windows.Forms.Form

	Private DlgData As clsDlgSearchData
	Private curpos As Integer
	Private FindArray_int() As Integer
	Private FindArray_cnt As Integer
	Private ActIndex As Integer
	Private found_text As String
	''' <summary>
	''' Stays -1 until FillIndexCountText shows a match, then holds that match's document offset for
	''' the done event.
	''' </summary>
	Private LastFoundPos As Integer

	'Notify the Finder-Form about the result of the searchoperation
	Public Event done(ByVal result As DialogResult, ByVal LastFoundPos As Integer)

	'transfers control marshalling to form readertypes
	Private WithEvents FormReader As FormReader


	Private Sub MyNew()
		FormReader = New FormReader(Me, True)
		With FormReader
			.LocalizeControls("Editor.xml", Nothing)
			.SetCancelButton(BT_Cancel)
		End With
	End Sub

	''' <summary>
	''' The array must be filled before FillIndexCountText reads it and enables or disables the
	''' buttons; with no matches it shows "0/0".
	''' </summary>
	Public Overloads Sub Show(ByVal data As clsDlgSearchData, ByVal cursor As Integer)
		DlgData = data
		curpos = cursor
		LastFoundPos = -1

		Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)
		FillFindArray()
		Audio.BusyBeep_Stop(False)

		FillIndexCountText(ActIndex)
		MyBase.Show() ' first: a control of a hidden form takes no focus (Mono), the dialog would open on a button
		Me.Focus()
		TB_Found.Focus()
	End Sub

	Private Sub BtSkip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Skip.Click
		If NextIndex() Then
			FillIndexCountText(ActIndex)
			Me.Focus()
			TB_Found.Focus()
		End If
	End Sub

	Private Sub BtReplace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Replace.Click
		ReplaceAtIndex(ActIndex)
		If NextIndex() Then
			FillIndexCountText(ActIndex)
			Me.Focus()
			TB_Found.Focus()
		End If
	End Sub

	''' <summary>
	''' The busy beep started here is stopped by NextIndex when it passes the last match.
	''' </summary>
	Private Sub BtAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_All.Click
		Audio.BusyBeep_Start(ThreadPriority.Highest, "Progress.wav", False)
		ReplaceAtIndex(ActIndex)
		Do While NextIndex()
			ReplaceAtIndex(ActIndex)
		Loop
	End Sub

	Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
		Editor.SuppressEditorMessage = True
		Me.Hide()
		RaiseEvent done(Windows.Forms.DialogResult.Cancel, LastFoundPos)
	End Sub

	Private Sub FillFindArray()
		Dim SearchFor As String
		Dim TextLength As Integer
		Dim FindPos As Integer

		SearchFor = DlgData.SearchFor
		TextLength = DlgData.RichEd.TextLength
		' FillFindArray_cnt, not the array length, counts the valid entries; AddToFindArray grows
		' the array by 100 slots whenever it is full.
		ReDim FindArray_int(100)
		FindArray_cnt = 0
		ActIndex = 0

		FindPos = curpos
		Do While FindPos <= TextLength And FindPos <> -1
			If DlgData.back Then
				FindPos = DlgData.RichEd.Find(SearchFor, 0, FindPos, DlgData.back, DlgData.capitals, DlgData.word)
			Else
				FindPos = DlgData.RichEd.Find(SearchFor, FindPos, TextLength, DlgData.back, DlgData.capitals, DlgData.word)
			End If

			If FindPos <> -1 Then
				AddToFindArray(FindPos)
				' Forward searches resume after the whole match, so overlapping occurrences are
				' skipped; e.g. "aa" in "aaa" yields only offset 0.
				If DlgData.back = False Then FindPos = FindPos + SearchFor.Length
			End If
		Loop
	End Sub

	Private Sub AddToFindArray(ByVal position As Integer)
		If FindArray_int.GetLength(0) <= FindArray_cnt Then
			ReDim Preserve FindArray_int(FindArray_cnt + 100)
		End If
		FindArray_int(FindArray_cnt) = position
		FindArray_cnt += 1
	End Sub

	Private Sub FillIndexCountText(ByVal index As Integer)
		Dim Start As Integer
		Dim End_Renamed As Integer
		Dim pos As Integer
		Dim count_index As String

		If FindArray_cnt > 0 Then
			pos = FindArray_int(index)

			' The context reaches up to 10 characters on each side, clamped to the text; e.g. a
			' 3-character match at 5 gives Start 0 and End 18.
			Start = pos - 10
			If Start < 0 Then Start = 0
			End_Renamed = pos + DlgData.SearchFor.Length + 10
			If End_Renamed > DlgData.RichEd.TextLength Then End_Renamed = DlgData.RichEd.TextLength

			count_index = (ActIndex + 1).ToString & "/" & FindArray_cnt.ToString & ": "

			' The ">" is inserted before the "<" so its offset, computed on the unmarked text, is
			' not moved by the earlier marker.
			found_text = DlgData.RichEd.GetText(Start, End_Renamed - start)

			'Add markers to the end of the mark and before it
			found_text = found_text.Insert(pos - Start + DlgData.SearchFor.Length, ">")

			'Add markers
			found_text = found_text.Insert(pos - Start, "<")

			'Text into Textbox
			TB_Found.Text = count_index & found_text

			'Ablageposition des aktuellen findbegriffs im Dokument merken
			LastFoundPos = pos

			'Aktivate buttons. We are able to work with this word ;-)
			BT_Skip.Enabled = True
			BT_Replace.Enabled = True
			BT_All.Enabled = True
		Else
			TB_Found.Text = "0/0"
			'Deactivate buttons, we don't want to work with nothing
			BT_Skip.Enabled = False
			BT_Replace.Enabled = False
			BT_All.Enabled = False
		End If
	End Sub

	''' <summary>
	''' This adds shift to each stored position at or after pos. For example, replacing a
	''' 2-character match at 10 with 3 characters gives pos 12 and shift 1, so a match at 20 moves
	''' to 21.
	''' </summary>
	Private Sub UpdateFindArray(ByVal pos As Integer, ByVal shift As Integer)
		If shift = 0 Then Exit Sub
		For i As Integer = 0 To FindArray_cnt - 1
			If FindArray_int(i) >= pos Then FindArray_int(i) += shift
		Next
	End Sub

	Private Sub ReplaceAtIndex(ByVal index As Integer)
		Dim pos As Integer
		Dim find_len As Integer
		Dim result As RichEdError

		' An out-of-range index is ignored, and a read-only document is announced while positions
		' stay unchanged.
		If index >= 0 And index < FindArray_cnt Then
			pos = FindArray_int(index)
			find_len = DlgData.SearchFor.Length

			' Select the WRONG text and replace it with the RIGHT text.
			DlgData.RichEd.SetSel(pos, pos + find_len)
			result = DlgData.RichEd.Replace_Sel_Text(DlgData.ReplaceWith)
			Select Case result
				Case RichEdError.ok
					UpdateFindArray(pos + find_len, DlgData.ReplaceWith.Length - find_len)
				Case RichEdError.isReadOnly
					Audio.SpeakerSystem.speak(Editor.str.Sp_FileIsReadonly, Nothing, False)
				Case Else
			End Select
		End If
	End Sub

	''' <summary>
	''' Past the last match, NextIndex closes the dialog with OK and returns False, so callers stop.
	''' </summary>
	Private Function NextIndex() As Boolean
		ActIndex += 1
		If ActIndex < FindArray_cnt Then
			Return True
		Else
			Audio.BusyBeep_Stop(False)
			Editor.SuppressEditorMessage = True
			Me.Hide()
			RaiseEvent done(Windows.Forms.DialogResult.OK, LastFoundPos)

			Return False
		End If
	End Function
End Class
