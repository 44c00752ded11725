' Presents a search dialog that turns one chosen criterion, plus optional flag checkboxes, into a
' list of IMAP search keywords and hands it to a listener through the Search event, then hides
' itself. ShowMe must get a non-null folder and client before the form appears. It records the
' form's name in the main window's shared list of shown forms, and HideMe removes it again.
' Choosing a date criterion pre-fills a date, and the search button validates the text before any
' criteria are built. The localized labels in the list are mapped back to fixed keywords by
' ReturnTagBasedOnLocalizationName.
Imports DirectMailClient
Imports Pronto
Imports Pronto.StandardDialogs
Imports ProntoLib


<CLSCompliant(false)> _
Public Class frmSearch
#Region "Private dims"

    ''' <summary>
    ''' Set up in the constructor to bind the Enter and Escape buttons and to localize the controls'
    ''' texts.
    ''' </summary>
    Private WithEvents oFR As FormReader
    Private oFolder As MailFolder
    Private oMailCl As MailClient

#End Region

#Region "Events"
    ''' <summary>
    ''' Raised by btnSearch_Click with every criterion already built; the dialog hides itself
    ''' straight after raising it.
    ''' </summary>
    Public Event Search(ByVal scc As SearchCriteriaList)
    Public Event ShowAllMessages()
#End Region

#Region "Form level dims"

    ''' <summary>
    ''' Kept current by the Activated and Deactivate handlers, so it is True only while this window
    ''' has focus.
    ''' </summary>
    Public bFormActive As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Enter runs the search and Escape goes through btnClose_Click, which only hides the form.
        oFR = New Pronto.FormReader(Me, False)
        oFR.SetDefaultButton(btnSearch)
        oFR.SetCancelButton(btnClose)

        oFR.LocalizeControls("EmailClientLoc.xml", Nothing)

        'Populate the list box with search criteria
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_FROM)
        ' The list holds localized labels, and ReturnTagBasedOnLocalizationName matches these same
        ' strings to turn a selection back into a keyword.
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_TO)
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_CC)
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_SUBJECT)
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_ON_DATE)
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_BEFORE_DATE)
        lstSearchCriteria.Items.Add(frmDirectEmailClient.localization.search_AFTER_DATE)

    End Sub

#End Region

#Region "Public functions"

    Public Sub ShowMe(ByVal oMailFolder As MailFolder, ByVal oMailClient As MailClient)
        If oMailClient Is Nothing Then Exit Sub
        If oMailFolder Is Nothing Then Exit Sub
        oMailCl = oMailClient
        ' The default applies only when nothing is selected, so reopening keeps the earlier
        ' choice. Setting it fires SelectedIndexChanged, which clears the search text.
        If lstSearchCriteria.SelectedIndex = -1 Then lstSearchCriteria.SelectedItem = frmDirectEmailClient.localization.search_SUBJECT
        oFolder = oMailFolder

        'write name of this form to the list of shown forms
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            ' Removing before adding keeps the name from appearing twice when ShowMe is called on
            ' a form that is already shown.
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item) item.CompareTo(Me.Name) = 0)
        End If
        frmDirectEmailClient.listofShownForms.Add(Me.Name)
        Me.Show()
        ' Focused once shown: a hidden form's controls can't take the focus.
        lstSearchCriteria.Focus()
    End Sub

    Public Sub HideMe()
        'remove name of this form from the list of shown forms and hide it
        If frmDirectEmailClient.listofShownForms.Count > 0 Then
            frmDirectEmailClient.listofShownForms.RemoveAll(Function(item) item.CompareTo(Me.Name) = 0)
        End If
        Me.Hide()
    End Sub
#End Region

