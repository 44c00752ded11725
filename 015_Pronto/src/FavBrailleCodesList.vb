Imports Pronto.BrailleCoding
Imports Pronto.StandardDialogs

''' <summary>
''' Edits the favourite braille codes: each favourite has a name, a code for reading and a code
''' for writing. The text boxes offer the favourites in their braille-code popup. The list is kept
''' in BrailleCodes.xml (section Favourites) and changed only by OK.
''' </summary>
Friend Class FavBrailleCodesList

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' Working copy shown in LB_Favourites; BrailleServices.Favourites changes only on OK.
    ''' </summary>
    Private Items As New List(Of FavouritesItem)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
        ' The stored favourites replace the ones the braille codes declare.
        BrailleServices.Favourites.Restore()
    End Sub

    Friend Overloads Sub Show()
        Items.Clear()
        For Each f As FavouritesItem In BrailleServices.Favourites
            Items.Add(f)
        Next
        LB_ReadingCode.Items.Clear()
        LB_WritingCode.Items.Clear()
        For Each bc As BrailleCodeObject In BrailleServices.AllBrailleCodes
            If bc.IsSuitableForReading Then LB_ReadingCode.Items.Add(bc)
            If bc.IsSuitableForWriting Then LB_WritingCode.Items.Add(bc)
        Next
        FillFavourites(Nothing)
        MyBase.Show()
        FormReader.SetInitialFocus(LB_Favourites)
    End Sub

    Private Sub FillFavourites(ByVal selected As FavouritesItem)
        LB_Favourites.Items.Clear()
        For Each f As FavouritesItem In Items
            LB_Favourites.Items.Add(f)
        Next
        If selected IsNot Nothing Then
            LB_Favourites.SelectedItem = selected
        ElseIf LB_Favourites.Items.Count > 0 Then
            LB_Favourites.SelectedIndex = 0
        End If
        BT_Delete.Enabled = LB_Favourites.Items.Count > 0
    End Sub

    ''' <summary>
    ''' The selected favourite's name and codes are put into the fields, so they can be taken as
    ''' the start of a new one.
    ''' </summary>
    Private Sub LB_Favourites_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Favourites.SelectedIndexChanged
        Dim f As FavouritesItem = TryCast(LB_Favourites.SelectedItem, FavouritesItem)
        If f Is Nothing Then Exit Sub
        TB_Name.Text = f.name
        If f.readingBrailleCode IsNot Nothing AndAlso LB_ReadingCode.Items.Contains(f.readingBrailleCode) Then LB_ReadingCode.SelectedItem = f.readingBrailleCode
        If f.writingBrailleCode IsNot Nothing AndAlso LB_WritingCode.Items.Contains(f.writingBrailleCode) Then LB_WritingCode.SelectedItem = f.writingBrailleCode
    End Sub

    ''' <summary>
    ''' Adds a favourite from the fields. A favourite with the same name is replaced.
    ''' </summary>
    Private Sub BT_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Add.Click
        Dim name As String = TB_Name.Text.Trim
        If name = "" Then
            TB_Name.Focus()
            MsgBox.ShowMessage(Strings.General.Msg_InvalidInput, MsgBox.enMessageType.error)
            Exit Sub
        End If
        If LB_ReadingCode.SelectedItem Is Nothing OrElse LB_WritingCode.SelectedItem Is Nothing Then
            LB_ReadingCode.Focus()
            MsgBox.ShowMessage(Strings.General.Msg_InvalidInput, MsgBox.enMessageType.error)
            Exit Sub
        End If
        Dim f As New FavouritesItem(name, Config.DeviceLanguage, CType(LB_ReadingCode.SelectedItem, BrailleCodeObject), CType(LB_WritingCode.SelectedItem, BrailleCodeObject))
        Dim index As Integer = Items.FindIndex(Function(x) x.name = name)
        If index >= 0 Then
            Items(index) = f
        Else
            Items.Add(f)
        End If
        FillFavourites(f)
        LB_Favourites.Focus()
    End Sub

    Private Sub BT_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Delete.Click
        Dim f As FavouritesItem = TryCast(LB_Favourites.SelectedItem, FavouritesItem)
        If f Is Nothing Then Exit Sub
        Items.Remove(f)
        FillFavourites(Nothing)
        LB_Favourites.Focus()
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        BrailleServices.Favourites.Clear()
        For Each f As FavouritesItem In Items
            BrailleServices.Favourites.Add(f)
        Next
        BrailleServices.Favourites.Backup()
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

End Class
