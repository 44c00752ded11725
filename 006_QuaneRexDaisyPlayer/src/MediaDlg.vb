' A dialog that lists removable storage roots holding a Daisy folder as possible bookshelves.
' RefreshList rebuilds the list by scanning the file system root. MediaChanged adds or removes
' entries as media notifications arrive while the dialog is visible. OK raises OnBookshelfChanged
' with the chosen path and hides the dialog.
Imports Pronto.Strings
Imports System.Windows.Forms
Imports System.IO
Imports System.Text.RegularExpressions

Public Class MediaDlg
    Public Event OnBookshelfChanged(ByVal path As String)
    ''' <summary>
    ''' List item holding a full path; the ListBox shows its ToString, which is only the last path
    ''' segment.
    ''' </summary>
    Private Class Folder
        Public path As String
        Public name As String

        Public Sub New(ByVal path As String)
            Me.path = path
            ' Backslashes are turned into "/" before GetFileName, so "\Storage Card2" is shown as
            ' "Storage Card2".
            Me.name = IO.Path.GetFileName(path.Replace("\"c, "/"c))
        End Sub

        Public Overrides Function ToString() As String
            Return Me.name
        End Function
    End Class
    Private WithEvents oFR As Pronto.FormReader

    Public Sub New()
        Me.InitializeComponent()
        Me.oFR = New Pronto.FormReader(Me, False)
        oFR.LocalizeControls("DaisyReader.xml", "clsSettingsDlg")
        oFR.SetDefaultButton(Me.btOK)
        oFR.SetCancelButton(Me.btCancel)
        ' Builds the first list, preselecting the storage card entry if it exists, otherwise the
        ' first entry.
        Me.RefreshList(Pathes.StorageCard)
        AddHandler ProntoLib.ProntoInputEx.OnMediaChanged, AddressOf Me.MediaChanged
    End Sub
    Private Sub MediaChanged(ByVal path As String, ByVal inserted As Boolean)
        ' While the dialog is hidden, notifications change nothing, and the list stays as it was
        ' until RefreshList is called again.
        If Not Me.Visible Then
            Return
        End If
        Dim crtBshf As Folder = CType(Me.lsBookShelves.SelectedItem, Folder)
        Dim crtSel As Integer = Me.lsBookShelves.SelectedIndex
        Dim newIdx As Integer = -1
        ' Looks for the notified path with an exact, case-sensitive match; newIdx stays -1 if it
        ' is not listed.
        For i As Integer = 0 To Me.lsBookShelves.Items.Count - 1
            Dim item As Folder = CType(Me.lsBookShelves.Items(i), Folder)
            If [String].Compare(path, item.path) = 0 Then
                newIdx = i
                Exit For
            End If
        Next
        If inserted Then
            ' Media is added only if it is not listed yet, is a backslash-rooted storage name, and
            ' has a Daisy folder. It is appended at the end, so earlier indexes do not move.
            If newIdx = -1 AndAlso Regex.IsMatch(path, "^\\(Flashdisk|HardDisk|Stick|Storage Card)[1-9]*$") AndAlso Directory.Exists(IO.Path.Combine(path, "Daisy")) Then
                Me.lsBookShelves.Items.Add(New Folder(path))
            End If
            If crtSel < Me.lsBookShelves.Items.Count AndAlso crtSel >= 0 Then
                Me.lsBookShelves.SelectedIndex = crtSel
            End If
        Else
            If newIdx >= 0 Then
                Me.lsBookShelves.Items.RemoveAt(newIdx)
            End If
            ' A removed selection falls back to the first entry. When the removed entry sat before
            ' the selection, the index shifts down: with A, B, C and C selected (2), removing B
            ' gives 1, which is still C.
            If crtSel = newIdx Then
                crtSel = 0
            ElseIf newIdx >= 0 AndAlso crtSel > newIdx Then
                crtSel -= 1
            End If
        End If
        ' If the list is now empty, crtSel 0 fails this check and no selection is set.
        If crtSel < Me.lsBookShelves.Items.Count AndAlso crtSel >= 0 Then
            Me.lsBookShelves.SelectedIndex = crtSel
        End If
        Me.lsBookShelves.Focus()
    End Sub
    Public Sub RefreshList(ByVal crtPath As String)
        Me.lsBookShelves.Items.Clear()
        ' Only top-level root folders match; the suffix allows digits 1-9, so "\Storage Card2"
        ' matches but "\Storage Card10" does not. The root is named "/", which both systems take,
        ' so its folders come back as "/Storage Card" here; they are listed by the device's name,
        ' "\Storage Card", which media notifications carry.
        Const patt As String = "^[\\/](Flashdisk|HardDisk|Stick|Storage Card)[1-9]*$"
        Dim foldersRgx As New System.Text.RegularExpressions.Regex(patt, System.Text.RegularExpressions.RegexOptions.Compiled)
        Dim root() As String = Directory.GetDirectories("/")
        For Each dirPath As String In root
            Dim m As System.Text.RegularExpressions.Match = foldersRgx.Match(dirPath)
            If m.Success AndAlso Directory.Exists(IO.Path.Combine(dirPath, "Daisy")) Then
                Me.lsBookShelves.Items.Add(New Folder(dirPath.Replace("/"c, "\"c)))
            End If
        Next
        ' Here the saved path is matched case-insensitively; the first match is selected, and
        ' without a match the first entry is used.
        If crtPath IsNot Nothing Then
            For i As Integer = 0 To Me.lsBookShelves.Items.Count - 1
                Dim item As Folder = CType(Me.lsBookShelves.Items(i), Folder)
                If [String].Compare(crtPath, item.path, True) = 0 Then
                    Me.lsBookShelves.SelectedIndex = i
                    Me.lsBookShelves.Focus()
                    Return
                End If
            Next
        End If
        If Me.lsBookShelves.Items.Count > 0 Then
            Me.lsBookShelves.SelectedIndex = 0
        End If
        Me.lsBookShelves.Focus()
    End Sub
    Private Sub btOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btOK.Click
        ' This is Nothing when the list is empty, and then no event is raised.
        Dim bshlv As Folder = CType(Me.lsBookShelves.SelectedItem, Folder)
        If bshlv IsNot Nothing Then
            RaiseEvent OnBookshelfChanged(bshlv.path)
        End If
        ' Hide rather than Close keeps this instance, and its media handler, for later use.
        Me.Hide()
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        Me.Hide()
    End Sub
End Class
