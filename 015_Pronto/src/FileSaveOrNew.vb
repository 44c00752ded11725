' Shows a modeless dialog that collects a file name, a folder and a file type for saving or
' creating an editor file, and writes them into a shared clsDlgSaveOrNew_data object. Show copies
' that object into the controls and stores it, so it must run before OK or Cancel, which both
' write back into the stored object. Each button raises done with a ByRef flag, and a handler that
' sets the flag keeps the dialog open. A folder browser, created once in MyNew, writes the chosen
' path back into the path box.
Imports System.IO
Imports Pronto.StandardDialogs

Partial Class FileSaveOrNew

    Public Sub New()
        MyBase.New()

        'Dies ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' MyNew must run after InitializeComponent, because it localizes and wires up the controls
        ' the designer creates.
        MyNew()
    End Sub

    Private WithEvents FormReader As FormReader
    ''' <summary>
    ''' These are default texts, and LocalizeStrings in MyNew may overwrite the public fields from
    ''' Editor.xml.
    ''' </summary>
    Private Class FileSaveOrNew_Strings
        Public CaptionSaveAs As String = "save as"
        Public CaptionNewFile As String = "new file"
        Public SpFileListName As String = "folder selection"
        Public Msg_PathIsNotAllowed As String = "selected path is not allowed!"
    End Class
    Private str As FileSaveOrNew_Strings
    Private DlgData As clsDlgSaveOrNew_data
    Private WithEvents frmSelectFolder As SelectFolderDlg
    ''' <summary>
    ''' ShowMeAgain is passed ByRef, so any handler can set it to True and the form then stays
    ''' visible instead of hiding.
    ''' </summary>
    Public Event done(ByVal data As clsDlgSaveOrNew_data, ByRef ShowMeAgain As Boolean)
    Private Sub MyNew()
        str = New FileSaveOrNew_Strings
        FormReader = New FormReader(Me, False)
        With FormReader
            .LocalizeControls( _
              "Editor.xml" _
              , Nothing)
            .SetDefaultButton(BT_OK)
            .SetCancelButton(BT_Cancel)
            .LocalizeStrings(str, "Editor.xml", "")
        End With

        frmSelectFolder = New SelectFolderDlg
    End Sub
    '#########################################################################################
    Public Overloads Sub Show( _
      ByVal data As clsDlgSaveOrNew_data)

        frmSelectFolder.FileFilter.ShowAllowedPathOnly = False
        Dim path As String = data.path
        ' A trailing backslash is stripped for display and DoButtonOkClick adds it back, so
        ' "C:\docs\" shows as "C:\docs" and the default path "\" shows as an empty box.
        If path.EndsWith("\") Then path = path.Substring(0, path.Length - 1)
        DlgData = data
        TB_Name.Text = data.fname
        TB_Path.Text = path
        If data.TypeNewFile Then
            Me.Text = str.CaptionNewFile
        Else
            Me.Text = str.CaptionSaveAs
        End If
        FormReader.SpeechOut(Me.Text, True, Nothing, False)
        MyBase.Show()
        ' The file type list is rebuilt on every Show, and its items depend on whether a new file
        ' is being created and on the content lcid.
        data.filetype.SetupItems( _
          Me.LB_FileType _
          , data.TypeNewFile _
          , data.lcid _
        )
        TB_Name.Focus()
    End Sub
    '#########################################################################################
    Private Sub BtCancel_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles BT_Cancel.Click

        DoButtonCancelClick()
    End Sub
    Private Sub BtOK_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) _
      Handles BT_OK.Click

        DoButtonOkClick()
    End Sub
    '###########################################################################################
    Private Sub DoButtonCancelClick()

        DlgData.result = DialogResult.Cancel
        Dim ShowMeAgain As Boolean = False
        RaiseEvent done(DlgData, ShowMeAgain)
        If Not ShowMeAgain Then
            Editor.SuppressEditorMessage = True
            Me.Hide()
        End If
    End Sub
    '#######################################################################################
    Private Sub DoButtonOkClick()

        Dim Name As String = TB_Name.Text.Trim
        Dim i As Integer
        ' Each pass replaces all occurrences of one invalid file name character with an
        ' underscore, so the loop runs once per distinct invalid character: "a:b?c" becomes
        ' "a_b?c" and then "a_b_c".
        Do
            i = Name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars)
            If i < 0 Then Exit Do
            Name = Name.Replace(Name.Chars(i), "_"c)
        Loop

        Dim Path As String = TB_Path.Text
        ' An empty path stays empty. Any other path ends up with exactly one trailing backslash,
        ' so "C:\docs" is stored as "C:\docs\".
        If (Path <> "") AndAlso (Not Path.EndsWith("\")) Then Path = Path & "\"

        Dim FileType As New clsEditorFileType( _
          clsEditorFileType.TypeFromSelected( _
            Me.LB_FileType _
            , DlgData.lcid))

        With DlgData
            .result = DialogResult.OK
            .fname = Name
            .path = Path
            .filetype = FileType
        End With

        ' The folder is saved to the settings before done is raised, so it is kept even if a
        ' handler asks for the dialog to be shown again.
        EditorSettings.FilePath = Path
        EditorSettings.save()

        Dim ShowMeAgain As Boolean = False
        RaiseEvent done(DlgData, ShowMeAgain)
        ' When the dialog stays open, the typed values remain in the boxes and only the focus
        ' returns to the name.
        If ShowMeAgain Then
            TB_Name.Focus()
        Else
            Editor.SuppressEditorMessage = True
            Me.Hide()
        End If
    End Sub
    '##################################################################################
    Private Sub FormReader_ON_SpeechOut( _
      ByVal C As Pronto.FormReader.clsControl, _
      ByRef content As String, _
      ByRef label As String, _
      ByRef ContentSpeechControl As Pronto.ParserControl _
    ) Handles FormReader.ON_SpeechOut

        If Not C Is Nothing Then
            If C.C Is Me.TB_Path Then
                ' Only the spoken text changes here and the box text stays as it is, so "C:\docs"
                ' is read out as "C: docs".
                content = content.Replace("\", " ")
            End If
        End If
    End Sub
    '########################################################################################
    Private Sub BT_Browse_Click( _
      ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles BT_Browse.Click

        TB_Path.Focus()
        ' The browser lists files as well as folders, filtered by the editor's file pattern.
        frmSelectFolder.FileFilter.ShowFoldersOnly = False
        frmSelectFolder.FileFilter.FileSearchPattern = clsEditorFileType.FileSearchPattern
        frmSelectFolder.Show(TB_Path.Text)
    End Sub
    '########################################################################################
    Private Sub frmSelectFolder_done( _
      ByVal result As DialogResult, ByVal fullname As String _
      ) Handles frmSelectFolder.done

        ' On cancel the path box keeps its previous text.
        If result = DialogResult.OK Then TB_Path.Text = fullname
    End Sub
End Class
