' Dialog that lets the user choose a playlist sort criterion and whether to reverse it. Init
' localizes the controls through FormReader and fills the list from the settings' sort captions.
' OK saves any changed choice and raises sort with the selected index and reverse flag. Cancel
' puts the controls back to the stored settings. Both buttons only hide the form, so it can be
' shown again.
Option Strict On

Imports Pronto
Imports ZenveTro.Mp3Player



Public Class SortDlg
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Init runs after InitializeComponent because it uses lsCriteria, btnOK and btnCancel, which
    ''' are created there.
    ''' </summary>
    Public Sub New(ByVal _oSettings As Options)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init(_oSettings)
    End Sub

#End Region

    Private oSettings As Options
    Private WithEvents oFR As FormReader


    Public Sub Init(ByVal _oSettings As Options)
        oFR = New FormReader(Me, False)
        oFR.LocalizeControls("MediaPlayer.xml", "SortDlg")

        oFR.SetInitialFocus(Me.lsCriteria)

        oFR.SetDefaultButton(btnOK)
        oFR.SetCancelButton(btnCancel)


        oSettings = _oSettings
        ' The order of these Add calls sets the index sent with sort; picking the date caption
        ' gives SelectedIndex 2.
        lsCriteria.Items.Add(oSettings.Strings.sort_name)
        lsCriteria.Items.Add(oSettings.Strings.sort_size)
        lsCriteria.Items.Add(oSettings.Strings.sort_date)
        lsCriteria.Items.Add(oSettings.Strings.sort_file_type)
        
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' With nothing selected (-1), no settings are saved and no event is raised, but the dialog
        ' still hides.
        If Not (lsCriteria.SelectedIndex = -1) Then
            ' Settings are written before the event, so handlers that read the same options object
            ' see the new values.
            updateSettings()
            RaiseEvent sort(lsCriteria.SelectedIndex, cbReverseSorting.Checked)
        End If
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        cbReverseSorting.Checked = oSettings.PlaylistOptions.ReverseSorting
        lsCriteria.SelectedIndex = oSettings.PlaylistOptions.SortingCriteriaIndex
        Me.Hide()
    End Sub

    Private Sub updateSettings()
        ' Save runs only when the flag or the index differs; choosing the stored criterion and
        ' flag again skips the write.
        If (Not (oSettings.PlaylistOptions.ReverseSorting = cbReverseSorting.Checked)) Or _
            (Not (oSettings.PlaylistOptions.SortingCriteriaIndex = lsCriteria.SelectedIndex)) Then
            oSettings.PlaylistOptions.ReverseSorting = cbReverseSorting.Checked
            oSettings.PlaylistOptions.SortingCriteriaIndex = lsCriteria.SelectedIndex
            oSettings.Save(oSettings.PlaylistOptions)
        End If
    End Sub

    Public Event sort(ByVal sortType As Integer, ByVal reverse As Boolean)



End Class
