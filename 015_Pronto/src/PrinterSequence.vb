''' <summary>
''' Edits one rule of a printer profile in a dialog. Show receives the profile and an index, and
''' fillControls loads that rule or a blank one. OK checks both texts with PrinterProfile.decode
''' before storing the rule. A negative index adds a new rule and an existing index replaces that
''' rule, and either way the resulting index is reported through onChangedSequence.
''' </summary>
Class PrinterSequence

    Event onChangedSequence(ByVal index As Integer)

    Protected WithEvents FormReader As FormReader

    Private p As PrinterProfile.Profile
    ''' <summary>
    ''' -1 marks a new rule, and BtOK_Click changes it to the position of the appended rule.
    ''' </summary>
    Private indx As Integer = -1


    Public Sub New(ByVal XMLFile As String)
        InitializeComponent()

        MyNew(XMLFile)
    End Sub

    Private Sub MyNew(ByVal XMLFile As String)
        Me.FormReader = New FormReader(Me, False)
        Me.FormReader.LocalizeControls(XMLFile, Nothing)
        
        Me.FormReader.SetDefaultButton(Me.BtOK)
        Me.FormReader.SetCancelButton(Me.Btcancel)
    End Sub

    ''' <summary>
    ''' Show must run before OK, because BtOK_Click and fillControls use the p and indx set here.
    ''' </summary>
    Overloads Sub Show(ByRef prof As PrinterProfile.Profile, ByVal ind As Integer)
        p = prof
        indx = ind
        fillControls()

        Me.FormReader.SetInitialFocus(Me.TB_InText)

        MyBase.Show()
    End Sub


    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtOK.Click
        Dim toksText As String = ""
        Dim toksMsg As String = ""
        If Me.TB_InText.Text.Trim = "" Then
            'mesage error
            Me.TB_InText.Focus()
            toksMsg = StandardDialogs.PrintText.str.Msg_InvalidToken
            StandardDialogs.MsgBox.ShowMessage(toksMsg, StandardDialogs.MsgBox.enMessageType.error)
            Return
        End If
        ' decode returns an unrecognised token in toksText, and an empty result means the text is
        ' accepted. The printer text has no empty check of its own.
        PrinterProfile.decode(Me.TB_InText.Text.Trim, toksText)
        If toksText <> "" Then
            'mesage error
            Me.TB_InText.Focus()
            toksMsg = StandardDialogs.PrintText.str.Msg_InvalidToken.Replace("_TOKEN_", toksText)
            StandardDialogs.MsgBox.ShowMessage(toksMsg, StandardDialogs.MsgBox.enMessageType.error)
            Return
        End If
        PrinterProfile.decode(Me.TB_ToPrinter.Text.Trim, toksText)
        If toksText <> "" Then
            'mesage error
            Me.TB_ToPrinter.Focus()
            toksMsg = StandardDialogs.PrintText.str.Msg_InvalidToken.Replace("_TOKEN_", toksText)
            StandardDialogs.MsgBox.ShowMessage(toksMsg, StandardDialogs.MsgBox.enMessageType.error)
            Return

        End If
        '  2.  si sussegui:
        ' 2.1  build a rule:
        Dim r As New PrinterProfile.rule(Me.TB_InText.Text.Trim, Me.TB_ToPrinter.Text.Trim, Me.LB_OccInText.SelectedIndex)
        ' A new rule takes the appended position, e.g. with 3 existing rules it gets index 3,
        ' which the event then reports.
        If indx < 0 Then
            p.Rules.Add(r)
            indx = p.Rules.Count - 1
        Else
            p.Rules.Item(indx) = r
        End If
        ' 2.2  fire an event to notify the update
        RaiseEvent onChangedSequence(indx)
        ' 2.3  hide the control  
        Me.Hide()
    End Sub

    Private Sub Btcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btcancel.Click
        Me.Hide()
    End Sub

    Private Sub fillControls()
        Dim r As PrinterProfile.rule
        ' Any index outside 0 to Count-1 loads a blank rule into the controls.
        If indx >= 0 And indx < p.Rules.Count Then
            ' update selcted printer rule
            r = p.Rules.Item(indx)
        Else
            'new printer rule
            r = New PrinterProfile.rule("")
        End If

        ' 1. Exract values from rule 
        Me.TB_InText.Text = r.InText
        Me.TB_ToPrinter.Text = r.ToPrint
        ' Setting SelectedIndex to a value the list cannot select raises an exception. It is
        ' ignored, so the previous selection stays.
        Try
            Me.LB_OccInText.SelectedIndex = r.OccInText
        Catch ex As Exception
            ' nothing... 
        End Try
    End Sub
End Class
