''' <summary>
''' Edits the localized strings of a form (EditLocalize, in localize-edit mode): the string
''' objects registered through FormReader.LocalizeStrings, their public String fields and the
''' elements of their String() fields (keyed Name_0, Name_1, ...). OK writes the edited values into
''' the objects and saves each changed object to its localization file.
''' </summary>
Friend Class LocalizeStrings

    ''' <summary>
    ''' One editable string of a string object; clsStringObject.StringList holds these.
    ''' </summary>
    Friend Class clsStringEntry
        Public Field As Reflection.FieldInfo
        Public Index As Integer = -1
        Public Value As String
        Public Overrides Function ToString() As String
            If Index < 0 Then Return Field.Name
            Return Field.Name & "_" & Index.ToString
        End Function
    End Class

    Private WithEvents FormReader As FormReader
    Private StringObjects As List(Of FormReader.clsStringObject)
    Private FillingControls As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' Reads the current values of every object's strings; nothing is changed before OK.
    ''' </summary>
    Friend Shared Sub ReadStrings(ByVal o As FormReader.clsStringObject)
        o.StringList = New ArrayList
        For Each fi As Reflection.FieldInfo In o.obj.GetType.GetFields()
            If fi.FieldType Is GetType(String) Then
                o.StringList.Add(New clsStringEntry With {.Field = fi, .Value = CStr(fi.GetValue(o.obj))})
            ElseIf fi.FieldType Is GetType(String()) Then
                Dim sa() As String = CType(fi.GetValue(o.obj), String())
                If sa Is Nothing Then Continue For
                For i As Integer = 0 To sa.Length - 1
                    o.StringList.Add(New clsStringEntry With {.Field = fi, .Index = i, .Value = sa(i)})
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the edited values of a changed object back into its fields and saves them.
    ''' </summary>
    Friend Shared Sub WriteStrings(ByVal o As FormReader.clsStringObject)
        If Not o.Changed OrElse o.StringList Is Nothing Then Exit Sub
        For Each se As clsStringEntry In o.StringList
            If se.Index < 0 Then
                se.Field.SetValue(o.obj, se.Value)
            Else
                CType(se.Field.GetValue(o.obj), String())(se.Index) = se.Value
            End If
        Next
        Pronto.FormReader.SaveLocalizedStrings(o)
        o.Changed = False
    End Sub

    Friend Overloads Sub Show(ByVal StringObjects As List(Of FormReader.clsStringObject))
        Me.StringObjects = StringObjects
        LB_Objects.Items.Clear()
        For Each o As FormReader.clsStringObject In StringObjects
            o.Changed = False
            ReadStrings(o)
            LB_Objects.Items.Add(o)
        Next
        MyBase.Show()
        If LB_Objects.Items.Count > 0 Then LB_Objects.SelectedIndex = 0
        FormReader.SetInitialFocus(LB_Objects)
    End Sub

    Private Sub LB_Objects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Objects.SelectedIndexChanged
        Dim o As FormReader.clsStringObject = TryCast(LB_Objects.SelectedItem, FormReader.clsStringObject)
        LB_Strings.Items.Clear()
        If o Is Nothing Then Exit Sub
        For Each se As clsStringEntry In o.StringList
            LB_Strings.Items.Add(se)
        Next
        If LB_Strings.Items.Count > 0 Then LB_Strings.SelectedIndex = 0 Else TB_Text.Text = ""
    End Sub

    Private Sub LB_Strings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Strings.SelectedIndexChanged
        Dim se As clsStringEntry = TryCast(LB_Strings.SelectedItem, clsStringEntry)
        If se Is Nothing Then Exit Sub
        FillingControls = True
        TB_Text.Text = se.Value
        FillingControls = False
    End Sub

    Private Sub TB_Text_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Text.TextChanged
        If FillingControls Then Exit Sub
        Dim o As FormReader.clsStringObject = TryCast(LB_Objects.SelectedItem, FormReader.clsStringObject)
        Dim se As clsStringEntry = TryCast(LB_Strings.SelectedItem, clsStringEntry)
        If o Is Nothing OrElse se Is Nothing Then Exit Sub
        se.Value = TB_Text.Text
        o.Changed = True
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        For Each o As FormReader.clsStringObject In StringObjects
            WriteStrings(o)
        Next
        Hide()
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
    End Sub

End Class
