''' <summary>
''' The editor's list of loaded files (Editor's history list, the foreground file first). OK
''' raises done with the index of the chosen file; Cancel raises done with -1.
''' </summary>
Friend Class FileList

    Public Event done(ByVal ListIndex As Integer)

    Private WithEvents FormReader As FormReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, True)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
        End With
    End Sub

    ''' <summary>
    ''' Lists the files by full name, or by file name only when ShowFullName is False. The second
    ''' entry is selected, since the first is the file already in front.
    ''' </summary>
    Friend Overloads Sub Show(ByVal Files As List(Of clsFParam), ByVal ShowFullName As Boolean)
        LB_Files.Items.Clear()
        For Each fp As clsFParam In Files
            If ShowFullName Then
                LB_Files.Items.Add(fp.fullname)
            Else
                LB_Files.Items.Add(Strings.Pathes.filename(fp.fullname))
            End If
        Next
        MyBase.Show()
        If LB_Files.Items.Count > 1 Then
            LB_Files.SelectedIndex = 1
        ElseIf LB_Files.Items.Count > 0 Then
            LB_Files.SelectedIndex = 0
        End If
        FormReader.SetInitialFocus(LB_Files)
    End Sub

    Private Sub BT_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OK.Click
        Hide()
        RaiseEvent done(LB_Files.SelectedIndex)
    End Sub

    Private Sub BT_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        Hide()
        RaiseEvent done(-1)
    End Sub

End Class
