' Lets the user edit braille display and soft line break options in a form that is hidden rather
' than closed, and reports the outcome through the done event. Show copies the current
' EditorSettings into the controls before displaying the form. OK checks the break position,
' writes every value back and saves, while Cancel keeps the stored values. Both exits set
' Editor.SuppressEditorMessage, hide the form and then raise done.
Option Explicit On
Option Strict On

Friend Class BrailleSettings
    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Raised only after the form hides, with OK only once values are saved; an out-of-range
    ''' position raises nothing and leaves the form open.
    ''' </summary>
    Public Event done(ByVal result As System.Windows.Forms.DialogResult) 'with result (ok/cancel)

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Public Overloads Sub Show()
        'apply current settings
        With New EditorSettings
            CB_WholeWords.Checked = .BrlShowWholeWords
            CB_ShowFormatting.Checked = .BrlShowFormattingChars
            CB_ShowBrlWhileContReading.Checked = .BrlShowDuringContReading
            CB_SoftLineBreaks.Checked = .UseSoftLineBreaks
            TB_SoftLineBreakPosition.Text = .SoftLineBreakPosition.ToString
            ' The position box is editable only while soft line breaks are on; the
            ' CheckStateChanged handler keeps it in step afterwards.
            TB_SoftLineBreakPosition.Enabled = CB_SoftLineBreaks.Checked
        End With
        MyBase.Show()
        Me.Focus()
        CB_WholeWords.Focus()
    End Sub

    Private Sub CB_SoftLineBreaks_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_SoftLineBreaks.CheckStateChanged
        TB_SoftLineBreakPosition.Enabled = CB_SoftLineBreaks.Checked
    End Sub

    Private Sub BtSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        DoSaveClick()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoCancelClick()
    End Sub

    Private Sub DoSaveClick()
        Dim valid_value As Boolean = True
        ' Starts from the stored position, so with soft breaks off the old value is written back
        ' unchanged.
        Dim line_break_position As Integer = EditorSettings.SoftLineBreakPosition
        If (CB_SoftLineBreaks.Checked) Then
            With (TB_SoftLineBreakPosition)
                line_break_position = Strings.read_int(.Text)
                ' Bounds are inclusive: 10 and 300 pass, while 9 or 301 block saving. The same
                ' limits are written into the error message below, so change both together.
                If line_break_position < 10 Or line_break_position > 300 Then
                    valid_value = False
                End If
            End With
        Else
            'don't save any other value
        End If

        If valid_value Then
            With New EditorSettings
                .BrlShowWholeWords = CB_WholeWords.Checked
                .BrlShowFormattingChars = CB_ShowFormatting.Checked
                .BrlShowDuringContReading = CB_ShowBrlWhileContReading.Checked
                .UseSoftLineBreaks = CB_SoftLineBreaks.Checked
                .SoftLineBreakPosition = line_break_position
            End With
            EditorSettings.save()
            Editor.SuppressEditorMessage = True
            Me.Hide()
            RaiseEvent done(DialogResult.OK)
        Else
            ' On failure nothing is saved: the box reverts to the stored position and the form
            ' stays open without raising done.
            TB_SoftLineBreakPosition.Text = EditorSettings.SoftLineBreakPosition.ToString
            TB_SoftLineBreakPosition.Focus()
            Dim msg As String = Strings.General.Msg_ValueOutOfValidRange_MIN_to_MAX_
            msg = msg.Replace("_MIN_", "10").Replace("_MAX_", "300")
            StandardDialogs.MsgBox.ShowMessage(msg, StandardDialogs.MsgBox.enMessageType.error)
        End If
    End Sub

    Private Sub DoCancelClick()
        Editor.SuppressEditorMessage = True
        Me.Hide()
        RaiseEvent done(DialogResult.Cancel)
    End Sub

End Class
