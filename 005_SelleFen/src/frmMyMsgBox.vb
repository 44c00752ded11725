' A message dialog that shows one text on screen and, when its message box is announced, swaps in
' a separate speech string through the FormReader speech event. ShowText stores the speech text,
' enables or disables OK, fills and selects the box, then shows the form. Showing and hiding keep
' this form's name in frmDirectEmailClient.listofShownForms. Pressing OK hides the form, then
' raises MyMsgBoxUserPressedOK.
Imports Pronto.Controls
Imports Pronto

Public Class frmMyMsgBox

    Private WithEvents oFR As Pronto.FormReader
    Public Event MyMsgBoxUserPressedOK()

    Private sSpeechMsg As String
    Public bFormActive As Boolean

    Public bShownWhenOperationInProgress As Boolean
    Public Sub New()
        MyBase.New()

        sSpeechMsg = ""
        bFormActive = False
        bShownWhenOperationInProgress = False

        InitializeComponent()
        ' MyNew runs after InitializeComponent because it uses txtMessage and btnOK.
        MyNew("EmailClientLoc.xml")
    End Sub

    Public Sub MyNew(ByVal sLocFile As String)
        txtMessage.NonLiteraryContext = True

        oFR = New FormReader(Me, False)
        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnOK)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub

    Public Sub ShowText(ByVal sBrailleMessage As String, ByVal sSpeechMessage As String, Optional ByVal bKeepItOpen As Boolean = False)

        Audio.ShutUp()
        sSpeechMsg = sSpeechMessage
        ' With bKeepItOpen True, OK is disabled and the user cannot dismiss the form, so the
        ' caller must call HideMe.
        btnOK.Enabled = Not bKeepItOpen
        bShownWhenOperationInProgress = bKeepItOpen
        txtMessage.Text = sBrailleMessage
        txtMessage.SelectAll()
        btnOK.Focus()
        Me.txtMessage.Focus()
        ShowMe()
    End Sub


    Private Sub oFR_ON_BrailleOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String) Handles oFR.ON_BrailleOut
        If C.C Is Me.txtMessage Then
            ' Braille output for the message box drops its label, leaving only the text.
            label = ""
        End If

    End Sub

    Private Sub oFR_ON_SpeechOut(ByVal C As Pronto.FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As Pronto.ParserControl) Handles oFR.ON_SpeechOut

        If C.C Is Me.txtMessage Then
            ' A disabled OK means ShowText got bKeepItOpen True, so the box is spoken silently;
            ' otherwise its content becomes sSpeechMsg.
            If btnOK.Enabled = False Then
                label = ""
                content = ""
            Else
                content = sSpeechMsg
            End If
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Hiding first means handlers of the event already see the form hidden and out of the
        ' list.
        HideMe()
        RaiseEvent MyMsgBoxUserPressedOK()
    End Sub

    Private Sub ShowMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            ' Removing then adding keeps one entry for this name and moves it to the end, e.g.
            ' {"frmMyMsgBox","x"} becomes {"x","frmMyMsgBox"}.
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)

        Me.Show()
    End Sub

    Public Sub HideMe()
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If

        Me.Hide()
    End Sub

    Private Sub frmMyMsgBox_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        bFormActive = True
    End Sub

    Private Sub frmMyMsgBox_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        bFormActive = False
    End Sub
End Class
