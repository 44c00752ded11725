''' <summary>
''' Lets the user pick which attribute a file list is sorted by and whether the order is reversed,
''' editing a FileSortSettings value passed in by the caller. Show copies the settings in, turns the
''' second entry of SortCriteria into a list position and fills the checkbox; OK writes the controls
''' back through read_controls and raises done(True), while Cancel raises done(False) and changes
''' nothing. Either way the form is hidden rather than closed, so the same instance can be shown
''' again.
''' </summary>
Public Class Sorting

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen
        MyNew()
    End Sub

#Region " Components "

    Private WithEvents FormReader As Pronto.FormReader

#End Region

#Region " Event Definitions "
    Delegate Sub doneEventHandler(ByVal ValuesChanged As Boolean)
    Event done As doneEventHandler
#End Region

#Region " Variables "
    ''' <summary>
    ''' Settings received by Show and rewritten by read_controls, so Show must run before OK is
    ''' pressed.
    ''' </summary>
    Dim sort As Pronto.FormReader.clsFileListBox.FileSortSettings
#End Region

#Region " Methods "
    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, True)
        With FormReader
            .LocalizeControls("FileManager.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' List positions 0 to 3 stand for name, size, extension and date. For example, date at
    ''' SortCriteria(1) gives M = 3. With fewer than two criteria, or an unmatched value, M stays 0
    ''' and name is selected.
    ''' </summary>
    Public Shadows Sub Show(ByVal sorting As Pronto.FormReader.clsFileListBox.FileSortSettings)
        sort = sorting
        MyBase.Show()
        Dim M As Integer = 0
        If sort.SortCriteria.Count >= 2 Then
            Select Case sort.SortCriteria(1)
                Case Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.name
                    M = 0
                Case Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.size
                    M = 1
                Case Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.extension
                    M = 2
                Case Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.[date]
                    M = 3
            End Select
        End If
        ' Any exception from setting the index is ignored, leaving the previous selection.
        Try
            LB_SortCriterion.SelectedIndex = M
        Catch ex As Exception

        End Try
        CB_Backwards.Checked = sort.backwards
        FormReader.SetInitialFocus(LB_SortCriterion)
    End Sub

    ''' <summary>
    ''' Controls are read before the event is raised so that handlers of done see the updated
    ''' settings.
    ''' </summary>
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        read_controls()
        RaiseEvent done(True)
        Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        RaiseEvent done(False)
        Hide()
    End Sub

    Private Sub read_controls()
        ' Placeholder comes first so that an index outside 0 to 3, such as -1 when nothing is
        ' selected, leaves placeholder as the criterion.
        sort.SortCriteria(1) = Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.placeholder
        Select Case LB_SortCriterion.SelectedIndex
            Case 0
                sort.SortCriteria(1) = Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.name
            Case 1
                sort.SortCriteria(1) = Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.size
            Case 2
                sort.SortCriteria(1) = Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.extension
            Case 3
                sort.SortCriteria(1) = Pronto.FormReader.clsFileListBox.FileSortSettings.enSortCriteria.[date]
        End Select
        sort.backwards = CB_Backwards.Checked
    End Sub
#End Region

End Class
