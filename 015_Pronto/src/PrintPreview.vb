' Shows a summary of a print task before printing. The constructor loads the control texts and the
' default and cancel buttons from an XML file. Show fills the summary box and adds one list entry
' per preview page. The print button hides the form and raises On_BT_Print, so the owner does the
' printing, while cancel only hides the form.
Imports Pronto.StandardDialogs.PrintText

Class PrintPreview

    Event On_BT_Print()

    Protected WithEvents FormReader As FormReader

    Public Sub New(ByVal XMLFile As String)
        InitializeComponent()

        MyNew(XMLFile)
    End Sub

    Private Sub MyNew(ByVal XMLFile As String)
        Me.FormReader = New FormReader(Me, False)
        Me.FormReader.LocalizeControls(XMLFile, Nothing)
        Me.FormReader.SetDefaultButton(Me.BT_Print)
        Me.FormReader.SetCancelButton(Me.Btcancel)
    End Sub
    Overloads Sub Show(ByVal task As clsPrintTask)
        Dim msg As String
        Dim pData As PagePreviewData
        msg = str.Msg_Preview_Overview
        msg = msg.Replace("_COPIES_", task.copies.ToString)
        msg = msg.Replace("_PAGES_", task.PreviewData.Count.ToString)
        ' The total is copies times preview pages, e.g. 2 copies of a 3-page preview gives 6.
        msg = msg.Replace("_TOTALPAGES_", (task.copies * task.PreviewData.Count).ToString)
        If task.invalidMargin = True Then
            msg &= ", " & str.Msg_MarginsHaveBeenCorrected
        End If
        TB_Preview.Text = msg

        LB_Pages.SuspendLayout()
        LB_Pages.Items.Clear()
        ' Page numbers in the list start at 1 and follow the order of task.PreviewData.
        Dim i As Integer = 1
        For Each pData In task.PreviewData
            msg = str.Msg_Preview_PageData
            msg = msg.Replace("_PAGE_", i.ToString)
            msg = msg.Replace("_STARTPOS_", pData.StartPos.ToString)
            msg = msg.Replace("_ENDPOS_", pData.EndPos.ToString)
            msg = msg.Replace("_STARTTEXT_", pData.startsWith)
            msg = msg.Replace("_ENDTEXT_", pData.endsWith)

            LB_Pages.Items.Add(msg)
            i += 1
        Next

        LB_Pages.ResumeLayout()

        Me.FormReader.SetInitialFocus(Me.TB_Preview)
        MyBase.Show()
    End Sub

    Private Sub BT_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Print.Click
        ' The form is hidden before the event is raised, so the handler runs with the preview
        ' already out of view.
        Me.Hide()
        RaiseEvent On_BT_Print()
    End Sub

    Private Sub Btcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub
End Class
