' Lets the user edit the date and time display patterns kept in DateTime.Settings. Each Show
' copies the current settings into the controls. OK validates the five patterns with checkData,
' which counts pattern letters through strContainsToken, and only when all pass writes the
' controls back, saves and hides. Cancel only hides, so the next Show overwrites unsaved edits.
Imports Pronto.Controls.UserMessages
Imports Pronto.StandardDialogs

Public Class DateTimeFormat

#Region " Windows Form Designer generated code "

	Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
		MyNew()
    End Sub

#End Region


	Public WithEvents FormReader As FormReader
	''' <summary>
	''' Runs after InitializeComponent, because it hands the designer-created buttons to FormReader.
	''' </summary>
	Private Sub MyNew()
		Me.FormReader = New FormReader(Me, True)
		Me.FormReader.LocalizeControls("MainMenu.xml", Nothing)

		Me.FormReader.SetDefaultButton(Me.BT_OK)
		Me.FormReader.SetCancelButton(Me.BT_Cancel)
	End Sub

	''' <summary>
	''' Refilling from the live settings on every Show discards edits left from a cancelled or
	''' rejected earlier session.
	''' </summary>
	Friend Shadows Sub Show()
		FillControls(DateTime.Settings)

		Me.FormReader.SetInitialFocus(Me.TB_TinyDatePattern)

		MyBase.Show()
	End Sub

	Private Sub FillControls(ByVal s As DateTime.DateTimeSettings)
		TB_TinyDatePattern.Text = s.TinyDatePattern
		TB_ShortDatePattern.Text = s.ShortDatePattern
		TB_LongDatePattern.Text = s.LongDatePattern

		TB_ShortTimePattern.Text = s.ShortTimePattern
		TB_LongTimePattern.Text = s.LongTimePattern

		Me.CB_UseLongDatePattern.Checked = s.S4_UseLongDatePattern
		Me.CB_UseLongTimePattern.Checked = s.S4_UseLongTimePattern
	End Sub

	Private Sub ReadControls(ByRef s As DateTime.DateTimeSettings)
		s.TinyDatePattern = TB_TinyDatePattern.Text
		s.ShortDatePattern = TB_ShortDatePattern.Text
		s.LongDatePattern = TB_LongDatePattern.Text

		s.ShortTimePattern = TB_ShortTimePattern.Text
		s.LongTimePattern = TB_LongTimePattern.Text

		s.S4_UseLongDatePattern = Me.CB_UseLongDatePattern.Checked
		s.S4_UseLongTimePattern = Me.CB_UseLongTimePattern.Checked
	End Sub

	''' <summary>
	''' Returns 0 when every pattern passes, otherwise the first failing field, 1 to 5. Dates need a
	''' d run of 1-2 and an M run of 1-4, and the long date also needs a y run of 1-6. Times need an
	''' h or H run and an m run, each 1-2.
	''' </summary>
	Private Function checkData() As Integer
		Dim ret As Integer = 0
		Dim testString As String

		' 1. check tiny date
		testString = Me.TB_TinyDatePattern.Text
		If Not (strContainsToken(testString, "d"c, 1, 2) And _
				strContainsToken(testString, "M"c, 1, 4)) Then

			Return 1
		End If

		' 2. check short date
		testString = Me.TB_ShortDatePattern.Text
		If Not (strContainsToken(testString, "d"c, 1, 2) And _
				strContainsToken(testString, "M"c, 1, 4)) Then

			Return 2
		End If

		' 3. check long date
		testString = Me.TB_LongDatePattern.Text
		If Not (strContainsToken(testString, "d"c, 1, 2) And _
				strContainsToken(testString, "M"c, 1, 4) And _
				strContainsToken(testString, "y"c, 1, 6)) Then

			Return 3
		End If

		' 4. check short time
		testString = Me.TB_ShortTimePattern.Text
		If Not ((strContainsToken(testString, "h"c, 1, 2) Or strContainsToken(testString, "H"c, 1, 2)) And _
				strContainsToken(testString, "m"c, 1, 2)) Then

			Return 4
		End If

		' 5. check long time
		testString = Me.TB_LongTimePattern.Text
		If Not ((strContainsToken(testString, "h"c, 1, 2) Or strContainsToken(testString, "H"c, 1, 2)) And _
				strContainsToken(testString, "m"c, 1, 2)) Then

			Return 5
		End If

		Return ret
	End Function

	''' <summary>
	''' True if some unbroken run of tc has a length from min to max. A run is judged when another
	''' character ends it, or at the end of the string. For "ddd.M" with d, 1, 2, the only run is
	''' three long, so the result is False. An empty string also gives False.
	''' </summary>
	Private Function strContainsToken(ByVal str As String, _
									  ByVal tc As Char, _
									  ByVal min As Integer, ByVal max As Integer) As Boolean
		Dim cnt As Integer = 0, c As Char

		For Each c In str
			If c = tc Then
				cnt += 1
			Else
				If cnt >= min And cnt <= max Then
					Return True
				End If
				cnt = 0
			End If
		Next

		Return cnt >= min And cnt <= max
	End Function

	''' <summary>
	''' Only refills the controls. The settings stay unchanged until OK passes validation.
	''' </summary>
	Private Sub BT_SetDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_SetDefaults.Click
		FillControls(DateTime.DateTimeSettings.DefaultValues())
	End Sub

	Private Sub BT_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_OK.Click
		Dim errNr As Integer = checkData()
		Dim errStr As String = ""

		Select Case errNr
			Case 0

			Case 1
				TB_TinyDatePattern.Focus()
				errStr = Strings.DateTime.Msg_InvalidDatePattern

			Case 2
				TB_ShortDatePattern.Focus()
				errStr = Strings.DateTime.Msg_InvalidDatePattern

			Case 3
				TB_LongDatePattern.Focus()
				errStr = Strings.DateTime.Msg_InvalidDatePattern

			Case 4
				TB_ShortTimePattern.Focus()
				errStr = Strings.DateTime.Msg_InvalidTimePattern

			Case 5
				TB_LongTimePattern.Focus()
				errStr = Strings.DateTime.Msg_InvalidTimePattern
		End Select


		If errNr <> 0 Then
			MsgBox.ShowMessage(errStr, MsgBox.enMessageType.[error])
		Else

			ReadControls(DateTime.Settings)

			DateTime.SaveSettingsToXML_and_MyCultureInfo()

			Me.Hide()
		End If
	End Sub

	Private Sub BT_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Cancel.Click
		Me.Hide()
	End Sub

End Class
