' Lets the user choose which of a comma-separated set of placeholder names appear in an output
' string, in what order, with what text around them, and with free text pieces in between. The
' data string is a run of segments, each opened by "|s" (shown) or "|h" (hidden). ReadData splits
' it, CreateItemList turns it into PresentationItems, and GetCurrentData writes the list back.
' Show builds the working List, which every menu action edits in place before update_listbox
' rebinds the ListBox. Visible items are kept ahead of hidden ones, and OK or Cancel passes the
' result to the caller's callback and hides the form.
Option Strict On
Imports Pronto.COMMON

Namespace StandardDialogs

Public Class SelectAndSortItems

    ''' <summary>
    ''' The designer setup runs first so that the text boxes and buttons exist before MyNew
    ''' configures and localizes them.
    ''' </summary>
    Public Sub New(ByVal XML_Filename As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MyNew(XML_Filename)
    End Sub

    Private WithEvents FormReader As Pronto.FormReader

    ''' <summary>
    ''' Invoked when the dialog closes, with OK and the serialized data, or with Cancel and an empty
    ''' string.
    ''' </summary>
    Public Delegate Sub FnCallback(ByVal result As System.Windows.Forms.DialogResult, ByVal CurrentItems As String)

    ''' <summary>
    ''' One list entry: either a placeholder with a non-empty Name wrapped by Prefix and Postfix, or
    ''' a free text piece whose Name is empty and whose text is held in Prefix.
    ''' </summary>
    Public Class PresentationItem
        Public Name As String
        Public Prefix As String
        Public Postfix As String
        ''' <summary>
        ''' Set from the mandatory list at creation; SetVisibility keeps the Hide menu disabled for
        ''' such items.
        ''' </summary>
        Public ReadOnly IsMandatory As Boolean
        Public IsVisible As Boolean
        Private ReadOnly ParentList As System.Collections.Generic.List(Of PresentationItem)

        Public Sub New(ByVal Name As String, ByVal IsMandatory As Boolean, ByVal ParentList As System.Collections.Generic.List(Of PresentationItem))
            Me.Name = Name
            Me.IsMandatory = IsMandatory
            Me.ParentList = ParentList
            Me.IsVisible = False
            Me.Prefix = ""
            Me.Postfix = ""
        End Sub

        ''' <summary>
        ''' The ListBox displays this text. Visible items get their 1-based position, so a third
        ''' entry "[Date]" shows as "3 [Date]". Hidden items are indented by two spaces instead, and
        ''' because visible items lead the list, the numbers run without gaps.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim ItemText As String = Prefix & Name & Postfix
            If ParentList Is Nothing Then Return ItemText
            If Me.IsVisible Then
                Return (ParentList.IndexOf(Me) + 1).ToString & " " & ItemText
            Else
                Return "  " & ItemText
            End If
        End Function
    End Class
    ''' <summary>
    ''' Working list in display order with visible entries first; rebuilt by Show and SetToDefaults
    ''' and released when the dialog closes.
    ''' </summary>
    Friend List As Generic.List(Of PresentationItem)
    ''' <summary>
    ''' These three values are kept from Show so that SetToDefaults can rebuild the list.
    ''' </summary>
    Private MyAllowedItems As String
    Private MyMandatoryItems As String
    Private MyDefaultData As String
    Private MyCallback As FnCallback
    ''' <summary>
    ''' A literal "|" in text is stored as "|$", so text such as "a|sb" becomes "a|$sb" and cannot
    ''' be read as a separator.
    ''' </summary>
    Const AnnouncementChar As String = "|"
    Friend Const SeparatorShown As String = "|s"
    Const SeparatorHidden As String = "|h"
    Const AnnouncementSubstitute As String = "|$"

    ''' <summary>
    ''' Keeps only the shown segments, unescaped and joined without separators; for example
    ''' "|s[Date]|h note|s - " yields "[Date] - ".
    ''' </summary>
    Public Shared Function ConvertDataToTemplate(ByVal Data As String) As String
        Dim ItemList As System.Collections.ArrayList = ReadData(Data, True)
        Dim Template As String = ""
        For Each Item As String In ItemList
            If Item.StartsWith(SeparatorShown) Then
                Template = Template & Item.Substring(SeparatorShown.Length)
            End If
        Next
        Return Template
    End Function

    ''' <summary>
    ''' Parses data against the allowed placeholders with none mandatory, which gives the same list
    ''' the dialog would build.
    ''' </summary>
    Public Shared Function ConvertData(ByVal Data As String, ByVal PlaceholdersAllowed As String) As System.Collections.Generic.List(Of PresentationItem)
        Dim ResultList As System.Collections.Generic.List(Of PresentationItem) = CreateItemList(PlaceholdersAllowed, "", Data)
        Return ResultList
    End Function

    ''' <summary>
    ''' Enables all parser symbols in the three text boxes, uses "MainMenu.xml" when no file is
    ''' given, and has FormReader localize the controls and register OK and Cancel as the default
    ''' and cancel buttons.
    ''' </summary>
    Private Sub MyNew(ByVal XML_Filename As String)
        TB_Text.ParserControlData = ParserControl.AllSymbols
        TB_Prefix.ParserControlData = ParserControl.AllSymbols
        TB_Postfix.ParserControlData = ParserControl.AllSymbols

        If XML_Filename = "" Then
            XML_Filename = "MainMenu.xml"
        End If
        FormReader = New Pronto.FormReader(Me, False)
        With FormReader
            .LocalizeControls(XML_Filename, Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' The list is built before the form is shown. Focusing LB_Items runs its GotFocus handler,
    ''' which reselects the item so that SetVisibility sees the list as focused and enables the
    ''' menus.
    ''' </summary>
    Public Overloads Sub Show(ByVal AllowedItems As String, ByVal MandatoryItems As String, ByVal CurrentData As String, ByVal DefaultData As String, ByVal Callback As FnCallback)
        MyAllowedItems = AllowedItems
        MyMandatoryItems = MandatoryItems
        MyDefaultData = DefaultData
        MyCallback = Callback
        List = CreateItemList(AllowedItems, MandatoryItems, CurrentData)
        MyBase.Show()
        update_listbox(Nothing)
        LB_Items.Focus()
    End Sub

#Region " Handlers "

    Private Sub MenuMoveLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveLeft.Click
        ItemMoveLeft()
    End Sub

    Private Sub MenuMoveRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveRight.Click
        ItemMoveRight()
    End Sub

    Private Sub MenuMoveToBeginning_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveToBeginning.Click
        ItemMoveToBeginning()
    End Sub

    Private Sub MenuMoveToEnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_MoveToEnd.Click
        ItemMoveToEnd()
    End Sub

    ''' <summary>
    ''' Show and Hide are one-way, so clicking Show on an item that is already visible does nothing.
    ''' </summary>
    Private Sub MI_Show_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Show.Click
        ItemToggleVisible(1)
    End Sub

    Private Sub MI_Hide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Hide.Click
        ItemToggleVisible(2)
    End Sub

    ''' <summary>
    ''' Adds an empty free text item at the selected position and moves focus to TB_Text so that its
    ''' text can be typed.
    ''' </summary>
    Private Sub MI_Insert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Insert.Click
        Dim NewItem As New PresentationItem("", False, List)
        Dim ListIndex As Integer = LB_Items.SelectedIndex
        ' The new item copies the visibility of the entry above it, so it lands on the correct
        ' side of the visible/hidden boundary. At the top of the list, or with no selection (-1
        ' becomes 0), it is visible.
        If ListIndex - 1 >= 0 Then
            If List(ListIndex - 1).IsVisible = False Then
                NewItem.IsVisible = False
            Else
                NewItem.IsVisible = True
            End If
        Else
            NewItem.IsVisible = True
        End If
        If ListIndex < 0 Then ListIndex = 0
        List.Insert(ListIndex, NewItem)
        update_listbox(NewItem)
        TB_Text.Focus()
    End Sub

    ''' <summary>
    ''' SetVisibility enables this menu only for free text items. After removal, the same position
    ''' is reselected, clamped to the new last entry, so deleting the last of 5 entries selects
    ''' index 3.
    ''' </summary>
    Private Sub MI_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_Delete.Click
        Dim item As PresentationItem = Nothing
        If LB_Items.SelectedItem IsNot Nothing Then
            item = CType(LB_Items.SelectedItem, PresentationItem)
        End If
        If LB_Items.SelectedItem IsNot Nothing Then
            Dim index As Integer = LB_Items.SelectedIndex
            List.Remove(CType(LB_Items.SelectedItem, PresentationItem))
            update_listbox(Nothing)
            If index >= LB_Items.Items.Count Then index = LB_Items.Items.Count - 1
            Try
                LB_Items.SelectedIndex = index
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub MenuSetDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MI_SetToDefaults.Click
        SetToDefaults()
    End Sub

    ''' <summary>
    ''' ReadTextBoxes runs first so that edits still sitting in the text boxes reach the selected
    ''' item before it is serialized.
    ''' </summary>
    Private Sub BtOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ReadTextBoxes()
        SaveAndExit()
    End Sub

    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Cancel()
    End Sub

    ''' <summary>
    ''' When focus returns from a text box, the typed text is stored in the selected item and the
    ''' list is rebound so the new text appears, with the same item still selected.
    ''' </summary>
    Private Sub LB_Items_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Items.GotFocus
        ReadTextBoxes()
        Dim item As PresentationItem = Nothing
        If LB_Items.SelectedItem IsNot Nothing Then
            item = CType(LB_Items.SelectedItem, PresentationItem)
        End If
        update_listbox(item)
    End Sub

    Private Sub LB_Items_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Items.SelectedIndexChanged
        If LB_Items.SelectedItem IsNot Nothing Then
            SetVisibility(CType(LB_Items.SelectedItem, PresentationItem))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Starts with one hidden item per allowed name, then applies each data segment in order.
    ''' </summary>
    Private Shared Function CreateItemList(ByVal AllowedItems As String, ByVal MandatoryItems As String, ByVal CurrentData As String) As System.Collections.Generic.List(Of PresentationItem)
        Dim NewList As New Generic.List(Of PresentationItem)
        Dim CurrentItem As PresentationItem
        For Each item As String In AllowedItems.Split(CChar(","))
            ' Wrapping both sides in commas matches whole names only: "Date" is mandatory for
            ' "Name,Date" because ",Name,Date," contains ",Date,", but "Dat" is not.
            Dim itemIsMandatory As Boolean = ("," & MandatoryItems & ",") _
                            .IndexOf("," & item & ",") >= 0
            CurrentItem = New PresentationItem(item, itemIsMandatory, NewList)
            NewList.Add(CurrentItem)
        Next
        Dim IDataList As System.Collections.ArrayList = ReadData(CurrentData, True)
        ' i is the next slot for a shown segment, so shown segments gather at the front in data
        ' order.
        Dim i As Integer = 0
        For Each Item As String In IDataList
            Dim itemFound As Boolean = True
            If Item.StartsWith(SeparatorShown) Then
                Item = Item.Substring(SeparatorShown.Length)
            Else
                itemFound = False
                Item = Item.Substring(SeparatorHidden.Length)
            End If
            Dim tagFound As Boolean = False
            ' The first placeholder whose name occurs anywhere in the segment claims it. The text
            ' before the name becomes Prefix and the text after becomes Postfix, so "[Date]" gives
            ' "[" and "]".
            For Each pi As PresentationItem In NewList
                If pi.Name <> "" Then
                    Dim FoundIndex As Integer = Item.IndexOf(pi.Name)
                    If FoundIndex >= 0 Then
                        pi.Prefix = Item.Substring(0, FoundIndex)
                        FoundIndex += pi.Name.Length
                        If FoundIndex < Item.Length Then
                            pi.Postfix = Item.Substring(FoundIndex, Item.Length - FoundIndex)
                        End If
                        pi.IsVisible = itemFound
                        ' Only shown placeholders move to slot i. A hidden one stays behind the
                        ' visible block but still keeps its recorded prefix and postfix.
                        If itemFound = True Then
                            NewList.Remove(pi)
                            NewList.Insert(i, pi)
                            i = i + 1
                        End If
                        tagFound = True
                        Exit For
                    End If
                End If
            Next
            ' A segment that contains no placeholder becomes a free text item; shown ones take
            ' slot i and hidden ones go to the end.
            If tagFound = False Then
                Dim pi As PresentationItem = New PresentationItem("", False, NewList)
                pi.Prefix = Item
                pi.IsVisible = itemFound
                If itemFound = True Then
                    NewList.Insert(i, pi)
                    i = i + 1
                Else
                    NewList.Add(pi)
                End If
            End If
        Next
        Return NewList
    End Function

    ''' <summary>
    ''' Cuts the data at each "|s" or "|h" found after the current start. For "|s[Date]|h note" the
    ''' first cut falls at 8, giving "|s[Date]" and then "|h note". Each piece loses its separator
    ''' and is unescaped, and with IncludeSeparator the separator is put back in front. Text before
    ''' the first separator counts as shown.
    ''' </summary>
    Private Shared Function ReadData(ByVal Data As String, ByVal IncludeSeparator As Boolean) As System.Collections.ArrayList
        Dim ReturnValue As New System.Collections.ArrayList
        Dim NewIndex As Integer
        Dim OldIndex As Integer
        Dim CmdStart As Integer
        Dim CmdEnd As Integer
        OldIndex = 0
        Do While OldIndex < Data.Length
            CmdStart = Data.IndexOf(SeparatorShown, OldIndex + 1)
            CmdEnd = Data.IndexOf(SeparatorHidden, OldIndex + 1)
            NewIndex = Data.Length
            If CmdStart >= 0 Then NewIndex = CmdStart
            If CmdEnd >= 0 And CmdEnd < NewIndex Then NewIndex = CmdEnd
            If NewIndex - OldIndex > 0 Then
                Dim Item As String = Data.Substring(OldIndex, NewIndex - OldIndex)
                Dim Separator As String = SeparatorShown
                If Item.StartsWith(SeparatorHidden) Then
                    Item = Item.Substring(SeparatorHidden.Length)
                    Separator = SeparatorHidden
                ElseIf Item.StartsWith(SeparatorShown) Then
                    Item = Item.Substring(SeparatorShown.Length)
                End If
                ' Unescaping happens after cutting, so a restored "|" can never cause an extra
                ' cut.
                Item = Item.Replace(AnnouncementSubstitute, AnnouncementChar)
                If IncludeSeparator Then
                    Item = Separator & Item
                End If
                ReturnValue.Add(Item)
            End If
            OldIndex = NewIndex
        Loop
        Return ReturnValue
    End Function

#Region " Private Functions "

    Private Sub SetToDefaults()
        List = CreateItemList(MyAllowedItems, MyMandatoryItems, MyDefaultData)
        update_listbox(Nothing)
    End Sub

    ''' <summary>
    ''' Clearing DataSource forces a rebind to the same List, so every ToString is read again and
    ''' the numbering updates after a move. Reselecting afterwards refreshes the text boxes and
    ''' menus through SelectedIndexChanged.
    ''' </summary>
    Private Sub update_listbox(ByVal sel_item As PresentationItem)
        LB_Items.DataSource = Nothing
        LB_Items.DataSource = List
        If sel_item Is Nothing Then
            'pick the first item
            LB_Items.SelectedItem = LB_Items.Items(0)
        Else
            'pick the indicated item
            LB_Items.SelectedItem = sel_item
        End If
    End Sub

    ''' <summary>
    ''' Free text is edited in TB_Text, and placeholders in TB_Prefix and TB_Postfix. Menu items
    ''' need the list to have focus, moves apply only to visible items, and Hide is refused for
    ''' mandatory ones.
    ''' </summary>
    Private Sub SetVisibility(ByVal SelectedItem As PresentationItem)
        If SelectedItem Is Nothing Then Exit Sub
        With SelectedItem
            Dim TextItemSelected As Boolean = .Name = ""
            Dim ListBoxFocused As Boolean = LB_Items.Focused
            TB_Text.Enabled = TextItemSelected
            TB_Prefix.Enabled = Not TextItemSelected
            TB_Postfix.Enabled = Not TextItemSelected
            MI_Delete.Enabled = TextItemSelected And ListBoxFocused
            MI_Show.Enabled = Not .IsVisible And ListBoxFocused
            MI_Hide.Enabled = .IsVisible And Not .IsMandatory And ListBoxFocused
            MI_MoveLeft.Enabled = .IsVisible And ListBoxFocused
            MI_MoveRight.Enabled = .IsVisible And ListBoxFocused
            MI_MoveToBeginning.Enabled = .IsVisible And ListBoxFocused
            MI_MoveToEnd.Enabled = .IsVisible And ListBoxFocused
            If TextItemSelected Then
                TB_Text.Text = .Prefix
                TB_Prefix.Text = ""
                TB_Postfix.Text = ""
            Else
                TB_Text.Text = ""
                TB_Prefix.Text = .Prefix
                TB_Postfix.Text = .Postfix
            End If
        End With
    End Sub

    ''' <summary>
    ''' All four move routines act only on a visible item, so the item stays inside the visible
    ''' block; moving left or to the beginning stops at index 0.
    ''' </summary>
    Private Sub ItemMoveLeft()
        Dim index As Integer
        If LB_Items.SelectedItem IsNot Nothing Then
            index = LB_Items.SelectedIndex
            If index < 1 Then Exit Sub
            Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
            If item.IsVisible = False Then
                Exit Sub
            End If
            List.RemoveAt(index)
            List.Insert(index - 1, item)
            update_listbox(item)
        End If
    End Sub

    ''' <summary>
    ''' Stops at the last visible index, VisibleItems() - 1, so the item never swaps with a hidden
    ''' one.
    ''' </summary>
    Private Sub ItemMoveRight()
        Dim index As Integer
        If LB_Items.SelectedItem IsNot Nothing Then
            index = LB_Items.SelectedIndex
            If index >= VisibleItems() - 1 Then Exit Sub
            Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
            If item.IsVisible = False Then
                Exit Sub
            End If
            List.RemoveAt(index)
            List.Insert(index + 1, item)
            update_listbox(item)
        End If
    End Sub

    Private Sub ItemMoveToBeginning()
        Dim index As Integer
        If LB_Items.SelectedItem IsNot Nothing Then
            index = LB_Items.SelectedIndex
            If index < 1 Then Exit Sub
            Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
            If item.IsVisible = False Then
                Exit Sub
            End If
            List.RemoveAt(index)
            List.Insert(0, item)
            update_listbox(item)
        End If
    End Sub

    ''' <summary>
    ''' After RemoveAt, the visible count is one lower, so inserting at VisibleItems() makes the
    ''' item the last visible one. For example, with visible items at 0..2, moving index 0 leaves 2
    ''' visible and reinserts the item at 2.
    ''' </summary>
    Private Sub ItemMoveToEnd()
        Dim index As Integer
        If LB_Items.SelectedItem IsNot Nothing Then
            index = LB_Items.SelectedIndex
            If index >= VisibleItems() - 1 Then Exit Sub
            Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
            If item.IsVisible = False Then
                Exit Sub
            End If
            List.RemoveAt(index)
            List.Insert(VisibleItems(), item)
            update_listbox(item)
        End If
    End Sub

    ''' <summary>
    ''' Because visible entries come first, this count equals the index of the first hidden entry.
    ''' </summary>
    Private Function VisibleItems() As Integer
        Dim amount As Integer = 0
        Dim pi As PresentationItem
        For Each pi In List
            If pi.IsVisible Then amount = amount + 1
        Next
        Return amount
    End Function

    Private Sub ItemShow()
        ItemToggleVisible(1)
    End Sub

    Private Sub ItemHide()
        ItemToggleVisible(2)
    End Sub

    ''' <param name="type">0=just toggle; 1=show; 2=hide</param>
    Private Sub ItemToggleVisible(Optional ByVal type As Integer = 0)
        ' type 0 toggles, 1 only shows and 2 only hides; an item already in the requested state is
        ' left alone.
        If LB_Items.SelectedItem IsNot Nothing Then
            Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
            If item.IsVisible And (type = 1) Then Exit Sub
            If Not item.IsVisible And (type = 2) Then Exit Sub
            Dim index As Integer = LB_Items.SelectedIndex
            ' Hiding moves the item to the end and then selects the entry now at the old index,
            ' clamped to the last visible one, or index 0 if none are visible. Showing inserts the
            ' item at VisibleItems(), counted while it is still hidden, which makes it the last
            ' visible entry.
            If item.IsVisible Then
                'hide
                List.Remove(item)
                List.Add(item)
                item.IsVisible = False
                If index >= VisibleItems() Then index = VisibleItems() - 1
                If index < 0 Then index = 0
                item = List.Item(index)
            Else
                'show
                List.Remove(item)
                List.Insert(VisibleItems(), item)
                item.IsVisible = True
            End If
            update_listbox(item)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same split as SetVisibility: TB_Text for free text, and the prefix and postfix
    ''' boxes for placeholders.
    ''' </summary>
    Private Sub ReadTextBoxes()
        If LB_Items.SelectedItem Is Nothing Then Exit Sub
        Dim item As PresentationItem = CType(LB_Items.SelectedItem, PresentationItem)
        If item.Name = "" Then
            item.Prefix = TB_Text.Text
        Else
            item.Prefix = TB_Prefix.Text
            item.Postfix = TB_Postfix.Text
        End If
    End Sub

    ''' <summary>
    ''' Writes the format that ReadData reads. Hidden placeholders are dropped, since the allowed
    ''' list recreates them, while hidden free text is kept with "|h". Empty pieces are skipped and
    ''' "|" becomes "|$". For example, visible "[Date]", visible text " - " and a hidden Name give
    ''' "|s[Date]|s - ".
    ''' </summary>
    Private Function GetCurrentData() As String
        Dim Data As String = ""
        For Each item As PresentationItem In List
            Dim tag As String = ""
            Dim Separator As String = SeparatorShown
            If item.Name = "" Then
                If Not item.IsVisible Then
                    Separator = SeparatorHidden
                End If
                tag = item.Prefix
            Else
                If item.IsVisible = True Then
                    tag = item.Prefix & item.Name & item.Postfix
                End If
            End If
            If tag <> "" Then
                tag = tag.Replace(AnnouncementChar, AnnouncementSubstitute)
                Data = Data & Separator & tag
            End If
        Next
        Return Data
    End Function

    ''' <summary>
    ''' The callback gets the data before List is released and the form is hidden; the next Show
    ''' builds a fresh list.
    ''' </summary>
    Private Sub SaveAndExit()
        If MyCallback IsNot Nothing Then
            Dim CurrentData As String = GetCurrentData()
            MyCallback.Invoke(DialogResult.OK, CurrentData)
        End If
        List = Nothing
        Me.Hide()
    End Sub

    Private Sub Cancel()
        If MyCallback IsNot Nothing Then
            MyCallback.Invoke(DialogResult.Cancel, "")
        End If
        List = Nothing
        Me.Hide()
    End Sub

#End Region

End Class
End Namespace
