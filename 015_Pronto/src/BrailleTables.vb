Imports System.IO

Friend Class BrailleTables
    Inherits System.Windows.Forms.Form

    Sub New()
        MyBase.New()
        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyNew()
    End Sub
    ' FormReader-Klasse
    Private WithEvents FormReader As FormReader
    Private Sub MyNew()
        Me.FormReader = New FormReader(Me, False)
        With Me.FormReader
            .LocalizeControls("MainMenu.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub
    ' Shows Dialog
    Shadows Sub Show(ByVal AlternateTables As Boolean)
        FillControls()
        MyBase.Show()
        SelectActualItems()
        LB_InputTable.Focus()
    End Sub
    ' User clicked OK-button
    Private Sub BtOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        ReadControls()
        Braille.SaveUserData()
        Braille.UpdateTables(True)
        Pronto.FormReader.UpdateMenuShortcuts()
        Me.Hide()
    End Sub
    ' User clicked Cancel-button
    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Me.Hide()
    End Sub
    ' Füllt die Listeinträge
    Private Sub FillControls()
        FillListbox(LB_InputTable, True, "")
        FillListbox(LB_OutputTable, False, "")
    End Sub
    ''' <summary>
    ''' B2U picks the extension: .b2u when True, .u2b otherwise. The selected name is matched
    ''' without regard to case, after sorting.
    ''' </summary>
    Friend Shared Sub FillListbox(ByVal LB As ListBox, ByVal B2U As Boolean, ByVal selected As String)
        Dim dir As New DirectoryInfo(Strings.Pathes.Braille)
        Dim fi As FileInfo, files As FileInfo()
        If B2U Then
            files = dir.GetFiles("*.b2u")
        Else
            files = dir.GetFiles("*.u2b")
        End If
        LB.Items.Clear()
        For Each fi In files
            LB.Items.Add(fi.Name)
        Next
        SortStringItems(LB)
        Dim item As String
        For Each item In LB.Items
            ' An exception from setting the selection is ignored, so the rest of the list is still
            ' checked.
            If item.ToLower = selected.ToLower Then
                Try
                    LB.SelectedItem = item
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
    'Sortiert die Listeinträge alphabetisch
    Private Shared Sub SortStringItems(ByVal LB As ListBox)
        ' Each position c is compared in turn with every later item. Any later item that sorts
        ' lower without regard to case is removed and inserted at c. For example, with [b, c, a],
        ' at c=0 "a" moves to the front, giving [a, b, c]. Position 1 then needs no change.
        Dim temp As Object
        Dim c As Integer, c2 As Integer
        Dim col As ListBox.ObjectCollection = LB.Items
        With col
            For c = 0 To .Count - 1
                For c2 = c + 1 To .Count - 1
                    Dim i As Integer = String.Compare(CStr(.Item(c)), CStr(.Item(c2)), True)
                    If i < 0 Then ' right order
                    ElseIf i = 0 Then ' identical
                    ElseIf i > 0 Then ' wrong order
                        temp = .Item(c2)
                        .RemoveAt(c2)
                        .Insert(c, temp)
                    End If
                Next
            Next
        End With
    End Sub
    Private Sub SelectActualItems()
        Dim item As String
        Dim u2b As String, b2u As String
        u2b = Braille.BrailleSettings.BrailleTableU2B
        b2u = Braille.BrailleSettings.BrailleTableB2U
        For Each item In LB_InputTable.Items
            ' The B2U setting belongs to the input list and U2B to the output list. The names are
            ' compared in lower case.
            If item.ToLower = b2u.ToLower Then
                Try
                    LB_InputTable.SelectedItem = item
                Catch ex As Exception
                End Try
            End If
        Next
        For Each item In LB_OutputTable.Items
            If item.ToLower = u2b.ToLower Then
                Try
                    LB_OutputTable.SelectedItem = item
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
    Private Sub ReadControls()
        Dim s As String
        If Not LB_InputTable.SelectedItem Is Nothing Then
            s = CStr(LB_InputTable.SelectedItem)
            ' A selection is stored only if the file is found under the braille folder. Otherwise
            ' the earlier setting stays.
            If File.Exists(Strings.Pathes.Braille & "\" & s) Then
                Braille.BrailleSettings.BrailleTableB2U = s
            End If
        End If
        If Not LB_OutputTable.SelectedItem Is Nothing Then
            s = CStr(LB_OutputTable.SelectedItem)
            If File.Exists(Strings.Pathes.Braille & "\" & s) Then
                Braille.BrailleSettings.BrailleTableU2B = s
            End If
        End If
    End Sub
End Class
