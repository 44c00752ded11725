' A dialog for choosing categories: the user moves entries from the configured list into a
' selection, and the result goes back through a callback rather than a modal return value. Show
' stores the callback, builds SelCat from the incoming string, sorts it and fills both list boxes.
' Add and Remove change SelCat and then refill the selected list from it. OK returns SelCat as a
' string and Cancel returns an empty string; both hide the form so it can be shown again.
Imports Pronto.Audio
Public Class CategoryList
    Inherits System.Windows.Forms.Form

#Region "init stuff"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Runs after InitializeComponent because it uses BT_OK and BT_Cancel, which must exist
        ' first.
        MyNew()

    End Sub

    Private WithEvents FormReader As Pronto.FormReader


    Private Sub MyNew()
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls("Calendar.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With

    End Sub



#End Region

#Region "variables"
    Private SelCat As ArrayList
    ''' <summary>
    ''' Set only by Show, and OK and Cancel invoke it, so this Show overload must be used before
    ''' either button is clicked.
    ''' </summary>
    Private MyCallback As CatListDone
    Public Delegate Sub CatListDone(ByVal result As DialogResult, ByVal Categories As String)
#End Region

    Public Overloads Sub Show(ByVal Categories As String, ByVal Callback As CatListDone)
        MyCallback = Callback
        SelCat = CategoryMngm.GetCategoryList(Categories)
        ' The selected list box is always refilled from SelCat, so Remove can use the list box
        ' index as the SelCat index.
        SelCat.Sort()
        CategoryMngm.Fill_LB(LB_MyCategories, Calendar.sett.GetCategoryList, "")
        CategoryMngm.Fill_LB(LB_SelectedCategories, SelCat, "")
        EnableButtons()
        LB_MyCategories.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Private Sub BT_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Add.Click
        If LB_MyCategories.Items.Count > 0 Then
            Dim sel As Integer = LB_MyCategories.SelectedIndex
            If sel >= 0 Then
                Dim val As String = CStr(LB_MyCategories.Items(sel))
                CategoryMngm.AddIfNew(val, SelCat)
                ' Sorting again after each add keeps that index match.
                SelCat.Sort()
                CategoryMngm.Fill_LB(LB_SelectedCategories, SelCat, val)
                EnableButtons()
                LB_MyCategories.Focus()
            End If
        End If
    End Sub

    Private Sub BT_EditList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_EditList.Click
        Calendar.frmCategoryMngm.Show(AddressOf EditList_Done)
    End Sub

    Private Sub BT_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Remove.Click
        If SelCat.Count > 0 Then
            Dim sel As Integer = LB_SelectedCategories.SelectedIndex
            If sel >= 0 Then
                SelCat.RemoveAt(sel)
                ' With three items and the last one removed, sel drops from 2 to 1. With a single
                ' item, sel becomes -1 and val stays empty.
                If sel >= SelCat.Count Then sel -= 1
                Dim val As String = ""
                If sel >= 0 Then val = CStr(SelCat.Item(sel))
                CategoryMngm.Fill_LB(LB_SelectedCategories, SelCat, val)
                EnableButtons()
                LB_SelectedCategories.Focus()
            End If
        End If
    End Sub

    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        MyCallback.Invoke(DialogResult.OK, CategoryMngm.GetCategoryString(SelCat))
        Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        MyCallback.Invoke(DialogResult.Cancel, "")
        Hide()
    End Sub

    ''' <summary>
    ''' Only OK reloads the available list from the settings; any other result just announces the
    ''' cancel.
    ''' </summary>
    Private Sub EditList_Done(ByVal result As DialogResult)
        Select Case result
            Case DialogResult.OK
                SpeakerSystem.speak(Calendar.strings.CategoriesSaved, Nothing, False)
                CategoryMngm.Fill_LB(LB_MyCategories, Calendar.sett.GetCategoryList, "")
                EnableButtons()
            Case Else
                SpeakerSystem.speak(Calendar.strings.Canceled, Nothing, False)
        End Select
        LB_MyCategories.Focus()
    End Sub

    Private Sub EnableButtons()
        ' Enabling depends only on the item counts, so the click handlers still check
        ' SelectedIndex.
        BT_Add.Enabled = LB_MyCategories.Items.Count > 0
        BT_Remove.Enabled = LB_SelectedCategories.Items.Count > 0
    End Sub

End Class
