' Edits one of three braille cursor styles (reading, editing or grade 2 input), each a set of dot
' pattern, inverted flag, blinking flag and blink interval held in BrailleSettings. Show records
' the chosen mode, localizes the form and loads that mode's stored values into the controls. OK
' validates the dot string and, when blinking is on, the interval, then writes every field back
' for the same mode and calls SaveUserData. Cancel only hides the form, so a Show call must set
' the mode before OK can store anything.
Imports Pronto.Braille
Imports Pronto.Strings
Imports Pronto.StandardDialogs

Friend Class BrailleCursor
    Inherits System.Windows.Forms.Form

#Region " Fields "
    ''' <summary>
    ''' Created in MyNew and used for localization, default and cancel buttons, and initial focus.
    ''' </summary>
    Private WithEvents FormReader As FormReader
#End Region

#Region " New "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub
#End Region

#Region " Private "
    Private Sub MyNew()
        ' Runs once per instance, after InitializeComponent, so BT_OK, BT_Cancel and the other
        ' controls already exist when they are registered here.
        FormReader = New FormReader(Me, True)
        With FormReader
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
#End Region

#Region " EventHandler "

    ''' <summary>
    ''' Chooses which of the three setting groups WriteControls loads and DoButtonOK writes; it is
    ''' only set by Show.
    ''' </summary>
    Private CursorMode As Braille.clsBrlOutDev.enCursorMode

    Friend Overloads Sub Show(ByVal CursorMode As Braille.clsBrlOutDev.enCursorMode)
        MyBase.Show()
        ' Set before WriteControls below, which reads it to pick the values to display.
        Me.CursorMode = CursorMode
        ' Without a title button, localization gets no mode key; otherwise each mode passes its
        ' own key, and a mode outside the three cases gets no localization call.
        If FormReader.GetTitleButton Is Nothing Then
            FormReader.LocalizeControls("MainMenu.xml", Nothing)
        Else
            Select Case CursorMode
                Case clsBrlOutDev.enCursorMode.read
                    FormReader.LocalizeControls("MainMenu.xml", "CB_ReadingCursor")
                Case clsBrlOutDev.enCursorMode.edit
                    FormReader.LocalizeControls("MainMenu.xml", "CB_EditingCursor")
                Case clsBrlOutDev.enCursorMode.input_grade2
                    FormReader.LocalizeControls("MainMenu.xml", "EditingCursor")
            End Select
        End If
        WriteControls()
        FormReader.SetInitialFocus(Me.TB_Dots)
    End Sub

    Private Sub WriteControls()
        Select Case CursorMode
            Case clsBrlOutDev.enCursorMode.read
                ' Convert.ToByte throws if the stored dot value lies outside 0 to 255, so the
                ' stored dot values must fit in one byte.
                TB_Dots.Text = Tables.dots_to_dotstring(Convert.ToByte(Braille.BrailleSettings.ReadCursor_Dots))
                CB_Inverted.Checked = Braille.BrailleSettings.ReadCursor_Inverted
                CB_Blinking.Checked = Braille.BrailleSettings.ReadCursor_Blinking
                TB_Interval.Text = Braille.BrailleSettings.ReadCursor_Interval.ToString
            Case clsBrlOutDev.enCursorMode.edit
                TB_Dots.Text = Tables.dots_to_dotstring(Convert.ToByte(Braille.BrailleSettings.EditCursor_Dots))
                CB_Inverted.Checked = Braille.BrailleSettings.EditCursor_Inverted
                CB_Blinking.Checked = Braille.BrailleSettings.EditCursor_Blinking
                TB_Interval.Text = Braille.BrailleSettings.EditCursor_Interval.ToString
            Case clsBrlOutDev.enCursorMode.input_grade2
                TB_Dots.Text = Tables.dots_to_dotstring(Convert.ToByte(Braille.BrailleSettings.Grade2Cursor_Dots))
                CB_Inverted.Checked = Braille.BrailleSettings.Grade2Cursor_Inverted
                CB_Blinking.Checked = Braille.BrailleSettings.Grade2Cursor_Blinking
                TB_Interval.Text = Braille.BrailleSettings.Grade2Cursor_Interval.ToString
        End Select
        ' The interval field is editable only while blinking is on. The CheckedChanged handler
        ' keeps this in sync afterwards.
        TB_Interval.Enabled = CB_Blinking.Checked
    End Sub

    Private Sub DoButtonOK()
        Dim Interval As Int32
        Dim MINValue As Int32 = 200
        Dim MAXValue As Int32 = 2000
        Dim InvalidNumber As Boolean = False
        Dim Dots As Int32
        ' Empty text is accepted and stores whatever it converts to; non-empty text that converts
        ' to 0 is treated as an unreadable pattern and rejected.
        Dots = Tables.dotstring_to_dots(TB_Dots.Text)
        If Not TB_Dots.Text = "" AndAlso Dots = 0 Then
            TB_Dots.Focus()
            MsgBox.ShowMessage(General.Msg_InvalidInput, MsgBox.enMessageType.error)
            Exit Sub
        End If
        If CB_Blinking.Checked Then
            Try
                ' Non-numeric or overflowing text throws. The field is then reset to the stored
                ' interval, and Interval stays 0, which also fails the range test below.
                Interval = Convert.ToInt32(TB_Interval.Text)
            Catch ex As Exception
                InvalidNumber = True
                Select Case CursorMode
                    Case clsBrlOutDev.enCursorMode.read
                        TB_Interval.Text = Braille.BrailleSettings.ReadCursor_Interval.ToString
                    Case clsBrlOutDev.enCursorMode.edit
                        TB_Interval.Text = Braille.BrailleSettings.EditCursor_Interval.ToString
                    Case clsBrlOutDev.enCursorMode.input_grade2
                        TB_Interval.Text = Braille.BrailleSettings.Grade2Cursor_Interval.ToString
                End Select
            End Try
            ' Both bounds are inclusive: "200" and "2000" pass, while "150" or "2500" set
            ' InvalidNumber.
            If Interval < MINValue Or Interval > MAXValue Then InvalidNumber = True
        End If
        If InvalidNumber Then
            TB_Interval.Focus()
            Dim strMessage As String
            strMessage = General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            ' Fills the placeholders, so the message reads with 200 and 2000 in place of _MIN_ and
            ' _MAX_.
            strMessage = strMessage.Replace("_MIN_", MINValue.ToString).Replace("_MAX_", MAXValue.ToString)
            MsgBox.ShowMessage(strMessage, MsgBox.enMessageType.error)
            Exit Sub
        End If
        ' Reached only after all validation passes, so a rejected OK leaves every stored setting
        ' of the mode unchanged.
        Select Case CursorMode
            Case clsBrlOutDev.enCursorMode.read
                Braille.BrailleSettings.ReadCursor_Dots = Dots
            Case clsBrlOutDev.enCursorMode.edit
                Braille.BrailleSettings.EditCursor_Dots = Dots
            Case clsBrlOutDev.enCursorMode.input_grade2
                Braille.BrailleSettings.Grade2Cursor_Dots = Dots
        End Select

        Select Case CursorMode
            Case clsBrlOutDev.enCursorMode.read
                Braille.BrailleSettings.ReadCursor_Inverted = CB_Inverted.Checked
            Case clsBrlOutDev.enCursorMode.edit
                Braille.BrailleSettings.EditCursor_Inverted = CB_Inverted.Checked
            Case clsBrlOutDev.enCursorMode.input_grade2
                Braille.BrailleSettings.Grade2Cursor_Inverted = CB_Inverted.Checked
        End Select

        Select Case CursorMode
            Case clsBrlOutDev.enCursorMode.read
                Braille.BrailleSettings.ReadCursor_Blinking = CB_Blinking.Checked
            Case clsBrlOutDev.enCursorMode.edit
                Braille.BrailleSettings.EditCursor_Blinking = CB_Blinking.Checked
            Case clsBrlOutDev.enCursorMode.input_grade2
                Braille.BrailleSettings.Grade2Cursor_Blinking = CB_Blinking.Checked
        End Select
        ' With blinking off the interval field is neither validated nor stored, and the earlier
        ' interval stays in the settings.
        If CB_Blinking.Checked Then
            Select Case CursorMode
                Case clsBrlOutDev.enCursorMode.read
                    Braille.BrailleSettings.ReadCursor_Interval = Interval
                Case clsBrlOutDev.enCursorMode.edit
                    Braille.BrailleSettings.EditCursor_Interval = Interval
                Case clsBrlOutDev.enCursorMode.input_grade2
                    Braille.BrailleSettings.Grade2Cursor_Interval = Interval
            End Select
        End If

        ' Called only after the dots, inverted, blinking and interval fields of the current mode
        ' are written.
        SaveUserData()
        ' Hide keeps the instance, and the next Show reloads the controls from the settings.
        Hide()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoButtonOK()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        ' Edits are discarded because nothing is written, and the next Show overwrites the
        ' controls with the stored values.
        Hide()
    End Sub

    Private Sub CB_Blinking_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Blinking.CheckedChanged
        TB_Interval.Enabled = CB_Blinking.Checked
    End Sub
#End Region

End Class
