' Runs a modeless file-open dialog: the caller calls Show, the user picks a file type and a file,
' and the result comes back through the done event, not as a return value. FormReader localizes
' the controls, sets the default and cancel buttons and supplies FL_ifc, whose FileFilter and
' actualpath decide what LB_Files lists. On open, the file's folder and the chosen pattern are
' saved to EditorSettings, so the next Show starts there. Automatic list refresh stays off until
' Show has set the filter and path, and is turned off again before the form hides.
Imports Pronto.FormReader


Friend Class FileOpen
    Inherits System.Windows.Forms.Form


    Private WithEvents FormReader As FormReader
    Private WithEvents FL_ifc As clsFileListBox
    ''' <summary>
    ''' On open, done carries DialogResult.Yes and the file's full name; on cancel it carries
    ''' Cancel, openReadonly False and an empty name.
    ''' </summary>
    Public Event done(ByVal result As DialogResult, ByVal openReadonly As Boolean, ByVal fullname As String)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        MyNew()
    End Sub

    Private Sub MyNew()
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls("Editor.xml", Nothing)
            .SetDefaultButton(BT_Open)
            .SetCancelButton(BT_Cancel)
            FL_ifc = .InitFileListBox(LB_Files)
            FL_ifc.AllowMarking = False
            ' Kept off here so the list is not rebuilt before Show has set the filter and path.
            FL_ifc.RefreshOnFilelistChange = False
        End With
    End Sub

    Public Overloads Sub Show(ByVal speakName As Boolean)

        'show file-types:
        Dim i As Integer = 0
        Dim name As String
        Dim current As Integer = 0
        ' Picks the first file type whose entry contains the saved pattern; if none matches, index
        ' 0 is used, and the Try swallows any exception from setting the index, such as on an
        ' empty list.
        For Each name In LB_FileType.Items
            If name.IndexOf(EditorSettings.DlgOpenFileSearchPattern) >= 0 Then
                current = i
                Exit For
            End If
            i += 1
        Next
        Try
            LB_FileType.SelectedIndex = current
        Catch ex As Exception
        End Try

        'Filter:
        With FL_ifc.FileFilter
            .UseProntoDefaultSettings()
            .ShowAllowedPathOnly = False
            ' GetFileSearchPattern reads the file-type selection that was just made above.
            .FileSearchPattern = GetFileSearchPattern()
        End With

        'show files:
        FL_ifc.actualpath = EditorSettings.FilePath
        FL_ifc.refresh(False, False)
        FL_ifc.RefreshOnFilelistChange = True

        If speakName Then
            'for speak "dialogs"
            FormReader.SpeechOut(Me.Text, True, Nothing, False)
            ' Strips the ampersand mnemonic from the label and speaks the path with backslashes
            ' turned into spaces.
            FormReader.SpeechOut(L_Path.Text.Replace("&", "") & " " & FL_ifc.actualpath.Replace("\"c, " "c), True, Nothing, False)
        End If

        MyBase.Show() ' first: a control of a hidden form takes no focus (Mono), the dialog would open on the path
        'forcing focus:
        Me.Focus()
        LB_Files.Focus()
    End Sub


    Private Sub BtOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Open.Click
        DoOpenClick(False)
    End Sub

    Private Sub BtOpenReadonly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_OpenReadonly.Click
        DoOpenClick(True)
    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BT_Cancel.Click
        DoCancelClick()
    End Sub

    Private Sub TbPath_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TB_Path.GotFocus
        ' voice output
        Dim str As String = FL_ifc.actualpath
        ' Drops one leading backslash, so "\data\texts" is shown as "data\texts".
        If str.Length > 0 AndAlso str.Chars(0) = "\" Then str = str.Substring(1)
        Me.TB_Path.Text = str
        Me.TB_Path.SelectAll()

    End Sub


    Private Sub LB_Files_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_Files.SelectedIndexChanged
        Dim fi As FormReader.clsFileListBox.clsFileProps
        fi = SelectedFileOrFolder()
        If fi IsNot Nothing Then
            'files only:
            BT_Open.Enabled = Not fi.isFolder
            BT_OpenReadonly.Enabled = Not fi.isFolder
        End If
    End Sub

    Private Sub LB_FileType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB_FileType.SelectedIndexChanged
        Dim s As String
        Dim ff As FormReader.clsFileListBox.FilterSettings
        s = GetFileSearchPattern()
        ff = FL_ifc.FileFilter

        ' Refreshes only when the pattern really changed, so selecting the same type again does
        ' not rebuild the list.
        If s <> ff.FileSearchPattern Then
            ff.FileSearchPattern = s
            FL_ifc.refresh(True, True)
        End If
    End Sub

    Private Sub DoOpenClick(ByVal OpenReadonly As Boolean)
        Dim fi As FormReader.clsFileListBox.clsFileProps
        fi = SelectedFileOrFolder()
        If fi Is Nothing Then Exit Sub
        If fi.isFolder Then Exit Sub

        ' The selected file's parent folder, plus a trailing backslash, becomes the start path for
        ' the next Show.
        Dim path As String = Strings.Pathes.parent_path(fi.fi.FullName) & "\"

        EditorSettings.FilePath = path
        EditorSettings.DlgOpenFileSearchPattern = GetFileSearchPattern()
        EditorSettings.save()

        ' Both exit paths set the same flags and hide the form before raising done, so handlers
        ' see the dialog already hidden.
        Editor.SuppressEditorMessage = True
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()

        RaiseEvent done(DialogResult.Yes, OpenReadonly, fi.fi.FullName)
    End Sub

    Private Sub DoCancelClick()
        Editor.SuppressEditorMessage = True
        FL_ifc.RefreshOnFilelistChange = False
        Me.Hide()
        RaiseEvent done(DialogResult.Cancel, False, "")
    End Sub

    Private Function SelectedFileOrFolder() As FormReader.clsFileListBox.clsFileProps
        If LB_Files.SelectedItem Is Nothing Then Return Nothing
        Return CType(LB_Files.SelectedItem, FormReader.clsFileListBox.clsFileProps)
    End Function

    Private Function GetFileSearchPattern() As String
        'search-string
        Dim ret As String = "*.*"
        Dim i As Integer
        Dim k As Integer
        If LB_FileType.SelectedItem IsNot Nothing Then
            ret = LB_FileType.SelectedItem
            ' Uses the first "(" and the first ")": "Text files (*.txt)" gives i=11, k=17 and
            ' Substring(12, 5) = "*.txt". An entry without both brackets, or with ")" before "(",
            ' falls back to "*.*".
            i = ret.IndexOf("(")
            k = ret.IndexOf(")")
            If ((i >= 0) And (k >= 0) And (k > i)) Then
                ret = ret.Substring(i + 1, k - i - 1)
            Else
                ret = "*.*"
            End If
        End If

        GetFileSearchPattern = ret
    End Function

    Private Sub FormReader_ON_SpeechOut(ByVal C As FormReader.clsControl, ByRef content As String, ByRef label As String, ByRef ContentSpeechControl As ParserControl) Handles FormReader.ON_SpeechOut
        ' content is ByRef, so replacing the backslashes in TB_Path's text changes what is spoken,
        ' as Show does for the path.
        If C Is Nothing Then Exit Sub
        'path speaken and displayed as \\path\\ !!!
        If C.C Is TB_Path Then content = content.Replace("\", " ")
    End Sub


End Class
