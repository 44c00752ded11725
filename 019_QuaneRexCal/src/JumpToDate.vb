''' <summary>
''' A modeless dialog that asks for a date to jump to and reports the outcome only through the done
''' event. Show puts the given date in the text box and focuses it. OK parses the text and accepts
''' years 1900 to 2200, raising done with OK and the date. Cancel raises done with Cancel. Bad input
''' beeps, refocuses the box and shows an error, and the form never closes or hides itself.
''' </summary>
Public Class JumpToDate
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MyNew()
    End Sub


#End Region

    Private WithEvents FormReader As Pronto.FormReader
    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal newDate As Date)

    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Public Overloads Sub Show(ByVal InitDate As Date)
        TB_Date.Text = Pronto.DateTime.Date2Str(InitDate)
        Me.Focus()
        MyBase.Show()
        Me.BringToFront()
        TB_Date.Focus()
    End Sub

    Private Sub SaveAndExit()
        Dim tmpDate As Date
        Dim success As Boolean
        tmpDate = Pronto.DateTime.Str2Date(TB_Date.Text, success)
        If success Then
            ' A date that parses but falls in 1899 or 2201 is rejected like unparsable text.
            If tmpDate.Year > 2200 OrElse tmpDate.Year < 1900 Then success = False
        End If
        If success Then
            RaiseEvent done(DialogResult.OK, tmpDate)
        Else
            Pronto.Audio.beep(Pronto.Audio.enBeep.err, True)
            TB_Date.Focus()
            Pronto.StandardDialogs.MsgBox.ShowMessage( _
                    Calendar.strings.err_InvalidDateForJump, Pronto.StandardDialogs.MsgBox.enMessageType.[error])
        End If
    End Sub

    Private Sub Cancel()
        ' Date.MinValue carries no meaning, so listeners must check result first.
        RaiseEvent done(DialogResult.Cancel, Date.MinValue)
    End Sub

    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        SaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Cancel()
    End Sub
End Class
