' A form edits a calendar filter held in a clsFilterParam. Show copies the parameter's values into
' the controls, check box changes switch dependent controls on or off, and OK copies the controls
' back into that same object before raising done and hiding. Cancel raises done without calling
' readcontrols, so the caller's object keeps its values. Category lists are chosen through the
' category list form, whose callbacks write the result into the matching text box. The list boxes
' show the string arrays by position, so each item's index is the status value stored in the
' parameter.
Imports Pronto
Imports Pronto.Audio

Public Class Filter
    Private Class Filter_Strings
        ''' <summary>
        ''' The position of each entry is the value stored: fillcontrols selects index
        ''' p.SensitivityStatus() and readcontrols passes SelectedIndex back. For example, index 2
        ''' is "Private only".
        ''' </summary>
        Public SensitivityStatus() As String = {"private and non-private", "non-private only", "Private only"}
        ''' <summary>
        ''' Same index mapping as SensitivityStatus: selecting "first of recurring only" gives index
        ''' 3 to SetRecurrenceStat.
        ''' </summary>
        Public RecurrenceStatus() As String = {"recurring and non recurring", "non-recurring only", "recurring only", "first of recurring only"}
    End Class

    Private str As Filter_Strings

    ''' <summary>
    ''' The object given to Show; SaveAndExit writes the edited values into it and passes it back
    ''' through done.
    ''' </summary>
    Private actualFilterParams As clsFilterParam

#Region " Windows Form Designer generated code "


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.MyNew()
    End Sub

#End Region
    Private WithEvents FormReader As Pronto.FormReader
    ''' <summary>
    ''' Raised once per OK or Cancel; param is Nothing when result is Cancel, so handlers must check
    ''' result before using param.
    ''' </summary>
    Public Event done(ByVal result As System.Windows.Forms.DialogResult, ByVal param As clsFilterParam)

    Private Sub MyNew()
        Me.str = New Filter_Strings
        Me.FormReader = New Pronto.FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .LocalizeStrings(Me.str, "Calendar.xml", "")
            .SetDefaultButton(Me.BT_OK)
            .SetCancelButton(Me.BT_Cancel)
        End With
        ' Binding comes after LocalizeStrings so the lists show whatever arrays it leaves in str.
        Me.LB_Recurrence.DataSource = Me.str.RecurrenceStatus
        Me.LB_Sensitivity.DataSource = Me.str.SensitivityStatus

    End Sub

    ''' <summary>
    ''' The parameter is stored before the controls are filled, so a later OK writes into this
    ''' object.
    ''' </summary>
    Public Overloads Sub Show(ByVal p As clsFilterParam)
        Me.actualFilterParams = p
        Me.fillcontrols(p)
        Me.Focus()
        Me.CB_ShowAll.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Private Sub CB_ShowAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_ShowAll.CheckedChanged
        Me.UpdateVisibility()
    End Sub
    

    Private Sub CB_ShowSelectedCategories_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_ShowSpecifiedCategoriesOnly.CheckedChanged
        Me.UpdateVisibility()
    End Sub
    Private Sub CB_HideSelectedCategories_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CB_HideSpecifiedCategories.CheckedChanged
        Me.UpdateVisibility()
    End Sub

    Private Sub BT_SelectShownCategories_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SelectShownCategories.Click
        ' Passes the box's current text and the callback that receives the chosen categories.
        Calendar.frmCategoryList.Show(Me.TB_ShownCategories.Text, AddressOf SelShownCat_done)
    End Sub
    Private Sub BT_SelectHiddenCategories_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SelectHiddenCategories.Click
        Calendar.frmCategoryList.Show(Me.TB_HiddenCategories.Text, AddressOf SelHiddCat_done)
    End Sub
    Private Sub Bt_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Me.SaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.cancel()
    End Sub
    ''' <summary>
    ''' Index values from p go straight to SelectedIndex, so they must fall within the list's item
    ''' range.
    ''' </summary>
    Private Sub fillcontrols(ByVal p As clsFilterParam)
        Me.CB_ShowAll.Checked = p.ShowAll
        Me.LB_Recurrence.SelectedIndex = p.RecurrenceStatus()
        Me.LB_Sensitivity.SelectedIndex = p.SensitivityStatus()
        Me.CB_Continuations.Checked = p.ShowContinuations
        Me.CB_ShowSpecifiedCategoriesOnly.Checked = p.ShowSpecifiedCategoriesOnly
        Me.TB_ShownCategories.Text = p.ShownCategories
        Me.CB_HideSpecifiedCategories.Checked = p.HideSpecifiedCategories
        Me.TB_HiddenCategories.Text = p.HiddenCategories
        ' Setting a check box to its current value raises no CheckedChanged, so this call keeps
        ' the enabled states right in that case.
        Me.UpdateVisibility()
    End Sub

    ''' <summary>
    ''' Show all disables every other filter control. Each category text box and its select button
    ''' are enabled only when Show all is off and their own check box is checked. For example, with
    ''' Show all off, show-only on and hide off, only the shown-categories box and its button are
    ''' enabled.
    ''' </summary>
    Private Sub UpdateVisibility()
        Dim value As Boolean
        value = Not Me.CB_ShowAll.Checked
        Me.LB_Recurrence.Enabled = value
        Me.LB_Sensitivity.Enabled = value
        Me.CB_Continuations.Enabled = value
        Me.CB_ShowSpecifiedCategoriesOnly.Enabled = value
        Me.TB_ShownCategories.Enabled = value And Me.CB_ShowSpecifiedCategoriesOnly.Checked
        Me.BT_SelectShownCategories.Enabled = Me.TB_ShownCategories.Enabled
        Me.CB_HideSpecifiedCategories.Enabled = value
        Me.TB_HiddenCategories.Enabled = value And Me.CB_HideSpecifiedCategories.Checked
        Me.BT_SelectHiddenCategories.Enabled = Me.TB_HiddenCategories.Enabled


    End Sub
    Private Sub readcontrols(ByRef p As clsFilterParam)
        p.ShowAll = Me.CB_ShowAll.Checked
        p.SetRecurrenceStat(Me.LB_Recurrence.SelectedIndex)
        p.SetSensitivityStat(Me.LB_Sensitivity.SelectedIndex)
        p.ShowContinuations = Me.CB_Continuations.Checked
        p.ShowSpecifiedCategoriesOnly = Me.CB_ShowSpecifiedCategoriesOnly.Checked
        p.ShownCategories = Me.TB_ShownCategories.Text
        p.HideSpecifiedCategories = Me.CB_HideSpecifiedCategories.Checked
        p.HiddenCategories = Me.TB_HiddenCategories.Text
    End Sub

    Private Sub SaveAndExit()
        ' Writes into the stored object itself, so the caller sees the changes even before
        ' handling done.
        Me.readcontrols(Me.actualFilterParams)
        RaiseEvent done(DialogResult.OK, Me.actualFilterParams)
        Me.Hide()
    End Sub
    Private Sub cancel()
        RaiseEvent done(DialogResult.Cancel, Nothing)
        Me.Hide()
    End Sub

    ''' <summary>
    ''' On OK the chosen text replaces the box's contents; any other result speaks the canceled
    ''' message and keeps the old text. Focus returns to the box in both cases.
    ''' </summary>
    Private Sub SelShownCat_done(ByVal result As System.Windows.Forms.DialogResult, ByVal Categories As String)
        Select Case result
            Case DialogResult.OK
                Me.TB_ShownCategories.Text = Categories
            Case Else
                SpeakerSystem.speak(Calendar.strings.Canceled, Nothing, False)
        End Select
        Me.TB_ShownCategories.Focus()
    End Sub
    ''' <summary>
    ''' Same handling as SelShownCat_done, applied to the hidden-categories box.
    ''' </summary>
    Private Sub SelHiddCat_done(ByVal result As System.Windows.Forms.DialogResult, ByVal Categories As String)
        Select Case result
            Case DialogResult.OK
                Me.TB_HiddenCategories.Text = Categories
            Case Else
                SpeakerSystem.speak(Calendar.strings.Canceled, Nothing, False)
        End Select
        Me.TB_HiddenCategories.Focus()
    End Sub
End Class
