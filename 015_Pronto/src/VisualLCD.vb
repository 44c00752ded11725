''' <summary>
''' Settings form with one checkbox that enables the visual display and an OK button that hides the
''' form. FormReader localizes the controls and puts the initial focus on the checkbox before the
''' form is shown. Checking the box initializes Visual_Display and unchecks it again, with a serial
''' port error message, when initialization does not leave Status at 1.
''' </summary>
Friend Class VisualLCD

    Private WithEvents FormReader As FormReader

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.MyNew()
    End Sub


    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        FormReader.LocalizeControls("MainMenu.xml", Nothing)
        FormReader.SetDefaultButton(BT_OK)
    End Sub


    Public Overloads Sub Show()
        FormReader.SetInitialFocus(CB_Enabled)
        MyBase.Show()
    End Sub


    Private Sub CB_Enabled_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_Enabled.CheckedChanged
        Dim OldVal As Boolean = False
        If Not OldVal Then
            ' init runs on every change, unchecking included.
            Visual_Display.init()
            If Me.CB_Enabled.Checked And Visual_Display.Status <> 1 Then
                OldVal = True
                ' Unchecking raises CheckedChanged again, which calls init once more before the
                ' error message is shown.
                Me.CB_Enabled.Checked = False
                OldVal = False
                StandardDialogs.MsgBox.ShowMessage(Strings.General.Msg_CouldNotAccessSerialPort, StandardDialogs.MsgBox.enMessageType.error)
            End If
        End If
    End Sub


    Private Sub BT_OK_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles BT_OK.Click
        Me.Hide()
    End Sub

End Class
