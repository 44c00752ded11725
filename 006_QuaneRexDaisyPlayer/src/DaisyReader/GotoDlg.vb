' Asks for a number used to go to a bookmark or page, insert a bookmark or remove one, and reports
' it through GotoEvent. One dialog serves all four GotoType modes: the constructor keeps the
' localization file path, and Init reloads the control texts from the section chosen for the mode,
' so Init must be called before each showing. Cancel raises GotoEvent with an empty string, which
' lets a listener tell a cancel apart from a number.
Imports Pronto

Namespace DaisyReader
Public Class GotoDlg

    ''' <summary>
    ''' Section names in the localization file, one per GotoType.
    ''' </summary>
    Const sGotoBmDlg As String = "Dlg_Goto_Bookmark"
    Const sInsertBmDlg As String = "Dlg_Insert_Bookmark"
    Const sRemoveBmDlg As String = "Dlg_Remove_Bookmark"
    Const sGotoPageDlg As String = "Dlg_Goto_Page"

    Public Enum GotoType
        GOTO_BOOKMARK = 0
        INSERT_BOOKMARK = 1
        REMOVE_BOOKMARK = 2
        GOTO_PAGE = 3
    End Enum

    Public Event GotoEvent(ByVal nPos As String)

    Private oStrings As Strings.GotoDlgStrings

    Private WithEvents oFR As FormReader

    Private sLocFile As String

    Public Sub New(ByVal sLocFile As String)

        InitializeComponent()

        oFR = New FormReader(Me, False)

        oStrings = New Strings.GotoDlgStrings

        oFR.LocalizeStrings(oStrings, sLocFile, "")

        oFR.SetDefaultButton(Me.btOk)
        oFR.SetCancelButton(Me.btCancel)

        Me.sLocFile = sLocFile

    End Sub

    Public Sub Init(ByVal dlgType As GotoType)
        Select Case dlgType
            Case GotoType.GOTO_BOOKMARK
                oFR.LocalizeControls(sLocFile, sGotoBmDlg)
            Case GotoType.GOTO_PAGE
                oFR.LocalizeControls(sLocFile, sGotoPageDlg)
            Case GotoType.INSERT_BOOKMARK
                oFR.LocalizeControls(sLocFile, sInsertBmDlg)
            Case GotoType.REMOVE_BOOKMARK
                oFR.LocalizeControls(sLocFile, sRemoveBmDlg)
        End Select

        Me.tbDest.Focus()
        Me.tbDest.SelectionStart = 0
        Me.tbDest.SelectionLength = tbDest.Text.Length
    End Sub

    Private Sub btOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btOk.Click
        OnOK()
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCancel.Click
        OnCancel()
    End Sub

    Private Sub MBDone(ByVal dlgRes As System.Windows.Forms.DialogResult)
        Me.tbDest.Focus()
    End Sub

    Private Sub OnOK()
        Dim nPos As String = String.Empty

        Dim bRes As Boolean

        ' The text is accepted only if GetNumberString returns True; otherwise a message is shown,
        ' the dialog stays open and MBDone puts focus back on the text box.
        bRes = Utils.GetNumberString(tbDest.Text, nPos)

        If Not bRes Then
            StandardDialogs.MsgBox.Show(oStrings.msg_not_a_number, StandardDialogs.MsgBox.enButtons.OK, StandardDialogs.MsgBox.enDefaultBt.BtOK, New StandardDialogs.MsgBox.MsgBoxDone(AddressOf MBDone))
            Return
        End If

        RaiseEvent GotoEvent(nPos)

        Me.Hide()
    End Sub

    Private Sub OnCancel()
        RaiseEvent GotoEvent(String.Empty)
        Me.Hide()
    End Sub

End Class
End Namespace
