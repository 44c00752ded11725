' Dialog for choosing how messages are presented and whether they hide after a timeout. The shared
' settings object loads from Pronto.xml and the localized strings from MainMenu.xml. Show copies
' the settings into the controls. OK checks the timeout, writes the values back and saves them,
' while Cancel only hides the dialog. Which timeout controls are enabled depends on the
' presentation choice and the checkbox, through UpdateControlsVisibility.
Partial Friend Class MessageSettings

    Friend Shared settings As New Message_Settings("Pronto.xml")
    Friend Shared str As New MessageSettings_Strings("MainMenu.xml")

    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MyNew()
    End Sub

    Friend Class Message_Settings

        Enum enPresentation
            suppress
            Speech
            BrailleAndSpeech
            BrailleOnly
        End Enum
        ''' <summary>
        ''' Stores an enPresentation value as an integer, which is also used directly as the list
        ''' box index; the default 2 is BrailleAndSpeech.
        ''' </summary>
        Public Presentation As Integer = 2
        Public HideAfterTimeout As Boolean = True
        ''' <summary>
        ''' The dialog only accepts values from 1000 to 10000 here.
        ''' </summary>
        Public Timeout As Integer = 5000

        'Liefert den aktuellen Timeout, unter berücksichtigung der Einstellung HideAfterTimeout
        Public Function CurrentTimeout() As Integer
            ' Zero stands for no automatic hiding, so HideAfterTimeout False gives 0 even when
            ' Timeout is 5000.
            If Not HideAfterTimeout Then
                Return 0
            Else
                Return Timeout
            End If
        End Function

        Sub New(ByVal xmlfile As String)
            Pronto.FormReader.ReadUserData(Me, "Pronto.xml", "")
        End Sub

    End Class


    Friend Class MessageSettings_Strings
        Public Msg_InvalidTimeoutValue As String = "Invalid timeout-value. Use integer values from 1000 to 10000."
        Sub New(ByVal xmlfile As String)
            Pronto.FormReader.LocalizeStrings_Shared(Me, xmlfile, "MessageSettings_Strings", Nothing)
        End Sub
    End Class

    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Friend Overloads Sub Show()
        MyBase.Show()

        ' The stored number is used as the list index, so the list order must match
        ' enPresentation.
        LB_Presentation.SelectedIndex = settings.Presentation
        CB_timeout.Checked = settings.HideAfterTimeout
        TB_Timeout.Text = settings.Timeout.ToString
        ' Runs after the values are loaded, so the enabled states match the stored settings.
        UpdateControlsVisibility()

        LB_Presentation.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Dim errorcode As Integer = 0
        With settings
            ' The text is parsed only when hiding is checked; otherwise the old Timeout is kept.
            ' For example, 500 or "abc" sets errorcode 1, while 3000 is stored.
            If CB_timeout.Checked Then
                Try
                    Dim i As Integer = Integer.Parse(TB_Timeout.Text)
                    If i < 1000 Or i > 10000 Then
                        errorcode = 1
                    Else
                        .Timeout = i
                    End If
                Catch ex As Exception
                    errorcode = 1
                End Try
            End If
            ' If the timeout was invalid, the other two settings are left unchanged.
            If errorcode = 0 Then
                .Presentation = LB_Presentation.SelectedIndex
                .HideAfterTimeout = CB_timeout.Checked
            End If
        End With
        If errorcode = 1 Then
            TB_Timeout.Focus()
            Pronto.StandardDialogs.MsgBox.ShowMessage(str.Msg_InvalidTimeoutValue, Pronto.StandardDialogs.MsgBox.enMessageType.[error])
        Else
            ' Only valid input is saved. On error, the dialog stays open with focus on the timeout
            ' box.
            Pronto.FormReader.WriteUserData(settings, "Pronto.xml", "")
            Me.Hide()
        End If
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub CB_timeout_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_timeout.CheckedChanged
        UpdateControlsVisibility()
    End Sub

    Private Sub LB_Presentation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB_Presentation.SelectedIndexChanged
        UpdateControlsVisibility()
    End Sub

    Private Sub UpdateControlsVisibility()
        ' Timeout options apply only to indexes 2 and 3, BrailleAndSpeech and BrailleOnly.
        CB_timeout.Enabled = (LB_Presentation.SelectedIndex >= 2)
        TB_Timeout.Enabled = CB_timeout.Enabled And CB_timeout.Enabled And CB_timeout.Checked
    End Sub

End Class
