''' <summary>
''' FormReader's menu engine: walks the MainMenu of the active form without showing it, keeps the
''' selected item, and reports opening, closing and every change of the selected item, which
''' FormReader presents on the braille display and by speech.
''' </summary>
Friend Class clsMenu
    Public Event ON_MenuOpened(ByVal sender As Form)
    Public Event ON_MenuClosed(ByVal sender As Form, ByVal Manually As Boolean)
    Public Event OnMenuItemChanged(ByVal sender As Form, ByVal mi As MenuItem)

    ''' <summary>Suppresses ON_MenuOpened and ON_MenuClosed while set.</summary>
    Public SuppressMenuEvents As Boolean = False
    Public UseJumpChar As Boolean = True

    Private Const JumpCharTimeout As Integer = 1000
    Private _form As Form
    Private _opened As Boolean
    Private _selItem As MenuItem
    Private _selText As String = ""
    Private _jumpText As String = ""
    Private _jumpTime As Integer

    Public Sub New(ByVal form As Form)
        NewForm(form)
    End Sub

    ''' <summary>The menu moves to another form; it starts closed there.</summary>
    Public Sub NewForm(ByVal form As Form)
        _form = form
        _opened = False
        _selItem = Nothing
        _selText = ""
        _jumpText = ""
        UseJumpChar = True
    End Sub

    Public Function IsOpened() As Boolean
        Return _opened
    End Function

    Public Function SelItem() As MenuItem
        Return _selItem
    End Function

    Public Function SelItemText() As String
        Return _selText
    End Function

    Public Sub UpdateShownMenuText()
        If _selItem IsNot Nothing Then _selText = _selItem.Text
    End Sub

    Public Function SelItemAccel() As String
        If _selItem Is Nothing Then Return ""
        Return Strings.get_shortcut_char(_selItem.Text)
    End Function

    Public Function SelItemChecked() As Boolean
        Return _selItem IsNot Nothing AndAlso _selItem.Checked
    End Function

    Public Function SelItemDisabled() As Boolean
        Return _selItem IsNot Nothing AndAlso Not _selItem.Enabled
    End Function

    Public Function SelItemHasSubMenu() As Boolean
        Return _selItem IsNot Nothing AndAlso VisibleItems(_selItem).Count > 0
    End Function

    ''' <summary>0-based position of the selected item among its visible siblings.</summary>
    Public Sub GetIndexAndCount(ByRef index As Integer, ByRef count As Integer)
        index = 0
        count = 0
        If _selItem Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_selItem.Parent)
        index = items.IndexOf(_selItem)
        count = items.Count
    End Sub

    ''' <summary>Opens the form's menu at its first top-level item.</summary>
    Public Sub open()
        If _opened OrElse _form Is Nothing OrElse _form.Menu Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_form.Menu)
        If items.Count = 0 Then Exit Sub
        SetOpened()
        SetSelected(items(0))
    End Sub

    Public Sub close()
        CloseMenu(True)
    End Sub

    Public Sub SelectMenuItem(ByVal mi As MenuItem)
        If mi Is Nothing OrElse _form Is Nothing OrElse _form.Menu Is Nothing Then Exit Sub
        If mi.GetMainMenu() IsNot _form.Menu Then Exit Sub
        If Not _opened Then SetOpened()
        SetSelected(mi)
    End Sub

    Public Sub up()
        MoveBy(-1)
    End Sub

    Public Sub down()
        MoveBy(1)
    End Sub

    Public Sub first()
        If Not _opened OrElse _selItem Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_selItem.Parent)
        If items.Count > 0 Then SetSelected(items(0))
    End Sub

    Public Sub last()
        If Not _opened OrElse _selItem Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_selItem.Parent)
        If items.Count > 0 Then SetSelected(items(items.Count - 1))
    End Sub

    ''' <summary>Moves to the parent item; at the top level nothing happens.</summary>
    Public Sub left()
        If Not _opened OrElse _selItem Is Nothing Then Exit Sub
        If TypeOf _selItem.Parent Is MenuItem Then SetSelected(CType(_selItem.Parent, MenuItem))
    End Sub

    ''' <summary>Moves into the submenu of the selected item.</summary>
    Public Sub right()
        If Not _opened OrElse _selItem Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_selItem)
        If items.Count > 0 Then SetSelected(items(0))
    End Sub

    ''' <summary>
    ''' Returns 1 when the selected item has a submenu and it was entered, 0 when the item was
    ''' clicked (the menu closes first), -1 when nothing happened (closed menu, disabled item).
    ''' </summary>
    Public Function activate() As Integer
        If Not _opened OrElse _selItem Is Nothing Then Return -1
        If VisibleItems(_selItem).Count > 0 Then
            right()
            Return 1
        End If
        If Not _selItem.Enabled Then Return -1
        Dim mi As MenuItem = _selItem
        CloseMenu(False)
        mi.PerformClick()
        Return 0
    End Function

    Public Function JumpCharIsActive() As Boolean
        Return _jumpText <> "" AndAlso Environment.TickCount - _jumpTime < JumpCharTimeout
    End Function

    ''' <summary>
    ''' Jumps to the next visible sibling whose text starts with the typed characters; characters
    ''' typed within a second of each other make one search text.
    ''' </summary>
    Public Sub JumpChar(ByVal c As Char, ByRef handled As Boolean)
        If Not UseJumpChar OrElse Not _opened OrElse _selItem Is Nothing Then Exit Sub
        If c = Convert.ToChar(0) OrElse Char.IsControl(c) Then Exit Sub
        If JumpCharIsActive() Then _jumpText &= Char.ToLower(c) Else _jumpText = Char.ToLower(c)
        _jumpTime = Environment.TickCount
        Dim items As List(Of MenuItem) = VisibleItems(_selItem.Parent)
        Dim start As Integer = items.IndexOf(_selItem)
        ' A single character searches from the next item, so pressing it again cycles.
        If _jumpText.Length = 1 Then start += 1
        For n As Integer = 0 To items.Count - 1
            Dim mi As MenuItem = items((start + n) Mod items.Count)
            If mi.Text.Replace("&", "").ToLower().StartsWith(_jumpText) Then
                handled = True
                If mi IsNot _selItem Then SetSelected(mi)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Activates the item whose accelerator ("&amp;x" in its text) is c: among the siblings of the
    ''' selected item while the menu is open, among the top-level items with Alt while it is closed.
    ''' </summary>
    Public Function ActivateAccelerator(ByVal c As Char, ByRef consumed As Boolean, ByVal alt As Boolean) As MenuItem
        If _form Is Nothing OrElse _form.Menu Is Nothing Then Return Nothing
        If c = Convert.ToChar(0) Then Return Nothing
        Dim parent As Menu
        If _opened AndAlso _selItem IsNot Nothing Then
            parent = _selItem.Parent
        ElseIf alt Then
            parent = _form.Menu
        Else
            Return Nothing
        End If
        Dim key As String = Char.ToLower(c).ToString()
        For Each mi As MenuItem In VisibleItems(parent)
            If mi.Enabled AndAlso Strings.get_shortcut_char(mi.Text) = key Then
                consumed = True
                SelectMenuItem(mi)
                activate()
                Return mi
            End If
        Next
        Return Nothing
    End Function

    Private Sub MoveBy(ByVal delta As Integer)
        If Not _opened OrElse _selItem Is Nothing Then Exit Sub
        Dim items As List(Of MenuItem) = VisibleItems(_selItem.Parent)
        If items.Count = 0 Then Exit Sub
        Dim i As Integer = (items.IndexOf(_selItem) + delta + items.Count) Mod items.Count
        SetSelected(items(i))
    End Sub

    Private Sub SetOpened()
        _opened = True
        _jumpText = ""
        If Not SuppressMenuEvents Then RaiseEvent ON_MenuOpened(_form)
    End Sub

    Private Sub CloseMenu(ByVal manually As Boolean)
        If Not _opened Then Exit Sub
        _opened = False
        _jumpText = ""
        If Not SuppressMenuEvents Then RaiseEvent ON_MenuClosed(_form, manually)
    End Sub

    Private Sub SetSelected(ByVal mi As MenuItem)
        _selItem = mi
        _selText = mi.Text
        RaiseEvent OnMenuItemChanged(_form, mi)
    End Sub

    Private Shared Function VisibleItems(ByVal m As Menu) As List(Of MenuItem)
        Dim items As New List(Of MenuItem)
        If m Is Nothing Then Return items
        For Each mi As MenuItem In m.MenuItems
            If mi.Visible AndAlso mi.Text <> "-" Then items.Add(mi)
        Next
        Return items
    End Function
End Class
