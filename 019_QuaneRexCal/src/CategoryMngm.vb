Imports Pronto
Public Class CategoryMngm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because localization and the default and cancel button
        ' setup need the controls to exist.
        MyNew()
    End Sub

    Public Delegate Sub CatMngmDone(ByVal result As DialogResult)

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Kept in the same order as LB_MyCategories items, because the handlers index it with the list
    ''' box's SelectedIndex; re-sort it and refill the box after every change.
    ''' </summary>
    Private MyCat As ArrayList
    ''' <summary>
    ''' Categories used by entries but absent from MyCat, compared case-insensitively; mirrors
    ''' LB_OtherUsedCategories item for item.
    ''' </summary>
    Private OtherCat As ArrayList
    Private MyCallback As CatMngmDone

    Private Sub MyNew()
        Me.FormReader = New FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("Calendar.xml", Nothing)

            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    Public Overloads Sub Show(ByVal Callback As CatMngmDone)
        ' The callback may be Nothing; OK and Cancel check for that before invoking it.
        MyCallback = Callback
        ' Reloads from settings on every Show, so changes from a cancelled visit are not carried
        ' over.
        fillcontrols()
        LB_MyCategories.Focus()
        MyBase.Show()
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Fills the box and selects the last item matching selection case-insensitively, or the first
    ''' item when none matches. With ar {"Home","Work"} and selection "work" the index is 1; with ""
    ''' it is 0. An empty ar leaves no selection.
    ''' </summary>
    Friend Shared Sub Fill_LB(ByVal lb As ListBox, ByVal ar As ArrayList, ByVal selection As String)
        Dim index As Integer = -1
        Dim item As String
        lb.BeginUpdate()
        lb.Items.Clear()
        Dim i As Integer = 0
        For Each item In ar
            lb.Items.Add(item)
            If item.ToLower = selection.ToLower Then
                index = i
            End If
            i += 1
        Next
        If lb.Items.Count > 0 And index < 0 Then
            index = 0
        End If
        If index >= 0 Then
            lb.SelectedIndex = index
        End If
        lb.EndUpdate()
    End Sub
    ''' <summary>
    ''' Splits on commas and semicolons, trims each part and drops blanks; duplicates are kept. For
    ''' example, "Work; home,, " gives {"Work","home"}.
    ''' </summary>
    Friend Shared Function GetCategoryList(ByVal catstring As String) As ArrayList
        Dim res As New ArrayList
        Dim mycat As String
        For Each mycat In catstring.Split(",;".ToCharArray)
            If mycat.Trim <> "" Then
                res.Add(mycat.Trim)
            End If
        Next
        Return res
    End Function
    ''' <summary>
    ''' Joins with commas and trims the trailing one, so {"A","B"} gives "A,B" and an empty list
    ''' gives "".
    ''' </summary>
    Friend Shared Function GetCategoryString(ByVal ar As ArrayList) As String
        Dim res As String = ""
        Dim cat As String
        For Each cat In ar
            res &= cat & ","
        Next
        res = res.TrimEnd(","c)
        GetCategoryString = res
    End Function

    ''' <summary>
    ''' Compares case-insensitively and keeps the spelling already present, so adding "work" to
    ''' {"Work"} changes nothing.
    ''' </summary>
    Friend Shared Sub AddIfNew(ByVal cat As String, ByRef ar As ArrayList)
        Dim tocheck As String = cat.ToLower
        Dim checked As Boolean = False
        Dim c As String
        For Each c In ar
            If c.ToLower = tocheck Then
                checked = True
                Exit For
            End If
        Next
        If Not checked Then
            ar.Add(cat)
        End If
    End Sub
    Private Sub BT_NewCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_AddNew.Click
        Dim cn As New CategoryNew
        AddHandler cn.done, AddressOf NewCat_Done
        cn.Show()
    End Sub

    Private Sub BT_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Delete.Click
        If MyCat.Count > 0 Then
            Dim index As Integer = LB_MyCategories.SelectedIndex
            If index >= 0 Then
                Dim cat As String = CStr(MyCat(index))
                MyCat.RemoveAt(index)
                ' Recomputed rather than appended, so the removed name shows on the right only if
                ' some entry uses it.
                OtherCat = GetOtherCategories(MyCat)
                OtherCat.Sort()
                ' Keeps the selection on the item that moved into the removed slot, or steps back
                ' when the last item was removed; an emptied list ends at -1 and gets "".
                If index >= MyCat.Count Then index -= 1
                Dim newtext As String
                If index >= 0 Then
                    newtext = CStr(MyCat(index))
                Else
                    newtext = ""
                End If
                Fill_LB(LB_MyCategories, MyCat, newtext)
                Fill_LB(LB_OtherUsedCategories, OtherCat, cat)
                EnableButtons()
                LB_MyCategories.Focus()
            End If
        End If
    End Sub

    Private Sub BT_AddSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_AddSelected.Click
        If OtherCat.Count > 0 Then
            Dim index As Integer = LB_OtherUsedCategories.SelectedIndex
            If index >= 0 Then
                Dim cat As String = CStr(OtherCat(index))
                MyCat.Add(cat)
                OtherCat.RemoveAt(index)
                ' The moved name is selected on the left and the neighbouring one on the right,
                ' using the same index adjustment as deletion.
                MyCat.Sort()
                If index >= OtherCat.Count Then index -= 1
                Dim newtext As String
                If index >= 0 Then
                    newtext = CStr(OtherCat(index))
                Else
                    newtext = ""
                End If
                Fill_LB(LB_MyCategories, MyCat, cat)
                Fill_LB(LB_OtherUsedCategories, OtherCat, newtext)
                EnableButtons()
                LB_OtherUsedCategories.Focus()
            End If
        End If
    End Sub

    Private Sub Bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ' Saved before the callback runs, so the caller sees the stored list.
        Calendar.sett.SaveCategoryList(MyCat)
        If MyCallback IsNot Nothing Then
            MyCallback.Invoke(Windows.Forms.DialogResult.OK)
        End If
        Me.Hide()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        If MyCallback IsNot Nothing Then
            MyCallback.Invoke(Windows.Forms.DialogResult.Cancel)
        End If
        Me.Hide()
    End Sub

    Private Sub NewCat_Done(ByVal result As DialogResult, ByVal categories As String)
        Select Case result
            Case Windows.Forms.DialogResult.OK
                Dim newtext As String = ""
                Dim cat As String
                ' Takes the text from CategoryNew and parses it like a stored string. The first
                ' parsed name is selected even if AddIfNew skipped it as a duplicate.
                For Each cat In GetCategoryList(categories)
                    AddIfNew(cat, MyCat)
                    If newtext = "" Then newtext = cat
                Next
                MyCat.Sort()
                ' A new name may already have been listed as another used category, so OtherCat is
                ' rebuilt.
                OtherCat = GetOtherCategories(MyCat)
                OtherCat.Sort()
                Fill_LB(LB_MyCategories, MyCat, newtext)
                Fill_LB(LB_OtherUsedCategories, OtherCat, "")
                EnableButtons()
                LB_MyCategories.Focus()
            Case Else
                Pronto.Audio.SpeakerSystem.speak(Calendar.strings.Canceled, Nothing, False)
        End Select
    End Sub

    Private Sub fillcontrols()
        MyCat = Calendar.sett.GetCategoryList
        OtherCat = GetOtherCategories(MyCat)
        MyCat.Sort()
        OtherCat.Sort()
        Fill_LB(LB_MyCategories, MyCat, "")
        Fill_LB(LB_OtherUsedCategories, OtherCat, "")
        EnableButtons()
    End Sub
    Private Shared Function GetOtherCategories(ByVal MyCat As ArrayList) As ArrayList
        ' The busy sound runs while GetUsedCategories scans every entry. The result keeps the
        ' sorted order of Used minus MyCat, so Used {Home, Work} with MyCat {work} gives {Home}.
        Pronto.Audio.BusyBeep_Start(Threading.ThreadPriority.Highest, "Progress.wav", False)
        Dim Used As ArrayList = GetUsedCategories()
        Dim inmine As Boolean
        Dim res As New ArrayList
        Dim cat As String
        Dim myc As String
        For Each cat In Used
            inmine = False
            For Each myc In MyCat
                If cat.ToLower = myc.ToLower Then
                    inmine = True
                    Exit For
                End If
            Next
            If Not inmine Then res.Add(cat)
        Next
        Pronto.Audio.BusyBeep_Stop(False)
        Return res
    End Function
    Private Shared Function GetUsedCategories() As ArrayList
        Dim res As New ArrayList
        Dim app As Cal.App
        Dim cat As String
        ' Gathers distinct names across all entries, keeping the first spelling seen and skipping
        ' entries with no categories, then sorts them.
        For Each app In Cal.Apps
            Dim cats As String = app.Categories
            If cats <> "" Then
                For Each cat In GetCategoryList(cats)
                    AddIfNew(cat, res)
                Next
            End If
        Next
        res.Sort()
        GetUsedCategories = res
    End Function

    Private Sub EnableButtons()
        ' Called after every refill so the buttons are disabled when their source list is empty.
        BT_Delete.Enabled = LB_MyCategories.Items.Count > 0
        BT_AddSelected.Enabled = LB_OtherUsedCategories.Items.Count > 0
    End Sub
End Class