#Region "Private functions"

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        HideMe()
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Empty text stops the search for every criterion, date criteria included.
        If String.IsNullOrEmpty(txtSearchText.Text) Then
            txtSearchText.Focus()
            MsgBox.ShowMessage(frmDirectEmailClient.localization.msg_PleaseEnterSomeText, frmDirectEmailClient.localization.msg_PleaseEnterSomeText, MsgBox.enMessageType.warning)
        Else
            Dim scItem As SearchCriterion = Nothing
            Dim scCollection As New SearchCriteriaList()
            Dim sSelCriteria As String

            ' ShowMe's default selection ensures SelectedItem is set here.
            sSelCriteria = lstSearchCriteria.SelectedItem.ToString()

            If sSelCriteria = frmDirectEmailClient.localization.search_ON_DATE OrElse _
                sSelCriteria = frmDirectEmailClient.localization.search_AFTER_DATE OrElse _
                sSelCriteria = frmDirectEmailClient.localization.search_BEFORE_DATE Then

                'check if any date format
                If Not util.IsProntoDate(txtSearchText.Text) Then
                    ' An unreadable date is replaced by today's date for the user to edit, and the
                    ' method leaves without raising Search.
                    txtSearchText.Text = Pronto.DateTime.Date2Str(Clock.LocalTime)
                    txtSearchText.Focus()
                    MsgBox.ShowMessage(frmDirectEmailClient.localization.msg_InvalidDate, frmDirectEmailClient.localization.msg_InvalidDate, MsgBox.enMessageType.warning)
                    Exit Sub
                Else
                    ' For example, "after date" with a valid date yields a criterion with keyword
                    ' SINCE and the date reformatted for the server.
                    scItem = New SearchCriterion(ReturnTagBasedOnLocalizationName(lstSearchCriteria.SelectedItem.ToString()), _
                                                        DirectMailClient.util.FormatDateForIMAP(Pronto.DateTime.Str2Date(txtSearchText.Text)))
                    scCollection.Add(scItem)
                End If
            Else
                scItem = New SearchCriterion(ReturnTagBasedOnLocalizationName(lstSearchCriteria.SelectedItem.ToString()), _
                                                        txtSearchText.Text)
                scCollection.Add(scItem)
            End If
            ' Flags are added alongside the main criterion, so the list holds between one and four
            ' items.
            If chkOnlyAnswered.Checked Then
                scItem = New SearchCriterion("ANSWERED", "")
                scCollection.Add(scItem)
            End If

            ' A box that is checked but disabled is ignored.
            If chkOnlyForwarded.Enabled AndAlso chkOnlyForwarded.Checked Then
                scItem = New SearchCriterion("FORWARDED", "")
                scCollection.Add(scItem)
            End If

            If chkOnlyUnread.Checked Then
                scItem = New SearchCriterion("UNSEEN", "")
                scCollection.Add(scItem)
            End If

            RaiseEvent Search(scCollection)

            HideMe()
        End If

    End Sub

    ''' <summary>
    ''' Keeps bFormActive in step with window focus.
    ''' </summary>
    Private Sub frmAccounts_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        bFormActive = True
    End Sub

    Private Sub frmAccounts_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        bFormActive = False
    End Sub

    Private Sub lstSearchCriteria_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSearchCriteria.SelectedIndexChanged
        ' The checks use Is rather than =. A date criterion keeps an already valid date in the
        ' text box and otherwise puts in today's date; any other criterion clears the text.
        If lstSearchCriteria.SelectedItem Is frmDirectEmailClient.localization.search_ON_DATE OrElse _
        lstSearchCriteria.SelectedItem Is frmDirectEmailClient.localization.search_BEFORE_DATE OrElse _
        lstSearchCriteria.SelectedItem Is frmDirectEmailClient.localization.search_AFTER_DATE Then

            If String.IsNullOrEmpty(txtSearchText.Text) OrElse _
            Not util.IsProntoDate(txtSearchText.Text) Then
                txtSearchText.Text = Pronto.DateTime.Date2Str(Clock.LocalTime)
            End If
        Else
            txtSearchText.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Unknown labels are passed back unchanged, and null or empty input gives an empty string.
    ''' </summary>
    Private Function ReturnTagBasedOnLocalizationName(ByVal localizedSearchCriteria As String) As String
        ReturnTagBasedOnLocalizationName = String.Empty
        If String.IsNullOrEmpty(localizedSearchCriteria) Then Exit Function
        Select Case localizedSearchCriteria
            Case frmDirectEmailClient.localization.search_AFTER_DATE
                ReturnTagBasedOnLocalizationName = "SINCE"
            Case frmDirectEmailClient.localization.search_BEFORE_DATE
                ReturnTagBasedOnLocalizationName = "BEFORE"
            Case frmDirectEmailClient.localization.search_CC
                ReturnTagBasedOnLocalizationName = "CC"
            Case frmDirectEmailClient.localization.search_FROM
                ReturnTagBasedOnLocalizationName = "FROM"
            Case frmDirectEmailClient.localization.search_ON_DATE
                ReturnTagBasedOnLocalizationName = "ON"
            Case frmDirectEmailClient.localization.search_SUBJECT
                ReturnTagBasedOnLocalizationName = "SUBJECT"
            Case frmDirectEmailClient.localization.search_TO
                ReturnTagBasedOnLocalizationName = "TO"
            Case Else
                ReturnTagBasedOnLocalizationName = localizedSearchCriteria
        End Select
    End Function

    ''' <summary>
    ''' Raises the event without checking any input, then hides the form.
    ''' </summary>
    Private Sub btnShowAllMessages_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnShowAllMessages.Click
        RaiseEvent ShowAllMessages()
        HideMe()
    End Sub


#End Region
End Class
