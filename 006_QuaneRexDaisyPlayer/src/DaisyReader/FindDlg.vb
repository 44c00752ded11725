' Collects a search text, a titles-only flag and a direction, and hands them to the listener
' through FindEvent when OK is pressed. The constructor fills the direction list with forward at
' index 0 and backward at index 1, and OnOK maps that index onto the Direction enum.
Imports Pronto

Namespace DaisyReader
Public Class FindDlg

    Private oStrings As Strings.FindDlgStrings
    Private WithEvents oFR As Pronto.FormReader

    Public Sub New(ByVal sLocFile As String)

        InitializeComponent()

        oStrings = New Strings.FindDlgStrings()

        oFR = New FormReader(Me, False)

        oFR.LocalizeControls(sLocFile, "clsFindDlg")

        oFR.LocalizeStrings(oStrings, sLocFile, "")

        oFR.SetCancelButton(Me.btCancel)
        oFR.SetDefaultButton(Me.btOk)

        Me.lsDirection.Items.Add(oStrings.msg_forward)
        Me.lsDirection.Items.Add(oStrings.msg_backword)
        Me.lsDirection.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Enum values do not match list positions: index 0 becomes FORWARD (1) and index 1 becomes
    ''' BACKWORD (0).
    ''' </summary>
    Public Enum Direction
        FORWARD = 1
        BACKWORD = 0
    End Enum

    Public Event FindEvent(ByVal sText As String, ByVal bTitles As Boolean, ByVal oDir As Direction)

    Public Sub Init()
        Me.tbFind.Focus()
        Me.tbFind.SelectionStart = 0
        Me.tbFind.SelectionLength = tbFind.Text.Length
    End Sub

#Region "Event Handlers"
    Private Sub MBDone(ByVal dlgRes As System.Windows.Forms.DialogResult)
        Me.tbFind.Focus()
    End Sub

    Private Sub OnOK()
        Dim o As FindDlg.Direction

        If Me.lsDirection.SelectedIndex = 1 Then
            o = Direction.BACKWORD
        Else
            o = Direction.FORWARD
        End If

        ' Empty text keeps the dialog open and shows a message; MBDone returns focus to the text
        ' box once that message closes.
        If Me.tbFind.Text.Equals(String.Empty) Then
            StandardDialogs.MsgBox.Show(oStrings.msg_no_text, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MBDone))
            Return
        End If

        ' Raised before Hide, so the listener receives the values while the dialog is still shown.
        RaiseEvent FindEvent(Me.tbFind.Text, Me.chOnlyTitles.Checked, o)

        Me.Hide()
    End Sub

    Private Sub OnCancel()
        Me.Hide()
    End Sub


    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        OnOK()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        OnCancel()
    End Sub
#End Region

End Class
End Namespace
