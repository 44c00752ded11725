Imports DirectMailClient
Imports util
<CLSCompliant(False)> _
Public Class frmEmail

    Private WithEvents oFR As Pronto.FormReader
    Private oECStrings As clsEmailClientStrings   'Holds the strings to speal for the Email client
    Public openEmailData As OpenEmailInfo
    ''' <summary>
    ''' True between Activated and Deactivate.
    ''' </summary>
    Public bFormActive As Boolean = False
    'Events
    Public Event OnEmailClose(ByVal oOpenEmailData As OpenEmailInfo)
    Public Event OnSaveAttachment(ByVal oAttachment As MailAttachment, ByVal sFileWithPath As String)

    Private WithEvents fAttachments As frmAttachments
    Private Avoid_GotFocus As Boolean = False

    Public Sub New(ByVal formAttachments As frmAttachments)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        fAttachments = formAttachments
        Me.MyNew("EmailClientLoc.xml")
    End Sub

    Public Sub MyNew(ByVal sLocFile As String)
        tbCc.NonLiteraryContext = True 'Spell out characters at the beginning of this field
        tbTo.NonLiteraryContext = True
        tbFrom.NonLiteraryContext = True
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(Me.btnClose)
        oFR.SetCancelButton(Me.btnClose)
        oFR.LocalizeControls(sLocFile, Nothing)
    End Sub

    ''' <summary>
    ''' bForceFocusOnSubject overrides bSetFocusToSubject; when it is False, bSetFocusToSubject
    ''' picks Attachments or Subject over the To field.
    ''' </summary>
    Public Overloads Sub Show(ByVal openEmail As OpenEmailInfo, ByVal bSetFocusToSubject As Boolean, ByVal oEmailClientStrings As clsEmailClientStrings, _
                              Optional ByVal bForceFocusOnSubject As Boolean = False)
        Pronto.Audio.ShutUp()
        oECStrings = oEmailClientStrings

        openEmailData = openEmail
        FillDataFields()
        ' Set while Show moves focus and displays the form, so a GotFocus on the Body button
        ' during showing does not hide this screen and open the body.
        Avoid_GotFocus = True  'Just intended to be used in btnBody_GotFocus

        'Keep track of what screens are being shown
        If frmDirectEmailClient.listofShownForms.Count = 0 OrElse frmDirectEmailClient.listofShownForms(frmDirectEmailClient.listofShownForms.Count - 1) <> Me.Name Then
            frmDirectEmailClient.listofShownForms.Add(Me.Name)
        End If
        ' Shown before the focus is set: a hidden form's controls can't take the focus.
        ShowMe()

        'Need to set the focus on the Subject line control (Subject: text box)
        If bForceFocusOnSubject = False Then
            If bSetFocusToSubject Then
                ' With attachments, focus lands on the Attachments button first; otherwise on
                ' Subject.
                If openEmailData.openEmailMessage.attachmentsList.Count > 0 Then
                    Me.btnAttachments.Focus()
                Else
                    Me.tbSubject.Focus()
                End If
            Else
                Me.tbTo.Focus()
            End If
        Else
            Me.tbSubject.Focus()
        End If

        Avoid_GotFocus = False 'Just intended to be used in btnBody_GotFocus
    End Sub

    Private Sub FillDataFields()
        tbFrom.Text = openEmailData.openEmailMessage.from
        tbTo.Text = openEmailData.openEmailMessage.toField
        tbCc.Text = openEmailData.openEmailMessage.cc
        tbSubject.Text = openEmailData.openEmailMessage.subject
        tbDate.Text = Pronto.DateTime.Date2Str(openEmailData.openEmailMessage.dateMsg) & " " & _
                      Pronto.DateTime.Time2HMSStr(openEmailData.openEmailMessage.dateMsg)
        ' The Attachments button is enabled only when the message has attachments.
        If openEmailData.openEmailMessage.attachmentsList.Count > 0 Then
            btnAttachments.Enabled = True
        Else
            btnAttachments.Enabled = False
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Hide first so this form is off the shown-screens list before OnEmailClose handlers run.
        HideMe()
        RaiseEvent OnEmailClose(openEmailData)
    End Sub

    'Move to the next control (Body edit control) once Enter has been pressed in the body button
    Private Sub btnBody_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBody.GotFocus
        ' Focus reaching the Body button opens the body editor at once and hides this screen; only
        ' Show suppresses that.
        If Avoid_GotFocus Then Exit Sub
        HideMe()
        openEmailData.Editor_OpenMailParams.Show()
    End Sub

    Private Sub btnAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttachments.Click
        If openEmailData.openEmailMessage.attachmentsList.Count > 0 Then fAttachments.Show(openEmailData, Nothing, oECStrings)
    End Sub

    Public Sub ShowMe()
        'Keep track of what screens are being shown
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            ' The list acts as a stack of shown screens; this form moves to the top.
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        MyBase.Show()
    End Sub

    Public Sub HideMe()
        'Remove from the stack of shown forms
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            ' Removes every entry with this name.
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item As String) item.CompareTo(Me.Name) = 0)
        End If
        MyBase.Hide()
    End Sub

    Private Sub frmEmail_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        bFormActive = True
    End Sub
    Private Sub frmEmail_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        bFormActive = False
    End Sub
End Class
